// Plain stand-in for the console SDK (Sce.PlayStation.Core), which can't be had off the device.
// This file: the app's event pump, the touch panel and the pad. SystemEvents.CheckEvents, called
// once a frame, reads one line of standard input: that frame's state. Tokens are separated by
// spaces: "x,y" is a finger at pixel (x,y) of the 960x544 panel, its ID its place among the
// fingers of the line; a GamePadButtons name is a button held. An empty line, or the end of the
// input, is a frame with nothing touched.
using System;
using System.Collections.Generic;
using System.Globalization;
using Sce.PlayStation.Core.Input;

namespace Sce.PlayStation.Core.Environment
{
	public static class SystemEvents
	{
		public static void CheckEvents()
		{
			string linea = Console.In.ReadLine() ?? "";
			var dedos = new List<Vector2>();
			GamePadButtons botones = 0;
			foreach (var token in linea.Split(new[] { ' ', '\t' }, StringSplitOptions.RemoveEmptyEntries))
			{
				var xy = token.Split(',');
				if (xy.Length == 2)
					dedos.Add(new Vector2(float.Parse(xy[0], CultureInfo.InvariantCulture), float.Parse(xy[1], CultureInfo.InvariantCulture)));
				else
					botones |= (GamePadButtons)Enum.Parse(typeof(GamePadButtons), token);
			}
			Touch.Fotograma(dedos);
			GamePad.Fotograma(botones);
		}
	}
}

namespace Sce.PlayStation.Core.Input
{
	public enum TouchStatus { Down, Move }

	public struct TouchData
	{
		public int ID;
		public TouchStatus Status;
		/// -0.5 at the panel's left edge, 0.5 at its right.
		public float X;
		/// -0.5 at the panel's top edge, 0.5 at its bottom.
		public float Y;
	}

	public static class Touch
	{
		const float AnchoPanel = 960, AltoPanel = 544;
		static List<TouchData> actuales = new List<TouchData>();

		public static List<TouchData> GetData(int deviceIndex) { return actuales; }

		internal static void Fotograma(List<Vector2> dedos)
		{
			var nuevos = new List<TouchData>();
			for (int i = 0; i < dedos.Count; i++)
				nuevos.Add(new TouchData {
					ID = i,
					Status = i < actuales.Count ? TouchStatus.Move : TouchStatus.Down,
					X = dedos[i].X / AnchoPanel - 0.5f,
					Y = dedos[i].Y / AltoPanel - 0.5f
				});
			actuales = nuevos;
		}
	}

	[Flags]
	public enum GamePadButtons
	{
		Left = 1, Up = 2, Right = 4, Down = 8, Square = 16, Cross = 32, Circle = 64, Triangle = 128,
		L = 256, R = 512, Start = 1024, Select = 2048
	}

	public struct GamePadData
	{
		public GamePadButtons Buttons;
	}

	public static class GamePad
	{
		static GamePadData actual;

		public static GamePadData GetData(int deviceIndex) { return actual; }

		internal static void Fotograma(GamePadButtons botones) { actual = new GamePadData { Buttons = botones }; }
	}
}

// Plain stand-in for the console SDK (Sce.PlayStation.Core), which can't be had off the device.
// This file: the speaker. A sound needs its file; a player "plays" by writing one line naming the
// file to standard output, and is stopped at once.
using System;
using System.IO;

namespace Sce.PlayStation.Core.Audio
{
	public enum SoundStatus { Stopped }

	public class Sound : IDisposable
	{
		internal readonly string Archivo;
		public Sound(string filename) { Archivo = Altavoz.Comprobar(filename); }
		public SoundPlayer CreatePlayer() { return new SoundPlayer(Archivo); }
		public void Dispose() { }
	}

	public class Bgm : IDisposable
	{
		internal readonly string Archivo;
		public Bgm(string filename) { Archivo = Altavoz.Comprobar(filename); }
		public BgmPlayer CreatePlayer() { return new BgmPlayer(Archivo); }
		public void Dispose() { }
	}

	public class SoundPlayer : IDisposable
	{
		readonly string archivo;
		internal SoundPlayer(string archivo) { this.archivo = archivo; }
		public float Volume { get; set; }
		public float PlaybackRate { get; set; }
		public float Pan { get; set; }
		public SoundStatus Status { get { return SoundStatus.Stopped; } }
		public void Play() { Altavoz.Sonar("sound", archivo); }
		public void Dispose() { }
	}

	public class BgmPlayer : IDisposable
	{
		readonly string archivo;
		internal BgmPlayer(string archivo) { this.archivo = archivo; }
		public float Volume { get; set; }
		public bool Loop { get; set; }
		public void Play() { Altavoz.Sonar("music", archivo); }
		public void Stop() { }
		public void Dispose() { }
	}

	static class Altavoz
	{
		internal static string Comprobar(string archivo)
		{
			if (!File.Exists(archivo))
				throw new FileNotFoundException("Sound file not found", archivo);
			return archivo;
		}

		internal static void Sonar(string tipo, string archivo) { Console.WriteLine(tipo + ": " + archivo); }
	}
}

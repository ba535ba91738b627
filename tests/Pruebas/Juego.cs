using System;
using System.IO;
using Sce.PlayStation.Core.Environment;
using Sce.PlayStation.Core.Graphics;
using EngineD;
using Xunit;

// The engine keeps its state in statics: tests run one at a time.
[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace Pruebas
{
	/// Drives the game frame by frame as AppMain and Motor2D.Motor.Iniciar do, with each frame's
	/// touch panel given as an input line of the stand-in.
	static class Juego
	{
		public static Motor2D.Motor Motor;

		/// Starts the game as the program does, or, once it is built in this process, from a clean
		/// engine and a fresh main scene.
		public static void Arrancar()
		{
			if (Motor == null)
			{
				Motor = new Motor2D.Motor(new GraphicsContext(), false);
				MotorEntrada.Eventos.Inicializar(Motor.Camara.ViewportWidth, Motor.Camara.ViewportHeight);
				Engine.Motor.MotorBase = Motor;
				Engine.Motor.ConstruirMotor("PSVita", (int)Motor.Camara.ViewportWidth, (int)Motor.Camara.ViewportHeight, "en");
			}
			else
			{
				MotorD.EscenaActual.DestruirEscenaInterno();
				MotorD.HacerLimpieza();
				MotorD.EscenaActual = new GameV.EscenaPrincipal();
				MotorD.EscenaActual.ConstruirEscenaInterno();
				MotorD.EscenaActual.ConstruirEscena();
			}
			Fotograma("");
		}

		/// One frame: the stand-in reads the line, the input is raised, the engine steps 1/60 s.
		public static void Fotograma(string linea = "")
		{
			Console.SetIn(new StringReader(linea + "\n"));
			SystemEvents.CheckEvents();
			MotorEntrada.Eventos.LanzarEntrada();
			Engine.Motor.NuevoFotograma(Motor, new Motor2D.FrameEventArgs { SegundosTranscurridos = 1 / 60f });
		}

		public static void Fotogramas(int n)
		{
			for (int i = 0; i < n; i++)
				Fotograma();
		}

		/// Runs frames until the condition holds; fails after the given number of frames.
		public static void Hasta(Func<bool> condicion, int maximo = 1200)
		{
			for (int i = 0; !condicion(); i++)
			{
				Assert.True(i < maximo, "condition not reached in " + maximo + " frames");
				Fotograma();
			}
		}

		/// Asks for a scene change as the game does and runs frames until that scene's file is in.
		public static void Escena(string nombre)
		{
			GameV.Funciones.Escena_Cambiar(nombre);
			Hasta(() => MotorD.EscenaActual.NombreEscena == nombre && !MotorD.EscenaActual.EscenaHayQueCambiar);
		}

		/// Starts the game, goes to that level and touches the setup panel's OK: the round runs.
		public static void Ronda(int nivel)
		{
			Arrancar();
			Escena("Escena_" + nivel);
			Tocar("selector_CANCEL");
			Hasta(() => !GameV.Variables.Panel_Activo);
		}

		/// From now on, what the stand-in's speaker prints ("sound: …", "music: …") goes to the
		/// returned writer.
		public static StringWriter Escuchar()
		{
			var salida = new StringWriter();
			Console.SetOut(salida);
			return salida;
		}

		/// The panel pixel that shows game point (x, y), as an input token.
		public static string Punto(float x, float y)
		{
			float px = (x - MotorEntrada.Propiedades.DesplazamientoX) / MotorEntrada.Propiedades.AnchoViewport * 960;
			float py = (y - MotorEntrada.Propiedades.DesplazamientoY) / MotorEntrada.Propiedades.AltoViewport * 544;
			return px.ToString(System.Globalization.CultureInfo.InvariantCulture) + "," + py.ToString(System.Globalization.CultureInfo.InvariantCulture);
		}

		/// A finger down on game point (x, y) for one frame, then lifted.
		public static void Tocar(float x, float y)
		{
			Fotograma(Punto(x, y));
			Fotograma();
		}

		/// Touches the middle of the first sprite of that name.
		public static void Tocar(string sprite)
		{
			var s = MotorD.Sprites[sprite][0];
			Tocar(s.X + s.Ancho / 2, s.Y + s.Alto / 2);
		}
	}
}

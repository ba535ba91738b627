using System;
using System.Collections.Generic;
using MotorEntrada;
using Xunit;

namespace Pruebas
{
	public class EntradaTests
	{
		/// Runs the frames with a recorder on the input's touch events and returns "kind id x y" for each, in game coordinates.
		internal static List<string> Toques(params string[] lineas)
		{
			var registro = new List<string>();
			EventHandler<ToqueEvento> empieza = (s, e) => registro.Add(string.Format(System.Globalization.CultureInfo.InvariantCulture, "E{0} {1:0.0} {2:0.0}", e.ID, e.X, e.Y));
			EventHandler<ToqueEvento> mueve = (s, e) => registro.Add(string.Format(System.Globalization.CultureInfo.InvariantCulture, "M{0} {1:0.0} {2:0.0}", e.ID, e.X, e.Y));
			EventHandler<ToqueEvento> termina = (s, e) => registro.Add(string.Format(System.Globalization.CultureInfo.InvariantCulture, "T{0} {1:0.0} {2:0.0}", e.ID, e.X, e.Y));
			Eventos.ToqueEmpieza += empieza;
			Eventos.ToqueMueve += mueve;
			Eventos.ToqueTermina += termina;
			try
			{
				foreach (var linea in lineas)
					Juego.Fotograma(linea);
			}
			finally
			{
				// The events are static, so the recorders are removed even when a frame throws;
				// otherwise later tests would keep logging into this list.
				Eventos.ToqueEmpieza -= empieza;
				Eventos.ToqueMueve -= mueve;
				Eventos.ToqueTermina -= termina;
			}
			return registro;
		}

		[Fact]
		public void LosDedosBajanSeMuevenYSeLevantanEnCoordenadasDeJuegoConSuID()
		{
			Juego.Arrancar();
			// The panel centre (480,272) maps to (512,384), and across the panel x runs from
			// -165.6 to 1189.6 and y from 0 to 768. In the second line, finger 0 moves and finger
			// 1 goes down. The empty last line lifts both fingers at their last points.
			Assert.Equal(new[] { "E0 512.0 384.0", "M0 -165.6 0.0", "E1 1189.6 768.0", "M0 -165.6 0.0", "M1 512.0 0.0", "T0 -165.6 0.0", "T1 512.0 0.0" },
				Toques("480,272", "0,0 960,544", "0,0 480,0", ""));
		}
	}
}

/*
 * These tests check screen fitting and colour conversion. The camera keeps the game's aspect on
 * any screen by widening the view along one axis and centring the game with a negative offset.
 * Changing the resolution rebuilds the camera and the touch mapping, and ColorAvanzado converts
 * between float, byte, percent and HSV forms.
 */
using Motor2D;
using Sce.PlayStation.Core;
using Xunit;

namespace Pruebas
{
	public class ResolucionTests
	{
		[Fact]
		public void CambioDeResolucionRehaceLaCamaraYElMapaDeLaEntrada()
		{
			Juego.Arrancar();
			var antes = Juego.Motor.Camara;
			try
			{
				// On a portrait screen the height grows to 1024 × 1024 / 768 ≈ 1365.3, and a touch
				// at 0,0 maps to half of 768 − 1365.3 ≈ −298.7.
				Engine.Motor.CambioDeResolucion(768, 1024);
				Assert.NotSame(antes, Juego.Motor.Camara);
				Assert.Equal(1365.3, Juego.Motor.Camara.ViewportHeight, 0.1);
				Assert.Equal(new[] { "E0 0.0 -298.7", "T0 0.0 -298.7" }, EntradaTests.Toques("0,0", ""));
			}
			finally
			{
				// The default resolution is restored even if an assert fails, so later tests see
				// the usual camera.
				Engine.Motor.CambioDeResolucion(960, 544);
			}
		}

		[Fact]
		public void ReglaDeTres()
		{
			// 50 × 100 / 200 = 25.
			Assert.Equal(25f, Engine.Motor.ReglaDeTres(50, 200, 100));
		}

		/// The point of clip space where the camera shows game point (x, y).
		static Vector3 Clip(Camara camara, float x, float y)
		{
			var punto = new Vector3(x, y, 0);
			camara.ViewProjection.TransformPoint(ref punto, out var clip);
			return clip;
		}

		[Fact]
		public void CrearCamaraCentraElJuegoEnUnaPantallaMasAncha()
		{
			// Height 768 is kept, width becomes 768 × 960 / 544 ≈ 1355.3, and the offset is (1024
			// − 1355.3) / 2 ≈ −165.6.
			var camara = Camara.CrearCamara(960, 544, 1024, 768, 1, 1000000, false);
			Assert.Equal(1355.3, camara.ViewportWidth, 0.1);
			Assert.Equal(768, camara.ViewportHeight, 0.1);
			Assert.Equal(-165.6, camara.DesplazamientoX, 0.1);
			Assert.Equal(0, camara.DesplazamientoY, 0.1);

			// The game centre lands at clip (0, 0) and the offset corner at the top-left, (−1, 1).
			var centro = Clip(camara, 512, 384);
			var esquina = Clip(camara, camara.DesplazamientoX, camara.DesplazamientoY);
			Assert.Equal(0, centro.X, 0.001);
			Assert.Equal(0, centro.Y, 0.001);
			Assert.Equal(-1, esquina.X, 0.001);
			Assert.Equal(1, esquina.Y, 0.001);
		}

		[Fact]
		public void LaCamaraPerspectivaPoneDelanteElPuntoQueMira()
		{
			var camara = Camara.CrearCamara(960, 544, 1, 10000, true);
			camara.Z = -1000;

			// The origin, 1000 ahead of the camera, has w 1000 and lies in the middle of the screen.
			var centro = Clip(camara, 0, 0);
			Assert.Equal(1000, camara.ViewProjection.M44, 0.01);
			Assert.Equal(0, centro.X, 0.001);
			Assert.Equal(0, centro.Y, 0.001);
			// Depth divided by w lies between −1 and 1, so the point is between the near and far
			// planes.
			Assert.InRange(centro.Z / camara.ViewProjection.M44, -1, 1);
		}

		[Fact]
		public void ColorAvanzadoIdaYVueltaEntreRGBBytePorcentajeYHSV()
		{
			var color = new ColorAvanzado();
			// Every byte value of a channel survives a write and read.
			for (int b = 0; b < 256; b++)
			{
				color.Gb = (byte)b;
				Assert.Equal(b, color.Gb);
			}
			color.AsignarRGBAf(1, 0.5f, 0.25f, 1);
			// The bytes are truncated: 0.5 × 255 = 127.5 gives 127, and 0.25 × 255 = 63.75 gives
			// 63.
			Assert.Equal(new byte[] { 255, 127, 63, 255 }, new[] { color.Rb, color.Gb, color.Bb, color.Ab });
			Assert.Equal(new[] { 100f, 50f, 25f, 100f }, new[] { color.Rp, color.Gp, color.Bp, color.Ap });
			color.Bp = 40;
			Assert.Equal(0.4f, color.Bf);

			color.AsignarRGBAb(255, 128, 0, 255);
			// Green at 128/255 ≈ 0.502 gives hue 60 × 0.502 ≈ 30.
			Assert.Equal(new[] { 30, 100, 100 }, new[] { color.Hn, color.Sn, color.Vn });
			color.Hn = 240;
			Assert.Equal(new[] { 0f, 0f, 1f }, new[] { color.Rf, color.Gf, color.Bf });
			color.Sn = 50;
			color.Vn = 50;
			Assert.Equal(new[] { 240, 50, 50 }, new[] { color.Hn, color.Sn, color.Vn });
			// V 50 makes the top channel 0.5, and S 50 puts the others at 0.5 × (1 − 0.5) = 0.25.
			Assert.Equal(new[] { 0.25f, 0.25f, 0.5f }, new[] { color.Rf, color.Gf, color.Bf });

			// H 1 is 360°: red again.
			color.AsignarHSV(1, 1, 1);
			Assert.Equal(new[] { 1f, 0f, 0f }, new[] { color.Rf, color.Gf, color.Bf });
		}
	}
}

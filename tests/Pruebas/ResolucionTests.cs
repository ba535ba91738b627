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
				Engine.Motor.CambioDeResolucion(768, 1024);
				Assert.NotSame(antes, Juego.Motor.Camara);
				Assert.Equal(1365.3, Juego.Motor.Camara.ViewportHeight, 0.1);
				Assert.Equal(new[] { "E0 0.0 -298.7", "T0 0.0 -298.7" }, EntradaTests.Toques("0,0", ""));
			}
			finally
			{
				Engine.Motor.CambioDeResolucion(960, 544);
			}
		}

		[Fact]
		public void ReglaDeTres()
		{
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
		public void CrearCamaraCentraElJuegoEnUnaPantallaMasAnchaYEnUnaMasAlta()
		{
			var ancha = Camara.CrearCamara(960, 544, 1024, 768, 1, 1000000, false);
			Assert.Equal(1355.3, ancha.ViewportWidth, 0.1);
			Assert.Equal(768, ancha.ViewportHeight, 0.1);
			Assert.Equal(-165.6, ancha.DesplazamientoX, 0.1);
			Assert.Equal(0, ancha.DesplazamientoY, 0.1);

			var alta = Camara.CrearCamara(768, 1024, 1024, 768, 1, 1000000, false);
			Assert.Equal(1024, alta.ViewportWidth, 0.1);
			Assert.Equal(1365.3, alta.ViewportHeight, 0.1);
			Assert.Equal(0, alta.DesplazamientoX, 0.1);
			Assert.Equal(-298.7, alta.DesplazamientoY, 0.1);

			foreach (var camara in new[] { ancha, alta })
			{
				var centro = Clip(camara, 512, 384);
				var esquina = Clip(camara, camara.DesplazamientoX, camara.DesplazamientoY);
				Assert.Equal(0, centro.X, 0.001);
				Assert.Equal(0, centro.Y, 0.001);
				Assert.Equal(-1, esquina.X, 0.001);
				Assert.Equal(1, esquina.Y, 0.001);
			}
		}

		[Fact]
		public void ColorAvanzadoIdaYVueltaEntreRGBBytePorcentajeYHSV()
		{
			var color = new ColorAvanzado();
			for (int b = 0; b < 256; b++)
			{
				color.Gb = (byte)b;
				Assert.Equal(b, color.Gb);
			}
			color.AsignarRGBAf(1, 0.5f, 0.25f, 1);
			Assert.Equal(new byte[] { 255, 127, 63, 255 }, new[] { color.Rb, color.Gb, color.Bb, color.Ab });
			Assert.Equal(new[] { 100f, 50f, 25f, 100f }, new[] { color.Rp, color.Gp, color.Bp, color.Ap });
			color.Bp = 40;
			Assert.Equal(0.4f, color.Bf);

			color.AsignarRGBAb(255, 128, 0, 255);
			Assert.Equal(new[] { 30, 100, 100 }, new[] { color.Hn, color.Sn, color.Vn });
			color.Hn = 240;
			Assert.Equal(new[] { 0f, 0f, 1f }, new[] { color.Rf, color.Gf, color.Bf });
			color.Sn = 50;
			color.Vn = 50;
			Assert.Equal(new[] { 240, 50, 50 }, new[] { color.Hn, color.Sn, color.Vn });
			Assert.Equal(new[] { 0.25f, 0.25f, 0.5f }, new[] { color.Rf, color.Gf, color.Bf });
		}
	}
}

using System.Collections.Generic;
using System.Reflection;
using Motor2D;
using Sce.PlayStation.Core.Graphics;
using Xunit;

namespace Pruebas
{
	public class LucesTests
	{
		[Fact]
		public void LuzDesdeFloatsCambiaLaLuz2DQueYaTieneEseIndiceOLaAmbiental()
		{
			var motor = new Motor(new GraphicsContext(), false);
			var luz = new Luz();
			motor.PonerLuz2D(luz);
			motor.LuzDesdeFloats(255, 0, 0, 7, 8, 9, 0, 300, false, 0);
			Assert.Equal(new[] { 1f, 7, 8, 9, 300 }, new[] { luz.Color.Rf, luz.X, luz.Y, luz.Z, luz.FactorDistancia });

			// An ambient colour leaves the lights as they are.
			motor.LuzDesdeFloats(0, 255, 0, 1, 1, 1, 0, 1, true, 0, true);
			motor.LuzDesdeFloats(0, 0, 255, 1, 1, 1, 0, 1, false, 0, true);
			Assert.Equal(new[] { 0f, 1, 0 }, new[] { motor.LuzAmbiental3D.Rf, motor.LuzAmbiental3D.Gf, motor.LuzAmbiental3D.Bf });
			Assert.Equal(new[] { 0f, 0, 1 }, new[] { motor.LuzAmbiental2D.Rf, motor.LuzAmbiental2D.Gf, motor.LuzAmbiental2D.Bf });
			Assert.Equal(new[] { 0f, 7 }, new[] { motor.Luz3D.X, luz.X });
		}

		[Fact]
		public void ElMapaDeLucesSumaLasLucesHastaElMaximoYSeVuelveACalcular()
		{
			var luz = new Luz { FactorDistancia = 8000 };
			luz.Color.AsignarRGBAf(1, 1, 1, 1);
			// The map's pixels as CalcularMapa computes them, before they go to the texture.
			MapaLuz Nuevo() => new MapaLuz(1, 1, 1, 1, 0, 0, 1, 0, 1, ModoRepeticion.Borde);
			byte[] Pixeles(MapaLuz mapa, params Luz[] luces)
			{
				typeof(MapaLuz).GetMethod("GenerarData", BindingFlags.NonPublic | BindingFlags.Instance, new[] { typeof(Luz[]) }).Invoke(mapa, new object[] { luces });
				return (byte[])typeof(MapaLuz).GetField("data", BindingFlags.NonPublic | BindingFlags.Instance).GetValue(mapa);
			}

			// One light gives 200 at the pixel; two give 400, held at 255.
			Assert.Equal(new byte[] { 200, 200, 200, 0 }, Pixeles(Nuevo(), luz));
			Assert.Equal(new byte[] { 255, 255, 255, 0 }, Pixeles(Nuevo(), luz, luz));

			// Worked out again once the first result went to its texture, it starts from a dark map.
			var mapa = Nuevo();
			mapa.CalcularMapa(new List<Luz> { luz, luz });
			Assert.Equal(new byte[] { 200, 200, 200, 0 }, Pixeles(mapa, luz));
		}
	}
}

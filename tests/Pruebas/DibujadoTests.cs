using System;
using System.Collections.Generic;
using System.IO;
using Motor2D;
using Sce.PlayStation.Core.Graphics;
using Xunit;

namespace Pruebas
{
	/// Frames drawn by the renderer's own loop, Motor.Iniciar, on a fresh renderer.
	public class DibujadoTests
	{
		class Parada : Exception { }

		/// Lets Iniciar draw its first frame (the loading sprite and what the test put) and stops it
		/// at the second; returns the draw calls made.
		static int PrimerFotograma(Motor motor, GraphicsContext contexto)
		{
			int llamadas = 0;
			Console.SetIn(new StringReader(""));
			motor.NuevoFotograma += (s, e) => { if (++llamadas == 2) throw new Parada(); };
			Assert.Throws<Parada>(() => motor.Iniciar());
			return contexto.LlamadasDrawArrays;
		}

		[Fact]
		public void UnSpriteIluminadoSeDibujaConElMapaDeLucesSeleccionado()
		{
			var contexto = new GraphicsContext();
			var motor = new Motor(contexto, false);
			motor.PonerLuz2D(new Luz { X = 100, Y = 100, FactorDistancia = 5000 });
			motor.SeleccionarMapaDeLuces(motor.GenerarMapaDeLuces(16, 16, 960, 544, 0, 0, 1, 0, 10, ModoRepeticion.Borde));
			motor.PonerSprite(new Sprite("/Application/Texturas/logo.png") { Iluminado = true }, OrdenRenderizado.Primero);

			Assert.Equal(2, PrimerFotograma(motor, contexto));
		}

		[Fact]
		public void LasMascarasDeCadaCapaSeDibujan()
		{
			var contexto = new GraphicsContext();
			var motor = new Motor(contexto, false);
			var fondo = new Sprite("/Application/Texturas/logo.png");
			motor.PonerMascara(new MaskedSprite("/Application/Texturas/loading.png", "/Application/Texturas/logo.png", fondo), OrdenRenderizado.Primero);
			motor.PonerMascara(new MaskedSprite("/Application/Texturas/logo.png", "/Application/Texturas/loading.png", fondo), OrdenRenderizado.Segundo);

			// The loading sprite and one mask in each layer.
			Assert.Equal(3, PrimerFotograma(motor, contexto));
		}

		[Fact]
		public void ElTamanoDeUnTextoTomaLaLetraMasAlta()
		{
			var sprite = new Sprite {
				Fuente = new Dictionary<char, LetraFuente> {
					['A'] = new LetraFuente { Alto = 64, Ancho = 40 },
					['b'] = new LetraFuente { Alto = 32, Ancho = 30 }
				},
				Texto = "Ab"
			};
			Assert.Equal(new[] { 70f, 64 }, new[] { sprite.AnchoTexto, sprite.AltoTexto });
			sprite.AltoTexto = 128;
			Assert.Equal(140, sprite.AnchoTexto);
			sprite.AnchoTexto = 70;
			Assert.Equal(64, sprite.AltoTexto);
		}
	}
}

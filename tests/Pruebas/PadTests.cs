using EngineD;
using Xunit;

namespace Pruebas
{
	public class PadTests
	{
		static MotorD.SpriteC Elemento(float x, float y)
		{
			return new MotorD.SpriteC("pad", "loading.png", x, y, 100, 100, 1) { Visible = false };
		}

		[Fact]
		public void ElPadNavegaElMenuYAccionaSuElemento()
		{
			Juego.Arrancar();
			MotorD.UsaPad = false;
			var escena = MotorD.EscenaActual;
			escena.UsarPad = true;
			int accionados = 0;
			// List 1 lies below list 2: Down (Y -1) goes from list 2 to list 1.
			MotorD.SpriteC a1 = Elemento(0, 500), a2 = Elemento(500, 500), b1 = Elemento(0, 200), b2 = Elemento(200, 200), b3 = Elemento(700, 200);
			escena.PadBotonesSprites.ElementoAgregar(1, 1, a1, () => accionados++);
			escena.PadBotonesSprites.ElementoAgregar(1, 2, a2, () => accionados++, Bloqueado: true);
			escena.PadBotonesSprites.ElementoAgregar(2, 1, b1, () => { }, Inicial: true);
			escena.PadBotonesSprites.ElementoAgregar(2, 2, b2, () => { });
			escena.PadBotonesSprites.ElementoAgregar(2, 3, b3, () => { });

			// The first Right only shows the highlight.
			Juego.Fotograma("Right");
			Juego.Fotograma();
			Assert.True(b1.Visible);
			// Held for two frames, Right moves once.
			Juego.Fotograma("Right");
			Juego.Fotograma("Right");
			Assert.False(b1.Visible);
			Assert.True(b2.Visible);
			Assert.Equal(2, escena.PadBotonesSprites.PosicionActual);
			// Down: the element of list 1 whose centre is nearest (50 against 550 from 250).
			Juego.Fotograma("Down");
			Assert.False(b2.Visible);
			Assert.True(a1.Visible);
			Assert.Equal(1, escena.PadBotonesSprites.ListaActual);

			// Cross held for two frames runs the function once; a locked element does nothing.
			Juego.Fotograma("Cross");
			Juego.Fotograma("Cross");
			Assert.Equal(1, accionados);
			Juego.Fotograma("Right");
			Juego.Fotograma("Cross");
			Assert.True(a2.Visible);
			Assert.Equal(1, accionados);

			// A touch hides the highlight.
			Juego.Tocar(900, 700);
			Assert.False(a2.Visible);
			Assert.False(MotorD.UsaPad);

			// With UsarPad off the pad is not read.
			MotorEntrada.Propiedades.UsarPad = false;
			Juego.Fotograma("Left");
			Juego.Fotograma("Cross");
			Assert.False(a2.Visible);
			Assert.False(MotorD.UsaPad);
		}

		class EscenaPad : GameV.EscenaPrincipal
		{
			public string Pulsados = "";
			public override void PadBotonB(bool Pulsado) { Pulsados += "B" + Pulsado + " "; }
			public override void PadBotonC(bool Pulsado) { Pulsados += "C" + Pulsado + " "; }
			public override void PadBotonD(bool Pulsado) { Pulsados += "D" + Pulsado + " "; }
			public override void PadBotonStart(bool Pulsado) { Pulsados += "Start" + Pulsado + " "; }
			public override void PadBotonSelect(bool Pulsado) { Pulsados += "Select" + Pulsado + " "; }
		}

		[Fact]
		public void LosBotonesLleganALaEscenaMientrasSiguenPulsados()
		{
			Juego.Arrancar();
			var escena = new EscenaPad();
			MotorD.EscenaActual = escena;
			MotorEntrada.Propiedades.UsarPad = true;

			Juego.Fotograma("Circle Start");
			Juego.Fotograma("Square Triangle Start Select");
			Juego.Fotograma();
			Assert.Equal("BTrue StartTrue CTrue DTrue StartFalse SelectTrue ", escena.Pulsados);
		}
	}
}

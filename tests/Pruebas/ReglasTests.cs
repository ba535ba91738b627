using EngineD;
using GameV;
using Xunit;

namespace Pruebas
{
	/// The game rules that play rests on: Funciones.Operacion, the score and the record.
	public class ReglasTests
	{
		[Fact]
		public void OperacionRechazaLoQueNoVale()
		{
			Juego.Ronda(1);
			// (num_1, num_2, value, operator): below zero, inexact division, over num_2 in level 1,
			// over 99999, and anything while a panel is up.
			var casos = new[] { (3, 5, 5, 2), (7, 9, 2, 4), (8, 10, 5, 1), (99999, 200000, 1, 1), (2, 4, 2, 1) };
			foreach (var (n1, n2, valor, operador) in casos)
			{
				Variables.num_1 = n1;
				Variables.num_2 = n2;
				Variables.Animales_Activos = 1;
				Variables.Panel_Activo = n1 == 2;
				MotorD.Sprites["num_1"][0].Texto = n1.ToString();
				var salida = Juego.Escuchar();

				Assert.Equal(-1, Funciones.Operacion(valor, operador));
				Assert.Equal(n1, Variables.num_1);
				Assert.Equal(n1.ToString(), MotorD.Sprites["num_1"][0].Texto);
				Assert.Equal(0, Variables.Score);
				Assert.Equal("sound: /Application/Sonido/rebote_1.wav", salida.ToString().Trim());
			}
		}

		[Fact]
		public void UnAciertoSinBonusEsperaAlUltimoAnimalParaLaSiguienteCuenta()
		{
			Juego.Ronda(2);
			Variables.Bonus_Activos = 0;
			Variables.num_1 = 3;
			Variables.num_2 = 5;
			Variables.Animales_Activos = 2;
			float tiempo = Variables.Time;

			Assert.Equal(1, Funciones.Operacion(2, 1));
			Assert.Equal(10, Variables.Score);
			Assert.Equal(tiempo, Variables.Time);
			Assert.False(Variables.Operacion_Activa);
			Assert.Equal("", MotorD.Sprites["num_1"][0].Texto);

			// The last animal finds no sum open: it is refused and brings the next numbers.
			var salida = Juego.Escuchar();
			Assert.Equal(-1, Funciones.Operacion(1, 1));
			Assert.Contains("rebote_1.wav", salida.ToString());
			Assert.True(Variables.Operacion_Activa);
			Assert.Equal(Variables.num_1.ToString(), MotorD.Sprites["num_1"][0].Texto);
			Assert.Equal(10, Variables.Score);
		}

		[Fact]
		public void SinSuperarElRecordNoSeGuarda()
		{
			Juego.Ronda(5);
			int indice = Funciones.Record_Array_Indice();
			Vault.Datos.Record[indice] = 50;
			Vault.Guardar("Datos");
			Variables.Record = 50;
			Variables.Score = 40;
			var salida = Juego.Escuchar();
			Variables.Time = 0;
			Juego.Hasta(() => MotorD.Sprites.ContainsKey("panel_final"));

			Assert.Contains("sound: /Application/Sonido/elefante.wav", salida.ToString());
			Assert.False(MotorD.Sprites["new_record"][0].Visible);
			Assert.Equal(50, Variables.Record);
			Assert.Equal("50", MotorD.Sprites["Record"][0].Texto);
			Vault.Datos = null;
			Vault.Cargar("Datos");
			Assert.Equal(50, Vault.Datos.Record[indice]);
		}
	}
}

/*
 * Checks a cold start: with the save file deleted and no data in memory, the game reaches the
 * logo, asks for Escena_Comienzo and writes default save data to the file.
 */
using System.IO;
using EngineD;
using GameV;
using Xunit;

namespace Pruebas
{
	public class ArranqueTests
	{
		[Fact]
		public void ElArranqueLlegaAlTituloYGuardaLosDatosPorDefecto()
		{
			File.Delete("/Documents/Datos");
			Vault.Datos = null;
			Juego.Arrancar();

			Assert.True(MotorD.SpritesDefinidos.ContainsKey("logo_nebula"));
			Juego.Hasta(() => MotorD.Sprites.ContainsKey("logo_nebula"));
			var logo = MotorD.Sprites["logo_nebula"][0];
			Juego.Hasta(() => logo.Alpha == 100);
			Juego.Hasta(() => MotorD.EscenaActual.EscenaHayQueCambiar);
			Assert.Equal("Escena_Comienzo", MotorD.EscenaActual.EscenaCambiarNombre);

			Assert.True(File.Exists("/Documents/Datos"));
			// With the memory copy cleared first, the asserts below can only check what Cargar
			// read back from the file.
			Vault.Datos = null;
			Vault.Cargar("Datos");
			Assert.Equal(1, Vault.Datos.Musica_Guardada);
			Assert.Equal(60f, Vault.Datos.Tiempo_Segundos);
			Assert.Equal(31, Vault.Datos.Record.Length);
			Assert.All(Vault.Datos.Record, r => Assert.Equal(0, r));

			// The change shows the loading sprite on its first frame.
			Juego.Fotograma();
			Assert.True(MotorD.Sprites.ContainsKey("loading"));
		}
	}
}

/*
 * Each test drives the real game through the Juego helper, either from startup or straight into a
 * scene or round, and then checks the shared static state: the sprite table in MotorD, Variables,
 * Tutorial_Variables and Vault. Because that state is static and outlives a test, tests that
 * depend on a saved record delete /Documents/Datos before or after they run. Output is captured
 * with Juego.Escuchar before the action under test, so the text it returns holds the music and
 * sound lines that action caused.
 */
using System.IO;
using System.Reflection;
using EngineD;
using GameV;
using Xunit;

namespace Pruebas
{
	/// What the game offers, each played frame by frame with touches, as AppMain runs them.
	public class PartidaTests
	{
		/// The music the speaker is playing, or null when it is stopped.
		static object MusicaActual()
		{
			// The field is private and static, so it is read by reflection and GetValue gets null
			// as its instance.
			return typeof(MotorAudio.MotorAudio).GetField("musicaActual", BindingFlags.NonPublic | BindingFlags.Static).GetValue(null);
		}

		static bool Hay(string sprite)
		{
			// True only when the name has at least one live sprite; a key left with an empty list
			// counts as gone.
			return MotorD.Sprites.TryGetValue(sprite, out var lista) && lista.Count > 0;
		}

		[Fact]
		public void ElMenuLlevaAlNivelElegido()
		{
			// Listening starts before Arrancar so the music started at startup is in the captured
			// text.
			var salida = Juego.Escuchar();
			Juego.Arrancar();
			Juego.Hasta(() => MotorD.Sprites.ContainsKey("Start"));
			Assert.Contains("music: /Application/Sonido/bombaclot.mp3", salida.ToString());
			Juego.Hasta(() => Variables.Btn_en_Centro);

			Juego.Tocar("Start");
			Juego.Hasta(() => Variables.Niveles_Activos && MotorD.Sprites.ContainsKey("Selector_5"));
			// Once the level selectors are up, Start has moved to an X beyond 1194.
			Assert.True(MotorD.Sprites["Start"][0].X > 1194);

			Juego.Tocar("Selector_3");
			Juego.Hasta(() => MotorD.EscenaActual.NombreEscena == "Escena_3");
			Assert.Equal(3, Variables.Nivel);
			Assert.True(MotorD.Sprites.ContainsKey("Panel"));
		}

		[Fact]
		public void ElTutorialPasaPaginasCambiaLaMusicaYVuelveAlMenu()
		{
			Juego.Arrancar();
			Juego.Escena("Escena_0");
			for (int pagina = 1; pagina <= 4; pagina++)
			{
				if (pagina > 1)
					Juego.Tocar("next");
				Juego.Hasta(() => Tutorial_Variables.Pagina_Activa && !Tutorial_Variables.Bloqueo);
				// Each page that becomes current settles at X -170.
				Assert.Equal(-170, MotorD.Sprites["tutorial_" + pagina][0].X);
			}
			Assert.Equal(4, Tutorial_Variables.Pagina_Actual);
			Assert.True(MotorD.Sprites["tutorial_5"][0].Visible);

			Juego.Tocar("back");
			Juego.Hasta(() => Tutorial_Variables.Pagina_Activa);
			Assert.Equal(3, Tutorial_Variables.Pagina_Actual);
			// Going back sends the page that was current out to X 1194, while page 3 becomes
			// current again.
			Assert.Equal(1194, MotorD.Sprites["tutorial_4"][0].X);
			Assert.False(MotorD.Sprites["tutorial_5"][0].Visible);
			Assert.True(MotorD.Sprites["tutorial_2"][0].Visible);
			// Forward again: page 5 is there already and is not made twice.
			Juego.Tocar("next");
			Juego.Hasta(() => Tutorial_Variables.Pagina_Activa && !Tutorial_Variables.Bloqueo);
			Assert.Single(MotorD.Sprites["tutorial_5"]);
			Juego.Tocar("back");
			Juego.Hasta(() => Tutorial_Variables.Pagina_Activa);

			// The first touch on the music button stops the music and shows the off icon; the
			// second touch plays it again.
			Juego.Tocar("tutorial_music_on");
			Assert.Null(MusicaActual());
			Assert.True(MotorD.Sprites["tutorial_music_off"][0].Visible);
			var salida = Juego.Escuchar();
			Juego.Tocar("tutorial_music_on");
			Assert.NotNull(MusicaActual());
			Assert.False(MotorD.Sprites["tutorial_music_off"][0].Visible);
			Assert.True(MotorD.Sprites["tutorial_music_on"][0].Visible);
			Assert.Contains("music: /Application/Sonido/naked_nymphs.mp3", salida.ToString());

			Juego.Tocar("menu");
			Juego.Hasta(() => MotorD.EscenaActual.NombreEscena == "Escena_Comienzo_2" && MotorD.Sprites.ContainsKey("Selector_0"));
		}

		[Fact]
		public void ElPanelEligeTiempoYMusicaYEmpiezaLaRonda()
		{
			Juego.Arrancar();
			Juego.Escena("Escena_2");
			Assert.True(Variables.Panel_Activo);
			// Level 2 at 90 s keeps its record at (2 - 1) * 6 + 90 / 30 - 1.
			Vault.Datos.Record[8] = 77;

			Juego.Tocar("selector_t_90");
			Assert.Equal(90f, Vault.Datos.Tiempo_Segundos);
			Assert.True(MotorD.Sprites["time_n_90"][0].Visible);
			Assert.False(MotorD.Sprites["time_n_60"][0].Visible);
			Assert.Equal("90", MotorD.Sprites["time"][0].Texto);
			// Choosing 90 s makes the record text come from slot 8, the value seeded above.
			Assert.Equal("77", MotorD.Sprites["Record"][0].Texto);

			// Music 0 means silence, and that choice is kept in Vault.Datos.
			Juego.Tocar("selector_m0");
			Assert.Null(MusicaActual());
			Assert.True(MotorD.Sprites["music_0"][0].Visible);
			Assert.Equal(0, Vault.Datos.Musica_Guardada);

			var salida = Juego.Escuchar();
			// Cancel closes the panel and starts the round: every panel sprite is removed and the
			// two numbers are written out.
			Juego.Tocar("selector_CANCEL");
			Juego.Hasta(() => !Variables.Panel_Activo);
			Assert.Contains("sound: /Application/Sonido/yiha.wav", salida.ToString());
			Assert.False(Hay("Panel") || Hay("selector_CANCEL") || Hay("selector_t_90") || Hay("music_0"));
			Assert.False(MotorD.Sprites["desactivado"][0].Visible);
			Assert.Equal(Variables.num_1.ToString(), MotorD.Sprites["num_1"][0].Texto);
			Assert.Equal(Variables.num_2.ToString(), MotorD.Sprites["num_2"][0].Texto);
		}

		[Fact]
		public void UnAciertoConOperadorYAnimalPuntuaYDaTiempo()
		{
			Juego.Ronda(3);
			// With the multiply operator, animal 5 gives 2 × 5 = 10, which equals num_2, so it
			// counts as a hit.
			Variables.num_1 = 2;
			Variables.num_2 = 10;
			Juego.Tocar("boton_mult");
			Assert.True(MotorD.Sprites["signo_mult"][0].Visible);
			Assert.False(MotorD.Sprites["signo_mas"][0].Visible);

			Juego.Tocar("boton_5");
			Assert.Equal(1, Variables.Animales_Activos);
			Assert.Equal(3, Variables.Bonus_Activos);
			float tiempo = Variables.Time;
			var salida = Juego.Escuchar();
			Juego.Hasta(() => Variables.Animales_Activos == 0);

			// 10 + 5 per bonus cell left, and ceil(3 / 2) seconds more.
			Assert.Equal(25, Variables.Score);
			Assert.Equal("25", MotorD.Sprites["score"][0].Texto);
			Assert.True(Variables.Time > tiempo);
			Assert.Contains("sound: /Application/Sonido/estrella.wav", salida.ToString());
			// The floating texts are named after the points won and the seconds added: 25 and
			// ceil(3 / 2) = 2.
			Assert.True(MotorD.Sprites.ContainsKey("mas_25") && MotorD.Sprites.ContainsKey("mas_2"));
			Assert.True(Variables.Operacion_Activa);
		}

		[Fact]
		public void AlAcabarElTiempoSaleElPanelYSeGuardaElRecord()
		{
			// With no saved file the record starts empty, so the 40 points below beat it.
			File.Delete("/Documents/Datos");
			Juego.Arrancar();
			Juego.Escena("Escena_4");
			Juego.Tocar("selector_t_30");
			var salida = Juego.Escuchar();
			Juego.Tocar("selector_CANCEL");
			// The score is set after the round starts, so it counts toward the end panel.
			Variables.Score = 40;

			// The frame limit, 30 × 60 + 60 = 1860, is sized from the 30 s picked above.
			Juego.Hasta(() => MotorD.Sprites.ContainsKey("panel_final"), 30 * 60 + 60);
			Assert.Equal("0", MotorD.Sprites["time"][0].Texto);
			Assert.True(Variables.Panel_Activo);
			Assert.Contains("sound: /Application/Sonido/oh_oh.wav", salida.ToString());
			Assert.Contains("sound: /Application/Sonido/winner.wav", salida.ToString());
			Assert.True(MotorD.Sprites["new_record"][0].Visible);
			Assert.Equal("40", MotorD.Sprites["Panel_Score"][0].Texto);
			Assert.Equal("40", MotorD.Sprites["Record"][0].Texto);
			// The in-memory data is dropped and read back from the file, which proves the record
			// was written.
			Vault.Datos = null;
			Vault.Cargar("Datos");
			// Level 4 at 30 s gives slot (4 - 1) * 6 + 30 / 30 - 1 = 18.
			Assert.Equal(40, Vault.Datos.Record[3 * 6]);
			Assert.Equal(30f, Vault.Datos.Tiempo_Segundos);

			Juego.Tocar("selector_OK");
			Juego.Hasta(() => MotorD.EscenaActual.NombreEscena == "Escena_Comienzo_2" && MotorD.Sprites.ContainsKey("Selector_0"));
		}

		[Fact]
		public void LaPausaSeReanudaYSaleAlMenu()
		{
			Juego.Ronda(1);
			Juego.Tocar("pausa");
			Assert.True(Variables.Exit_Activo && MotorD.Sprites["desactivado"][0].Visible);
			// While paused, touching an animal button adds no animal.
			Juego.Tocar("boton_1");
			Assert.Equal(0, Variables.Animales_Activos);

			Juego.Tocar("selector_RESUME");
			Juego.Hasta(() => !Variables.Exit_Activo);
			Assert.False(Hay("exit") || Hay("selector_EXIT") || Hay("selector_RESUME"));
			Assert.False(MotorD.Sprites["desactivado"][0].Visible);
			Juego.Tocar("boton_1");
			Assert.Equal(1, Variables.Animales_Activos);

			Juego.Tocar("pausa");
			Juego.Tocar("selector_EXIT");
			Juego.Hasta(() => MotorD.EscenaActual.NombreEscena == "Escena_Comienzo_2" && MotorD.Sprites.ContainsKey("Selector_0"));
		}

		[Fact]
		public void UnRecordGuardadoSeLeeEnLaSiguienteEjecucion()
		{
			// A fresh record store is built and the level 5 record saved to disk before startup.
			Vault.Datos = new Vault.DatosC();
			Vault.Datos_FuncionesC.Inicializar();
			Variables.Nivel = 5;
			Variables.Record = 321;
			Funciones.Record_Guardar();

			// Nulling the data makes Arrancar load it from the file, not reuse what is in memory.
			Vault.Datos = null;
			Juego.Arrancar();
			Juego.Escena("Escena_5");
			Assert.Equal("321", MotorD.Sprites["Record"][0].Texto);
			// The file is deleted so later tests do not start with this record.
			File.Delete("/Documents/Datos");
		}
	}
}

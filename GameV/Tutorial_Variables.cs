/*
 * Holds static tutorial state shared by the tutorial behaviours: current page, page and lock
 * flags, and the music toggle. Tutorial_Iniciar resets everything to page 1 with music playing.
 * Tutorial_Crear_Imagenes creates the first page and both music icons.
 */
using static EngineD.MotorD;
using static EngineD.MotorD.ComportamientosD;
using static EngineD.MotorD.ActualizablesD;


namespace GameV
{
    public class Tutorial_Variables
    {
        public static int Pagina_Actual;
        public static int Paginas_Total = 11;
        /// <summary>
        /// One flag per page, at indexes 0–10; the reset loop in Tutorial_Iniciar clears all
        /// eleven.
        /// </summary>
        public static bool[] Creacion = new bool[11];
        public static bool Pagina_Activa;
        public static bool Musica_Mostrada;
        public static bool Musica_On;
        /// <summary>
        /// While true, Tutorial_Next and Tutorial_Back end without moving.
        /// </summary>
        public static bool Bloqueo;

        public Tutorial_Variables() { }        

        public static void Tutorial_Iniciar()
        {
            Bloqueo = false;

            for (int x = 0; x <= 10; x++)
            {
                Creacion[x] = false;
            }
            Pagina_Actual = 1;
            Pagina_Activa = false;
            Musica_Mostrada = false;
            Audio.ReproducirMusica("naked_nymphs.mp3");
            Musica_On = true;
        }

        public static void Tutorial_Crear_Imagenes()
        {
            SpritesDefinidos["tutorial_1"].CrearSprite(null, null, true);
            SpritesDefinidos["tutorial_music_off"].CrearSprite(null, null, true);
            SpritesDefinidos["tutorial_music_on"].CrearSprite(null, null, true);
        }


    }
}

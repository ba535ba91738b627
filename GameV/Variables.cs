/*
 * Holds shared game state as public static fields, so all code reads and writes one copy without
 * creating an instance; fields without initializers start at zero or false.
 */
using System.Xml.Serialization;


namespace GameV
{
    public class Variables    
    {
        public static int SignoActual;
        public static int Score;
        public static float Time;
        public static int num_1;
        public static int num_2;
        public static int Animales_Activos = 0;
        public static int Bonus = 0;
        public static int Bonus_Activos = 0;
        public static int Record;
        public static bool Btn_en_Centro = false;
        public static bool Niveles_Activos = false;
        public static int Nivel = 0;
        /// <summary>
        /// Signo starts at 1, unlike the numeric counters above it, which start at zero.
        /// </summary>
        public static int Signo = 1;
        public static bool Panel_Activo = true;
        public static bool Operacion_Activa = true;
        public static bool Exit_Activo = false;
        public static float Velocidad_Animales = 750;
        public static int Musica = 1;
    }
}

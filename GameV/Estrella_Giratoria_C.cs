/*
 * Updatable star that runs clockwise around a fixed rectangle. Each frame it moves Velocidad times
 * Tiempo along the current side. On passing a corner, the overshoot is measured, the star is
 * clamped to the corner and the overshoot is applied along the next side, so no distance is lost
 * at turns.
 */
using EngineD;
using static EngineD.MotorD;
using static EngineD.MotorD.ActualizablesD;



namespace GameV
{
    public class Estrella_Giratoria_C : ActualizableC
    {
        public float Velocidad;
        public int Direccion; //1:Derecha, 2:Abajo, 3:Izquierda, 4:Arriba
        public float Exceso;

        /// <summary>
        /// These are the corners of the path, X from 687 to 980 and Y from -3 to 104, shared by
        /// every star.
        /// </summary>
        public static float Limite_U = -3;
        public static float Limite_D = 104;
        public static float Limite_L = 687;
        public static float Limite_R = 980;

        public Estrella_Giratoria_C(float X_ = 850, float Y_ = 14, int Direccion_ = 1)
            : base()
        {
            Sprite = SpritesDefinidos["estrella"].CrearSprite();
            Sprite.X = X_;
            Sprite.Y = Y_;
            Sprite.Ancho = 32;
            Sprite.Alto = 32;

            Direccion = Direccion_;

            Velocidad = 75f;

            

        }

        public override void NuevoFotograma()
        {
            if (Direccion == 1)
            {
                Sprite.X += Velocidad * Tiempo;

                if (Sprite.X >= Limite_R)
                {
                    // Example: at X 978 with Tiempo 0.04 the star moves 3 to 981. Exceso is then
                    // 1, Y grows by 1, X is set to 980 and the star turns downward.
                    Exceso = Sprite.X - Limite_R;
                    Sprite.Y += Exceso;

                    Sprite.X = Limite_R;
                    Direccion = 2;
                }
            }
            else if (Direccion == 2)
            {
                Sprite.Y += Velocidad * Tiempo;

                if (Sprite.Y >= Limite_D)
                {
                    Exceso = Sprite.Y - Limite_D;
                    Sprite.X -= Exceso;
                    
                    Sprite.Y = Limite_D;
                    Direccion = 3;
                }
            }
            else if (Direccion == 3)
            {
                Sprite.X -= Velocidad * Tiempo;

                if (Sprite.X <= Limite_L)
                {
                    // The overshoot is taken as Limite_L minus X so it stays positive while the
                    // star moves left.
                    Exceso = Limite_L - Sprite.X;
                    Sprite.Y -= Exceso;

                    
                    Sprite.X = Limite_L;
                    Direccion = 4;
                }
            }
            else if (Direccion == 4)
            {
                Sprite.Y -= Velocidad * Tiempo;

                if (Sprite.Y <= Limite_U)
                {
                    // The upward overshoot, like the leftward one, is measured as limit minus
                    // position.
                    Exceso = Limite_U - Sprite.Y;
                    Sprite.X += Exceso;

                    Sprite.Y = Limite_U;
                    Direccion = 1;
                }
            }


        }
    }
}

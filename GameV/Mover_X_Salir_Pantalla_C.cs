/*
 * Behaviour that moves its sprite along X at a fixed speed, scaled by Tiempo, until it is off
 * screen, then finishes.
 */
using EngineD;
using static EngineD.MotorD;
using static EngineD.MotorD.ComportamientosD;



namespace GameV
{
    public class Mover_X_Salir_Pantalla_C : ComportamientoC
    {
        private float Velocidad;

        public Mover_X_Salir_Pantalla_C(float Velocidad_ = 760)
            : base()
        {
            Velocidad = Velocidad_;
        }
        public override void Iniciado()
        {

        }
        public override void Ejecutar()
        {
            if (Velocidad > 0)
            {
                // Moving right, it finishes once the left edge has passed 1194.
                if (Sprite.X > 1194)
                {
                    Terminar();
                }
                else
                {
                    Sprite.X += Velocidad * Tiempo;
                }
            }//Velocidad > 0
            else
            {
                // Moving left, it finishes once the right edge, X plus Ancho, is left of -170. A
                // speed of zero also takes this branch, so it finishes only if the sprite is
                // already past that edge.
                if (Sprite.X + Sprite.Ancho < -170)
                {
                    Terminar();
                }
                else
                {
                    Sprite.X += Velocidad * Tiempo;
                }
            }

        }

        public override void Terminado()
        {

        }


    }
}

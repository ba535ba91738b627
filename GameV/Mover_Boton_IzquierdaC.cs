/*
 * A behavior that moves its sprite left at Velocidad units per second of frame time until X is no
 * longer above X_Stop, then ends itself.
 */
using static EngineD.MotorD;
using static EngineD.MotorD.ComportamientosD;
using static EngineD.MotorD.ActualizablesD;


namespace GameV
{
    public class Mover_Boton_IzquierdaC : ComportamientoC
    {
        private float X_Stop_;
        private float Velocidad_;
        public Mover_Boton_IzquierdaC(float X_Stop, float Velocidad)
            : base()
        {
            X_Stop_ = X_Stop;
            Velocidad_ = Velocidad;
        }

        public override void Ejecutar()
        {
            // A sprite that starts at or left of X_Stop ends on the first call without moving.
            if (Sprite.X > X_Stop_)
            {
                Sprite.X -= Velocidad_ * Tiempo;
            }
            else
            {
                Terminar();
            }
        }

        public override void Iniciado()
        {

        }

        public override void Terminado()
        {
        }
    }
}

/*
 * Updatable that shifts its sprite left by a fixed amount each frame, not scaled by Tiempo. It
 * destroys itself once X drops below zero.
 */
using EngineD;
using static EngineD.MotorD;
using static EngineD.MotorD.ActualizablesD;



namespace GameV
{
    public class ActualizablePruebaC : ActualizableC
    {

        private float mVelocidad;

        public ActualizablePruebaC(float Velocidad = 1, float k = 2)
            : base()
        {
            mVelocidad = Velocidad;
        }

        public override void NuevoFotograma()
        {
            Sprite.X -= mVelocidad;

            if (Sprite.X < 0)
            {
                Destruir();
            }
        }
    }
}

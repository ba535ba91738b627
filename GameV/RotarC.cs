/*
 * Turns its sprite by a fixed total. Each Ejecutar call adds mVelocidad·Tiempo to both
 * Sprite.Rotacion and the running total Actual, and the behaviour ends once Actual reaches mCuanto
 * (defaults 10 and 2).
 */
using static EngineD.MotorD;
using static EngineD.MotorD.ComportamientosD;
using static EngineD.MotorD.ActualizablesD;


namespace GameV
{
    public class RotarC : ComportamientoC
    {
        private float mCuanto;
        private float Actual;
        private float mVelocidad = 2;
        public RotarC() : base()
        {
            mCuanto = 10;
        }

        public RotarC(float Cuanto) : base()
        {
            mCuanto = Cuanto;
        }

        public RotarC(float Cuanto, float Velocidad) : base()
        {
            mCuanto = Cuanto;
            mVelocidad = Velocidad;
        }


        public override void Ejecutar()
        {
            // The check runs before the step, so the final step can overshoot and termination
            // comes one call later. With Tiempo 1, Actual reaches 10 on the fifth call and the
            // sixth call ends.
            if (Actual >= mCuanto)
            {
                Terminar();
                return;
            }

            Sprite.Rotacion += mVelocidad * Tiempo;
            Actual += mVelocidad * Tiempo;
        }

        public override void Iniciado()
        {
            Actual = 0;
        }

        public override void Terminado()
        {
        }
    }
}

/*
 * A behavior that moves its sprite right by 50 units per second of MotorD.Tiempo and ends itself
 * once X reaches 240; the constructor argument is ignored.
 */
using static EngineD.MotorD;
using static EngineD.MotorD.ComportamientosD;
using static EngineD.MotorD.ActualizablesD;


namespace GameV
{
    public class MoverDerechaC : ComportamientoC
    {
        public MoverDerechaC(float nada)
            : base()
        {

        }


        public override void Ejecutar()
        {
            Sprite.X += 50 * Tiempo;

            if (Sprite.X >= 240)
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

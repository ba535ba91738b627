using EngineD.MotorD;
using EngineD.MotorD.ComportamientosD;
using EngineD.MotorD.FisicaD;
using EngineD.MotorD.ActualizablesD;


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

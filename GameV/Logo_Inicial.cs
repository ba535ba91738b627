/*
 * Spawns a Logo_Inicial_C when started and ends itself at once, so it serves only as a one-shot
 * launcher for that object.
 */
using static EngineD.MotorD;
using static EngineD.MotorD.ComportamientosD;
using static EngineD.MotorD.ActualizablesD;


namespace GameV
{
    public class Logo_Inicial : ComportamientoC
    {
        public Logo_Inicial()
            : base()
        {

        }

        public override void Ejecutar()
        {

        }

        public override void Iniciado()
        {
            new Logo_Inicial_C();
            Terminar();
        }

        public override void Terminado()
        {
        }
    }
}

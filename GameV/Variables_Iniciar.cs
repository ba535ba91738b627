/*
 * Resets Variables.Btn_en_Centro and Variables.Niveles_Activos to false when started and ends
 * immediately, so it works as a one-shot reset step.
 */
using static EngineD.MotorD;
using static EngineD.MotorD.ComportamientosD;
using static EngineD.MotorD.ActualizablesD;


namespace GameV
{
    public class Variables_Iniciar : ComportamientoC
    {
        public Variables_Iniciar()
            : base()
        {
        }

        public override void Ejecutar()
        {

        }

        public override void Iniciado()
        {
            Variables.Btn_en_Centro = false;
            Variables.Niveles_Activos = false;
            Terminar();
        }

        public override void Terminado()
        {
        }
    }
}

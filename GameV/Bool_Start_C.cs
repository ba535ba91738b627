/*
 * Behaviour that, on start, raises Variables.Btn_en_Centro and finishes at once.
 * Accion_Al_Pulsar_C checks and clears this flag before it runs its action.
 */
using EngineD;
using static EngineD.MotorD;
using static EngineD.MotorD.ComportamientosD;



namespace GameV
{
    public class Bool_Start_C : ComportamientoC
    {

        public Bool_Start_C()
            : base()
        {
            
        }

        public override void Ejecutar()
        {

        }

        public override void Iniciado()
        {
            Variables.Btn_en_Centro = true;
            Terminar();
        }
        public override void Terminado()
        {
            
        }


    }
}

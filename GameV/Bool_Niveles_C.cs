/*
 * Behaviour that, on start, sets Variables.Niveles_Activos to true and finishes in the same call,
 * so Ejecutar has no work.
 */
using EngineD;
using static EngineD.MotorD;
using static EngineD.MotorD.ComportamientosD;



namespace GameV
{
    public class Bool_Niveles_C : ComportamientoC
    {

        public Bool_Niveles_C()
            : base()
        {
            
        }

        public override void Ejecutar()
        {

        }

        public override void Iniciado()
        {
            Variables.Niveles_Activos = true;
            Terminar();
        }
        public override void Terminado()
        {
            
        }


    }
}

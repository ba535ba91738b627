/*
 * Behaviour that, on start, calls Funciones.Exit_Sacar and finishes in the same call; it has no
 * per-frame work.
 */
using EngineD;
using static EngineD.MotorD;
using static EngineD.MotorD.ComportamientosD;



namespace GameV
{
    public class Exit_Btn_C : ComportamientoC
    {

        public Exit_Btn_C()
            : base()
        {
            
        }

        public override void Ejecutar()
        {

        }

        public override void Iniciado()
        {
            Funciones.Exit_Sacar();
            Terminar();
        }
        public override void Terminado()
        {
            
        }


    }
}

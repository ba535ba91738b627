/*
 * Behaviour that, on start, only plays the push sound through Funciones.Sonido_Push, then finishes
 * in the same call.
 */
using EngineD;
using static EngineD.MotorD;
using static EngineD.MotorD.ComportamientosD;



namespace GameV
{
    public class Sonido_Push_C : ComportamientoC
    {

        public Sonido_Push_C()
            : base()
        {
            
        }

        public override void Ejecutar()
        {

        }

        public override void Iniciado()
        {
            Funciones.Sonido_Push();
            Terminar();
        }
        public override void Terminado()
        {
            
        }


    }
}

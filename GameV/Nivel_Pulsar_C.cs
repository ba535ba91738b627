/*
 * Behaviour that, on start, stores the chosen level number in Variables.Nivel, plays the push
 * sound and finishes in the same call.
 */
using EngineD;
using static EngineD.MotorD;
using static EngineD.MotorD.ComportamientosD;



namespace GameV
{
    public class Nivel_Pulsar_C : ComportamientoC
    {
        private int Nivel_Seleccionado;

        public Nivel_Pulsar_C( int Nivel_Seleccionado_ = 0):base()
        {
            Nivel_Seleccionado = Nivel_Seleccionado_;
        }

        public override void Ejecutar()
        {

        }

        public override void Iniciado()
        {
            // With the default argument, this writes level 0.
            Variables.Nivel = Nivel_Seleccionado;
            Funciones.Sonido_Push();
            Terminar();
        }
        public override void Terminado()
        {
            
        }


    }
}

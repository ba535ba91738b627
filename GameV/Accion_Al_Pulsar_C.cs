/*
 * Behaviour that, on start, acts only while Variables.Btn_en_Centro is set: it then plays the push
 * sound and runs Sprite.Accion with the stored number. It finishes in the same call either way.
 */
using EngineD;
using static EngineD.MotorD;
using static EngineD.MotorD.ComportamientosD;



namespace GameV
{
    public class Accion_Al_Pulsar_C : ComportamientoC
    {
        private int Accion;

        public Accion_Al_Pulsar_C(int Accion_ = 10)
            : base()
        {
            Accion = Accion_;
        }

        public override void Ejecutar()
        {

        }

        public override void Iniciado()
        {
            if (Variables.Btn_en_Centro)
            {
                Funciones.Sonido_Push();
                // The flag is cleared before the action, so a repeat start does nothing until
                // Bool_Start_C raises the flag again.
                Variables.Btn_en_Centro = false;
                Sprite.Accion(Accion);
            }


            Terminar();
        }
        public override void Terminado()
        {
            
        }


    }
}

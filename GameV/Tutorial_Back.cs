/*
 * Handles a tutorial back press. It does nothing unless a page is active, the page is 2 or higher
 * and Bloqueo is clear; otherwise it plays the press sound and hands the current page to
 * Tutorial_Back_C.
 */
using static EngineD.MotorD;
using static EngineD.MotorD.ComportamientosD;
using static EngineD.MotorD.ActualizablesD;


namespace GameV
{
    public class Tutorial_Back : ComportamientoC
    {
        public Tutorial_Back()
            : base()
        {

        }


        public override void Ejecutar()
        {

        }

        public override void Iniciado()
        {
            if (!Tutorial_Variables.Pagina_Activa || Tutorial_Variables.Pagina_Actual < 2 || Tutorial_Variables.Bloqueo)
            {
                Terminar();
            }
            else
            {
                Funciones.Sonido_Push();

                // Unlike Tutorial_Next, this does not change Pagina_Actual. Clearing Pagina_Activa
                // makes later presses do nothing until it is set true again.
                Tutorial_Variables.Pagina_Activa = false;

                new Tutorial_Back_C(Tutorial_Variables.Pagina_Actual);
                Terminar();
            }
        }

        public override void Terminado()
        {
        }
    }
}

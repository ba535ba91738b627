/*
 * Handles a tutorial next press. When a page is active, Bloqueo is clear and the page is at most
 * 10, it advances Pagina_Actual, plays the press sound, clears Pagina_Activa and passes the new
 * page to Tutorial_Next_C.
 */
using static EngineD.MotorD;
using static EngineD.MotorD.ComportamientosD;
using static EngineD.MotorD.ActualizablesD;


namespace GameV
{
	public class Tutorial_Next : ComportamientoC
	{
        public Tutorial_Next()
            : base()
        {

        }


        public override void Ejecutar()
        {

        }

        public override void Iniciado()
        {
            // Page 10 advances to 11, which equals Paginas_Total; at page 11, further presses are
            // refused.
            if (!Tutorial_Variables.Pagina_Activa || Tutorial_Variables.Pagina_Actual > 10 || Tutorial_Variables.Bloqueo)
            {
                Terminar();
            }
            else
            {
                Tutorial_Variables.Pagina_Actual++;

                Funciones.Sonido_Push();

                Tutorial_Variables.Pagina_Activa = false;

                new Tutorial_Next_C(Tutorial_Variables.Pagina_Actual);
               Terminar();
            }
        }

        public override void Terminado()
        {
        }
	}
}

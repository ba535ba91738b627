/*
 * When started, sets the engine's LoadingAlCambiarDeEscena flag, loads the "Datos" slot through
 * Vault (the slot CambiarEscenaC saves) and ends immediately.
 */
using static EngineD.MotorD;
using static EngineD.MotorD.ComportamientosD;
using static EngineD.MotorD.ActualizablesD;


namespace GameV
{
    public class Cargar_Datos : ComportamientoC
    {
        public Cargar_Datos() : base()
        {
        }

        public override void Ejecutar()
        {

        }

        public override void Iniciado()
        {
			EngineD.MotorD.LoadingAlCambiarDeEscena = true;
            Vault.Cargar("Datos");
            Terminar();
        }

        public override void Terminado()
        {
        }
    }
}

using EngineD.MotorD;
using EngineD.MotorD.ComportamientosD;
using EngineD.MotorD.FisicaD;
using EngineD.MotorD.ActualizablesD;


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

/*
 * Applies a music choice when started. The chosen number is stored in Variables.Musica before the
 * press sound and Funciones.Musica_Activar run, so that call already sees the new value. The
 * behaviour then ends.
 */
using static EngineD.MotorD;
using static EngineD.MotorD.ComportamientosD;
using static EngineD.MotorD.ActualizablesD;


namespace GameV
{
	public class Musica_Cambiar_C : ComportamientoC
	{
        private int Musica_Seleccionada;

        public Musica_Cambiar_C(int Musica_Seleccionada_ = 1)
			: base()
		{
			Musica_Seleccionada = Musica_Seleccionada_;
		}

		public override void Ejecutar()
		{

		}
		
		public override void Iniciado()
		{
			Variables.Musica = Musica_Seleccionada;
            Funciones.Sonido_Push();
            Funciones.Musica_Activar();
            Terminar();
		}
		
		public override void Terminado()
		{
		}
	}
}

/*
 * Applies a new time limit when started. Segundos (default 30) goes to Funciones.Tiempo_Cambiar
 * first, so the press sound and the record load-then-show calls run after the time has changed;
 * then the behaviour ends.
 */
using static EngineD.MotorD;
using static EngineD.MotorD.ComportamientosD;
using static EngineD.MotorD.ActualizablesD;


namespace GameV
{
	public class Tiempo_Cambiar : ComportamientoC
	{
        public float Segundos;

        public Tiempo_Cambiar(float Segundos_= 30)
			: base()
		{
			Segundos = Segundos_;
		}

		public override void Ejecutar()
		{

		}
		
		public override void Iniciado()
		{
			Funciones.Tiempo_Cambiar(Segundos);
            Funciones.Sonido_Push();
            Funciones.Record_Cargar();
            Funciones.Record_Sacar();
            Terminar();
		}
		
		public override void Terminado()
		{
		}
	}
}

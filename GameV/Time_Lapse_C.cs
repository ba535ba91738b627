/*
 * Acts as a pure delay: it adds Tiempo on each Ejecutar call and ends once the total reaches
 * Lapse.
 */
using static EngineD.MotorD;
using static EngineD.MotorD.ComportamientosD;
using static EngineD.MotorD.ActualizablesD;


namespace GameV
{
	public class Time_Lapse_C : ComportamientoC
	{
		private float Lapse;
		private float Contador_Tiempo;

		public Time_Lapse_C(float Lapse_ = 0.3f)
			: base()
		{
			Lapse = Lapse_;
		}

		public override void Ejecutar()
		{
			Contador_Tiempo += EngineD.MotorD.Tiempo;

			// With Lapse 0.3 and steps of 0.2, it ends on the second call, at 0.4.
			if (Contador_Tiempo >= Lapse)
			{
				Terminar();
			}
		}
		
		public override void Iniciado()
		{

		}
		
		public override void Terminado()
		{
		}
	}
}

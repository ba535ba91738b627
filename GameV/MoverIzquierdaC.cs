/*
 * Slides its sprite left by 50·Tiempo on each Ejecutar call and ends once X is at or below 20.
 */
using static EngineD.MotorD;
using static EngineD.MotorD.ComportamientosD;
using static EngineD.MotorD.ActualizablesD;


namespace GameV
{
	public class MoverIzquierdaC : ComportamientoC
	{
        public MoverIzquierdaC(float nada)
			: base()
		{
            
		}

		public override void Ejecutar()
		{
			Sprite.X -= 50 * Tiempo;
			
			if (Sprite.X <= 20)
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

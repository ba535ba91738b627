/*
 * Rocks its sprite's RotacionGrados between -|Grados| and +|Grados| at Velocidad_Osc degrees per
 * unit of Tiempo. The sign of Grados_Oscilacion holds the current direction and its magnitude
 * holds the turning point. The logic matches Oscilacion_C.
 */
using static EngineD.MotorD;
using static EngineD.MotorD.ComportamientosD;
using static EngineD.MotorD.ActualizablesD;


namespace GameV
{
	public class Oscilacion_2_C : ComportamientoC
	{
        private float Grados_Oscilacion;
        private float Velocidad_Oscilacion;
		public Oscilacion_2_C(float Grados = -10, float Velocidad_Osc = 100)
			: base()
		{
			Grados_Oscilacion = Grados;
            Velocidad_Oscilacion = Velocidad_Osc;
		}

		public override void Ejecutar()
		{
			if (Grados_Oscilacion < 0)
            {
                Sprite.RotacionGrados -= Velocidad_Oscilacion * Tiempo;

                // Turning points are absolute angles, not offsets from the sprite's starting
                // rotation, and the last step's overshoot past a limit is kept.
                if (Sprite.RotacionGrados < Grados_Oscilacion)
                {
                    Grados_Oscilacion = -Grados_Oscilacion;
                }
            }
            else
            {
                Sprite.RotacionGrados += Velocidad_Oscilacion * Tiempo;

                if (Sprite.RotacionGrados > Grados_Oscilacion)
                {
                    Grados_Oscilacion = -Grados_Oscilacion;
                }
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

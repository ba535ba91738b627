/*
 * Spawns bursts of Estrella_Saltarina_C at a fixed point. Each Ejecutar call adds Tiempo to
 * Contador, and once it reaches Frecuencia, four stars are created at (X, Y) and the counter
 * restarts.
 */
using static EngineD.MotorD;
using static EngineD.MotorD.ComportamientosD;
using static EngineD.MotorD.ActualizablesD;


namespace GameV
{
	public class Crear_Estrellas_C : ComportamientoC
	{
        public int X;
        public int Y;
        public float Frecuencia;
		
		public float Contador;

        public Crear_Estrellas_C(int X_ = 680, int Y_ = 315, float Frecuencia_ = 0.5f)
			: base()
		{
            X = X_;
            Y = Y_;
            Frecuencia = Frecuencia_;
		}

		public override void Ejecutar()
		{
			Contador += EngineD.MotorD.Tiempo;
			
			if (Contador >= Frecuencia)
			{
				new Estrella_Saltarina_C(X, Y);
                new Estrella_Saltarina_C(X, Y);
                new Estrella_Saltarina_C(X, Y);
                new Estrella_Saltarina_C(X, Y);
				// The counter resets to zero, not to the excess. With Frecuencia 0.5 and steps of
				// 0.2, the burst fires at 0.6 and the extra 0.1 is dropped.
				Contador = 0;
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

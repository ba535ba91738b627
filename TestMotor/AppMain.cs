using Sce.PlayStation.Core;
using Sce.PlayStation.Core.Environment;
using Sce.PlayStation.Core.Graphics;
using Motor2D;
using MotorEntrada;

namespace TestMotor
{
	public class AppMain
	{

		
		private static GraphicsContext graphics;
		private static Motor motor;
		
		public static void Main (string[] args)
		{
			// Aquí se inicializa el contexto grafico y luego se llama al motor.
			Initialize ();
			
			// Motor
			motor = new Motor(graphics, false); 
			Eventos.Inicializar(motor.Camara.ViewportWidth,motor.Camara.ViewportHeight);
			motor.NuevoFotograma += HandleMotorNuevoFotograma;
			
			// Motor del juego
			Engine.Motor.MotorBase = motor;
			
			//Lanzo los gráficos por primera vez
			motor.OrdenarDibujado = OrdenDibujado.ComoSeDibuje;
			motor.Iniciar ();
		}

		private static void HandleMotorNuevoFotograma (object sender, FrameEventArgs e)
		{
			if(motor != null)
			{
				motor.OrdenarDibujado = OrdenDibujado.ComoSeDibuje;
			}
			Eventos.LanzarEntrada();
			Engine.Motor.NuevoFotograma(sender, e);
		}
		
		public static void Initialize ()
		{
			// Set up the graphics system
			graphics = new GraphicsContext ();
		}
	}
}

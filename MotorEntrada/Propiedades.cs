/*
 * Shared static settings for pad use and touch-to-screen mapping.
 */
namespace MotorEntrada
{
	public class Propiedades
	{
		public static bool UsarPad =false;
		public static float DesplazamientoX;
		public static float DesplazamientoY;
		public static float AnchoPantalla;
		public static float AltoPantalla;
		public static float AnchoViewport;
		public static float AltoViewport;
	}
}

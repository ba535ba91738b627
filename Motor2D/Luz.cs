/*
 * A light for MapaLuz: its position is stored in one vector and exposed per axis, with a colour, a
 * distance factor that MapaLuz divides by squared distance, and a static flag.
 */
using Sce.PlayStation.Core;

namespace Motor2D
{
	public class Luz
	{
		public float FactorDistancia;
		
		public float X
		{
			get {
				return Posicion.X;
			}
			set {
				Posicion.X = value;
			}
		}
		
		public float Y
		{
			get {
				return Posicion.Y;
			}
			set {
				Posicion.Y = value;
			}
		}
		
		public float Z
		{
			get {
				return Posicion.Z;
			}
			set {
				Posicion.Z = value;
			}
		}
		
		public ColorAvanzado Color = new ColorAvanzado();
		
		internal Vector3 Posicion = new Vector3();
		
		public bool Estatica = true;
	}
}

/*
 * Holds one glyph record as deserialized from a font XML file by GestorFuentes.
 */
namespace Motor2D
{
	public struct InformacionLetra{
		public float X1;
		public float X2;
		public float Y1;
		public float Y2;
		public float Alto;
		public float Ancho;
		public string Letra;
	}
}

/*
 * Enumerates three repetition modes: Borde, Repetir and Espejo.
 */
namespace Motor2D
{
	public enum ModoRepeticion {
		Borde,
		Repetir,
		Espejo
	}
}

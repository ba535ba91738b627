/*
 * Lists two identifiers, Escena and PruebaEscena, with implicit values 0 and 1.
 */
using Motor2D;
namespace GameV
{
	public enum EscenaE
	{
		Escena,
		PruebaEscena
	}
}

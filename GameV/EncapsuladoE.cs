/*
 * Lists two identifiers, Encapsulado and PruebaEncapsulado, with implicit values 0 and 1.
 */
using Motor2D;
namespace GameV
{
	public enum EncapsuladoE
	{
		Encapsulado,
		PruebaEncapsulado
	}
}

/*
 * Lists two identifiers, Actualizable and PruebaActualizable, with implicit values 0 and 1.
 */
using Motor2D;
namespace GameV
{
	public enum ActualizableE
	{
		Actualizable,
		PruebaActualizable
	}
}

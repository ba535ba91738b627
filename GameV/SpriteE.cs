/*
 * Lists three identifiers, Sprite, Disparo and Disparo2, valued 0, 1 and 2.
 */
using Motor2D;
namespace GameV
{
	public enum SpriteE
	{
		Sprite,
		Disparo,
		Disparo2
	}
}

/*
 * A Sprite that also carries a mask texture, fetched through GestorTexturas, and a base sprite.
 * MaskedSpriteBatch uses the base sprite's position, size and rotation to place this one.
 */
using Sce.PlayStation.Core.Graphics;
using Sce.PlayStation.Core;

namespace Motor2D
{
	public class MaskedSprite : Sprite
	{
		internal Textura mascara;
		internal Sprite spriteBase;

		public Vector2[] UVMascara = new Vector2[]{
			new Vector2{X = 0,Y = 0},
			new Vector2{X = 1,Y = 0},
			new Vector2{X = 1,Y = 1},
			new Vector2{X = 0,Y = 1}
		};


		public MaskedSprite (string ArchivoTextura, string ArchivoMascara, Sprite SpriteBase) : base(ArchivoTextura)
		{
			mascara = GestorTexturas.ObtenerTextura (ArchivoMascara);
			spriteBase = SpriteBase;
		}
	}
}

/*
 * Batches masked sprites into one dynamic vertex buffer and draws them with
 * ContenedorShaders.ShaderMascara. DibujarSprite writes four corners per sprite: world positions,
 * texture UVs, mask UVs and a color. Each sprite is placed relative to its base sprite. A batch is
 * drawn and reset by DibujarBatch when the texture, mask, additive or lit state changes, when the
 * batch is full, or on FinalizarDibujado. FinalizarDibujado must therefore be called after the
 * last sprite of a pass, or pending sprites are never drawn.
 */
using Sce.PlayStation.Core.Graphics;
using Sce.PlayStation.Core;

namespace Motor2D
{
	public class MaskedSpriteBatch
	{
		VertexBuffer vBuffer;

		/// <summary>
		/// These parallel arrays hold four entries per sprite slot. Slot n uses entries 4n to 4n+3.
		/// </summary>
		Vector3[] vertices;
		Vector2[] uvs;
		Vector2[] uvsMascara;
		Vector4[] colores;
		ushort[] indices;

		Textura texturaActual;
		Textura mascaraActual;
		int spriteActual;
		int spritesMaximos;
		bool aditivo;
		bool iluminado;

		public MaskedSpriteBatch(int CantidadSprites){

			// Four vertices and six indices per sprite. The four streams are position, texture UV,
			// mask UV and color, matching stream numbers 0 to 3 in DibujarBatch.
			vBuffer = new VertexBuffer (CantidadSprites * 4, CantidadSprites * 6, VertexFormat.Float3, VertexFormat.Float2, VertexFormat.Float2, VertexFormat.Float4);

			vertices = new Vector3[CantidadSprites * 4];
			uvs = new Vector2[CantidadSprites * 4];
			uvsMascara = new Vector2[CantidadSprites * 4];
			colores = new Vector4[CantidadSprites * 4];
			spritesMaximos = CantidadSprites;

			// Each quad becomes the triangles (0,1,2) and (0,2,3), offset by 4 per sprite; sprite
			// 2, for example, gives 8,9,10,8,10,11. Because indices are ushort, CantidadSprites
			// can be at most 16384 before the highest index 4N-1 exceeds 65535.
			indices = new ushort[CantidadSprites * 2 * 3];
			for (int i = 0; i < CantidadSprites; i++) {
				indices [i * 6] = (ushort)(i * 4);
				indices [i * 6 + 1] = (ushort)(i * 4 + 1);
				indices [i * 6 + 2] = (ushort)(i * 4 + 2);
				indices [i * 6 + 3] = (ushort)(i * 4);
				indices [i * 6 + 4] = (ushort)(i * 4 + 2);
				indices [i * 6 + 5] = (ushort)(i * 4 + 3);
			}
		}
		public void DibujarSprite (MaskedSprite SpriteADibujar, Motor MotorRender)
		{
			if (SpriteADibujar.Visible == false)
				return;

			// Sprites that need different render state cannot share a draw call, so the pending
			// batch is flushed first. On the first sprite, texturaActual is null and nothing is
			// flushed.
			if (texturaActual != null) {
				if (texturaActual != SpriteADibujar.textura || aditivo != SpriteADibujar.Aditivo || iluminado != SpriteADibujar.Iluminado || mascaraActual != SpriteADibujar.mascara)
					DibujarBatch (MotorRender);
			}
			texturaActual = SpriteADibujar.textura;
			mascaraActual = SpriteADibujar.mascara;
			aditivo = SpriteADibujar.Aditivo;
			iluminado = SpriteADibujar.Iluminado;
			// The masked sprite takes its rotation from the base sprite, with its pivot offset set
			// to minus its own X and Y. CalcularMatriz is called after these are set and before
			// matrizCentroRotacion, its inverse and quatRotacion are read.
			if (SpriteADibujar.spriteBase.Rotacion != 0) {
				SpriteADibujar.DesplazamientoRotacionX = -SpriteADibujar.X;
				SpriteADibujar.DesplazamientoRotacionY = -SpriteADibujar.Y;
				SpriteADibujar.Rotacion = SpriteADibujar.spriteBase.Rotacion;
				SpriteADibujar.CalcularMatriz ();
				// The center is the base sprite's center plus this sprite's offset. A base at
				// (100, 50) of size 64x32 with an offset of (10, 0) gives (142, 66).
				var centro = new Vector3 () { X = SpriteADibujar.X + SpriteADibujar.spriteBase.X + SpriteADibujar.spriteBase.Ancho / 2, Y = SpriteADibujar.Y + SpriteADibujar.spriteBase.Y + SpriteADibujar.spriteBase.Alto / 2, Z = 0 };
				// The corners are built around the origin in the order UV[0] to UV[3] and the
				// index pattern expect. They are then moved through the inverse center matrix, the
				// rotation and the center matrix, and finally shifted by centro.
				var p0 = new Vector3 () { X = -SpriteADibujar.Ancho / 2, Y = -SpriteADibujar.Alto / 2, Z = SpriteADibujar.Z };
				var p1 = new Vector3 () { X = SpriteADibujar.Ancho / 2, Y = -SpriteADibujar.Alto / 2, Z = SpriteADibujar.Z };
				var p2 = new Vector3 () { X = SpriteADibujar.Ancho / 2, Y = SpriteADibujar.Alto / 2, Z = SpriteADibujar.Z };
				var p3 = new Vector3 () { X = -SpriteADibujar.Ancho / 2, Y = SpriteADibujar.Alto / 2, Z = SpriteADibujar.Z };
				SpriteADibujar.matrizCentroRotacionInversa.TransformPoint (ref p0, out p0);
				SpriteADibujar.matrizCentroRotacionInversa.TransformPoint (ref p1, out p1);
				SpriteADibujar.matrizCentroRotacionInversa.TransformPoint (ref p2, out p2);
				SpriteADibujar.matrizCentroRotacionInversa.TransformPoint (ref p3, out p3);
				SpriteADibujar.quatRotacion.Transform (ref p0, out p0);
				SpriteADibujar.quatRotacion.Transform (ref p1, out p1);
				SpriteADibujar.quatRotacion.Transform (ref p2, out p2);
				SpriteADibujar.quatRotacion.Transform (ref p3, out p3);
				SpriteADibujar.matrizCentroRotacion.TransformPoint (ref p0, out p0);
				SpriteADibujar.matrizCentroRotacion.TransformPoint (ref p1, out p1);
				SpriteADibujar.matrizCentroRotacion.TransformPoint (ref p2, out p2);
				SpriteADibujar.matrizCentroRotacion.TransformPoint (ref p3, out p3);
				p0 += centro;
				p1 += centro;
				p2 += centro;
				p3 += centro;
				vertices [spriteActual * 4] = p0;
				vertices [spriteActual * 4 + 1] = p1;
				vertices [spriteActual * 4 + 2] = p2;
				vertices [spriteActual * 4 + 3] = p3;
			} else {
				// Without rotation, the quad is axis-aligned at the base position plus this
				// sprite's X and Y. Its Z is set 0.0001 below the base sprite's Z.
				vertices [spriteActual * 4] = new Vector3 () { X = SpriteADibujar.X + SpriteADibujar.spriteBase.X, Y = SpriteADibujar.Y + SpriteADibujar.spriteBase.Y, Z = SpriteADibujar.spriteBase.Z - .0001f};
				vertices [spriteActual * 4 + 1] = new Vector3 () { X = SpriteADibujar.X + SpriteADibujar.spriteBase.X + SpriteADibujar.Ancho , Y = SpriteADibujar.Y + SpriteADibujar.spriteBase.Y, Z = SpriteADibujar.spriteBase.Z - .0001f };
				vertices [spriteActual * 4 + 2] = new Vector3 () { X = SpriteADibujar.X + SpriteADibujar.spriteBase.X + SpriteADibujar.Ancho , Y = SpriteADibujar.Y + SpriteADibujar.spriteBase.Y + SpriteADibujar.Alto, Z = SpriteADibujar.spriteBase.Z - .0001f};
				vertices [spriteActual * 4 + 3] = new Vector3 () { X = SpriteADibujar.X + SpriteADibujar.spriteBase.X, Y = SpriteADibujar.Y + SpriteADibujar.spriteBase.Y + SpriteADibujar.Alto, Z = SpriteADibujar.spriteBase.Z - .0001f};
			}
			uvs [spriteActual * 4] = SpriteADibujar.UV [0];
			uvs [spriteActual * 4 + 1] = SpriteADibujar.UV [1];
			uvs [spriteActual * 4 + 2] = SpriteADibujar.UV [2];
			uvs [spriteActual * 4 + 3] = SpriteADibujar.UV [3];

			// The mask UVs map the mask onto the base sprite's area: they are divided by the
			// base-to-sprite size ratio and shifted by the offset in sprite units. With a base
			// Ancho of 128, a sprite Ancho of 64 and X = 32, the ratio is 2, so U 0..1 becomes
			// 0.25..0.75. A zero Ancho or Alto divides by zero here.
			float baseAnchoRelativo = SpriteADibujar.spriteBase.Ancho / SpriteADibujar.Ancho;
			float baseAltoRelativo = SpriteADibujar.spriteBase.Alto / SpriteADibujar.Alto;
			uvsMascara [spriteActual * 4] = new Vector2 (SpriteADibujar.UV[0].X / baseAnchoRelativo + SpriteADibujar.X / SpriteADibujar.Ancho / baseAnchoRelativo, SpriteADibujar.UV [0].Y / baseAltoRelativo + SpriteADibujar.Y / SpriteADibujar.Alto / baseAltoRelativo);
			uvsMascara [spriteActual * 4 + 1] = new Vector2 (SpriteADibujar.UV[1].X / baseAnchoRelativo + SpriteADibujar.X / SpriteADibujar.Ancho / baseAnchoRelativo, SpriteADibujar.UV [1].Y / baseAltoRelativo + SpriteADibujar.Y / SpriteADibujar.Alto / baseAltoRelativo);
			uvsMascara [spriteActual * 4 + 2] = new Vector2 (SpriteADibujar.UV[2].X / baseAnchoRelativo + SpriteADibujar.X / SpriteADibujar.Ancho / baseAnchoRelativo, SpriteADibujar.UV [2].Y / baseAltoRelativo + SpriteADibujar.Y/ SpriteADibujar.Alto / baseAltoRelativo);
			uvsMascara [spriteActual * 4 + 3] = new Vector2 (SpriteADibujar.UV[3].X / baseAnchoRelativo + SpriteADibujar.X / SpriteADibujar.Ancho / baseAnchoRelativo, SpriteADibujar.UV [3].Y / baseAltoRelativo + SpriteADibujar.Y/ SpriteADibujar.Alto / baseAltoRelativo);
			// All four corners share the sprite's color, so there is no gradient across the quad.
			colores [spriteActual * 4] = colores [spriteActual * 4 + 1] = colores [spriteActual * 4 + 2] = colores [spriteActual * 4 + 3] = SpriteADibujar.Color.color;

			spriteActual++;
			// A full batch is drawn at once, so the next sprite starts again at slot 0.
			if (spriteActual == spritesMaximos)
				DibujarBatch (MotorRender);
		}
		void DibujarBatch (Motor MotorRender)
		{
			// Nothing is pending, so no state is touched and nothing is drawn.
			if (spriteActual == 0)
				return;
			// Only the filled part of each array is uploaded. Slots left over from a previous,
			// larger batch are ignored.
			vBuffer.SetVertices (0, vertices, 0, 0, spriteActual * 4);
			vBuffer.SetVertices (1, uvs, 0, 0, spriteActual * 4);
			vBuffer.SetVertices (2, uvsMascara, 0, 0, spriteActual * 4);
			vBuffer.SetVertices (3, colores, 0, 0, spriteActual * 4);
			vBuffer.SetIndices (indices, 0, 0, spriteActual * 6);
			MotorRender.Graphics.SetVertexBuffer (0, vBuffer);
			var shader = ContenedorShaders.ShaderMascara.ShaderInterno;
			MotorRender.Graphics.SetShaderProgram (shader);
			MotorRender.Graphics.SetTexture (ContenedorShaders.ShaderMascara.Uniformes["ColorTexture"], texturaActual.texturaInterna);
			MotorRender.Graphics.SetTexture (ContenedorShaders.ShaderMascara.Uniformes["mask"], mascaraActual.texturaInterna);
			// Vertices are already in world space, so only the camera's ViewProjection is sent and
			// no per-sprite world matrix is needed.
			shader.SetUniformValue (ContenedorShaders.ShaderMascara.Uniformes["WorldViewProj"], ref MotorRender.Camara.ViewProjection);
			shader.SetUniformValue (ContenedorShaders.ShaderMascara.Uniformes["TexelOffset"], ref texturaActual.TexelOffset);
			MotorRender.Graphics.Enable (EnableMode.Blend);
			// With depth testing off, overlap follows draw order. Additive mode sums colors (One,
			// One), and otherwise standard alpha blending is used.
			MotorRender.Graphics.Disable (EnableMode.DepthTest);
			MotorRender.Graphics.Enable (EnableMode.CullFace);
			if (aditivo)
				MotorRender.Graphics.SetBlendFunc (BlendFuncMode.Add, BlendFuncFactor.One, BlendFuncFactor.One);
			else
				MotorRender.Graphics.SetBlendFunc (BlendFuncMode.Add, BlendFuncFactor.SrcAlpha, BlendFuncFactor.OneMinusSrcAlpha);
			// Six indices are drawn per queued sprite. The counter is then reset so the arrays are
			// refilled from the start.
			MotorRender.Graphics.DrawArrays (DrawMode.Triangles, 0, spriteActual * 2 * 3);
			spriteActual = 0;
		}

		public void FinalizarDibujado(Motor MotorRender)
		{
			DibujarBatch (MotorRender);
		}
	}
}

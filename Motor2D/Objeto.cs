/*
 * A 3D model part drawn with ContenedorShaders.ShaderObjeto. It holds a VertexBuffer from
 * GestorObjetos and a texture, along with transform, diffuse color and specular settings. The
 * transform setters mark the world matrix stale. ActualizarMundo rebuilds the matrix only when it
 * is stale. Dibujar then combines it with the camera and the engine's light to set the shader
 * uniforms and draw, so ActualizarMundo must run first for transform changes to show.
 */
using Sce.PlayStation.Core.Graphics;
using Sce.PlayStation.Core;

namespace Motor2D
{
	public class Objeto
	{
		/// <summary>
		/// Fetches material IndiceV of the file through GestorObjetos. A file with a bad header
		/// leaves vertices as it was.
		/// </summary>
		public void CargarDatos(string ArchivoObjeto, int IndiceV = 0){
			GestorObjetos.CargarVerticesEIndices (ArchivoObjeto, ref vertices, IndiceV);
		}
		/// <summary>
		/// Stores a 0–1 RGBA value. It starts all zero until R, G, B and Alpha are set.
		/// </summary>
		Vector4 ColorDifuso;
		VertexBuffer vertices;

		/// <summary>
		/// R, G and B use a 0–255 scale, so R = 255 stores 1. Alpha uses 0–100, so Alpha = 50
		/// stores 0.5.
		/// </summary>
		public float R { get { return ColorDifuso.X * 255; } set { ColorDifuso.X = value / 255; } }
		public float G { get { return ColorDifuso.Y * 255; } set { ColorDifuso.Y = value / 255; } }
		public float B { get { return ColorDifuso.Z * 255; } set { ColorDifuso.Z = value / 255; } }
		public float Alpha { get { return ColorDifuso.W * 100; } set { ColorDifuso.W = value / 100; } }


		public Textura Textura;

		public bool Aditivo = false;

		internal Matrix4 mundo = Matrix4.Identity;
		/// <summary>
		/// Set by every position, rotation and scale setter. Pulido and PotenciaEspecular leave it
		/// alone because they only feed uniforms, not the matrix.
		/// </summary>
		internal bool necesitaActualizar = true;
		private float x = 0;
		private float y = 0;
		private float z = 0;
		private float rotacionX = 0;
		private float rotacionY = 0;
		private float rotacionZ = 0;
		private float escalaX = 1;
		private float escalaY = 1;
		private float escalaZ = 1;
		private float pulido = 500;
		private float potenciaEspecular = 1;

		public float X { get { return x; } set { x = value; necesitaActualizar = true; } }

		public float Y { get { return y; } set { y = value; necesitaActualizar = true; } }

		public float Z { get { return z; } set { z = value; necesitaActualizar = true; } }

		public float RotacionX { get { return rotacionX; } set { rotacionX = value; necesitaActualizar = true; } }

		public float RotacionY { get { return rotacionY; } set { rotacionY = value; necesitaActualizar = true; } }
		public float RotacionZ { get { return rotacionZ; } set { rotacionZ = value; necesitaActualizar = true; } }

		public float EscalaX { get { return escalaX; } set { escalaX = value; necesitaActualizar = true; } }

		public float EscalaY { get { return escalaY; } set { escalaY = value; necesitaActualizar = true; } }
		public float EscalaZ { get { return escalaZ; } set { escalaZ = value; necesitaActualizar = true; } }
		public float Pulido { get { return pulido; } set { pulido = value; } }
		public float PotenciaEspecular { get { return potenciaEspecular; } set { potenciaEspecular = value; } }

		public Objeto ()
		{
			
		}
		/// <summary>
		/// Used by GestorObjetos.CargarObjeto. The texture path is resolved through GestorTexturas.
		/// </summary>
		internal Objeto(VertexBuffer Vertices, string Textura)
		{
			this.vertices = Vertices;
			this.Textura = GestorTexturas.ObtenerTextura (Textura);
		}

		internal void ActualizarMundo()
		{
			if (necesitaActualizar) {
				// Given that the product is Translation·Rotation·Scale and that mvp multiplies it
				// on the right of ViewProjection, points are scaled first, then rotated, then
				// moved.
				mundo = Matrix4.Translation (x, y, z)
					* Matrix4.RotationYxz(rotacionX, rotacionY, rotacionZ)
					* Matrix4.Scale (escalaX, escalaY, escalaZ);
				necesitaActualizar = false;
			}
		}

		internal void Dibujar(Motor MotorRender)
		{
			var shader = ContenedorShaders.ShaderObjeto.ShaderInterno;


			MotorRender.Graphics.SetShaderProgram (shader);
			MotorRender.Graphics.SetVertexBuffer (0, vertices);
			MotorRender.Graphics.SetTexture (ContenedorShaders.ShaderObjeto.Uniformes ["ColorTexture"], Textura.texturaInterna);

			// mvp is rebuilt on every draw from the current camera and mundo.
			var mvp = MotorRender.Camara.ViewProjection * mundo;
			// Normals use the inverse transpose of the world matrix so they stay perpendicular to
			// surfaces under non-uniform scale.
			var worldNormals =  Matrix4.Transpose(Matrix4.Inverse (mundo));
			shader.SetUniformValue (ContenedorShaders.ShaderObjeto.Uniformes ["WorldViewProj"], ref mvp);
			shader.SetUniformValue (ContenedorShaders.ShaderObjeto.Uniformes ["World"], ref mundo);
			shader.SetUniformValue (ContenedorShaders.ShaderObjeto.Uniformes ["WorldInverseTranspose"], ref worldNormals);
			shader.SetUniformValue (ContenedorShaders.ShaderObjeto.Uniformes ["ViewInverse"], ref MotorRender.Camara.ViewInverse);

			shader.SetUniformValue (ContenedorShaders.ShaderObjeto.Uniformes ["LightPosition"], ref MotorRender.Luz3D.Posicion);
			// The light and ambient colors are sent as RGB only; their alpha is dropped.
			var luz = MotorRender.Luz3D.Color.color.Xyz;
			var ambiental = MotorRender.LuzAmbiental3D.color.Xyz;
			shader.SetUniformValue (ContenedorShaders.ShaderObjeto.Uniformes ["LightColor"], ref luz);
			shader.SetUniformValue (ContenedorShaders.ShaderObjeto.Uniformes ["AmbientColor"], ref ambiental);
			shader.SetUniformValue (ContenedorShaders.ShaderObjeto.Uniformes ["SpecExpon"], pulido);
			shader.SetUniformValue (ContenedorShaders.ShaderObjeto.Uniformes ["Ks"], potenciaEspecular);
			shader.SetUniformValue (ContenedorShaders.ShaderObjeto.Uniformes ["DiffuseColor"], ref ColorDifuso);

			// Unlike the sprite batch, objects use depth testing and back-face culling, so they
			// occlude one another by depth rather than by draw order.
			MotorRender.Graphics.Enable (EnableMode.DepthTest);
			MotorRender.Graphics.SetCullFace (CullFaceMode.Back, CullFaceDirection.Cw);
			if (Aditivo)
				MotorRender.Graphics.SetBlendFunc (BlendFuncMode.Add, BlendFuncFactor.One, BlendFuncFactor.One);
			else
				MotorRender.Graphics.SetBlendFunc (BlendFuncMode.Add, BlendFuncFactor.SrcAlpha, BlendFuncFactor.OneMinusSrcAlpha);
			// The buffer's IndexCount sets how many indices are drawn as triangles.
			MotorRender.Graphics.DrawArrays (DrawMode.Triangles, 0, vertices.IndexCount);
		}
	}

}

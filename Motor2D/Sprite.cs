/*
 * Holds a textured quad or a string of glyph quads, plus position, size, colour and rotation data
 * for drawing. Texture lookup goes through GestorTexturas, so sprites sharing a path share one
 * texture. Setting Texto or Fuente rebuilds the glyph vertices and UVs at the current escalaTexto.
 * Setting AltoTexto or AnchoTexto first picks a new scale so the string fits that height or width.
 * Rotation matrices are rebuilt only when Rotacion is set.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Sce.PlayStation.Core;
using Sce.PlayStation.Core.Graphics;

namespace Motor2D
{


	public class Sprite
	{
		internal static Dictionary<float,float> renderedDepths = new Dictionary<float, float>();
		
		public static float FactorZ = -0.5f;
		
		public float Alto;
		public float Ancho;
					
		public float X;
		public float Y;
		public float Z;
		
		public Boolean Aditivo;
		public Boolean EmisorLuz;
		public Boolean Iluminado;

		private float altoTexto;

		internal Boolean modoTexto = false;
		
		/// <summary>
		/// Alpha is a 0 to 100 percentage over the 0 to 1 Af channel, so 50 stores 0.5.
		/// </summary>
		public virtual float Alpha {
			get {
				return Color.Af * 100f;
			}
			set {
				Color.Af = value / 100f;
			}
		}

		public float AltoTexto
		{
			get
			{	
				return altoTexto;
			}
			set
			{
				altoTexto = value;
				CalcularEscalaTextoDesdeAlto (value);
			}
		}

		private float anchoTexto;

		public float AnchoTexto
		{
			get 
			{	
				return anchoTexto;
			}
			set
			{
				anchoTexto = value;
				CalcularEscalaTextoDesdeAncho (value);
			}
		}

		private void CalcularEscalaTextoDesdeAncho(float Ancho)
		{
			// Without both font and text, only the stored width changes, and the scale and
			// vertices stay as they were.
			if (fuente == null || texto == null)
				return;

			float altoMaximo = 0;

			float anchoAcumulado = 0;

			foreach (char letra in texto) {
				altoMaximo = Math.Max (altoMaximo, fuente [letra].Alto);
				anchoAcumulado += fuente [letra].Ancho;
			}

			// Scale is the target width over the summed glyph widths, and the height then follows
			// from the tallest glyph.
			escalaTexto = Ancho / anchoAcumulado;
			altoTexto = escalaTexto * altoMaximo;
			
			CalcularString ();
		}

		/// <summary>
		/// Scale is the target height over the tallest glyph. Glyphs 16 high totalling 100 wide
		/// with Alto 32 give scale 2 and anchoTexto 200. An empty string leaves altoMaximo at 0 and
		/// gives a non-finite scale, and a char missing from fuente throws.
		/// </summary>
		private void CalcularEscalaTextoDesdeAlto(float Alto)
		{
			if (fuente == null || texto == null)
				return;
			
			float altoMaximo = 0;
			
			float anchoAcumulado = 0;
			
			foreach(char letra in texto)
			{
				altoMaximo = Math.Max(altoMaximo, fuente[letra].Alto);
				anchoAcumulado += fuente[letra].Ancho;
			}
			escalaTexto = Alto/altoMaximo;
			anchoTexto = escalaTexto * anchoAcumulado;
		
			CalcularString ();
		}

		public bool Visible = true;


		private float rotacion;
		
		public float Rotacion {
			get {
				return rotacion;
			}
			set {
				rotacion = value;
				// DesplazamientoRotacionX/Y take effect only when CalcularMatriz runs, so set them
				// before Rotacion or call CalcularMatriz again.
				CalcularMatriz();
			}
		}
		
		public Textura textura;

		internal Matrix4 matrizRotacion;
		internal Quaternion quatRotacion;

		public float DesplazamientoRotacionX;
		public float DesplazamientoRotacionY;

		internal Matrix4 matrizCentroRotacion;
		internal Matrix4 matrizCentroRotacionInversa;
		
		public float XCentro {
			get {
				return X + (Ancho / 2.0f);
			}
			set {
				// The setter keeps Ancho fixed and moves X: Ancho 64 with XCentro 100 gives X 68.
				X = value - (Ancho / 2.0f);
			}
		}
		
		public float YCentro {
			get {
				return Y + (Alto / 2.0f);
			}
			set {
				Y = value - (Alto / 2.0f);
			}
		}

		public float XCentroTexto {
			get {
				return X + (AnchoTexto / 2.0f);
			}
		}

		public float YCentroTexto {
			get {
				return Y + (AltoTexto / 2.0f);
			}
		}

		/// <summary>
		/// Diccionario que contiene las coordenadas de una fuente
		/// </summary>
		internal Dictionary<char, LetraFuente> fuente;
		/// <summary>
		/// Propiedad que gestiona la fuente. Al asignarle el diccionario correspondiente se calculan los vértices y UVs.
		/// </summary>
		/// <value>The fuente.</value>
		public Dictionary<char, LetraFuente> Fuente
		{
			get
			{
				return fuente;
			}
			set
			{
				fuente = value;
				RecalcularTams();
				CalcularString ();
			}
		}

		internal string texto;

		/// <summary>
		/// Propiedad que gestiona el texto a mostrar.
		/// </summary>
		/// <value>The texto.</value>
		public string Texto
		{
			get
			{ return texto; }

			set
			{
				texto = value;
				RecalcularTams ();
				CalcularString ();
			}
		}

		private void RecalcularTams()
		{
			if (fuente == null || texto == null)
				return;
			
			float altoMaximo = 0;
			
			float anchoAcumulado = 0;
			
			foreach(char letra in texto)
			{
				altoMaximo = Math.Max(altoMaximo, fuente[letra].Alto);
				anchoAcumulado += fuente[letra].Ancho;
			}
			
			// Keeps the current escalaTexto, so changing text or font rescales both dimensions by
			// the existing factor rather than toward a fixed target size.
			altoTexto = escalaTexto * altoMaximo;
			anchoTexto = escalaTexto * anchoAcumulado;
		}

		internal float escalaTexto = 1;

		private string archivoTextura;

		public string ArchivoTextura
		{
			get
			{
				return archivoTextura;
			}
			set
			{
				archivoTextura = value;
				// Gets the shared cached texture, loading the file only on the first request for
				// that path.
				textura = GestorTexturas.ObtenerTextura(value);
			}
		}

		internal Vector2[] verticesTexto;
		internal Vector2[] uvsTexto;

		/// <summary>
		/// Método interno que recalcula los vértices y UVs cuando cambian los datos relacionados con Texto y Fuente.
		/// </summary>
		private void CalcularString()
		{
			if(fuente == null || texto == null)
				return;
			
			var verticesAuxiliar = new List<Vector2>();
			var uvsAuxiliar = new List<Vector2>();
			
			float anchoAcumulado = 0;
			
			foreach(char letra in texto)
			{
				// Each glyph adds the scaled corners (left,0), (right,0), (right,height),
				// (left,height), in the same order as its UVs and the default UV array.
				var letraF = fuente[letra];
				var vertice0 = new Vector2()
				{
					X = anchoAcumulado*escalaTexto,
					Y = 0
				};
				var vertice1 = new Vector2()
				{
					X = (anchoAcumulado+letraF.Ancho)*escalaTexto,
					Y = 0
				};
				var vertice2 = new Vector2()
				{
					X = (anchoAcumulado+letraF.Ancho)*escalaTexto,
					Y = (letraF.Alto)*escalaTexto
				};
				var vertice3 = new Vector2()
				{
					X = anchoAcumulado*escalaTexto,
					Y = (letraF.Alto)*escalaTexto
				};
				
				// The font's Vector4 holds the two U bounds in X and Y and the two V bounds in Z
				// and W.
				var uv = fuente[letra].UV;
				var x1 = uv.X;
				var x2 = uv.Y;
				var y1 = uv.Z;
				var y2 = uv.W;
				var uv0 = new Vector2()
				{					
					X = x1,
					Y = y1
				};
				var uv1 = new Vector2()
				{
					X = x2,
					Y = y1
				};
				var uv2 = new Vector2()
				{
					X = x2,
					Y = y2
				};
				var uv3 = new Vector2()
				{
					X = x1,
					Y = y2
				};
				
				verticesAuxiliar.Add(vertice0);
				verticesAuxiliar.Add(vertice1);
				verticesAuxiliar.Add(vertice2);
				verticesAuxiliar.Add(vertice3);
				
				uvsAuxiliar.Add(uv0);
				uvsAuxiliar.Add(uv1);
				uvsAuxiliar.Add(uv2);
				uvsAuxiliar.Add(uv3);
				
				// The advance is summed unscaled and scaled per vertex: widths 10 and 12 at scale
				// 2 give quads spanning 0-20 and 20-44.
				anchoAcumulado += letraF.Ancho;
			}
			
			verticesTexto = verticesAuxiliar.ToArray();
			uvsTexto = uvsAuxiliar.ToArray();
			
			modoTexto = true;
		}

		/// <summary>
		/// Default UVs cover the whole texture, with the corners in the same order as the glyph
		/// quads.
		/// </summary>
		public Vector2[] UV = new Vector2[] {
				new Vector2() {
					X = 0,
					Y = 0
				},
				new Vector2() {
					X = 1,
					Y = 0
				},
				new Vector2() {
					X = 1,
					Y = 1
				},
				new Vector2() {
					X = 0,
					Y = 1
				}
			
		};

		public Sprite(String ArchivoTextura)
		{
			// The setter loads or reuses the texture, and its pixel size then becomes Ancho and
			// Alto.
			this.ArchivoTextura = ArchivoTextura;
			Ancho = textura.texturaInterna.Width;
			Alto = textura.texturaInterna.Height;
		}

		/// <summary>
		/// Reinitialises an existing sprite the same way the path constructor does.
		/// </summary>
		public void Construir(String ArchivoTextura)
		{
			this.ArchivoTextura = ArchivoTextura;
			Ancho = textura.texturaInterna.Width;
			Alto = textura.texturaInterna.Height;
		}

		public ColorAvanzado Color = new ColorAvanzado() {
			color = new Vector4(1, 1, 1, 1)
		};

		/// <summary>
		/// Leaves textura null, so set ArchivoTextura before AsignarUV, which divides by the
		/// texture's size.
		/// </summary>
		public Sprite()
		{
		}

		/// <summary>
		/// Función encargada de calcular la matriz de rotación y centro de rotación del sprite.
		/// </summary>
		public void CalcularMatriz()
		{
			// A rotation of 0 skips the rebuild, so going back to 0 leaves the previous matrices
			// in place.
			if (rotacion != 0)
			{
				matrizRotacion = Matrix4.RotationZ (rotacion);
				quatRotacion = Quaternion.FromMatrix4 (matrizRotacion);
				
				matrizCentroRotacion = Matrix4.Translation (new Vector3 (DesplazamientoRotacionX, DesplazamientoRotacionY, 0));
				matrizCentroRotacionInversa = Matrix4.Inverse (matrizCentroRotacion);
			}
		}

		/// <summary>
		/// Converts a pixel rectangle to normalised UVs: a texture 256 wide with X 64 and Width 32
		/// gives u from 0.25 to 0.375.
		/// </summary>
		public void AsignarUV(float X, float Y, float Width, float Height)
		{
			UV = new Vector2[] {
				new Vector2() {
					X = X / textura.texturaInterna.Width,
					Y = Y / textura.texturaInterna.Height
				},
				new Vector2() {
					X = (X + Width) / textura.texturaInterna.Width,
					Y = Y / textura.texturaInterna.Height
				},
				new Vector2() {
					X = (X + Width) / textura.texturaInterna.Width,
					Y = (Y + Height) / textura.texturaInterna.Height
				},
				new Vector2() {
					X = X / textura.texturaInterna.Width,
					Y = (Y + Height) / textura.texturaInterna.Height
				}
			
			};
		}
	}
}

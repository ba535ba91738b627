/*
 * Loads the four shader programs the renderer uses from compiled files under /Application/shaders
 * and wraps each in a Shader that maps attribute and uniform names to the indices the program
 * reports. IniciarShaders fills static fields shared within the assembly, and the Motor2D Motor
 * constructor calls it before it builds its camera and batches.
 */
using System.Collections.Generic;
using Sce.PlayStation.Core.Graphics;
using Sce.PlayStation.Core;

namespace Motor2D
{
	public class ContenedorShaders
	{
		internal static Shader ShaderLightMap;
		internal static Shader ShaderTextura;
		internal static Shader ShaderMascara;
		internal static Shader ShaderObjeto;
		internal static void IniciarShaders()
		{
			// The texture and light-map shaders share this attribute list; the object and mask
			// shaders pass their own.
			string archivo = @"/Application/shaders/TextureShader.cgx";
			string[] atributos = new string[]{
				"a_Position",
				"a_TexCoord",
				"a_Color"
			};
			ShaderTextura = new Shader(archivo,atributos, new string[]{"WorldViewProj","ColorTexture","TexelOffset"});
			ShaderLightMap = new Shader(@"/Application/shaders/LightMapShader.cgx",atributos, new string[]{"WorldViewProj","ColorTexture","TexelOffset","LightMap","LightMapSize","LightMapDisplacement","Power","Bias"});
			ShaderObjeto = new Shader(@"/Application/shaders/ObjectShader.cgx",new string[]{"a_Position","a_TexCoord","a_Normal"}, new string[]{"WorldViewProj","World","WorldInverseTranspose","ViewInverse","LightPosition","LightColor","AmbientColor","SpecExpon","Ks","ColorTexture","DiffuseColor"});
			ShaderMascara = new Shader(@"/Application/shaders/MaskShader.cgx",new string[]{"a_Position","a_TexCoord","a_TexCoordMask","a_Color"}, new string[]{"WorldViewProj","ColorTexture","mask","TexelOffset"});

		}
	}
	public class Shader
	{
		public Dictionary<string, int> Atributos = new Dictionary<string, int> ();
		public Dictionary<string, int> Uniformes = new Dictionary<string, int> ();
		public Sce.PlayStation.Core.Graphics.ShaderProgram ShaderInterno;

		public Shader (string Archivo, string[] NombresAtributos, string[] NombresUniformes)
		{
			ShaderInterno = new ShaderProgram (Archivo);
			// Dictionary.Add throws on a repeated key, so each name array must hold distinct
			// names.
			foreach (var s in NombresAtributos)
				Atributos.Add (s, ShaderInterno.FindAttribute (s));
			foreach (var s in NombresUniformes) {
				Uniformes.Add (s, ShaderInterno.FindUniform (s));
				// When GetUniformTexture returns something other than -1, that index replaces the
				// uniform location stored for the name.
				var textIndex = ShaderInterno.GetUniformTexture (Uniformes [s]);
				if (textIndex != -1)
					Uniformes [s] = textIndex;
			}
		}

	}
}

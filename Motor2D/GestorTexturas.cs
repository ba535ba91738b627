/*
 * Loads image files as GPU textures and caches them by path in one shared dictionary. Every
 * request for the same path string returns the same Textura until LimpiarTexturas disposes and
 * forgets them all.
 */
using System;
using System.Collections.Generic;
using Sce.PlayStation.Core;
using Sce.PlayStation.Core.Graphics;

namespace Motor2D
{
	public class Textura : IDisposable
	{
		internal Texture2D texturaInterna;
		internal string archivoTextura;
		
		internal Vector2 TexelOffset;

		public string ArchivoTextura
		{
			get {
				return archivoTextura;
			}
		}

		public Textura(string ArchivoTextura)
		{
			this.archivoTextura = ArchivoTextura;
			try {
				texturaInterna = new Texture2D(archivoTextura, false);
			} catch (Exception e) {
				// Rethrows with the path appended, and the failed texture never reaches the cache.
				throw new Exception(e.Message+" - "+ArchivoTextura);
			}
			texturaInterna.SetWrap(TextureWrapMode.Repeat);
			
			// Half a texel in UV units: a texture 256 pixels wide gives 0.5 / 256 = 0.00195.
			TexelOffset = new Vector2(1.0f / texturaInterna.Width, 1.0f / texturaInterna.Height) / 2.0f;
			
			
		}

		public void Dispose()
		{
			texturaInterna.Dispose();
			texturaInterna = null;
			archivoTextura = null;
		}
	}

	public static class GestorTexturas
	{

		static Dictionary<string, Textura> texturas = new Dictionary<string, Textura>();

		public static void PrecargarTextura(string ArchivoTextura)
		{
			if (!texturas.ContainsKey(ArchivoTextura)) {
				Textura tex = new Textura(ArchivoTextura);
				texturas.Add(ArchivoTextura, tex);
			}
		}

		public static Textura ObtenerTextura(string ArchivoTextura)
		{
			if (!texturas.ContainsKey(ArchivoTextura)) {
				Textura tex = new Textura(ArchivoTextura);
				texturas.Add(ArchivoTextura, tex);
				return tex;
			} else {
				return texturas[ArchivoTextura];
			}
		}

		/// <summary>
		/// Sprites still holding a Textura keep the disposed object, so call this only when none of
		/// them will draw again.
		/// </summary>
		public static void LimpiarTexturas()
		{
			foreach (Textura txt in texturas.Values) {
				txt.Dispose();
			}
			texturas.Clear();
		}
	}
}

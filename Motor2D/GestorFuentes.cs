/*
 * Caches glyph tables per font file path. PrecargarFuente reads a list of InformacionLetra from
 * XML and turns each entry into a LetraFuente keyed by a character. ObtenerFuente loads the file
 * on first request and returns the cached dictionary. DescargarFuente and LimpiarFuentes drop
 * entries, so the next request reads the file again.
 */
using System.Collections.Generic;
using System.Xml.Serialization;
using System.IO;
using Sce.PlayStation.Core;

namespace Motor2D
{
	public static class GestorFuentes
	{
		static Dictionary<string, Dictionary<char, LetraFuente>> fuentes = new Dictionary<string, Dictionary<char, LetraFuente>>();
		public static void PrecargarFuente(string ArchivoFuente)
		{
			if (!fuentes.ContainsKey (ArchivoFuente)) {
				XmlSerializer serializador = new XmlSerializer (typeof(List<InformacionLetra>));
				using FileStream fs = File.OpenRead (ArchivoFuente);

				var listaLetras = (List<InformacionLetra>)serializador.Deserialize (fs);

				Dictionary<char,LetraFuente> dict = new Dictionary<char, LetraFuente> ();

				LetraFuente letra;
				foreach (var informacion in listaLetras) {
					letra = new LetraFuente ();
					// The UV vector is packed as (X1, X2, Y1, Y2), so its Y component holds X2 and
					// its Z holds Y1.
					letra.UV = new Vector4(informacion.X1,informacion.X2,informacion.Y1,informacion.Y2);
					letra.Alto = informacion.Alto;
					letra.Ancho = informacion.Ancho;
					// An empty Letra maps to the space character. A repeated character makes
					// Dictionary.Add throw, so that font is never cached.
					dict.Add (informacion.Letra == "" ? ' ' : informacion.Letra [0], letra);
				}

				fuentes.Add (ArchivoFuente, dict);

			}
		}
		public static void DescargarFuente(string ArchivoFuente)
		{
			fuentes.Remove (ArchivoFuente);
		}
		public static Dictionary<char,LetraFuente> ObtenerFuente(string ArchivoFuente)
		{
			if (!fuentes.ContainsKey (ArchivoFuente)) {
				PrecargarFuente (ArchivoFuente);
			}
			return fuentes [ArchivoFuente];
		}
		public static void LimpiarFuentes()
		{
			fuentes.Clear ();
		}
	}

	public class LetraFuente {
		public Vector4 UV;
		public float Ancho;
		public float Alto;
	}

}

/*
 * Holds one shared static DatosC and persists it as XML in a file under /Documents/. Cargar must
 * run before Datos is read: it deserializes an existing file, or builds defaults through
 * Inicializar and writes them with Guardar. Guardar serializes to a string, replaces the file, and
 * silently swallows any error.
 */
using System;
using System.IO;
using Motor2D;
using System.Xml.Serialization;
using System.Text;
namespace GameV
{
	public class Vault
	{
		public class DatosC
		{
			public int[] Record = new int[31];
			public int Musica_Guardada;
			public float Tiempo_Segundos;
			public DatosC()
			{
			}
		}
		public class Datos_FuncionesC
		{
			public Datos_FuncionesC()
			{
			}
			public static void Inicializar()
			{
				// Walks indices 0 through 30, which covers exactly the 31 Record slots.
				int X = 0;
				do
				{
					Vault.Datos.Record[X] = 0;
					X = checked(X + 1);
				} while (X <= 30);
				Vault.Datos.Musica_Guardada = 1;
				Vault.Datos.Tiempo_Segundos = 60f;
			}
		}
		public static Vault.DatosC Datos;
		public static Vault.Datos_FuncionesC Datos_Funciones;
		public Vault()
		{
		}
		public static void Cargar(string Archivo = "Datos")
		{
			try
			{
				string FichNom = Vault.NombreArchivoExtraer(Archivo);
				if (File.Exists(FichNom))
				{
					Stream Fich = File.OpenRead(FichNom);
					XmlSerializer Serializer = new XmlSerializer(typeof(Vault.DatosC));
					Vault.Datos = (Vault.DatosC)Serializer.Deserialize(Fich);
					Fich.Close();
					Fich.Dispose();
				}
				else
				{
					Vault.Datos = new Vault.DatosC();
					Vault.Datos_FuncionesC.Inicializar();
					Vault.Guardar(Archivo);
				}
			}
			catch (Exception)
			{
				// A failed Deserialize never assigns, so any earlier Datos survives; defaults
				// apply only when nothing is loaded.
				if (Vault.Datos == null)
				{
					Vault.Datos = new Vault.DatosC();
					Vault.Datos_FuncionesC.Inicializar();
				}
			}
		}
		public static void Guardar(string Archivo = "Datos")
		{
			try
			{
				if (Vault.Datos != null)
				{
					XmlSerializer Serializer = new XmlSerializer(typeof(Vault.DatosC));
					StringWriter tw = new StringWriter();
					Serializer.Serialize(tw, Vault.Datos);
					string str = tw.ToString();
					tw.Close();
					tw.Dispose();
					string FichNom = Vault.NombreArchivoExtraer(Archivo);
					// OpenWrite does not truncate, so deleting first stops a shorter save from
					// leaving stale trailing bytes.
					File.Delete(FichNom);
					Stream Fich = File.OpenWrite(FichNom);
					byte[] barr = new UnicodeEncoding().GetBytes(str);
					Fich.Write(barr, 0, barr.Length);
					Fich.Close();
					Fich.Dispose();
				}
			}
			catch (Exception)
			{
			}
		}
		private static string NombreArchivoExtraer(string Nombre)
		{
			return "/Documents/" + Nombre;
		}
	}
}

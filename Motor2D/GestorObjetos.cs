/*
 * Reads a binary model file into one VertexBuffer per material and caches the result by path in
 * buffers. The file starts with the string "GMDL!=" and an int32 material count. Each material
 * then holds a name, followed by int32-counted runs of positions (3 floats), UVs (2 floats),
 * normals (3 floats) and indices (int32). CargarObjeto pairs each material's buffer with one
 * texture, in file order, to build Objeto instances. CargarVerticesEIndices hands back a single
 * material's buffer, and only CargarObjeto stores new entries in the cache.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.IO;
using Sce.PlayStation.Core.Graphics;
using Sce.PlayStation.Core;

namespace Motor2D
{
	public class GestorObjetos
	{
		/// <summary>
		/// Keyed by the model file path as passed in, so two different spellings of one path are
		/// read and cached separately.
		/// </summary>
		internal static Dictionary<string, BuffersObjeto> buffers = new Dictionary<string, BuffersObjeto> ();

		public static void CargarVerticesEIndices(string ArchivoObjeto, ref VertexBuffer Vertices, int Indice = 0)
		{
			BuffersObjeto buffer = buffers.ContainsKey (ArchivoObjeto) ? buffers [ArchivoObjeto] : null;
			if (buffer == null) {
				buffer = new BuffersObjeto ();


				using BinaryReader br = new BinaryReader (File.OpenRead (ArchivoObjeto));

				string tituloArchivo = br.ReadString ();
				// A wrong header leaves Vertices unchanged and caches nothing.
				if (tituloArchivo != "GMDL!=")
					return;

				int cantidadMateriales = br.ReadInt32 ();
				for (int i = 0; i < cantidadMateriales; i++) {
					List<Vector3> vertices = new List<Vector3> ();
					List<Vector2> uvs = new List<Vector2> ();
					List<Vector4> normales = new List<Vector4> ();
					List<ushort> indices = new List<ushort> ();

					string nombreMaterialAUsar = br.ReadString ();
					int cantidadVertices = br.ReadInt32 ();

					for (int j = 0; j < cantidadVertices; j++) {
						Vector3 v = new Vector3 () { X = br.ReadSingle (), Y = br.ReadSingle (), Z = br.ReadSingle () };
						vertices.Add (v);
					}

					int cantidadUvs = br.ReadInt32 ();
					for (int j = 0; j < cantidadUvs; j++) {
						Vector2 v = new Vector2 () { X = br.ReadSingle (), Y = br.ReadSingle () };
						uvs.Add (v);
					}

					int cantidadNormales = br.ReadInt32 ();
					for (int j = 0; j < cantidadNormales; j++) {
						// Normals are widened to Vector4 with W = 1 to fill the Float4 stream.
						Vector4 v = new Vector4 () { X = br.ReadSingle (), Y = br.ReadSingle (), Z = br.ReadSingle (), W = 1 };
						normales.Add (v);
					}

					int cantidadIndices = br.ReadInt32 ();
					for (int j = 0; j < cantidadIndices; j++) {
						// Each int32 index is narrowed to ushort, so a value of 65536 becomes 0
						// and 65537 becomes 1.
						indices.Add ((ushort)br.ReadInt32 ());
					}

					// Every vertex needs exactly one UV and one normal. A mismatch aborts the
					// whole load, discarding any materials already built.
					if (vertices.Count != uvs.Count || vertices.Count != normales.Count) {
						return;
					}

					// The three streams are position Float3, UV Float2 and normal Float4. Their
					// order fixes the stream numbers 0, 1 and 2 passed to SetVertices below.
					VertexBuffer buffer0 = new VertexBuffer (vertices.Count, indices.Count, VertexFormat.Float3, VertexFormat.Float2, VertexFormat.Float4);
					buffer0.SetVertices (0, vertices.ToArray (), 0, 0, vertices.Count);
					buffer0.SetVertices (1, uvs.ToArray (), 0, 0, uvs.Count);
					buffer0.SetVertices (2, normales.ToArray (), 0, 0, normales.Count);
					buffer0.SetIndices (indices.ToArray ());
					buffer.vertices.Add (buffer0);

				}
				// Indice picks a material in file order. An index past the material count throws.
				Vertices = buffer.vertices [Indice];
			} else {
				Vertices = buffer.vertices [Indice];
			}
		}

		/// <summary>
		/// Returns null on a bad header, on mismatched vertex, UV and normal counts, or when the
		/// texture count differs from the material count.
		/// </summary>
		public static Objeto[] CargarObjeto(string ArchivoObjeto, string[] ArchivosTextura)
		{
			BuffersObjeto buffer = buffers.ContainsKey (ArchivoObjeto) ? buffers [ArchivoObjeto] : null;
			if (buffer == null) {
				buffer = new BuffersObjeto ();


				using BinaryReader br = new BinaryReader (File.OpenRead (ArchivoObjeto));

				string tituloArchivo = br.ReadString ();
				if (tituloArchivo != "GMDL!=")
					return null;

				int cantidadMateriales = br.ReadInt32 ();
				for (int i = 0; i < cantidadMateriales; i++) {
					List<Vector3> vertices = new List<Vector3> ();
					List<Vector2> uvs = new List<Vector2> ();
					List<Vector4> normales = new List<Vector4> ();
					List<ushort> indices = new List<ushort> ();

					string nombreMaterialAUsar = br.ReadString ();
					int cantidadVertices = br.ReadInt32 ();

					for (int j = 0; j < cantidadVertices; j++) {
						Vector3 v = new Vector3 () { X = br.ReadSingle (), Y = br.ReadSingle (), Z = br.ReadSingle () };
						vertices.Add (v);
					}

					int cantidadUvs = br.ReadInt32 ();
					for (int j = 0; j < cantidadUvs; j++) {
						Vector2 v = new Vector2 () { X = br.ReadSingle (), Y = br.ReadSingle () };
						uvs.Add (v);
					}

					int cantidadNormales = br.ReadInt32 ();
					for (int j = 0; j < cantidadNormales; j++) {
						Vector4 v = new Vector4 () { X = br.ReadSingle (), Y = br.ReadSingle (), Z = br.ReadSingle () , W = 1};
						normales.Add (v);
					}

					int cantidadIndices = br.ReadInt32 ();
					for (int j = 0; j < cantidadIndices; j++) {
						indices.Add ((ushort)br.ReadInt32());
					}

					if (vertices.Count != uvs.Count || vertices.Count != normales.Count) {
						return null;
					}

					VertexBuffer buffer0 = new VertexBuffer (vertices.Count, indices.Count, VertexFormat.Float3, VertexFormat.Float2, VertexFormat.Float4);
					buffer0.SetVertices (0, vertices.ToArray (), 0, 0, vertices.Count);
					buffer0.SetVertices (1, uvs.ToArray (), 0, 0, uvs.Count);
					buffer0.SetVertices (2, normales.ToArray (), 0, 0, normales.Count);
					buffer0.SetIndices (indices.ToArray ());
					buffer.vertices.Add (buffer0);
				
				}

			}
			// One texture is needed per material. For example, a file with 3 materials and 2
			// textures returns null, and newly read buffers are not cached.
			if (buffer.vertices.Count != ArchivosTextura.Length)
				return null;
			List<Objeto> objs = new List<Objeto> ();
			for (var i = 0; i < buffer.vertices.Count; i++) {
				Objeto obj = new Objeto(buffer.vertices[i], ArchivosTextura[i]);
				objs.Add (obj);
			}
			// The cache is filled only after the objects are built, so a failed call leaves no
			// entry and the next call reads the file again.
			if (!buffers.ContainsKey (ArchivoObjeto))
				buffers.Add (ArchivoObjeto, buffer);
			return objs.ToArray();
		}
			
	}

	/// <summary>
	/// Holds one VertexBuffer per material, in the order the materials appear in the file.
	/// </summary>
	class BuffersObjeto {

		public List <VertexBuffer> vertices = new List<VertexBuffer>();

	}

}

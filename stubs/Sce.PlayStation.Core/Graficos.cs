// Plain stand-in for the console SDK (Sce.PlayStation.Core), which can't be had off the device.
// This file: the GPU and the screen. The frame buffer is the console's 960x544; draw state and draw
// calls are accepted and dropped, nothing is drawn. Textures read their real image file (StbImageSharp).
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Threading;
using StbImageSharp;

namespace Sce.PlayStation.Core.Graphics
{
	public enum ClearMask { All }
	public enum EnableMode { Blend, CullFace, DepthTest }
	public enum BlendFuncMode { Add }
	public enum BlendFuncFactor { One, SrcAlpha, OneMinusSrcAlpha, DstColor }
	public enum DrawMode { Triangles }
	public enum CullFaceMode { Back }
	public enum CullFaceDirection { Cw }
	public enum VertexFormat { Float2, Float3, Float4 }
	public enum TextureWrapMode { ClampToEdge, Repeat }
	public enum PixelFormat { Rgba, RgbaH }

	public class FrameBuffer
	{
		public int Width { get; internal set; }
		public int Height { get; internal set; }
	}

	public class GraphicsContext
	{
		readonly FrameBuffer frameBuffer = new FrameBuffer { Width = 960, Height = 544 };
		readonly Stopwatch reloj = Stopwatch.StartNew();
		long siguienteFotograma;

		public FrameBuffer GetFrameBuffer() { return frameBuffer; }
		public void SetClearColor(Vector4 color) { }
		public void Clear(ClearMask mask) { }
		public void Enable(EnableMode mode) { }
		public void Disable(EnableMode mode) { }
		public void SetBlendFunc(BlendFuncMode mode, BlendFuncFactor src, BlendFuncFactor dst) { }
		public void SetCullFace(CullFaceMode mode, CullFaceDirection direction) { }
		public void SetVertexBuffer(int index, VertexBuffer buffer) { }
		public void SetShaderProgram(ShaderProgram program) { }
		public void SetTexture(int index, Texture2D texture) { }
		/// Draw calls counted, for a test to see that a draw happened.
		public int LlamadasDrawArrays { get; private set; }
		public void DrawArrays(DrawMode mode, int first, int count) { LlamadasDrawArrays++; }

		/// Waits for the next 1/60 s, as vsync does.
		public void SwapBuffers()
		{
			long ahora = reloj.ElapsedTicks;
			long periodo = Stopwatch.Frequency / 60;
			if (siguienteFotograma < ahora)
				siguienteFotograma = ahora;
			siguienteFotograma += periodo;
			int espera = (int)((siguienteFotograma - ahora) * 1000 / Stopwatch.Frequency);
			if (espera > 0)
				Thread.Sleep(espera);
		}
	}

	public class VertexBuffer
	{
		public int IndexCount { get; private set; }

		public VertexBuffer(int vertexCount, int indexCount, params VertexFormat[] formats)
		{
			IndexCount = indexCount;
		}

		public void SetVertices(int stream, Array vertices, int to, int from, int count) { }
		public void SetIndices(ushort[] indices, int to, int from, int count) { }
		public void SetIndices(ushort[] indices) { }
	}

	/// Answers attribute and uniform lookups from its own table of the names it was asked for.
	public class ShaderProgram
	{
		readonly Dictionary<string, int> atributos = new Dictionary<string, int>();
		readonly Dictionary<string, int> uniformes = new Dictionary<string, int>();

		public ShaderProgram(string filename)
		{
			if (!File.Exists(filename))
				throw new FileNotFoundException("Shader file not found", filename);
		}

		public int FindAttribute(string name) { return Indice(atributos, name); }
		public int FindUniform(string name) { return Indice(uniformes, name); }

		static int Indice(Dictionary<string, int> tabla, string nombre)
		{
			if (!tabla.ContainsKey(nombre))
				tabla.Add(nombre, tabla.Count);
			return tabla[nombre];
		}

		/// No uniform of the stand-in is a sampler.
		public int GetUniformTexture(int index) { return -1; }

		public void SetUniformValue(int index, float value) { }
		public void SetUniformValue(int index, ref Vector2 value) { }
		public void SetUniformValue(int index, ref Vector3 value) { }
		public void SetUniformValue(int index, ref Vector4 value) { }
		public void SetUniformValue(int index, ref Matrix4 value) { }
	}

	public class Texture2D : IDisposable
	{
		public int Width { get; private set; }
		public int Height { get; private set; }

		public Texture2D(string filename, bool mipmap)
		{
			using (var archivo = File.OpenRead(filename))
			{
				var imagen = ImageResult.FromStream(archivo, ColorComponents.RedGreenBlueAlpha);
				Width = imagen.Width;
				Height = imagen.Height;
			}
		}

		public Texture2D(int width, int height, bool mipmap, PixelFormat format)
		{
			Width = width;
			Height = height;
		}

		public void SetPixels(int level, byte[] pixels, PixelFormat format) { }
		public void SetWrap(TextureWrapMode mode) { }
		public void Dispose() { }
	}
}

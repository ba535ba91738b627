// Plain stand-in for the console SDK (Sce.PlayStation.Core), which can't be had off the device.
// This file: image decoding, done for real by StbImageSharp; a missing file throws, as on the device.
using System;
using System.IO;
using StbImageSharp;

namespace Sce.PlayStation.Core.Imaging
{
	public struct ImageSize
	{
		public int Width;
		public int Height;
	}

	public class Image : IDisposable
	{
		readonly string archivo;
		byte[] pixeles;

		public ImageSize Size { get; private set; }

		public Image(string filename)
		{
			if (!File.Exists(filename))
				throw new FileNotFoundException("Image file not found", filename);
			archivo = filename;
		}

		public void Decode()
		{
			using (var stream = File.OpenRead(archivo))
			{
				var imagen = ImageResult.FromStream(stream, ColorComponents.RedGreenBlueAlpha);
				Size = new ImageSize { Width = imagen.Width, Height = imagen.Height };
				pixeles = imagen.Data;
			}
		}

		/// The decoded pixels, four bytes (R, G, B, A) a pixel, row by row.
		public byte[] ToBuffer() { return pixeles; }

		public void Dispose() { pixeles = null; }
	}
}

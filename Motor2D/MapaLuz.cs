/*
 * Builds a light-map texture either by loading an image or by summing, per texel, each light's
 * colour weakened by squared distance. Both paths fill an RGBA byte buffer through GenerarData,
 * then upload it with GenerarTextura, which replaces the previous texture and drops the buffer.
 * The async variants run GenerarData on a thread-pool worker and pass GenerarTextura and the
 * optional callback to Invoker.BeginInvoke instead of running them on the worker.
 */
using System;
using System.Threading;
using System.Collections.Generic;
using Sce.PlayStation.Core;
using Sce.PlayStation.Core.Graphics;
using Sce.PlayStation.Core.Imaging;

namespace Motor2D
{
	public class MapaLuz : IDisposable
	{
		private byte[] data;
		
		internal Texture2D tex;

		/// <summary>
		/// Texels per world unit on each axis; a 64-texel map 320 units wide gives 0.2, so texel 10
		/// lies 50 units from the map origin.
		/// </summary>
		internal float escalaX;
		internal float escalaY;
		
		/// <summary>
		/// Texture size in texels; loading an image replaces it with the image's size.
		/// </summary>
		internal int ancho;
		internal int alto;
		
		internal Vector2 tamanoMapa;
		internal Vector2 posicionMapa;
		
		/// <summary>
		/// Constant height added to every squared distance, so a light straight over a texel still
		/// has a nonzero divisor while ZSim is nonzero.
		/// </summary>
		public float ZSim;
		
		public float X
		{
			get
			{
				return posicionMapa.X;
			}
			set
			{
				posicionMapa.X = value;
			}
		}
		
		public float Y
		{
			get
			{
				return posicionMapa.Y;
			}
			set
			{
				posicionMapa.Y = value;
			}
		}
		
		public float Ancho
		{
			get
			{
				return tamanoMapa.X;
			}
			set
			{
				tamanoMapa.X = value;
			}
		}
		
		public float Alto
		{
			get
			{
				return tamanoMapa.Y;
			}
			set
			{
				tamanoMapa.Y = value;
			}
		}
		
		/// <summary>
		/// Multiplies every light contribution before the division by 40 in GenerarData.
		/// </summary>
		public float Potencia = 1f;
		public float Bias;
		
		public ModoRepeticion RepeticionDelMapa;
		
		public MapaLuz(int ResolucionXMapa, int ResolucionYMapa, int AnchoMapa, int AltoMapa, 
		int PosicionXMapa, int PosicionYMapa, float FactorPotencia, float BiasLevel, float ZSimulada,
		ModoRepeticion ModoDeRepeticion)
		{
			// Starts with a zeroed RGBA buffer, four bytes per texel; tex stays null until a load
			// or calculate method uploads a texture.
			data = new byte[ResolucionXMapa * ResolucionYMapa * 4];
			escalaX = (float)ResolucionXMapa / (float)AnchoMapa;
			escalaY = (float)ResolucionYMapa / (float)AltoMapa;
			ancho = ResolucionXMapa;
			alto = ResolucionYMapa;
			
			tamanoMapa = new Vector2(AnchoMapa, AltoMapa);
			posicionMapa = new Vector2(PosicionXMapa, PosicionYMapa);
			
			Potencia = FactorPotencia;
			Bias = BiasLevel;
			
			ZSim = ZSimulada;
			
			RepeticionDelMapa = ModoDeRepeticion;
		}
		
		/// <summary>
		/// Bundles the light snapshot and callback into the single state object the thread pool
		/// passes to the worker.
		/// </summary>
		private class LightAsyncData
		{
			public Luz[] Luces;
			public EventHandler<EventArgs> CallBack;
		}
		private class ImageAsyncData
		{
			public string Archivo;
			public EventHandler<EventArgs> CallBack;
		}
		
		public void CargarMapa(string Archivo)
		{
			GenerarData(Archivo);
			             
			GenerarTextura();
		}
		
		public void CalcularMapa(List<Luz> luces)
		{
			 GenerarData(luces.ToArray());
			
			GenerarTextura();
		}
		
		
		public void CargarMapaAsync(EventHandler<EventArgs> FinalizationCallBack, string Archivo) 
        {
            ImageAsyncData ImageData = new ImageAsyncData
            {
                Archivo = Archivo,
                CallBack = FinalizationCallBack
            };
			
			// Returns at once; the image is decoded on a pool thread.
			ThreadPool.QueueUserWorkItem(new WaitCallback(ProcesarMapaImagen), ImageData);
        }
		
		private void ProcesarMapaImagen(Object State)
		{
			var estado = (ImageAsyncData)State;
			
			GenerarData(estado.Archivo);
			
			Invoker.BeginInvoke (() => {
				
				GenerarTextura ();
				if(estado.CallBack != null)
				estado.CallBack (this, System.EventArgs.Empty);
			});
		}
		
		public void CalcularMapaAsync(EventHandler<EventArgs> FinalizationCallBack, List<Luz> Luces) 
        {
            LightAsyncData state = new LightAsyncData
            {
                Luces = Luces.ToArray(),
                CallBack = FinalizationCallBack
            };
			
			ThreadPool.QueueUserWorkItem(new WaitCallback(ProcesoMapaAsync), state);
        }
		
		private void ProcesoMapaAsync(Object State)
		{
			var estado = (LightAsyncData)State;
			
			GenerarData(estado.Luces);
			
			Invoker.BeginInvoke (() => {
				
				GenerarTextura ();
				if(estado.CallBack != null)
				estado.CallBack (this, System.EventArgs.Empty);
			});
		}
		
		
		private void GenerarData(Luz[] luces)
		{
			// A fresh zeroed buffer on every call, so lights never add onto a previous result; the
			// alpha byte of each texel is never written and stays zero.
			data = new byte[ancho * alto * 4];
			for(int y = 0; y < alto; y++)
				for(int x = 0; x < ancho; x++)
					{
						// Converts the texel index into a world offset from the map origin.
						float tempX = x / escalaX;
						float tempY = y / escalaY;
						
						foreach(Luz luz in luces)
						{
							float distanciaX = luz.Posicion.X - posicionMapa.X - tempX;
							float distanciaY = luz.Posicion.Y - posicionMapa.Y - tempY;
							float distanciaZ = ZSim;
					
							float distancia = (distanciaX * distanciaX) + (distanciaY * distanciaY) + (distanciaZ * distanciaZ); //Se calcula el cuadrado de las distancias
							float atenuacion = luz.FactorDistancia / distancia; //Factor de distancia basado en la fuerza de la luz
					
							// Each channel gains colour × attenuation × Potencia / 40, truncated
							// to a byte, and the sum is capped at 255. For example,
							// FactorDistancia 50 at squared distance 25 gives attenuation 2, so Rf
							// 100 with Potencia 1 adds 100 × 2 / 40 = 5.
							data[(x + (y * ancho)) * 4] = (byte)Math.Min(255, data[(x + (y * ancho)) * 4] + (byte)(luz.Color.Rf * atenuacion * Potencia / 40f));
							data[(x + (y * ancho)) * 4 + 1] = (byte)Math.Min(255, data[(x + (y * ancho)) * 4 + 1] + (byte)(luz.Color.Gf * atenuacion * Potencia / 40f));
							data[(x + (y * ancho)) * 4 + 2] = (byte)Math.Min(255, data[(x + (y * ancho)) * 4 + 2] + (byte)(luz.Color.Bf * atenuacion * Potencia / 40f));
						}
					}
		}
		
		private void GenerarData(string Archivo)
		{
			// The texture size comes from the decoded image and overrides the constructor's
			// resolution; ToBuffer supplies the bytes GenerarTextura uploads.
			var image_to_load = new Image (Archivo);
            image_to_load.Decode ();
			ancho = image_to_load.Size.Width;
			alto = image_to_load.Size.Height;
			data = image_to_load.ToBuffer ();
            
			image_to_load.Dispose();
		}
		
		private void GenerarTextura()
		{
			// Frees the previous texture before creating its replacement, so recalculating doesn't
			// leave the old one allocated.
			Dispose();
			tex = new Texture2D (ancho, alto, false, PixelFormat.RgbaH);
			// The source bytes are given as Rgba while the texture itself is created as RgbaH.
			tex.SetPixels (0,data,PixelFormat.Rgba);
			
			// Only Repetir tiles the map; every other mode clamps to the edge texel.
			switch(RepeticionDelMapa)
			{
				case ModoRepeticion.Repetir:
					tex.SetWrap(TextureWrapMode.Repeat);
					break;
					
				default:
					tex.SetWrap(TextureWrapMode.ClampToEdge);
					break;
			}
			
			// The buffer is released after upload, so another texture needs GenerarData to run
			// again first.
			data = null;
		}
		
		public void Dispose() 
		{
			// Frees only the texture; tex is set to null, so a second call does nothing.
			if(tex != null)
			{
				tex.Dispose();
			   	tex = null;
		 	}
	   	}
	}

}

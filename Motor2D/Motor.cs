/*
 * Runs the 2D engine's frame loop and keeps what it draws: sprites, masked sprites and 3D objects,
 * each split into a first and a second layer, plus 2D lights and light maps. Iniciar loops
 * forever, timing each pass, raising NuevoFotograma, drawing the first layer's sprites, masks and
 * objects, then the second layer's, and swapping buffers. During the first passes it shows a
 * loading sprite, and on the fifth it loads the Engine assembly and calls its ConstruirMotor. The
 * Poner, Quitar and Limpiar methods change the lists read on the next drawn frame.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Diagnostics;

using Sce.PlayStation.Core;
using Sce.PlayStation.Core.Environment;
using Sce.PlayStation.Core.Graphics;
using Sce.PlayStation.Core.Imaging;

namespace Motor2D
{
	public class Motor
	{
		internal GraphicsContext Graphics;
		
		/// <summary>
		/// Raised once per unpaused pass, after the screen is cleared and before any layer is
		/// drawn, so changes made by handlers show in that same frame.
		/// </summary>
		public event EventHandler<FrameEventArgs> NuevoFotograma;
		
        private List<Sprite> sprites = new List<Sprite>();
		/// <summary>
		/// Clear color used at the start of each drawn frame; starts as opaque black.
		/// </summary>
		public ColorAvanzado ColorFondo = new ColorAvanzado{color = new Vector4(0,0,0,1)};
        /// <summary>
        /// Built from the frame buffer size in the constructor; Engine.Motor's ConstruirMotor and
        /// CambioDeResolucion assign a new camera built from the device and game resolutions.
        /// </summary>
        public Camara Camara;
		
		private SpriteBatch batch;
        private MaskedSpriteBatch maskBatch;
		
        /// <summary>
        /// Picks the sprite order in Iniciar: grouped by texture, sorted by Z, or, for any other
        /// value, the order in which sprites were added.
        /// </summary>
        public OrdenDibujado OrdenarDibujado;
		
		//Capa Renderizada Antes del Objeto 3D
		private List<Sprite> spritesPrimero = new List<Sprite>();
        private List<MaskedSprite> mascarasPrimero = new List<MaskedSprite>();
        private List<Objeto> objetosPrimero = new List<Objeto>();
		
		//Capa Renderizada Despues del Objeto 3D
		private List<Sprite> spritesSegundo = new List<Sprite>();
		private List<MaskedSprite> mascarasSegundo = new List<MaskedSprite>();
        private List<Objeto> objetosSegundo = new List<Objeto>();
		
		//Luces
		private List<Luz> luces2Destaticas = new List<Luz>();
		/// <summary>
		/// Holds every map made by the Generar and Cargar methods so LimpiarMapasDeLuces can
		/// dispose them all.
		/// </summary>
		internal List<MapaLuz> mapasDeLuces = new List<MapaLuz>();
		/// <summary>
		/// Set only by SeleccionarMapaDeLuces; reset to null when that map is destroyed or when all
		/// maps are cleared.
		/// </summary>
		internal MapaLuz mapaActivo;
		public ColorAvanzado LuzAmbiental2D = new ColorAvanzado();
		public Luz Luz3D = new Luz{Color = new ColorAvanzado{color = new Vector4(1,1,1,1)}};
		public ColorAvanzado LuzAmbiental3D = new ColorAvanzado{color = new Vector4(1,1,1,1)};
		
		/// <summary>
		/// While true, each pass still counts audio frames, runs the loading step and queued tasks,
		/// times itself and checks system events, but sleeps 1 ms instead of raising
		/// NuevoFotograma, drawing and swapping.
		/// </summary>
		public bool Pausar;
		
        public Motor (GraphicsContext Context, bool ActivarPerspectiva)
        {
            Graphics = Context;
			
			// Fills ContenedorShaders' static fields; every Motor constructed calls this again and
			// replaces them.
			ContenedorShaders.IniciarShaders();
			

            float Width = Graphics.GetFrameBuffer().Width;
            float ViewHeight = Graphics.GetFrameBuffer().Height;
			
            Camara = Camara.CrearCamara(Width, ViewHeight, 0, 10000, ActivarPerspectiva);
			
            batch = new SpriteBatch(250);
            maskBatch = new MaskedSpriteBatch(250);
        }
		
		public void LuzDesdeFloats(float ColorR, float ColorG, float ColorB, float X, float Y, float Z, float Modo,
		                           float Distancia, bool EsLuz3D, int Indice = 0, bool Ambiental = false)
		{
			// Color arrives as 0–255 per channel and is divided by 255 with alpha fixed at 1; for
			// example 255, 128, 0 becomes 1, about 0.502, 0.
			var color = new ColorAvanzado{color = new Vector4(ColorR / 255f, ColorG / 255f, ColorB / 255f, 1)};
			// An ambient call replaces the whole ambient color for 2D or 3D and ignores position,
			// distance and index.
			if(Ambiental)
			{
				if(EsLuz3D)
					LuzAmbiental3D = color;
				else
					LuzAmbiental2D = color;
				return;
			}
			// For 2D, an Indice equal to the current count appends a new Luz before it is indexed;
			// a 3D call always updates the single Luz3D.
			if(!EsLuz3D && Indice >= luces2Destaticas.Count)
				luces2Destaticas.Add(new Luz());
			var luz = EsLuz3D ? Luz3D : luces2Destaticas[Indice];
			luz.Color = color;
			luz.Posicion = new Vector3(X, Y, Z);
			luz.FactorDistancia = Distancia;
		}
		
		/// <summary>
		/// OrdenRenderizado.Primero selects the first layer and any other value the second; sprites
		/// and objects follow the same rule.
		/// </summary>
		public void PonerMascara(MaskedSprite NuevaMascara, OrdenRenderizado Posicion)
        {
            if(Posicion == OrdenRenderizado.Primero)
                mascarasPrimero.Add(NuevaMascara);
            else
                mascarasSegundo.Add(NuevaMascara);
        }

        /// <summary>
        /// List.Remove drops the first matching entry and does nothing if the item is absent, so
        /// the layer passed must match the one used when adding.
        /// </summary>
        public void QuitarMascara(MaskedSprite LaMascara, OrdenRenderizado Posicion)
        {
            if(Posicion == OrdenRenderizado.Primero)
                mascarasPrimero.Remove(LaMascara);
            else
                mascarasSegundo.Remove(LaMascara);
        }

        public void LimpiarMascaras()
        {
            mascarasPrimero.Clear();
            mascarasSegundo.Clear();
        }
		
		public void PonerLuz2D(Luz LaLuz)
		{
			luces2Destaticas.Add(LaLuz);
		}
		
		public void QuitarLuz2D(Luz LaLuz)
		{
			luces2Destaticas.Remove(LaLuz);
		}

		public void LimpiarLuces2D()
		{
			luces2Destaticas.Clear();
		}
		
		public MapaLuz GenerarMapaDeLuces(int ResolucionXMapa, int ResolucionYMapa, int AnchoMapa, int AltoMapa,
		                                       int PosicionXMapa, int PosicionYMapa, float Potencia, float Bias, float ZSimulado,
		                                       ModoRepeticion ModoDeRepeticion)
		{
			// Computes the map now from the current 2D lights, registers it and returns it without
			// making it active; SeleccionarMapaDeLuces does that.
			var mapa = new MapaLuz(ResolucionXMapa,ResolucionYMapa,AnchoMapa,AltoMapa,PosicionXMapa,PosicionYMapa,Potencia,Bias, ZSimulado,ModoDeRepeticion);
			mapa.CalcularMapa(luces2Destaticas);
			mapasDeLuces.Add(mapa);
			return mapa;
		}
		
		public MapaLuz GenerarMapaDeLucesAsincrono(int ResolucionXMapa, int ResolucionYMapa, int AnchoMapa, int AltoMapa,
		                                       int PosicionXMapa, int PosicionYMapa, float Potencia, float Bias, float ZSimulado,
		                                       ModoRepeticion ModoDeRepeticion, EventHandler<EventArgs> CallBackFinalizado)
		{
			var mapa = new MapaLuz(ResolucionXMapa,ResolucionYMapa,AnchoMapa,AltoMapa,PosicionXMapa,PosicionYMapa,Potencia,Bias, ZSimulado,ModoDeRepeticion);
			// The map is registered and returned right after CalcularMapaAsync is started with the
			// callback and the 2D light list.
			mapa.CalcularMapaAsync(CallBackFinalizado, luces2Destaticas);
			mapasDeLuces.Add(mapa);
			return mapa;
		}
		
		public MapaLuz CargarMapaDeLuces(int ResolucionXMapa, int ResolucionYMapa, int AnchoMapa, int AltoMapa,
		                                       int PosicionXMapa, int PosicionYMapa, float Potencia, float Bias,
		                                       string Archivo, ModoRepeticion ModoDeRepeticion)
		{
			// Loaded maps pass 0 for ZSimulado and take their data from Archivo instead of from
			// the lights.
			var mapa = new MapaLuz(ResolucionXMapa,ResolucionYMapa,AnchoMapa,AltoMapa,PosicionXMapa,PosicionYMapa,Potencia,Bias, 0,ModoDeRepeticion);
			mapa.CargarMapa(Archivo);
			mapasDeLuces.Add(mapa);
			return mapa;
		}
		
		public MapaLuz CargarMapaDeLucesAsincrono(int ResolucionXMapa, int ResolucionYMapa, int AnchoMapa, int AltoMapa,
		                                       int PosicionXMapa, int PosicionYMapa, float Potencia, float Bias,
		                                       string Archivo, ModoRepeticion ModoDeRepeticion, EventHandler<EventArgs> CallBackFinalizado)
		{
			var mapa = new MapaLuz(ResolucionXMapa,ResolucionYMapa,AnchoMapa,AltoMapa,PosicionXMapa,PosicionYMapa,Potencia,Bias, 0,ModoDeRepeticion);
			mapa.CargarMapaAsync(CallBackFinalizado, Archivo);
			mapasDeLuces.Add(mapa);
			return mapa;
		}
		
		public void SeleccionarMapaDeLuces(MapaLuz ElMapa)
		{
			mapaActivo = ElMapa;
		}
		
		public void DestruirMapaDeLuces(MapaLuz ElMapa)
		{
			// Clears the active reference before disposing, so no disposed map stays selected.
			if(mapaActivo == ElMapa)
				mapaActivo = null;
			mapasDeLuces.Remove(ElMapa);
			ElMapa.Dispose();
		}

		public void LimpiarMapasDeLuces()
		{
			// Disposes every registered map before emptying the list, then drops the active map as
			// well.
			foreach(MapaLuz mapa in mapasDeLuces)
			{
				mapa.Dispose();
			}
			mapasDeLuces.Clear();
			
			mapaActivo = null;
		}
		
		public void PonerSprite(Sprite NuevoSprite, OrdenRenderizado Posicion)
        {
            if(Posicion == OrdenRenderizado.Primero)
                spritesPrimero.Add(NuevoSprite);
            else
                spritesSegundo.Add(NuevoSprite);
        }

        public void QuitarSprite(Sprite ElSprite, OrdenRenderizado Posicion)
        {
            if(Posicion == OrdenRenderizado.Primero)
                spritesPrimero.Remove(ElSprite);
            else
                spritesSegundo.Remove(ElSprite);
        }

        public void LimpiarSprites()
        {
            spritesPrimero.Clear();
            spritesSegundo.Clear();
        }
		
		public void PonerObjeto(Objeto ElObjeto, OrdenRenderizado Posicion)
        {
            if(Posicion == OrdenRenderizado.Primero)
                objetosPrimero.Add(ElObjeto);
            else
                objetosSegundo.Add(ElObjeto);
        }

        public void QuitarObjeto(Objeto ElObjeto, OrdenRenderizado Posicion)
        {
            if(Posicion == OrdenRenderizado.Primero)
                objetosPrimero.Remove(ElObjeto);
            else
                objetosSegundo.Remove(ElObjeto);
        }

        public void LimpiarObjetos()
        {
            objetosPrimero.Clear();
            objetosSegundo.Clear();
        }
		
		/// <summary>
		/// Loading, FotogramasLoading and spr drive the startup splash, which stays in the first
		/// layer until the fifth loop pass.
		/// </summary>
		private bool Loading = true;
		private int FotogramasLoading;
		private Sprite spr;
		private int FotogramasLimpiarAudio=0;
		
		/// Este metodo inicia el loop de dibujado y eventos del motor, debe llamarse al final del Main de la consola.
		/// 
		/// NuevoFotograma (FrameEventArgs):	Este evento se ejecuta una vez por cada ciclo del motor. Expone en su variable 
		/// 									eventoFrame.SegundosTranscurridos los segundos que tardo el frame anterior, 
		/// 									lo que sirve para multiplicarlo a todas las acciones a ejecutar.
		/// 
		/// 									ejemplo: nave.X += pixelesPorSegundo * eventoFrame.SegundosTranscurridos;
		/// 
		public void Iniciar()
		{
			Stopwatch Stopwatch = new Stopwatch();
			Stopwatch.Start();
			
			// A single FrameEventArgs is reused for every pass, so a handler that keeps it will
			// see later values.
			var eventoFrame = new FrameEventArgs {};
			
			// The loop has no exit, so Iniciar does not return.
			while(true)
			{
				// Starting from 0, the counter passes 60 on the 61st pass, so TimerLimpieza runs
				// once every 61 passes and the count restarts.
				FotogramasLimpiarAudio++;
				if(FotogramasLimpiarAudio > 60)
				{
					MotorAudio.MotorAudio.TimerLimpieza();
					FotogramasLimpiarAudio = 0;
				}
					//Mostrar Sprite de Loading
					if(Loading)
					{
						FotogramasLoading++;
						if(spr == null)
						{
							spr = new Sprite("/Application/Texturas/loadingvita.png");
							// The int cast applies to the viewport width before halving; with a
							// 960-wide viewport and a 200-wide sprite, X is 480 - 100 = 380.
							spr.X = (int)Camara.ViewportWidth/2-spr.Ancho/2f;
							spr.Y = (int)Camara.ViewportHeight/2-spr.Alto/2f;
							spr.Z = 30;
							PonerSprite(spr, OrdenRenderizado.Primero);
							
						}
						// On the fifth pass the splash is removed before drawing, so it is drawn
						// on passes one to four when not paused, and then the engine is built.
						if(FotogramasLoading == 5)
						{
							
							
							QuitarSprite(spr, OrdenRenderizado.Primero);
							spr = null;
							Loading = false;
							// The Engine assembly is loaded by name and the instance only supplies
							// the type; the static ConstruirMotor is invoked with a null target,
							// PSVita as the device type and the viewport size as the resolution.
							object EMotor = Activator.CreateInstance(System.Reflection.Assembly.Load("Engine").GetType("Engine.Motor"));
							EMotor.GetType().GetMethod("ConstruirMotor").Invoke(null, new object[]{"PSVita", (int)Camara.ViewportWidth, (int)Camara.ViewportHeight, "en"});
						}
					}
					
					//Ejecuta las tareas encoladas desde otros hilos
					Invoker.ExecuteTasks();
                		// ElapsedMilliseconds counts whole milliseconds, so a 16.7 ms pass reports
                		// 0.016; the time covers everything since the last reset, including the
                		// previous pass's drawing and swap.
                		eventoFrame.SegundosTranscurridos = Stopwatch.ElapsedMilliseconds / 1000f;
                		
						Stopwatch.Reset();
						Stopwatch.Start();
                		
						SystemEvents.CheckEvents();
						
						if(Pausar)
						{
							System.Threading.Thread.Sleep(1);
						}
						else {
										
                		Graphics.SetClearColor(ColorFondo.color);
						Graphics.Clear(ClearMask.All);
                		// This static collection on Sprite is emptied at the start of every drawn
                		// frame.
                		Sprite.renderedDepths.Clear();
						
						if(NuevoFotograma != null)
							NuevoFotograma(this, eventoFrame);
						
						#region Primer Renderizado
						// Groups share a texture file and Iluminado flag; groups are ordered by
						// the Z of their first sprite, descending, and the sprites in each group
						// by Z, descending. A group whose first sprite has Z 10 is drawn whole
						// before a group whose first sprite has Z 5, even if it also holds a
						// sprite at Z 1.
						if(OrdenarDibujado == OrdenDibujado.AgrupadoPorTexturas)
						{
							var sprites = from sprite in spritesPrimero
								group sprite by new {textura = sprite.textura.archivoTextura, isLit = sprite.Iluminado} into grupo
								select grupo;

							foreach (var grupo in sprites.OrderByDescending(t=>t.FirstOrDefault().Z))
							{
								foreach(var sprite in grupo.OrderByDescending(t=>t.Z))
									batch.DibujarSprite(sprite, this);
							}
						}
						else if(OrdenarDibujado == OrdenDibujado.OrdenadoPorZ)
						{
							foreach(var sprite in spritesPrimero.OrderByDescending(t=>t.Z))
									batch.DibujarSprite(sprite, this);
						}
						else
						{
							foreach(var sprite in spritesPrimero)
									batch.DibujarSprite(sprite, this);
						}
                		
						// Flushes the queued first-layer sprites before the masks and 3D objects
						// are drawn.
						batch.FinalizarDibujado(this);
						foreach(var mascara in mascarasPrimero)
								maskBatch.DibujarSprite(mascara, this);
						maskBatch.FinalizarDibujado(this);
		
						//Se renderizan los objetos 3D
                		foreach(Objeto objeto in objetosPrimero)
                		{
							// Each object's world transform is updated right before it draws, on
							// every drawn frame.
							objeto.ActualizarMundo();
							objeto.Dibujar(this);
						}
                		#endregion
                		
                    	#region Segundo Renderizado
						// The second-layer sprite batch is finalized only when this layer has
						// sprites, unlike the mask batch below.
						if(spritesSegundo.Count > 0)
						{
							if(OrdenarDibujado == OrdenDibujado.AgrupadoPorTexturas)
							{
								var sprites = from sprite in spritesSegundo
								group sprite by new {textura = sprite.textura.archivoTextura, isLit = sprite.Iluminado} into grupo
								select grupo;

								foreach (var grupo in sprites.OrderByDescending(t=>t.FirstOrDefault().Z))
								{
									foreach(var sprite in grupo.OrderByDescending(t=>t.Z))
										batch.DibujarSprite(sprite, this);
								}
							}
							else if(OrdenarDibujado == OrdenDibujado.OrdenadoPorZ)
							{
								foreach(var sprite in spritesSegundo.OrderByDescending(t=>t.Z))
										batch.DibujarSprite(sprite, this);
							}
							else
							{
								foreach(var sprite in spritesSegundo)
										batch.DibujarSprite(sprite, this);
							}
							batch.FinalizarDibujado(this);
						}
						foreach(var mascara in mascarasSegundo)
								maskBatch.DibujarSprite(mascara, this);
						maskBatch.FinalizarDibujado(this);
						if(objetosSegundo.Count > 0)
						{
							foreach(Objeto objeto in objetosSegundo)
	                		{
								objeto.ActualizarMundo();
								objeto.Dibujar(this);
							}
						}
                		#endregion
                		
						#region Swap y final
                		// Buffers are swapped only on unpaused passes.
                		Graphics.SwapBuffers();
						#endregion
						}//Fin Pausar
            } //Fin While            
	} //Fin Metodo Iniciar

} //Fin Clase Motor
}//Fin NameSpace Motor2D

/*
 * Polls the touch screen and, when Propiedades.UsarPad is set, gamepad 0 on each LanzarEntrada
 * call, and raises static events with a null sender for touch start, move and end, new d-pad
 * directions and held buttons. Touch IDs seen on earlier calls are kept in touchesAnteriores with
 * their last mapped position, so an ID that stops appearing gets one final end event at that
 * position. The previous d-pad axes and button states are kept in static fields to detect changes
 * between calls. Touch coordinates are scaled by the viewport size and shifted by the offset from
 * Propiedades.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Sce.PlayStation.Core.Input;

namespace MotorEntrada
{
	public class PadEvento:EventArgs
	{
		public float X{ get; set;}
		public float Y{ get; set;}
	}
	
	public class InformacionToque
	{
		public float X;
		public float Y;
		public bool Existe;
	}
	
	public class ToqueEvento:EventArgs
	{
		public float X{ get; set;}
		public float Y{ get; set;}
		public int ID{ get; set;}
	}
	
	public class BotonEvento:EventArgs
	{
		public bool EstadoBoton{ get; set;}
	}
	
	public class Eventos
	{
		#region Delegados
		//Events
		public static event EventHandler<ToqueEvento> ToqueEmpieza;
		public static event EventHandler<ToqueEvento> ToqueMueve;
		public static event EventHandler<ToqueEvento> ToqueTermina;

		//Gamepad
		public static event EventHandler<PadEvento> PadMueve;
		public static event EventHandler<BotonEvento> PadBotonA;
		public static event EventHandler<BotonEvento> PadBotonB;
		public static event EventHandler<BotonEvento> PadBotonC;
		public static event EventHandler<BotonEvento> PadBotonD;
		public static event EventHandler<BotonEvento> PadBotonStart;
		public static event EventHandler<BotonEvento> PadBotonSelect;

		//Estado de los botones
		static int RatonX=0;
		static int RatonY=0;
		static float PadX=0;
		static float PadY=0;
		static bool Pulsado;
		static bool BotonA;
		static bool BotonB;
		static bool BotonC;
		static bool BotonD;
		static bool BotonStart;
		static bool BotonSelect;
		static float ancho;
		static float alto;
		static Dictionary<int,InformacionToque> touchesAnteriores=new Dictionary<int, InformacionToque>();
		#endregion
		#region Variables
		/// <summary>
		/// These single instances are overwritten and passed to every event raised, so a handler
		/// must copy X, Y, ID or EstadoBoton rather than keep the object.
		/// </summary>
		static BotonEvento BotonEventoInstancia=new BotonEvento();
		static PadEvento PadEventoInstancia=new PadEvento();
		static ToqueEvento ToqueEventoInstancia=new ToqueEvento();
		#endregion
		#region Metodos
		public static void Inicializar(float Ancho,float Alto)
		{
			ancho=Ancho;
			alto=Alto;
		}
		
		public static void LanzarEntrada()
		{
			Tactil();
			if(Propiedades.UsarPad)
				Pad();
		}
		
		/// <summary>
		/// True only when every bit of Boton is set in the pressed-button mask.
		/// </summary>
		static bool EstaPulsado(GamePadData Data,GamePadButtons Boton)
		{
			return (Data.Buttons & Boton) == Boton;
		}

		//el pad: PadMueve al cambiar a una dirección nueva; cada botón en cada fotograma que siga pulsado
		static void Pad()
		{
			var current= GamePad.GetData(0);

			// Opposite directions cancel: Right alone gives 1, Left alone gives -1, both or
			// neither give 0; the same holds for Up minus Down.
			float x=(EstaPulsado(current,GamePadButtons.Right)?1:0)-(EstaPulsado(current,GamePadButtons.Left)?1:0);
			float y=(EstaPulsado(current,GamePadButtons.Up)?1:0)-(EstaPulsado(current,GamePadButtons.Down)?1:0);
			// Fires only when the direction differs from the previous call and is not centred, so
			// releasing the d-pad raises nothing.
			if((x!=PadX || y!=PadY) && (x!=0 || y!=0) && PadMueve != null)
			{
				PadEventoInstancia.X=x;
				PadEventoInstancia.Y=y;
				PadMueve(null, PadEventoInstancia);
			}
			// Saved even when no event fired, so the next call compares against this frame.
			PadX=x;
			PadY=y;

			BotonA=LanzarBoton(PadBotonA,current,GamePadButtons.Cross,BotonA);
			BotonB=LanzarBoton(PadBotonB,current,GamePadButtons.Circle,BotonB);
			BotonC=LanzarBoton(PadBotonC,current,GamePadButtons.Square,BotonC);
			BotonD=LanzarBoton(PadBotonD,current,GamePadButtons.Triangle,BotonD);
			BotonStart=LanzarBoton(PadBotonStart,current,GamePadButtons.Start,BotonStart);
			BotonSelect=LanzarBoton(PadBotonSelect,current,GamePadButtons.Select,BotonSelect);
		}

		//EstadoBoton es true en el fotograma en que se pulsa y false mientras sigue pulsado; devuelve si está pulsado
		static bool LanzarBoton(EventHandler<BotonEvento> Evento,GamePadData Data,GamePadButtons Boton,bool Anterior)
		{
			bool pulsado=EstaPulsado(Data,Boton);
			if(pulsado && Evento != null)
			{
				BotonEventoInstancia.EstadoBoton=!Anterior;
				Evento(null, BotonEventoInstancia);
			}
			return pulsado;
		}

		static void Tactil()
		{
			var current= Touch.GetData(0);

			// Every known touch starts as absent; only IDs reported this frame are marked present
			// again below.
			foreach (var touch in touchesAnteriores) 
			{
				touch.Value.Existe=false;
			}
			if(current.Count>0)//Programar solo para cuando count sea mayor que cero
			{
				foreach(var touch in current)
				{
					// Example: a touch X of 0 maps to half of AnchoViewport plus DesplazamientoX.
					ToqueEventoInstancia.X=((touch.X+0.5f) * Propiedades.AnchoViewport) + Propiedades.DesplazamientoX;
					ToqueEventoInstancia.Y=((touch.Y+0.5f) * Propiedades.AltoViewport) + Propiedades.DesplazamientoY;
					ToqueEventoInstancia.ID=touch.ID;
					 
					switch(touch.Status)
					{
					case TouchStatus.Down:
					// Down and Move are handled alike: an unknown ID raises ToqueEmpieza even if
					// its status is Move. Other statuses leave the ID unmarked, so it ends below.
					case TouchStatus.Move:

						if(!touchesAnteriores.ContainsKey(touch.ID))
						{
							if (ToqueEmpieza != null)
								ToqueEmpieza(null, ToqueEventoInstancia);
							
							touchesAnteriores.Add(touch.ID,new InformacionToque{X=ToqueEventoInstancia.X,Y=ToqueEventoInstancia.Y,Existe=true});
						}
						else
						{
							if (ToqueMueve != null)
								ToqueMueve(null, ToqueEventoInstancia);
							
							var info_toque=touchesAnteriores[touch.ID];
							info_toque.X=ToqueEventoInstancia.X;
							info_toque.Y=ToqueEventoInstancia.Y;
							info_toque.Existe=true;
						}
						break;
					}
				}
			}
			//Eventos viejos se terminan
			var eventos_remover=touchesAnteriores.Where(w=>w.Value.Existe==false).Select(w=>w.Key).ToList();
			foreach(var id in eventos_remover)
			{
				var info_toque=touchesAnteriores[id];
				// The end event reports the last stored position, not a position from this frame.
				ToqueEventoInstancia.X=info_toque.X;
				ToqueEventoInstancia.Y=info_toque.Y;
				ToqueEventoInstancia.ID=id;
				if (ToqueTermina != null)
					ToqueTermina(null, ToqueEventoInstancia);
				touchesAnteriores.Remove(id);
			}
		}
		#endregion
	}
}

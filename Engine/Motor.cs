using System;
using Motor2D;
using MotorEntrada;
using EngineD;

namespace Engine
{
	public class Motor
	{
		//Crea el objeto de escena y nuestro motor, y le indica a éste qué método es el que da el nuevo frame(NuevoFotograma)
		public static Motor2D.Motor MotorBase;
		public static bool CSharp=false;

		//resolucion del motor
		public  static int AnchoJuego=1024;
		public static int AltoJuego=768;

		public  Motor ()
		{
			
		}


		public  static void ConstruirMotor(string _TipoDispositivo,int Ancho,int Alto,string Idioma="en"){
			MotorD.PlataformaMensaje=new MotorD.PlataformaMensajeC();
			OpcionesDeIdioma.IdiomaDispositivoMotorNoUsar=Idioma;

			if(_TipoDispositivo.Equals("iOS-iPadRetina") | _TipoDispositivo.Equals("XBOX360") | _TipoDispositivo.Equals("Win8") | _TipoDispositivo.Equals("PC") | _TipoDispositivo.Equals("Mac")){
				MotorD.UsarImagenesRetina=true;
				MotorD.PrefijoTexturas="";
			}else{
										MotorD.PrefijoTexturas="ld_";
					MotorD.UsarImagenesRetina=false;
			}


			MotorD.UsarImagenesRetina=false;
			MotorD.PrefijoTexturas="";


			//Variable para indica que es un dispositvo como el iPhone o Vita que tiene una pantalla pequeña y por lo tanto no debe usar algunos efectos que pueden ir algo lentos
			if(_TipoDispositivo.Equals("PSVita") |_TipoDispositivo.Equals("iOS-iPhone") ){
				MotorD.DispositivoPequeno=true;
			}

			MotorD.CSharp=CSharp;
			MotorD.DispositivoD.Tipo=_TipoDispositivo;
			MotorD.MotorBase=MotorBase;
			MotorD.DispositivoD.Ancho=Ancho;
			MotorD.DispositivoD.Alto=Alto;


			CrearEscenaPrincipal();
			MotorD.EscenaActual.ConstruirJuego(ref AnchoJuego,ref AltoJuego);
			MotorD.AnchoJuego=AnchoJuego;
			MotorD.AltoJuego=AltoJuego;


			MotorBase.Camara=Camara.CrearCamara(Ancho, Alto, AnchoJuego, AltoJuego, 1f, 1000000f, false);


			MotorD.EscenaActual.ConstruirEscenaInterno(); //SOLO USAR POR EL DISEÑADOR JAVA

			//Creamos la escena
			MotorD.EscenaActual.ConstruirEscena();
			MotorD.EscenaActual.EscenaConstruida=true;



			//Esto es solo parala entradas del android... PROVISIONAL
			MotorEntrada.Propiedades.AnchoPantalla=Ancho;
			MotorEntrada.Propiedades.AltoPantalla=Alto;
			MotorEntrada.Propiedades.AnchoViewport=MotorBase.Camara.ViewportWidth;
			MotorEntrada.Propiedades.AltoViewport=MotorBase.Camara.ViewportHeight;
			MotorEntrada.Propiedades.DesplazamientoX=MotorBase.Camara.DesplazamientoX;
			MotorEntrada.Propiedades.DesplazamientoY=MotorBase.Camara.DesplazamientoY;

            MotorEntrada.Eventos.ToqueEmpieza += new EventHandler<ToqueEvento>(ToqueEmpieza);
            MotorEntrada.Eventos.ToqueMueve += new EventHandler<ToqueEvento>(ToqueMueve);
            MotorEntrada.Eventos.ToqueTermina += new EventHandler<ToqueEvento>(ToqueTermina);				

			MotorEntrada.Eventos.PadBotonA+=new EventHandler<BotonEvento>(PadBotonA);
			MotorEntrada.Eventos.PadBotonB+=new EventHandler<BotonEvento>(PadBotonB);
			MotorEntrada.Eventos.PadBotonC+=new EventHandler<BotonEvento>(PadBotonC);
			MotorEntrada.Eventos.PadBotonD+=new EventHandler<BotonEvento>(PadBotonD);
			MotorEntrada.Eventos.PadBotonStart+=new EventHandler<BotonEvento>(PadBotonStart);
			MotorEntrada.Eventos.PadBotonSelect+=new EventHandler<BotonEvento>(PadBotonSelect);
			MotorEntrada.Eventos.PadMueve+=new EventHandler<PadEvento>(PadMueve);


		}

		//método que al cambiar la resolución deja las cosas preparadas
		public static void CambioDeResolucion(int Ancho,int Alto)
		{
		
			
			
			MotorD.DispositivoD.Ancho=Ancho;
			MotorD.DispositivoD.Alto=Alto;

			MotorBase.Camara=Camara.CrearCamara(Ancho, Alto, AnchoJuego, AltoJuego, 1f, 1000000f, false);
			
			
			
			//Esto es solo parala entradas del ios... PROVISIONAL
			MotorEntrada.Propiedades.AnchoPantalla=Ancho;
			MotorEntrada.Propiedades.AltoPantalla=Alto;
			MotorEntrada.Propiedades.AnchoViewport=MotorBase.Camara.ViewportWidth;
			MotorEntrada.Propiedades.AltoViewport=MotorBase.Camara.ViewportHeight;
			MotorEntrada.Propiedades.DesplazamientoX=MotorBase.Camara.DesplazamientoX;
			MotorEntrada.Propiedades.DesplazamientoY=MotorBase.Camara.DesplazamientoY;
		
		}
		




		
		//método que sirve para traduir de un valor en regla de 3: donde valor sería el actual y maximo el maximo que se permite, maximo 2 sería el valor maximo que queremos que valor se vuelva
		//en la regla de tres
		public static float ReglaDeTres(float Valor1,float Maximo1,float Maximo2)
		{
			return Valor1*Maximo2/Maximo1;
		}
		
		
		 //Crea la escena principal
		 public static  void CrearEscenaPrincipal()
		 {
		 	MotorD.EscenaActual=new GameV.EscenaPrincipal();
		 }

		
		//Si estamos en WIN el método NuevoFotograma es el que recibe la información del tiempo transcurrido, eso hay que transmitirselo al motor 
		public static  void NuevoFotograma(object Sender,FrameEventArgs e)
		{
			MotorD.Tiempo=e.SegundosTranscurridos;		
			
			
			//Esta linea evita que se actualice los estados de las colisiones etc,,,,, el tiempo suficiente para que de tiempo hacer lo que tuviera que hacer en el anterio método IniciarEscena
			if(MotorD.EsperarTiempo>0)
			{
				MotorD.EsperarTiempo-=MotorD.Tiempo;
				if(MotorD.EsperarTiempo<0)
				{
					MotorD.EsperarTiempo=0;
							
				}	
			}else{
				
				if(MotorD.NuevaEscenaCargadaIgnorarPrimerTiempo)
				{
					MotorD.NuevaEscenaCargadaIgnorarPrimerTiempo=false;
					MotorD.Tiempo=0;
					
				}
				
				//Esto siver para controlar si las pantallas estan bajando mucho las FPS, con esto mantenemos el motor a unas 10 FPS esto haria que ralentizar el juego en lugar de parar las físicas o otros sistemas
				if(MotorD.Tiempo>0.1F)
				{
					MotorD.Tiempo=0.1F;
				}

				// lanzamos la cola de llamadas de las llamadas estáticas
				MotorD.LanzarColaDeLlamadas();


				//llamamos a el nuevo frame del motor			
				if(MotorD.EscenaActual!=null)
				{
					MotorD.EscenaActual.NuevoFotogramaInterno();

				}
					

				//Comportamientos
				MotorD.ComportamientosD.Ejecutar();
					
	
				//Actualizables
				MotorD.ActualizablesD.LanzarFotogramas();
					
				
				//llamamos a el nuevo frame del motor
				if(MotorD.EscenaActual!=null)
				{
					MotorD.EscenaActual.NuevoFotograma();
				}

				//destruimos los que nos se cubían correctamente
				MotorD.EscenaC.DestruirSpritesResiduales();

			}
		}

		//indica que se está tocando un punto de la pantalla
		static void ToqueEmpieza(object sender, ToqueEvento e)
		{
			// Atención el esperar tiempo tiene prioridad sobre todo, ya que sirve para estabilizar el/los motores gráficos antes de que se produzca el cambio a una nueva escena.
			if(MotorD.EsperarTiempo>0)
			{
				return;
			}
			
			
			if(MotorD.UsaPad){
				MotorD.UsaPad=false;
				if(MotorD.EscenaActual.PadBotonesSprites!=null){
					MotorD.EscenaActual.PadBotonesSprites.OcultarIluminacionActual();
					
				}
			}
			
			
        	MotorD.ToqueX =e.X;
            MotorD.ToqueY =e.Y;
			MotorD.ToqueID=e.ID;
			
            if (MotorD.EscenaActual!=null)
            {
                MotorD.EscenaActual.ToqueEmpieza(MotorD.ToqueX,MotorD.ToqueY,e.ID);
            }


			MotorD.ComportamientosD.ToqueEmpieza();
			MotorD.EncapsuladosD.ToqueEmpieza();
			MotorD.ActualizablesD.ToqueEmpieza();

        }

		
		//indica que se está moviendo un toque
		static void ToqueMueve(object sender, ToqueEvento e)
		{

			// Atención el esperar tiempo tiene prioridad sobre todo, ya que sirve para estabilizar el/los motores gráficos antes de que se produzca el cambio a una nueva escena.
			if(MotorD.EsperarTiempo>0)
			{
				return;
			}
			
			
        	MotorD.ToqueX =e.X;
            MotorD.ToqueY =e.Y;
			MotorD.ToqueID=e.ID;
		 
			if(MotorD.EscenaActual!=null)
			{
				 MotorD.EscenaActual.ToqueMueve(MotorD.ToqueX,MotorD.ToqueY,e.ID);
			}
			
			MotorD.ComportamientosD.ToqueMueve();
	        MotorD.EncapsuladosD.ToqueMueve();
			MotorD.ActualizablesD.ToqueMueve();
  
        }

		
		//indica que se a djado de tocar un punto de la pantalla
		static void ToqueTermina(object sender, ToqueEvento e)
		{
			
			// Atención el esperar tiempo tiene prioridad sobre todo, ya que sirve para estabilizar el/los motores gráficos antes de que se produzca el cambio a una nueva escena.
			if(MotorD.EsperarTiempo>0)
			{
				return;
			}
			
			
        	MotorD.ToqueX =e.X;
            MotorD.ToqueY =e.Y;
			MotorD.ToqueID=e.ID;
		
		
			if(MotorD.EscenaActual!=null)
			{
	        	 MotorD.EscenaActual.ToqueTermina(MotorD.ToqueX,MotorD.ToqueY,e.ID);
			}

			MotorD.ComportamientosD.ToqueTermina();
			MotorD.EncapsuladosD.ToqueTermina();
			MotorD.ActualizablesD.ToqueTermina();

        }		
		
		
		//si se produce la pulsación del botón a, llama al método PadBotonA de EscenaActual y le pasa información sobre si el botón acaba de pulsarse o se lleva pulsado un tiempo
		static void PadBotonA(object sender, BotonEvento e)
		{
			
			// Atención el esperar tiempo tiene prioridad sobre todo, ya que sirve para estabilizar el/los motores gráficos antes de que se produzca el cambio a una nueva escena.
			if(MotorD.EsperarTiempo>0)
			{
				return;
			}
			
			
			if(MotorD.EscenaActual!=null){		
				MotorD.EscenaActual.PadBotonA(e.EstadoBoton);
			}
		}
		
		
		//si se produce la pulsación del botón b, llama al método PadBotonB de EscenaActual y le pasa información sobre si el botón acaba de pulsarse o se lleva pulsado un tiempo
		static void PadBotonB(object sender, BotonEvento e)
		{
			
			// Atención el esperar tiempo tiene prioridad sobre todo, ya que sirve para estabilizar el/los motores gráficos antes de que se produzca el cambio a una nueva escena.
			if(MotorD.EsperarTiempo>0)
			{
				return;
			}
			
			
			if(MotorD.EscenaActual!=null){	
			 	MotorD.EscenaActual.PadBotonB(e.EstadoBoton);
			}
		}
		
		//si se produce la pulsación del botón c, llama al método PadBotonC de EscenaActual y le pasa información sobre si el botón acaba de pulsarse o se lleva pulsado un tiempo
		static void PadBotonC(object sender, BotonEvento e)
		{
			
			// Atención el esperar tiempo tiene prioridad sobre todo, ya que sirve para estabilizar el/los motores gráficos antes de que se produzca el cambio a una nueva escena.
			if(MotorD.EsperarTiempo>0)
			{
				return;
			}
			
			if(MotorD.EscenaActual!=null){				
				MotorD.EscenaActual.PadBotonC(e.EstadoBoton);
			}
		}
		
		//si se produce la pulsación del botón d, llama al método PadBotonD de EscenaActual y le pasa información sobre si el botón acaba de pulsarse o se lleva pulsado un tiempo
		static void PadBotonD(object sender, BotonEvento e)
		{
			
			// Atención el esperar tiempo tiene prioridad sobre todo, ya que sirve para estabilizar el/los motores gráficos antes de que se produzca el cambio a una nueva escena.
			if(MotorD.EsperarTiempo>0)
			{
				return;
			}
			
			if(MotorD.EscenaActual!=null){	
				MotorD.EscenaActual.PadBotonD(e.EstadoBoton);
			}
		}
		
		//si se produce la pulsación del botón start, llama al método PadBotonStart de EscenaActual y le pasa información sobre si el botón acaba de pulsarse o se lleva pulsado un tiempo
		static void PadBotonStart(object sender, BotonEvento e)
		{
			
			// Atención el esperar tiempo tiene prioridad sobre todo, ya que sirve para estabilizar el/los motores gráficos antes de que se produzca el cambio a una nueva escena.
			if(MotorD.EsperarTiempo>0)
			{
				return;
			}
			
			if(MotorD.EscenaActual!=null){	
				MotorD.EscenaActual.PadBotonStart(e.EstadoBoton);
			}
		}
		
		//si se produce la pulsación del botón select, llama al método PadBotonSelect de EscenaActual y le pasa información sobre si el botón acaba de pulsarse o se lleva pulsado un tiempo
		static void PadBotonSelect(object sender, BotonEvento e)
		{
			
			// Atención el esperar tiempo tiene prioridad sobre todo, ya que sirve para estabilizar el/los motores gráficos antes de que se produzca el cambio a una nueva escena.
			if(MotorD.EsperarTiempo>0)
			{
				return;
			}
			
			if(MotorD.EscenaActual!=null){	
				MotorD.EscenaActual.PadBotonSelect(e.EstadoBoton);
			}
		}
		
		                
		//si se mueve el pad, llama al método PadMueve de EscenaActual y le pasa las coordenadas indicadas por el pad desde -1 hacía la izquierda o abajo, hasta 1 hacía la derecha o arriba.
		static void PadMueve(object sender, PadEvento e)
		{
			// Atención el esperar tiempo tiene prioridad sobre todo, ya que sirve para estabilizar el/los motores gráficos antes de que se produzca el cambio a una nueva escena.
			if(MotorD.EsperarTiempo>0)
			{
				return;
			}
			
			if(MotorD.EscenaActual!=null){	
				MotorD.EscenaActual.PadMueve(e.X,e.Y);
			}
		}
		
		
	}
	
		
	public class Propiedades
	{
		//Siempre que se cambie la resolucion hay que Actualizar la resolución del motor
		public const int AltoJuego=768;
		public const int AnchoJuego=1024;
		
		
	}
}

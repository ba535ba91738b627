using System;
using Sce.PlayStation.Core;
using Sce.PlayStation.Core.Graphics;

namespace Motor2D
{
	public abstract class Camara
	{
		public float DesplazamientoX;
		public float DesplazamientoY;
		public Matrix4 ViewProjection; //Almacena la matriz resultante de multiplicar la visión ortográfica con la situación de la cámara.
		public Matrix4 View; //Almacena la situación de la cámara.
		public Matrix4 ViewInverse; //Almacena la inversa de la situación de la cámara.
		public float ViewportHeight; //Almacena el alto de la pantalla.
		public float ViewportWidth; //Almacena el ancho de la pantalla.

		internal Vector3 cameraPosition; //Vector en el que se guarda la posición de la cámara.
		internal Vector3 targetPosition; //Vector en el que se guarda la posición del objetivo.
		internal float aspect; //Variable que guarda la relación de aspecto de la cámara.
		internal float near; //Variable que guarda el límite inferior de la profundidad.
		internal float far; //Variable que guarda el límite superior de la profundidad.
		
		internal int x; //Variable que almacena la posición X de la cámara.
		internal int y; //Variable que almacena la posición Y de la cámara.
		internal int z; //Variable que almacena la posición Z de la cámara.
		
		internal int xObjetivo; //Variable que almacena la posición X del objetivo.
		internal int yObjetivo; //Variable que almacena la posición Y del objetivo.
		internal int zObjetivo; //Variable que almacena la posición Z del objetivo.

		public int X
		{
			get { return x; }
			set
			{
				x = value;
				RecalcularCamara();
			}
		}

		public int Y
		{
			get { return y; }
			set
			{
				y = value;
				RecalcularCamara();
			}
		}

		public int Z
		{
			get { return z; }
			set
			{
				z = value;
				RecalcularCamara();
			}
		}

		public int XObjetivo
		{
			get { return xObjetivo; }
			set
			{
				xObjetivo = value;
				RecalcularCamara();
			}
		}

		public int YObjetivo
		{
			get { return yObjetivo; }
			set
			{
				yObjetivo = value;
				RecalcularCamara();
			}
		}

		public int ZObjetivo
		{
			get { return zObjetivo; }
			set
			{
				zObjetivo = value;
				RecalcularCamara();
			}
		}
		
		internal abstract void RecalcularCamara();

		protected Camara()
		{
		}

		public static Camara CrearCamara(float Ancho, float Alto, float Cerca, float Lejos, Boolean Perspectiva)
		{
			if (Perspectiva)
			{
				return new CamaraPerspectiva(Ancho, Alto, Cerca, Lejos, Ancho / Alto);
			}
			else
			{
				return new CamaraOrtografica(Ancho, Alto, Cerca, Lejos);
			}
		}

		public static Camara CrearCamara(float Ancho, float Alto, float AnchoJuego, float AltoJuego, float Cerca, float Lejos, Boolean Perspectiva)
		{
			if (Perspectiva)
			{
				return new CamaraPerspectiva(Ancho, Alto, AnchoJuego, AltoJuego, Cerca, Lejos, Ancho / Alto);
			}
			else
			{
				return new CamaraOrtografica(Ancho, Alto, AnchoJuego, AltoJuego, Cerca, Lejos);
			}
		}

		protected float despX, despY;
		
		protected void CalcularSafeArea(float Ancho, float Alto, float AnchoJ, float AltoJ, out float AnchoViewport, out float AltoViewport)
		{

			float relacionAspectoX = AnchoJ / Ancho;
			float relacionAspectoY = AltoJ / Alto;

			if (relacionAspectoX > relacionAspectoY)
			{
				AnchoViewport = AnchoJ;
				AltoViewport = Alto * relacionAspectoX;
			}
			else
			{
				AnchoViewport = Ancho * relacionAspectoY;
				AltoViewport = AltoJ;
			}

			despX = (AnchoViewport - AnchoJ) / 2.0f;
			despY = (AltoViewport - AltoJ) / 2.0f;
			//Calculamos si el ancho y alto de nuestra resolución de juego es mayor en proporción a la del dispositivo
			//Si lo es en X, calculamos en Y la altura que debería tener el viewport acorde con el Alto de la pantalla y el de la resolución nativa
			//Y calculamos la distancia que hay que ajustar, en Y, desde el rectángulo original hasta el viewport
			//Si lo es en Y, hacemos lo opuesto.

		}
	}
}

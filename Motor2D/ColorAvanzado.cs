using System;
using Sce.PlayStation.Core;

namespace Motor2D
{
	public class ColorAvanzado
	{
		internal Vector4 color;
		
		/// <summary>
		/// Componente rojo del color, en formato flotante 0.0 - 1.0
		/// </summary>
		public float Rf
		{
			get { return color.X; }
			set { color.X = value; }	
	        }
			
		/// <summary>
		/// Componente verde del color, en formato flotante 0.0 - 1.0
		/// </summary>
		public float Gf
		{
			get { return color.Y; }
			set { color.Y = value; }	
	        }
		
		/// <summary>
		/// Componente azul del color, en formato flotante 0.0 - 1.0
		/// </summary>
		public float Bf
		{
			get { return color.Z; }
			set { color.Z = value; }	
	        }
		
		/// <summary>
		/// Componente alfa del color, en formato flotante 0.0 - 1.0
		/// </summary>
		public float Af
		{
			get { return color.W; }
			set { color.W = value; }	
	        }
		
		
		/// <summary>
		/// Componente rojo del color, en formato byte 0 - 255
		/// </summary>
		public byte Rb
		{
			get { return (byte)(color.X * 255f); }
			set { color.X = value / 255f; }	
	        }
			
		/// <summary>
		/// Componente verde del color, en formato byte 0 - 255
		/// </summary>
		public byte Gb
		{
			get { return (byte)(color.Y * 255f); }
			set { color.Y = value / 255f; }	
	        }
		
		/// <summary>
		/// Componente azul del color, en formato byte 0 - 255
		/// </summary>
		public byte Bb
		{
			get { return (byte)(color.Z * 255f); }
			set { color.Z = value / 255f; }	
	        }
		
		/// <summary>
		/// Componente alfa del color, en formato byte 0 - 255
		/// </summary>
		public byte Ab
		{
			get { return (byte)(color.W * 255f); }
			set { color.W = value / 255f; }	
	        }
		
		
		/// <summary>
		/// Componente rojo del color, en formato de porcentaje 0 - 100
		/// </summary>
		public float Rp
		{
			get { return color.X * 100f; }
			set { color.X = value / 100f; }	
		}
		
		/// <summary>
		/// Componente verde del color, en formato de porcentaje 0 - 100
		/// </summary>
		public float Gp
		{
			get { return color.Y * 100f; }
			set { color.Y = value / 100f; }	
		}
		
		/// <summary>
		/// Componente azul del color, en formato de porcentaje 0 - 100
		/// </summary>
		public float Bp
		{
			get { return color.Z * 100f; }
			set { color.Z = value / 100f; }	
		}
		
		/// <summary>
		/// Componente alfa del color, en formato de porcentaje 0 - 100
		/// </summary>
		public float Ap
		{
			get { return color.W * 100f; }
			set { color.W = value / 100f; }	
		}
		
		
		/// <summary>
		/// Componente Matiz, o Hue, del HSV del color, en formato de flotante 0.0 - 1.0
		/// </summary>
		public float Hf
		{
			get {
				
				float Max, Min, Delta;
				GetHSVParameters(out Max, out Min, out Delta);

				if (Delta == 0) 
				{
					return 0f;
				}
				
					float H = 0f;
					
					float mid = Delta / 2.0f;
					float diffR = (((Max - color.X) / 6.0f) + mid) / Delta;
					float diffG = (((Max - color.Y) / 6.0f) + mid) / Delta;
					float diffB = (((Max - color.Z) / 6.0f) + mid) / Delta;

					if (color.X == Max) {
						H = diffB - diffG;
					} else if (color.Y == Max) 
						H = (1 / 3f) + (diffR - diffB);
					else
						H = (2 / 3f) + (diffG - diffR);

					if (H < 0) {
						H += 1;
					}
					
					if(H > 1f){
						H--;
					}
					
					return H; 
			}
			set 
			{
				float H, S, V;
				GetHSV(out H, out S, out V);
				
				AsignarHSV(value, S, V);
			}
		}
		
		/// <summary>
		/// Componente de Saturacion del HSV del color, en formato flotante de 0.0 - 1.0
		/// </summary>
		public float Sf
		{
			get { 
					float Max, Min, Delta;
					GetHSVParameters(out Max, out Min, out Delta);

					if (Delta == 0) 
					{
						return 0f;
					}
					
					return Delta/Max;
			}
			set 
			{
				float H, S, V;
				GetHSV(out H, out S, out V);
				
				AsignarHSV(H, value, V);
			}
		}
		
		/// <summary>
		/// Componente de Valor del HSV del color, en formato flotante de 0.0 - 1.0
		/// </summary>
		public float Vf
		{
			get { 
				float Max, Min, Delta;
				GetHSVParameters(out Max, out Min, out Delta);
				
					return Max;
			}
			set 
			{
				float H, S, V;
				GetHSV(out H, out S, out V);
				
				AsignarHSV(H, S, value);
			}
		}
		
		
		/// <summary>
		/// Componente Matiz, o Hue, del HSV del color, en formato de numero entero 0 - 360
		/// </summary>
		public int Hn
		{
			get { return (int)(Hf * 360f); }
			set { Hf = value / 360f; }
		}
		
		/// <summary>
		/// Componente de Saturacion del HSV del color, en formato de numero entero 0 - 100
		/// </summary>
		public int Sn
		{
			get { return (int)(Sf * 100f); }
			set { Sf = value / 100f; }
		}
		
		/// <summary>
		/// Componente de Valor del HSV del color, en formato de numero entero 0 - 100
		/// </summary>
		public int Vn
		{
			get { return (int)(Vf * 100f); }
			set { Vf = value / 100f; }
		}
		
		
		private void GetHSV(out float H, out float S, out float V) 
		{
			float Max, Min, Delta;
			
			GetHSVParameters(out Max, out Min, out Delta);

			V = Max; //This is value
			
			if(Delta == 0)
			{
				H = 0;
				S = 0;
				return;
			}
				S = Delta / Max;

				//Finally, the hue!
		        float mid = Delta / 2.0f;
		        float diffR = (((Max - color.X)/6.0f) + mid)/Delta;
		        float diffG = (((Max - color.Y)/6.0f) + mid)/Delta;
		        float diffB = (((Max - color.Z)/6.0f) + mid)/Delta;

		        if (color.X == Max)
		        {
		            H = diffB - diffG;
		        }
				else if(color.Y == Max)
		            H = 1 / 3f + (diffR - diffB);
				else
		            H = 2 / 3f + (diffG - diffR);
						  
		        if (H < 0)
		        {
		            H = H + 1;
		        }
				
				if(H > 1f){
					H = H - 1;
				}
			
		}//Fin Get HSV

		private void GetHSVParameters(out float Max, out float Min, out float Delta)
		{
			Max = Math.Max(Math.Max(color.X, color.Y), color.Z);
            Min = Math.Min(Math.Min(color.X, color.Y), color.Z);
            Delta = Max - Min;
		}
		
		public void AsignarHSV(float H, float S, float V)
		{
			if(S == 0) //HSV values = From 0 to 1   all r,g,b values = v
			{
				color.X = color.Y = color.Z = V;
				return;
			}
			
			float h1 = H * 6f;

            int i = (h1 == 6f) ? 0 : (int)h1;
            float f = (h1 == 6f) ? 0f : h1 - i;
            float p = V * (1f - S);
            float q = V * (1f - S * f);
            float t = V * (1f - S * (1f - f));

            switch (i)
            {
                case 0:
                    color.X = V;
                    color.Y = t;
                    color.Z = p;
                    break;
					
                case 1:
                    color.X = q;
                    color.Y = V;
                    color.Z = p;
                    break;
					
                case 2:
                    color.X = p;
                    color.Y = V;
                    color.Z = t;
                    break;
					
                case 3:
                    color.X = p;
                    color.Y = q;
                    color.Z = V;
                    break;
					
                case 4:
                    color.X = t;
                    color.Y = p;
                    color.Z = V;
                    break;
					
                case 5:
                    color.X = V;
                    color.Y = p;
                    color.Z = q;
                    break;

            }
		}
		
		public void AsignarRGBAf(float R, float G, float B, float A)
		{
			color = new Vector4 (R, G, B, A);
		}
		 
		public void AsignarRGBAb(byte R, byte G, byte B, byte A)
		{
			color = new Vector4 (R / 255f, G / 255f, B / 255f, A / 255f);
		}
		
	}
}

/*
 * Static helpers for a number game. Each round draws a start number and a target by level; the
 * player's arithmetic changes the start number until it equals the target, which scores points.
 * The helpers also manage the bonus cells, the time and music selectors, per-level records and
 * scene-change requests. All of them share state in Variables, Vault.Datos and the engine's
 * Sprites dictionary, and they index sprites by fixed names, so each named sprite must exist
 * before a method that touches it runs. Operacion lowers Animales_Activos on every call and starts
 * a new round through num_1_num_2 when that count reaches zero with no operation and no panel
 * open. Sumar_Puntos closes the round and either starts the next one at once or blanks the numbers
 * until the count reaches zero.
 */
using System;
using Motor2D;
using static EngineD.MotorD;

namespace GameV
{
	public class Funciones
	{
		
		public static float D2R(float Angle)
		{
			// Degrees to radians: 180 gives π and 90 gives π/2.
			return (float)((Angle / 180f) * Math.PI);
		}

		public static void Rotar_Sprite(ref SpriteC Sprite_Rotada, float Grados)
		{
			// Grados is a rate, so the added angle is scaled by the engine's Tiempo; with Tiempo
			// 0.5 and Grados 90 the sprite turns π/4 radians.
			Sprite_Rotada.Rotacion += D2R(Grados) * Tiempo;
		}
		
		/// <summary>
		/// Sets VX,VY to the vector from D toward O, scaled to length V. For O(3,4), D(0,0) and V
		/// 10, the distance is 5 and the factor 2, giving VX 6 and VY 8. When the points coincide
		/// the factor divides by zero, and the products come out as NaN.
		/// </summary>
		public static void Velocidad_Angular(float OX, float OY, float DX, float DY, float V, ref float VX, ref float VY)
		{
			float Vector = (float)(V / Math.Sqrt(Math.Pow((OX - DX), 2) + Math.Pow((OY - DY), 2)));
			VX = (OX - DX) * Vector;
			VY = (OY - DY) * Vector;
		}

		public static void Movimiento_Rotatorio_Ovalo()
		{

		}

		public static void Crear_Estrellas_Giratorias()
		{
			// Four stars along Limite_U, 79 px apart. The right and left edges get one star each,
			// and Limite_D gets four. The third argument separates these four groups.
			new Estrella_Giratoria_C(720, Estrella_Giratoria_C.Limite_U, 1);
			new Estrella_Giratoria_C(799, Estrella_Giratoria_C.Limite_U, 1);
			new Estrella_Giratoria_C(878, Estrella_Giratoria_C.Limite_U, 1);
			new Estrella_Giratoria_C(957, Estrella_Giratoria_C.Limite_U, 1);
			
			new Estrella_Giratoria_C(Estrella_Giratoria_C.Limite_R, 56f, 2);
			
			new Estrella_Giratoria_C(939, Estrella_Giratoria_C.Limite_D, 3);
			new Estrella_Giratoria_C(860, Estrella_Giratoria_C.Limite_D, 3);
			new Estrella_Giratoria_C(781, Estrella_Giratoria_C.Limite_D, 3);
			new Estrella_Giratoria_C(702, Estrella_Giratoria_C.Limite_D, 3);
			
			new Estrella_Giratoria_C(Estrella_Giratoria_C.Limite_L, 41f, 4);

		}

		public static void Musica_Activar()
		{
			// Exactly one of the five indicator sprites is made visible, matching Variables.Musica
			// 1–4 with a track, or 0 with music stopped. Any other value changes neither sprites
			// nor audio.
			if (Variables.Musica == 1)
			{
				Sprites["music_1"][0].Visible = true;
				Sprites["music_2"][0].Visible = false;
				Sprites["music_3"][0].Visible = false;
				Sprites["music_4"][0].Visible = false;
				Sprites["music_0"][0].Visible = false;
				
				Audio.ReproducirMusica("happy_valley.mp3");
			}
			else if (Variables.Musica == 2)
			{
				Sprites["music_1"][0].Visible = false;
				Sprites["music_2"][0].Visible = true;
				Sprites["music_3"][0].Visible = false;
				Sprites["music_4"][0].Visible = false;
				Sprites["music_0"][0].Visible = false;
				
				Audio.ReproducirMusica("hippity_hoppity.mp3");
			}
			else if (Variables.Musica == 3)
			{
				Sprites["music_1"][0].Visible = false;
				Sprites["music_2"][0].Visible = false;
				Sprites["music_3"][0].Visible = true;
				Sprites["music_4"][0].Visible = false;
				Sprites["music_0"][0].Visible = false;
				
				Audio.ReproducirMusica("funky_chicken2.mp3");
			}
			else if (Variables.Musica == 4)
			{
				Sprites["music_1"][0].Visible = false;
				Sprites["music_2"][0].Visible = false;
				Sprites["music_3"][0].Visible = false;
				Sprites["music_4"][0].Visible = true;
				Sprites["music_0"][0].Visible = false;
				
				Audio.ReproducirMusica("naked_nymphs.mp3");
			}
			else if (Variables.Musica == 0)
			{
				Sprites["music_1"][0].Visible = false;
				Sprites["music_2"][0].Visible = false;
				Sprites["music_3"][0].Visible = false;
				Sprites["music_4"][0].Visible = false;
				Sprites["music_0"][0].Visible = true;
				
				Audio.Detener_Musica();
			}
			
			// Saved to the in-memory data even for values outside 0–4; this method does not call
			// Vault.Guardar itself.
			Vault.Datos.Musica_Guardada = Variables.Musica;
		}

		public static void Musica_Destruir_Sprites()
		{
			// Each key must be present, since only the first sprite under each name is looked up
			// and destroyed.
			Sprites["music"][0].Destruir();
			
			Sprites["music_1"][0].Destruir();
			Sprites["music_2"][0].Destruir();
			Sprites["music_3"][0].Destruir();
			Sprites["music_4"][0].Destruir();
			Sprites["music_0"][0].Destruir();
			
			Sprites["selector_m1"][0].Destruir();
			Sprites["selector_m2"][0].Destruir();
			Sprites["selector_m3"][0].Destruir();
			Sprites["selector_m4"][0].Destruir();
			Sprites["selector_m0"][0].Destruir();
		}

		public static void Tiempo_Calcular()
		{
			// The countdown is shifted up by one and rounded to even, so 4.3 shows 5 and 1.5 shows
			// 2. A value of -1.7 gives -1 and is clamped to 0.
			int Tiempo_S = (int)Math.Round(Cuenta_Regresiva_C.Contador_Tiempo + 1f);

			if (Tiempo_S < 0)
			{
				Tiempo_S = 0;
			}
			
			Tiempo_Mostrar_Marcador(Tiempo_S);
		}
		
		public static void num_1_num_2(bool Bonus_Iniciar_ = true)
		{
			// Bonus_Activos is refilled from Variables.Bonus on every new round, before the
			// optional display of the cells.
			Bonus_Iniciar_Valor();
			
			if (Bonus_Iniciar_)
			{
				Bonus_Iniciar_Burbujas();
			}
			

			// Levels 0 and 1 keep the target above the start. For any Nivel outside 0–5 the
			// previous pair stays and is only redrawn on screen.
			if (Variables.Nivel == 0)
			{
				Variables.num_1 = Rnd.Next(0, 10);
				// Rnd.Next excludes its upper bound, so num_1 9 forces num_2 10. Because num_1 is
				// at most 9, the range is never empty.
				Variables.num_2 = Rnd.Next(Variables.num_1 + 1, 11);
			}
			else if (Variables.Nivel == 1)
			{
				Variables.num_1 = Rnd.Next(0, 10);
				Variables.num_2 = Rnd.Next(Variables.num_1 + 1, 11);
			}
			else if (Variables.Nivel == 2)
			{
				Variables.num_1 = Rnd.Next(0, 11);
				Variables.num_2 = Rnd.Next(0, 11);

				// Only num_2 is redrawn, so the start value stays fixed while a differing target
				// is found.
				while (Variables.num_1 == Variables.num_2)
				{
					Variables.num_2 = Rnd.Next(0, 11);
				}
			}
			else if (Variables.Nivel == 3)
			{
				Variables.num_1 = Rnd.Next(0, 101);
				Variables.num_2 = Rnd.Next(0, 101);

				while (Variables.num_1 == Variables.num_2)
				{
					Variables.num_2 = Rnd.Next(0, 101);
				}
			}
			else if (Variables.Nivel == 4)
			{
				Variables.num_1 = Rnd.Next(0, 1001);
				Variables.num_2 = Rnd.Next(0, 1001);

				while (Variables.num_1 == Variables.num_2)
				{
					Variables.num_2 = Rnd.Next(0, 1001);
				}
			}
			else if (Variables.Nivel == 5)
			{
				Variables.num_1 = Rnd.Next(0, 10001);
				Variables.num_2 = Rnd.Next(0, 10001);

				while (Variables.num_1 == Variables.num_2)
				{
					Variables.num_2 = Rnd.Next(0, 10001);
				}
			}

			Sprites["num_1"][0].Texto = Variables.num_1.ToString();

			Alinear_num_1();
			
			Sprites["num_2"][0].Texto = Variables.num_2.ToString();

			// The label moves left about 23 px per extra digit: 7 sits at 826, 42 at 802. The
			// largest target, 10000, has five digits and lands at 733.
			if (Variables.num_2 < 10)
			{
				Sprites["num_2"][0].X = 826f;
			}
			else if (Variables.num_2 < 100)
			{
				Sprites["num_2"][0].X = 802f;
			}
			else if (Variables.num_2 < 1000)
			{
				Sprites["num_2"][0].X = 779f;
			}
			else if (Variables.num_2 < 10000)
			{
				Sprites["num_2"][0].X = 756f;
			}
			else
			{
				Sprites["num_2"][0].X = 733f;
			}
			
			// Six bubbles are placed as three on the row at y 58 marked true and three at y 234
			// marked false.
			new Burbuja_C(743, 58, true);
			new Burbuja_C(837, 58, true);
			new Burbuja_C(933, 58, true);
			new Burbuja_C(743, 234, false);
			new Burbuja_C(837, 234, false);
			new Burbuja_C(933, 234, false);
		}

		/// <summary>
		/// Same digit-width table as num_2, plus a sixth step at 708 for values of 100000 or more.
		/// Negative values fall in the first branch.
		/// </summary>
		public static void Alinear_num_1()
		{
			if (Variables.num_1 < 10)
			{
				Sprites["num_1"][0].X = 826f;
			}
			else if (Variables.num_1 < 100)
			{
				Sprites["num_1"][0].X = 802f;
			}
			else if (Variables.num_1 < 1000)
			{
				Sprites["num_1"][0].X = 779f;
			}
			else if (Variables.num_1 < 10000)
			{
				Sprites["num_1"][0].X = 756f;
			}
			else if (Variables.num_1 < 100000)
			{
				Sprites["num_1"][0].X = 733f;
			}
			else
			{
				Sprites["num_1"][0].X = 708f;
			}
		}

		public static void Sonido_Push()
		{
			Audio.ReproducirEfecto("push.wav");
		}

		public static void Sonido_Error()
		{
			Audio.ReproducirEfecto("rebote_1.wav");
		}

		/// <summary>
		/// Returns 1 when the operation is applied and -1, with the error sound, when it is
		/// rejected. Operador selects add, subtract, multiply or divide; any other value leaves
		/// Calculo at 0.
		/// </summary>
		public static int Operacion(int Valor = 1, int Operador = 1)
		{
			float Calculo = 0f;
			bool Num1Num2Cargando = false;
			
			// Every call consumes one active animal first, whatever the outcome.
			Variables.Animales_Activos -= 1;
			
			if(Variables.Animales_Activos == 0 && !Variables.Operacion_Activa && !Variables.Panel_Activo)
			{
				Variables.Operacion_Activa = true;
				
				num_1_num_2();
				
				// The call that opened the new round is itself rejected, because the flag set here
				// forces the branch below.
				Num1Num2Cargando = true;
			}
			
			if(!Variables.Operacion_Activa || Variables.Panel_Activo || Num1Num2Cargando)
			{
				Sonido_Error();
				
				return -1;
			}
			else if(Variables.Operacion_Activa && !Variables.Panel_Activo)
			{
				// Operaciones.
				if (Operador == 1)
				{
					Calculo = Variables.num_1 + Valor;
				}
				else if (Operador == 2)
				{
					Calculo = Variables.num_1 - Valor;

					// Results below zero are refused, so num_1 never goes negative by subtraction.
					if (Calculo < 0f)
					{
						Sonido_Error();

						return -1;
					}
				}
				else if (Operador == 3)
				{
					Calculo = Variables.num_1 * Valor;
				}
				else if (Operador == 4)
				{
					Calculo = (float)((double)Variables.num_1 / Valor);

					// Only exact quotients pass: 12 divided by 4 gives 3, while 12 divided by 5
					// gives 2.4 and is rejected.
					if (Calculo - (int)Math.Round(Calculo) != 0)
					{
						Sonido_Error();

						return -1;
					}
				}

				// Restricciónes.
				if (Variables.Nivel == 1 && Calculo > Variables.num_2)
				{
					Sonido_Error();

					return -1;
				}

				// Keeps num_1 within five digits on every level.
				if (Calculo > 99999)
				{
					Sonido_Error();

					return -1;
				}
				
				Variables.num_1 = (int)Math.Round(Calculo);
				Sprites["num_1"][0].Texto = Variables.num_1.ToString();
				
				Alinear_num_1();

				// A hit plays the star sound, runs a bubble sequence sized by the bonus cells
				// left, shows the message and then scores. Sumar_Puntos ends the operation.
				if (Variables.num_1 == Variables.num_2)
				{
					Audio.ReproducirEfecto("estrella.wav");

					if (Variables.Bonus_Activos > 0)
					{
						new Mini_Burbuja_Secuencia_C(Variables.Bonus_Activos);
					}

					new Bonus_Mensaje_C(700, 245, Variables.Bonus_Activos);
					
					Sumar_Puntos();
				}

				// One bubble is added after every applied operation, including the one that
				// reaches the target.
				new Burbuja_C(-1, -1, true);
				
				return 1;
			}
			else
			{
				Sonido_Error();
				
				return -1;
			}
		}

		public static void Sumar_Puntos()
		{
			// Each remaining bonus cell adds 5 to the base 10, so 3 cells give 25 points.
			int Puntos = 10 + (Variables.Bonus_Activos * 5);
			
			new Bonus_Num_C(Puntos, true);
			
			Variables.Score += Puntos;

			Sprites["score"][0].Texto = Variables.Score.ToString();
			
			// The score label shifts left as digits grow; any score of 1000 or more shares the 226
			// position.
			if (Variables.Score < 10)
			{
				Sprites["score"][0].X = 270f;
			}
			else if(Variables.Score < 100)
			{
				Sprites["score"][0].X = 255f;
			}
			else if(Variables.Score < 1000)
			{
				Sprites["score"][0].X = 242f;
			}
			else
			{
				Sprites["score"][0].X = 226f;
			}
			
			// The time bonus is granted from the same remaining-cell count before the round is
			// closed.
			Cuenta_Regresiva_C.Sumar_Tiempo(Variables.Bonus_Activos);
			
			Variables.Operacion_Activa = false;
			
			// With no animals left the next pair appears at once. Otherwise the numbers are
			// blanked, and the Operacion call that drops the count to zero draws them.
			if(Variables.Animales_Activos == 0)
			{
				num_1_num_2();
				
				Variables.Operacion_Activa = true;
			}
			else
			{
				Sprites["num_1"][0].Texto = "";
				Sprites["num_2"][0].Texto = "";
			}
		}
		
		public static void Iniciar_Escena(int Tiempo_Escena = 100, int Bonus_Escena = 4)
		{
			// The stored data is written before any per-scene state is reset.
			Vault.Guardar("Datos");

			Variables.Score = 0;
			Sprites["score"][0].Texto = "0";
			Sprites["score"][0].X = 271f;
			
			Crear_Estrellas_Giratorias();
			
			Tiempo_Cargar();

			Sprites["num_1"][0].Texto = "";
			Sprites["num_2"][0].Texto = "";
			
			Variables.Signo = 1;

			// The panel flag makes Operacion reject input and Exit_Sacar do nothing until the flag
			// is cleared.
			Variables.Panel_Activo = true;
			Variables.Operacion_Activa = true;
			Variables.Exit_Activo = false;
			Variables.Animales_Activos = 0;

			Variables.Bonus = Bonus_Escena;

			// The record lookup uses Nivel and the saved seconds, so both must already hold this
			// scene's values.
			Record_Cargar();
			Record_Sacar();
			
			Variables.Musica = Vault.Datos.Musica_Guardada;
			Musica_Cargar();
			Musica_Activar();
			
			Cuenta_Regresiva_C.Aviso_Tiempo = false;
		}
		
		/// <summary>
		/// Uses the same five-position digit table as Record_Sacar, so score and record line up on
		/// the panel.
		/// </summary>
		public static void Panel_Score_Sacar()
		{
			Sprites["Panel_Score"][0].Texto = Variables.Score.ToString();
			
			if (Variables.Score < 10)
			{
				Sprites["Panel_Score"][0].X = 484f;
			}
			else if(Variables.Score < 100)
			{
				Sprites["Panel_Score"][0].X = 468f;
			}
			else if(Variables.Score < 1000)
			{
				Sprites["Panel_Score"][0].X = 454f;
			}
			else if(Variables.Score < 10000)
			{
				Sprites["Panel_Score"][0].X = 440f;
			}
			else
			{
				Sprites["Panel_Score"][0].X = 426f;
			}

			Sprites["Panel_Score"][0].Visible = true;
		}

		public static void Record_Sacar()
		{
			Sprites["Record"][0].Texto = Variables.Record.ToString();
			
			if (Variables.Record < 10)
			{
				Sprites["Record"][0].X = 484f;
			}
			else if(Variables.Record < 100)
			{
				Sprites["Record"][0].X = 468f;
			}
			else if(Variables.Record < 1000)
			{
				Sprites["Record"][0].X = 454f;
			}
			else if(Variables.Record < 10000)
			{
				Sprites["Record"][0].X = 440f;
			}
			else
			{
				Sprites["Record"][0].X = 426f;
			}
			
			Sprites["Record"][0].Visible = true;
		}
		
		public static void Record_Cargar()
		{
			// The index gives six time slots per level, from 30 to 180 seconds. Nivel 2 with 90 s
			// gives 6 + 3 − 1 = 8, Nivel 1 with 30 s gives 0, and Nivel 5 with 180 s gives 29.
			// Nivel 0 yields a negative index.
			int Indice = (int)Math.Round(((Variables.Nivel - 1) * 6) + (Vault.Datos.Tiempo_Segundos / 30) - 1);

			Variables.Record = Vault.Datos.Record[Indice];
		}
		
		public static void Record_Guardar()
		{
			int Indice = (int)Math.Round(((Variables.Nivel - 1) * 6) + (Vault.Datos.Tiempo_Segundos / 30) -1);
			
			// Written to the same slot Record_Cargar reads, then persisted at once.
			Vault.Datos.Record[Indice] = Variables.Record;
			
			Vault.Guardar("Datos");
		}

		public static int Record_Array_Indice()
		{
			// Same formula as in Record_Cargar and Record_Guardar; the three must change together
			// or records land in the wrong slot.
			return (int)Math.Round(((Variables.Nivel - 1) * 6) + ((Vault.Datos.Tiempo_Segundos / 30) - 1));
		}
		
		
		public static void Tiempo_Cargar()
		{
			// The running time comes from the saved setting, not from a scene argument.
			Variables.Time = Vault.Datos.Tiempo_Segundos;

			Tiempo_Mostrar_Boton_y_Marcador(Variables.Time);
		}

		public static void Tiempo_Mostrar_Boton_y_Marcador(float Segundos = 90)
		{
			// Only the six exact values toggle the buttons. Any other value leaves them as they
			// are but still updates the label below.
			if (Segundos == 30)
			{
				Sprites["time_n_30"][0].Visible = true;
				Sprites["time_n_60"][0].Visible = false;
				Sprites["time_n_90"][0].Visible = false;
				Sprites["time_n_120"][0].Visible = false;
				Sprites["time_n_150"][0].Visible = false;
				Sprites["time_n_180"][0].Visible = false;
			}
			else if (Segundos == 60)
			{
				Sprites["time_n_30"][0].Visible = false;
				Sprites["time_n_60"][0].Visible = true;
				Sprites["time_n_90"][0].Visible = false;
				Sprites["time_n_120"][0].Visible = false;
				Sprites["time_n_150"][0].Visible = false;
				Sprites["time_n_180"][0].Visible = false;
			}
			else if (Segundos == 90)
			{
				Sprites["time_n_30"][0].Visible = false;
				Sprites["time_n_60"][0].Visible = false;
				Sprites["time_n_90"][0].Visible = true;
				Sprites["time_n_120"][0].Visible = false;
				Sprites["time_n_150"][0].Visible = false;
				Sprites["time_n_180"][0].Visible = false;
			}
			else if (Segundos == 120)
			{
				Sprites["time_n_30"][0].Visible = false;
				Sprites["time_n_60"][0].Visible = false;
				Sprites["time_n_90"][0].Visible = false;
				Sprites["time_n_120"][0].Visible = true;
				Sprites["time_n_150"][0].Visible = false;
				Sprites["time_n_180"][0].Visible = false;
			}
			else if (Segundos == 150)
			{
				Sprites["time_n_30"][0].Visible = false;
				Sprites["time_n_60"][0].Visible = false;
				Sprites["time_n_90"][0].Visible = false;
				Sprites["time_n_120"][0].Visible = false;
				Sprites["time_n_150"][0].Visible = true;
				Sprites["time_n_180"][0].Visible = false;
			}
			else if (Segundos == 180)
			{
				Sprites["time_n_30"][0].Visible = false;
				Sprites["time_n_60"][0].Visible = false;
				Sprites["time_n_90"][0].Visible = false;
				Sprites["time_n_120"][0].Visible = false;
				Sprites["time_n_150"][0].Visible = false;
				Sprites["time_n_180"][0].Visible = true;
			}

			Tiempo_Mostrar_Marcador(Segundos);
		}

		public static void Tiempo_Mostrar_Marcador(float Segundos = 90)
		{
			// Whole seconds print without decimals: 90 shows "90".
			Sprites["time"][0].Texto = Segundos.ToString();

			if (Segundos < 10)
			{
				Sprites["time"][0].X = 543f;
			}
			else if (Segundos < 100)
			{
				Sprites["time"][0].X = 528f;
			}
			else
			{
				Sprites["time"][0].X = 515f;
			}
		}
		
		public static void Tiempo_Cambiar(float Segundos = 30)
		{
			// Updates the saved setting only in memory; it reaches storage on the next
			// Vault.Guardar, such as in Iniciar_Escena or Record_Guardar.
			Vault.Datos.Tiempo_Segundos = Segundos;
			Variables.Time = Segundos;

			Tiempo_Mostrar_Boton_y_Marcador(Segundos);
		}

		public static void Tiempo_Destruir_Sprites()
		{
			Sprites["time_bar"][0].Destruir();
			
			Sprites["time_n_30"][0].Destruir();
			Sprites["time_n_60"][0].Destruir();
			Sprites["time_n_90"][0].Destruir();
			Sprites["time_n_120"][0].Destruir();
			Sprites["time_n_150"][0].Destruir();
			Sprites["time_n_180"][0].Destruir();
			
			Sprites["selector_t_30"][0].Destruir();
			Sprites["selector_t_60"][0].Destruir();
			Sprites["selector_t_90"][0].Destruir();
			Sprites["selector_t_120"][0].Destruir();
			Sprites["selector_t_150"][0].Destruir();
			Sprites["selector_t_180"][0].Destruir();
		}

		public static void Musica_Cargar()
		{
			Variables.Musica = Vault.Datos.Musica_Guardada;
		}

		public static void Bonus_Iniciar_Valor()
		{
			Variables.Bonus_Activos = Variables.Bonus;
		}
		
		public static void Bonus_Iniciar_Burbujas()
		{
			// The title sprite is shown only if at least one cell exists.
			if (Variables.Bonus_Activos > 0)
			{
				Sprites["bonus"][0].Visible = true;
			}
			
			// Shows the first Bonus_Activos cells, so bonus_celda needs at least that many
			// entries. Cells beyond that count are not hidden here.
			for (int i = 0; i <= Variables.Bonus_Activos - 1; i++)
			{
				Sprites["bonus_celda"][i].Visible = true;
			}
		}
		
		public static void Bonus_Restar()
		{
			// Hides the highest shown cell: with 3 left, index 2 is hidden and the count becomes
			// 2. At zero nothing changes.
			if (Variables.Bonus_Activos > 0)
			{
				Variables.Bonus_Activos -= 1;
				Sprites["bonus_celda"][Variables.Bonus_Activos].Visible = false;
				
				if (Variables.Bonus_Activos == 0)
				{
					Sprites["bonus"][0].Visible = false;
				}
			}
		}


		public static void Escena_Cambiar(string NombreEscena, bool Hacer_Limpieza = true, bool Limpiar_Audio = true)
		{
			// Only records the request and its options on EscenaActual; no scene is switched
			// inside this method.
			EscenaActual.EscenaHayQueCambiar = true;
			EscenaActual.EscenaCambiarNombre = NombreEscena;
			EscenaActual.EscenaCambiarHacerLimpieza = Hacer_Limpieza;
			EscenaActual.EscenaCambiarLimpiarAudio = Limpiar_Audio;
		}

		
		public static void Exit_Sacar()
		{
			// Exit_Activo prevents the overlay and its three sprites from being created twice.
			if (!Variables.Exit_Activo && !Variables.Panel_Activo)
			{
				Sonido_Push();

				Variables.Exit_Activo = true;
				Sprites["desactivado"][0].Visible = true;

				SpritesDefinidos["exit"].CrearSprite();
				SpritesDefinidos["selector_EXIT"].CrearSprite();
				SpritesDefinidos["selector_RESUME"].CrearSprite();
			}
		}

		public static void Resume_Game()
		{
			if (Variables.Exit_Activo)
			{
				// Animals are reactivated through a timer started with 0.1, not directly here.
				new Timer_Activar_Animales_C(0.1f);
				
				Sprites["desactivado"][0].Visible = false;
				
				Sprites["exit"][0].Destruir();
				Sprites["selector_EXIT"][0].Destruir();
				
				Sonido_Push();
			}
		}


		public static void Estrellas_Lluvia(int Estrellas_Num_ = 30)
		{
			// Creates Estrellas_Num_ stars; zero or a negative count creates none.
			for (int i = 1; i <= Estrellas_Num_; i++)
			{
				new Estrella_C(1f);
			}
		}
	}
}

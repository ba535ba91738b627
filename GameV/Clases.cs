/*
 * Defines the game's short-lived on-screen actors, each derived from ActualizableC, whose
 * constructor creates or picks a sprite and whose NuevoFotograma override advances it once per
 * frame. Every rate is multiplied by MotorD.Tiempo, so movement, growth, rotation and timers
 * depend on elapsed time rather than frame count. Some actors spawn others with new and keep no
 * reference: New_Record_C and Mini_Burbuja_C emit Estrella_Saltarina_C, Mini_Burbuja_Secuencia_C
 * emits Mini_Burbuja_C, and Estrella_Lluvia_Multi_C calls Funciones.Estrellas_Lluvia. Shared
 * Variables fields are read for sign and speed, and Timer_Activar_Animales_C writes panel flags.
 * Most actors call Destruir once an exit condition holds.
 */
using EngineD;
using static EngineD.MotorD;
using static EngineD.MotorD.ActualizablesD;
using System;
using Motor2D;

namespace GameV
{
    //Sprite Animal Signo
    public class Animal_Signo_C : ActualizableC
    {
        //Operacion 0: Movimiento normal
        //Operacion 1: Destruir
        //Operacion 2: Desaparecer
        public int Operacion;

        /// <summary>
        /// Variables.Signo is read only here, so changing it later does not alter an existing sign;
        /// values 1 to 4 choose the "suma", "resta", "mult" or "div" sprite.
        /// </summary>
        public Animal_Signo_C()
        {
            Operacion = 0;

            if (Variables.Signo == 1)
            {
                Sprite = MotorD.SpritesDefinidos["suma"].CrearSprite(null, null, true);
            }
            else if (Variables.Signo == 2)
            {
                Sprite = MotorD.SpritesDefinidos["resta"].CrearSprite(null, null, true);
            }
            else if (Variables.Signo == 3)
            {
                Sprite = MotorD.SpritesDefinidos["mult"].CrearSprite(null, null, true);
            }
            else if (Variables.Signo == 4)
            {
                Sprite = MotorD.SpritesDefinidos["div"].CrearSprite(null, null, true);
            }
        }

        /// <summary>
        /// Mode 0 moves right at Variables.Velocidad_Animales and, once X reaches 300, also rises
        /// at 450 per time unit. Mode 1 removes the actor on the next frame. Any other mode moves
        /// it back left while rising, and removes it once it has left through the top.
        /// </summary>
        public override void NuevoFotograma()
        {
            if (Operacion == 0)
            {
                Sprite.X += Variables.Velocidad_Animales * MotorD.Tiempo;

                if (Sprite.X >= 300)
                {
                    // Example: with MotorD.Tiempo at 0.016, the sprite rises 7.2 units that frame.
                    Sprite.Y -= 450 * MotorD.Tiempo;
                }
            }
            else if (Operacion == 1)
            {
                Destruir();
            }
            else
            {
                Sprite.X -= Variables.Velocidad_Animales * MotorD.Tiempo;
                Sprite.Y -= 450 * MotorD.Tiempo;
                // Y + Alto is the bottom edge, so removal waits until the whole sprite is above 0,
                // not just its top.
                if (Sprite.Y + Sprite.Alto < 0)
                {
                    Destruir();
                }
            }           
        }
    }

    public class Animal_Numero_C : ActualizableC
    {
        /// <summary>
        /// Same meaning as in Animal_Signo_C: 0 moves normally, 1 destroys, any other value flies
        /// back out through the top.
        /// </summary>
        public int Operacion;

        public Animal_Numero_C(int Numero = 1)
        {
            Operacion = 0;
            // The number itself is the sprite key, so a sprite named after every number that can
            // be passed must exist in SpritesDefinidos.
            Sprite = MotorD.SpritesDefinidos[Numero.ToString()].CrearSprite(null, null, true);

            if (Numero >= 1000)
            {
                // Four-digit and larger numbers start 45 units further right than the position
                // CrearSprite gives.
                Sprite.X += 45;
            }
        }

        public override void NuevoFotograma()
        {
            if (Operacion == 0)
            {
                Sprite.X += Variables.Velocidad_Animales * MotorD.Tiempo;

                // Numbers turn upward at 355 instead of the 300 used by the sign sprite.
                if (Sprite.X >= 355)
                {
                    Sprite.Y -= 450 * MotorD.Tiempo;
                }
            }
            else if (Operacion == 1)
            {
                Destruir();
            }
            else
            {
                Sprite.X -= Variables.Velocidad_Animales * MotorD.Tiempo;
                Sprite.Y -= 450 * MotorD.Tiempo;
                if (Sprite.Y + Sprite.Alto < 0)
                {
                    Destruir();
                }
            }
        }
    }

    //Sprite Estrella
    public class Estrella_C : ActualizableC
    {
        public float Velocidad_X;
        public float Velocidad_Y;
        public float Incremento_V_Y;

        /// <summary>
        /// Only the default value 1 sets random velocities; any other value leaves all three at 0,
        /// so the star does not move.
        /// </summary>
        public Estrella_C(float Velocidad_ = 1)
        {
            Sprite = MotorD.SpritesDefinidos["estrella"].CrearSprite(null, null, true);

            if (Velocidad_ == 1)
            {
                // Rnd.Next excludes its upper bound, so this yields 600 to 799; the other ranges
                // below work the same way.
                Velocidad_X = MotorD.Rnd.Next(600, 800);
                Velocidad_Y = MotorD.Rnd.Next(800, 1000);
                Incremento_V_Y = MotorD.Rnd.Next(1400, 1800);
            }
            Sprite.X = MotorD.Rnd.Next(680, 980);
            Sprite.Y = MotorD.Rnd.Next(200, 400);
        }

        /// <summary>
        /// Ballistic path: Velocidad_Y is subtracted from Y and is itself reduced each frame, so
        /// the star rises, slows, then falls. Example: with Velocidad_Y 900 and Incremento_V_Y 1600
        /// it peaks after about 0.56 time units.
        /// </summary>
        public override void NuevoFotograma()
        {
            Sprite.X -= Velocidad_X * MotorD.Tiempo;
            Sprite.Y -= Velocidad_Y * MotorD.Tiempo;

            Velocidad_Y -= Incremento_V_Y * MotorD.Tiempo;

            // Only leaving past the left side ends the star; falling below the screen does not
            // remove it.
            if (Sprite.X + Sprite.Ancho < -170)
            {
                Destruir();
            }
        }
    }

    //Sprite New Record
    public class New_Record_C : ActualizableC
    {
        /// <summary>
        /// Origin passed to every star this actor spawns.
        /// </summary>
        public int X;
        public int Y;
        public float Frecuencia;
        public float Contador;
        /// <summary>
        /// The sign gives the current swing direction and the magnitude the rotation limit, here 10
        /// degrees either way.
        /// </summary>
        public float Grados_Oscilacion;
        public float Velocidad_Oscilacion;

        public New_Record_C()
        {
            X = 680;
            Y = 315;
            Frecuencia = 0.5f;
            Contador = 0;
            Grados_Oscilacion = -10;
            Velocidad_Oscilacion = 100;
            // Reuses the first existing "new_record" sprite instead of creating one, so it must
            // already be loaded; making it visible is what shows it.
            Sprite = MotorD.Sprites["new_record"][0];
            Sprite.Visible = true;
        }

        /// <summary>
        /// Each branch turns toward the limit and flips the sign of Grados_Oscilacion once it is
        /// passed, giving a swing between -10 and +10 degrees; at 100 degrees per time unit each
        /// crossing takes about 0.2.
        /// </summary>
        public override void NuevoFotograma()
        {
            //Oscilación
            if (Grados_Oscilacion < 0)
            {
                Sprite.RotacionGrados -= Velocidad_Oscilacion * MotorD.Tiempo;

                if (Sprite.RotacionGrados < Grados_Oscilacion)
                {
                    Grados_Oscilacion = -Grados_Oscilacion;
                }
            }
            else
            {
                Sprite.RotacionGrados += Velocidad_Oscilacion * MotorD.Tiempo;

                if (Sprite.RotacionGrados > Grados_Oscilacion)
                {
                    Grados_Oscilacion = -Grados_Oscilacion;
                }
            }

            //Estrellas            
            Contador += MotorD.Tiempo;
            
            // Every 0.5 time units four bouncing stars burst from (680, 315); resetting to 0 drops
            // any overshoot, so bursts drift slightly later than exact half-units.
            if (Contador >= Frecuencia)
            {
                new Estrella_Saltarina_C(X, Y);
                new Estrella_Saltarina_C(X, Y);
                new Estrella_Saltarina_C(X, Y);
                new Estrella_Saltarina_C(X, Y);
                Contador = 0;
            }
        }
    }

    //Sprite Estrella Saltarina
    public class Estrella_Saltarina_C : ActualizableC
    {
        public float Velocidad_X;
        public float Velocidad_Y;
        public float Incremento_V_Y;

        /// <summary>
        /// Defaults match the New_Record_C origin.
        /// </summary>
        public Estrella_Saltarina_C(int X_ = 680, int Y_ = 315)
        {
            //Propiedades del sprite
            Sprite = MotorD.SpritesDefinidos["estrella_s"].CrearSprite(null, null, true);

            //Propiedades variables
            Velocidad_X = MotorD.Rnd.Next(100, 200);
            
            // Upward speed 400 to 799 and downward pull 900 to 1799 set how high and how long each
            // star arcs.
            Velocidad_Y = MotorD.Rnd.Next(400, 800);
            Incremento_V_Y = MotorD.Rnd.Next(900, 1800);

            //Para erigir la estrella a derecha o izquierda
            if (MotorD.Rnd.Next(0, 2) == 0)
            {
                // Next(0, 2) gives 0 or 1, so about half the stars travel left.
                Velocidad_X = -Velocidad_X;
            }            

            Sprite.X = X_;
            Sprite.Y = Y_;
        }

        public override void NuevoFotograma()
        {
            Sprite.X += Velocidad_X * MotorD.Tiempo;
            Sprite.Y -= Velocidad_Y * MotorD.Tiempo;

            Velocidad_Y -= Incremento_V_Y * MotorD.Tiempo;

            // Removal waits until the top edge is below the game height, so the whole sprite has
            // left through the bottom.
            if (Sprite.Y > MotorD.AltoJuego)
            {
                Destruir();
            }
        }
    }

    //Actualizable Estrella Lluvia Multi
    public class Estrella_Lluvia_Multi_C : ActualizableC
    {
        /// <summary>
        /// Zero makes the actor remove itself on its first frame without any shower.
        /// </summary>
        private int Num_Lluvias;
        private int Contador_Lluvias;
        private float Intervalo;
        private float Contador_Tiempo;
        private int Tamaño_Lluvias;
        /// <summary>
        /// Makes the first shower fire immediately instead of waiting one Intervalo.
        /// </summary>
        private bool Primera_Lluvia;

        public Estrella_Lluvia_Multi_C(int Num_Lluvias_ = 1, float Intervalo_ = 0.3f, int Tamaño_Lluvias_ = 15)
        {
            Primera_Lluvia = true;
            Num_Lluvias = Num_Lluvias_;
            Intervalo = Intervalo_;
            Tamaño_Lluvias = Tamaño_Lluvias_;
        }

        /// <summary>
        /// Example with defaults plus Num_Lluvias 3: showers at time 0, about 0.3 and about 0.6,
        /// each with a pop sound, then Destruir after the third.
        /// </summary>
        public override void NuevoFotograma()
        {
            if (Num_Lluvias == 0)
            {
                Destruir();
            }
            else
            {
                if (Primera_Lluvia)
                {
                    Primera_Lluvia = false;
                    Funciones.Estrellas_Lluvia(Tamaño_Lluvias);
                    MotorD.Audio.ReproducirEfecto("pop_mini.wav");

                    Contador_Lluvias++;
                    if (Contador_Lluvias >= Num_Lluvias)
                    {
                        Destruir();
                    }
                }

                Contador_Tiempo += MotorD.Tiempo;
                if (Contador_Tiempo >= Intervalo)
                {
                    // Resetting to 0 rather than subtracting Intervalo discards overshoot, so each
                    // gap is at least Intervalo.
                    Contador_Tiempo = 0;
                    Funciones.Estrellas_Lluvia(Tamaño_Lluvias);
                    MotorD.Audio.ReproducirEfecto("pop_mini.wav");

                    Contador_Lluvias++;
                    if (Contador_Lluvias >= Num_Lluvias)
                    {
                        Destruir();
                    }
                }
            }
        }
    }

    /// <summary>
    /// Has no sprite; it only waits Segundos and then clears the panel and exit flags.
    /// </summary>
    public class Timer_Activar_Animales_C : ActualizableC
    {
        private float Segundos;
        private float Contador;

        public Timer_Activar_Animales_C(float Segundos_ = 0.1f)
        {
            Segundos = Segundos_;
        }

        public override void NuevoFotograma()
        {
            Contador += MotorD.Tiempo;

            if (Contador >= Segundos)
            {
                // Both flags are cleared in the same frame, after which the actor removes itself.
                Variables.Panel_Activo = false;
                Variables.Exit_Activo = false;
                Destruir();
            }
        }
    }

    public class Bonus_Num_C : ActualizableC
    {
        public bool Puntos__;
        public float Velocidad;
        private float Grados_Oscilacion;
        private float Velocidad_Oscilacion;

        /// <summary>
        /// Both branches use the same "mas_" sprite; Puntos_ only chooses the column, 218 for
        /// points and 505 otherwise.
        /// </summary>
        public Bonus_Num_C(int Valor = 10, bool Puntos_ = true)
        {
            Velocidad = 40;
            
            if (Puntos_)
            {
                Sprite = MotorD.SpritesDefinidos["mas_" + Valor.ToString()].CrearSprite(null, null, true);
                Sprite.X = 218;
            }
            else
            {
                Sprite = MotorD.SpritesDefinidos["mas_" + Valor.ToString()].CrearSprite(null, null, true);
                Sprite.X = 505;
            }
            Sprite.Y = 90;

            //Oscilacion
            Grados_Oscilacion = -10;
            Velocidad_Oscilacion = 75;
        }

        /// <summary>
        /// Drifts down at 40 per time unit while swinging between -10 and +10 degrees at 75 per
        /// time unit, using the same sign-flip scheme as New_Record_C.
        /// </summary>
        public override void NuevoFotograma()
        {
            Sprite.Y += Velocidad * MotorD.Tiempo;

            //Oscilación
            if (Grados_Oscilacion < 0)
            {
                Sprite.RotacionGrados -= Velocidad_Oscilacion * MotorD.Tiempo;

                if (Sprite.RotacionGrados < Grados_Oscilacion)
                {
                    Grados_Oscilacion = -Grados_Oscilacion;
                }
            }
            else
            {
                Sprite.RotacionGrados += Velocidad_Oscilacion * MotorD.Tiempo;

                if (Sprite.RotacionGrados > Grados_Oscilacion)
                {
                    Grados_Oscilacion = -Grados_Oscilacion;
                }
            }

            // Starting at Y 90, reaching 250 takes 160 / 40 = 4 time units.
            if (Sprite.Y > 250)
            {
                Destruir();
            }
        }
    }

    public class Bonus_num_2_C : ActualizableC
    {
        /// <summary>
        /// Second sprite that follows the first downward but is never rotated.
        /// </summary>
        public SpriteC Sprite_2;
        public float Velocidad;
        public bool Puntos__;

        public float Tiempo_Oscilacion;
        public float Contador_Oscilacion;
        public float Grados_Oscilacion;

        public bool Primera_Oscilacion;

        /// <summary>
        /// The number is drawn as text on "bonus_f", with "bonus_signo" 38 units to its left in
        /// either column (255 and 217, or 543 and 505).
        /// </summary>
        public Bonus_num_2_C(int Valor = 10, bool Puntos_ = true)
        {
            Velocidad = 40;
            Primera_Oscilacion = true;

            Sprite = MotorD.SpritesDefinidos["bonus_f"].CrearSprite(null, null, true);
            Sprite_2 = MotorD.SpritesDefinidos["bonus_signo"].CrearSprite(null, null, true);

            Sprite.Texto = Valor.ToString();
            Sprite.Y = 90;
            Sprite_2.Y = 90;

            Puntos__ = Puntos_;
            
            if (Puntos__)
            {
                Sprite.X = 255;
                Sprite_2.X = 217;
            }
            else
            {
                Sprite.X = 543;
                Sprite_2.X = 505;
            }

            // Rotation rate in degrees per time unit, reversed every Tiempo_Oscilacion; 140 for
            // 0.35 turns the text 49 degrees per leg.
            Grados_Oscilacion = -140;
            Tiempo_Oscilacion = 0.35f;
        }

        public override void NuevoFotograma()
        {
            Sprite.Y += Velocidad * MotorD.Tiempo;
            Sprite_2.Y += Velocidad * MotorD.Tiempo;

            Contador_Oscilacion += MotorD.Tiempo;
            // The rate, not an angle, is flipped on a timer, so the swing is time-driven and
            // ignores the current angle.
            if (Contador_Oscilacion >= Tiempo_Oscilacion)
            {
                Contador_Oscilacion = 0;
                Grados_Oscilacion = -Grados_Oscilacion;
            }

            if (Primera_Oscilacion)
            {
                // Half rate applies only on the first frame.
                Sprite.RotacionGrados += (Grados_Oscilacion / 2) * MotorD.Tiempo;
                Primera_Oscilacion = false;
            }
            else
            {
                Sprite.RotacionGrados += Grados_Oscilacion * MotorD.Tiempo;
            }            

            if (Sprite.Y > 250)
            {
                // Both sprites are destroyed explicitly before the actor itself, since Sprite_2
                // belongs only to this class.
                Sprite.Destruir();
                Sprite_2.Destruir();
                Destruir();
            }
        }
    }

    public class Mini_Burbuja_Secuencia_C : ActualizableC
    {
        public int Burbujas;
        public int Contador_Burbujas;

        public Mini_Burbuja_Secuencia_C(int Burbujas_ = 1)
        {
            Burbujas = Burbujas_;
        }

        /// <summary>
        /// All bubbles are created in the first frame, then the actor removes itself; zero or a
        /// negative count creates none.
        /// </summary>
        public override void NuevoFotograma()
        {
            if (Burbujas == 0)
            {
                Destruir();
            }
            else
            {
                while (Contador_Burbujas < Burbujas)
                {
                    // Example for 3 bubbles: X at 147, 192 and 237, all at Y 190, travelling 40,
                    // 80 and 120 units before popping.
                    new Mini_Burbuja_C(147 + 45 * Contador_Burbujas, 190, true, true, 40 + 40 * Contador_Burbujas);
                    Contador_Burbujas++;
                }
                Destruir();
            }
        }
    }
    
    //Sprite Burbuja
    public class Mini_Burbuja_C : ActualizableC
    {
        public bool Sonido_Explotar;
        public bool Estrellas;

        public int Distancia;
        /// <summary>
        /// 0 to 3 picks a diagonal: 0 is +X with Y decreasing, 1 is +X and +Y, 2 is -X with +Y, 3
        /// is -X with Y decreasing.
        /// </summary>
        public int Direccion;
        public bool Destino_Alcanzado;
        public float Velocidad;

        /// <summary>
        /// Adds the per-axis step each frame, so Distancia is measured along each axis, not along
        /// the diagonal.
        /// </summary>
        public float Contador_Distancia;

        public float Vel_x_Tiempo;
        
        public Mini_Burbuja_C(int X_ = 0, int Y_ = 0, bool Sonido_Explotar_ = true, bool Estrellas_ = true, int Distancia_ = 10)
        {
            //Propiedades del sprite
            Sprite = MotorD.SpritesDefinidos["burbuja"].CrearSprite(null, null, true);
            Sprite.X = X_;
            Sprite.Y = Y_;
            Sprite.Ancho = 44;
            Sprite.Alto = 44;

            Sonido_Explotar = Sonido_Explotar_;
            Estrellas = Estrellas_;
            Distancia = Distancia_;
            Direccion = MotorD.Rnd.Next(0, 4);
            Velocidad = 200;
        }

        /// <summary>
        /// Two stages: travel diagonally until Distancia is covered, then grow and pop.
        /// </summary>
        public override void NuevoFotograma()
        {
            if (!Destino_Alcanzado)
            {
                Vel_x_Tiempo = Velocidad * MotorD.Tiempo;
                if (Direccion == 0)
                {
                    Sprite.Y -= Vel_x_Tiempo;
                    Sprite.X += Vel_x_Tiempo;
                }
                else if (Direccion == 1)
                {
                    Sprite.Y += Vel_x_Tiempo;
                    Sprite.X += Vel_x_Tiempo;
                }
                else if (Direccion == 2)
                {
                    Sprite.Y += Vel_x_Tiempo;
                    Sprite.X -= Vel_x_Tiempo;
                }
                else if (Direccion == 3)
                {
                    Sprite.Y -= Vel_x_Tiempo;
                    Sprite.X -= Vel_x_Tiempo;
                }

                Contador_Distancia += Vel_x_Tiempo;
                if (Contador_Distancia >= Distancia)
                {
                    Destino_Alcanzado = true;
                }
            }
            else
            {
                // Width and height grow by 400 while X and Y shift back by 200, half the growth,
                // so the bubble swells around its centre.
                Sprite.Ancho += 400 * MotorD.Tiempo;
                Sprite.Alto += 400 * MotorD.Tiempo;
                Sprite.X -= 200 * MotorD.Tiempo;
                Sprite.Y -= 200 * MotorD.Tiempo;

                // From 44 to over 100 takes about 56 / 400 = 0.14 time units.
                if (Sprite.Alto > 100)
                {
                    if (Sonido_Explotar)
                    {
                        MotorD.Audio.ReproducirEfecto("pop_mini.wav");
                    }

                    if (Estrellas)
                    {
                        // Position is rounded because Estrella_Saltarina_C takes whole-number
                        // coordinates.
                        int X = (int)Math.Round(Sprite.X);
                        int Y = (int)Math.Round(Sprite.Y);
                        new Estrella_Saltarina_C(X, Y);
                        new Estrella_Saltarina_C(X, Y);
                        new Estrella_Saltarina_C(X, Y);
                        new Estrella_Saltarina_C(X, Y);
                        new Estrella_Saltarina_C(X, Y);
                        new Estrella_Saltarina_C(X, Y);
                    }

                    Destruir();
                }
            }            
        }
    }

    //Sprite Burbuja
    public class Burbuja_C : ActualizableC
    {
        public bool Sonido_Explotar;

        /// <summary>
        /// -1 is the marker for a random position: X from 700 to 775, Y from 12 to 87.
        /// </summary>
        public Burbuja_C(int X_ = -1, int Y_ = -1, bool Sonido_Explotar_ = true)
        {
            Sprite = MotorD.SpritesDefinidos["burbuja"].CrearSprite(null, null, true);

            if (X_ == -1)
            {
                Sprite.X = 700 + MotorD.Rnd.Next(0, 76);
            }
            else
            {
                Sprite.X = X_;
            }

            if (Y_ == -1)
            {
                Sprite.Y = 12 + MotorD.Rnd.Next(0, 76);
            }
            else
            {
                Sprite.Y = Y_;
            }

            Sonido_Explotar = Sonido_Explotar_;

            //Propiedades del sprite
            Sprite.Ancho = 25;
            Sprite.Alto = 25;
        }

        public override void NuevoFotograma()
        {
            // Grows around its centre as Mini_Burbuja_C does after travel; from 25 to over 100
            // takes about 0.19 time units before it pops.
            Sprite.Ancho += 400 * MotorD.Tiempo;
            Sprite.Alto += 400 * MotorD.Tiempo;
            Sprite.X -= 200 * MotorD.Tiempo;
            Sprite.Y -= 200 * MotorD.Tiempo;

            if (Sprite.Alto > 100)
            {
                if (Sonido_Explotar)
                {
                    MotorD.Audio.ReproducirEfecto("pop_1.wav");
                }

                Destruir();
            }
        }
    }

    public class Bonus_Mensaje_C : ActualizableC
    {
        private float Velocidad_Oscilacion;
        private float Cambio_de_Oscilacion;
        private float Contador_de_Oscilacion;

        /// <summary>
        /// Valor completes the sprite key "bonus_x" + Valor, so each value used needs a matching
        /// definition.
        /// </summary>
        public Bonus_Mensaje_C(int X_ = 700, int Y_ = 245, int Valor = 0)
        {
            Sprite = MotorD.SpritesDefinidos["bonus_x" + Valor.ToString()].CrearSprite(null, null, true);
            Sprite.X = X_;
            Sprite.Y = Y_;

            Cambio_de_Oscilacion = 0.5f;
            Velocidad_Oscilacion = 100;
        }

        public override void NuevoFotograma()
        {
            Sprite.X -= 400 * MotorD.Tiempo;
            // Vertical speed flips sign every 0.5 time units, making the message bob about 50
            // units up and down while it slides left.
            Sprite.Y += Velocidad_Oscilacion * MotorD.Tiempo;

            Contador_de_Oscilacion += MotorD.Tiempo;
            if (Contador_de_Oscilacion >= Cambio_de_Oscilacion)
            {
                Contador_de_Oscilacion = 0;
                Velocidad_Oscilacion = -Velocidad_Oscilacion;
            }
            
            // From the default X 700, passing -470 takes 1170 / 400, about 2.9 time units.
            if (Sprite.X < -470)
            {
                Destruir();
            }
        }
    }

    public class OH_OH_C : ActualizableC
    {
        public bool Sonido_lanzado;
        public float Contador_Global;
        public float Tiempo_Oscilacion;
        public float Contador_Oscilacion;
        public float Grados_Oscilacion;

        /// <summary>
        /// Starts as a 30 by 10 sprite and grows to full size in place.
        /// </summary>
        public OH_OH_C(int X_ = 545, int Y_ = 80)
        {
            Sprite = MotorD.SpritesDefinidos["oh_oh"].CrearSprite(null, null, true);
            Sprite.X = X_;
            Sprite.Y = Y_;
            Sprite.Ancho = 30;
            Sprite.Alto = 10;

            //Oscilacion
            Grados_Oscilacion = -140;
            Tiempo_Oscilacion = 0.35f;
        }

        public override void NuevoFotograma()
        {
            Contador_Global += MotorD.Tiempo;            

            // The flag limits the sound to the first frame.
            if (!Sonido_lanzado)
            {
                MotorD.Audio.ReproducirEfecto("oh_oh.wav");
                Sonido_lanzado = true;
            }

            //Tamaño
            if (Sprite.Alto < 70)
            {
                // Width and height grow at 3:1 while X and Y shift by half those rates, keeping
                // the centre fixed; reaching height 70 takes about 60 / 70 = 0.86 time units and
                // may overshoot by one frame.
                Sprite.Ancho += 210 * MotorD.Tiempo;
                Sprite.Alto += 70 * MotorD.Tiempo;
                Sprite.X -= 105 * MotorD.Tiempo;
                Sprite.Y -= 35 * MotorD.Tiempo;
            }

            //Oscilacion
            Contador_Oscilacion += MotorD.Tiempo;
            if (Contador_Oscilacion >= Tiempo_Oscilacion)
            {
                Contador_Oscilacion = 0;
                Grados_Oscilacion = -Grados_Oscilacion;
            }

            // During the first 0.35 the half rate turns the sprite only 24.5 degrees, so later
            // legs of 49 degrees swing it evenly between -24.5 and +24.5.
            if (Contador_Global < Tiempo_Oscilacion)
            {
                Sprite.RotacionGrados += (Grados_Oscilacion / 2) * MotorD.Tiempo;
            }
            else
            {
                Sprite.RotacionGrados += Grados_Oscilacion * MotorD.Tiempo;
            }
            

            //Salida            
            if (Contador_Global > 2)
            {
                // After 2 time units the sprite slides left at 700 and is removed once its right
                // edge is past -170.
                Sprite.X -= 700 * MotorD.Tiempo;
                if (Sprite.X + Sprite.Ancho < -170)
                {
                    Destruir();
                }
            }
        }
    }

    //Actualizable Logo Inicial
    public class Logo_Inicial_C : ActualizableC
    {
        /// <summary>
        /// 0 fades in, 1 holds, any other value fades out.
        /// </summary>
        private int Fase;
        private float Contador;
        private float Alpha;

        public Logo_Inicial_C()
        {
            //Sprite
            Sprite = MotorD.SpritesDefinidos["logo_nebula"].CrearSprite(null, null, true);


            Fase = 0;
            Contador = 0;
            Alpha = 0;
        }

        public override void NuevoFotograma()
        {
            if (Fase == 0)
            {
                // Alpha runs 0 to 100 at 75 per time unit, about 1.33 to fade fully in and the
                // same to fade out.
                Alpha += 75 * MotorD.Tiempo;
                if (Alpha > 100)
                {
                    // Clamping makes the exact comparison with 100 below reachable; without it the
                    // float could step past 100 and never equal it.
                    Alpha = 100;
                }

                Sprite.Alpha = Alpha;
                if (Alpha == 100)
                {
                    Fase = 1;
                }
            }
            else if (Fase == 1)
            {
                Contador += MotorD.Tiempo;
                // Holds full opacity for 0.3 time units.
                if (Contador >= 0.3)
                {
                    Fase = 2;
                }
            }
            else
            {
                Alpha -= 75 * MotorD.Tiempo;
                if (Alpha < 0)
                {
                    Alpha = 0;
                }

                Sprite.Alpha = Alpha;
                if (Alpha == 0)
                {
                    // Once fully faded, the logo hands over to "Escena_Comienzo".
                    Funciones.Escena_Cambiar("Escena_Comienzo", true, true);
                }
            }            
        }
    }
}

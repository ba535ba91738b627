/*
 * Behaviour that slides its sprite along X toward X_Stop, then bounces it three times beyond that
 * point before finishing. Ejecutar moves the sprite until it reaches or passes X_Stop, snaps it
 * there and then steps through bounce phases 1 to 3. Rebotar drives one out-and-back swing per
 * phase, and Antes makes every comparison follow the travel direction. Each bounce is half the
 * height of the one before and slower: 1000, then 800, then 600.
 */
using EngineD;
using static EngineD.MotorD;
using static EngineD.MotorD.ComportamientosD;



namespace GameV
{
    public class Mover_X_Rebote_C : ComportamientoC
    {
        private float Velocidad;
        private float X_Stop;
        private float Rebote;
        private int Rebote_Num;
        private float Rebote_1_Vel;
        private float Rebote_2_Vel;
        private float Rebote_3_Vel;
        private bool Rebote_Aumentando;
        private float Rebote_2;
        private float Rebote_3;
        private bool Rebote_1_Sonido_Activado;
        private bool Rebote_2_Sonido_Activado;

        public Mover_X_Rebote_C(float Velocidad_ = 760, float X_Stop_ = -1, float Rebote_ = 150)
            : base()
        {
            Rebote_Num = 0;
            Rebote_1_Vel = 1000;
            Rebote_2_Vel = 800;
            Rebote_3_Vel = 600;
            Rebote_Aumentando = true;
            Rebote_1_Sonido_Activado = false;
            Rebote_2_Sonido_Activado = false;

            Velocidad = Velocidad_;
            X_Stop = X_Stop_;
            Rebote = Rebote_;

            // For leftward travel the bounce speeds and height are negated, so bounces still carry
            // on past X_Stop in the travel direction. A height of -1 is left unchanged because it
            // means no bounce.
            if (Velocidad < 0)
            {
                Rebote_1_Vel = -Rebote_1_Vel;
                Rebote_2_Vel = -Rebote_2_Vel;
                Rebote_3_Vel = -Rebote_3_Vel;
                if (Rebote != -1)
                {
                    Rebote = -Rebote;
                }
            }
        }

        /// <summary>
        /// Plays its sound at most once per instance, guarded by its flag.
        /// </summary>
        public void Rebote_Sonido_1()
        {
            if (!Rebote_1_Sonido_Activado)
            {
                Audio.ReproducirEfecto("rebote_1.wav");
                Rebote_1_Sonido_Activado = true;
            }
        }

        public void Rebote_Sonido_2()
        {
            if (!Rebote_2_Sonido_Activado)
            {
                Audio.ReproducirEfecto("rebote_2_mini.wav");
                Rebote_2_Sonido_Activado = true;
            }
        }

        //Segun el sentido del movimiento, indica si Posicion aun no alcanza Limite
        private bool Antes(float Posicion, float Limite)
        {
            if (Velocidad > 0)
            {
                return Posicion < Limite;
            }
            return Posicion > Limite;
        }

        //Devuelve true cuando el sprite ha vuelto a X_Stop
        private bool Rebotar(float Altura, float Vel_Rebote)
        {
            // The outward half moves away from X_Stop until X_Stop plus Altura, then snaps there
            // and turns back. The return half comes back until the sprite is no longer beyond
            // X_Stop, then snaps to it and reports the phase as done.
            if (Rebote_Aumentando)
            {
                if (Antes(Sprite.X, X_Stop + Altura))
                {
                    Sprite.X += Vel_Rebote * Tiempo;
                }
                else
                {
                    Sprite.X = X_Stop + Altura;
                    Rebote_Aumentando = false;
                }
            }
            else if (Antes(X_Stop, Sprite.X))
            {
                Sprite.X -= Vel_Rebote * Tiempo;
            }
            else
            {
                Sprite.X = X_Stop;
                return true;
            }
            return false;
        }

        public override void Ejecutar()
        {
            // Returns here when the speed is zero or NaN, since no movement could reach X_Stop.
            if (!(Velocidad > 0) && !(Velocidad < 0))
            {
                return;
            }

            // An X_Stop of -1 means no stop: the sprite keeps moving and this never finishes on
            // its own.
            if (X_Stop == -1)
            {
                Sprite.X += Velocidad * Tiempo;
                return;
            }

            if (Antes(Sprite.X, X_Stop) && Rebote_Num == 0)
            {
                Sprite.X += Velocidad * Tiempo;
            }

            if (!Antes(Sprite.X, X_Stop) || Rebote_Num != 0)
            {
                if (Rebote_Num == 0)
                {
                    // Snapping to X_Stop drops any overshoot from the last frame before bouncing
                    // starts.
                    Sprite.X = X_Stop;
                    Rebote_Num = 1;
                }

                // A bounce height of -1 finishes right at X_Stop.
                if (Rebote == -1)
                {
                    Terminar();
                }
                else if (Rebote_Num == 1)
                {
                    Rebote_Sonido_1();
                    if (Rebotar(Rebote, Rebote_1_Vel))
                    {
                        // Example: Rebote 150 with X_Stop 400 and a positive speed swings out to
                        // 550, then 475 (Rebote_2 75), then 437.5 (Rebote_3 37.5), returning to
                        // 400 each time.
                        Rebote_2 = Rebote / 2;
                        // This is reset so the next phase starts with its outward half.
                        Rebote_Aumentando = true;
                        Rebote_Num = 2;
                    }
                }
                else if (Rebote_Num == 2)
                {
                    if (Rebotar(Rebote_2, Rebote_2_Vel))
                    {
                        Rebote_3 = Rebote_2 / 2;
                        Rebote_Aumentando = true;
                        Rebote_Num = 3;
                    }
                }
                else if (Rebote_Num == 3)
                {
                    if (Rebotar(Rebote_3, Rebote_3_Vel))
                    {
                        Terminar();
                    }
                }
            }
        }

        public override void Iniciado()
        {

        }

        public override void Terminado()
        {

        }


    }
}

/*
 * Countdown behaviour that drains Variables.Time by each frame's Tiempo and refreshes the time
 * display once per whole second crossed. The threshold is static and shared with Sumar_Tiempo, so
 * added bonus time moves Time and the threshold together.
 */
using System;
using EngineD;
using static EngineD.MotorD;
using static EngineD.MotorD.ComportamientosD;



namespace GameV
{
    public class Cuenta_Regresiva_C : ComportamientoC
    {
        /// <summary>
        /// This is the next value at or below which the display refreshes; it drops by one per
        /// refresh, at most once per frame.
        /// </summary>
        public static float Contador_Tiempo;
        public static bool Aviso_Tiempo;

        public Cuenta_Regresiva_C()
            : base()
        {
            
        }

        public override void Ejecutar()
        {
            Variables.Time -= Tiempo;
            if (Variables.Time <= Contador_Tiempo)
            {
                Contador_Tiempo--;

                Funciones.Tiempo_Calcular();
                

                if (Variables.Time <= 0)
                {
                    Terminar();
                }

                // This fires when the threshold reaches 9. Aviso_Tiempo lets the warning appear
                // only once, and nothing here resets it.
                if (Contador_Tiempo == 9 && !Aviso_Tiempo)
                {
                    new OH_OH_C(545, 80);
                    Aviso_Tiempo = true;
                }

            }

        }

        public override void Iniciado()
        {
            // Example: a Time of 100 sets the threshold to 99, and the immediate Ejecutar call
            // starts draining in the same frame.
            Contador_Tiempo = Variables.Time - 1;

            this.Ejecutar();
        }
        public override void Terminado()
        {
            
        }

        public static void Sumar_Tiempo(int Segundos = 1)
        {
            // Half the seconds are added, rounded up: 3 gives 2, 1 gives 1, and 0 gives 0 with no
            // bonus popup.
            float Segundos_Sumados = (float ) Math.Ceiling((double)Segundos / 2);
            if (Segundos_Sumados > 0)
            {
                new Bonus_Num_C((int)Math.Round(Segundos_Sumados), false);
            }

            Variables.Time += Segundos_Sumados;
            Contador_Tiempo += Segundos_Sumados;
            
            Funciones.Tiempo_Calcular();
        }

    }
}

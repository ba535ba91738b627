/*
 * Swings its sprite by time rather than by angle. Grados is a turning rate in degrees per unit of
 * Tiempo whose sign flips every Tiempo_Osc, and the first interval runs at half rate, so the swing
 * centres on the starting angle. With the defaults -140 and 0.35, the first interval turns about
 * -24.5°, each later one 49°, giving roughly ±24.5° about the start.
 */
using static EngineD.MotorD;
using static EngineD.MotorD.ComportamientosD;
using static EngineD.MotorD.ActualizablesD;


namespace GameV
{
    public class Oscilacion_3_C : ComportamientoC
    {
        private float Tiempo_Oscilacion;
        private float Contador_Oscilacion;

        private float Exceso_Oscilacion;

        private float Grados_Oscilacion;

        private bool Primera_Oscilacion;

        public Oscilacion_3_C(float Grados = -140, float Tiempo_Osc = 0.35f)
            : base()
        {
            Primera_Oscilacion = true;
            Grados_Oscilacion = Grados;
            Tiempo_Oscilacion = Tiempo_Osc;
        }

        public override void Ejecutar()
        {
            Contador_Oscilacion += EngineD.MotorD.Tiempo;

            if (Contador_Oscilacion >= Tiempo_Oscilacion)
            {
                // Exceso is the time past the boundary. It is applied once at the new sign and
                // then zeroed, while the counter restarts from zero rather than from the excess.
                Exceso_Oscilacion = Contador_Oscilacion - Tiempo_Oscilacion;
                Contador_Oscilacion = 0;
                Grados_Oscilacion = -Grados_Oscilacion;

                if (Primera_Oscilacion)
                {
                    Sprite.RotacionGrados += (((Grados_Oscilacion) / 2) * Exceso_Oscilacion);
                    Exceso_Oscilacion = 0;
                }
                else
                {
                    Sprite.RotacionGrados += ((Grados_Oscilacion) * Exceso_Oscilacion);
                    Exceso_Oscilacion = 0;
                }
                // From here on, every interval, including the rest of this call's step, uses the
                // full rate.
                Primera_Oscilacion = false;
            }

            if (Primera_Oscilacion)
            {
                Sprite.RotacionGrados += ((Grados_Oscilacion) / 2) * EngineD.MotorD.Tiempo;
            }
            else
            {
                Sprite.RotacionGrados += (Grados_Oscilacion) * EngineD.MotorD.Tiempo;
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

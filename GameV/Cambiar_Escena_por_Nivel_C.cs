/*
 * Picks a scene from the current level when started, mapping Variables.Nivel 0 through 5 to
 * "Escena_0" through "Escena_5" via Funciones.Escena_Cambiar.
 */
using static EngineD.MotorD;
using static EngineD.MotorD.ComportamientosD;
using static EngineD.MotorD.ActualizablesD;


namespace GameV
{
    public class Cambiar_Escena_por_Nivel_C : ComportamientoC
    {
        public Cambiar_Escena_por_Nivel_C()
            : base()
        {

        }

        public override void Ejecutar()
        {
        }

        public override void Iniciado()
        {
            // A level outside 0–5, negatives included, falls through every branch and this
            // behaviour requests no scene change; for example, Nivel 6 leaves the scene as it is.
            if (Variables.Nivel == 0)
            {
                Funciones.Escena_Cambiar("Escena_0");
            }
            else if (Variables.Nivel == 1)
            {
                Funciones.Escena_Cambiar("Escena_1");
            }
            else if (Variables.Nivel == 2)
            {
                Funciones.Escena_Cambiar("Escena_2");
            }
            else if (Variables.Nivel == 3)
            {
                Funciones.Escena_Cambiar("Escena_3");
            }
            else if (Variables.Nivel == 4)
            {
                Funciones.Escena_Cambiar("Escena_4");
            }
            else if (Variables.Nivel == 5)
            {
                Funciones.Escena_Cambiar("Escena_5");
            }
        }

        public override void Terminado()
        {
        }
    }
}

/*
 * Starts the tutorial. Iniciado resets the shared state, then Ejecutar creates the images once
 * after 0.1 of accumulated Tiempo and, at 0.5, launches page 1 through Tutorial_Next_C and ends.
 */
using static EngineD.MotorD;
using static EngineD.MotorD.ComportamientosD;
using static EngineD.MotorD.ActualizablesD;


namespace GameV
{
    public class Tutorial_Iniciar : ComportamientoC
    {
        public float Contador;
        public bool Imagenes_Creadas;

        public Tutorial_Iniciar()
            : base()
        {

        }

        public override void Ejecutar()
        {
            Contador += EngineD.MotorD.Tiempo;

            // The else-if keeps image creation and the page launch on separate calls, even when a
            // single step already passes 0.5.
            if (Contador >= 0.1 & !Imagenes_Creadas)
            {
                Tutorial_Variables.Tutorial_Crear_Imagenes();
                Imagenes_Creadas = true;
            }
            else if (Contador >= 0.5 & Imagenes_Creadas)
            {
                new Tutorial_Next_C(1);
                Terminar();
            }
        }

        public override void Iniciado()
        {
            Tutorial_Variables.Tutorial_Iniciar(); 
        }

        public override void Terminado()
        {
        }
    }
}

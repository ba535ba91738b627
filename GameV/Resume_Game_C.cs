/*
 * Behaviour that, on start, calls Funciones.Resume_Game and finishes in the same call; it has no
 * per-frame work.
 */
using EngineD;
using static EngineD.MotorD;
using static EngineD.MotorD.ComportamientosD;



namespace GameV
{
    public class Resume_Game_C : ComportamientoC
    {

        public Resume_Game_C()
            : base()
        {
            
        }

        public override void Ejecutar()
        {

        }

        public override void Iniciado()
        {
            Funciones.Resume_Game();
            Terminar();
        }
        public override void Terminado()
        {
            
        }


    }
}

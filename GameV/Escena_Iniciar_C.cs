/*
 * Behaviour that prepares a level. The level number is written to Variables.Nivel when the object
 * is built, but the time and bonus reach Funciones.Iniciar_Escena only when it starts.
 */
using EngineD;
using static EngineD.MotorD;
using static EngineD.MotorD.ComportamientosD;



namespace GameV
{
    public class Escena_Iniciar_C : ComportamientoC
    {
        private int Tiempo_Escena;
        private int Bonus_Escena;

        public Escena_Iniciar_C(int Num_Escena_ = 1, int Tiempo_Escena_ = 100, int Bonus_Escena_ = 4) : base()
        {
            // This is set in the constructor, so just building the object changes the level, even
            // before it runs.
            Variables.Nivel = Num_Escena_;
            Tiempo_Escena = Tiempo_Escena_;
            Bonus_Escena = Bonus_Escena_;
            
            
        }
        public override void Ejecutar()
        {

        }

        public override void Iniciado()
        {
            Funciones.Iniciar_Escena(Tiempo_Escena, Bonus_Escena);
            Terminar();
        }
        public override void Terminado()
        {
            
        }


    }
}

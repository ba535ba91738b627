/*
 * Behaviour that, on start, plays the push sound, spawns an Animal_C of the stored value and takes
 * from the bonus, then finishes.
 */
using EngineD;
using static EngineD.MotorD;
using static EngineD.MotorD.ComportamientosD;



namespace GameV
{
    public class Crear_Animal_C : ComportamientoC
    {
        private int Numero;

        public Crear_Animal_C(int Numero_):base()
        {
            Numero = Numero_;
        }

        public override void Ejecutar()
        {

        }

        public override void Iniciado()
        {
            // Nothing is spawned while the panel or the exit prompt is up, but the behaviour still
            // finishes, so each start yields at most one animal.
            if (!Variables.Panel_Activo && !Variables.Exit_Activo)
            {
                Funciones.Sonido_Push();
                new Animal_C(Numero);
                Funciones.Bonus_Restar();
            }
            Terminar();
        }
        public override void Terminado()
        {
            
        }


    }
}

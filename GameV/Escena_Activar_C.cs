/*
 * Behaviour that moves from the level panel into play in one call. It hides or removes the panel
 * sprites and starts the numbers, the animal timer and the bonus state. It also clears the music
 * and time sprites and plays a start sound.
 */
using EngineD;
using static EngineD.MotorD;
using static EngineD.MotorD.ComportamientosD;



namespace GameV
{
    public class Escena_Activar_C : ComportamientoC
    {

        public Escena_Activar_C()
            : base()
        {
            
        }

        public override void Ejecutar()
        {

        }

        public override void Iniciado()
        {
            Sprites["desactivado"][0].Visible = false;

            // Only index 0 is taken, so each name is expected to have at least one sprite.
            Sprites["Panel"][0].Destruir();
            Sprites["selector_CANCEL"][0].Destruir();
            
            Sprites["Record"][0].Visible = false;

            Funciones.num_1_num_2(true);
            // Animals are enabled through a timer of 0.1 rather than directly.
            new Timer_Activar_Animales_C(0.1f);
            Funciones.Bonus_Iniciar_Valor();
            Funciones.Bonus_Iniciar_Burbujas();
            Funciones.Musica_Destruir_Sprites();
            Funciones.Tiempo_Destruir_Sprites();
            Audio.ReproducirEfecto("yiha.wav");


            
            Terminar();
        }
        public override void Terminado()
        {
            
        }


    }
}

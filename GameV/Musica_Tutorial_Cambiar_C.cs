/*
 * Toggles tutorial music when started, using Tutorial_Variables.Musica_On as shared state. Turning
 * off hides the on icon, shows the off icon and stops the music; turning on does the reverse and
 * restarts the track. A press sound plays either way before it ends.
 */
using static EngineD.MotorD;
using static EngineD.MotorD.ComportamientosD;
using static EngineD.MotorD.ActualizablesD;
using Motor2D;


namespace GameV{
	public class Musica_Tutorial_Cambiar_C : ComportamientoC
	{
        public Musica_Tutorial_Cambiar_C()
            : base()
        {

        }


		public override void Ejecutar()
		{

		}
		
		public override void Iniciado()
		{
            if (Tutorial_Variables.Musica_On)
            {
                Tutorial_Variables.Musica_On = false;
                Sprites["tutorial_music_on"][0].Visible = false;
                Sprites["tutorial_music_off"][0].Visible = true;
                EngineD.MotorD.Audio.Detener_Musica();
            }
            else 
            {
                Tutorial_Variables.Musica_On = true;
                Sprites["tutorial_music_on"][0].Visible = true;
                Sprites["tutorial_music_off"][0].Visible = false;
                // Turning music back on restarts the same track that
                // Tutorial_Variables.Tutorial_Iniciar plays.
                EngineD.MotorD.Audio.ReproducirMusica("naked_nymphs.mp3");
            }
            Funciones.Sonido_Push();
            
            Terminar();
		}
		
		public override void Terminado()
		{
		}
	}
}

/*
 * Shows the end-of-game panel when started. It first tears down an open exit dialog, then marks
 * the panel active, shows the "desactivado" overlay and creates the panel and its OK selector.
 * Finally it compares Score with Record to pick a sound, possibly stores a new record, and shows
 * both values.
 */
using static EngineD.MotorD;
using static EngineD.MotorD.ComportamientosD;
using static EngineD.MotorD.ActualizablesD;


namespace GameV
{
    public class Panel_Final_Sacar_C : ComportamientoC
    {
        public Panel_Final_Sacar_C()
            : base()
        {

        }

        public override void Ejecutar()
        {
        }

        public override void Iniciado()
        {
            // The overlay is hidden here and shown again just below, so it ends up visible either
            // way.
            if (Variables.Exit_Activo)
            {
                Sprites["desactivado"][0].Visible = false;
                Sprites["exit"][0].Destruir();
                Sprites["selector_EXIT"][0].Destruir();
                Sprites["selector_RESUME"][0].Destruir();
                Variables.Exit_Activo = false;
            }
            Variables.Panel_Activo = true;
            Sprites["desactivado"][0].Visible = true;
            SpritesDefinidos["panel_final"].CrearSprite();
            SpritesDefinidos["selector_OK"].CrearSprite();
            // Only a strictly higher score counts; a tie plays "elefante.wav" and keeps the stored
            // record unchanged.
            if (Variables.Score > Variables.Record)
            {
                Audio.ReproducirEfecto("winner.wav");
                Variables.Record = Variables.Score;
                Funciones.Record_Guardar();
                new New_Record_C();
                
            }
            else
            {
                Audio.ReproducirEfecto("elefante.wav");
            }
            Funciones.Record_Sacar();
            Funciones.Panel_Score_Sacar();
            
        }

        public override void Terminado()
        {
        }
    }
}

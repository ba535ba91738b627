/*
 * Updatable that slides a tutorial page left, with the loading sprite moving alongside on page 1,
 * until X -170. On arrival it shows the music toggle the first time, marks a page active and
 * queues creation of the next page, once per page up to 11. It then hands the visibility changes
 * to a Tutorial_Ocultador_C.
 */
using EngineD;
using static EngineD.MotorD;
using static EngineD.MotorD.ActualizablesD;



namespace GameV
{
    public class Tutorial_Next_C : ActualizableC
    {
        public int Numero_Pagina;

        public Tutorial_Next_C(int Numero_Pagina_ = 1)
            : base()
        {
            Numero_Pagina = Numero_Pagina_;
            Sprite = Sprites["tutorial_" + Numero_Pagina.ToString()][0];
        }

        public override void NuevoFotograma()
        {
            Sprite.X -= 1600 * Tiempo;

            if (Numero_Pagina == 1)
            {
                Sprites["loading"][0].X -= 1600 * Tiempo;

            }

            if (Sprite.X <= -170)
            {

                if (!Tutorial_Variables.Musica_Mostrada)
                {
                    Sprites["tutorial_music_on"][0].Visible = true;
                    Tutorial_Variables.Musica_Mostrada = true;
                }
                // The page is clamped to -170 so the overshoot from the last frame is dropped.
                Sprite.X = -170;

                Tutorial_Variables.Pagina_Activa = true;
                Sprite = null;

                // Creacion records which pages have already queued their successor, so paging
                // forward again does not create page n+1 twice.
                if (Numero_Pagina < 11 && !Tutorial_Variables.Creacion[Numero_Pagina])
                {
                    new Tutorial_Crear_Pag_C(Numero_Pagina + 1);
                    Tutorial_Variables.Creacion[Numero_Pagina] = true;
                }

                new Tutorial_Ocultador_C(Numero_Pagina);
                Destruir();
            }

        }
    }
}

/*
 * Updatable that creates the sprite for a tutorial page one frame after it is built. It keeps
 * Tutorial_Variables.Bloqueo true until then, so Tutorial_Ocultador_C waits for the page to exist.
 */
using EngineD;
using static EngineD.MotorD;
using static EngineD.MotorD.ActualizablesD;



namespace GameV
{
    public class Tutorial_Crear_Pag_C : ActualizableC
    {
        public int Numero_Pagina;
        public bool Espera;

        public Tutorial_Crear_Pag_C(int Numero_Pagina_ = 2)
            : base()
        {
            Espera = true;
            Numero_Pagina = Numero_Pagina_;
            Tutorial_Variables.Bloqueo = true;
        }

        public override void NuevoFotograma()
        {
            if (!Espera)
            {
                SpritesDefinidos["tutorial_" + Numero_Pagina.ToString()].CrearSprite();
                Tutorial_Variables.Bloqueo = false;
                Destruir();
            }

            // On the first frame only Espera is cleared, so creation happens on the second frame.
            Espera = false;

        }
    }
}

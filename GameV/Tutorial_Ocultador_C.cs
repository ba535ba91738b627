/*
 * Updatable that waits until Tutorial_Variables.Bloqueo is cleared, meaning any pending page
 * creation is done. It then hides page n-2, shows page n+1 and destroys itself.
 */
using EngineD;
using static EngineD.MotorD;
using static EngineD.MotorD.ActualizablesD;



namespace GameV
{
    public class Tutorial_Ocultador_C : ActualizableC
    {
        public int Numero_Pagina;

        public Tutorial_Ocultador_C(int Numero_Pagina_ = 2)
            : base()
        {
            Numero_Pagina = Numero_Pagina_;
        }

        public override void NuevoFotograma()
        {
            if (!Tutorial_Variables.Bloqueo)
            {
                // Example: for page 5 it hides tutorial_3 and shows tutorial_6; page 11 shows
                // nothing new.
                if (Numero_Pagina > 3)
                {
                    Sprites["tutorial_" + (Numero_Pagina - 2).ToString()][0].Visible = false;
                }

                if (Numero_Pagina < 11)
                {
                    Sprites["tutorial_" + (Numero_Pagina + 1).ToString()][0].Visible = true;
                }

                Destruir();
            }

        }

    }
}

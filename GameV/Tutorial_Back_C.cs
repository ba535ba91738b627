/*
 * Updatable that slides a tutorial page right at 1600 times Tiempo until X 1194. It then marks a
 * page active, lowers the current page number and undoes the visibility changes that
 * Tutorial_Ocultador_C made when paging forward.
 */
using EngineD;
using static EngineD.MotorD;
using static EngineD.MotorD.ActualizablesD;



namespace GameV
{
    public class Tutorial_Back_C : ActualizableC
    {
        public int Numero_Pagina;

        public Tutorial_Back_C(int Numero_Pagina_ = 1)
            : base()
        {
            Numero_Pagina = Numero_Pagina_;
            Sprite = Sprites["tutorial_" + Numero_Pagina.ToString()][0];
        }

        public override void NuevoFotograma()
        {
            Sprite.X += 1600 * Tiempo;
            

            if (Sprite.X >= 1170 + 24)
            {
                Sprite.X = 1170 + 24;

                Tutorial_Variables.Pagina_Activa = true;
                Sprite = null;
                Tutorial_Variables.Pagina_Actual--;

                // Example: going back from page 5 shows tutorial_3 again and hides tutorial_6.
                // Page 3 and below show nothing, and page 11 hides nothing.
                if (Numero_Pagina > 3)
                {
                    Sprites["tutorial_" + (Numero_Pagina - 2).ToString()][0].Visible = true;
                }

                if (Numero_Pagina < 11)
                {
                    Sprites["tutorial_" + (Numero_Pagina + 1).ToString()][0].Visible = false;
                }

                Destruir();
            }

        }
    }
}

/*
 * Selects the operator sign when started. It stores Valor in Variables.Signo, plays a press sound
 * and shows one of the four sign sprites. All of this is skipped while the panel or the exit
 * dialog is active.
 */
using static EngineD.MotorD;
using static EngineD.MotorD.ComportamientosD;
using static EngineD.MotorD.ActualizablesD;
using System;


namespace GameV
{
	public class Cambiar_Signo_Operador_C : ComportamientoC
	{
        /// <summary>
        /// Operator code: 1 shows signo_mas, 2 signo_menos, 3 signo_mult and 4 signo_div.
        /// </summary>
        private Int32 Valor;

        public Cambiar_Signo_Operador_C(int Valor_ = 1)
			: base()
		{
			Valor = Valor_;
        }
        public override void Ejecutar()
		{

		}
		
		public override void Iniciado()
        {
            if (!Variables.Panel_Activo && !Variables.Exit_Activo)
            {
                EngineD.MotorD.Audio.ReproducirEfecto("push.wav");
                Variables.Signo = Valor;
                // A value outside 1–4 is still written to Variables.Signo but leaves the
                // visibility of every sign sprite unchanged.
                if (Valor == 1)
                {
                    Sprites["signo_mas"][0].Visible = true;
                    Sprites["signo_menos"][0].Visible = false;
                    Sprites["signo_mult"][0].Visible = false;
                    Sprites["signo_div"][0].Visible = false;
                }
                else if (Valor == 2)
                {
                    Sprites["signo_mas"][0].Visible = false;
                    Sprites["signo_menos"][0].Visible = true;
                    Sprites["signo_mult"][0].Visible = false;
                    Sprites["signo_div"][0].Visible = false;
                }
                else if (Valor == 3)
                {
                    Sprites["signo_mas"][0].Visible = false;
                    Sprites["signo_menos"][0].Visible = false;
                    Sprites["signo_mult"][0].Visible = true;
                    Sprites["signo_div"][0].Visible = false;
                }
                else if (Valor == 4)
                {
                    Sprites["signo_mas"][0].Visible = false;
                    Sprites["signo_menos"][0].Visible = false;
                    Sprites["signo_mult"][0].Visible = false;
                    Sprites["signo_div"][0].Visible = true;
                }
            }
            // Terminar sits outside the guard, so a press blocked by an open panel or exit dialog
            // still ends the behaviour.
            Terminar();
        }

        public override void Terminado()
		{
		}
	}
}

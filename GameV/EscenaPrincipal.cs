/*
 * Defines the main scene: it imports the scene named Escena_Principal when built and reports a
 * 1024 by 768 game size, while its touch, frame and import callbacks do nothing.
 */
using static EngineD.MotorD;

namespace GameV
{
    public class EscenaPrincipal : EscenaC
    {
        public override void ConstruirEscena()
        {
            Importar("Escena_Principal",false);
        }

        public override void DestruirEscena()
        {
        }

        /// <summary>
        /// The size reaches the caller by writing into its variables through the ref parameters
        /// rather than by a return value.
        /// </summary>
        public override void ConstruirJuego(ref int AnchoJuego, ref int AltoJuego)
        {
            AnchoJuego = 1024;
            AltoJuego = 768;
        }

        public override void ToqueEmpieza(float X, float Y, int ID)
        {
        }

        public override void EscenaImportada()
        {
        }


        public override void NuevoFotograma()
        {
        }


        public override void ToqueMueve(float X, float Y, int ID)
        {
        }

        public override void ToqueTermina(float X, float Y, int ID)
        {
        }
    }
}

/*
 * Shrinks every sprite in every list of Sprites on each Ejecutar call, reducing width and height
 * by 6·Tiempo and clamping at zero. It never ends itself.
 */
using EngineD;
using static EngineD.MotorD;
using static EngineD.MotorD.ComportamientosD;
using static EngineD.MotorD.ActualizablesD;


namespace GameV
{
    public class ReduceSpritesC : ComportamientoC
    {
        public ReduceSpritesC()
            : base()
        {

        }

        public override void Ejecutar()
        {
            foreach (ListaSpritesC Lista in Sprites.Values)
            {
                foreach (SpriteC Imagen_S in Lista)
                {
                    // Example: Ancho 100 with Tiempo 0.5 becomes 97, and a size of 2 becomes 0
                    // rather than -1.
                    Imagen_S.Ancho = System.Math.Max(0, Imagen_S.Ancho - 6 * Tiempo);
                    Imagen_S.Alto = System.Math.Max(0, Imagen_S.Alto - 6 * Tiempo);
                }
            }
        }

        public override void Iniciado()
        {
        }

        public override void Terminado()
        {
        }
    }
}

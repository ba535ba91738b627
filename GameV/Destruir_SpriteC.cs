/*
 * Behaviour that, on start, destroys the sprite it is attached to. Ejecutar and Terminado do
 * nothing.
 */
using EngineD;
using static EngineD.MotorD;
using static EngineD.MotorD.ComportamientosD;



namespace GameV
{
    public class Destruir_SpriteC : ComportamientoC
    {

        public Destruir_SpriteC()
            : base()
        {
            
        }

        public override void Ejecutar()
        {

        }

        public override void Iniciado()
        {
            Sprite.Destruir();
        }
        public override void Terminado()
        {
            
        }


    }
}

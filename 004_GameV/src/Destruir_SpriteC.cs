using EngineD;
using EngineD.MotorD;
using EngineD.MotorD.ComportamientosD;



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

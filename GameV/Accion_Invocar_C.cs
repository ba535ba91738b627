/*
 * Behaviour that, on start, runs an action number on another sprite, looked up by name in the
 * Sprites table, rather than on its own sprite.
 */
using EngineD;
using static EngineD.MotorD;
using static EngineD.MotorD.ComportamientosD;



namespace GameV
{
    public class Accion_Invocar_C : ComportamientoC
    {
        private string Sprite_Invocado;
        private int Accion_Invocada;

        public Accion_Invocar_C(string Sprite_Invocado_, int Accion_Invocada_ = 1)
            : base()
        {
            Sprite_Invocado = Sprite_Invocado_;
            Accion_Invocada = Accion_Invocada_;
        }

        public override void Ejecutar()
        {

        }

        public override void Iniciado()
        {
            // Only the first sprite listed under that name is used, so the name is expected to
            // have at least one entry.
            Sprites[Sprite_Invocado][0].Accion(Accion_Invocada);
        }
        public override void Terminado()
        {
            
        }


    }
}

/*
 * Keeps its sprite centred on the current touch point, copying ToqueX and ToqueY into XCentro and
 * YCentro on every Ejecutar call. It never ends itself.
 */
using static EngineD.MotorD;
using static EngineD.MotorD.ComportamientosD;
using static EngineD.MotorD.ActualizablesD;


namespace GameV
{
    public class TocableMueveC : ComportamientoC
    {
        public TocableMueveC()
            : base()
        {

        }

        public override void Iniciado()
        {
        }

        public override void Ejecutar()
        {
            Sprite.XCentro = EngineD.MotorD.ToqueX;
            Sprite.YCentro = EngineD.MotorD.ToqueY;
        }

        public override void Terminado()
        {
        }
    }
}

using EngineD;
using EngineD.MotorD;
using EngineD.MotorD.ActualizablesD;
using EngineD.MotorD.EncapsuladosD;
using Motor2D;

namespace GameV
{
    public class EncapsuladoTestC : EncapsuladoC
    {
        //ParametroEncapsulado
        public EncapsuladoTestC(float ParametroEncapsulado)
        {
            
        }
    }
}

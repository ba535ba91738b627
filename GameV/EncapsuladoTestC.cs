/*
 * Defines an EncapsuladoC subclass whose constructor takes a float and ignores it, adding no
 * behavior of its own.
 */
using EngineD;
using static EngineD.MotorD;
using static EngineD.MotorD.ActualizablesD;
using static EngineD.MotorD.EncapsuladosD;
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

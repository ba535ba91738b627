/*
 * Two plain enums whose members take default values 0, 1, 2 in declared order.
 */
namespace Motor2D
{
    public enum OrdenDibujado {
        AgrupadoPorTexturas, 
        OrdenadoPorZ,
        ComoSeDibuje

    }
    public enum OrdenRenderizado {
         Primero, Segundo
    }
}

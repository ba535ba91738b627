/*
 * Names five action identifiers with explicit integer values zero through four.
 */
using Motor2D;
namespace GameV
{
	public enum AccionesE
	{
		Accion = 0,
		Btn_Start_Salir_Pantalla = 1,
		Btn_Niveles_Sacar = 2,
		Btn_Niveles_Salir_Cambiar_Escena = 3,
		Time_Cuenta_Regresiva = 4
	}
}

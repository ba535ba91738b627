/*
 * Creates the six level selector sprites, Selector_0 through Selector_5, from their definitions
 * when started. It then keeps running with nothing to do each call.
 */
using static EngineD.MotorD;
using static EngineD.MotorD.ComportamientosD;
using static EngineD.MotorD.ActualizablesD;


namespace GameV
{
    public class Selectores_Nivel_Sacar_C : ComportamientoC
    {
        public Selectores_Nivel_Sacar_C()
            : base()
        {

        }

        public override void Ejecutar()
        {
        }

        public override void Iniciado()
        {
            // These numbers match the levels 0–5 that Cambiar_Escena_por_Nivel_C maps to scenes.
            SpritesDefinidos["Selector_0"].CrearSprite(); 
            SpritesDefinidos["Selector_1"].CrearSprite();
            SpritesDefinidos["Selector_2"].CrearSprite(); 
            SpritesDefinidos["Selector_3"].CrearSprite(); 
            SpritesDefinidos["Selector_4"].CrearSprite(); 
            SpritesDefinidos["Selector_5"].CrearSprite();
        }

        public override void Terminado()
        {
        }
    }
}

/*
 * Requests a scene change when started. Iniciado does not switch scenes itself: it writes the
 * target name and both cleanup flags onto the current scene and raises its change flag. Going to
 * "Escena_Comienzo_2" first saves the "Datos" slot through Vault, the same slot Cargar_Datos
 * loads.
 */
using static EngineD.MotorD;
using static EngineD.MotorD.ComportamientosD;
using static EngineD.MotorD.ActualizablesD;
using System;


namespace GameV
{
    public class CambiarEscenaC : ComportamientoC
    {
        private string Nombre_Escena;
        private bool Hacer_Limpieza;
        private bool Limpiar_Audio;
        public CambiarEscenaC(string _NombreEscena, bool Hacer_Limpieza_ = true, bool Limpiar_Audio_ = true)
            : base()
        {
            Nombre_Escena = _NombreEscena;
            Hacer_Limpieza = Hacer_Limpieza_;
            Limpiar_Audio = Limpiar_Audio_;
        }

        public override void Ejecutar()
        {

        }

        public override void Iniciado()
        {
            // Only this destination saves; any other name goes straight to the request.
            if (Nombre_Escena.Equals("Escena_Comienzo_2"))
            {
                Vault.Guardar("Datos");
            }

            EngineD.MotorD.EscenaActual.EscenaHayQueCambiar = true;
            EngineD.MotorD.EscenaActual.EscenaCambiarNombre = Nombre_Escena;
            EngineD.MotorD.EscenaActual.EscenaCambiarHacerLimpieza = Hacer_Limpieza;
            EngineD.MotorD.EscenaActual.EscenaCambiarLimpiarAudio = Limpiar_Audio;
        }

        public override void Terminado()
        {
        }
    }
}

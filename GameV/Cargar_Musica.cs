/*
 * Starts one music file through the engine's Audio as soon as it begins, then ends immediately.
 * The file name comes from the constructor, with a default track when none is given.
 */
using static EngineD.MotorD;
using static EngineD.MotorD.ComportamientosD;
using static EngineD.MotorD.ActualizablesD;


namespace GameV
{
    public class Cargar_Musica : ComportamientoC
    {
        private string Cancion;
        public Cargar_Musica(string Cancion_ = "bombaclot.mp3")
            : base()
        {
            Cancion = Cancion_;
        }


        public override void Ejecutar()
        {

        }

        public override void Iniciado()
        {
            Audio.ReproducirMusica(Cancion);

            Terminar();
        }

        public override void Terminado()
        {
        }
    }
}

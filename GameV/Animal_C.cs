/*
 * Updatable for one animal that walks right across the screen. Its value picks the sprite, and the
 * operator sign is captured from Variables.Signo when it is built. When the sprite reaches X 700,
 * Funciones.Operacion combines the value and sign, the result goes to the two helper objects
 * created with it, and the animal destroys itself. Each construction also raises
 * Variables.Animales_Activos by one.
 */
using EngineD;
using static EngineD.MotorD;
using static EngineD.MotorD.ActualizablesD;
using Motor2D;



namespace GameV
{
    public class Animal_C : ActualizableC
    {
        private int Numero;
        private int Signo_Operacion;
        private Animal_Signo_C Signo_Arriba;
        private Animal_Numero_C Num_Arriba;
        private int Operacion;

        public Animal_C(int Numero_ = 1)
            : base()
        {

            Operacion = 0;

            Numero = Numero_;
            // The sign is copied once, so a later change to Variables.Signo affects only animals
            // built afterwards.
            Signo_Operacion = Variables.Signo;

            // Only the values 1, 2, 5, 10, 20, 50, 100, 200, 500, 1000, 2000 and 5000 map to
            // sprites, in order animal__1 to animal_12; for any other value no sprite is created
            // here.
            if (Numero == 1)
            {
                Sprite = SpritesDefinidos["animal__1"].CrearSprite();
            }
            else if (Numero == 2)
            {
                Sprite = SpritesDefinidos["animal__2"].CrearSprite();
            }
            else if (Numero == 5)
            {
                Sprite = SpritesDefinidos["animal__3"].CrearSprite();
            }
            else if (Numero == 10)
            {
                Sprite = SpritesDefinidos["animal__4"].CrearSprite();
            }
            else if (Numero == 20)
            {
                Sprite = SpritesDefinidos["animal__5"].CrearSprite();
            }
            else if (Numero == 50)
            {
                Sprite = SpritesDefinidos["animal__6"].CrearSprite();
            }
            else if (Numero == 100)
            {
                Sprite = SpritesDefinidos["animal__7"].CrearSprite();
            }
            else if (Numero == 200)
            {
                Sprite = SpritesDefinidos["animal__8"].CrearSprite();
            }
            else if (Numero == 500)
            {
                Sprite = SpritesDefinidos["animal__9"].CrearSprite();
            }
            else if (Numero == 1000)
            {
                Sprite = SpritesDefinidos["animal_10"].CrearSprite();
            }
            else if (Numero == 2000)
            {
                Sprite = SpritesDefinidos["animal_11"].CrearSprite();
            }
            else if (Numero == 5000)
            {
                Sprite = SpritesDefinidos["animal_12"].CrearSprite();
            }

            Signo_Arriba = new Animal_Signo_C();
            Num_Arriba = new Animal_Numero_C(Numero);

            Variables.Animales_Activos++;

        }

        public override void NuevoFotograma()
        {
            // The speed is multiplied by Tiempo, so the distance covered depends on the frame's
            // time step.
            Sprite.X += Variables.Velocidad_Animales * Tiempo;

            if (Sprite.X >= 700)
            {
                // Example: an animal of value 20 crossing 700 passes 20 and its captured sign to
                // Funciones.Operacion, and both helpers receive the same result.
                Operacion = Funciones.Operacion(Numero, Signo_Operacion);
                Signo_Arriba.Operacion = Operacion;
                Num_Arriba.Operacion = Operacion;

                Destruir();
            }

        }
    }
}

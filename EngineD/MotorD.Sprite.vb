' SpriteC extends Motor2D.Sprite with a name, links to the actualizable or encapsulado that owns
' it, a degree-based rotation with a cache, texture-area (UV) settings and actions. The
' constructor loads the texture through CalcularNombreTextura, halves the size when
' UsarImagenesRetina is set, records the starting size, adds the sprite to its render list and
' files it under its name in MotorD.Sprites. Destruir undoes that registration in steps: it queues
' the sprite for DestruirSpritesResiduales, drops its behaviours and takes it out of the render
' list.
Imports Motor2D

Partial Public Class MotorD
    Public Class SpriteC
        Inherits Motor2D.Sprite
        ''' <summary>
        ''' Key in MotorD.Sprites; Destruir finds the sprite's list through it, so it must not
        ''' change after construction. ElSpriteSuperior also treats a sprite named "selector" as a
        ''' candidate even when hidden.
        ''' </summary>
        Public Nombre As String
        ''' <summary>
        ''' Set by CrearSprite; touch dispatch in top-sprite mode reaches the owning actualizable or
        ''' encapsulado through these.
        ''' </summary>
        Public Actualizable As MotorD.ActualizablesD.ActualizableC
        Public Encapsulado As MotorD.EncapsuladosD.EncapsuladoC
        Public GrupoColision As Integer
        '''<summary>Valores libres que el programador puede asociar al sprite.</summary>
        Public TagF As Single
        Public TagF2 As Single
        ''' <summary>
        ''' Degree value of the current rotation, valid only while the validator flag is True.
        ''' </summary>
        Private mRotacionGradosCache As Single
        Private mRotacionGradosCacheValidador As Boolean
        '''<summary>El ángulo de rotación del sprite expresado en <b>grados</b>.</summary>
        Public Property RotacionGrados() As Single
            Get
                ' The cache only knows about writes through this class's Rotacion and
                ' RotacionGrados; a rotation that reaches the base property any other way is not
                ' seen while the cache is valid.
                If mRotacionGradosCacheValidador Then
                    Return mRotacionGradosCache
                End If
                ' Radians to degrees with PIFloat: a rotation of 1.570796 reads as about 90.
                mRotacionGradosCache = MyBase.Rotacion * 180 / MotorD.PIFloat
                mRotacionGradosCacheValidador = True
                Return mRotacionGradosCache

            End Get

            Set(ByVal Angulo As Single)
                ' Degrees to radians: 90 gives 1.570796. The given value is cached as it is, so
                ' reading it back returns exactly 90 with no round-trip error.
                MyBase.Rotacion = Angulo / 180 * MotorD.PIFloat
                mRotacionGradosCache = Angulo
                mRotacionGradosCacheValidador = True

            End Set
        End Property
        '''<summary>El ángulo de rotación del sprite expresado en radianes.</summary>
        Public Overloads Property Rotacion() As Single
            Get
                Return MyBase.Rotacion
            End Get

            Set(ByVal value As Single)
                ' Any direct radian write invalidates the degree cache, so the next RotacionGrados
                ' read recomputes it.
                mRotacionGradosCacheValidador = False
                MyBase.Rotacion = value
            End Set
        End Property

        Private mOrdenRenderizado As Motor2D.OrdenRenderizado = Motor2D.OrdenRenderizado.Segundo
        ''' <summary>
        ''' A change moves the sprite from the old render list to the new one, whether or not it is
        ''' visible.
        ''' </summary>
        Public Property OrdenRenderizado() As Motor2D.OrdenRenderizado

            Get
                Return mOrdenRenderizado
            End Get
            Set(ByVal value As Motor2D.OrdenRenderizado)
                If Not mOrdenRenderizado = value Then
                    MotorD.MotorBase.QuitarSprite(Me, mOrdenRenderizado)
                    MotorD.MotorBase.PonerSprite(Me, value)
                    mOrdenRenderizado = value
                End If
            End Set
        End Property
        Private mImagen As String

        Public Property Imagen() As String
            Get
                Return mImagen
            End Get
            Set(ByVal value As String)
                ' The same name does nothing; a new one maps through CalcularNombreTextura, adding
                ' the prefix and language variant as the constructor does.
                If mImagen.Equals(value) Then Return
                Me.ArchivoTextura = MotorD.CalcularNombreTextura(value)
                mImagen = value
            End Set
        End Property

        Private mUVX As Single
        Private mUVY As Single
        Private mUVAncho As Single
        Private mUVAlto As Single
        '''<summary>
        ''' Coordenada horizontal de la zona de la textura que muestra el sprite.
        '''</summary>
        Public Property UVX() As Single
            Get
                Return mUVX
            End Get

            Set(ByVal value As Single)
                ' Each setter resends all four stored values, so changing one keeps the others.
                mUVX = value
                AsignarUV(mUVX, mUVY, mUVAncho, mUVAlto)
            End Set
        End Property

        Public Property UVY() As Single
            Get
                Return mUVY
            End Get
            Set(ByVal value As Single)
                mUVY = value
                AsignarUV(mUVX, mUVY, mUVAncho, mUVAlto)
            End Set
        End Property
        Public Property UVAncho As Single
            Get
                If MotorD.UsarImagenesRetina Then
                    Return mUVAncho / 2
                Else
                    Return mUVAncho
                End If
            End Get
            Set(value As Single)
                ' With retina images the stored value is doubled and the getter halves it: set 32,
                ' AsignarUV receives 64, and reading gives 32 again.
                If MotorD.UsarImagenesRetina Then
                    mUVAncho = value * 2
                Else
                    mUVAncho = value
                End If
                If MotorD.UsarImagenesRetina Then
                    AsignarUV(mUVX, mUVY, mUVAncho, mUVAlto)
                Else
                    AsignarUV(mUVX, mUVY, mUVAncho, mUVAlto)
                End If
            End Set
        End Property
        Public Property UVAlto As Single
            Get
                If MotorD.UsarImagenesRetina Then
                    Return mUVAlto / 2
                Else
                    Return mUVAlto
                End If
            End Get
            Set(value As Single)
                If MotorD.UsarImagenesRetina Then
                    mUVAlto = value * 2
                Else
                    mUVAlto = value
                End If
                If MotorD.UsarImagenesRetina Then
                    AsignarUV(mUVX, mUVY, mUVAncho, mUVAlto)
                Else
                    AsignarUV(mUVX, mUVY, mUVAncho, mUVAlto)
                End If
            End Set
        End Property
        Public Sub CargarFuente(FuenteNombre As String)
            ' The font name gets the folder and the .spf extension: "titulo" loads
            ' "/Application/Fuentes/titulo.spf".
            Fuente = Motor2D.GestorFuentes.ObtenerFuente("/Application/Fuentes/" & FuenteNombre & ".spf")
        End Sub
        '''<summary>El alto del sprite al crearlo, en coordenadas virtuales.</summary>
        Public ReadOnly AltoReal As Single
        '''<summary>El ancho del sprite al crearlo, en coordenadas virtuales.</summary>
        Public ReadOnly AnchoReal As Single
        '''<summary>El rectángulo que ocupa el Sprite. Sirve para la detección de colisiones.</summary>
        Public Property Rectangulo() As MotorD.RectanguloF
            Get
                ' A new value each time, built from the current X, Y, Ancho and Alto; changing the
                ' returned copy does not move the sprite, so assign a whole rectangle back
                ' instead.
                Return New MotorD.RectanguloF(X, Y, Ancho, Alto)
            End Get
            Set(ByVal value As MotorD.RectanguloF)
                X = value.X
                Y = value.Y
                Ancho = value.Width
                Alto = value.Height
            End Set
        End Property

        Public Sub New(_Nombre As String, ArchivoTexturaNuevo As String, _X As Single, _Y As Single, Optional Capa As Single = 1, Optional OrdenRenderizado As Motor2D.OrdenRenderizado = Motor2D.OrdenRenderizado.Primero)

            mImagen = ArchivoTexturaNuevo
            ' The size read below is whatever the base sprite holds once Construir has run.
            MyBase.Construir(MotorD.CalcularNombreTextura(ArchivoTexturaNuevo))

            mOrdenRenderizado = OrdenRenderizado
            ' Halves that width and height: 200 by 100 becomes 100 by 50.
            If MotorD.UsarImagenesRetina Then
                Alto /= 2
                Ancho /= 2
            End If
            ' The starting size is kept in AltoReal and AnchoReal and used as the initial UV area.
            AltoReal = Alto
            mUVAlto = Alto

            AnchoReal = Ancho
            mUVAncho = Ancho

            X = _X
            Y = _Y
            Z = Capa

            ' The sprite joins the engine's render list and then its name list; sprites sharing a
            ' name share one list.
            MotorD.MotorBase.PonerSprite(Me, mOrdenRenderizado)
            Nombre = _Nombre
            If MotorD.Sprites.ContainsKey(_Nombre) Then
                MotorD.Sprites(_Nombre).Add(Me)
            Else
                MotorD.Sprites.Add(_Nombre, New ListaSpritesC)
                MotorD.Sprites(_Nombre).Add(Me)

            End If
        End Sub
        ''' <summary>
        ''' Runs the main constructor first, so AltoReal, AnchoReal and the UV area keep the texture
        ''' size while Ancho and Alto take the given size. The render order stays at the default
        ''' Primero.
        ''' </summary>
        Public Sub New(_Nombre As String, ArchivoTexturaNuevo As String, _X As Single, _Y As Single, _Ancho As Single, _Alto As Single, Capa As Single)
            Me.New(_Nombre, ArchivoTexturaNuevo, _X, _Y, Capa)
            Ancho = _Ancho
            Alto = _Alto
        End Sub

        Public Sub AccionAgregar(ByVal ComportamientosArray() As MotorD.ComportamientosD.ComportamientoC, Optional AccionID As Integer = 0, Optional Iniciar As Boolean = True, Optional Persistente As Boolean = False, Optional Veces As Integer = 1, Optional Tocable As Boolean = False)
            ' The sprite is the owner and no object is passed.
            MotorD.ComportamientosD.AgregarAccion(ComportamientosArray, Me, Nothing, AccionID, Iniciar, Persistente, Veces, Tocable)
        End Sub
        ''' <summary>
        ''' Same call as AccionResumir.
        ''' </summary>
        Public Sub Accion(AccionID As Integer)
            MotorD.ComportamientosD.Resumir(AccionID, Me, Nothing)
        End Sub
        Public Sub AccionPausar(AccionID As Integer)
            MotorD.ComportamientosD.Pausar(AccionID, Me, Nothing)
        End Sub
        Public Sub AccionTerminar(AccionID As Integer)
            MotorD.ComportamientosD.Terminar(AccionID, Me, Nothing)
        End Sub
        Public Sub AccionResumir(AccionID As Integer)
            MotorD.ComportamientosD.Resumir(AccionID, Me, Nothing)
        End Sub
        ''' <summary>
        ''' Queued once while still filed under its name; a second call while queued returns early.
        ''' DestruirSpritesResiduales later removes it from the name list.
        ''' </summary>
        Public Sub Destruir()
            If MotorD.Sprites.ContainsKey(Nombre) Then
                If MotorD.Sprites(Nombre).Contains(Me) Then
                    If MotorD.SpritesADestruir.Contains(Me) Then Return
                    MotorD.SpritesADestruir.Add(Me)
                End If
            End If

            ' Behaviours are removed before the sprite leaves its render list.
            MotorD.ComportamientosD.EliminarComportamientosDeSprite(Me)
            MotorD.MotorBase.QuitarSprite(Me, mOrdenRenderizado)

            'la textura se libera por su cuenta
            textura = Nothing
        End Sub
    End Class

End Class

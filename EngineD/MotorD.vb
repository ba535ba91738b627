' MotorD holds the engine's shared state and glue: game and safe-area sizes, touch coordinates,
' the current scene, name tables of sprites and objects, texture path mapping and reflection
' lookups in the GameC or GameV assembly. ComportamientosD runs behaviours: an action is a ring of
' behaviours linked through SiguienteComportamiento with one current member, and Terminar on it
' passes control to the next through Siguiente until the run counts are used up. EscenaC is the
' base scene; CambiarEscena only records a request, and the scene's NuevoFotogramaInterno carries
' it out on a later frame by destroying the old scene, optionally cleaning up, creating and
' building the new one and importing its data file. Audio adds the sound folder to file names.
Imports System.ComponentModel
Imports System.IO
Imports System.Reflection
Imports System.Xml
Imports System.Xml.Serialization

Public Class MotorD
    ''' <summary>
    ''' El ancho del juego en coordenadas virtuales
    ''' </summary>
    Public Shared AnchoJuego As Integer
    ''' <summary>
    ''' El alto del juego en coordenadas virtuales
    ''' </summary>
    Public Shared AltoJuego As Integer
    ''' <summary>
    ''' El ancho del "safe area" del juego en coordenadas virtuales.
    ''' </summary>
    Public Shared AnchoSafeAreaJuego As Integer
    ''' <summary>
    ''' El alto del "safe area" del juego en coordenadas virtuales.
    ''' </summary>
    Public Shared AltoSafeAreaJuego As Integer
    ''' <summary>
    ''' El alto del "safe area" del juego en coordenadas de pantalla (no virtuales)
    ''' </summary>
    Public Shared AltoSafeArea As Single
    ''' <summary>
    ''' El ancho del "safe area" del juego en coordenadas de pantalla (no virtuales)
    ''' </summary>
    Public Shared AnchoSafeArea As Single

    ''' <summary>
    ''' Set to True by every assignment of EscenaActual, including the one made during a scene
    ''' change.
    ''' </summary>
    <EditorBrowsable(EditorBrowsableState.Never)>
    Public Shared NuevaEscenaCargadaIgnorarPrimerTiempo As Boolean

    ''' <summary>
    ''' Si es 'true', al cambiar de escena se muestra primero la imagen de carga.
    ''' </summary>
    Public Shared LoadingAlCambiarDeEscena As Boolean

    Private Shared mEscenaActual As EscenaC
    ''' <summary>
    ''' La escena que el juego considera en su bucle principal.
    ''' </summary>
    Public Shared Property EscenaActual As EscenaC
        Get
            Return mEscenaActual
        End Get
        Set(value As EscenaC)
            ' Any assignment, even of the same scene, raises the flag above.
            NuevaEscenaCargadaIgnorarPrimerTiempo = True
            mEscenaActual = value
        End Set
    End Property

    ''' <summary>
    ''' <b>Uso avanzado</b><br/>
    ''' Mensaje que se utiliza para comunicar el motor con la plataforma que ejecuta nuestro juego.
    ''' </summary>
    <EditorBrowsable(EditorBrowsableState.Never)>
    Public Class PlataformaMensajeC
        ''' <summary>
        ''' 0 and an empty string until a message is set.
        ''' </summary>
        Public MensajeID As Integer = 0
        Public Parametro As String = ""
    End Class
    <EditorBrowsable(EditorBrowsableState.Never)>
    Public Shared PlataformaMensaje As PlataformaMensajeC
    ''' <summary>
    ''' El tiempo que ha transcurrido desde el último fotograma.
    ''' </summary>
    Public Shared Tiempo As Single

    ''' <summary>
    ''' Selects which game assembly reflection searches: True looks up "GameC.Name" in GameC, False
    ''' "GameV.Name" in GameV. CambiarEscenaInterno passes it on to Importar.
    ''' </summary>
    <EditorBrowsable(EditorBrowsableState.Never)>
    Public Shared CSharp As Boolean

    ''' <summary>Esta es la instancia del motor2d subyacente.</summary>
    Public Shared MotorBase As Motor2D.Motor

    ''' <summary>
    ''' Pi cut to six decimals; SpriteC converts degrees with it, so 180 degrees becomes 3.141592
    ''' rather than Math.PI.
    ''' </summary>
    Public Const PIFloat As Single = 3.141592F 'utilizado para calculos sobre flotantes más facilmente

    ''' <summary>
    ''' Nos indica si el juego se está controlando mediante pad/joystick.
    ''' </summary>
    Public Shared UsaPad As Boolean

    ''' <summary>
    ''' Prefijo que se antepone al nombre de todas las texturas que se cargan.
    ''' </summary>
    <EditorBrowsable(EditorBrowsableState.Never)>
    Public Shared PrefijoTexturas As String

    ''' <summary>
    ''' Si es 'true' las imágenes se consideran de "retina" y su ancho y alto se dividen por 2 al cargarlas.
    ''' </summary>
    Public Shared UsarImagenesRetina As Boolean

    Public Shared DispositivoPequeno As Boolean
    ''' <summary>Al producirse un toque esta propiedad nos indica la coordenada horizontal en coordenadas de
    ''' la pantalla virtual de juego.
    ''' </summary>
    Public Shared ToqueX As Single
    ''' <summary>Al producirse un toque esta propiedad nos indica la coordenada vertical en coordenadas de
    ''' la pantalla virtual de juego.
    ''' </summary>
    Public Shared ToqueY As Single
    ''' <summary>Al producirse un toque esta propiedad nos indica la identificación <i>ID</i> del toque.
    ''' </summary>
    Public Shared ToqueID As Integer
    ''' <summary>
    ''' Writes go only to the pending value; ToqueSuperiorValor, which the touch dispatch reads,
    ''' copies it in NuevoFotogramaInterno, so a change applies from the next frame while the getter
    ''' already returns it.
    ''' </summary>
    Public Shared Property ToqueSuperior As Boolean
        Get
            Return ToqueSuperiorNuevoValor
        End Get
        Set(value As Boolean)
            ToqueSuperiorNuevoValor = value
        End Set
    End Property
    '''<summary>Esta propiedad está reservada para uso interno del motor.<br/>
    ''' Se utiliza para que el valor no cambie durante un mismo fotograma.</summary>
    <EditorBrowsable(EditorBrowsableState.Never)>
    Friend Shared ToqueSuperiorNuevoValor As Boolean
    '''<summary>Esta propiedad está reservada para uso interno del motor.<br/>
    ''' Se utiliza para que el valor no cambie durante un mismo fotograma.</summary>
    <EditorBrowsable(EditorBrowsableState.Never)>
    Friend Shared ToqueSuperiorValor As Boolean
    ''' <summary>
    ''' Calls queued here run once, in insertion order, when LanzarColaDeLlamadas is invoked,
    ''' and are then dropped.
    ''' </summary>
    Public Shared ColaDeLlamadas As New List(Of FuncionDelegado)
    '''<summary>Esta función está reservada para uso interno del motor.</summary>
    <EditorBrowsable(EditorBrowsableState.Never)>
    Public Shared Sub LanzarColaDeLlamadas()
        Dim ElDelegado As FuncionDelegado
        ' Calls run in the order queued. A queued call must not add to ColaDeLlamadas, since
        ' changing the list during For Each throws InvalidOperationException.
        If ColaDeLlamadas.Count = 0 Then Return
        For Each ElDelegado In ColaDeLlamadas
            ElDelegado.Invoke()
        Next
        ' Cleared only after every call has run.
        ColaDeLlamadas.Clear()
    End Sub
    ''' <summary>
    ''' Parameterless callback type held by ColaDeLlamadas.
    ''' </summary>
    <EditorBrowsable(EditorBrowsableState.Never)>
    Public Delegate Sub FuncionDelegado()
    '''<summary>Esta propiedad está reservada para uso interno del motor.</summary>
    Public Shared Sprites As New Dictionary(Of String, ListaSpritesC)
    '''<summary>Esta propiedad está reservada para uso interno del motor.</summary>
    Public Shared SpritesDefinidos As New Dictionary(Of String, MotorD.SpriteInfoC)
    '''<summary>Esta propiedad está reservada para uso interno del motor.</summary>
    Public Shared Objetos As New Dictionary(Of String, List(Of ObjetoC))
    '''<summary>Esta propiedad está reservada para uso interno del motor.</summary>
    Public Shared ObjetosDefinidos As New Dictionary(Of String, MotorD.SpriteInfoC)

    '''<summary>Esta propiedad está reservada para uso interno del motor.</summary>
    <EditorBrowsable(EditorBrowsableState.Never)>
    Protected Friend Shared SpritesADestruir As New List(Of SpriteC)
    '''<summary>Esta propiedad está reservada para uso interno del motor.</summary>
    <EditorBrowsable(EditorBrowsableState.Never)>
    Protected Friend Shared ObjetosADestruir As New List(Of ObjetoC)
    Public Shared EsperarTiempo As Single = 0
    Public Shared Rnd As New Random
    Public Shared Property Pausa As Boolean
        Get
            ' Forwards to MotorBase, which must be set before this is read or written.
            Return MotorBase.Pausar
        End Get
        Set(value As Boolean)
            MotorBase.Pausar = value
        End Set
    End Property
    '''<summary>Esta función está reservada para uso interno del motor.</summary>
    <EditorBrowsable(EditorBrowsableState.Never)>
    Public Shared Sub MostrarLoading()
        ' An ordinary sprite named "loading", so the next scene teardown destroys it with the
        ' others; X and Y below put it at a fixed virtual position.
        Dim Loading As New SpriteC("loading", "loading.png", 0, 0, 1, 1)
        With Loading
            .X = 185
            .Y = 303
        End With
    End Sub
    Public Shared RutaTexturas As String = "/Application/Texturas/"
    ''' <summary>
    ''' Only records the request on the current scene; the change happens inside a later
    ''' NuevoFotogramaInterno. A non-Nothing Escena is used as is, otherwise the class named
    ''' NombreEscena is created, and an empty NombreEscena skips importing a data file. EscenaActual
    ''' must be set.
    ''' </summary>
    Public Shared Sub CambiarEscena(ByVal Escena As EscenaC, ByVal NombreEscena As String, ByVal HacerLimpieza As Boolean, ByVal LimpiarAudio As Boolean)
        EscenaActual.EscenaHayQueCambiar = True
        EscenaActual.EscenaCambiarNombre = NombreEscena
        EscenaActual.EscenaCambiarHacerLimpieza = HacerLimpieza
        EscenaActual.EscenaCambiarLimpiarAudio = LimpiarAudio
        EscenaActual.EscenaInstanciaACargarOpcional = Escena
    End Sub
    '''<summary>Esta función está reservada para uso interno del motor.</summary>
    <EditorBrowsable(EditorBrowsableState.Never)>
    Public Shared Function CrearInstanciaDeEscena(ByVal Nombre As String) As EscenaC
        ' Looks up "GameC.Nombre" or "GameV.Nombre" without throwing when the class is missing,
        ' and returns Nothing in that case.
        Dim ElType As Type
        If MotorD.CSharp Then
            Dim SharpGame = Assembly.Load("GameC")
            ElType = SharpGame.GetType("GameC." & Nombre, False)
        Else
            Dim VBGame = Assembly.Load("GameV")
            ElType = VBGame.GetType("GameV." & Nombre, False)
        End If

        If ElType Is Nothing Then Return Nothing
        'ahora llamamos a la escena
        ' CreateInstance needs a public parameterless constructor, or it throws
        ' MissingMethodException. The Object it returns is converted to EscenaC here, which
        ' throws InvalidCastException for a class that does not derive from EscenaC.
        Return Activator.CreateInstance(ElType)
    End Function
    Public Shared Sub HacerLimpieza(Optional LimpiarAudio As Boolean = True)
        ' Order matters: behaviours go first, then actualizables and encapsulados, which destroy
        ' their own sprites and objects, then the engine's lists, fonts, optional audio and
        ' textures, and last the name tables. This reset of ToqueSuperior takes effect on the next
        ' frame.
        MotorD.ToqueSuperior = False

        MotorD.ComportamientosD.LimpiarComportamientos()
        MotorD.ActualizablesD.HacerLimpieza()
        MotorD.EncapsuladosD.HacerLimpieza()

        MotorBase.LimpiarObjetos()
        MotorBase.LimpiarSprites()
        MotorBase.LimpiarMascaras()
        MotorBase.LimpiarMapasDeLuces()
        MotorBase.LimpiarLuces2D()

        Motor2D.GestorFuentes.LimpiarFuentes()
        If LimpiarAudio Then
            MotorAudio.MotorAudio.LimpiarEfectos()
            MotorAudio.MotorAudio.LimpiarMusicas()
        End If
        Motor2D.GestorTexturas.LimpiarTexturas()

        ' The name tables are cleared after everything they list was destroyed.
        Sprites.Clear()
        SpritesDefinidos.Clear()

        Objetos.Clear()
        ObjetosDefinidos.Clear()

    End Sub
    Public Shared Sub AbrirFormularioDeReview(ByVal AppID As String)
        Select Case PlataformaMensaje

        End Select
    End Sub
    Public Shared Function ReglaDeTres(ByVal Valor1 As Single, ByVal Maximo1 As Single, ByVal Maximo2 As Single) As Single
        ' Scales Valor1 from a range of Maximo1 to a range of Maximo2: 5 of 10 becomes 100 of 200.
        ' A Maximo1 of 0 gives infinity or NaN rather than an exception, as Single division does.
        Return Valor1 * Maximo2 / Maximo1
    End Function

    Public Shared Function CrearStreamDesdeString(ByVal s As String) As Stream
        ' The bytes are UTF-16 little-endian with no byte order mark, so readers of the stream
        ' must decode it that way.
        Dim stream As New MemoryStream(System.Text.Encoding.Unicode.GetBytes(s))
        stream.Position = 0
        Return stream
    End Function
    '''<summary>Esta función está reservada para uso interno del motor.</summary>
    <EditorBrowsable(EditorBrowsableState.Never)>
    Public Shared Function ExtraerNombreDeEnsamblado(Nombre As String) As System.Reflection.AssemblyName
        Return New AssemblyName(Nombre & ", Version=1.0.0.0, Culture=neutral, PublicKeyToken=null")
    End Function
    ''' <summary>
    ''' Only sprite definitions are preloaded; object definitions are not.
    ''' </summary>
    Public Shared Sub PrecargaTexturasDefinidas()
        Dim Sprite As MotorD.SpriteInfoC

        For Each Sprite In SpritesDefinidos.Values
            PrecargarTextura(Sprite.ImagenPNG)
        Next

    End Sub
    ''' <summary>
    ''' For any language but English, a name ending in "_en.png" takes the current language tag
    ''' instead: with tag T, "boton_en.png" becomes "boton_T.png". The prefix goes between the
    ''' folder and the file name.
    ''' </summary>
    Public Shared Function CalcularNombreTextura(ArchivoTextura As String) As String
        If OpcionesDeIdioma.Idioma <> OpcionesDeIdioma.IdiomasDisponibles.Ingles Then
            If ArchivoTextura.EndsWith("_en.png") Then
                ArchivoTextura = ArchivoTextura.Replace("_en.png", "_" & OpcionesDeIdioma.IdiomaTag & ".png")
            End If
        End If

        ArchivoTextura = MotorD.PrefijoTexturas & ArchivoTextura
        Return "/Application/Texturas/" & ArchivoTextura
    End Function
    Public Shared Sub PrecargarTextura(ByVal ArchivoTextura As String)
        ' Uses the same mapping as the sprite constructor, so the preloaded name matches the one
        ' loaded later.
        Motor2D.GestorTexturas.PrecargarTextura(MotorD.CalcularNombreTextura(ArchivoTextura))
    End Sub

    <EditorBrowsable(EditorBrowsableState.Never)>
    Public Shared Function ElSpriteSuperior(ByVal ToqueX As Single, ByVal ToqueY As Single) As SpriteC
        ' Returns the sprite with the lowest Z whose rectangle contains the point, among visible
        ' sprites and any sprite named "selector"; text sprites are never chosen. Among equal Z
        ' the first found is kept, and Nothing means no sprite qualifies.
        Dim ElResultado As SpriteC = Nothing
        Dim LaLista As ListaSpritesC
        Dim Sprite As SpriteC
        For Each LaLista In Sprites.Values
            For Each Sprite In LaLista
                'una imagen sera superior si es visible o es el sprite selector
                If Sprite.Visible Or Sprite.Nombre.Equals("selector") Then
                    If Sprite.Texto Is Nothing OrElse Sprite.Texto.Equals("") Then
                        If Sprite.Rectangulo.Contains(ToqueX, ToqueY) Then
                            If ElResultado Is Nothing Then
                                ElResultado = Sprite
                            Else
                                If Sprite.Z < ElResultado.Z Then
                                    ElResultado = Sprite
                                End If
                            End If
                        End If
                    End If
                End If

            Next
        Next
        Return ElResultado
    End Function
    ''' <summary>
    ''' Registry of behaviours. Each has a global ID and an optional touch ID and is also listed by
    ''' class name and by owning sprite or object; for action chains the current behaviour is kept
    ''' per action ID and per owner and action ID.
    ''' </summary>
    Public Class ComportamientosD
        ''' <summary>
        ''' Highest behaviour ID issued; Ejecutar walks 1 to this value.
        ''' </summary>
        Private Shared ComportamientosTotal As Integer
        Private Shared ComportamientosTotalTocables As Integer
        Private Shared ListaIDsComportamientosDisponibles As New Queue(Of Integer)
        Private Shared ListaIDsComportamientosDisponiblesTocables As New Queue(Of Integer)
        ''' <summary>
        ''' Every registered behaviour by ID.
        ''' </summary>
        Public Shared Comportamientos As New Dictionary(Of Integer, ComportamientoC)
        ''' <summary>
        ''' For each action ID, the current behaviour of every chain registered with that ID, from
        ''' any owner; Siguiente replaces an entry with its successor.
        ''' </summary>
        Private Shared ComportamientosAcciones As New Dictionary(Of Integer, List(Of ComportamientoC))
        ''' <summary>
        ''' Behaviours by class name, filled by the ComportamientoC constructor even before Agregar
        ''' registers them.
        ''' </summary>
        Private Shared ComportamientosTipo As New Dictionary(Of String, List(Of ComportamientoC))
        ''' <summary>
        ''' Touch-enabled behaviours by touch ID.
        ''' </summary>
        Private Shared ComportamientosTocables As New Dictionary(Of Integer, ComportamientoC)
        ''' <summary>
        ''' All behaviours of a sprite, used to remove them when the sprite is destroyed.
        ''' </summary>
        Private Shared ComportamientosSprites As New Dictionary(Of SpriteC, List(Of ComportamientoC))
        ''' <summary>
        ''' For each sprite and action ID, that chain's current behaviour.
        ''' </summary>
        Private Shared ComportamientosSpritesAcciones As New Dictionary(Of SpriteC, Dictionary(Of Integer, ComportamientoC))
        ''' <summary>
        ''' Object counterparts of the two sprite tables.
        ''' </summary>
        Private Shared ComportamientosObjetos As New Dictionary(Of ObjetoC, List(Of ComportamientoC))
        Private Shared ComportamientosObjetosAcciones As New Dictionary(Of ObjetoC, Dictionary(Of Integer, ComportamientoC))

        ''' <summary>
        ''' Reuses a freed ID before counting up, so IDs start at 1.
        ''' </summary>
        Private Shared Function IDComportamientoLibre() As Integer
            If ListaIDsComportamientosDisponibles.Count = 0 Then
                ComportamientosTotal += 1
                Return ComportamientosTotal
            End If
            Return ListaIDsComportamientosDisponibles.Dequeue
        End Function

        Private Shared Function IDComportamientoLibreTocable() As Integer
            If ListaIDsComportamientosDisponiblesTocables.Count = 0 Then
                ComportamientosTotalTocables += 1
                Return ComportamientosTotalTocables
            End If
            Return ListaIDsComportamientosDisponiblesTocables.Dequeue
        End Function
        ''' <summary>
        ''' Unregisters through Eliminar rather than Destruir, so Terminado is not called and the
        ''' list is not changed while it is indexed; it is emptied afterwards.
        ''' </summary>
        Public Shared Sub EliminarComportamientosDeSprite(ByVal Sprite As SpriteC)
            If ComportamientosSprites.ContainsKey(Sprite) Then
                For I As Integer = 0 To ComportamientosSprites(Sprite).Count - 1
                    Eliminar(ComportamientosSprites(Sprite)(I).ID)
                Next
                ComportamientosSprites(Sprite).Clear()
            End If
        End Sub
        ''' <summary>
        ''' Same as for sprites, for an object's behaviours.
        ''' </summary>
        Public Shared Sub EliminarComportamientosDeObjeto(ByVal Objeto As ObjetoC)
            If ComportamientosObjetos.ContainsKey(Objeto) Then
                For I As Integer = 0 To ComportamientosObjetos(Objeto).Count - 1
                    Eliminar(ComportamientosObjetos(Objeto)(I).ID)
                Next
                ComportamientosObjetos(Objeto).Clear()
            End If
        End Sub

        ''' <summary>
        ''' Registers an array as one action: every member gets the same Persistente and run count,
        ''' each keeping its own counter, and only the first is marked as the action's start and may
        ''' be touch-enabled. The array must have at least one element.
        ''' </summary>
        Public Shared Sub AgregarAccion(ByVal ComportamientosArray() As ComportamientoC, Optional Sprite As SpriteC = Nothing, Optional Objeto As ObjetoC = Nothing, Optional AccionID As Integer = 0, Optional IniciarAccion As Boolean = True, Optional Persistente As Boolean = False, Optional Veces As Integer = 1, Optional Tocable As Boolean = False)
            ' Any count below 1 means endless: 0 becomes -1.
            If Veces < 1 Then Veces = -1
            'solo el primer comportamiento de la acción puede ser tocable
            ComportamientosArray(0).Persistente = Persistente
            ComportamientosArray(0).Veces = Veces
            Agregar(ComportamientosArray(0), Sprite, Objeto, AccionID, True, Tocable)
            For I As Integer = 1 To ComportamientosArray.Length - 1
                ComportamientosArray(I).Persistente = Persistente
                ComportamientosArray(I).Veces = Veces
                ' Links each behaviour to the next, and the statement after the loop closes the
                ' ring, so [A, B, C] runs A, B, C, A, and a single behaviour points to itself.
                ComportamientosArray(I - 1).SiguienteComportamiento = ComportamientosArray(I)
                Agregar(ComportamientosArray(I), Sprite, Objeto, AccionID)
            Next
            ComportamientosArray(ComportamientosArray.Length - 1).SiguienteComportamiento = ComportamientosArray(0)
            If IniciarAccion Then
                ' An action without an ID is not registered under any action, so its first
                ' behaviour is started directly.
                If AccionID = 0 Then
                    ComportamientosArray(0).Iniciado()
                    ComportamientosArray(0).HaIniciado = True
                    ComportamientosArray(0).Activo = True
                Else
                    ' With an owner the owner's entry is started; without one, Iniciar starts the
                    ' first current behaviour listed under the ID, which belongs to an earlier
                    ' action if one already uses the same ID.
                    Iniciar(AccionID, Sprite, Objeto)
                End If
            End If
        End Sub
        ''' <summary>
        ''' Takes an ID and files the behaviour under its owner and, when it starts a numbered
        ''' action, as that action's current behaviour; Sprite and Objeto are set last.
        ''' </summary>
        Public Shared Sub Agregar(ByVal Comportamiento As ComportamientoC, Optional Sprite As SpriteC = Nothing, Optional Objeto As ObjetoC = Nothing, _
                                  Optional AccionID As Integer = 0, Optional ComportamientoInicialDeAccion As Boolean = False, Optional Tocable As Boolean = False)
            Comportamiento.ID = IDComportamientoLibre()
            Comportamientos.Add(Comportamiento.ID, Comportamiento)
            If Not Sprite Is Nothing Then
                If Not ComportamientosSprites.ContainsKey(Sprite) Then
                    ComportamientosSprites.Add(Sprite, New List(Of ComportamientoC))
                End If
                ComportamientosSprites(Sprite).Add(Comportamiento)
            End If
            If Not Objeto Is Nothing Then
                If Not ComportamientosObjetos.ContainsKey(Objeto) Then
                    ComportamientosObjetos.Add(Objeto, New List(Of ComportamientoC))
                End If
                ComportamientosObjetos(Objeto).Add(Comportamiento)
            End If
            If AccionID <> 0 Then
                Comportamiento.AccionID = AccionID
                If ComportamientoInicialDeAccion Then
                    If Not Sprite Is Nothing Then
                        If Not ComportamientosSpritesAcciones.ContainsKey(Sprite) Then
                            ComportamientosSpritesAcciones.Add(Sprite, New Dictionary(Of Integer, ComportamientoC))
                        End If
                        ' If the sprite already has an action with this ID, the first one stays
                        ' recorded and the new one is not reachable by ID through the sprite.
                        If Not ComportamientosSpritesAcciones(Sprite).ContainsKey(AccionID) Then
                            ComportamientosSpritesAcciones(Sprite).Add(AccionID, Comportamiento)
                        End If
                    End If
                    If Not Objeto Is Nothing Then
                        If Not ComportamientosObjetosAcciones.ContainsKey(Objeto) Then
                            ComportamientosObjetosAcciones.Add(Objeto, New Dictionary(Of Integer, ComportamientoC))
                        End If
                        If Not ComportamientosObjetosAcciones(Objeto).ContainsKey(AccionID) Then
                            ComportamientosObjetosAcciones(Objeto).Add(AccionID, Comportamiento)
                        End If
                    End If
                    ' Unlike the per-owner tables, this list takes every chain with the ID.
                    If Not ComportamientosAcciones.ContainsKey(AccionID) Then
                        ComportamientosAcciones.Add(AccionID, New List(Of ComportamientoC))
                    End If
                    ComportamientosAcciones(AccionID).Add(Comportamiento)

                End If
            End If
            ' Touch IDs come from their own pool.
            If Tocable Then
                Comportamiento.IDTocable = IDComportamientoLibreTocable()
                ComportamientosTocables.Add(Comportamiento.IDTocable, Comportamiento)
            End If
            Comportamiento.Sprite = Sprite
            Comportamiento.Objeto = Objeto

        End Sub
        ''' <summary>
        ''' With an owner, the action must already be registered for it, since no ContainsKey check
        ''' guards the lookup; without one, only the first listed chain is started. HaTerminado is
        ''' cleared first so the next Terminar reports the end again.
        ''' </summary>
        Public Shared Sub Iniciar(ByVal AccionID As Integer, Optional Sprite As SpriteC = Nothing, Optional Objeto As ObjetoC = Nothing)
            If Sprite Is Nothing And Objeto Is Nothing Then
                If ComportamientosAcciones.ContainsKey(AccionID) Then
                    If ComportamientosAcciones(AccionID).Count > 0 Then

                        ComportamientosAcciones(AccionID)(0).HaTerminado = False
                        ComportamientosAcciones(AccionID)(0).Iniciado()
                        ComportamientosAcciones(AccionID)(0).HaIniciado = True
                        ComportamientosAcciones(AccionID)(0).Activo = True

                    End If
                End If
            Else
                If Not Sprite Is Nothing Then
                    ComportamientosSpritesAcciones(Sprite)(AccionID).HaTerminado = False
                    ComportamientosSpritesAcciones(Sprite)(AccionID).Iniciado()
                    ComportamientosSpritesAcciones(Sprite)(AccionID).HaIniciado = True
                    ComportamientosSpritesAcciones(Sprite)(AccionID).Activo = True
                    Return
                End If
                If Not Objeto Is Nothing Then
                    ComportamientosObjetosAcciones(Objeto)(AccionID).HaTerminado = False
                    ComportamientosObjetosAcciones(Objeto)(AccionID).Iniciado()
                    ComportamientosObjetosAcciones(Objeto)(AccionID).HaIniciado = True
                    ComportamientosObjetosAcciones(Objeto)(AccionID).Activo = True
                    Return
                End If
            End If
        End Sub
        ''' <summary>
        ''' Pausing only clears Activo, so Ejecutar skips the behaviour until it is resumed; without
        ''' an owner every chain with the ID is paused. When both Sprite and Objeto are given, only
        ''' the sprite is used.
        ''' </summary>
        Public Shared Sub Pausar(ByVal AccionID As Integer, Optional Sprite As SpriteC = Nothing, Optional Objeto As ObjetoC = Nothing)
            If Sprite Is Nothing And Objeto Is Nothing Then
                If ComportamientosAcciones.ContainsKey(AccionID) Then
                    Dim PosibleResidual As ComportamientoC() = ComportamientosAcciones(AccionID).ToArray()
                    For I As Integer = 0 To PosibleResidual.Length - 1
                        PosibleResidual(I).Activo = False
                    Next
                    PosibleResidual = Nothing
                End If
            Else
                If Not Sprite Is Nothing Then
                    If ComportamientosSpritesAcciones.ContainsKey(Sprite) AndAlso ComportamientosSpritesAcciones(Sprite).ContainsKey(AccionID) Then
                        ComportamientosSpritesAcciones(Sprite)(AccionID).Activo = False
                    End If
                Else
                    If Not Objeto Is Nothing Then
                        If ComportamientosObjetosAcciones.ContainsKey(Objeto) AndAlso ComportamientosObjetosAcciones(Objeto).ContainsKey(AccionID) Then
                            ComportamientosObjetosAcciones(Objeto)(AccionID).Activo = False
                        End If
                    End If
                End If
            End If
        End Sub
        ''' <summary>
        ''' A behaviour never started gets HaIniciado and Activo set before Iniciado runs, so the
        ''' callback already sees it as started; one already started is only reactivated.
        ''' </summary>
        Public Shared Sub Resumir(ByVal AccionID As Integer, Optional Sprite As SpriteC = Nothing, Optional Objeto As ObjetoC = Nothing)
            If Sprite Is Nothing And Objeto Is Nothing Then
                If ComportamientosAcciones.ContainsKey(AccionID) Then
                    Dim PosibleResidual As ComportamientoC() = ComportamientosAcciones(AccionID).ToArray()
                    For I As Integer = 0 To PosibleResidual.Length - 1
                        If Not PosibleResidual(I).HaIniciado Then
                            PosibleResidual(I).HaIniciado = True
                            PosibleResidual(I).Activo = True
                            PosibleResidual(I).Iniciado()
                        Else
                            PosibleResidual(I).Activo = True
                        End If
                    Next
                    PosibleResidual = Nothing
                End If
            Else
                If Not Sprite Is Nothing Then
                    If ComportamientosSpritesAcciones.ContainsKey(Sprite) AndAlso ComportamientosSpritesAcciones(Sprite).ContainsKey(AccionID) Then
                        If Not ComportamientosSpritesAcciones(Sprite)(AccionID).HaIniciado Then
                            ComportamientosSpritesAcciones(Sprite)(AccionID).HaIniciado = True
                            ComportamientosSpritesAcciones(Sprite)(AccionID).Activo = True
                            ComportamientosSpritesAcciones(Sprite)(AccionID).Iniciado()
                        Else
                            ComportamientosSpritesAcciones(Sprite)(AccionID).Activo = True
                        End If
                    End If
                Else
                    If Not Objeto Is Nothing Then
                        If ComportamientosObjetosAcciones.ContainsKey(Objeto) AndAlso ComportamientosObjetosAcciones(Objeto).ContainsKey(AccionID) Then
                            If Not ComportamientosObjetosAcciones(Objeto)(AccionID).HaIniciado Then
                                ComportamientosObjetosAcciones(Objeto)(AccionID).HaIniciado = True
                                ComportamientosObjetosAcciones(Objeto)(AccionID).Activo = True
                                ComportamientosObjetosAcciones(Objeto)(AccionID).Iniciado()
                            Else
                                ComportamientosObjetosAcciones(Objeto)(AccionID).Activo = True
                            End If
                        End If
                    End If
                End If
            End If
        End Sub
        Public Shared Sub Terminar(ByVal AccionID As Integer, Optional Sprite As SpriteC = Nothing, Optional Objeto As ObjetoC = Nothing)
            If Sprite Is Nothing And Objeto Is Nothing Then
                If ComportamientosAcciones.ContainsKey(AccionID) Then
                    ' The list is copied first because Terminar can move a chain to its successor
                    ' through Siguiente, which removes from and adds to this same list.
                    Dim PosibleResidual As ComportamientoC() = ComportamientosAcciones(AccionID).ToArray()
                    For I As Integer = 0 To PosibleResidual.Length - 1
                        PosibleResidual(I).Terminar()
                    Next
                    PosibleResidual = Nothing
                End If
            Else
                If Not Sprite Is Nothing Then
                    If ComportamientosSpritesAcciones.ContainsKey(Sprite) AndAlso ComportamientosSpritesAcciones(Sprite).ContainsKey(AccionID) Then
                        ComportamientosSpritesAcciones(Sprite)(AccionID).Terminar()
                    End If
                Else
                    If Not Objeto Is Nothing Then
                        If ComportamientosObjetosAcciones.ContainsKey(Objeto) AndAlso ComportamientosObjetosAcciones(Objeto).ContainsKey(AccionID) Then
                            ComportamientosObjetosAcciones(Objeto)(AccionID).Terminar()
                        End If
                    End If
                End If
            End If
        End Sub
        ''' <summary>
        ''' A behaviour with a sprite reacts only to touches inside its rectangle; one without a
        ''' sprite reacts to every touch. Iniciado runs whether or not the behaviour is active.
        ''' </summary>
        Public Shared Sub ToqueEmpieza()
            For ID As Integer = 1 To ComportamientosTotalTocables
                If ComportamientosTocables.ContainsKey(ID) Then
                    If Not ComportamientosTocables(ID).Sprite Is Nothing Then
                        If ComportamientosTocables(ID).Sprite.Rectangulo.Contains(MotorD.ToqueX, MotorD.ToqueY) Then
                            ComportamientosTocables(ID).Tocado = True
                            ComportamientosTocables(ID).Iniciado()
                        End If
                    Else
                        ComportamientosTocables(ID).Tocado = True
                        ComportamientosTocables(ID).Iniciado()
                    End If
                End If
            Next
        End Sub
        Public Shared Sub ToqueMueve()
            For ID As Integer = 1 To ComportamientosTotalTocables
                If ComportamientosTocables.ContainsKey(ID) Then
                    If ComportamientosTocables(ID).Tocado Then
                        ' Each touch move calls Ejecutar on the touched behaviours, in addition to
                        ' the calls ComportamientosD.Ejecutar makes for active ones.
                        ComportamientosTocables(ID).Ejecutar()
                    End If
                End If
            Next
        End Sub
        Public Shared Sub ToqueTermina()
            For ID As Integer = 1 To ComportamientosTotalTocables
                If ComportamientosTocables.ContainsKey(ID) Then
                    If ComportamientosTocables(ID).Tocado Then
                        ' Terminado runs while Tocado is still True; the flag is cleared
                        ' afterwards.
                        ComportamientosTocables(ID).Terminado()
                        ComportamientosTocables(ID).Tocado = False
                    End If
                End If
            Next
        End Sub
        ''' <summary>
        ''' Runs every active behaviour once, in ID order; the upper bound is read once, so
        ''' behaviours created during the loop with a new highest ID wait for the next call.
        ''' </summary>
        Public Shared Sub Ejecutar()
            For I As Integer = 1 To ComportamientosTotal
                If Comportamientos.ContainsKey(I) Then
                    If Comportamientos(I).Activo Then
                        Comportamientos(I).Ejecutar()
                    End If
                End If
            Next
        End Sub
        ''' <summary>
        ''' Moves a chain to its successor: the successor replaces this behaviour in the action
        ''' tables, then starts with HaIniciado and Activo set and HaTerminado cleared. A used-up
        ''' successor (Veces 0) that is Persistente still becomes current but is not started, so the
        ''' action can be started again later; one that is neither is ignored.
        ''' </summary>
        Private Shared Sub Siguiente(ID As Integer)
            If Comportamientos.ContainsKey(ID) Then
                If Not Comportamientos(ID).SiguienteComportamiento Is Nothing Then
                    ' Trace of [A, B] with Veces 2: A ends and drops to 1, B starts; B ends and
                    ' drops to 1, A starts; A ends at 0, B starts and A is destroyed; B ends at 0,
                    ' A is used up so nothing follows, and B is destroyed. Each runs twice.
                    If Not Comportamientos(ID).SiguienteComportamiento.Veces = 0 Or Comportamientos(ID).SiguienteComportamiento.Persistente Then
                        If Comportamientos(ID).AccionID <> 0 Then
                            If ComportamientosAcciones.ContainsKey(Comportamientos(ID).AccionID) Then
                                If ComportamientosAcciones(Comportamientos(ID).AccionID).Contains(Comportamientos(ID)) Then
                                    ComportamientosAcciones(Comportamientos(ID).AccionID).Remove(Comportamientos(ID))
                                    ComportamientosAcciones(Comportamientos(ID).AccionID).Add(Comportamientos(ID).SiguienteComportamiento)
                                End If
                            End If
                            If Not Comportamientos(ID).Sprite Is Nothing Then
                                If ComportamientosSpritesAcciones.ContainsKey(Comportamientos(ID).Sprite) Then
                                    If ComportamientosSpritesAcciones(Comportamientos(ID).Sprite).ContainsKey(Comportamientos(ID).AccionID) Then
                                        ComportamientosSpritesAcciones(Comportamientos(ID).Sprite).Remove(Comportamientos(ID).AccionID)
                                        ComportamientosSpritesAcciones(Comportamientos(ID).Sprite).Add(Comportamientos(ID).AccionID, Comportamientos(ID).SiguienteComportamiento)
                                    End If
                                End If
                            End If
                            If Not Comportamientos(ID).Objeto Is Nothing Then
                                If ComportamientosObjetosAcciones.ContainsKey(Comportamientos(ID).Objeto) Then
                                    If ComportamientosObjetosAcciones(Comportamientos(ID).Objeto).ContainsKey(Comportamientos(ID).AccionID) Then
                                        ComportamientosObjetosAcciones(Comportamientos(ID).Objeto).Remove(Comportamientos(ID).AccionID)
                                        ComportamientosObjetosAcciones(Comportamientos(ID).Objeto).Add(Comportamientos(ID).AccionID, Comportamientos(ID).SiguienteComportamiento)
                                    End If
                                End If
                            End If
                        End If
                        If Not Comportamientos(ID).SiguienteComportamiento.Veces = 0 Then
                            Comportamientos(ID).SiguienteComportamiento.HaIniciado = True
                            Comportamientos(ID).SiguienteComportamiento.HaTerminado = False
                            Comportamientos(ID).SiguienteComportamiento.Activo = True
                            Comportamientos(ID).SiguienteComportamiento.Iniciado()
                        End If
                    End If
                End If
            End If
        End Sub
        ''' <summary>
        ''' Removes a behaviour from the ID, action and touch tables and frees its IDs. An action
        ''' entry is removed only if it points to this very behaviour, so deleting a member that is
        ''' not current keeps the chain reachable. The type, sprite and object lists are left alone;
        ''' Destruir removes it from those first.
        ''' </summary>
        Private Shared Sub Eliminar(ID As Integer)
            If Comportamientos.ContainsKey(ID) Then
                If Comportamientos(ID).AccionID <> 0 Then
                    If ComportamientosAcciones.ContainsKey(Comportamientos(ID).AccionID) Then
                        If ComportamientosAcciones(Comportamientos(ID).AccionID).Contains(Comportamientos(ID)) Then
                            ComportamientosAcciones(Comportamientos(ID).AccionID).Remove(Comportamientos(ID))
                            ' An action ID with no chain left is dropped, so later calls with it
                            ' find nothing.
                            If ComportamientosAcciones(Comportamientos(ID).AccionID).Count = 0 Then
                                ComportamientosAcciones.Remove(Comportamientos(ID).AccionID)
                            End If
                        End If
                    End If
                    If Not Comportamientos(ID).Sprite Is Nothing Then
                        If ComportamientosSpritesAcciones.ContainsKey(Comportamientos(ID).Sprite) Then
                            If ComportamientosSpritesAcciones(Comportamientos(ID).Sprite).ContainsKey(Comportamientos(ID).AccionID) AndAlso ComportamientosSpritesAcciones(Comportamientos(ID).Sprite)(Comportamientos(ID).AccionID) Is Comportamientos(ID) Then
                                ComportamientosSpritesAcciones(Comportamientos(ID).Sprite).Remove(Comportamientos(ID).AccionID)
                                If ComportamientosSpritesAcciones(Comportamientos(ID).Sprite).Count = 0 Then
                                    ComportamientosSpritesAcciones.Remove(Comportamientos(ID).Sprite)
                                End If
                            End If
                        End If
                    End If
                    If Not Comportamientos(ID).Objeto Is Nothing Then
                        If ComportamientosObjetosAcciones.ContainsKey(Comportamientos(ID).Objeto) Then
                            If ComportamientosObjetosAcciones(Comportamientos(ID).Objeto).ContainsKey(Comportamientos(ID).AccionID) AndAlso ComportamientosObjetosAcciones(Comportamientos(ID).Objeto)(Comportamientos(ID).AccionID) Is Comportamientos(ID) Then
                                ComportamientosObjetosAcciones(Comportamientos(ID).Objeto).Remove(Comportamientos(ID).AccionID)
                                If ComportamientosObjetosAcciones(Comportamientos(ID).Objeto).Count = 0 Then
                                    ComportamientosObjetosAcciones.Remove(Comportamientos(ID).Objeto)
                                End If
                            End If
                        End If
                    End If
                End If
                If Not Comportamientos(ID).Sprite Is Nothing Then
                    Comportamientos(ID).Sprite = Nothing
                End If
                If Not Comportamientos(ID).Objeto Is Nothing Then
                    Comportamientos(ID).Objeto = Nothing
                End If
                ListaIDsComportamientosDisponibles.Enqueue(ID)
                If Comportamientos(ID).IDTocable <> 0 Then
                    ListaIDsComportamientosDisponiblesTocables.Enqueue(Comportamientos(ID).IDTocable)
                    ComportamientosTocables.Remove(Comportamientos(ID).IDTocable)
                End If
                Comportamientos.Remove(ID)
            End If
        End Sub
        Public Shared Sub LimpiarComportamientos()
            ' Destroys every registered behaviour, running Terminado for unfinished ones. IDs
            ' start at 1, so index 0 never matches.
            For ID As Integer = 0 To ComportamientosTotal
                If Comportamientos.ContainsKey(ID) Then
                    Comportamientos(ID).Destruir()
                End If
            Next
        End Sub

        ''' <summary>
        ''' Base for behaviours: Iniciado runs when a run starts, Ejecutar on each
        ''' ComportamientosD.Ejecutar pass while active and on touch moves, Terminado once when a
        ''' run ends or the behaviour is destroyed. Terminar ends a run.
        ''' </summary>
        Public MustInherit Class ComportamientoC
            Public Nombre As String = ""
            ''' <summary>
            ''' Assigned by Agregar; a behaviour created but never added keeps 0.
            ''' </summary>
            Friend ID As Integer
            Friend IDTocable As Integer
            ''' <summary>
            ''' 0 when the behaviour is not part of a numbered action.
            ''' </summary>
            Friend AccionID As Integer
            Public Sprite As SpriteC
            Public Objeto As ObjetoC
            Public Actualizable As MotorD.ActualizablesD.ActualizableC
            Public Encapsulado As MotorD.EncapsuladosD.EncapsuladoC
            ''' <summary>
            ''' Activo decides whether Ejecutar runs it, HaIniciado whether Resumir still has to
            ''' call Iniciado, and HaTerminado keeps the end from being reported twice.
            ''' </summary>
            Friend Activo, HaIniciado, HaTerminado As Boolean
            ''' <summary>
            ''' Runs left for this behaviour: -1 endless, 0 used up.
            ''' </summary>
            Friend Veces As Integer
            Public SiguienteComportamiento As ComportamientoC
            ''' <summary>
            ''' When True, a used-up behaviour stays registered instead of being destroyed.
            ''' </summary>
            Public Persistente As Boolean
            Friend Tocado As Boolean
            Public MustOverride Sub Iniciado()
            Public MustOverride Sub Ejecutar()
            Public MustOverride Sub Terminado()
            Public Sub Terminar()
                ' HaTerminado makes Terminado and the AccionTerminada notice run once per run;
                ' it is reset wherever a run starts: Iniciar, Siguiente and a repeat in place below.
                If Not HaTerminado Then
                    Terminado()
                    If Me.AccionID <> 0 Then
                        If Not Me.Actualizable Is Nothing Then
                            Me.Actualizable.AccionTerminada(Me.AccionID)
                        End If
                    End If
                End If
                ' From here the behaviour is inactive unless the repeat below reactivates it.
                HaTerminado = True
                Activo = False
                ' In a chain, one run is counted and control passes to the successor; with Veces
                ' already 0 nothing follows.
                If Not SiguienteComportamiento Is Nothing Then
                    If Veces = -1 Then
                        MotorD.ComportamientosD.Siguiente(ID)
                    Else
                        If Veces > 0 Then
                            Veces -= 1
                            MotorD.ComportamientosD.Siguiente(ID)
                        End If
                    End If
                Else
                    ' Without a successor the behaviour repeats in place without calling Iniciado
                    ' again: with Veces 3 it is reactivated at 2 and at 1, then stays inactive at
                    ' 1.
                    If Veces = -1 Then
                        HaTerminado = False
                        Activo = True
                    Else
                        If Veces > 1 Then
                            Veces -= 1
                            HaTerminado = False
                            Activo = True
                        End If
                    End If
                End If
                ' Only a non-persistent behaviour that has used every run is destroyed; an endless
                ' one (-1) never is.
                If Not Persistente And Veces = 0 Then
                    Me.Destruir()
                End If
            End Sub
            ''' <summary>
            ''' Reports the end if it was not reported yet, then unregisters from the type list, the
            ''' owner list and, through Eliminar, every other table. The type entry exists because
            ''' the constructor created it.
            ''' </summary>
            Public Sub Destruir()
                If Not HaTerminado Then
                    Terminado()
                    If Me.AccionID <> 0 Then
                        If Not Me.Actualizable Is Nothing Then
                            Me.Actualizable.AccionTerminada(Me.AccionID)
                        End If
                    End If
                End If
                HaTerminado = True
                SiguienteComportamiento = Nothing
                Persistente = False
                Actualizable = Nothing
                MotorD.ComportamientosD.ComportamientosTipo(Nombre).Remove(Me)
                If Not Sprite Is Nothing Then
                    MotorD.ComportamientosD.ComportamientosSprites(Sprite).Remove(Me)
                End If
                If Not Objeto Is Nothing Then
                    MotorD.ComportamientosD.ComportamientosObjetos(Objeto).Remove(Me)
                End If
                MotorD.ComportamientosD.Eliminar(ID)
                Sprite = Nothing
                Objeto = Nothing

            End Sub

            ''' <summary>
            ''' Registers by runtime class name at construction; the ID and owner come later from
            ''' Agregar.
            ''' </summary>
            Public Sub New()
                Me.Nombre = Me.GetType().Name()
                If MotorD.ComportamientosD.ComportamientosTipo.ContainsKey(Nombre) Then
                    MotorD.ComportamientosD.ComportamientosTipo(Nombre).Add(Me)
                Else
                    MotorD.ComportamientosD.ComportamientosTipo.Add(Nombre, New List(Of ComportamientoC) From {Me})
                End If

            End Sub
        End Class

    End Class

    Public Class DispositivoD
        Public Shared Tipo As String
        Public Shared Ancho As Integer
        Public Shared Alto As Integer

    End Class

    ''' <summary>
    ''' Base for scenes. MotorD.EscenaActual holds the current one, and its NuevoFotogramaInterno
    ''' performs a pending change requested through MotorD.CambiarEscena. Subclasses implement
    ''' building, importing, teardown, per-frame logic and touch handling.
    ''' </summary>
    Public MustInherit Class EscenaC
        ''' <summary>
        ''' Created when UsarPad becomes True, and destroyed when it becomes False or the scene is
        ''' torn down.
        ''' </summary>
        Public PadBotonesSprites As PadBotonesSpritesC
        Private mUsarPad As Boolean
        ''' <summary>
        ''' Set after ConstruirEscena during a scene change.
        ''' </summary>
        Public EscenaConstruida As Boolean = False

        ''' <summary>
        ''' With loading enabled, the first call after the request shows the loading sprite and sets
        ''' this, and the change runs on the next call. The flag belongs to the outgoing scene, so
        ''' each scene instance shows it at most once.
        ''' </summary>
        Private EscenaLoadingMostrado As Boolean

        ''' <summary>
        ''' Request fields set by MotorD.CambiarEscena and read by CambiarEscenaInterno.
        ''' </summary>
        Public EscenaHayQueCambiar As Boolean
        Public EscenaCambiarHacerLimpieza As Boolean
        Public EscenaCambiarLimpiarAudio As Boolean
        Public EscenaCambiarNombre As String
        Public EscenaInstanciaACargarOpcional As EscenaC

        Protected NombreArchivo As String
        Public NombreEscena As String
        ''' <summary>
        ''' Shared and set by Importar; it selects the assembly for owner-less scene actions, while
        ''' sprite records use MotorD.CSharp. CambiarEscenaInterno passes MotorD.CSharp, so the two
        ''' agree there.
        ''' </summary>
        Public Shared CSharp As Boolean
        Public MustOverride Sub EscenaImportada()
        Public MustOverride Sub ConstruirEscena()
        Public MustOverride Sub DestruirEscena()
        Public MustOverride Sub NuevoFotograma()
        Public MustOverride Sub ToqueEmpieza(X As Single, Y As Single, ID As Integer)
        Public MustOverride Sub ToqueMueve(X As Single, Y As Single, ID As Integer)
        Public MustOverride Sub ToqueTermina(X As Single, Y As Single, ID As Integer)
        Protected Sub New()
        End Sub

        ''' <summary>
        ''' Turning it on creates the pad navigator once; turning it off destroys the navigator and
        ''' drops the reference.
        ''' </summary>
        Public Property UsarPad() As Boolean

            Get
                Return mUsarPad
            End Get
            Set(ByVal value As Boolean)
                If Not value = mUsarPad Then
                    If value Then
                        If PadBotonesSprites Is Nothing Then
                            PadBotonesSprites = New PadBotonesSpritesC
                        End If
                    Else
                        If Not PadBotonesSprites Is Nothing Then
                            PadBotonesSprites.Destruir()
                            PadBotonesSprites = Nothing
                        End If
                    End If
                    mUsarPad = value
                End If
            End Set
        End Property

        Public Sub ConstruirEscenaInterno()
            ' The camera returns to the origin before the new scene builds.
            MotorD.MotorBase.Camara.X = 0
            MotorD.MotorBase.Camara.Y = 0
        End Sub
        Public Overridable Sub ConstruirJuego(ByRef AnchoJuego As Integer, ByRef AltoJuego As Integer)
        End Sub

        Public Overridable Sub PadMueve(X As Single, Y As Single)
            ' Pad input goes to the navigator only while UsarPad is True, which is when
            ' PadBotonesSprites exists.
            If mUsarPad Then
                PadBotonesSprites.Mover(X, Y)
            End If
        End Sub
        Public Overridable Sub PadBotonA(Pulsado As Boolean)
            If mUsarPad Then
                ' Only the press runs the function, not the release.
                If Pulsado Then
                    PadBotonesSprites.AccionarBoton()
                End If
            End If
        End Sub
        Public Overridable Sub PadBotonB(Pulsado As Boolean)

        End Sub
        Public Overridable Sub PadBotonC(Pulsado As Boolean)

        End Sub
        Public Overridable Sub PadBotonD(Pulsado As Boolean)

        End Sub
        Public Overridable Sub PadBotonStart(Pulsado As Boolean)

        End Sub
        Public Overridable Sub PadBotonSelect(Pulsado As Boolean)

        End Sub
        Public Overridable Sub CambioEstadoAccion(AccionID As Integer, Estado As Integer)

        End Sub
        ''' <summary>
        ''' Hook run by CambiarEscenaInterno just before MotorD.HacerLimpieza when cleanup was
        ''' requested.
        ''' </summary>
        Public Overridable Sub HacerLimpieza()

        End Sub
        <EditorBrowsable(EditorBrowsableState.Never)>
        Public Shared Sub DestruirSpritesResiduales()
            ' Removes sprites queued by SpriteC.Destruir from their name lists; a list left empty
            ' stays under its name.
            Dim ElSprite As SpriteC
            If MotorD.SpritesADestruir.Count > 0 Then
                For Each ElSprite In MotorD.SpritesADestruir
                    If MotorD.Sprites.ContainsKey(ElSprite.Nombre) Then
                        If MotorD.Sprites(ElSprite.Nombre).Contains(ElSprite) Then
                            MotorD.Sprites(ElSprite.Nombre).Remove(ElSprite)
                        End If
                    End If
                Next
                MotorD.SpritesADestruir.Clear()
            End If
        End Sub

        ''' <summary>
        ''' Adds an action with no sprite or object; it cannot be touch-enabled.
        ''' </summary>
        Public Shared Sub AccionAgregar(ByVal ComportamientosArray() As MotorD.ComportamientosD.ComportamientoC, Optional AccionID As Integer = 0, Optional Iniciar As Boolean = True, Optional Persistente As Boolean = False, Optional Veces As Integer = 1)
            MotorD.ComportamientosD.AgregarAccion(ComportamientosArray, Nothing, Nothing, AccionID, Iniciar, Persistente, Veces)
        End Sub

        ''' <summary>
        ''' Steps in order: read and deserialize the data file, create the records marked EnEscena
        ''' and store the others as definitions, build owner-less actions, set lights, raise
        ''' SpriteCreado on every sprite, then call EscenaImportada on the current scene. Sprites
        ''' made in ConstruirEscena also get SpriteCreado here.
        ''' </summary>
        Public Sub Importar(ArchivoEscena As String, Optional AccionesCSharp As Boolean = False)
            CSharp = AccionesCSharp
            ' A scene named "nivel1" reads "/Application/Data/nivel1.dat".
            NombreArchivo = "/Application/Data/" & ArchivoEscena & ".dat"
            'Borramos todos los objetos definidos
            MotorD.SpritesDefinidos.Clear()

            Dim stream = File.OpenRead(NombreArchivo)
            Dim serializer As New XmlSerializer(GetType(EscenaInfoC))
            ' A file containing a DTD makes the reader throw, since DTD processing is prohibited,
            ' and no resolver is set.
            Dim Resultado As EscenaInfoC = serializer.Deserialize(XmlReader.Create(stream, New XmlReaderSettings With {.DtdProcessing = DtdProcessing.Prohibit, .XmlResolver = Nothing}))
            stream.Close()
            stream.Dispose()

            NombreEscena = Resultado.Nombre

            MotorD.MotorBase.OrdenarDibujado = Resultado.OrdenDibujado

            For Each ElSpriteInfo In Resultado.Sprites
                If ElSpriteInfo.EnEscena Then
                    If ElSpriteInfo.Objeto.Equals("") Then
                        ' Sprites are made without SpriteCreado; it is raised further down once
                        ' every sprite exists.
                        ElSpriteInfo.CrearSprite(Nothing, Nothing, False)
                    Else
                        ElSpriteInfo.CrearObjeto()
                    End If
                Else
                    If ElSpriteInfo.Objeto.Equals("") Then
                        If Not MotorD.SpritesDefinidos.ContainsKey(ElSpriteInfo.Nombre) Then
                            MotorD.SpritesDefinidos.Add(ElSpriteInfo.Nombre, ElSpriteInfo)
                        End If
                    Else
                        If Not MotorD.ObjetosDefinidos.ContainsKey(ElSpriteInfo.Nombre) Then
                            MotorD.ObjetosDefinidos.Add(ElSpriteInfo.Nombre, ElSpriteInfo)
                        End If
                    End If

                End If

            Next

            If Not Resultado.Acciones Is Nothing Then

                For Each LaAccion In Resultado.Acciones
                    Dim ComportamientosList As New List(Of MotorD.ComportamientosD.ComportamientoC)
                    For Each ElComportamiento In LaAccion.Comps.OrderBy(Function(b) b.IndiceComportamiento)
                        Dim ElComportamientoObjeto As Object
                        ' There is no Try block here, so a missing Tipo, or a missing Value for
                        ' Single or Boolean, throws NullReferenceException and ends the import.
                        Dim Parametros As New List(Of Object)
                        If Not ElComportamiento.ParametrosConstructor Is Nothing Then
                            For Each ElParametro In ElComportamiento.ParametrosConstructor.OrderBy(Function(p) p.Indice)
                                ' An unparsable Int32 becomes 0. Single parses with the
                                ' invariant culture and becomes 0 on failure. Boolean is True
                                ' only for "true" in any letter case. An unknown Tipo adds no
                                ' argument, which shifts the ones after it.
                                If ElParametro.Tipo.Equals("Int32") Then
                                    Dim ValorInt32 As Integer = 0
                                    Integer.TryParse(ElParametro.Value, ValorInt32)
                                    Parametros.Add(ValorInt32)
                                ElseIf ElParametro.Tipo.Equals("Single") Then
                                    If ElParametro.Value.Equals("") Then ElParametro.Value = "0"
                                    Dim ValorSingle As Single = 0
                                    Single.TryParse(ElParametro.Value, Globalization.NumberStyles.Float, Globalization.CultureInfo.InvariantCulture, ValorSingle)
                                    Parametros.Add(ValorSingle)
                                ElseIf ElParametro.Tipo.Equals("Boolean") Then
                                    If ElParametro.Value.ToLower.Equals("true") Then
                                        Parametros.Add(True)
                                    Else
                                        Parametros.Add(False)
                                    End If
                                ElseIf ElParametro.Tipo.Equals("String") Then
                                    Parametros.Add(ElParametro.Value)
                                End If
                            Next
                        End If
                        Dim ElComportamientoType As Type
                        If CSharp Then
                            Dim SharpGame = System.Reflection.Assembly.Load("GameC")
                            ' throwOnError is True, so an unknown behaviour class throws
                            ' TypeLoadException and ends the import, whereas sprite records skip
                            ' unknown classes.
                            ElComportamientoType = SharpGame.GetType("GameC." & ElComportamiento.Nombre, True)
                        Else
                            Dim VBGame = System.Reflection.Assembly.Load("GameV")
                            ElComportamientoType = VBGame.GetType("GameV." & ElComportamiento.Nombre, True)
                        End If
                        If Parametros.Count = 0 Then
                            ElComportamientoObjeto = Activator.CreateInstance(ElComportamientoType)
                        Else
                            ElComportamientoObjeto = Activator.CreateInstance(ElComportamientoType, Parametros.ToArray)
                        End If
                        ' The created object is converted to ComportamientoC as it is added; any
                        ' other class throws InvalidCastException.
                        ComportamientosList.Add(ElComportamientoObjeto)
                    Next
                    ' Actions with no owner and no touch, as in EscenaC.AccionAgregar.
                    MotorD.ComportamientosD.AgregarAccion(ComportamientosList.ToArray, Nothing, Nothing, LaAccion.AccionID, LaAccion.Iniciar, LaAccion.Persistente, LaAccion.Veces, False)

                Next
            End If

            If Not Resultado.Luz3D Is Nothing Then
                Dim ElemLuz3D As LuzInfoC = Resultado.Luz3D
                ' The final True marks the 3D light; 2D lights pass False and their index.
                MotorD.MotorBase.LuzDesdeFloats(ElemLuz3D.R, ElemLuz3D.G, ElemLuz3D.B, ElemLuz3D.X, ElemLuz3D.Y, ElemLuz3D.Z, ElemLuz3D.Modo, ElemLuz3D.Distancia, True)
                ElemLuz3D = Nothing
            End If
            If Not Resultado.Luces2D Is Nothing Then
                If Resultado.Luces2D.Length > 0 Then
                    Dim ElemLuz2D As LuzInfoC
                    For J = 0 To Resultado.Luces2D.Length - 1
                        ElemLuz2D = Resultado.Luces2D(J)
                        MotorD.MotorBase.LuzDesdeFloats(ElemLuz2D.R, ElemLuz2D.G, ElemLuz2D.B, ElemLuz2D.X, ElemLuz2D.Y, ElemLuz2D.Z, ElemLuz2D.Modo, ElemLuz2D.Distancia, False, J)
                        ElemLuz2D = Nothing
                    Next J
                End If
            End If

            Dim ListaDeSprites As ListaSpritesC
            Dim ElSprite As SpriteC

            ' For each sprite, the encapsulado's handler runs before the actualizable's.
            For Each ListaDeSprites In MotorD.Sprites.Values
                For Each ElSprite In ListaDeSprites
                    If Not ElSprite.Encapsulado Is Nothing Then
                        ElSprite.Encapsulado.SpriteCreado()
                    End If
                    If Not ElSprite.Actualizable Is Nothing Then
                        ElSprite.Actualizable.SpriteCreado()
                    End If

                Next
            Next

            ' Called on MotorD.EscenaActual rather than Me; the two are the same when
            ' CambiarEscenaInterno calls Importar.
            MotorD.EscenaActual.EscenaImportada()

        End Sub
        <EditorBrowsable(EditorBrowsableState.Never)>
        Public Sub DestruirEscenaInterno()
            ' Pad elements go first, destroying their Destruible sprites.
            If Not PadBotonesSprites Is Nothing Then
                PadBotonesSprites.Destruir()
                PadBotonesSprites = Nothing
            End If

            Dim ListaDeSprites As List(Of SpriteC)
            Dim ElSprite As SpriteC
            ' All sprites are collected before any is destroyed, and the name table is cleared
            ' afterwards; the entries queued in SpritesADestruir stay for
            ' DestruirSpritesResiduales.
            Dim TodosLosSprites As New List(Of SpriteC)

            For Each ListaDeSprites In MotorD.Sprites.Values
                For Each ElSprite In ListaDeSprites
                    TodosLosSprites.Add(ElSprite)
                Next
            Next

            For Each ElSprite In TodosLosSprites
                ElSprite.Destruir()
            Next

            TodosLosSprites.Clear()
            TodosLosSprites = Nothing
            MotorD.Sprites.Clear()

        End Sub
        <EditorBrowsable(EditorBrowsableState.Never)>
        Public Sub NuevoFotogramaInterno()
            ' Runs on the current scene; a scene change replaces MotorD.EscenaActual while this
            ' call is still running on the old scene.
            If EscenaHayQueCambiar Then
                If MotorD.LoadingAlCambiarDeEscena Then
                    If Not EscenaLoadingMostrado Then
                        MotorD.MostrarLoading()
                        EscenaLoadingMostrado = True
                    Else
                        CambiarEscenaInterno()
                    End If

                Else
                    CambiarEscenaInterno()
                End If

            End If
            ' Copies the pending top-touch setting once per call, so it does not change halfway
            ' through a frame's touch handling.
            If EngineD.MotorD.ToqueSuperiorValor <> EngineD.MotorD.ToqueSuperiorNuevoValor Then
                EngineD.MotorD.ToqueSuperiorValor = EngineD.MotorD.ToqueSuperiorNuevoValor

            End If

        End Sub
        <EditorBrowsable(EditorBrowsableState.Never)>
        Private Sub CambiarEscenaInterno()
            ' The order is the old scene's DestruirEscena, then DestruirEscenaInterno, then
            ' optional cleanup, then the new instance, its camera reset, ConstruirEscena,
            ' EscenaConstruida and Importar. The name is read before cleanup, and the code keeps
            ' running on the old instance after EscenaActual is replaced.
            NombreEscena = EscenaCambiarNombre

            MotorD.EscenaActual.DestruirEscena()
            MotorD.EscenaActual.DestruirEscenaInterno()

            Dim NombreEscenaAImportar = EscenaCambiarNombre

            If EscenaCambiarHacerLimpieza Then
                HacerLimpieza()
                MotorD.HacerLimpieza(EscenaCambiarLimpiarAudio)
            End If
            If Not EscenaInstanciaACargarOpcional Is Nothing Then
                MotorD.EscenaActual = EscenaInstanciaACargarOpcional
            Else
                ' A name with no matching class gives EscenaDummyC, which does nothing; Importar
                ' still runs with that name when it is not empty.
                MotorD.EscenaActual = MotorD.CrearInstanciaDeEscena(EscenaCambiarNombre)

                If MotorD.EscenaActual Is Nothing Then
                    MotorD.EscenaActual = New EscenaDummyC
                End If
            End If

            MotorD.EscenaActual.ConstruirEscenaInterno()
            ' ConstruirEscena runs before Importar, so the sprites it creates exist when Importar
            ' raises SpriteCreado.
            MotorD.EscenaActual.ConstruirEscena()
            MotorD.EscenaActual.EscenaConstruida = True
            If Not NombreEscenaAImportar.Equals("") Then
                MotorD.EscenaActual.Importar(NombreEscenaAImportar, MotorD.CSharp)
            End If
            ' Clears the request on the old scene, which is no longer current.
            EscenaHayQueCambiar = False
        End Sub

    End Class

    <EditorBrowsable(EditorBrowsableState.Never)>
    Friend Class EscenaDummyC
        Inherits EscenaC
        Public Sub New()
            MyBase.New()
        End Sub
        Public Overrides Sub NuevoFotograma()

        End Sub

        Public Overrides Sub EscenaImportada()

        End Sub

        Public Overrides Sub ConstruirEscena()

        End Sub

        Public Overrides Sub DestruirEscena()

        End Sub

        Public Overrides Sub ToqueEmpieza(X As Single, Y As Single, ID As Integer)

        End Sub

        Public Overrides Sub ToqueMueve(X As Single, Y As Single, ID As Integer)

        End Sub

        Public Overrides Sub ToqueTermina(X As Single, Y As Single, ID As Integer)

        End Sub
    End Class

    Public Class Audio
        ''' <summary>
        ''' Every method adds "/Application/Sonido/" in front of the file name given.
        ''' </summary>
        Public Shared Sub Detener_Musica()
            MotorAudio.MotorAudio.DetenerMusica()
        End Sub
        Public Shared Sub ReproducirEfecto(Archivo As String)
            Archivo = "/Application/Sonido/" & Archivo
            MotorAudio.MotorAudio.ReproducirEfecto(Archivo)
        End Sub
        ''' <summary>
        ''' Carga y reproduce la música indicada.
        ''' </summary>
        ''' <param name="Archivo"></param>
        Public Shared Sub ReproducirMusica(Archivo As String)
            Archivo = "/Application/Sonido/" & Archivo
            ' The music is loaded again before each play.
            MotorAudio.MotorAudio.CargarMusica(Archivo)
            MotorAudio.MotorAudio.ReproducirMusica(Archivo)
        End Sub
        ''' <summary>
        ''' Carga el efecto para su posterior reproducción.
        ''' </summary>
        ''' <param name="Archivo"></param>
        Public Shared Sub CargarEfecto(Archivo As String)
            Archivo = "/Application/Sonido/" & Archivo
            MotorAudio.MotorAudio.CargarEfecto(Archivo)
        End Sub
        Public Shared Sub CargarMusica(Archivo As String)
            Archivo = "/Application/Sonido/" & Archivo
            MotorAudio.MotorAudio.CargarMusica(Archivo)
        End Sub
    End Class
End Class

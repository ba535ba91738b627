' The engine keeps its state in statics: tests run one at a time, each from a clean engine.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Public Module Entorno
    ''' <summary>
    ''' Builds the engine on the stand-in's screen as Motor2D.Motor.Iniciar does (once per process),
    ''' empties it with the engine's own HacerLimpieza and puts a fresh scene in place (the game's
    ''' main scene, not built: its handlers are empty).
    ''' </summary>
    Public Sub EngineLimpio()
        If MotorD.MotorBase Is Nothing Then
            Engine.Motor.MotorBase = New Motor2D.Motor(New Sce.PlayStation.Core.Graphics.GraphicsContext(), False)
            MotorEntrada.Eventos.Inicializar(Engine.Motor.MotorBase.Camara.ViewportWidth, Engine.Motor.MotorBase.Camara.ViewportHeight)
            Engine.Motor.ConstruirMotor("PSVita", CInt(Engine.Motor.MotorBase.Camara.ViewportWidth), CInt(Engine.Motor.MotorBase.Camara.ViewportHeight), "en")
        End If
        If MotorD.EscenaActual IsNot Nothing Then MotorD.EscenaActual.DestruirEscenaInterno()
        MotorD.HacerLimpieza()
        MotorD.EscenaActual = New GameV.EscenaPrincipal()
    End Sub

    ''' <summary>One frame as the program runs it: the stand-in reads the input line, the input is raised, Engine.Motor steps 1/60 s.</summary>
    Public Sub Fotograma(Optional Linea As String = "")
        Console.SetIn(New IO.StringReader(Linea & vbLf))
        Sce.PlayStation.Core.Environment.SystemEvents.CheckEvents()
        MotorEntrada.Eventos.LanzarEntrada()
        Engine.Motor.NuevoFotograma(MotorD.MotorBase, New Motor2D.FrameEventArgs With {.SegundosTranscurridos = 1 / 60.0F})
    End Sub

    ''' <summary>A finger down on game point (X, Y) for one frame, then lifted on the next.</summary>
    Public Sub Tocar(X As Single, Y As Single)
        Dim PX = (X - MotorEntrada.Propiedades.DesplazamientoX) / MotorEntrada.Propiedades.AnchoViewport * 960
        Dim PY = (Y - MotorEntrada.Propiedades.DesplazamientoY) / MotorEntrada.Propiedades.AltoViewport * 544
        Fotograma(PX.ToString(Globalization.CultureInfo.InvariantCulture) & "," & PY.ToString(Globalization.CultureInfo.InvariantCulture))
        Fotograma()
    End Sub
End Module

' The engine keeps its state in statics: tests run one at a time, each from a clean engine.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Public Module Entorno
    ''' <summary>
    ''' Gives the engine a renderer on the stand-in's screen (once per process), empties it with the
    ''' engine's own HacerLimpieza and puts a fresh scene in place (the game's main scene, not built:
    ''' its handlers are empty).
    ''' </summary>
    Public Sub EngineLimpio()
        If MotorD.MotorBase Is Nothing Then
            MotorD.MotorBase = New Motor2D.Motor(New Sce.PlayStation.Core.Graphics.GraphicsContext(), False)
        End If
        If MotorD.EscenaActual IsNot Nothing Then MotorD.EscenaActual.DestruirEscenaInterno()
        MotorD.HacerLimpieza()
        MotorD.EscenaActual = New GameV.EscenaPrincipal()
    End Sub

    ''' <summary>One engine frame of 1/60 s, in the order Engine.Motor.NuevoFotograma runs it.</summary>
    Public Sub Fotograma()
        MotorD.Tiempo = 1 / 60.0F
        MotorD.LanzarColaDeLLamadas()
        MotorD.EscenaActual.NuevoFotogramaInterno()
        MotorD.ComportamientosD.Ejecutar()
        MotorD.ActualizablesD.LanzarFotogramas()
        MotorD.EscenaActual.NuevoFotograma()
        MotorD.EscenaC.DestruirSpritesResiduales()
    End Sub

    ''' <summary>A finger down on game point (X, Y) and lifted, routed as Engine.Motor's ToqueEmpieza and ToqueTermina do.</summary>
    Public Sub Tocar(X As Single, Y As Single)
        MotorD.ToqueX = X
        MotorD.ToqueY = Y
        MotorD.EscenaActual.ToqueEmpieza(X, Y, 0)
        MotorD.ComportamientosD.ToqueEmpieza()
        MotorD.EncapsuladosD.ToqueEmpieza()
        MotorD.ActualizablesD.ToqueEmpieza()
        MotorD.EscenaActual.ToqueTermina(X, Y, 0)
        MotorD.ComportamientosD.ToqueTermina()
        MotorD.EncapsuladosD.ToqueTermina()
        MotorD.ActualizablesD.ToqueTermina()
    End Sub
End Module

''' <summary>
''' Checks that destroying a sprite after its action ended leaves another sprite's action running on
''' the next frame.
''' </summary>
Public Class RegistroComportamientosTests
    ''' <summary>
    ''' Counts Ejecutar calls; its start and end hooks do nothing.
    ''' </summary>
    Private Class Contador
        Inherits MotorD.ComportamientosD.ComportamientoC
        Public Ejecuciones As Integer
        Public Overrides Sub Iniciado()
        End Sub
        Public Overrides Sub Ejecutar()
            Ejecuciones += 1
        End Sub
        Public Overrides Sub Terminado()
        End Sub
    End Class

    <Fact>
    Public Sub DestruirUnSpriteNoQuitaLaAccionQueTomoElIDDeUnaSuyaTerminada()
        EngineLimpio()
        Dim A As New MotorD.SpriteC("a", "logo.png", 0, 0)
        Dim B As New MotorD.SpriteC("b", "logo.png", 0, 0)
        A.AccionAgregar({New Contador()}, 1)
        A.AccionTerminar(1)
        Dim DeB As New Contador()
        B.AccionAgregar({DeB}, 2)

        A.Destruir()
        Fotograma()
        ' Exactly one run after A.Destruir and one frame.
        Assert.Equal(1, DeB.Ejecuciones)
    End Sub
End Class

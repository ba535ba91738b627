''' <summary>An actualizable that logs each frame and each touch under its sprite's name.</summary>
Public Class ActualizablePrueba
    Inherits MotorD.ActualizablesD.ActualizableC
    ''' <summary>
    ''' Logs the bare sprite name each frame, so the order in which actualizables advance can be
    ''' read from Registro.
    ''' </summary>
    Public Overrides Sub NuevoFotograma()
        PasoPrueba.Registro.Add(Sprite.Nombre)
    End Sub
    ''' <summary>
    ''' Touch entries end with "*", which lets the tests filter them apart from frame entries.
    ''' </summary>
    Public Overrides Sub ToqueEmpieza()
        PasoPrueba.Registro.Add(Sprite.Nombre & "*")
    End Sub
End Class

''' <summary>An encapsulado that logs each touch under its sprite's name.</summary>
Public Class EncapsuladoPrueba
    Inherits MotorD.EncapsuladosD.EncapsuladoC
    ''' <summary>
    ''' EncapsuladoC offers touch handlers but no per-frame hook, so this class logs only touches.
    ''' </summary>
    Public Overrides Sub ToqueEmpieza()
        PasoPrueba.Registro.Add(Sprite.Nombre & "*")
    End Sub
End Class

Public Class ActualizablesTests
    ''' <summary>Gives the instance a sprite, both ways, as SpriteInfoC.CrearSprite does.</summary>
    Private Shared Function ConSprite(Of T)(Instancia As T, Nombre As String, X As Single, Y As Single, Optional Ancho As Single = 50, Optional Z As Single = 1) As T
        Dim S As New MotorD.SpriteC(Nombre, "logo.png", X, Y, Ancho, Ancho, Z)
        ' Assigning through Object binds Sprite at run time, so one helper serves both
        ' ActualizableC and EncapsuladoC.
        Dim O As Object = Instancia
        O.Sprite = S
        ' The sprite's back link matters: under ToqueSuperior, EncapsuladosD finds the touch
        ' target through ElSprite.Encapsulado.
        If TypeOf O Is MotorD.ActualizablesD.ActualizableC Then S.Actualizable = O Else S.Encapsulado = O
        Return Instancia
    End Function

    <Fact>
    Public Sub LosActualizablesAvanzanCadaFotogramaEnOrdenDeIDYReusanLosIDLibres()
        EngineLimpio()
        PasoPrueba.Registro.Clear()
        ' a, b and c take IDs 1, 2 and 3 in creation order.
        ConSprite(New ActualizablePrueba, "a", 0, 0)
        Dim B = ConSprite(New ActualizablePrueba, "b", 0, 0)
        ConSprite(New ActualizablePrueba, "c", 0, 0)
        Fotograma()
        Assert.Equal({"a", "b", "c"}, PasoPrueba.Registro)

        ' b's sprite goes with it, and d takes b's ID, so it runs between a and c.
        B.Destruir()
        ' d dequeues the freed ID 2, which places it between a (1) and c (3).
        ConSprite(New ActualizablePrueba, "d", 0, 0)
        PasoPrueba.Registro.Clear()
        Fotograma()
        Assert.Equal({"a", "d", "c"}, PasoPrueba.Registro)
        ' Destroying the actualizable also destroyed its sprite, so no sprite named "b" is found.
        Assert.Empty(MotorD.Sprites("b"))
    End Sub

    <Fact>
    Public Sub DestruirOtraVezNoQuitaALaInstanciaQueTomoSusIDs()
        EngineLimpio()
        PasoPrueba.Registro.Clear()
        Dim A = ConSprite(New ActualizablePrueba, "a", 0, 0)
        A.Destruir()
        ConSprite(New ActualizablePrueba, "b", 0, 0)
        ' b already holds A's freed IDs. The registered instance is not A, so this second call
        ' frees nothing and b keeps running.
        A.Destruir()
        ConSprite(New ActualizablePrueba, "c", 0, 0)
        Fotograma()
        Assert.Equal({"b", "c"}, PasoPrueba.Registro)

        Dim E As New EncapsuladoPrueba
        E.Destruir()
        Dim F As New EncapsuladoPrueba
        E.Destruir()
        Dim G As New EncapsuladoPrueba
        ' E takes per-class ID 1 and frees it, then F takes 1. E's second Destruir finds F
        ' registered under 1 and frees nothing, so G gets ID 2, leaving F and G alive for a count
        ' of 2.
        Assert.Equal(2, MotorD.EncapsuladosD.TipoTotal("EncapsuladoPrueba"))
    End Sub

    <Fact>
    Public Sub ElToqueLlegaATodoTocableBajoElPuntoYConToqueSuperiorSoloAlDeArriba()
        EngineLimpio()
        ' a spans 100..150 at Z 2, and e spans 120..170 at the default Z 1.
        ConSprite(New ActualizablePrueba With {.Tocable = True}, "a", 100, 100, Z:=2)
        ConSprite(New EncapsuladoPrueba With {.Tocable = True}, "e", 120, 120)
        ' quieto spans 100..150 at Z 3 but is not Tocable, so it never logs a touch.
        ConSprite(New ActualizablePrueba, "quieto", 100, 100, Z:=3)
        Fotograma()
        PasoPrueba.Registro.Clear()
        ' (130,130) lies under both a and e, (110,110) only under a and quieto, and (300,300)
        ' under nothing.
        Tocar(130, 130)
        Tocar(110, 110)
        Tocar(300, 300)
        ' Each frame also logs the actualizables' names; the touches are the starred entries.
        Assert.Equal({"e*", "a*", "a*"}, PasoPrueba.Registro.Where(Function(R) R.EndsWith("*")))

        ' The lowest Z is on top; the setting takes effect on the next frame.
        MotorD.ToqueSuperior = True
        Fotograma()
        PasoPrueba.Registro.Clear()
        Tocar(130, 130)
        Tocar(110, 110)
        ' At (130,130) e's Z 1 is below a's Z 2, so only e is touched. At (110,110) a's Z 2 is
        ' below quieto's 3, so a is on top.
        Assert.Equal({"e*", "a*"}, PasoPrueba.Registro.Where(Function(R) R.EndsWith("*")))
        ' The setting is global, so it is reset and a frame is run so later tests start with the
        ' default.
        MotorD.ToqueSuperior = False
        Fotograma()
    End Sub

    <Fact>
    Public Sub LasConsultasPorClaseEncuentranLasInstanciasQueSeSolapan()
        EngineLimpio()
        ' A1 spans x 0..50, A2 x 40..90 at Z 2, and the third x 200..250, all with y 0..50.
        Dim A1 = ConSprite(New ActualizablePrueba, "a", 0, 0)
        Dim A2 = ConSprite(New ActualizablePrueba, "a", 40, 0, Z:=2)
        ConSprite(New ActualizablePrueba, "a", 200, 0)
        ' P spans x 85..95 and y 45..55. Its class name differs, so it sits in a separate
        ' per-class table.
        Dim P = ConSprite(New GameV.ActualizablePruebaC, "p", 85, 45, 10)
        ' Zona covers x 45..55 and y 10..20, so it overlaps A1 and A2 only; Borde starts at x 250,
        ' where the third sprite ends.
        Dim Zona As New MotorD.RectanguloF(45, 10, 10, 10)
        Dim Borde As New MotorD.RectanguloF(250, 0, 10, 10)

        Assert.Same(A1, MotorD.ActualizablesD.TipoComprobarColision("ActualizablePrueba", Zona))
        ' Borde only touches the third sprite's right edge, which does not count as an overlap.
        Assert.Null(MotorD.ActualizablesD.TipoComprobarColision("ActualizablePrueba", Borde))
        Assert.Null(MotorD.ActualizablesD.TipoComprobarColision("NoExiste", Zona))
        ' Results come in per-class ID order, so A1 comes before A2.
        Assert.Equal({A1, A2}, MotorD.ActualizablesD.TipoComprobarColisionMultiple("ActualizablePrueba", Zona))
        ' With layer 2, only A2, whose Z is 2, passes the filter.
        Assert.Equal({A2}, MotorD.ActualizablesD.TipoComprobarColisionMultiple("ActualizablePrueba", Zona, 2))
        Dim O1 As MotorD.ActualizablesD.ActualizableC = Nothing, O2 As MotorD.ActualizablesD.ActualizableC = Nothing
        ' The class names differ, so the inner loop starts at 1. A2 and P overlap on x 85..90 and
        ' y 45..50, and A1 is too far left to reach P.
        MotorD.ActualizablesD.TipoComprobarColisionConTipo("ActualizablePrueba", "ActualizablePruebaC", O1, O2)
        Assert.Same(A2, O1)
        Assert.Same(P, O2)

        Dim E = ConSprite(New EncapsuladoPrueba, "e", 0, 0)
        ' T spans 45..55 on both axes, so it misses Zona's y range but overlaps E on 45..50.
        Dim T = ConSprite(New GameV.EncapsuladoTestC(0), "t", 45, 45, 10)
        Assert.Same(E, MotorD.EncapsuladosD.TipoComprobarColision("EncapsuladoPrueba", Zona))
        Assert.Equal({E}, MotorD.EncapsuladosD.TipoComprobarColisionMultiple("EncapsuladoPrueba", Zona))
        Dim E1 As MotorD.EncapsuladosD.EncapsuladoC = Nothing, E2 As MotorD.EncapsuladosD.EncapsuladoC = Nothing
        MotorD.EncapsuladosD.TipoComprobarColisionConTipo("EncapsuladoPrueba", "EncapsuladoTestC", E1, E2)
        Assert.Same(E, E1)
        Assert.Same(T, E2)
    End Sub

    <Fact>
    Public Sub ReducirAlphaTodosLimitaA0y100YDestruirTodosQuitaLosSprites()
        EngineLimpio()
        Dim A1 = ConSprite(New ActualizablePrueba, "a", 0, 0)
        Dim A2 = ConSprite(New ActualizablePrueba, "a", 0, 0)
        Dim E = ConSprite(New EncapsuladoPrueba, "e", 0, 0)
        A1.Sprite.Alpha = 30
        A2.Sprite.Alpha = 90
        E.Sprite.Alpha = 80

        ' A1 goes from 30 to -20, clamped to 0, and A2 goes from 90 to 40. The encapsulado call
        ' takes E from 80 to -40, clamped to 0.
        MotorD.ActualizablesD.TipoReducirAlphaTodos("ActualizablePrueba", 50)
        MotorD.EncapsuladosD.TipoReducirAlphaTodos("EncapsuladoPrueba", 120)
        Assert.Equal(0, A1.Sprite.Alpha)
        Assert.Equal(40, A2.Sprite.Alpha, 3)
        Assert.Equal(0, E.Sprite.Alpha)
        ' A negative amount raises Alpha: 0+100 gives 100, 40+100 gives 140, clamped to 100, and
        ' 0+150 gives 150, also clamped to 100.
        MotorD.ActualizablesD.TipoReducirAlphaTodos("ActualizablePrueba", -100)
        MotorD.EncapsuladosD.TipoReducirAlphaTodos("EncapsuladoPrueba", -150)
        Assert.Equal(100, A1.Sprite.Alpha)
        Assert.Equal(100, A2.Sprite.Alpha)
        Assert.Equal(100, E.Sprite.Alpha)

        MotorD.ActualizablesD.TipoDestruirTodos("ActualizablePrueba")
        MotorD.EncapsuladosD.TipoDestruirTodos("EncapsuladoPrueba")
        Fotograma()
        ' TipoTotal counts only live instances, so it is 0 once every instance of the class is
        ' destroyed.
        Assert.Equal(0, MotorD.ActualizablesD.TipoTotal("ActualizablePrueba"))
        Assert.Equal(0, MotorD.EncapsuladosD.TipoTotal("EncapsuladoPrueba"))
        ' Each destroyed instance took its sprite with it.
        Assert.Empty(MotorD.Sprites("a"))
        Assert.Empty(MotorD.Sprites("e"))
    End Sub
End Class

''' <summary>
''' A link that logs its start ("A+"), each run ("A") and its end ("A-"), and ends itself after
''' Pasos runs.
''' </summary>
Public Class PasoPrueba
    Inherits MotorD.ComportamientosD.ComportamientoC
    ''' <summary>
    ''' Registro is shared by every PasoPrueba and also by the test classes in ActualizablesTests,
    ''' so each test clears it before acting.
    ''' </summary>
    Public Shared Registro As New List(Of String)
    Private ReadOnly Etiqueta As String
    Private ReadOnly Pasos As Integer
    ''' <summary>
    ''' Counts runs since the latest Iniciado. The reset there means a link started again, as with
    ''' Veces:=2 or Iniciar, again needs Pasos runs to end.
    ''' </summary>
    Private Contador As Integer
    Public Sub New(Etiqueta As String, Optional Pasos As Integer = 1)
        Me.Etiqueta = Etiqueta
        Me.Pasos = Pasos
    End Sub
    Public Overrides Sub Iniciado()
        Contador = 0
        Registro.Add(Etiqueta & "+")
    End Sub
    Public Overrides Sub Ejecutar()
        Registro.Add(Etiqueta)
        Contador += 1
        ' With Pasos 2, the first run leaves Contador at 1 and the second reaches 2 and calls
        ' Terminar. A Pasos of 0 or less also ends on the first run.
        If Contador >= Pasos Then Terminar()
    End Sub
    Public Overrides Sub Terminado()
        Registro.Add(Etiqueta & "-")
    End Sub
End Class

Public Class AccionesTests
    Private Shared Function SpriteNuevo(Nombre As String) As MotorD.SpriteC
        ' The touch test expects points from 101 to 148 on each axis to fall inside this sprite,
        ' and 98 or 151 to fall outside it.
        Return New MotorD.SpriteC(Nombre, "logo.png", 100, 100, 50, 50, 1)
    End Function

    Private Shared Sub Fotogramas(N As Integer)
        For I = 1 To N
            Fotograma()
        Next
    End Sub

    <Fact>
    Public Sub UnaCadenaDeDosComportamientosCorreEnOrden()
        EngineLimpio()
        PasoPrueba.Registro.Clear()
        ' A needs two runs and B one, and the log expects "B+" right after "A-", so ending a link
        ' starts the next one in the chain.
        SpriteNuevo("s").AccionAgregar({New PasoPrueba("A", 2), New PasoPrueba("B")}, 1)

        Fotogramas(4)

        Assert.Equal({"A+", "A", "A", "A-", "B+", "B", "B-"}, PasoPrueba.Registro)
        ' Once its last link ends, a non-persistent action is no longer held in Comportamientos.
        Assert.Empty(MotorD.ComportamientosD.Comportamientos)
    End Sub

    <Fact>
    Public Sub VecesDosCorreCadaEslabonDosVeces()
        EngineLimpio()
        PasoPrueba.Registro.Clear()
        ' Veces:=2 repeats the whole chain, and A starts again only after B has ended.
        SpriteNuevo("s").AccionAgregar({New PasoPrueba("A"), New PasoPrueba("B")}, 1, Veces:=2)

        Fotogramas(4)

        ' Every run ends with Terminado, the second ones too.
        Assert.Equal({"A+", "A", "A-", "B+", "B", "B-", "A+", "A", "A-", "B+", "B", "B-"}, PasoPrueba.Registro)
        Assert.Empty(MotorD.ComportamientosD.Comportamientos)
    End Sub

    <Fact>
    Public Sub PersistenteGuardaLaAccionTerminadaYAccionLaVuelveACorrer()
        EngineLimpio()
        PasoPrueba.Registro.Clear()
        Dim S = SpriteNuevo("s")
        Dim Persistente As New PasoPrueba("P")
        Dim Normal As New PasoPrueba("N")
        ' Persistente keeps this action registered under ID 3 after it finishes, while the normal
        ' one under ID 4 is removed.
        S.AccionAgregar({Persistente}, 3, Persistente:=True)
        S.AccionAgregar({Normal}, 4)
        Fotogramas(2)
        ' Both actions run in the same frames, so their entries are told apart by their first
        ' letter.
        Assert.Equal({"P+", "P", "P-"}, PasoPrueba.Registro.Where(Function(R) R(0) = "P"c))
        Assert.Equal({"N+", "N", "N-"}, PasoPrueba.Registro.Where(Function(R) R(0) = "N"c))
        Assert.Contains(Persistente, MotorD.ComportamientosD.Comportamientos.Values)
        Assert.DoesNotContain(Normal, MotorD.ComportamientosD.Comportamientos.Values)

        ' Accion makes the finished persistent link run again, once a call.
        PasoPrueba.Registro.Clear()
        ' Iniciado is not called here, so Contador goes from 1 to 2 and Ejecutar calls Terminar,
        ' yet the expected log holds no "P-".
        S.Accion(3)
        Fotogramas(2)
        Assert.Equal({"P"}, PasoPrueba.Registro)
        ' Iniciar starts it as a new run, which ends with Terminado.
        PasoPrueba.Registro.Clear()
        ' Iniciar calls Iniciado, which resets Contador to 0 and logs "P+".
        MotorD.ComportamientosD.Iniciar(3, S)
        Fotogramas(2)
        Assert.Equal({"P+", "P", "P-"}, PasoPrueba.Registro)
    End Sub

    <Fact>
    Public Sub PausarResumirYTerminarPorAccionIDEnUnSprite()
        EngineLimpio()
        PasoPrueba.Registro.Clear()
        Dim S = SpriteNuevo("s")
        Dim Otro = SpriteNuevo("otro")
        ' Pasos of 100 keeps A, B and O running for the whole test, so only the explicit calls
        ' below end them.
        S.AccionAgregar({New PasoPrueba("A", 100), New PasoPrueba("B", 100)}, 5)
        Otro.AccionAgregar({New PasoPrueba("O", 100)}, 5)
        ' Clearing after the adds drops the "+" entries, so the checks see only runs and ends.
        PasoPrueba.Registro.Clear()

        ' Pausing ID 5 on S leaves Otro's action with the same ID running, so action IDs are
        ' looked up per sprite.
        S.AccionPausar(5)
        Fotograma()
        Assert.Equal({"O"}, PasoPrueba.Registro)

        PasoPrueba.Registro.Clear()
        S.AccionResumir(5)
        Fotograma()
        ' The sort keeps the check independent of which sprite's action runs first within a frame.
        Assert.Equal({"A", "O"}, PasoPrueba.Registro.OrderBy(Function(R) R))

        ' Terminar ends the link the action is on: first A, which starts B, then B.
        PasoPrueba.Registro.Clear()
        ' No frame passes between these calls, so each Terminar takes effect at once.
        S.AccionTerminar(5)
        S.AccionTerminar(5)
        Assert.Equal({"A-", "B+", "B-"}, PasoPrueba.Registro)

        ' The action is over and gone: its ID reaches nothing, and fails nothing.
        S.AccionPausar(5)
        S.AccionResumir(5)
        S.AccionTerminar(5)
        Assert.Equal({"A-", "B+", "B-"}, PasoPrueba.Registro)
    End Sub

    <Fact>
    Public Sub UnaAccionTocableRespondeAlToqueDentroDeSuSpriteYNoFuera()
        EngineLimpio()
        PasoPrueba.Registro.Clear()
        ' Iniciar:=False means nothing runs until a touch. Persistente keeps the action after it
        ' ends, so the second touch can start it again.
        SpriteNuevo("boton").AccionAgregar({New PasoPrueba("T")}, 7, Iniciar:=False, Persistente:=True, Tocable:=True)

        ' Both points have y 120, inside the sprite's vertical range; 98 lies left of it and 151
        ' right of it.
        Tocar(98, 120)
        Tocar(151, 120)
        Assert.Empty(PasoPrueba.Registro)

        Tocar(101, 101)
        Tocar(148, 148)
        ' The expected log holds no "T" entries, so each touch inside gives a start and an end
        ' with no Ejecutar run between them.
        Assert.Equal({"T+", "T-", "T+", "T-"}, PasoPrueba.Registro)
    End Sub
End Class

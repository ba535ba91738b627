''' <summary>
''' Builds scene XML through small string helpers, writes it to a data file, imports it into the
''' current scene, and checks the sprites, definitions and behaviours the import produced.
''' </summary>
Public Class ImportarTests
    ''' <summary>Writes /Application/Data/Prueba_Escena.dat with these sprites and scene actions and imports it into the current scene.</summary>
    Private Shared Sub Importar(Sprites As String, Optional Acciones As String = "")
        Dim Archivo = "/Application/Data/Prueba_Escena.dat"
        IO.File.WriteAllText(Archivo, "<EscenaInfoC><Nombre>Prueba_Escena</Nombre><OrdenDibujado>OrdenadoPorZ</OrdenDibujado><Sprites>" & Sprites &
                             "</Sprites><Acciones>" & Acciones & "</Acciones></EscenaInfoC>")
        Try
            MotorD.EscenaActual.Importar("Prueba_Escena")
        Finally
            ' The file is deleted even when the import throws.
            IO.File.Delete(Archivo)
        End Try
    End Sub

    Private Shared Function Sprite(Nombre As String, EnEscena As Boolean, X As Single, Optional Resto As String = "") As String
        ' Boolean.ToString gives "True", so it is lowered to "true" for the XML.
        Return "<SpriteInfoC><EnEscena>" & EnEscena.ToString.ToLower & "</EnEscena><Nombre>" & Nombre & "</Nombre><Objeto></Objeto><Heredado></Heredado>" &
               "<ImagenPNG>logo.png</ImagenPNG><X>" & X & "</X><Y>10</Y><Z>1</Z><Ancho>50</Ancho><Alto>50</Alto><A>100</A><Visible>true</Visible>" & Resto & "</SpriteInfoC>"
    End Function

    ''' <summary>Constructor parameters from "Tipo=Valor" pairs, in Indice order.</summary>
    Private Shared Function Parametros(Pares() As String) As String
        Dim Xml = ""
        For I = 0 To Pares.Length - 1
            ' Only the text between the first and second "=" becomes the value, so a value holding
            ' "=" is cut short.
            Dim Partes = Pares(I).Split("="c)
            Xml &= "<ParametroInfoC><Tipo>" & Partes(0) & "</Tipo><Indice>" & I & "</Indice><Value>" & Partes(1) & "</Value></ParametroInfoC>"
        Next
        Return Xml
    End Function

    ''' <summary>An action of one behaviour, run once.</summary>
    Private Shared Function Accion(AccionID As Integer, Iniciar As Boolean, Comportamiento As String, ParamArray Pares() As String) As String
        Return "<AccionInfoC><Veces>1</Veces><AccionID>" & AccionID & "</AccionID><Iniciar>" & Iniciar.ToString.ToLower & "</Iniciar><Comps><ComportamientoInfoC><Nombre>" &
               Comportamiento & "</Nombre><ParametrosConstructor>" & Parametros(Pares) & "</ParametrosConstructor></ComportamientoInfoC></Comps></AccionInfoC>"
    End Function

    <Fact>
    Public Sub UnaEscenaImportadaCreaSusSpritesConActualizableOEncapsuladoYGuardaLasDefiniciones()
        EngineLimpio()
        ' Sprite a gets an Actualizable and b an Encapsulado, d is not in the scene, and f has no
        ' Heredado element at all.
        Importar(Sprite("a", True, 100, "<Actualizable>ActualizablePruebaC</Actualizable><ActualizableParametrosConstructor>" &
                        Parametros({"Single=2", "Single=0"}) & "</ActualizableParametrosConstructor>") &
                 Sprite("b", True, 200, "<Encapsulado>EncapsuladoTestC</Encapsulado><EncapsuladoParametrosConstructor>" &
                        Parametros({"Single=1"}) & "</EncapsuladoParametrosConstructor>") &
                 Sprite("d", False, 300) &
                 Sprite("f", True, 400).Replace("<Heredado></Heredado>", ""))

        Dim A = MotorD.Sprites("a")(0)
        Assert.IsType(Of GameV.ActualizablePruebaC)(A.Actualizable)
        Assert.Same(A, A.Actualizable.Sprite)
        Assert.IsType(Of GameV.EncapsuladoTestC)(MotorD.Sprites("b")(0).Encapsulado)
        ' A sprite with EnEscena false is not created; only its definition is kept.
        Assert.False(MotorD.Sprites.ContainsKey("d"))
        Assert.Equal(400, MotorD.Sprites("f")(0).X)
        Fotograma()
        ' One frame takes a from X 100 to 98, which shows its Actualizable runs each frame.
        Assert.Equal(98, A.X)

        ' Creating from the stored definition registers the sprite under its name, with the file's
        ' X of 300.
        Dim D = MotorD.SpritesDefinidos("d").CrearSprite()
        Assert.Same(D, MotorD.Sprites("d")(0))
        Assert.Equal(300, D.X)
    End Sub

    <Fact>
    Public Sub LosComportamientosRecibenParametrosTipadosYUnoDesconocidoCortaLasAccionesDeSuSprite()
        EngineLimpio()
        ' e's unknown behaviour comes before its RotarC. c's action 2 does not start by itself;
        ' its action 1 starts it on sprite "c" with ID 2. The scene action's Booleans are "false"
        ' and "TRUE".
        Importar(Sprite("e", True, 0, "<Acciones>" & Accion(1, True, "NoExiste_C") & Accion(2, True, "RotarC", "Single=1") & "</Acciones>") &
                 Sprite("c", True, 100, "<Acciones>" & Accion(2, False, "RotarC", "Single=1") & Accion(1, True, "Accion_Invocar_C", "String=c", "Int32=2") & "</Acciones>"),
                 Accion(9, True, "CambiarEscenaC", "String=Prueba_Otra", "Boolean=false", "Boolean=TRUE"))

        ' The scene action got its String and Booleans.
        Assert.Equal("Prueba_Otra", MotorD.EscenaActual.EscenaCambiarNombre)
        Assert.False(MotorD.EscenaActual.EscenaCambiarHacerLimpieza)
        Assert.True(MotorD.EscenaActual.EscenaCambiarLimpiarAudio)
        ' Clears the pending change so that the frames below stay in this scene.
        MotorD.EscenaActual.EscenaHayQueCambiar = False

        ' c's action 1 started its action 2 by String and Int32; e kept no action and the import went on.
        ' The first frame after a scene is set runs with no time.
        Fotograma()
        Fotograma()
        Assert.True(MotorD.Sprites("c")(0).Rotacion > 0)
        ' The unknown behaviour dropped all of e's actions, including the valid RotarC after it.
        Assert.Equal(0, MotorD.Sprites("e")(0).Rotacion)
    End Sub

    <Fact>
    Public Sub LosDecimalesDelArchivoSeLeenIgualEnCualquierCultura()
        EngineLimpio()
        Dim Cultura = Globalization.CultureInfo.CurrentCulture
        ' es-ES uses a comma as its decimal separator, so "1.5" and "0.25" must not be read with
        ' the current culture.
        Globalization.CultureInfo.CurrentCulture = New Globalization.CultureInfo("es-ES")
        Try
            Importar(Sprite("s", True, 0, "<Acciones>" & Accion(1, False, "Crear_Estrellas_C", "Int32=1", "Int32=2", "Single=1.5") & "</Acciones>"),
                     Accion(2, False, "Crear_Estrellas_C", "Int32=1", "Int32=2", "Single=0.25"))
        Finally
            Globalization.CultureInfo.CurrentCulture = Cultura
        End Try
        ' Both the sprite's action and the scene's action register a Crear_Estrellas_C; they are
        ' sorted so their order does not matter.
        Assert.Equal({0.25F, 1.5F}, MotorD.ComportamientosD.Comportamientos.Values.OfType(Of GameV.Crear_Estrellas_C).Select(Function(C) C.Frecuencia).OrderBy(Function(F) F))
    End Sub
End Class

''' <summary>
''' Checks that importing a scene file sets the 3D light and both 2D lights, with colours scaled
''' from 0-255 to 0-1, and that the engine's own loop can draw a frame holding a 3D object. It also
''' checks that an object which changes its model and is hidden stays out of both render lists until
''' it is shown again. Each test starts from EngineLimpio and writes model files under
''' /Application/Modelos. Those files are deleted in Finally once the loading calls have run, and
''' the asserts after that read only engine state.
''' </summary>
Public Class EscenaLucesTests
    Private Class Parada
        Inherits Exception
    End Class

    ''' <summary>Writes a one-triangle model in the format GestorObjetos reads.</summary>
    Private Shared Sub EscribirModelo(Archivo As String)
        ' BinaryWriter writes each String with a length prefix and each Integer and Single as four
        ' bytes. So the file is a header, a count of 1 with one material name, then four blocks,
        ' each led by the count 3: nine Singles, six Singles, nine Singles and three Integer
        ' indices.
        Using w As New IO.BinaryWriter(IO.File.Create(Archivo))
            w.Write("GMDL!=") : w.Write(1) : w.Write("material")
            ' The array starts with 0F, so VB infers Single for all of it and every element is
            ' written as a 4-byte float, not an Integer.
            w.Write(3) : For Each f In {0F, 0, 0, 1, 0, 0, 0, 1, 0} : w.Write(f) : Next
            w.Write(3) : For Each f In {0F, 0, 1, 0, 0, 1} : w.Write(f) : Next
            w.Write(3) : For Each f In {0F, 0, 1, 0, 0, 1, 0, 0, 1} : w.Write(f) : Next
            w.Write(3) : For Each i In {0, 1, 2} : w.Write(i) : Next
        End Using
    End Sub

    <Fact>
    Public Sub UnaEscenaConObjeto3DYLucesSeImportaYSeDibuja()
        EngineLimpio()
        IO.Directory.CreateDirectory("/Application/Modelos")
        EscribirModelo("/Application/Modelos/Prueba_Triangulo.gmdl")
        IO.File.WriteAllText("/Application/Data/Prueba_Luces.dat",
            "<EscenaInfoC><Nombre>Prueba_Luces</Nombre>" &
            "<Luces2D><LuzInfoC><R>0</R><G>255</G><B>51</B><X>10</X><Y>20</Y><Z>5</Z><Distancia>500</Distancia></LuzInfoC>" &
            "<LuzInfoC><R>255</R><X>300</X><Y>400</Y><Distancia>800</Distancia></LuzInfoC></Luces2D>" &
            "<Luz3D><R>255</R><G>102</G><B>0</B><X>1</X><Y>2</Y><Z>3</Z><Distancia>100</Distancia></Luz3D>" &
            "<Sprites><SpriteInfoC><EnEscena>true</EnEscena><Nombre>triangulo</Nombre><Objeto>Prueba_Triangulo.gmdl</Objeto>" &
            "<Heredado></Heredado><ImagenPNG>logo.png</ImagenPNG><Ancho>1</Ancho><Alto>1</Alto><Profundo>1</Profundo><Visible>true</Visible></SpriteInfoC></Sprites></EscenaInfoC>")
        Try
            ' The import runs inside Try so that both written files are removed even if it throws.
            MotorD.EscenaActual.Importar("Prueba_Luces")
        Finally
            IO.File.Delete("/Application/Data/Prueba_Luces.dat")
            IO.File.Delete("/Application/Modelos/Prueba_Triangulo.gmdl")
        End Try

        ' The file's colours are 0-255, as a sprite's are; the renderer's are 0-1.
        Dim Luz3D = MotorD.MotorBase.Luz3D
        ' Worked number: G 102 / 255 = 0.4 and B 0 / 255 = 0, while Distancia 100 becomes
        ' FactorDistancia 100 unscaled.
        Assert.Equal({1.0F, 0.4F, 0.0F, 1.0F, 2.0F, 3.0F, 100.0F}, {Luz3D.Color.Rf, Luz3D.Color.Gf, Luz3D.Color.Bf, Luz3D.X, Luz3D.Y, Luz3D.Z, Luz3D.FactorDistancia})
        ' The 2D lights sit in a private field read by name, so renaming that field leaves
        ' GetField returning Nothing and the test fails with a NullReferenceException.
        Dim Luces2D = CType(GetType(Motor2D.Motor).GetField("luces2Destaticas", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(MotorD.MotorBase), List(Of Motor2D.Luz))
        Assert.Equal(2, Luces2D.Count)
        ' 51 / 255 = 0.2; the first light keeps the file's order, position and Z.
        Assert.Equal({0.0F, 1.0F, 0.2F, 10.0F, 20.0F, 5.0F, 500.0F}, {Luces2D(0).Color.Rf, Luces2D(0).Color.Gf, Luces2D(0).Color.Bf, Luces2D(0).X, Luces2D(0).Y, Luces2D(0).Z, Luces2D(0).FactorDistancia})
        ' The second light gives no G, B or Z, so only the values the file sets are checked.
        Assert.Equal({1.0F, 300.0F, 400.0F, 800.0F}, {Luces2D(1).Color.Rf, Luces2D(1).X, Luces2D(1).Y, Luces2D(1).FactorDistancia})

        ' The renderer's loop draws a frame with the object: its handler throws on the second frame.
        Dim Fotogramas = 0
        ' Counting frames lets one whole frame go through the handler before the second throws;
        ' the exception is what ends the call to Iniciar in this test.
        Dim Manejador As EventHandler(Of Motor2D.FrameEventArgs) = Sub(s, e)
                                                                        Fotogramas += 1
                                                                        If Fotogramas = 2 Then Throw New Parada()
                                                                    End Sub
        ' The loop's console input gets an empty reader, not whatever an earlier Fotograma left.
        Console.SetIn(New IO.StringReader(""))
        AddHandler MotorD.MotorBase.NuevoFotograma, Manejador
        Try
            Assert.Throws(Of Parada)(Sub() MotorD.MotorBase.Iniciar())
        Finally
            ' The engine lives for the whole process, so without this the handler would stay
            ' attached and keep counting in later tests.
            RemoveHandler MotorD.MotorBase.NuevoFotograma, Manejador
        End Try
    End Sub

    <Fact>
    Public Sub UnObjetoCargaOtroModeloDeSuCarpetaYOcultoNoVuelveAlDibujoAlCambiarDeOrden()
        EngineLimpio()
        IO.Directory.CreateDirectory("/Application/Modelos")
        EscribirModelo("/Application/Modelos/Prueba_Triangulo.gmdl")
        EscribirModelo("/Application/Modelos/Prueba_Otro.gmdl")
        Dim O As MotorD.ObjetoC
        Try
            ' Built inside Try because the constructor and the ArchivoModelo setter both load
            ' model files that Finally then deletes.
            O = New MotorD.ObjetoC("o", "Prueba_Triangulo.gmdl", "logo.png")
            O.ArchivoModelo = "Prueba_Otro.gmdl"
        Finally
            IO.File.Delete("/Application/Modelos/Prueba_Triangulo.gmdl")
            IO.File.Delete("/Application/Modelos/Prueba_Otro.gmdl")
        End Try

        ' Reads one of the engine's private render lists by field name.
        Dim Lista = Function(Nombre As String) CType(GetType(Motor2D.Motor).GetField(Nombre, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(MotorD.MotorBase), List(Of Motor2D.Objeto))
        ' Hiding first and then changing the order must not add the object to either list.
        O.Visible = False
        O.OrdenRenderizado = Motor2D.OrdenRenderizado.Segundo
        Assert.DoesNotContain(O, Lista("objetosPrimero"))
        Assert.DoesNotContain(O, Lista("objetosSegundo"))
        O.Visible = True
        ' Showing it again puts it only in the list of its new order.
        Assert.Equal({O}, Lista("objetosSegundo"))
        Assert.DoesNotContain(O, Lista("objetosPrimero"))
    End Sub
End Class

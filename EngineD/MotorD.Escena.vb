' Plain data classes mirror the scene file that EscenaC.Importar reads with XmlSerializer: a scene
' has lights, sprite records and owner-less actions, and an action lists behaviours with their
' constructor parameters as text. SpriteInfoC turns one record into a live SpriteC through
' CrearSprite or an ObjetoC through CrearObjeto. Both first build the actualizable or encapsulado,
' then the sprite or object, link them both ways, and then build each action's behaviours in
' IndiceComportamiento order and attach them. Every class named in a record is found by reflection
' in the GameC or GameV assembly according to MotorD.CSharp, and ExtraerParametros converts the
' text parameters into constructor arguments.
Imports System.ComponentModel

Partial Public Class MotorD

    ''' <summary>
    ''' Root record of a scene file; Importar deserializes it and applies its fields to the running
    ''' scene.
    ''' </summary>
    <EditorBrowsable(EditorBrowsableState.Never)>
    Public Class EscenaInfoC
        Private m_Luz3D As LuzInfoC
        Public Property Nombre As String
        ''' <summary>
        ''' Copied to MotorBase.OrdenarDibujado by Importar.
        ''' </summary>
        Public Property OrdenDibujado As Motor2D.OrdenDibujado
        ''' <summary>
        ''' Each entry becomes a 2D light; its array index is passed to LuzDesdeFloats as the light
        ''' number.
        ''' </summary>
        Public Property Luces2D() As LuzInfoC()
        ''' <summary>
        ''' When present, becomes the single 3D light.
        ''' </summary>
        Public Property Luz3D As LuzInfoC
        ''' <summary>
        ''' Each record either becomes a sprite or object at import or is kept as a named
        ''' definition, depending on EnEscena.
        ''' </summary>
        Public Property Sprites As SpriteInfoC()
        ''' <summary>
        ''' Actions with no owner, added through AgregarAccion with no sprite or object.
        ''' </summary>
        Public Property Acciones As AccionInfoC()
    End Class
    ''' <summary>
    ''' Light values passed unchanged to LuzDesdeFloats.
    ''' </summary>
    <EditorBrowsable(EditorBrowsableState.Never)>
    Public Class LuzInfoC
        Public Property R As Single
        Public Property G As Single
        Public Property B As Single
        Public Property X As Single
        Public Property Y As Single
        Public Property Z As Single
        Public Property Modo As Single
        Public Property Distancia As Single
    End Class
    ''' <summary>
    ''' One sprite or 3D object as stored in a scene file, with the classes to attach and its
    ''' actions.
    ''' </summary>
    <EditorBrowsable(EditorBrowsableState.Never)>
    Public Class SpriteInfoC
        ''' <summary>
        ''' True means Importar creates the sprite or object at once; False stores the record in
        ''' SpritesDefinidos or ObjetosDefinidos under Nombre for later creation.
        ''' </summary>
        Public Property EnEscena As Boolean
        Public Property Nombre() As String
        ''' <summary>
        ''' Empty means the record is a sprite; otherwise it is the model file for an ObjetoC.
        ''' Importar calls Equals on it, so it must not be Nothing.
        ''' </summary>
        Public Property Objeto() As String
        Public Property X() As Single
        Public Property Y() As Single
        Public Property Z() As Single
        ''' <summary>
        ''' Non-empty text makes CrearSprite load a font and display this text.
        ''' </summary>
        Public Property Texto() As String
        Public Property UVX() As Single
        Public Property UVY() As Single
        Public Property UVAlto() As Single
        Public Property UVAncho() As Single
        ''' <summary>
        ''' Render list the sprite or object is placed in.
        ''' </summary>
        Public Property OrdenRenderizado() As Motor2D.OrdenRenderizado
        ''' <summary>
        ''' For a sprite these set its size; for an object Ancho, Alto and Profundo become EscalaX,
        ''' EscalaY and EscalaZ.
        ''' </summary>
        Public Property Ancho() As Single
        Public Property Alto() As Single
        Public Property Profundo() As Single
        ''' <summary>
        ''' Index of the model within the model file, passed to ObjetoC.
        ''' </summary>
        Public Property Indice() As Integer
        ''' <summary>
        ''' Texture file; for a text sprite, its name without ".png" also names the font.
        ''' </summary>
        Public Property ImagenPNG() As String
        Public Property EsUnaLuz As Boolean
        Public Property Iluminado As Boolean
        Public Property Pulido As Single
        Public Property Especular As Single
        ''' <summary>
        ''' A sprite uses RotacionX as its 2D rotation in radians; an object uses all three angles.
        ''' </summary>
        Public Property RotacionX As Single
        Public Property RotacionY As Single
        Public Property RotacionZ As Single
        ''' <summary>
        ''' Sprites use the X and Y centre offsets; CrearObjeto reads none of the three.
        ''' </summary>
        Public Property RotacionCentroX As Single
        Public Property RotacionCentroY As Single
        Public Property RotacionCentroZ As Single
        ''' <summary>
        ''' Sprite colour channels go through CByte, so they must lie in 0..255 or the conversion
        ''' throws OverflowException, and fractions are rounded; objects take them unchanged.
        ''' </summary>
        Public Property R As Single
        Public Property G As Single
        Public Property B As Single
        Public Property A As Single
        Public Property Aditivo As Boolean
        Public Property Visible() As Boolean

        Public Property Acciones As AccionInfoC()
        ''' <summary>
        ''' Class name in the game assembly; when set, an instance is built and linked.
        ''' </summary>
        Public Property Actualizable As String
        ''' <summary>
        ''' Constructor arguments for it, converted by ExtraerParametros; Nothing selects the
        ''' parameterless constructor.
        ''' </summary>
        Public Property ActualizableParametrosConstructor As ParametroInfoC()

        ''' <summary>
        ''' Built only when no actualizable was passed or built from the record.
        ''' </summary>
        Public Property Encapsulado As String
        Public Property EncapsuladoParametrosConstructor As ParametroInfoC()
        ''' <summary>
        ''' Name of a SpriteC subclass to instantiate instead of a plain SpriteC.
        ''' </summary>
        Public Property Heredado() As String

        ''' <summary>
        ''' Builds the sprite, then attaches its actualizable or encapsulado and its actions.
        ''' A missing or empty Heredado, or one that names no class of the game, gives a plain sprite.
        ''' </summary>
        Public Function CrearSprite(Optional ByVal ElActualizable As MotorD.ActualizablesD.ActualizableC = Nothing, Optional ByVal ElEncapsulado As MotorD.EncapsuladosD.EncapsuladoC = Nothing,
                                    Optional LanzarEventoSpriteCreado As Boolean = True) As MotorD.SpriteC

            ' An actualizable passed in wins over the one named in the record.
            If ElActualizable Is Nothing Then
                If Not Me.Actualizable Is Nothing AndAlso Not Actualizable.Equals("") Then
                    ElActualizable = Me.ActualizableInterno(Me.ActualizableParametrosConstructor)
                End If
            End If
            ' The record's encapsulado is built only when there is no actualizable, so one record
            ' never produces both; a caller-supplied encapsulado does not stop the record's
            ' actualizable from being built, though.
            If ElActualizable Is Nothing And ElEncapsulado Is Nothing Then
                If Not Me.Encapsulado Is Nothing AndAlso Not Encapsulado.Equals("") Then
                    ElEncapsulado = Me.EncapsuladoInterno(Me.EncapsuladoParametrosConstructor)
                End If
            End If

            Dim Sprite As MotorD.SpriteC

            If Me.Heredado Is Nothing OrElse Me.Heredado.Equals("") Then
                Sprite = New MotorD.SpriteC(Nombre, ImagenPNG, X, Y, Z, OrdenRenderizado)
            Else
                ' The class needs a constructor taking (String, String, Single, Single,
                ' Single, OrdenRenderizado). An unknown class name returns Nothing, and the
                ' sprite is then a plain one, as an unknown actualizable or action is left out.
                Sprite = CrearSpriteHeredado(Me.Heredado, Nombre, ImagenPNG, X, Y, Z, OrdenRenderizado)
            End If
            ' Covers an unknown Heredado class, for which CrearSpriteHeredado returns Nothing.
            If Sprite Is Nothing Then Sprite = New MotorD.SpriteC(Nombre, ImagenPNG, X, Y, Z, OrdenRenderizado)

            ' Record values replace the size the sprite took from its texture.
            Sprite.Alto = Alto
            Sprite.Ancho = Ancho
            Sprite.Iluminado = Iluminado

            Sprite.EmisorLuz = EsUnaLuz

            ' RGB goes to the colour bytes; alpha goes through the Alpha property.
            Sprite.Color.Rb = CByte(Me.R)
            Sprite.Color.Gb = CByte(Me.G)
            Sprite.Color.Bb = CByte(Me.B)
            Sprite.Alpha = Me.A

            Sprite.DesplazamientoRotacionX = RotacionCentroX
            Sprite.DesplazamientoRotacionY = RotacionCentroY

            If Not Me.Texto Is Nothing AndAlso Not Me.Texto.Equals("") Then
                ' The font comes from the texture name: with ImagenPNG "titulo.png" the path is
                ' "/Application/Fuentes/titulo.spf". Replace removes every ".png" in the name, not
                ' only the final one.
                Sprite.Fuente = Motor2D.GestorFuentes.ObtenerFuente("/Application/Fuentes/" & ImagenPNG.Replace(".png", "") & ".spf")
                Sprite.Texto = Me.Texto
                Sprite.AltoTexto = Alto
            End If
            ' Goes through SpriteC.Rotacion, so the cached degree value is invalidated.
            Sprite.Rotacion = RotacionX
            Sprite.Aditivo = Aditivo
            Sprite.Visible = Visible

            ' The links run both ways: the actualizable reaches its sprite, and touch dispatch
            ' reaches the actualizable from the sprite.
            If Not ElActualizable Is Nothing Then
                ElActualizable.Sprite = Sprite
                Sprite.Actualizable = ElActualizable
                ' Importar passes False and raises SpriteCreado itself after every sprite of the
                ' scene exists, so the handler can find the other sprites.
                If LanzarEventoSpriteCreado Then
                    ElActualizable.SpriteCreado()
                End If
            End If

            If Not ElEncapsulado Is Nothing Then
                ElEncapsulado.Sprite = Sprite
                Sprite.Encapsulado = ElEncapsulado
                If LanzarEventoSpriteCreado Then
                    ElEncapsulado.SpriteCreado()
                End If
            End If

            If Not Acciones Is Nothing Then
                For Each LaAccion In Acciones
                    Dim ComportamientosList As New List(Of MotorD.ComportamientosD.ComportamientoC)

                    ' Behaviours are created in IndiceComportamiento order, which becomes the
                    ' order of the action's chain. Comps must hold at least one entry, since
                    ' AgregarAccion indexes the first element.
                    For Each ElComportamiento In LaAccion.Comps.OrderBy(Function(b) b.IndiceComportamiento)

                        Dim ElComportamientoObjeto As MotorD.ComportamientosD.ComportamientoC
                        Dim Parametros As List(Of Object) = ExtraerParametros(ElComportamiento.ParametrosConstructor)
                        Dim ElComportamientoType As Type = Nothing
                        ' Behaviour classes are looked up as "GameC.Name" or "GameV.Name" without
                        ' throwing when missing.
                        If MotorD.CSharp Then

                            Dim SharpGame = System.Reflection.Assembly.Load("GameC")
                            ElComportamientoType = SharpGame.GetType("GameC." & ElComportamiento.Nombre, False)

                        Else
                            Dim VBGame = System.Reflection.Assembly.Load("GameV")
                            ElComportamientoType = VBGame.GetType("GameV." & ElComportamiento.Nombre, False)
                        End If
                        ' An unknown behaviour class returns the sprite at once: the current
                        ' action is not added, and no later action of the record is built.
                        If ElComportamientoType Is Nothing Then Return Sprite
                        ' An empty argument list selects the parameterless constructor.
                        If Parametros Is Nothing Then
                            ElComportamientoObjeto = Activator.CreateInstance(ElComportamientoType)
                        Else
                            If Parametros.Count = 0 Then
                                ElComportamientoObjeto = Activator.CreateInstance(ElComportamientoType)
                            Else
                                ' The argument values must match one constructor of the class by
                                ' count and type, or CreateInstance throws MissingMethodException.
                                ElComportamientoObjeto = Activator.CreateInstance(ElComportamientoType, Parametros.ToArray)
                            End If
                        End If

                        ' Each behaviour receives the same actualizable and encapsulado as the
                        ' sprite, possibly Nothing, so it can report AccionTerminada.
                        ElComportamientoObjeto.Actualizable = ElActualizable
                        ElComportamientoObjeto.Encapsulado = ElEncapsulado
                        ComportamientosList.Add(ElComportamientoObjeto)

                    Next

                    ' Registers the chain under the sprite with the record's action settings.
                    Sprite.AccionAgregar(ComportamientosList.ToArray, LaAccion.AccionID, LaAccion.Iniciar, LaAccion.Persistente, LaAccion.Veces, LaAccion.Tocable)

                Next
            End If
            Return Sprite
        End Function
        ''' <summary>
        ''' Same construction as CrearSprite for a 3D object: the owner class is built first, then
        ''' the ObjetoC, then its actions, and an unknown behaviour class also ends the method early
        ''' with the object returned. There is no Heredado or text handling and no SpriteCreado
        ''' call.
        ''' </summary>
        Public Function CrearObjeto(Optional ByVal ElActualizable As MotorD.ActualizablesD.ActualizableC = Nothing, Optional ByVal ElEncapsulado As MotorD.EncapsuladosD.EncapsuladoC = Nothing) As MotorD.ObjetoC
            If ElActualizable Is Nothing Then
                If Not Me.Actualizable Is Nothing AndAlso Not Me.Actualizable.Equals("") Then
                    ElActualizable = Me.ActualizableInterno(Me.ActualizableParametrosConstructor)
                End If
            End If
            If ElActualizable Is Nothing And ElEncapsulado Is Nothing Then
                If Not Me.Encapsulado Is Nothing AndAlso Not Me.Encapsulado.Equals("") Then
                    ElEncapsulado = Me.EncapsuladoInterno(Me.EncapsuladoParametrosConstructor)
                End If
            End If
            ' The ObjetoC constructor loads the model and texture and places the object in its
            ' render list.
            Dim Objeto = New MotorD.ObjetoC(Nombre, Me.Objeto, ImagenPNG, OrdenRenderizado, Indice)
            Objeto.X = X
            Objeto.Y = Y
            Objeto.Z = Z
            Objeto.EscalaY = Alto
            Objeto.EscalaX = Ancho
            Objeto.EscalaZ = Profundo
            Objeto.PotenciaEspecular = Especular
            Objeto.Pulido = Pulido
            If Not ElActualizable Is Nothing Then
                ElActualizable.Objeto = Objeto
                Objeto.Actualizable = ElActualizable
            End If
            If Not ElEncapsulado Is Nothing Then
                ElEncapsulado.Objeto = Objeto
                Objeto.Encapsulado = ElEncapsulado
            End If

            ' Colour goes through unconverted, unlike the byte conversion in CrearSprite.
            Objeto.R = R
            Objeto.G = G
            Objeto.B = B
            Objeto.Alpha = A
            Objeto.RotacionX = RotacionX
            Objeto.RotacionY = RotacionY
            Objeto.RotacionZ = RotacionZ

            Objeto.Aditivo = Aditivo

            Objeto.Visible = Visible

            If Not Acciones Is Nothing Then
                For Each LaAccion In Acciones
                    Dim ComportamientosList As New List(Of MotorD.ComportamientosD.ComportamientoC)

                    For Each ElComportamiento In LaAccion.Comps.OrderBy(Function(b) b.IndiceComportamiento)

                        Dim ElComportamientoObjeto As MotorD.ComportamientosD.ComportamientoC
                        Dim Parametros As List(Of Object) = ExtraerParametros(ElComportamiento.ParametrosConstructor)
                        Dim ElComportamientoType As Type
                        If MotorD.CSharp Then

                            Dim SharpGame = System.Reflection.Assembly.Load("GameC")
                            ElComportamientoType = SharpGame.GetType("GameC." & ElComportamiento.Nombre, False)

                        Else
                            Dim VBGame = System.Reflection.Assembly.Load("GameV")
                            ElComportamientoType = VBGame.GetType("GameV." & ElComportamiento.Nombre, False)

                        End If
                        ' Returning here leaves the current action and all later ones unattached.
                        If ElComportamientoType Is Nothing Then Return Objeto
                        If Parametros Is Nothing Then
                            ElComportamientoObjeto = Activator.CreateInstance(ElComportamientoType)
                        Else
                            If Parametros.Count = 0 Then
                                ElComportamientoObjeto = Activator.CreateInstance(ElComportamientoType)
                            Else
                                ElComportamientoObjeto = Activator.CreateInstance(ElComportamientoType, Parametros.ToArray)
                            End If

                        End If
                        ElComportamientoObjeto.Actualizable = ElActualizable
                        ElComportamientoObjeto.Encapsulado = ElEncapsulado

                        ComportamientosList.Add(ElComportamientoObjeto)
                    Next

                    Objeto.AccionAgregar(ComportamientosList.ToArray, LaAccion.AccionID, LaAccion.Iniciar, LaAccion.Persistente, LaAccion.Veces, LaAccion.Tocable)

                Next
            End If
            Return Objeto
        End Function
        ''' <summary>
        ''' Converts text values to constructor arguments in Indice order. Empty Int32 and
        ''' Single values become 0, an empty Boolean becomes false, and a failed parse gives 0.
        ''' Single is read in the invariant culture, whatever the device's culture.
        ''' An entry whose Tipo or Value is missing passes Nothing in its place, so the ones after
        ''' it keep theirs; a numeric or Boolean parameter then takes 0 or false. The result is never Nothing.
        ''' </summary>
        Private Function ExtraerParametros(ParametrosConstructor As MotorD.ParametroInfoC()) As List(Of Object)

            ' The list grows by one entry per recognised parameter, in Indice order.
            Dim Resultado As New List(Of Object)
            If Not ParametrosConstructor Is Nothing Then
                ' A parameter whose Tipo is present but not one of the four handled names adds
                ' nothing, so the arguments after it shift down one position.
                For Each ElParametro In ParametrosConstructor.OrderBy(Function(p) p.Indice)
                    ' Any exception, such as Equals called on a missing Tipo or Value, is caught
                    ' and Nothing takes that parameter's place.
                    Try
                        If ElParametro.Tipo.Equals("Int32") Then
                            If ElParametro.Value.Equals("") Then
                                ElParametro.Value = "0"
                            End If
                            Dim ValorInt32 As Integer = 0
                            ' Uses the current culture, unlike the Single branch; text such as
                            ' "3.5" is not an integer and does not parse.
                            Integer.TryParse(ElParametro.Value, ValorInt32)
                            Resultado.Add(ValorInt32)
                        ElseIf ElParametro.Tipo.Equals("Single") Then
                            If ElParametro.Value.Equals("") Then
                                ElParametro.Value = "0"
                            End If
                            Dim ValorSingle As Single = 0
                            ' Float style in the invariant culture accepts "1.5" and "-2e3" but
                            ' not "1,5".
                            Single.TryParse(ElParametro.Value, Globalization.NumberStyles.Float, Globalization.CultureInfo.InvariantCulture, ValorSingle)
                            Resultado.Add(ValorSingle)
                        ElseIf ElParametro.Tipo.Equals("Boolean") Then
                            If ElParametro.Value.Equals("") Then
                                ElParametro.Value = "false"
                            End If
                            ' Only "true" in any letter case gives True; "1" or "yes" gives False.
                            If ElParametro.Value.ToLower.Equals("true") Then
                                Resultado.Add(True)
                            Else
                                Resultado.Add(False)
                            End If
                        ElseIf ElParametro.Tipo.Equals("String") Then
                            ' Strings are passed as written, including Nothing.
                            Resultado.Add(ElParametro.Value)
                        End If
                    Catch
                        Resultado.Add(Nothing)
                    End Try

                Next
            End If
            Return Resultado
        End Function
        ''' <summary>
        ''' Builds the class named by Actualizable; returns Nothing when the game assembly has no
        ''' such class.
        ''' </summary>
        Private Function ActualizableInterno(Optional ParametrosConstructor As ParametroInfoC() = Nothing) As MotorD.ActualizablesD.ActualizableC
            Dim ElActualizableType As Type
            If MotorD.CSharp Then
                Dim SharpGame = System.Reflection.Assembly.Load("GameC")
                ElActualizableType = SharpGame.GetType("GameC." & Actualizable, False)
            Else
                Dim VBGame = System.Reflection.Assembly.Load("GameV")
                ElActualizableType = VBGame.GetType("GameV." & Actualizable, False)
            End If
            If ElActualizableType Is Nothing Then Return Nothing
            'ahora creamos el actualizable
            Dim ElActualizableObjeto
            If ParametrosConstructor Is Nothing Then
                ElActualizableObjeto = Activator.CreateInstance(ElActualizableType)
            Else
                Dim Parametros = ExtraerParametros(ParametrosConstructor)
                ' An empty converted list still selects the parameterless constructor, as
                ' CreateInstance does with no arguments.
                ElActualizableObjeto = Activator.CreateInstance(ElActualizableType, Parametros.ToArray)
            End If

            ' The Object is converted to ActualizableC on return; a class that does not derive
            ' from it throws InvalidCastException.
            Return ElActualizableObjeto
        End Function
        ''' <summary>
        ''' Shared helper that game code can also call; Capa and the render order default to 1 and
        ''' Segundo when omitted.
        ''' </summary>
        Public Shared Function CrearSpriteHeredado(Heredado As String, _Nombre As String, ArchivoTextura As String, _X As Single, _Y As Single, Optional Capa As Single = 1, Optional OrdenRenderizado As Motor2D.OrdenRenderizado = Motor2D.OrdenRenderizado.Segundo) As MotorD.SpriteC
            Dim ElSpriteType As Type

            If MotorD.CSharp Then

                Dim SharpGame = System.Reflection.Assembly.Load("GameC")
                ElSpriteType = SharpGame.GetType("GameC." & Heredado, False)
            Else
                Dim VBGame = System.Reflection.Assembly.Load("GameV")
                ElSpriteType = VBGame.GetType("GameV." & Heredado, False)

            End If

            If ElSpriteType Is Nothing Then Return Nothing


            ' The six values are boxed as given, so the constructor is matched on their runtime
            ' types, and the result is converted to SpriteC on return.
            Return Activator.CreateInstance(ElSpriteType, _Nombre, ArchivoTextura, _X, _Y, Capa, OrdenRenderizado)

        End Function
        ''' <summary>
        ''' Encapsulado counterpart of ActualizableInterno, with the same lookup and constructor
        ''' rules.
        ''' </summary>
        Private Function EncapsuladoInterno(Optional ParametrosConstructor As ParametroInfoC() = Nothing) As MotorD.EncapsuladosD.EncapsuladoC
            Dim ElEncapsuladoType As Type
            If MotorD.CSharp Then
                Dim SharpGame = System.Reflection.Assembly.Load("GameC")
                ElEncapsuladoType = SharpGame.GetType("GameC." & Encapsulado, False)
            Else
                Dim VBGame = System.Reflection.Assembly.Load("GameV")
                ElEncapsuladoType = VBGame.GetType("GameV." & Encapsulado, False)
            End If
            If ElEncapsuladoType Is Nothing Then Return Nothing
            'ahora creamos el encapsulado
            Dim ElEncapsuladoObjeto
            If ParametrosConstructor Is Nothing Then
                ElEncapsuladoObjeto = Activator.CreateInstance(ElEncapsuladoType)
            Else
                Dim Parametros = ExtraerParametros(ParametrosConstructor)
                ElEncapsuladoObjeto = Activator.CreateInstance(ElEncapsuladoType, Parametros.ToArray)
            End If

            Return ElEncapsuladoObjeto
        End Function

    End Class
    ''' <summary>
    ''' One constructor argument, stored as text.
    ''' </summary>
    <EditorBrowsable(EditorBrowsableState.Never)>
    Public Class ParametroInfoC
        Public Property Nombre As String
        ''' <summary>
        ''' One of "Int32", "Single", "Boolean" or "String"; any other value is left out of the
        ''' arguments.
        ''' </summary>
        Public Property Tipo As String
        Public Property Opcional As Boolean
        ''' <summary>
        ''' Sort key that fixes the argument's position.
        ''' </summary>
        Public Property Indice As Integer
        Public Property Value As String
    End Class
    ''' <summary>
    ''' One action: a chain of behaviours run one after another.
    ''' </summary>
    <EditorBrowsable(EditorBrowsableState.Never)>
    Public Class AccionInfoC
        ''' <summary>
        ''' Number of runs; AgregarAccion turns any value below 1 into -1, meaning endless.
        ''' </summary>
        Public Property Veces As Integer
        ''' <summary>
        ''' With 0 the action is not registered under any ID, and AgregarAccion starts its first
        ''' behaviour directly.
        ''' </summary>
        Public Property AccionID As Integer
        ''' <summary>
        ''' Whether to start the action as soon as it is added.
        ''' </summary>
        Public Property Iniciar As Boolean
        ''' <summary>
        ''' Makes the chain's first behaviour react to touches.
        ''' </summary>
        Public Property Tocable As Boolean
        ''' <summary>
        ''' Keeps the behaviours registered after their runs are used up.
        ''' </summary>
        Public Property Persistente As Boolean
        Public Property Comps As ComportamientoInfoC()
    End Class
    ''' <summary>
    ''' One behaviour of an action: its class name, constructor parameters and position in the
    ''' chain.
    ''' </summary>
    <EditorBrowsable(EditorBrowsableState.Never)>
    Public Class ComportamientoInfoC
        Public Property Nombre As String
        Public Property ParametrosConstructor As ParametroInfoC()
        Public Property IndiceConstructor As Integer
        ''' <summary>
        ''' Order of this behaviour within its action.
        ''' </summary>
        Public Property IndiceComportamiento As Integer
        Public Property Propiedades As ParametroInfoC()
        Public Property Variables As ParametroInfoC()
    End Class
End Class

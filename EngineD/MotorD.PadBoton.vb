' Pad navigation over a grid of selectable elements: each element pairs a highlight sprite with a
' function to run, and elements are grouped into numbered lists (rows) with numbered positions.
' Mover walks positions inside the current list for horizontal input and between lists for
' vertical input, hiding the old highlight and showing the new one; when crossing lists,
' CalcularPosicionDeLista picks the element closest in X to the one left behind. AccionarBoton
' runs the selected element's function. While pad mode is off, the first Mover or AccionarBoton
' only switches it on and shows the highlight.
Partial Public Class MotorD
    '''<summary>Un elemento seleccionable mediante el pad: su sprite de selección y la función que se ejecuta al accionarlo.</summary>
    Public Class PadBotonSpriteC
        ''' <summary>
        ''' Highlight shown while this element is selected and hidden otherwise.
        ''' </summary>
        Public Sprite As SpriteC
        Public Delegate Sub LaFuncionDelegado()
        Public LaFuncion As LaFuncionDelegado
        ''' <summary>
        ''' When True, Destruir also destroys the sprite; otherwise it only drops the reference.
        ''' </summary>
        Public Destruible As Boolean
        ''' <summary>
        ''' A blocked element can be selected, but AccionarBoton does not run its function.
        ''' </summary>
        Public Bloqueado As Boolean
    End Class
    '''<summary>Gestiona la navegación mediante el pad entre listas de elementos seleccionables.</summary>
    Public Class PadBotonesSpritesC
        ''' <summary>
        ''' True stops at the first and last position; False wraps around. LimiteY does the same
        ''' between lists.
        ''' </summary>
        Public LimiteX As Boolean = True
        Public LimiteY As Boolean = True
        ''' <summary>
        ''' List ID to (position to element). Mover assumes both keys run from 1 to Count without
        ''' gaps, since it steps by one and wraps to 1 or Count.
        ''' </summary>
        Public Lista As New Dictionary(Of Integer, Dictionary(Of Integer, PadBotonSpriteC))
        ''' <summary>
        ''' Starts at 0, which names no list until an element is added there or one is added as
        ''' Inicial; Mover and AccionarBoton index it directly.
        ''' </summary>
        Public ListaActual As Integer = 0
        Public PosicionActual As Integer = 1
        Public Sub OcultarIluminacionActual()
            Lista(ListaActual)(PosicionActual).Sprite.Visible = False
        End Sub
        Public Sub New()
            ' Creating a navigator switches the input layer to pad use.
            MotorEntrada.Propiedades.UsarPad = True
        End Sub
        ''' <summary>
        ''' Adding at an occupied position replaces the element there after clearing its references;
        ''' the replaced sprite is not destroyed. Inicial makes the element the selection, showing
        ''' its highlight only if the pad is already in use.
        ''' </summary>
        Public Sub ElementoAgregar(ListaID As Integer, Posicion As Integer, Sprite As SpriteC, LaFuncion As PadBotonSpriteC.LaFuncionDelegado, Optional Inicial As Boolean = False, Optional Destruible As Boolean = False, Optional Bloqueado As Boolean = False)
            Dim SpriteFuncion As New PadBotonSpriteC
            SpriteFuncion.Sprite = Sprite
            SpriteFuncion.LaFuncion = LaFuncion
            SpriteFuncion.Destruible = Destruible
            SpriteFuncion.Bloqueado = Bloqueado
            If Not Lista.ContainsKey(ListaID) Then
                Lista.Add(ListaID, New Dictionary(Of Integer, PadBotonSpriteC))
            End If
            If Lista(ListaID).ContainsKey(Posicion) Then
                Lista(ListaID)(Posicion).LaFuncion = Nothing
                Lista(ListaID)(Posicion).Sprite = Nothing
                Lista(ListaID)(Posicion) = SpriteFuncion
            Else
                Lista(ListaID).Add(Posicion, SpriteFuncion)
            End If
            If Inicial Then
                If MotorD.UsaPad Then
                    SpriteFuncion.Sprite.Visible = True
                End If
                ListaActual = ListaID
                PosicionActual = Posicion
            End If
        End Sub
        ''' <summary>
        ''' Horizontal input is handled before vertical, so one call with both can move twice.
        ''' </summary>
        Public Sub Mover(ByVal X As Single, ByVal Y As Single)
            If Not MotorD.UsaPad Then
                MotorD.UsaPad = True
                Lista(ListaActual)(PosicionActual).Sprite.Visible = True
                Return
            End If

            If X > 0 Then 'primero horizontales
                ' At the last position with LimiteX the method returns, which also skips any
                ' vertical part of the same input. Without the limit, three elements at position 3
                ' wrap to 1.
                If PosicionActual = Lista(ListaActual).Count And LimiteX Then Return
                Lista(ListaActual)(PosicionActual).Sprite.Visible = False
                If PosicionActual = Lista(ListaActual).Count And Not LimiteX Then
                    PosicionActual = 1
                Else
                    PosicionActual += 1
                End If
                Lista(ListaActual)(PosicionActual).Sprite.Visible = True
            ElseIf X < 0 Then
                If PosicionActual = 1 And LimiteX Then Return
                Lista(ListaActual)(PosicionActual).Sprite.Visible = False
                If PosicionActual = 1 And Not LimiteX Then
                    PosicionActual = Lista(ListaActual).Count
                Else
                    PosicionActual -= 1
                End If
                Lista(ListaActual)(PosicionActual).Sprite.Visible = True
            End If
            If Y > 0 Then 'Verticales
                ' Vertical moves step the list ID by one, with the same limit and wrap rules under
                ' LimiteY.
                If ListaActual = Lista.Count And LimiteY Then Return
                Lista(ListaActual)(PosicionActual).Sprite.Visible = False
                Dim SpriteAnterior As SpriteC = Lista(ListaActual)(PosicionActual).Sprite
                If ListaActual = Lista.Count And Not LimiteY Then
                    ListaActual = 1
                Else
                    ListaActual += 1
                End If
                ' The old highlight sprite is kept to position the selection in the new list.
                PosicionActual = CalcularPosicionDeLista(SpriteAnterior, Lista(ListaActual))
                Lista(ListaActual)(PosicionActual).Sprite.Visible = True
            ElseIf Y < 0 Then
                If ListaActual = 1 And LimiteY Then Return
                Lista(ListaActual)(PosicionActual).Sprite.Visible = False
                Dim SpriteAnterior As SpriteC = Lista(ListaActual)(PosicionActual).Sprite
                If ListaActual = 1 And Not LimiteY Then
                    ListaActual = Lista.Count
                Else
                    ListaActual -= 1
                End If
                PosicionActual = CalcularPosicionDeLista(SpriteAnterior, Lista(ListaActual))
                Lista(ListaActual)(PosicionActual).Sprite.Visible = True
            End If

        End Sub

        ''' <summary>
        ''' Chooses the element of the next list to land on: first one whose rectangle spans the
        ''' previous centre X, then its left edge X, then its right edge X + Ancho, each tested at
        ''' the candidate's own YCentro; failing all three, the nearest centre on either side.
        ''' </summary>
        Private Function CalcularPosicionDeLista(ElementoAnterior As SpriteC, ListaSiguiente As Dictionary(Of Integer, PadBotonSpriteC)) As Integer
            'PRIMERA PRIORIDAD DE BÚSQUEDA: un elemento en línea recta con el centro, el borde izquierdo o el borde derecho del anterior.
            For Each ID As Integer In ListaSiguiente.Keys
                If ListaSiguiente(ID).Sprite.Rectangulo.Contains(ElementoAnterior.XCentro, ListaSiguiente(ID).Sprite.YCentro) Then
                    Return ID
                End If
            Next
            For Each ID As Integer In ListaSiguiente.Keys
                If ListaSiguiente(ID).Sprite.Rectangulo.Contains(ElementoAnterior.X, ListaSiguiente(ID).Sprite.YCentro) Then
                    Return ID
                End If
            Next
            For Each ID As Integer In ListaSiguiente.Keys
                If ListaSiguiente(ID).Sprite.Rectangulo.Contains(ElementoAnterior.X + ElementoAnterior.Ancho, ListaSiguiente(ID).Sprite.YCentro) Then
                    Return ID
                End If
            Next

            'SEGUNDA PRIORIDAD DE BÚSQUEDA: el más cercano por la izquierda o por la derecha.
            Dim XMenor As Single = 0
            ' XMenor starts at 0 and XMayor at 100000, so only centres between those bounds are
            ' candidates, and a key of 0 counts as none found.
            Dim IDResultanteMenor As Integer = 0
            For Each ID As Integer In ListaSiguiente.Keys
                If ListaSiguiente(ID).Sprite.XCentro < ElementoAnterior.XCentro AndAlso ListaSiguiente(ID).Sprite.XCentro > XMenor Then
                    XMenor = ListaSiguiente(ID).Sprite.XCentro
                    IDResultanteMenor = ID
                End If
            Next

            Dim XMayor As Single = 100000
            Dim IDResultanteMayor As Integer = 0
            For Each ID As Integer In ListaSiguiente.Keys
                If ListaSiguiente(ID).Sprite.XCentro > ElementoAnterior.XCentro AndAlso ListaSiguiente(ID).Sprite.XCentro < XMayor Then
                    XMayor = ListaSiguiente(ID).Sprite.XCentro
                    IDResultanteMayor = ID
                End If
            Next

            ' With candidates on both sides the closer wins and a tie goes right: previous centre
            ' 200, left at 150 and right at 260 gives the left one.
            If IDResultanteMenor <> 0 AndAlso IDResultanteMayor <> 0 Then
                Dim distanciaIzquierda = ElementoAnterior.XCentro - ListaSiguiente(IDResultanteMenor).Sprite.XCentro
                Dim distanciaDerecha = ListaSiguiente(IDResultanteMayor).Sprite.XCentro - ElementoAnterior.XCentro
                If distanciaIzquierda < distanciaDerecha Then
                    Return IDResultanteMenor
                Else
                    Return IDResultanteMayor
                End If
            ElseIf IDResultanteMayor <> 0 Then
                Return IDResultanteMayor
            ElseIf IDResultanteMenor <> 0 Then
                Return IDResultanteMenor
            Else
                ' No candidate at all selects position 1.
                Return 1
            End If

        End Function

        ''' <summary>
        ''' Runs the selected element's function unless it is blocked; LaFuncion must be set.
        ''' </summary>
        Public Sub AccionarBoton()
            If Not MotorD.UsaPad Then
                MotorD.UsaPad = True
                Lista(ListaActual)(PosicionActual).Sprite.Visible = True
                Return
            End If

            If Lista(ListaActual)(PosicionActual) Is Nothing Then Return
            If Lista(ListaActual)(PosicionActual).Bloqueado Then Return
            Lista(ListaActual)(PosicionActual).LaFuncion.Invoke()
        End Sub
        ''' <summary>
        ''' Clear and Reset both empty everything through Destruir.
        ''' </summary>
        Public Sub Clear()
            Me.Destruir()
        End Sub
        Public Sub Reset()
            Me.Destruir()
        End Sub
        ''' <summary>
        ''' Drops every function, destroys only Destruible sprites, and returns the selection to
        ''' list 0, position 1.
        ''' </summary>
        Public Sub Destruir()
            Dim ListaElementos As Dictionary(Of Integer, PadBotonSpriteC)
            Dim Elemento As PadBotonSpriteC
            For Each ListaElementos In Lista.Values
                For Each Elemento In ListaElementos.Values
                    Elemento.LaFuncion = Nothing
                    If Elemento.Destruible Then
                        Elemento.Sprite.Destruir()
                    End If
                    Elemento.Sprite = Nothing
                Next
                ListaElementos.Clear()
            Next
            Lista.Clear()
            ListaActual = 0
            PosicionActual = 1
        End Sub

    End Class
End Class

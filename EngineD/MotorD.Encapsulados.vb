' Registers every EncapsuladoC in shared tables. Its base constructor takes a global ID in Lista
' and a per-class ID in TiposLista, and destruction returns both IDs to queues for reuse. Scans
' run over ID numbers 1 to the highest issued, skipping gaps with ContainsKey, so entries may be
' removed while a scan is running. The Tipo methods test sprite overlap or change alpha or
' lifetime for all instances of one class, and the three Toque methods route touches to instances
' marked Tocable. Unlike the actualizable registry it has no per-frame call, and HacerLimpieza is
' public.
Imports System.ComponentModel

Partial Public Class MotorD
    '''<summary>Esta clase está reservada para uso interno del motor.</summary>
    Public Class EncapsuladosD
        Private Shared TotalEncapsulados% 'el total de instancias de encapsulados creadas
        Private Shared EncapsuladosTotalTocables% 'el total de tocables

        ''' <summary>
        ''' Highest per-type ID issued for each class name; its keys always match those of
        ''' TiposLista and TiposListaDisponibles.
        ''' </summary>
        Private Shared TiposTotalEncapsulados As New Dictionary(Of String, Integer)
        ''' <summary>
        ''' Freed per-type IDs per class, handed out again before the counter grows.
        ''' </summary>
        Private Shared TiposListaDisponibles As New Dictionary(Of String, Queue(Of Integer))
        ''' <summary>
        ''' Instances grouped by runtime class name without namespace, then by per-type ID.
        ''' </summary>
        Private Shared TiposLista As New Dictionary(Of String, Dictionary(Of Integer, EncapsuladosD.EncapsuladoC))

        'Los identificadores libres se reutilizan para no incrementar innecesariamente el total
        Private Shared ListaDisponibles As New Queue(Of Integer)
        ''' <summary>
        ''' Live encapsulados by global ID, with gaps where destroyed ones were removed.
        ''' </summary>
        Private Shared Lista As New Dictionary(Of Integer, EncapsuladosD.EncapsuladoC)

        ''' <summary>
        ''' Tocable encapsulados by touch ID, maintained only by the Tocable setter.
        ''' </summary>
        Private Shared EncapsuladosTocables As New Dictionary(Of Integer, EncapsuladosD.EncapsuladoC)
        Private Shared ListaIDsEncapsuladosDisponiblesTocables As New Queue(Of Integer)

        ''' <summary>
        ''' First overlap among live instances of one class, in per-type ID order, or Nothing when
        ''' there is none or the class is unknown. Shared edges do not count as overlap, and each
        ''' live instance must have a sprite.
        ''' </summary>
        Public Shared Function TipoComprobarColision(Tipo As String, Rectangulo As MotorD.RectanguloF) As EncapsuladoC
            If TiposTotalEncapsulados.ContainsKey(Tipo) Then
                For I As Integer = 1 To TiposTotalEncapsulados(Tipo)
                    If TiposLista(Tipo).ContainsKey(I) Then
                        If TiposLista(Tipo)(I).Sprite.Rectangulo.IntersectsWith(Rectangulo) Then
                            Return TiposLista(Tipo)(I)
                        End If
                    End If
                Next
            End If
            Return Nothing
        End Function
        ''' <summary>
        ''' Every instance of the class whose sprite overlaps the rectangle, in per-type ID order;
        ''' an empty list when none does.
        ''' </summary>
        Public Shared Function TipoComprobarColisionMultiple(Tipo As String, Rectangulo As MotorD.RectanguloF) As List(Of EncapsuladoC)
            Dim Resultado As New List(Of EncapsuladoC)
            If TiposTotalEncapsulados.ContainsKey(Tipo) Then
                For I As Integer = 1 To TiposTotalEncapsulados(Tipo)
                    If TiposLista(Tipo).ContainsKey(I) Then
                        If TiposLista(Tipo)(I).Sprite.Rectangulo.IntersectsWith(Rectangulo) Then
                            Resultado.Add(TiposLista(Tipo)(I))
                        End If
                    End If
                Next

            End If
            Return Resultado
        End Function
        ''' <summary>
        ''' First overlapping pair of the two classes, written to the ByRef arguments; when there is
        ''' none they keep what the caller passed. Both class names must be registered, or the
        ''' indexer throws KeyNotFoundException.
        ''' </summary>
        Public Shared Sub TipoComprobarColisionConTipo(Tipo1 As String, Tipo2 As String, ByRef Objeto1 As EncapsuladoC, ByRef Objeto2 As EncapsuladoC)
            For I As Integer = 1 To TiposTotalEncapsulados(Tipo1)
                If TiposLista(Tipo1).ContainsKey(I) Then
                    ' Comparing a class with itself starts J at I+1, so an instance is never its
                    ' own partner and no pair is reported twice in reverse.
                    For J As Integer = If(Tipo1 = Tipo2, I + 1, 1) To TiposTotalEncapsulados(Tipo2)
                        If TiposLista(Tipo2).ContainsKey(J) Then
                            If TiposLista(Tipo1)(I).Sprite.Rectangulo.IntersectsWith(TiposLista(Tipo2)(J).Sprite.Rectangulo) Then
                                Objeto1 = TiposLista(Tipo1)(I)
                                Objeto2 = TiposLista(Tipo2)(J)
                                Return
                            End If
                        End If
                    Next
                End If
            Next
        End Sub
        ''' <summary>
        ''' All overlapping pairs, aligned by index across the two new lists.
        ''' </summary>
        Public Shared Sub TipoComprobarColisionConTipoMultiple(Tipo1 As String, Tipo2 As String, ByRef Lista1 As List(Of EncapsuladoC), ByRef Lista2 As List(Of EncapsuladoC))
            Lista1 = New List(Of EncapsuladoC)
            Lista2 = New List(Of EncapsuladoC)
            For I As Integer = 1 To TiposTotalEncapsulados(Tipo1)
                If TiposLista(Tipo1).ContainsKey(I) Then
                    For J As Integer = If(Tipo1 = Tipo2, I + 1, 1) To TiposTotalEncapsulados(Tipo2)
                        If TiposLista(Tipo2).ContainsKey(J) Then
                            If TiposLista(Tipo1)(I).Sprite.Rectangulo.IntersectsWith(TiposLista(Tipo2)(J).Sprite.Rectangulo) Then
                                Lista1.Add(TiposLista(Tipo1)(I))
                                Lista2.Add(TiposLista(Tipo2)(J))
                            End If
                        End If
                    Next

                End If
            Next
        End Sub
        ''' <summary>
        ''' Restricts the search to sprites whose Z equals capa exactly.
        ''' </summary>
        Public Shared Function TipoComprobarColisionMultiple(Tipo As String, Rectangulo As MotorD.RectanguloF, capa As Integer) As List(Of EncapsuladoC)
            Dim Resultado As New List(Of EncapsuladoC)
            If TiposTotalEncapsulados.ContainsKey(Tipo) Then
                For I As Integer = 1 To TiposTotalEncapsulados(Tipo)
                    If TiposLista(Tipo).ContainsKey(I) Then
                        If TiposLista(Tipo)(I).Sprite.Z = capa Then
                            If TiposLista(Tipo)(I).Sprite.Rectangulo.IntersectsWith(Rectangulo) Then
                                Resultado.Add(TiposLista(Tipo)(I))
                            End If
                        End If
                    End If
                Next

            End If
            Return Resultado
        End Function
        ''' <summary>
        ''' Live count for the class, not the highest ID: IDs 1 to 5 issued with 2 and 4 destroyed
        ''' gives 3.
        ''' </summary>
        Public Shared Function TipoTotal(Tipo As String) As Integer
            If TiposLista.ContainsKey(Tipo) Then
                Return TiposLista(Tipo).Count
            End If
            Return 0
        End Function

        ''' <summary>
        ''' Writes Alpha unchanged to each live sprite.
        ''' </summary>
        Public Shared Sub TipoPonerAlphaTodos(Tipo As String, Alpha As Single)
            If Not TiposTotalEncapsulados.ContainsKey(Tipo) Then Return

            For I As Integer = 1 To TiposTotalEncapsulados(Tipo)
                If TiposLista(Tipo).ContainsKey(I) Then
                    TiposLista(Tipo)(I).Sprite.Alpha = Alpha
                End If
            Next
        End Sub

        ''' <summary>
        ''' Lowers each alpha and clamps it into 0..100: 80 reduced by 15 gives 65, and 10 reduced
        ''' by 15 gives 0.
        ''' </summary>
        Public Shared Sub TipoReducirAlphaTodos(Tipo As String, AlphaReducir As Single)
            If Not TiposTotalEncapsulados.ContainsKey(Tipo) Then Return

            For I As Integer = 1 To TiposTotalEncapsulados(Tipo)
                If TiposLista(Tipo).ContainsKey(I) Then
                    TiposLista(Tipo)(I).Sprite.Alpha -= AlphaReducir
                    If TiposLista(Tipo)(I).Sprite.Alpha > 100 Then
                        TiposLista(Tipo)(I).Sprite.Alpha = 100
                    End If
                    If TiposLista(Tipo)(I).Sprite.Alpha < 0 Then
                        TiposLista(Tipo)(I).Sprite.Alpha = 0
                    End If
                End If
            Next
        End Sub

        ''' <summary>
        ''' Destroys every live instance of the class; walking ID numbers instead of enumerating
        ''' keeps the removals Destruir makes from disturbing the loop.
        ''' </summary>
        Public Shared Sub TipoDestruirTodos(Tipo As String)
            If Not TiposTotalEncapsulados.ContainsKey(Tipo) Then Return

            For I As Integer = 1 To TiposTotalEncapsulados(Tipo)
                If TiposLista(Tipo).ContainsKey(I) Then
                    TiposLista(Tipo)(I).Destruir()
                End If
            Next
        End Sub
        ''' <summary>
        ''' Reuses a freed per-type ID if there is one, else increments the class counter, so the
        ''' first instance of a class gets 1.
        ''' </summary>
        Private Shared Function TiposIDEncapsulado(ByVal Tipo As String) As Integer
            If TiposListaDisponibles(Tipo).Count = 0 Then
                TiposTotalEncapsulados(Tipo) += 1
                Return TiposTotalEncapsulados(Tipo)
            End If
            Return TiposListaDisponibles(Tipo).Dequeue
        End Function

        ''' <summary>
        ''' Global counterpart; numbering starts at 1, leaving 0 to mean unregistered.
        ''' </summary>
        Private Shared Function IDEncapsulado() As Integer
            If ListaDisponibles.Count = 0 Then
                TotalEncapsulados += 1
                Return TotalEncapsulados
            End If
            Return ListaDisponibles.Dequeue
        End Function

        ''' <summary>
        ''' The encapsulado owns its sprite and object and destroys them along with itself. Its
        ''' IDs are freed only if they are still registered to it.
        ''' </summary>
        Public Shared Sub DestruirEncapsulado(ByVal Encapsulado As EncapsuladoC)
            ' Sprite and Objeto are destroyed and cleared, so a repeat call skips them.
            If Not Encapsulado.Sprite Is Nothing Then
                Encapsulado.Sprite.Destruir()
                Encapsulado.Sprite = Nothing
            End If
            If Not Encapsulado.Objeto Is Nothing Then
                Encapsulado.Objeto.Destruir()
                Encapsulado.Objeto = Nothing
            End If

            ' Both the ID and the identity are checked, so a slot reused by a newer encapsulado is
            ' not released on its behalf.
            If Encapsulado.EncapsuladoID > 0 Then
                If Lista.ContainsKey(Encapsulado.EncapsuladoID) AndAlso Lista(Encapsulado.EncapsuladoID) Is Encapsulado Then
                    Lista.Item(Encapsulado.EncapsuladoID) = Nothing
                    Lista.Remove(Encapsulado.EncapsuladoID)
                    ListaDisponibles.Enqueue(Encapsulado.EncapsuladoID)
                End If

            End If
            ' Relies on TipoClase still naming the class the slot was taken under.
            If Encapsulado.TipoEncapsuladoID > 0 Then
                If TiposLista.ContainsKey(Encapsulado.TipoClase) Then
                    If TiposLista.Item(Encapsulado.TipoClase).ContainsKey(Encapsulado.TipoEncapsuladoID) AndAlso TiposLista.Item(Encapsulado.TipoClase).Item(Encapsulado.TipoEncapsuladoID) Is Encapsulado Then
                        TiposLista.Item(Encapsulado.TipoClase).Item(Encapsulado.TipoEncapsuladoID) = Nothing
                        TiposLista.Item(Encapsulado.TipoClase).Remove(Encapsulado.TipoEncapsuladoID)
                        TiposListaDisponibles(Encapsulado.TipoClase).Enqueue(Encapsulado.TipoEncapsuladoID)
                    End If
                End If
            End If
        End Sub
        ''' <summary>
        ''' Runs inside EncapsuladoC's constructor, before any subclass constructor body, with
        ''' GetType returning the most derived class.
        ''' </summary>
        Public Shared Sub ConstruirEncapsulado(ByVal Encapsulado As EncapsuladoC)
            'Cada encapsulado se registra en la lista general y en la lista de su tipo
            Encapsulado.TipoClase = Encapsulado.GetType.Name()

            ' The global slot is taken before the per-type one; both are set before the subclass
            ' constructor code runs.
            Encapsulado.EncapsuladoID = IDEncapsulado()

            Lista.Add(Encapsulado.EncapsuladoID, Encapsulado)

            ' The first instance of a class creates its bucket, free queue and counter together.
            If Not TiposLista.ContainsKey(Encapsulado.TipoClase) Then
                TiposLista.Add(Encapsulado.TipoClase, New Dictionary(Of Integer, EncapsuladoC))
                TiposListaDisponibles.Add(Encapsulado.TipoClase, New Queue(Of Integer))
                TiposTotalEncapsulados.Add(Encapsulado.TipoClase, 0)
            End If
            Encapsulado.TipoEncapsuladoID = TiposIDEncapsulado(Encapsulado.TipoClase)
            TiposLista(Encapsulado.TipoClase).Add(Encapsulado.TipoEncapsuladoID, Encapsulado)

        End Sub
        ''' <summary>
        ''' Destroys live instances first, while the tables they release into still exist, then
        ''' wipes all tables and counters so the next encapsulado gets ID 1.
        ''' </summary>
        Public Shared Sub HacerLimpieza()
            For J As Integer = 1 To TotalEncapsulados
                If Lista.ContainsKey(J) Then
                    Lista(J).Destruir()
                End If
            Next
            ListaDisponibles.Clear()
            TotalEncapsulados = 0
            Lista.Clear()

            TiposTotalEncapsulados.Clear()
            TiposListaDisponibles.Clear()
            TiposLista.Clear()
            EncapsuladosTocables.Clear()
            EncapsuladosTotalTocables = 0
            ListaIDsEncapsuladosDisponiblesTocables.Clear()
        End Sub
        ''' <summary>
        ''' Touch IDs are reused before new ones are counted.
        ''' </summary>
        Private Shared Function IDEncapsuladoLibreTocable() As Integer
            If ListaIDsEncapsuladosDisponiblesTocables.Count = 0 Then
                EncapsuladosTotalTocables += 1
                Return EncapsuladosTotalTocables
            End If
            Return ListaIDsEncapsuladosDisponiblesTocables.Dequeue
        End Function
        ''' <summary>
        ''' With ToqueSuperiorValor set, only the encapsulado of the lowest-Z sprite under the touch
        ''' is considered; otherwise every tocable whose sprite contains the touch point gets it,
        ''' overlapping ones included.
        ''' </summary>
        Public Shared Sub ToqueEmpieza()
            If MotorD.ToqueSuperiorValor Then
                Dim ElSprite As SpriteC = MotorD.ElSpriteSuperior(MotorD.ToqueX, MotorD.ToqueY)
                If Not ElSprite Is Nothing Then
                    If Not ElSprite.Encapsulado Is Nothing Then
                        If ElSprite.Encapsulado.Tocable Then
                            ElSprite.Encapsulado.Tocado = True
                            ElSprite.Encapsulado.ToqueEmpieza()
                        End If
                    End If
                End If
            Else
                For I As Integer = 1 To EncapsuladosTotalTocables
                    If EncapsuladosTocables.ContainsKey(I) Then
                        'no se toca lo que no se ve, salvo que sea tocable invisible
                        If EncapsuladosTocables(I).TocableInVisible = False And EncapsuladosTocables(I).Sprite.Visible = False Then Continue For
                        ' Left and top edges count as inside, right and bottom edges do not.
                        If EncapsuladosTocables(I).Sprite.Rectangulo.Contains(MotorD.ToqueX, MotorD.ToqueY) Then
                            EncapsuladosTocables(I).Tocado = True
                            EncapsuladosTocables(I).ToqueEmpieza()
                        End If

                    End If

                Next
            End If

        End Sub
        ''' <summary>
        ''' Only instances that took the touch start receive the move.
        ''' </summary>
        Public Shared Sub ToqueMueve()
            For I As Integer = 1 To EncapsuladosTotalTocables
                If EncapsuladosTocables.ContainsKey(I) Then
                    If EncapsuladosTocables(I).Tocado Then
                        EncapsuladosTocables(I).ToqueMueve()
                    End If
                End If

            Next
        End Sub
        Public Shared Sub ToqueTermina()
            For I As Integer = 1 To EncapsuladosTotalTocables
                If EncapsuladosTocables.ContainsKey(I) Then
                    If EncapsuladosTocables(I).Tocado Then
                        ' Tocado is reset before the callback runs.
                        EncapsuladosTocables(I).Tocado = False
                        EncapsuladosTocables(I).ToqueTermina()
                    End If
                End If
            Next
        End Sub
        ''' <summary>
        ''' Base class that links game code to a sprite or object without a per-frame call;
        ''' constructing a subclass registers it.
        ''' </summary>
        Public MustInherit Class EncapsuladoC
            Public Sprite As SpriteC
            Public Objeto As ObjetoC
            '''<summary>Esta propiedad está reservada para uso interno del motor.</summary>
            <EditorBrowsable(EditorBrowsableState.Never)>
            Public EncapsuladoID As Integer
            ''' <summary>
            ''' Filled at construction with the runtime class name; destruction finds the per-type
            ''' slot through it.
            ''' </summary>
            Public TipoClase As String
            '''<summary>Esta propiedad está reservada para uso interno del motor.</summary>
            <EditorBrowsable(EditorBrowsableState.Never)>
            Public TipoEncapsuladoID As Integer
            Public Nombre As String
            '''<summary>Esta propiedad está reservada para uso interno del motor.</summary>
            <EditorBrowsable(EditorBrowsableState.Never)>
            Friend Tocado As Boolean
            ''' <summary>
            ''' Touch ID assigned while the instance is tocable.
            ''' </summary>
            Private mTocableID As Integer
            Private mTocable As Boolean
            '''<summary>Esta propiedad nos indica si el toque puede recogerse cuando el sprite asociado está invisible.<br/>
            ''' Por defecto el valor de la propiedad es <i>true</i>.</summary>
            Public TocableInVisible As Boolean = True

            ''' <summary>
            ''' Changes state only when the value differs: True registers the instance under a touch
            ''' ID, False returns the ID to the free queue and unregisters it.
            ''' </summary>
            Public Property Tocable() As Boolean
                Get
                    Return mTocable
                End Get
                Set(ByVal value As Boolean)
                    If Not mTocable = value Then
                        If value Then
                            'a punto de hacerse tocable
                            mTocableID = EncapsuladosD.IDEncapsuladoLibreTocable()
                            EncapsuladosD.EncapsuladosTocables.Add(mTocableID, Me)
                        Else
                            EncapsuladosD.ListaIDsEncapsuladosDisponiblesTocables.Enqueue(mTocableID)
                            EncapsuladosD.EncapsuladosTocables.Remove(mTocableID)
                        End If
                        mTocable = value
                    End If
                End Set
            End Property

            ''' <summary>
            ''' Registers the instance before the subclass constructor runs.
            ''' </summary>
            Public Sub New()
                MotorD.EncapsuladosD.ConstruirEncapsulado(Me)
            End Sub
            ''' <summary>
            ''' Not overridable, unlike ActualizableC.Destruir. Clearing Tocable first releases the
            ''' touch slot before the sprite, object and IDs go.
            ''' </summary>
            Public Sub Destruir()
                Me.Tocable = False
                EncapsuladosD.DestruirEncapsulado(Me)
            End Sub
            ''' <summary>
            ''' Called after a sprite is attached, by CrearSprite or by Importar once the whole
            ''' scene exists.
            ''' </summary>
            Public Overridable Sub SpriteCreado()

            End Sub
            ''' <summary>
            ''' Touch callbacks, empty unless a subclass overrides them.
            ''' </summary>
            Public Overridable Sub ToqueEmpieza()

            End Sub
            Public Overridable Sub ToqueMueve()

            End Sub
            Public Overridable Sub ToqueTermina()

            End Sub
        End Class

    End Class
End Class

' Keeps a shared registry of every ActualizableC. Each one registers itself from its base
' constructor, receiving a global ID in Lista and a per-class ID in TiposLista, and both IDs go
' back to free queues on destruction so later instances reuse them. Every scan walks ID numbers
' from 1 up to the highest one handed out and skips holes with ContainsKey, so removing entries
' while a scan runs does not disturb it. LanzarFotogramas drives NuevoFotograma, the Tipo methods
' query or change all instances of one class, and ToqueEmpieza, ToqueMueve and ToqueTermina route
' a touch to the instances marked Tocable, in that order. HacerLimpieza destroys everything and
' restarts the numbering at 1.
Imports System.ComponentModel

Partial Public Class MotorD
    Public Class ActualizablesD
        ''' <summary>
        ''' Highest global ID handed out since the last cleanup, not the number alive; loops over
        ''' Lista run from 1 to this value.
        ''' </summary>
        Private Shared TotalActualizables As Integer
        ''' <summary>
        ''' Highest touch ID handed out; the touch dispatch loops run from 1 to this value.
        ''' </summary>
        Private Shared ActualizablesTotalTocables As Integer

        ''' <summary>
        ''' Per class name, the highest per-type ID handed out. A key here means the same key also
        ''' exists in TiposLista and TiposListaDisponibles, since ConstruirActualizable adds all
        ''' three together.
        ''' </summary>
        Private Shared TiposTotalActualizables As New Dictionary(Of String, Integer)
        ''' <summary>
        ''' Per class name, the per-type IDs freed by destroyed instances, reused before a new one
        ''' is counted.
        ''' </summary>
        Private Shared TiposListaDisponibles As New Dictionary(Of String, Queue(Of Integer))
        ''' <summary>
        ''' Keyed by GetType.Name, the class name without its namespace, so two classes with the
        ''' same name in different namespaces share one bucket and one ID sequence.
        ''' </summary>
        Public Shared ReadOnly TiposLista As New Dictionary(Of String, Dictionary(Of Integer, ActualizablesD.ActualizableC))
        'Los identificadores libres se reutilizan para no incrementar innecesariamente el total
        Private Shared ListaDisponibles As New Queue(Of Integer)
        ''' <summary>
        ''' Every live actualizable by global ID; destroyed ones are removed, so IDs up to
        ''' TotalActualizables can be missing.
        ''' </summary>
        Public Shared ReadOnly Lista As New Dictionary(Of Integer, ActualizablesD.ActualizableC)
        ''' <summary>
        ''' Actualizables whose Tocable is True, keyed by their own touch ID, filled and emptied
        ''' only by the Tocable setter.
        ''' </summary>
        Private Shared ActualizablesTocables As New Dictionary(Of Integer, ActualizablesD.ActualizableC)
        Private Shared ListaIDsActualizablesDisponiblesTocables As New Queue(Of Integer)

        ''' <summary>
        ''' Returns the live instance of the class with the lowest per-type ID whose sprite
        ''' rectangle overlaps the given one, or Nothing for no hit or an unknown class. Every live
        ''' instance of the class needs a sprite, since Sprite.Rectangulo is read unchecked. Overlap
        ''' is strict: a sprite spanning X 0 to 10 does not hit a rectangle that starts at X 10.
        ''' </summary>
        Public Shared Function TipoComprobarColision(Tipo As String, Rectangulo As MotorD.RectanguloF) As ActualizableC
            If TiposTotalActualizables.ContainsKey(Tipo) Then
                For I As Integer = 1 To TiposTotalActualizables(Tipo)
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
        ''' Same scan as TipoComprobarColision but collects every hit in per-type ID order; the list
        ''' is empty, never Nothing, when nothing overlaps or the class is unknown.
        ''' </summary>
        Public Shared Function TipoComprobarColisionMultiple(Tipo As String, Rectangulo As MotorD.RectanguloF) As List(Of ActualizableC)
            Dim Resultado As New List(Of ActualizableC)
            If TiposTotalActualizables.ContainsKey(Tipo) Then
                For I As Integer = 1 To TiposTotalActualizables(Tipo)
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
        ''' Finds the first overlapping pair between two classes and writes it to Objeto1 and
        ''' Objeto2; with no overlap both keep what the caller passed, so reset them before calling.
        ''' Unlike the single-class queries, both names must already be registered or the dictionary
        ''' lookup throws KeyNotFoundException.
        ''' </summary>
        Public Shared Sub TipoComprobarColisionConTipo(Tipo1 As String, Tipo2 As String, ByRef Objeto1 As ActualizableC, ByRef Objeto2 As ActualizableC)
            For I As Integer = 1 To TiposTotalActualizables(Tipo1)
                If TiposLista(Tipo1).ContainsKey(I) Then
                    For J As Integer = If(Tipo1 = Tipo2, I + 1, 1) To TiposTotalActualizables(Tipo2)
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
        ''' Collects every overlapping pair; Lista1(k) and Lista2(k) form pair k, so an instance
        ''' that overlaps several others appears once per pair. Both lists are replaced with new
        ''' ones, and both class names must be registered.
        ''' </summary>
        Public Shared Sub TipoComprobarColisionConTipoMultiple(Tipo1 As String, Tipo2 As String, ByRef Lista1 As List(Of ActualizableC), ByRef Lista2 As List(Of ActualizableC))
            Lista1 = New List(Of ActualizableC)
            Lista2 = New List(Of ActualizableC)
            For I As Integer = 1 To TiposTotalActualizables(Tipo1)
                If TiposLista(Tipo1).ContainsKey(I) Then
                    For J As Integer = If(Tipo1 = Tipo2, I + 1, 1) To TiposTotalActualizables(Tipo2)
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
        ''' Overload that also requires the sprite's Z to equal capa exactly before testing overlap,
        ''' so only one layer is searched.
        ''' </summary>
        Public Shared Function TipoComprobarColisionMultiple(Tipo As String, Rectangulo As MotorD.RectanguloF, capa As Integer) As List(Of ActualizableC)
            Dim Resultado As New List(Of ActualizableC)
            If TiposTotalActualizables.ContainsKey(Tipo) Then
                For I As Integer = 1 To TiposTotalActualizables(Tipo)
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
        ''' Counts live instances, which can be lower than the highest per-type ID: after three are
        ''' created and one destroyed it returns 2 while the ID counter stays at 3.
        ''' </summary>
        Public Shared Function TipoTotal(Tipo As String) As Integer
            If TiposLista.ContainsKey(Tipo) Then
                Return TiposLista(Tipo).Count
            End If
            Return 0
        End Function

        ''' <summary>
        ''' Sets the given alpha on every live instance's sprite, with no clamping.
        ''' </summary>
        Public Shared Sub TipoPonerAlphaTodos(Tipo As String, Alpha As Single)
            If Not TiposTotalActualizables.ContainsKey(Tipo) Then Return

            For I As Integer = 1 To TiposTotalActualizables(Tipo)
                If TiposLista(Tipo).ContainsKey(I) Then
                    TiposLista(Tipo)(I).Sprite.Alpha = Alpha
                End If
            Next
        End Sub

        ''' <summary>
        ''' Subtracts from each sprite's alpha and clamps the result to 0..100, so alpha 30 reduced
        ''' by 50 ends at 0; a negative amount raises alpha, up to 100.
        ''' </summary>
        Public Shared Sub TipoReducirAlphaTodos(Tipo As String, AlphaReducir As Single)
            If Not TiposTotalActualizables.ContainsKey(Tipo) Then Return

            For I As Integer = 1 To TiposTotalActualizables(Tipo)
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
        ''' Calls Destruir on each live instance. Destruir removes the instance from TiposLista
        ''' mid-loop, which is harmless because the loop walks ID numbers rather than enumerating
        ''' the dictionary. The upper bound is read once, so instances created during the loop with
        ''' new higher IDs are not reached.
        ''' </summary>
        Public Shared Sub TipoDestruirTodos(Tipo As String)
            If Not TiposTotalActualizables.ContainsKey(Tipo) Then Return

            For I As Integer = 1 To TiposTotalActualizables(Tipo)
                If TiposLista(Tipo).ContainsKey(I) Then
                    TiposLista(Tipo)(I).Destruir()
                End If
            Next
        End Sub
        ''' <summary>
        ''' Hands out a freed per-type ID first and otherwise counts up: with IDs 1, 2 and 3 issued
        ''' and 2 freed, the next instance gets 2 and the one after gets 4. The class must already
        ''' have its entries, which ConstruirActualizable creates before calling this.
        ''' </summary>
        Private Shared Function TiposIDActualizable(ByVal Tipo As String) As Integer
            If TiposListaDisponibles(Tipo).Count = 0 Then
                TiposTotalActualizables(Tipo) += 1
                Return TiposTotalActualizables(Tipo)
            End If
            Return TiposListaDisponibles(Tipo).Dequeue
        End Function

        ''' <summary>
        ''' Same reuse rule for the global numbering; IDs start at 1, so 0 never names a registered
        ''' instance.
        ''' </summary>
        Private Shared Function IDActualizable() As Integer
            If ListaDisponibles.Count = 0 Then
                TotalActualizables += 1
                Return TotalActualizables
            End If
            Return ListaDisponibles.Dequeue
        End Function

        ''' <summary>
        ''' An actualizable owns its sprite and object, so destroying it destroys them too. Its
        ''' IDs go back to the free queues while they are still its own.
        ''' </summary>
        Public Shared Sub DestruirActualizable(ByVal Actualizable As ActualizableC)
            ' The references are set to Nothing after destroying, so a second call finds nothing
            ' left to destroy.
            If Not Actualizable.Sprite Is Nothing Then
                Actualizable.Sprite.Destruir()
                Actualizable.Sprite = Nothing
            End If
            If Not Actualizable.Objeto Is Nothing Then
                Actualizable.Objeto.Destruir()
                Actualizable.Objeto = Nothing
            End If

            ' An ID of 0 means the instance never registered. The identity check keeps a repeat
            ' call from freeing an ID that a newer instance has since reused; without it that
            ' newcomer would be dropped from Lista and its ID handed out twice.
            If Actualizable.ActualizableID > 0 Then
                If Lista.ContainsKey(Actualizable.ActualizableID) AndAlso Lista(Actualizable.ActualizableID) Is Actualizable Then
                    Lista.Item(Actualizable.ActualizableID) = Nothing
                    Lista.Remove(Actualizable.ActualizableID)
                    ListaDisponibles.Enqueue(Actualizable.ActualizableID)
                End If
            End If
            ' The same guarded release for the per-type slot, found through TipoClase, so
            ' TipoClase must still hold the name it was registered under.
            If Actualizable.TipoActualizableID > 0 Then
                If TiposLista.ContainsKey(Actualizable.TipoClase) Then
                    If TiposLista.Item(Actualizable.TipoClase).ContainsKey(Actualizable.TipoActualizableID) AndAlso TiposLista.Item(Actualizable.TipoClase).Item(Actualizable.TipoActualizableID) Is Actualizable Then
                        TiposLista.Item(Actualizable.TipoClase).Item(Actualizable.TipoActualizableID) = Nothing
                        TiposLista.Item(Actualizable.TipoClase).Remove(Actualizable.TipoActualizableID)
                        TiposListaDisponibles(Actualizable.TipoClase).Enqueue(Actualizable.TipoActualizableID)
                    End If
                End If
            End If
        End Sub
        ''' <summary>
        ''' Called from ActualizableC's constructor, so it runs before the derived class's
        ''' constructor body; GetType still gives the most derived class, and that name becomes
        ''' TipoClase. The global ID is taken first, then the class bucket is created on its first
        ''' instance, then the per-type ID.
        ''' </summary>
        Public Shared Sub ConstruirActualizable(ByVal Actualizable As ActualizableC)
            Actualizable.TipoClase = Actualizable.GetType.Name()

            Actualizable.ActualizableID = IDActualizable()

            Lista.Add(Actualizable.ActualizableID, Actualizable)

            ' The three per-type dictionaries gain a key together here and lose it only together
            ' in HacerLimpieza, which lets the Tipo methods check only TiposTotalActualizables
            ' before indexing TiposLista.
            If Not TiposLista.ContainsKey(Actualizable.TipoClase) Then
                TiposLista.Add(Actualizable.TipoClase, New Dictionary(Of Integer, ActualizableC))
                TiposListaDisponibles.Add(Actualizable.TipoClase, New Queue(Of Integer))
                TiposTotalActualizables.Add(Actualizable.TipoClase, 0)
            End If
            Actualizable.TipoActualizableID = TiposIDActualizable(Actualizable.TipoClase)
            TiposLista(Actualizable.TipoClase).Add(Actualizable.TipoActualizableID, Actualizable)

        End Sub
        ''' <summary>
        ''' Destroys every live instance while the dictionaries still exist, since Destruir needs
        ''' them to release touch and type IDs, and only then clears all state and resets the
        ''' counters so numbering restarts at 1.
        ''' </summary>
        Friend Shared Sub HacerLimpieza()
            For J As Integer = 1 To TotalActualizables
                If Lista.ContainsKey(J) Then
                    Lista(J).Destruir()
                End If
            Next
            ListaDisponibles.Clear()
            TotalActualizables = 0
            Lista.Clear()

            TiposTotalActualizables.Clear()
            TiposListaDisponibles.Clear()
            TiposLista.Clear()
            ActualizablesTocables.Clear()
            ActualizablesTotalTocables = 0
            ListaIDsActualizablesDisponiblesTocables.Clear()
        End Sub
        ''' <summary>
        ''' Calls NuevoFotograma in global ID order, which stops matching creation order once freed
        ''' IDs are reused. The upper bound is read once per call, so an instance created during the
        ''' loop with a new highest ID first runs on the next call.
        ''' </summary>
        Public Shared Sub LanzarFotogramas()
            For J As Integer = 1 To TotalActualizables
                If Lista.ContainsKey(J) Then
                    Lista(J).NuevoFotograma()
                End If
            Next
        End Sub
        ''' <summary>
        ''' Touch IDs follow the same reuse-first rule as the other ID pools.
        ''' </summary>
        Private Shared Function IDActualizableLibreTocable() As Integer
            If ListaIDsActualizablesDisponiblesTocables.Count = 0 Then
                ActualizablesTotalTocables += 1
                Return ActualizablesTotalTocables
            End If
            Return ListaIDsActualizablesDisponiblesTocables.Dequeue
        End Function
        ''' <summary>
        ''' In ToqueSuperiorValor mode only the topmost sprite under the touch, as chosen by
        ''' ElSpriteSuperior, can receive it, and only when its actualizable is tocable. Otherwise
        ''' every tocable whose sprite contains the point receives it, so overlapping ones are all
        ''' touched. Tocado is set before the callback so ToqueMueve and ToqueTermina reach the
        ''' instance later.
        ''' </summary>
        Public Shared Sub ToqueEmpieza()
            If MotorD.ToqueSuperiorValor Then
                Dim ElSprite As SpriteC = MotorD.ElSpriteSuperior(MotorD.ToqueX, MotorD.ToqueY)
                If Not ElSprite Is Nothing Then
                    If Not ElSprite.Actualizable Is Nothing AndAlso ElSprite.Actualizable.Tocable Then
                        ElSprite.Actualizable.Tocado = True
                        ElSprite.Actualizable.ToqueEmpieza()
                    End If
                End If
            Else
                For I As Integer = 1 To ActualizablesTotalTocables
                    ' Skips an entry only when TocableInVisible is False and its sprite is hidden;
                    ' with the default True, hidden sprites still take touches. A registered entry
                    ' needs a sprite, since Sprite is read unchecked.
                    If ActualizablesTocables.ContainsKey(I) AndAlso Not (Not ActualizablesTocables(I).TocableInVisible And Not ActualizablesTocables(I).Sprite.Visible) Then
                        ' Contains counts the left and top edges as inside and the right and
                        ' bottom edges as outside.
                        If ActualizablesTocables(I).Sprite.Rectangulo.Contains(MotorD.ToqueX, MotorD.ToqueY) Then
                            ActualizablesTocables(I).Tocado = True
                            ActualizablesTocables(I).ToqueEmpieza()
                        End If
                    End If
                Next
            End If
        End Sub
        ''' <summary>
        ''' Forwards a touch move only to the instances that received the start, since only they
        ''' have Tocado set.
        ''' </summary>
        Public Shared Sub ToqueMueve()
            For I As Integer = 1 To ActualizablesTotalTocables
                If ActualizablesTocables.ContainsKey(I) Then
                    If ActualizablesTocables(I).Tocado Then
                        ActualizablesTocables(I).ToqueMueve()
                    End If
                End If
            Next
        End Sub
        Public Shared Sub ToqueTermina()
            For I As Integer = 1 To ActualizablesTotalTocables
                If ActualizablesTocables.ContainsKey(I) Then
                    If ActualizablesTocables(I).Tocado Then
                        ' The flag is cleared before ToqueTermina runs, so the callback already
                        ' sees the touch as over.
                        ActualizablesTocables(I).Tocado = False
                        ActualizablesTocables(I).ToqueTermina()
                    End If
                End If
            Next
        End Sub

        ''' <summary>
        ''' Base class for per-frame game logic; constructing any subclass registers it, so
        ''' NuevoFotograma is called by every LanzarFotogramas from then on until Destruir.
        ''' </summary>
        Public MustInherit Class ActualizableC
            ''' <summary>
            ''' Sprite and Objeto are owned: DestruirActualizable destroys both.
            ''' </summary>
            Public Sprite As SpriteC
            Public Objeto As ObjetoC
            '''<summary>Esta propiedad está reservada para uso interno del motor.</summary>
            <EditorBrowsable(EditorBrowsableState.Never)>
            Friend ActualizableID As Integer
            ''' <summary>
            ''' Set at construction from the runtime class name and used by DestruirActualizable to
            ''' find the per-type slot, so it must keep that value.
            ''' </summary>
            Public TipoClase As String
            Public TipoActualizableID As Integer
            Public Nombre As String
            '''<summary>Esta propiedad está reservada para uso interno del motor.</summary>
            <EditorBrowsable(EditorBrowsableState.Never)>
            Friend Tocado As Boolean
            ''' <summary>
            ''' Touch ID while Tocable is True, 0 otherwise.
            ''' </summary>
            Private mTocableID As Integer
            Private mTocable As Boolean
            '''<summary>Esta propiedad nos indica si el toque puede recogerse cuando el sprite asociado está invisible.<br/>
            ''' Por defecto el valor de la propiedad es <i>true</i>.</summary>
            Public TocableInVisible As Boolean = True

            ''' <summary>
            ''' Acts only on a real change, so setting True twice does not register twice. True
            ''' takes a touch ID and adds the instance to the touch table; False returns the ID and
            ''' removes it.
            ''' </summary>
            Public Property Tocable() As Boolean
                Get
                    Return mTocable
                End Get
                Set(ByVal value As Boolean)
                    If Not mTocable = value Then
                        If value Then
                            'a punto de hacerse tocable
                            mTocableID = ActualizablesD.IDActualizableLibreTocable()
                            ActualizablesD.ActualizablesTocables.Add(mTocableID, Me)
                        Else
                            ActualizablesD.ListaIDsActualizablesDisponiblesTocables.Enqueue(mTocableID)
                            ActualizablesD.ActualizablesTocables.Remove(mTocableID)
                            mTocableID = 0
                        End If
                        mTocable = value
                    End If
                End Set
            End Property
            ''' <summary>
            ''' Called once per LanzarFotogramas for each live instance.
            ''' </summary>
            Public MustOverride Sub NuevoFotograma()
            ''' <summary>
            ''' Registration happens here, so even an instance that is never given a sprite is in
            ''' Lista and receives NuevoFotograma.
            ''' </summary>
            Public Sub New()
                MotorD.ActualizablesD.ConstruirActualizable(Me)
            End Sub

            ''' <summary>
            ''' Called by a behaviour linked to this actualizable when it reports the end of a run
            ''' of a nonzero action ID, or is destroyed before reporting it.
            ''' </summary>
            Public Overridable Sub AccionTerminada(AccionID As Integer)

            End Sub
            ''' <summary>
            ''' Tocable is cleared first so the touch ID is released while the tables still exist;
            ''' an override must call this base version or the instance stays registered.
            ''' </summary>
            Public Overridable Sub Destruir()
                Me.Tocable = False
                ActualizablesD.DestruirActualizable(Me)
            End Sub
            ''' <summary>
            ''' Raised once the sprite is attached: by CrearSprite, or for scene files by Importar
            ''' after every sprite of the scene exists.
            ''' </summary>
            Public Overridable Sub SpriteCreado()

            End Sub
            ''' <summary>
            ''' Touch hooks called by the dispatchers above; they do nothing unless overridden.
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

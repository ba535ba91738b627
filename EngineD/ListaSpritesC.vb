''' <summary>
''' Groups sprites into one list so that a single assignment of X, Y, Alpha or Visible, or a single
''' Destruir call, reaches every member. Singular getters read only the first sprite, while plural
''' getters collect one value per sprite in list order.
''' </summary>
Public Class ListaSpritesC
    Inherits List(Of MotorD.SpriteC)

    Public ReadOnly Property Sprite As MotorD.SpriteC
        Get
            ' Sprite, Actualizable and Encapsulado index element 0, so on an empty list they throw
            ' instead of returning Nothing.
            Return Me(0)
        End Get
    End Property

    Public ReadOnly Property Sprites As List(Of MotorD.SpriteC)
        Get
            ' Hands back this same instance, not a copy, so adding or removing through it changes
            ' this list.
            Return Me
        End Get
    End Property

    Public ReadOnly Property Actualizable() As MotorD.ActualizablesD.ActualizableC
        Get
            Return Me(0).Actualizable
        End Get
    End Property

    Public ReadOnly Property Actualizables As List(Of MotorD.ActualizablesD.ActualizableC)
        Get
            ' Builds a new list on each read, so changes to it do not alter the sprites held here.
            Dim AcList As New List(Of MotorD.ActualizablesD.ActualizableC)

            For Each item As MotorD.SpriteC In Me
                AcList.Add(item.Actualizable)
            Next

            Return AcList
        End Get
    End Property

    Public ReadOnly Property Encapsulado() As MotorD.EncapsuladosD.EncapsuladoC
        Get
            Return Me(0).Encapsulado
        End Get
    End Property

    Public ReadOnly Property Encapsulados As List(Of MotorD.EncapsuladosD.EncapsuladoC)
        Get
            Dim EncList As New List(Of MotorD.EncapsuladosD.EncapsuladoC)

            For Each item As MotorD.SpriteC In Me
                EncList.Add(item.Encapsulado)
            Next

            Return EncList
        End Get
    End Property

    Public WriteOnly Property Visible() As Boolean
        Set(ByVal value As Boolean)
            For Each itm As MotorD.SpriteC In Me
                itm.Visible = value
            Next
        End Set
    End Property

    Public WriteOnly Property Alpha() As Single
        Set(ByVal value As Single)
            ' Negative values are clamped to 0 before being set on each sprite; values above 1
            ' pass through unchanged.
            If value < 0.0F Then value = 0.0F
            For Each itm As MotorD.SpriteC In Me
                itm.Alpha = value
            Next
        End Set
    End Property

    Public WriteOnly Property X() As Single
        Set(ByVal value As Single)
            For Each itm As MotorD.SpriteC In Me
                itm.X = value
            Next
        End Set
    End Property

    Public WriteOnly Property Y() As Single
        Set(ByVal value As Single)
            For Each itm As MotorD.SpriteC In Me
                itm.Y = value
            Next
        End Set
    End Property

    ''' <summary>
    ''' Saca el sprite del juego y lo envía al gestor de basura para que se borre en la siguiente pasada
    ''' </summary>
    Public Sub Destruir()
        For Each itm As MotorD.SpriteC In Me
            itm.Destruir()
        Next
    End Sub
End Class

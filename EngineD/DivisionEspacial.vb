''' <summary>
''' Buckets sprites into a grid of square cells so a proximity query only returns sprites sharing a
''' cell with the given one. Registered sprites live in a master list, and Actualizar empties every
''' cell and files each sprite into every cell its box overlaps. Positions and registrations
''' therefore reach the cells only after Actualizar runs, so it must be called before
''' ObtenerObjetosCercanos.
''' </summary>
Public Class DivisionEspacial

    Private TamCelda As Integer = 100

    Private Celdas() As List(Of MotorD.SpriteC)
    Private Sprites As New List(Of MotorD.SpriteC)
    Private Columnas As Integer = 10
    Private Filas As Integer = 10

    Public Sub New(ByVal Filas As Integer, ByVal Columnas As Integer, ByVal TamCelda As Integer)
        Me.TamCelda = TamCelda
        Me.Filas = Filas
        Me.Columnas = Columnas
        ReDim Celdas(Filas * Columnas)
        For i As Integer = 0 To Celdas.Length - 1
            ' Every slot gets an empty list up front, so the cells can be indexed without null
            ' checks.
            Celdas(i) = New List(Of MotorD.SpriteC)
        Next
    End Sub

    Public Sub PonerSprite(ByVal ElSprite As MotorD.SpriteC)
        Sprites.Add(ElSprite)
    End Sub

    Public Sub QuitarSprite(ByVal ElSprite As MotorD.SpriteC)
        Sprites.Remove(ElSprite)
    End Sub

    Public Sub Actualizar()
        ' Borrar los sprites de las celdas
        For Each LaLista As List(Of MotorD.SpriteC) In Celdas
            LaLista.Clear()
        Next
        ' Añadir los sprites en las celdas
        Dim IdsDeCeldasOcupadas As List(Of Integer)
        Dim IdCelda As Integer
        For Each Sprite As MotorD.SpriteC In Sprites
            IdsDeCeldasOcupadas = ObtenerIds(Sprite)
            For Each IdCelda In IdsDeCeldasOcupadas
                Celdas(IdCelda).Add(Sprite)
            Next
        Next
    End Sub

    Public Function ObtenerObjetosCercanos(ByVal ElSprite As MotorD.SpriteC) As IEnumerable(Of MotorD.SpriteC)
        Dim IdsDeCeldasOcupadas As List(Of Integer) = ObtenerIds(ElSprite)
        Dim LosSprites As New List(Of MotorD.SpriteC)

        For Each IdCelda As Integer In IdsDeCeldasOcupadas
            LosSprites.AddRange(Celdas(IdCelda))
        Next

        ' A registered sprite lies in its own cells and so appears in its own result; Distinct
        ' drops copies of sprites that span several of the gathered cells.
        Return LosSprites.Distinct
    End Function

    Public Function ObtenerObjetosCercanos(ByVal ElSprite As MotorD.SpriteC, ByVal GrupoColision As Integer) As IEnumerable(Of MotorD.SpriteC)
        Dim IdsDeCeldasOcupadas As List(Of Integer) = ObtenerIds(ElSprite)
        Dim LosSprites As New List(Of MotorD.SpriteC)

        For Each IdCelda As Integer In IdsDeCeldasOcupadas
            LosSprites.AddRange(Celdas(IdCelda))
        Next

        ' Gathers the same cells as the overload above, then keeps only sprites whose
        ' GrupoColision equals the argument.
        Return LosSprites.Where(Function(spr) spr.GrupoColision = GrupoColision).Distinct
    End Function

    Private Function ObtenerIds(Sprite As MotorD.SpriteC) As List(Of Integer)
        Dim Ids As New List(Of Integer)
        Dim ColI, ColD, FilaI, FilaA As Integer
        ' Cell id is column + row * Columnas, with CInt rounding before the integer division. With
        ' TamCelda 100 and 10 columns, X=150, Ancho=100, Y=250, Alto=50 gives columns 1-2 and rows
        ' 2-3, so the ids are 21, 31, 22 and 32. Edges are clamped to the grid, so a sprite wholly
        ' right of or below it gets no ids.
        ColI = Math.Max(CInt(Sprite.X) \ TamCelda, 0)
        ColD = CInt(Sprite.X + Sprite.Ancho) \ TamCelda
        ColD = Math.Min(ColD, Columnas - 1)
        FilaI = Math.Max(CInt(Sprite.Y) \ TamCelda, 0)
        FilaA = CInt(Sprite.Y + Sprite.Alto) \ TamCelda
        FilaA = Math.Min(FilaA, Filas - 1)

        For i As Integer = ColI To ColD
            For j As Integer = FilaI To FilaA
                Ids.Add(i + j * Columnas)
            Next
        Next
        Return Ids
    End Function

End Class

''' <summary>
''' Checks DivisionEspacial's neighbour queries and RectanguloF's geometry rules with small worked
''' layouts. The grid tests place sprites, call Actualizar, and then query neighbours, which come
''' back in the order the sprites were added and include the queried sprite itself.
''' </summary>
Public Class GeometriaTests
    <Fact>
    Public Sub DivisionEspacialDaLosVecinosDeLasCeldasQueOcupaYPorGrupo()
        EngineLimpio()
        ' 3 x 3 cells of 100: Uno spans x 50-70 (column 0), Puente 90-110 (columns 0 and 1), Otro
        ' 150-170 (column 1) and Lejos 280-330 (column 2).
        Dim Rejilla As New DivisionEspacial(3, 3, 100)
        Dim Uno As New MotorD.SpriteC("uno", "logo.png", 50, 50, 20, 20, 1) With {.GrupoColision = 1}
        Dim Puente As New MotorD.SpriteC("puente", "logo.png", 90, 50, 20, 20, 1) With {.GrupoColision = 1}
        Dim Otro As New MotorD.SpriteC("otro", "logo.png", 150, 50, 20, 20, 1) With {.GrupoColision = 2}
        Dim Lejos As New MotorD.SpriteC("lejos", "logo.png", 280, 280, 50, 50, 1)
        For Each S In {Uno, Puente, Otro, Lejos}
            Rejilla.PonerSprite(S)
        Next
        Rejilla.Actualizar()

        Assert.Equal({Uno, Puente}, Rejilla.ObtenerObjetosCercanos(Uno))
        Assert.Equal({Puente, Otro}, Rejilla.ObtenerObjetosCercanos(Otro))
        ' The second argument filters by group 1, not by Otro's own group 2, so only Puente is
        ' left.
        Assert.Equal({Puente}, Rejilla.ObtenerObjetosCercanos(Otro, 1))
        ' Lejos overhangs the grid's right and bottom edges and still finds only itself.
        Assert.Equal({Lejos}, Rejilla.ObtenerObjetosCercanos(Lejos))

        ' Cells hold the positions of the last Actualizar.
        Lejos.X = 60
        Lejos.Y = 60
        Rejilla.QuitarSprite(Puente)
        ' Before Actualizar the cells still hold Puente, even though it was removed.
        Assert.Equal({Uno, Puente}, Rejilla.ObtenerObjetosCercanos(Uno))
        Rejilla.Actualizar()
        ' After Actualizar, Lejos at 60-110 shares column 0 with Uno, and Puente is gone.
        Assert.Equal({Uno, Lejos}, Rejilla.ObtenerObjetosCercanos(Uno))
    End Sub

    <Fact>
    Public Sub DivisionEspacialRecortaALaRejillaLoQueSalePorLaIzquierdaYArriba()
        EngineLimpio()
        ' 10 x 10 cells of 100 cover 0-1000; Fuera's x of -150 to -130 lies wholly left of column
        ' 0.
        Dim Rejilla As New DivisionEspacial(10, 10, 100)
        Dim Fuera As New MotorD.SpriteC("fuera", "logo.png", -150, 450, 20, 20, 1)
        Dim Borde As New MotorD.SpriteC("borde", "logo.png", 950, 350, 20, 20, 1)
        Dim Esquina As New MotorD.SpriteC("esquina", "logo.png", -150, -150, 200, 200, 1)
        Dim Dentro As New MotorD.SpriteC("dentro", "logo.png", 20, 20, 20, 20, 1)
        For Each S In {Fuera, Borde, Esquina, Dentro}
            Rejilla.PonerSprite(S)
        Next
        Rejilla.Actualizar()
        ' Fuera is in no cell: not in the last column's cell of the row above.
        Assert.Equal({Borde}, Rejilla.ObtenerObjetosCercanos(Borde))
        ' Esquina spans -150 to 50 on both axes, so it is clipped into cell (0, 0) with Dentro.
        Assert.Equal({Esquina, Dentro}, Rejilla.ObtenerObjetosCercanos(Dentro))
    End Sub

    <Fact>
    Public Sub RectanguloFContieneSemiabiertoSeCortaEstrictoYCombina()
        ' Contains is half-open: 0 is inside, and 10 on either axis is outside.
        Dim R As New MotorD.RectanguloF(0, 0, 10, 10)
        Assert.True(R.Contains(0, 0))
        Assert.True(R.Contains(9.9F, 9.9F))
        Assert.False(R.Contains(10, 5))
        Assert.False(R.Contains(5, 10))

        Dim Lado As New MotorD.RectanguloF(10, 0, 5, 5)
        ' Rectangles that only touch at x = 10 do not intersect.
        Assert.False(R.IntersectsWith(Lado))
        Assert.True(R.IntersectsWith(New MotorD.RectanguloF(9, 9, 5, 5)))
        Assert.Equal(New MotorD.RectanguloF(5, 5, 5, 5), MotorD.RectanguloF.Intersect(R, New MotorD.RectanguloF(5, 5, 10, 10)))
        ' Touching rectangles still give a zero-width Intersect, whereas disjoint ones give Empty.
        Assert.Equal(New MotorD.RectanguloF(10, 0, 0, 5), MotorD.RectanguloF.Intersect(R, Lado))
        Assert.Equal(MotorD.RectanguloF.Empty, MotorD.RectanguloF.Intersect(R, New MotorD.RectanguloF(20, 20, 5, 5)))
        Assert.Equal(New MotorD.RectanguloF(0, 0, 25, 10), MotorD.RectanguloF.Union(R, New MotorD.RectanguloF(20, 5, 5, 5)))

        ' Worked: 10 - 2 = 8 and 20 + 2 * 2 = 24 across; 10 - 3 = 7 and 20 + 2 * 3 = 26 down.
        Dim Grande = MotorD.RectanguloF.Inflate(New MotorD.RectanguloF(10, 10, 20, 20), 2, 3)
        Assert.Equal(New MotorD.RectanguloF(8, 7, 24, 26), Grande)
        ' Inflate on the variable changes it in place, so negative amounts undo the shared call.
        Grande.Inflate(-2, -3)
        Assert.Equal(New MotorD.RectanguloF(10, 10, 20, 20), Grande)
    End Sub
End Class

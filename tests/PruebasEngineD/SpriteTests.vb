Public Class SpriteTests
    <Fact>
    Public Sub ConImagenesRetinaLaZonaDeTexturaSeDoblaUnaSolaVez()
        EngineLimpio()
        MotorD.UsarImagenesRetina = True
        Try
            Dim S As New MotorD.SpriteC("s", "logo.png", 0, 0)
            ' AnchoReal and AltoReal are half the texture's size, so 4 x 2 shows 8 x 4 of its pixels.
            S.UVAncho = 4
            S.UVAlto = 2
            Assert.Equal(4 / S.AnchoReal, S.UV(2).X, 5)
            S.UVAncho = 4
            Assert.Equal(2 / S.AltoReal, S.UV(2).Y, 5)
        Finally
            MotorD.UsarImagenesRetina = False
        End Try
    End Sub
End Class

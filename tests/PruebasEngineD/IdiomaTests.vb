''' <summary>
''' Checks that the device code picks the language and tag: es_ES gives Spanish, ja gives tag jp,
''' and an unknown code falls back to English. The tag replaces a texture's _en suffix, and the
''' prefix goes before the name.
''' </summary>
Public Class IdiomaTests
    <Theory>
    <InlineData("es_ES", OpcionesDeIdioma.IdiomasDisponibles.Espanol, "es")>
    <InlineData("fr", OpcionesDeIdioma.IdiomasDisponibles.Frances, "fr")>
    <InlineData("ja", OpcionesDeIdioma.IdiomasDisponibles.Japones, "jp")>
    <InlineData("xx", OpcionesDeIdioma.IdiomasDisponibles.Ingles, "en")>
    Public Sub ElCodigoDelDispositivoEligeElIdiomaYElNombreDeLasTexturas(Codigo As String, Idioma As OpcionesDeIdioma.IdiomasDisponibles, Tag As String)
        Try
            OpcionesDeIdioma.IdiomaDispositivoMotorNoUsar = Codigo
            MotorD.PrefijoTexturas = "ld_"
            Assert.Equal(Idioma, OpcionesDeIdioma.Idioma)
            Assert.Equal(Tag, OpcionesDeIdioma.IdiomaTag)
            Assert.Equal("/Application/Texturas/ld_titulo_" & Tag & ".png", MotorD.CalcularNombreTextura("titulo_en.png"))
            Assert.Equal("/Application/Texturas/ld_fondo.png", MotorD.CalcularNombreTextura("fondo.png"))
        Finally
            ' The language and prefix are shared statics, so the defaults are restored for other
            ' tests.
            OpcionesDeIdioma.IdiomaDispositivoMotorNoUsar = "en"
            MotorD.PrefijoTexturas = ""
        End Try
    End Sub
End Class

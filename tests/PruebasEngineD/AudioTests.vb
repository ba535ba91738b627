''' <summary>
''' These tests check the audio calls by writing one-byte files into /Application/Sonido, capturing
''' Console output while the calls run, and comparing the printed "sound:" and "music:" lines. They
''' show that a loaded effect or music track plays on after its file is deleted. A cleanup called
''' with False keeps those caches, while a plain cleanup empties them, so a later play of a missing
''' file throws FileNotFoundException. ConSonidos restores the console and deletes its files even
''' when the test body throws.
''' </summary>
Public Class AudioTests
    Private Const Carpeta As String = "/Application/Sonido/"

    ''' <summary>Runs Prueba with a tiny file for each name under /Application/Sonido (deleted after) and returns what the speaker printed.</summary>
    Private Shared Function ConSonidos(Prueba As Action, ParamArray Nombres() As String) As String
        ' Collects everything printed while Prueba runs; its text is returned after the console is
        ' restored.
        Dim Salida As New IO.StringWriter
        Dim Anterior = Console.Out
        IO.Directory.CreateDirectory(Carpeta)
        Try
            For Each Nombre In Nombres
                ' A single zero byte is enough because the tests check the printed paths, not the
                ' sound.
                IO.File.WriteAllBytes(Carpeta & Nombre, {0})
            Next
            Console.SetOut(Salida)
            Prueba()
        Finally
            ' Restoring in Finally keeps a failing test from leaving Console redirected for later
            ' tests.
            Console.SetOut(Anterior)
            For Each Nombre In Nombres
                ' File.Delete does not throw for a missing file, so files the test body already
                ' deleted are skipped.
                IO.File.Delete(Carpeta & Nombre)
            Next
        End Try
        Return Salida.ToString
    End Function

    <Fact>
    Public Sub EfectosYMusicaSeCarganUnaVezYSuenanDesdeLaCarpetaDeSonido()
        EngineLimpio()
        Dim Oido = ConSonidos(Sub()
                                 MotorD.Audio.CargarEfecto("Prueba_efecto.wav")
                                 MotorD.Audio.ReproducirMusica("Prueba_musica.mp3")
                                 ' Loaded once: they play on after their files are gone.
                                 IO.File.Delete(Carpeta & "Prueba_efecto.wav")
                                 IO.File.Delete(Carpeta & "Prueba_musica.mp3")
                                 MotorD.Audio.ReproducirEfecto("Prueba_efecto.wav")
                                 MotorD.Audio.ReproducirMusica("Prueba_musica.mp3")
                                 MotorD.Audio.Detener_Musica()
                             End Sub, "Prueba_efecto.wav", "Prueba_musica.mp3")

        ' CargarEfecto prints nothing, so the three lines are the first music play, the effect and
        ' the second music play.
        Assert.Equal({"music: /Application/Sonido/Prueba_musica.mp3", "sound: /Application/Sonido/Prueba_efecto.wav", "music: /Application/Sonido/Prueba_musica.mp3"},
                     Oido.Split({Environment.NewLine}, StringSplitOptions.RemoveEmptyEntries))
        ' Reads the private static musicaActual by reflection; after Detener_Musica it is expected
        ' to be Nothing.
        Assert.Null(GetType(MotorAudio.MotorAudio).GetField("musicaActual", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static).GetValue(Nothing))
    End Sub

    <Fact>
    Public Sub LaLimpiezaVaciaLasCachesSalvoSinAudioYUnArchivoQueFaltaFalla()
        EngineLimpio()
        ConSonidos(Sub()
                       MotorD.Audio.CargarEfecto("Prueba_efecto.wav")
                       MotorD.Audio.CargarMusica("Prueba_musica.mp3")
                   End Sub, "Prueba_efecto.wav", "Prueba_musica.mp3")

        ' Called with False, the cleanup keeps the loaded effect and music.
        MotorD.HacerLimpieza(False)
        ' Kept through the cleanup: they play with their files gone.
        Dim Oido = ConSonidos(Sub()
                                 MotorD.Audio.ReproducirEfecto("Prueba_efecto.wav")
                                 MotorD.Audio.ReproducirMusica("Prueba_musica.mp3")
                             End Sub)
        Assert.Equal({"sound: /Application/Sonido/Prueba_efecto.wav", "music: /Application/Sonido/Prueba_musica.mp3"},
                     Oido.Split({Environment.NewLine}, StringSplitOptions.RemoveEmptyEntries))

        ' A plain cleanup empties the caches, and with the files gone, playing them again throws.
        MotorD.HacerLimpieza()
        Assert.Throws(Of IO.FileNotFoundException)(Sub() MotorD.Audio.ReproducirEfecto("Prueba_efecto.wav"))
        Assert.Throws(Of IO.FileNotFoundException)(Sub() MotorD.Audio.ReproducirMusica("Prueba_musica.mp3"))
    End Sub
End Class

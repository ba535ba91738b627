''' <summary>
''' Holds the engine language as shared state, set once from a device string and read by any code
''' through Idioma and IdiomaTag. The setter normalises the string, tests each language in a fixed
''' order, stores the first match as both enum value and short tag, and falls back to English when
''' nothing matches.
''' </summary>
Public Class OpcionesDeIdioma

    ''' <summary>
    ''' Idiomas Disponibles
    ''' </summary>
    Public Enum IdiomasDisponibles
        Espanol = 1
        Ingles = 2
        Aleman = 3
        Frances = 4
        Italiano = 5
        Japones = 6
        Ruso = 7
    End Enum

    ''' <summary>
    ''' English and "en" hold until the setter runs.
    ''' </summary>
    Private Shared mIdioma As IdiomasDisponibles = IdiomasDisponibles.Ingles
    Public Shared IdiomaTag As String = "en"

    ''' <summary>
    ''' Poner idioma a requerimiento del dispositivo
    ''' </summary>
    ''' <value>Ponemos el idioma del motor según el del dispositivo</value>
    ''' <remarks>Utilizar únicamente este valor para poner el idioma!</remarks>
    Public Shared WriteOnly Property IdiomaDispositivoMotorNoUsar() As String
        Set(ByVal value As String)
            ' Lets locale strings such as "es_ES" match the "es-" tests below.
            value = value.Replace("_", "-")

            ' Codes and "xx-" prefixes are compared case-sensitively, and Contains matches the
            ' prefix anywhere in the string. Only full names are lowered first, so "Spanish"
            ' matches but "ES-MX" reaches no branch and ends as English.
            If value.Equals("es") Or value.Contains("es-") Or value.ToLower.Equals("español") Or value.ToLower.Equals("espanol") Or value.ToLower.Equals("spanish") Then
                mIdioma = IdiomasDisponibles.Espanol
                IdiomaTag = "es"
            ElseIf value.Equals("en") Or value.Contains("en-") Or value.ToLower.Equals("english") Then
                mIdioma = IdiomasDisponibles.Ingles
                IdiomaTag = "en"
            ElseIf value.Equals("de") Or value.Contains("de-") Or value.ToLower.Equals("deutsch") Or value.ToLower.Equals("german") Then
                mIdioma = IdiomasDisponibles.Aleman
                IdiomaTag = "de"
            ElseIf value.Equals("fr") Or value.Contains("fr-") Or value.ToLower.Equals("français") Or value.ToLower.Equals("francais") Or value.ToLower.Equals("french") Then
                mIdioma = IdiomasDisponibles.Frances
                IdiomaTag = "fr"
            ElseIf value.Equals("it") Or value.Contains("it-") Or value.ToLower.Equals("italiano") Or value.ToLower.Equals("italian") Then
                mIdioma = IdiomasDisponibles.Italiano
                IdiomaTag = "it"
            ElseIf value.Equals("jp") Or value.Equals("ja") Or value.Contains("jp-") Or value.Contains("ja-") Or value.ToLower.Equals("japanese") Then
                mIdioma = IdiomasDisponibles.Japones
                ' Inputs "ja" and "ja-…" also store the tag "jp".
                IdiomaTag = "jp"
            ElseIf value.Equals("ru") Or value.Contains("ru-") Or value.ToLower.Equals("russian") Then
                mIdioma = IdiomasDisponibles.Ruso
                IdiomaTag = "ru"
            Else
                ' Any unrecognised string, including an empty one, resets the language to English.
                mIdioma = IdiomasDisponibles.Ingles
                IdiomaTag = "en"
            End If

        End Set
    End Property

    Public Shared ReadOnly Property Idioma() As IdiomasDisponibles
        Get
            Return mIdioma
        End Get
    End Property

End Class

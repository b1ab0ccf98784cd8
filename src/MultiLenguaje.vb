''' <summary>
''' Texts of the interface in the language of the program. They are read from idiomas.ini,
''' beside the program: one section per language, key=text. A key missing in the language
''' falls back to Spanish, and then to the key itself.
''' </summary>
Public Class MultiLenguaje

    Private ReadOnly _idioma As String
    Private ReadOnly _fichero As String = IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "idiomas.ini")

    Public Sub New(ByVal idioma As String)
        _idioma = If(idioma, "es-ES")
    End Sub

    Public Function GetString(ByVal clave As String) As String
        Return iniaccess.INIRead(_fichero, _idioma, clave, iniaccess.INIRead(_fichero, "es-ES", clave, clave))
    End Function

End Class

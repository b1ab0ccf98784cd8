' Helpers shared by the tests: a temporary folder per test, settings.ini beside the program.
Public Module Ayudas

    Public ReadOnly Property Carpeta As String
        Get
            Return AppDomain.CurrentDomain.BaseDirectory
        End Get
    End Property

    ' A new empty folder under the system's temporary folder.
    Public Function NuevaCarpeta() As String
        Dim ruta As String = Path.Combine(Path.GetTempPath(), "Unitransfer_" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(ruta)
        Return ruta
    End Function

    ' Points the program at destino, as a user does through settings.ini.
    Public Sub FijarDestino(ByVal destino As String)
        File.WriteAllText(Path.Combine(Carpeta, "settings.ini"), "[General]" & vbCrLf & "destino=" & destino & vbCrLf)
    End Sub

    ' First line of a data table beside the program: its fields.
    Public Function Tabla(ByVal nombre As String) As String()
        Return File.ReadAllLines(Path.Combine(Carpeta, "data", nombre), System.Text.Encoding.Default).First(Function(l) l.Trim <> "").Split(";"c)
    End Function

End Module

' Converts a semicolon-separated input file, line by line, into bracketed, pipe-separated records
' in a new file under a configured destination folder. GenerarFichero drives the loop, and each
' private helper checks or reformats one field. Any helper can stop the whole run by throwing,
' which deletes the partial output and returns the message with the line count. Before throwing,
' most helpers store the offending raw value in a field of varios. Raza reads its lookup table
' from disk once and keeps it in razas for later calls.
Imports LybraVb.iniaccess
Imports System.IO

Public Class MadridGENOTIPADO
    Private padre As conversiones
    ''' <summary>
    ''' Lines of the race table, loaded on the first Raza call and reused after that.
    ''' </summary>
    Private razas As New ArrayList()
    Public Sub New(ByVal _conv As conversiones)
        padre = _conv
    End Sub

    Private Function Bolo(ByVal _Bolo As String) As String
        ' Only 23-character values pass, and the first character is replaced by "A", so the length
        ' stays 23.
        If _Bolo.Length = 23 Then
            Return "A" & _Bolo.Substring(1)
        Else
            Throw New Exception("Error en el número de bolos.")
        End If
    End Function

    Private Sub CompararFechas(ByVal _FN As String, ByVal _FId As String)
        Try
            ' Builds the first day of the birth month, so a birth on 15/03/2020 becomes
            ' 01/03/2020, and any identification date on or before that fails.
            If Date.Compare(Date.Parse("01/" & Date.Parse(_FN).ToString("MM/yyyy")), Date.Parse(_FId)) >= 0 Then
                varios._FechaIde = _FId
                varios._FechaNac = _FN
                Throw New Exception("La fecha de identificación no puede ser anterior a la fecha de nacimiento.")
            End If
        Catch ex As Exception
            varios._FechaIde = _FId
            varios._FechaNac = _FN
            Throw New Exception("La fecha de nacimiento y/o de identificación.")
        End Try
    End Sub

    Private Function FechaIdentificacion(ByVal _FId As String) As String
        Try
            ' For example, 5 March 2021 becomes "05032021".
            Return Date.Parse(_FId).ToString("ddMMyyyy")
        Catch ex As Exception
            varios._FechaIde = _FId
            Return "La fecha de identificación no es válida"
        End Try
    End Function
    Private Function FechaNacimiento(ByVal _FN As String) As String
        Try
            ' Keeps only month and two-digit year, so 15/03/2020 becomes "0320".
            Return Date.Parse(_FN).ToString("MMyy")
        Catch ex As Exception
            varios._FechaNac = _FN
            Return "La fecha de nacimiento no es válida"
        End Try
    End Function

    Private Function REGA(ByVal _Exp As String) As String
        ' A value with 12 characters that is not numeric makes Long.Parse throw its own exception
        ' instead of the message below. For example, "000000000001" gives "ES000000000001".
        If _Exp.Length = 12 AndAlso Long.Parse(_Exp) > 0 Then
            Return "ES" & _Exp
        End If
        varios._Explotacion = _Exp
        Throw New Exception("El número de explotación no es válido(" & _Exp & ").")
    End Function
    Private Function Raza(ByVal _raza As String) As String
        Dim i As Integer
        If razas.Count = 0 Then
            Dim lector As New StreamReader(AppDomain.CurrentDomain.BaseDirectory & "\data\rzmadgen.und")
            Do While Not lector.EndOfStream
                razas.Add(lector.ReadLine())
            Loop
            lector.Close()
        End If
        For i = 0 To razas.Count - 1
            ' Each table line is "code;value", and the code is compared with the upper-cased
            ' input.
            Dim _rz() As String = razas(i).ToString().Split(";"c)
            If _rz(0) = _raza.ToUpper() Then
                Return _rz(1)
            End If
        Next
        varios._RazaAntigua = _raza.ToUpper()
        Throw New Exception("La raza " & _raza.ToUpper() & " no existe")
    End Function

    Private Function Tatuaje(ByVal _tatu1 As String, ByVal _tatu2 As String) As String
        Try
            ' Pads the number to four digits, so "ab" and "7" give "AB0007". A non-integer second
            ' part returns the first part alone, without error.
            Return _tatu1.ToUpper() & Integer.Parse(_tatu2).ToString("0000")
        Catch ex As Exception
            Return _tatu1.ToUpper()
        End Try

    End Function
    Private Function Sexo(ByVal _Sexo As String) As String
        ' The match ignores case: "H" gives "02" and "M" gives "01".
        If _Sexo.ToUpper() = "H" Then
            Return "02"
        ElseIf _Sexo.ToUpper() = "M" Then
            Return "01"
        Else
            varios._Sexo = _Sexo
            Throw New Exception("El sexo introducido no es válido")
        End If
    End Function

    Public Function GenerarFichero(ByVal origen As String) As String
        ' Reads the base folder from settings.ini (GENERAL/destino), falls back to a Documents
        ' path, then appends the fixed subfolder.
        Dim destino As String = INIRead(AppDomain.CurrentDomain.BaseDirectory & "\settings.ini", "GENERAL", "destino", My.Computer.FileSystem.SpecialDirectories.MyDocuments & "\Miveto\Unitransfer") & "\Comunidad de Madrid\Genotipado"
        ' Existing names get a counter before the extension, e.g. "datos(1).txt", then "datos(2).txt".
        Dim Fdestino As String = NombreLibre(destino & "\" & Path.GetFileNameWithoutExtension(origen), Path.GetExtension(origen))
        If Not Directory.Exists(destino) Then
            Try
                Directory.CreateDirectory(destino)
            Catch ex As Exception
                Return "La carpeta de destino no existe y no se puede crear"
            End Try
        End If
        Dim contador As Integer = 0
        Dim lector As New StreamReader(origen)
        Dim result As New StreamWriter(Fdestino)
        Do While Not lector.EndOfStream()
            contador += 1
            ' Every 100 lines it updates the label and pumps UI messages, so the form stays
            ' responsive.
            If contador Mod 100 = 0 Then
                padre.label1.Text = "Procesando línea: " & contador
                Application.DoEvents()
            End If
            Try
                ' A line with fewer than 11 fields makes indexing throw, which stops the run like
                ' any validation error.
                Dim _d() As String = lector.ReadLine().Split(";"c)

                Dim _d2 As String = "["
                _d2 &= Bolo(_d(0)) & "|"
                _d2 &= _d(1) & "|"
                ' Runs before the date fields are formatted, so bad or out-of-order dates stop the
                ' run here.
                CompararFechas(_d(9), _d(2))
                _d2 &= FechaIdentificacion(_d(2)) & "|"
                _d2 &= _d(3) & "|"
                _d2 &= REGA(_d(4)) & "|"
                _d2 &= _d(5) & "|"
                ' The race field is written only for type "03", so other records have one field
                ' fewer.
                If _d(5) = "03" Then
                    _d2 &= Raza(_d(6)) & "|"
                End If
                _d2 &= Tatuaje(_d(7), _d(8)) & "|"
                _d2 &= FechaNacimiento(_d(9)) & "|"
                _d2 &= Sexo(_d(10)) & "|"
                _d2 &= ".|.|.|.|]"
                result.WriteLine(_d2)
            Catch ex As Exception
                lector.Close()
                result.Close()
                File.Delete(Fdestino)
                Return ex.Message & vbCrLf & "Línea: " & contador
            End Try
        Loop
        result.Close()
        lector.Close()
        ' Opens the finished file with its associated program.
        Process.Start(Fdestino)
        Return "El proceso ha finalizado correctamente." & vbCrLf & _
            "Líneas procesadas: " & contador
    End Function
End Class

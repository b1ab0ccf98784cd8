''' <summary>
''' Converts a semicolon-separated animal list into a bracketed, pipe-separated output file, one
''' record per input line. GenerarFichero reads each line and passes its fields to private
''' validators, which either return the normalised value or throw. The first exception stops the
''' run, and its message becomes the text returned to the caller. Before throwing, several
''' validators store the rejected value in shared fields. The two breed tables are loaded from files
''' on first use and kept in this instance for later lines.
''' </summary>
Public Class MadridRIIA
    ''' <summary>
    ''' Owning form, whose label1 shows progress during GenerarFichero.
    ''' </summary>
    Private padre As conversiones
    ''' <summary>
    ''' Per-instance caches of the caprine and ovine breed tables, one raw "code;name" line per
    ''' entry.
    ''' </summary>
    Dim razasC As New ArrayList, razasO As New ArrayList


    Public Sub New(ByVal _conv As conversiones)
        padre = _conv
    End Sub

    ''' <summary>
    ''' Only a 23-character identifier is accepted, and its first character is replaced, so "X" plus
    ''' 22 characters becomes "A" plus the same 22.
    ''' </summary>
    Private Function Bolo(ByVal _Bolo As String) As String
        If _Bolo.Length = 23 Then
            Return "A" + _Bolo.Substring(1)
        Else
            Throw New Exception("El número de identificador no es válido")
        End If
    End Function

    Private Function FechaNacimiento(ByVal _FN As String) As String
        Try
            Return Date.Parse(_FN).ToString("MMyy")
        Catch ex As Exception
            _FechaNac = _FN
            Return "La fecha de nacimiento no es válida"
        End Try
    End Function

    Private Sub ComprobarFechas(ByVal _FN As String, ByVal _FId As String)
        Try
            ' The birth date is moved to the first of its month and rebuilt as a day-first string,
            ' so birth 15/03/2020 with identification 01/03/2020 fails and 02/03/2020 passes.
            If Date.Parse("01/" + Date.Parse(_FN).ToString("MM/yyyy")) >= Date.Parse(_FId) Then
                _FechaIde = _FId
                _FechaNac = _FN
                Throw New Exception("La fecha de identificación no puede ser anterior a la fecha de nacimiento.")
            End If
        Catch ex As Exception
            _FechaIde = _FId
            _FechaNac = _FN
            Throw New Exception("La fecha de nacimiento y/o de identificación.")
        End Try
    End Sub

    Private Function REGA(ByVal _Exp As String) As String
        ' Needs exactly 12 characters parsing to a positive number, so "000000000001" becomes
        ' "ES000000000001" and all zeros is rejected; non-digits make Long.Parse throw its own
        ' exception.
        If _Exp.Length = 12 Then
            If Long.Parse(_Exp) > 0 Then
                Return "ES" + _Exp
            Else
                _Explotacion = _Exp
                Throw New Exception("El número de explotación no es válido(" + _Exp + ").")
            End If
        Else
            _Explotacion = _Exp
            Throw New Exception("El número de explotación no es válido(" + _Exp + ").")
        End If
    End Function

    Private Function Especie(ByVal _Esp As String) As String
        If _Esp = "03" Or _Esp = "04" Then
            Return _Esp
        Else
            Throw New Exception("La especie introducida no es válida")
        End If
    End Function

    Private Function RazaOvino(ByVal _raza As String) As String
        Dim i As Integer
        ' The table loads only while the cache is empty, so an empty data file is re-read on every
        ' call.
        If razasO.Count = 0 Then
            Dim sr As New IO.StreamReader(AppDomain.CurrentDomain.BaseDirectory + "\data\rzriiao.und")
            While Not sr.EndOfStream
                razasO.Add(sr.ReadLine)
            End While
            sr.Close()
        End If
        For i = 0 To razasO.Count - 1
            Dim linea() As String = razasO(i).ToString().Split(";"c)

            ' Input is upper-cased, so keys in the file must be upper case to match; the second
            ' field is read only for a matching line.
            If linea(0) = _raza.ToUpper Then
                Return linea(1)
            End If
        Next
        _RazaAntigua = _raza.ToUpper
        Throw New Exception("La raza ovina " + _raza.ToUpper + " no existe")
    End Function

    Private Function RazaCaprino(ByVal _raza As String) As String
        Dim i As Integer
        If razasC.Count = 0 Then
            Dim sr As New IO.StreamReader(AppDomain.CurrentDomain.BaseDirectory + "\data\rzriiac.und")
            While Not sr.EndOfStream
                razasC.Add(sr.ReadLine)
            End While
            sr.Close()
        End If
        For i = 0 To razasC.Count - 1
            Dim linea() As String = razasC(i).ToString().Split(";"c)
            If linea(0) = _raza.ToUpper Then
                Return linea(1)  'Se devuelve la cadena con la raza correcta.
            End If
        Next
        _RazaAntigua = _raza.ToUpper
        Throw New Exception("La raza caprina " + _raza.ToUpper + " no existe") 'Error, no existe la raza.
    End Function

    Private Function Fecha_Identificacion(ByVal _FId As String) As String
        Try
            Return Date.Parse(_FId).ToString("ddMMyyyy")
        Catch ex As Exception
            _FechaIde = _FId
            Return "La fecha de identificación no es válida"
        End Try
    End Function

    Private Function Sexo(ByVal _Sexo As String) As String
        ' Case-insensitive: "h" maps to "02" and "m" to "01"; anything else throws.
        If _Sexo.ToUpper = "H" Then
            Return "02"
        ElseIf _Sexo.ToUpper = "M" Then
            Return "01"
        End If
        varios._Sexo = _Sexo
        Throw New Exception("El sexo introducido no es válido")
    End Function

    Public Function GenerarFichero(ByVal origen As String) As String
        ' The base folder comes from the settings file, falling back to a folder under My
        ' Documents, and a fixed regional subfolder is always appended.
        Dim dest As String = INIRead(AppDomain.CurrentDomain.BaseDirectory + "\settings.ini", "GENERAL", "destino", My.Computer.FileSystem.SpecialDirectories.MyDocuments + "\Miveto\Unitransfer") + "\Comunidad de Madrid\RIIA"
        Dim fich As String = NombreLibre(dest + "\" + IO.Path.GetFileNameWithoutExtension(origen), IO.Path.GetExtension(origen))
        Dim i As Integer
        If Not (IO.Directory.Exists(dest)) Then
            Try
                IO.Directory.CreateDirectory(dest)
            Catch ex As Exception
                Return "La carpeta de destino no existe y no se puede crear"
            End Try
        End If

        i = 0
        Dim sr As New IO.StreamReader(origen)
        Dim sw As New IO.StreamWriter(fich)
        'Comprobaciones de línea y escritura del fichero de salida.
        Do Until sr.EndOfStream
            i += 1
            ' Refreshing the label and pumping messages every 100 lines keeps the form responsive
            ' without updating it on every line.
            If i Mod 100 = 0 Then
                padre.label1.Text = "Procesando línea: " + CStr(i)
                Application.DoEvents()
            End If
            Try
                ' Field order: 0 identifier, 1 identification date, 2 holding code, 3 species, 4
                ' ovine breed, 5 caprine breed, 6 birth date, 7 sex.
                Dim separador() As String = sr.ReadLine.Split(";"c)
                Dim linea As String = "["

                linea += Bolo(separador(0)) + "|" 'Bolo
                ' Runs before either date is formatted, so unparseable dates end the line here and
                ' the message-returning branches of the formatters are not reached from this loop.
                ComprobarFechas(separador(6), separador(1))
                linea += Fecha_Identificacion(separador(1)) + "|" 'Fecha de Identificación
                linea += REGA(separador(2)) + "|" 'REGA
                'Especie
                linea += Especie(separador(3)) + "|"

                'Raza
                If separador(3) = "03" Then
                    linea += RazaOvino(separador(4)) + "|"
                ElseIf separador(3) = "04" Then
                    linea += RazaCaprino(separador(5)) + "|"
                End If

                linea += FechaNacimiento(separador(6)) + "|" 'Fecha de nacimiento
                linea += Sexo(separador(7)) + "]" 'Sexo.

                sw.WriteLine(linea)
            Catch ex As Exception
                ' On the first bad line both streams close and the partial output is deleted, so
                ' no file remains; the returned count is that line's 1-based number.
                sr.Close()
                sw.Close()
                IO.File.Delete(fich)
                Return ex.Message + vbCrLf + "Línea: " + CStr(i)
            End Try
        Loop
        sw.Close()
        sr.Close()
        ' Opens the finished file with the program associated with its extension.
        Process.Start(fich)
        Return "El proceso ha finalizado correctamente." + vbCrLf + "Líneas procesadas: " + CStr(i)
    End Function


End Class

''' <summary>
''' Converts a semicolon-separated input file into a pipe-delimited output file, writing one
''' bracketed record for each accepted row. The constructor loads a breed table into ArrayRazas, and
''' the two breed lookups search it. CrearFicheroAries reads the input row by row and keeps only
''' rows whose sixth field is "0". It rewrites fields through the helper functions and writes the
''' record. For most rejected rows it closes both streams, deletes the partial output and returns a
''' message that includes the count of accepted rows. On success it opens the output file and
''' returns a success message.
''' </summary>
Public Class AriesAND
    Private Municipios As String
    Private padre As conversiones
    Public miExcepcion As Boolean
    ''' <summary>
    ''' Each entry is a raw line of the breed file, split on ";" only at lookup time. Field 0 is the
    ''' code matched against the input, and field 1 is the code written out.
    ''' </summary>
    Private ArrayRazas As New ArrayList

    ''' <summary>
    ''' The breed table is loaded here because the lookups only read ArrayRazas and never load it
    ''' themselves.
    ''' </summary>
    Public Sub New(ByRef oMain As Form)
        padre = oMain
        cargarRazas()
    End Sub

    Private Sub cargarRazas()
        ' The file is read from the data folder under the application's base directory, one table
        ' entry per line.
        Dim reader As New IO.StreamReader(AppDomain.CurrentDomain.BaseDirectory() + "data\rzarand.und")
        While Not reader.EndOfStream
            ArrayRazas.Add(reader.ReadLine)
        End While
        reader.Close()
    End Sub

    Public Function CrearFicheroAries(ByVal Ruta As String) As String
        Dim linea() As String
        Dim cont As Integer = 0
        Dim mireader As New IO.StreamReader(Ruta)
        ' The folder comes from the Destino key in the GENERAL section of settings.ini, or else
        ' from a folder under My Documents. "\Aries" is always appended to it.
        Dim carpetaDestino As String = iniaccess.INIRead(AppDomain.CurrentDomain.BaseDirectory + "\settings.ini", "GENERAL", "Destino", My.Computer.FileSystem.SpecialDirectories.MyDocuments + "\Miveto\UniTransfer") + "\Aries"
        If Not IO.Directory.Exists(carpetaDestino) Then
            IO.Directory.CreateDirectory(carpetaDestino)
        End If
        ' The output name is the input file name with ".txt" changed to "_Aries.txt", e.g.
        ' "C:\in\lote.txt" gives carpetaDestino + "\lote_Aries.txt".
        Dim ficheroSalida As String = carpetaDestino + Ruta.Replace(".txt", "_Aries.txt").Substring(Ruta.LastIndexOf("\"))
        Dim numFichero As Integer = 0
        ' If the name is taken, a counter is added: lote_Aries(1).txt, then lote_Aries(2).txt, and
        ' so on until a free name is found.
        While IO.File.Exists(ficheroSalida)
            numFichero += 1
            ficheroSalida = carpetaDestino + "\" + IO.Path.GetFileNameWithoutExtension(Ruta) + "_Aries(" + numFichero.ToString + ")" + IO.Path.GetExtension(Ruta)
        End While
        Dim miwriter As IO.StreamWriter = New IO.StreamWriter(ficheroSalida)
        While Not mireader.EndOfStream
            linea = mireader.ReadLine.Split(";")
            ' Rows whose sixth field is not "0" are skipped without being counted or written.
            If linea(5) = "0" Then
                ' cont counts only accepted rows, so the line number in each error message is the
                ' position among those rows, not in the file.
                cont += 1
                ' Replaces the first character of field 0 with "A", so "X123" becomes "A123".
                linea(0) = "A" + linea(0).Substring(1)
                Try
                    ' An unparsable date in field 2 or 9 falls into the Catch below. When the
                    ' check passes, the slashes are removed, so "05/03/2020" becomes "05032020".
                    If Date.Parse(linea(2)) < Date.Parse(linea(9)) Then
                        miwriter.Close()
                        mireader.Close()
                        IO.File.Delete(ficheroSalida)
                        _FechaIde = linea(2)
                        _FechaNac = linea(9)
                        Return "Error de fechas. La identificación no puede ser anterior al nacimiento." + vbCr + "(Línea: " + cont.ToString + ")"
                    Else
                        linea(2) = linea(2).Replace("/", "")
                    End If
                Catch ex As Exception
                    miwriter.Close()
                    mireader.Close()
                    IO.File.Delete(ficheroSalida)
                    _FechaIde = linea(2)
                    _FechaNac = linea(9)
                    Return "Error en la fecha de nacimiento o de identificación." + vbCr + "(Línea: " + cont.ToString + ")"
                End Try
                ' Field 3 is overwritten with "158" on every accepted row.
                linea(3) = "158"

                ' Only a 12-character value is accepted, and the "ES" prefix makes it 14
                ' characters.
                If linea(4).Length = 12 Then
                    linea(4) = "ES" + linea(4)
                Else
                    miwriter.Close()
                    mireader.Close()
                    IO.File.Delete(ficheroSalida)
                    _Explotacion = "ES" + linea(4)
                    Return "Error en el número de explotación (" + _Explotacion + ")." + vbCr + "(Línea: " + cont.ToString + ")"
                End If
                ' "02" selects the breed in field 6 for the sheep lookup, and "03" selects field 7
                ' for the goat lookup.
                If linea(5) = "0" Then
                    linea(5) = "02"
                ElseIf linea(5) = "1" Then
                    linea(5) = "03"
                Else
                    Return "Error en la especie (" + linea(5) + ")" + vbCr + "(Línea: " + cont.ToString + ")"
                End If
                Try
                    If linea(5) = "02" Then
                        _RazaAntigua = linea(6)
                        linea(6) = RazaOvino(linea(6))
                    ElseIf linea(5) = "03" Then
                        _RazaAntigua = linea(7)
                        linea(7) = RazaCaprino(linea(7))
                    End If
                Catch ex As Exception
                    miwriter.Close()
                    mireader.Close()
                    IO.File.Delete(ficheroSalida)
                    Return ex.Message + vbCr + "(Línea: " + cont.ToString + ")"
                End Try

                ' Field 9 was already parsed in the date check above, so this conversion is
                ' reached only with a parsable date.
                linea(9) = FechaDeNacimiento(linea(9))
                ' H gives "02" and M gives "01", ignoring case. Any other value ends the run like the
                ' other rejected rows.
                Try
                    linea(10) = Sexo(linea(10))
                Catch ex As Exception
                    miwriter.Close()
                    mireader.Close()
                    IO.File.Delete(ficheroSalida)
                    Return "Error en el sexo (" + linea(10) + ")" + vbCr + "(Línea: " + cont.ToString + ")"
                End Try

                ' With fields 11 and 12 joined without a separator, a record looks like
                ' "[|A1|…|02|breed|f11f12|0320|01]".
                Dim escribir As String = "[|"
                'añadir los campos iniciales
                For i As Integer = 0 To 5
                    escribir += linea(i) + "|"
                Next
                'añadir raza
                If linea(5) = "02" Then
                    escribir += linea(6) + "|"
                ElseIf linea(5) = "03" Then
                    escribir += linea(7) + "|" 'añadimos la raza caprino
                End If
                'añadir los campos Provincia hasta Año
                escribir += linea(11) + linea(12) + "|"
                'añadir los campos fecha de nacimiento y sexo
                escribir += linea(9) + "|"
                escribir += linea(10)
                escribir += "]"
                miwriter.WriteLine(escribir)
                ' The status label is refreshed only at 50, 100, 150 and so on accepted rows.
                If cont Mod 50 = 0 Then
                    padre.label1.Text = "Procesadas: " + cont.ToString + " líneas"
                End If
            End If
        End While
        mireader.Close()
        miwriter.Close()
        ' Opens the output file with the program the system associates with its extension.
        Process.Start(ficheroSalida)
        Return "El proceso ha finalizado con éxito"
    End Function

    ''' <summary>
    ''' Runs a case-insensitive linear search of the table, where the first match wins. A blank or
    ''' unknown breed throws, and the caller turns that into the returned message.
    ''' </summary>
    Private Function RazaOvino(ByVal _raza As String) As String
        If _raza.Trim <> "" Then
            Dim row As Integer
            For row = 0 To ArrayRazas.Count - 1
                Dim linea() As String = ArrayRazas.Item(row).ToString.Split(";")
                If linea(0).ToUpper = _raza.ToUpper Then
                    Return linea(1)
                End If
            Next
            _RazaAntigua = _raza
        End If
        Throw New Exception("ERROR. No se encuentra la raza " & _raza)
    End Function

    ''' <summary>
    ''' Searches the same table in the same way as RazaOvino.
    ''' </summary>
    Private Function RazaCaprino(ByVal _raza As String) As String
        If _raza.Trim <> "" Then
            Dim row As Integer
            For row = 0 To ArrayRazas.Count - 1
                Dim linea() As String = ArrayRazas.Item(row).ToString.Split(";")
                If linea(0).ToUpper = _raza.ToUpper Then
                    Return linea(1)
                End If
            Next
            _RazaAntigua = _raza
        End If
        Throw New Exception("ERROR. No se encuentra la raza " & _raza)
    End Function

    Private Function FechaDeNacimiento(ByVal _fecha As String) As String
        ' Keeps only the month and two-digit year, so a date in March 2020 gives "0320".
        Return Date.Parse(_fecha).ToString("MMyy")
    End Function

    ''' <summary>
    ''' Throws an exception without a message for any other value, because the caller builds its own
    ''' text.
    ''' </summary>
    Private Function Sexo(ByVal _Sexo As String) As String
        If _Sexo.ToUpper = "H" Then
            Return "02"
        ElseIf _Sexo.ToUpper = "M" Then
            Return "01"
        Else
            Throw New Exception
        End If
    End Function

End Class

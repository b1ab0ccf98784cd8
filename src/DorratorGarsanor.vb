''' <summary>
''' Converts a semicolon-separated input file into five tables: lambings, deaths, lists, lamb deaths
''' and lamb handling. Each table is saved as an Excel workbook and as a pipe-separated text file,
''' and the files are then opened. CrearArchivo drives the whole run. It reads origen and builds
''' three row arrays from fixed columns, calling buscaPartos on each lambing row for the births
''' recorded in a companion log. It pulls the two lamb tables from that log, turns every table into
''' a 2D array with ArrayBidimensional, and passes each to CreaExcel and then CrearTXT. Progress is
''' shown on padre.label1, and the final summary is read through getResultado after CrearArchivo
''' returns.
''' </summary>
Public Class DorratorGarsanor

    ''' <summary>
    ''' Owning form; only its label1 is used, to show progress text during the run.
    ''' </summary>
    Dim padre As conversiones
    ''' <summary>
    ''' Path of the input file; the companion log path is also derived from it through RutaDelLog.
    ''' </summary>
    Dim origen As String
    Dim arrayGeneral As New ArrayList
    Dim cuentaTareas As Integer
    Dim cuentaLineas As Integer
    ''' <summary>
    ''' Summary text, assigned only at the end of CrearArchivo; the locals of the same name in
    ''' CreaExcel and CrearTXT shadow it.
    ''' </summary>
    Dim resultado As String

    Public Sub New(ByVal _padre As conversiones, ByVal _origen As String)
        padre = _padre
        origen = _origen
    End Sub


    ''' <summary>
    ''' Returns True whenever it runs to the end; an output that cannot be written just leaves one
    ''' file fewer in the count, while a failure reading origen propagates to the caller.
    ''' </summary>
    Public Function CrearArchivo() As Boolean

        ' Each written path fills the last slot and then the array grows by one, so after several
        ' outputs the array ends with one Nothing slot, which the opening loop skips.
        Dim arrayRetorno(0) As String 'Devuelve los archivos creados
        Dim dorrator() As String = IO.File.ReadAllLines(origen)
        ' Each table keeps its header at index 0 and grows by one slot per matching row through
        ' ReDim Preserve, so data rows start at index 1.
        Dim dorratorBajas(0) As String 'Bajas
        Dim dorratorParideras(0) As String 'Paridera
        Dim dorratorListas(0) As String 'Listas
        Dim bajasCorderos() As String
        Dim manejoCorderos() As String

        Dim ctdParideras As Integer = 0
        Dim ctdBajas As Integer = 0
        Dim ctdListas As Integer = 0
        Dim ctnActual As Integer = 0

        dorratorBajas(0) = "EID;INFORMACIÓN;SEXO;OBSERVACIONES;CAUSA;FECHA"
        dorratorParideras(0) = "EID;Información;Tipo;Fecha parto;Tipo Nac. 1;Crotal 1;Sexo 1;Tipo Nac. 2;Crotal 2;Sexo 2;Tipo Nac. 3;Crotal 3;Sexo 3;Tipo Nac. 4;Crotal 4;Sexo 4".ToUpper
        dorratorListas(0) = "EID;INFORMACIÓN;NOMBRE;LISTA;FECHA;ORDEN"

        ' Column use, read from the headers built below: 0 tag, 1 information, 7 lambing date, 8
        ' sex, 9 observations, 10 death date, 11 cause, 12 list date, 13 name, 14 list, 19 order.
        ' One line can feed several tables.
        For Each linea As String In dorrator
            Dim arrayLinea() As String = linea.Split(";")
            ' A line without any ";" splits into one element and is skipped, yet it still counts
            ' in dorrator.Length, which the progress text and summary use.
            If arrayLinea.Length = 1 Then

            Else
                ctnActual += 1
                ' The label is refreshed every 10th processed line, and DoEvents lets the form
                ' repaint while this loop holds the UI thread.
                If ctnActual Mod 10 = 0 Then
                    padre.label1.Text = "Procesando línea " & ctnActual & " de " & dorrator.Length
                    Application.DoEvents()
                End If
                ' The tag is normalised once and reused by all three tables built from this line.
                Dim boloFormateado As String = Bolo(arrayLinea(0))

                ' Every line that is not skipped must have at least 13 fields, because columns 7,
                ' 10 and 12 are read unconditionally; a line with a list date also needs column
                ' 19.
                If arrayLinea(7) <> "" Then
                    ctdParideras += 1

                    ReDim Preserve dorratorParideras(dorratorParideras.Length)
                    ' buscaPartos rereads the whole log on each lambing row, so run time grows
                    ' with lambing rows times log lines.
                    Dim arrayPartos() As String = buscaPartos(arrayLinea(0))
                    ' Layout: tag; information; count of log matches; lambing date; four birth
                    ' groups of three fields. That gives 4 + 12 = 16 fields, matching the
                    ' 16-column header.
                    Dim paridera As String = boloFormateado & ";" & arrayLinea(1) & ";" & arrayPartos(1) & ";" & arrayLinea(7) & ";" & arrayPartos(0)
                    dorratorParideras(dorratorParideras.Length - 1) = paridera
                End If

                If arrayLinea(10) <> "" Then
                    ctdBajas += 1
                    ReDim Preserve dorratorBajas(dorratorBajas.Length)
                    ' The trailing ";" makes 7 fields against a 6-field header; ArrayBidimensional
                    ' allocates one spare column, so the empty seventh field still fits.
                    Dim baja As String = boloFormateado & ";" & arrayLinea(1) & ";" & arrayLinea(8) & ";" & arrayLinea(9) & ";" & arrayLinea(11) & ";" & arrayLinea(10) & ";"
                    dorratorBajas(dorratorBajas.Length - 1) = baja
                End If

                If arrayLinea(12) <> "" Then
                    ctdListas += 1
                    ReDim Preserve dorratorListas(dorratorListas.Length)
                    Dim lista As String = boloFormateado & ";" & arrayLinea(1) & ";" & arrayLinea(13) & ";" & arrayLinea(14) & ";" & arrayLinea(12) & ";" & arrayLinea(19) & ";"
                    dorratorListas(dorratorListas.Length - 1) = lista
                End If

            End If
        Next

        ' Both lamb tables come from the log after the main loop; each returns at least its header
        ' row.
        bajasCorderos = CType(BuscaBajasCorderos(), String())
        manejoCorderos = CType(BuscaManejoCorderos(), String())
        padre.label1.Text = "Preparando ficheros Excel"
        Application.DoEvents()
        Dim arrayParideras(dorratorParideras.Length, 17) As String
        Dim arrayBajas(dorratorBajas.Length, 5) As String
        Dim arrayListas(dorratorListas.Length, 4) As String
        Dim arrayBajasCorderos(bajasCorderos.Length, 4) As String
        Dim arrayManejoCorderos(manejoCorderos.Length, 4) As String

        arrayParideras = ArrayBidimensional(dorratorParideras)
        arrayBajas = ArrayBidimensional(dorratorBajas)
        arrayListas = ArrayBidimensional(dorratorListas)
        arrayBajasCorderos = ArrayBidimensional(bajasCorderos)
        arrayManejoCorderos = ArrayBidimensional(manejoCorderos)

        Dim destino As String

        padre.label1.Text = "Preparando ficheros Excel" & vbNewLine & "PARTOS"
        Application.DoEvents()
        ' CreaExcel returns Nothing for a table holding only its header, or when Excel fails;
        ' either way no path is recorded.
        destino = CreaExcel("Parideras", arrayParideras)
        If destino IsNot Nothing Then
            arrayRetorno(arrayRetorno.Length - 1) = destino
            ReDim Preserve arrayRetorno(arrayRetorno.Length)
        End If

        padre.label1.Text = "Preparando ficheros Excel" & vbNewLine & "BAJAS"
        Application.DoEvents()
        destino = CreaExcel("Bajas", arrayBajas)
        If destino IsNot Nothing Then
            arrayRetorno(arrayRetorno.Length - 1) = destino
            ReDim Preserve arrayRetorno(arrayRetorno.Length)
        End If

        padre.label1.Text = "Preparando ficheros Excel" & vbNewLine & "LISTAS"
        Application.DoEvents()
        destino = CreaExcel("Listas", arrayListas)
        If destino IsNot Nothing Then
            arrayRetorno(arrayRetorno.Length - 1) = destino
            ReDim Preserve arrayRetorno(arrayRetorno.Length)
        End If


        padre.label1.Text = "Preparando ficheros Excel" & vbNewLine & "BAJAS CORDEROS"
        Application.DoEvents()
        destino = CreaExcel("Bajas Corderos", arrayBajasCorderos)
        If destino IsNot Nothing Then
            arrayRetorno(arrayRetorno.Length - 1) = destino
            ReDim Preserve arrayRetorno(arrayRetorno.Length)
        End If

        padre.label1.Text = "Preparando ficheros Excel" & vbNewLine & "MANEJO CORDEROS"
        Application.DoEvents()
        destino = CreaExcel("Manejo Corderos", arrayManejoCorderos)
        If destino IsNot Nothing Then
            arrayRetorno(arrayRetorno.Length - 1) = destino
            ReDim Preserve arrayRetorno(arrayRetorno.Length)
        End If

        padre.label1.Text = "Preparando ficheros de texto" & vbNewLine & "PARTOS"
        Application.DoEvents()
        ' The text files are built from the same 2D arrays and land in the same dated folder as
        ' the workbooks, differing only in extension.
        destino = CrearTXT("Parideras", arrayParideras)
        If destino IsNot Nothing Then
            arrayRetorno(arrayRetorno.Length - 1) = destino
            ReDim Preserve arrayRetorno(arrayRetorno.Length)
        End If

        padre.label1.Text = "Preparando ficheros de texto" & vbNewLine & "BAJAS"
        Application.DoEvents()
        destino = CrearTXT("Bajas", arrayBajas)
        If destino IsNot Nothing Then
            arrayRetorno(arrayRetorno.Length - 1) = destino
            ReDim Preserve arrayRetorno(arrayRetorno.Length)
        End If


        padre.label1.Text = "Preparando ficheros de texto" & vbNewLine & "LISTAS"
        Application.DoEvents()
        destino = CrearTXT("Listas", arrayListas)
        If destino IsNot Nothing Then
            arrayRetorno(arrayRetorno.Length - 1) = destino
            ReDim Preserve arrayRetorno(arrayRetorno.Length)
        End If


        padre.label1.Text = "Preparando ficheros de texto" & vbNewLine & "BAJAS CORDEROS"
        Application.DoEvents()
        destino = CrearTXT("Bajas Corderos", arrayBajasCorderos)
        If destino IsNot Nothing Then
            arrayRetorno(arrayRetorno.Length - 1) = destino
            ReDim Preserve arrayRetorno(arrayRetorno.Length)
        End If


        padre.label1.Text = "Preparando ficheros de texto" & vbNewLine & "MANEJO CORDEROS"
        Application.DoEvents()
        destino = CrearTXT("Manejo Corderos", arrayManejoCorderos)
        If destino IsNot Nothing Then
            ' No growth after the last output, so when every output succeeds the array holds ten
            ' paths and no trailing empty slot.
            arrayRetorno(arrayRetorno.Length - 1) = destino
        End If

        Dim totalArchivos As Integer = 0
        ' Process.Start opens each path with the program associated with its extension; empty
        ' slots are skipped, so totalArchivos counts only files that were written.
        For Each f As String In arrayRetorno
            If f IsNot Nothing Then
                Process.Start(f)
                totalArchivos += 1
            End If

        Next
        ' The file count covers only the files actually written.
        resultado = "Proceso finalizado con éxito." & vbNewLine & "Líneas procesadas: " & dorrator.Length & vbNewLine & "Total archivos: " & totalArchivos

        Return True
    End Function

    ''' <summary>
    ''' Declared without a return type, so it returns Object; CrearArchivo converts the result with
    ''' CType to String().
    ''' </summary>
    Private Function BuscaBajasCorderos()

        Dim arrayRetorno(0) As String
        Try
            arrayRetorno(0) = "CROTAL;SEXO;CAUSA;FECHA"

            ' "flock.txt" becomes "flock log.txt", and every ".txt" in the path is replaced. Log
            ' lines with fewer than 8 fields are skipped. On any other failure the rows gathered
            ' so far are returned, which is at least the header.
            Dim cotevelog() As String = IO.File.ReadAllLines(RutaDelLog(origen))

            For Each l In cotevelog
                Dim arrLinea() As String = l.Split(";")
                If arrLinea.Length > 7 AndAlso arrLinea(7) <> "" Then
                    ReDim Preserve arrayRetorno(arrayRetorno.Length)
                    ' Log fields 3, 4, 6 and 7 fill CROTAL, SEXO, CAUSA and FECHA; a line is kept
                    ' only when field 7 is non-empty.
                    arrayRetorno(arrayRetorno.Length - 1) = arrLinea(3) & ";" & arrLinea(4) & ";" & arrLinea(6) & ";" & arrLinea(7)
                End If
            Next
            Return arrayRetorno
        Catch ex As Exception
            Return arrayRetorno
        End Try
    End Function

    Private Function BuscaManejoCorderos()

        Dim arrayRetorno(0) As String
        Try
            arrayRetorno(0) = "CROTAL;MOTIVO;OBSERVACIONES;FECHA"

            ' Same log file and failure rule as BuscaBajasCorderos; lines with fewer than 11
            ' fields are skipped.
            Dim cotevelog() As String = IO.File.ReadAllLines(RutaDelLog(origen))

            For Each l In cotevelog
                Dim arrLinea() As String = l.Split(";")
                If arrLinea.Length > 10 AndAlso arrLinea(10) <> "" Then
                    ReDim Preserve arrayRetorno(arrayRetorno.Length)
                    ' Log fields 3, 8, 9 and 10 fill CROTAL, MOTIVO, OBSERVACIONES and FECHA; a
                    ' line is kept only when field 10 is non-empty.
                    arrayRetorno(arrayRetorno.Length - 1) = arrLinea(3) & ";" & arrLinea(8) & ";" & arrLinea(9) & ";" & arrLinea(10)
                End If
            Next
            Return arrayRetorno
        Catch ex As Exception
            Return arrayRetorno
        End Try
    End Function

    ''' <summary>
    ''' Returns two elements: index 0 holds the birth groups, each made of log fields 2, 3 and 4,
    ''' and index 1 holds the number of log lines whose field 0 equals madre.
    ''' </summary>
    Private Function buscaPartos(ByVal madre As String) As String()
        Dim cotevelog() As String = IO.File.ReadAllLines(RutaDelLog(origen))
        Dim arrRetorno(1) As String
        Dim cuenta As Integer = 0
        arrRetorno(0) = ""
        arrRetorno(1) = ""

        ' The log is scanned from its last line backwards, so the first group comes from the last
        ' matching line in the file.
        For i As Integer = cotevelog.Length - 1 To 0 Step -1
            Dim l As String = cotevelog(i)
            Dim arrLinea() As String = l.Split(";")
            If arrLinea(0) = madre Then
                If arrRetorno(0).Length = 0 Then
                    arrRetorno(0) = arrLinea(2) & ";" & arrLinea(3) & ";" & arrLinea(4)
                ElseIf cuenta < 4 Then
                    arrRetorno(0) &= ";" & arrLinea(2) & ";" & arrLinea(3) & ";" & arrLinea(4)
                End If
                ' cuenta counts every match, so the count in index 1 can exceed 4 even though at
                ' most four groups are kept.
                cuenta += 1
            End If
        Next
        arrRetorno(1) = CStr(cuenta)
        ' Pads to four birth groups so each lambing row lines up with the 16-column header. With
        ' one match, "a;b;c" plus three ";;;" gives 12 fields; with no match the result is 12
        ' semicolons, or 13 empty fields. Only the first four matches are kept as groups.
        While cuenta < 4
            arrRetorno(0) &= ";;;"
            cuenta += 1
        End While
        Return arrRetorno
    End Function

    ''' <summary>
    ''' Prefixes a tag by its shape: "724…" gets "A0040000" in front, any other 15-character value
    ''' gets "A0000000", and anything else is returned unchanged.
    ''' </summary>
    Private Function Bolo(ByVal _bolo As String) As String
        If _bolo.StartsWith("724") Then
            Return "A0040000" & _bolo
        Else
            If _bolo.Length = 15
                Return "A0000000" & _bolo
            Else
                Return _bolo
            End If
        End If
    End Function

    ''' <summary>
    ''' Drives Excel through late binding, so Excel must be installed; the return value is the saved
    ''' path, or Nothing when nothing was saved.
    ''' </summary>
    Private Function CreaExcel(ByVal tarea As String, ByVal lineas(,) As String) As String
        Dim objApp_Excel As Object = Nothing
        Try
            ' The array from ArrayBidimensional has upper bound 0 equal to its input row count, so
            ' this holds only with a header plus at least one data row; a Nothing array throws
            ' here and the Catch below returns Nothing.
            If lineas.GetUpperBound(0) > 1 Then
                Dim ctdDuplicadoSalvar As Integer = 0
                Dim objLibro_Excel, objHoja As Object

                objApp_Excel = CreateObject("Excel.Application")
                objLibro_Excel = objApp_Excel.Workbooks.Add
                objHoja = objLibro_Excel.Worksheets(1)

                ' Both counts include the spare row and column that ArrayBidimensional adds, so
                ' the target range is one larger than the data in each direction.
                Dim totalLineas As Integer = lineas.GetUpperBound(0) + 1
                Dim totalCampos As Integer = lineas.GetUpperBound(1) + 1

                ' For Parideras the header has 16 fields, giving totalCampos 17 and letter "Q", so
                ' the range is A1:Q followed by the row count plus one.
                Dim letraDesdeNum As String = calculoLetraXLS(totalCampos).ToUpper
                Dim rango As String = "A1:" & letraDesdeNum & CStr(totalLineas)

                ' The whole 2D array is written in one call instead of cell by cell.
                objHoja.Range(rango).Value = lineas


                ' The output root comes from the Destino key of the General section in
                ' settings.ini, defaulting to a Miveto folder under My Documents; a subfolder
                ' named with today's dd-MM-yyyy date is appended.
                Dim enlace As String = INIRead(My.Application.Info.DirectoryPath & "\settings.ini", "General", "Destino", My.Computer.FileSystem.SpecialDirectories.MyDocuments & "\Miveto")
                If enlace.EndsWith("\") Then
                    enlace &= "Gestión Ovino Carne\" & Now.ToString("dd-MM-yyyy") & "\"
                Else
                    enlace &= "\Gestión Ovino Carne\" & Now.ToString("dd-MM-yyyy") & "\"
                End If

                'Creamos el directorio
                If Not IO.Directory.Exists(enlace) Then
                    IO.Directory.CreateDirectory(enlace)
                End If

                objHoja.Columns("A:" & letraDesdeNum).EntireColumn.AutoFit

                'Ordenamos más antigua arriba
                If tarea.ToUpper = "BAJAS" Then
                    ' Header argument 1 keeps row 1 in place. Bajas sorts ascending on column F,
                    ' Listas on column E, the others on column D.
                    objHoja.Columns.Sort(objHoja.Range("F:F"), 1, , , , , , 1, , , 1, 1, 0)
                ElseIf tarea.ToUpper = "LISTAS" Then
                    objHoja.Columns.Sort(objHoja.Range("E:E"), 1, , , , , , 1, , , 1, 1, 0)
                Else
                    objHoja.Columns.Sort(objHoja.Range("D:D"), 1, , , , , , 1, , , 1, 1, 0)
                End If


                Dim resultado As String = enlace & tarea & ".xls"
                ' An existing name gets a counter, so "Bajas.xls" becomes "Bajas(1).xls", then
                ' "Bajas(2).xls", and earlier runs on the same day are never overwritten.
                While IO.File.Exists(resultado)
                    ctdDuplicadoSalvar += 1
                    resultado = enlace & tarea & "(" & CStr(ctdDuplicadoSalvar) & ").xls"
                End While

                ' The first save passes an explicit file-format code; if Excel rejects it, the
                ' sheet is saved again with Excel's default format under the same name.
                Try
                    objHoja.SaveAs(resultado, 56)
                    objLibro_Excel.close(False)
                Catch ex As Exception
                    objHoja.SaveAs(resultado)
                    objLibro_Excel.close(False)
                End Try

                objApp_Excel.Quit()

                Return resultado
            Else
                Return Nothing
            End If
        Catch ex As Exception
            ' On failure the hidden Excel instance is closed with alerts off, so no prompt for
            ' unsaved changes blocks Quit.
            If objApp_Excel IsNot Nothing Then
                Try
                    objApp_Excel.DisplayAlerts = False
                    objApp_Excel.Quit()
                Catch
                End Try
            End If
            Return Nothing
        End Try

    End Function

    ''' <summary>
    ''' Writes one line per row with fields joined by "|". Dates lose their "/" and times lose their
    ''' ":", so "12/03/2020" becomes "12032020". It returns Nothing for a Nothing array or a table
    ''' with only a header.
    ''' </summary>
    Private Function CrearTXT(ByVal tarea As String, ByVal lineas(,) As String) As String
        If lineas Is Nothing Then
            Return Nothing
        Else
            If lineas.GetUpperBound(0) <= 1 Then
                Return Nothing
            Else
                'Enlace destino
                Dim enlace As String = INIRead(My.Application.Info.DirectoryPath & "\settings.ini", "General", "Destino", My.Computer.FileSystem.SpecialDirectories.MyDocuments & "\Miveto")
                If enlace.EndsWith("\") Then
                    enlace &= "Gestión Ovino Carne\" & Now.ToString("dd-MM-yyyy") & "\"
                Else
                    enlace &= "\Gestión Ovino Carne\" & Now.ToString("dd-MM-yyyy") & "\"
                End If

                'Creamos el directorio
                If Not IO.Directory.Exists(enlace) Then
                    IO.Directory.CreateDirectory(enlace)
                End If

                Dim lineasTXT(lineas.GetUpperBound(0)) As String
                Dim ctdDuplicadoSalvar As Integer

                ' Bounds minus one skip the spare row and column from ArrayBidimensional: rows run
                ' 0 to the input count minus 1, and columns run 0 to the header field count minus
                ' 1.
                For linea As Integer = 0 To lineas.GetUpperBound(0) - 1

                    For campo As Integer = 0 To lineas.GetUpperBound(1) - 1
                        If campo = 0 Then
                            If esFecha(lineas(linea, campo)) Then
                                lineasTXT(linea) = lineas(linea, campo).Replace("/", "") & "|"
                            Else
                                If esHora(lineas(linea, campo)) Then
                                    lineasTXT(linea) = lineas(linea, campo).Replace(":", "") & "|"
                                Else
                                    lineasTXT(linea) = lineas(linea, campo) & "|"
                                End If
                            End If
                        Else
                            ' The last real column gets no trailing "|", so a 6-field Bajas header
                            ' becomes EID|INFORMACIÓN|SEXO|OBSERVACIONES|CAUSA|FECHA.
                            If campo = lineas.GetUpperBound(1) - 1 Then
                                If esFecha(lineas(linea, campo)) Then
                                    lineasTXT(linea) &= lineas(linea, campo).Replace("/", "")
                                Else
                                    If esHora(lineas(linea, campo)) Then
                                        lineasTXT(linea) &= lineas(linea, campo).Replace(":", "")
                                    Else
                                        lineasTXT(linea) &= lineas(linea, campo)
                                    End If
                                End If
                            Else
                                If esFecha(lineas(linea, campo)) Then
                                    lineasTXT(linea) &= lineas(linea, campo).Replace("/", "") & "|"
                                Else
                                    If esHora(lineas(linea, campo)) Then
                                        lineasTXT(linea) &= lineas(linea, campo).Replace(":", "") & "|"
                                    Else
                                        lineasTXT(linea) &= lineas(linea, campo) & "|"
                                    End If
                                End If
                            End If
                        End If
                    Next

                Next


                'Salvamos fichero
                Dim resultado As String = enlace & tarea & ".txt"
                While IO.File.Exists(resultado)
                    ctdDuplicadoSalvar += 1
                    resultado = enlace & tarea & "(" & CStr(ctdDuplicadoSalvar) & ").txt"
                End While

                Try
                    ' A write failure shows a message box and returns Nothing, so the caller
                    ' records no path for this table.
                    IO.File.WriteAllLines(resultado, lineasTXT)
                    Return resultado
                Catch ex As Exception
                    MsgBox("Error")
                    Return Nothing
                End Try

            End If
        End If
    End Function

    ''' <summary>
    ''' A value counts as a date only if it parses and contains "/", so a bare time such as "10:30"
    ''' falls through to esHora.
    ''' </summary>
    Private Function esFecha(ByVal cad As String) As Boolean
        Dim fecha As New DateTime
        Return Date.TryParse(cad, fecha) AndAlso cad.Contains("/")
    End Function

    ''' <summary>
    ''' Any value that parses as a date or time passes; it is checked only after esFecha fails, so
    ''' "10:30" is written as "1030".
    ''' </summary>
    Private Function esHora(ByVal cad As String) As Boolean
        Dim hora As DateTime
        Return DateTime.TryParse(cad, hora)
    End Function

    ''' <summary>
    ''' Maps a column count to an Excel column letter: 5 gives "E", 17 gives "Q", and above 26 a
    ''' leading "A" is added, so 28 gives "AB".
    ''' </summary>
    Private Function calculoLetraXLS(ByVal valor As Integer) As String
        If valor > 26 Then
            'AA, AB, AC....
            Return "A" & Chr(valor + 38)
        Else
            Return Chr(valor + 64)
        End If
    End Function

    ''' <summary>
    ''' Returns the summary from the last completed CrearArchivo, or Nothing if none has completed.
    ''' </summary>
    Public Function getResultado() As String
        Return resultado
    End Function

    ''' <summary>
    ''' The column count comes from the header row, and the array is sized one larger in both
    ''' dimensions. A row with more fields than header fields plus one overflows, and the Catch then
    ''' returns Nothing.
    ''' </summary>
    Private Function ArrayBidimensional(ByVal arr() As String) As String(,)
        Dim ctdFilas As Integer = arr.Length
        Dim ctdCol As Integer = arr(0).Split(";").Length

        Dim a As Integer
        Dim b As Integer
        Dim valores(ctdFilas, ctdCol) As String
        Try
            For a = 0 To ctdFilas - 1
                Dim fields As String() = arr(a).Split(";")
                For b = 0 To fields.Length - 1
                    valores(a, b) = fields(b)
                Next
            Next
            Return valores
        Catch ex As Exception
            Return Nothing
        End Try


    End Function
End Class

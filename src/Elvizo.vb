' Splits a semicolon-separated file of animal events into up to seven task lists: altas,
' cubriciones, positive and negative ecografías, partos, secados and bajas. It then builds one new
' Excel workbook for each list that has entries, through late-bound COM automation. SepararTareas
' first reads every line and adds a compact microchip;;date[;extra] string to each list whose date
' field is filled, so one input line can feed several lists. It then splits those strings again
' into a 2-D array that is written to the sheet in one Range assignment. Column B is replaced with
' VLOOKUP formulas against inventario.xls in the data folder. Progress is shown in the owner's
' label1, and at the end Excel is made visible with all the workbooks left open.
Imports System.IO

Public Class Elvizo
    ''' <summary>
    ''' Owning object whose label1 receives progress text; it must be set through the constructor
    ''' before SepararTareas runs, since every phase writes to padre.label1.
    ''' </summary>
    Dim padre As conversiones
    Sub New(ByVal _padre As conversiones)
        padre = _padre
    End Sub

    ''' <summary>
    ''' Takes the input file path and returns a status string starting with "OK:" that reports the
    ''' lines read and numcsv, the number of workbooks built (0 to 7, one per non-empty list); I/O
    ''' and COM errors are not caught here and reach the caller.
    ''' </summary>
    Function SepararTareas(ByVal origen As String) As String

        Dim inicio As DateTime = Now()

        Dim altas As Object, cubriciones As Object, hoja As Object, rango As Object


        ' The Destino key of section General in settings.ini beside the executable gives the base
        ' folder, with a folder under My Documents passed as the fallback value.
        Dim destino As String = iniaccess.INIRead(My.Application.Info.DirectoryPath & "\settings.ini", "General", "Destino", My.Computer.FileSystem.SpecialDirectories.MyDocuments & "\Miveto\Unitransfer")
        'creamos carpeta con la fecha del día de hoy, por si aún no está creada
        destino &= "\" & Today().ToString("dd_MM_yyyy")
        If Not Directory.Exists(destino) Then Directory.CreateDirectory(destino)

        'variables del array de altas
        Dim ArrAltas As New ArrayList
        ' Each list holds strings of the form microchip;;date, with a trailing ;result for
        ' ecografías and a trailing empty field for partos, secados and bajas; the empty second
        ' field reserves the Animal column that the VLOOKUP fills later.
        Dim ArrCubriciones As New ArrayList
        Dim ArrEcoPositivas As New ArrayList
        Dim ArrEcoNegativas As New ArrayList
        Dim ArrPartos As New ArrayList
        Dim ArrSecados As New ArrayList
        Dim ArrBajas As New ArrayList

        'separamos por tareas
        Dim reader As StreamReader = New StreamReader(origen)
        Dim linea, campos() As String
        Dim numlin As Integer = 0
        ' Every line must have at least nine ;-separated fields, because campos(8) is always read;
        ' a shorter line throws IndexOutOfRangeException and ends the whole run.
        While Not reader.EndOfStream
            numlin += 1
            padre.label1.Text = "Procesando línea " & numlin
            ' label1 changes on every line, but the form only repaints when DoEvents pumps
            ' messages, which happens here on every 50th line.
            If numlin Mod 50 = 0 Then Application.DoEvents()
            linea = reader.ReadLine

            'campos: 0-microchip;1-fecha-lote;2-fecha-alta;3-fecha-cub;4-ecografia resultado;5-fecha ecografia;6-fecha parto;7-fecha secado;8-fecha baja
            campos = linea.Split(";")

            'ALTAS
            If campos(2) <> "" Then
                Dim excel As String = My.Application.Info.DirectoryPath & "\data\[inventario.xls]"
                ' Example: with campos(0) = 123 and campos(2) = F the entry is 123;;F, which later
                ' splits into A = 123, B empty and C = F.
                Dim alta As String = campos(0) & ";;" & campos(2)
                ArrAltas.Add(alta)
            End If

            'CUBRICIONES
            If campos(3) <> "" Then
                Dim cubricion As String = campos(0) & ";;" & campos(3)
                ArrCubriciones.Add(cubricion)
            End If

            ' ECOGRAFIAS
            If campos(5) <> "" Then
                Dim ecografia As String = campos(0) & ";;" & campos(5) & ";" & campos(4)
                ' The match ignores case only through ToUpper and expects the unaccented spelling
                ' PRENADA; any other result, including an empty one, goes to the negative list.
                If campos(4).ToUpper = "PRENADA" Then
                    ArrEcoPositivas.Add(ecografia)
                Else
                    ArrEcoNegativas.Add(ecografia)
                End If
            End If

            ' PARTOS
            If campos(6) <> "" Then
                ' The trailing ; makes the later split return a fourth, empty part, which the
                ' sheet-building loops treat as column E.
                Dim parto As String = campos(0) & ";;" & campos(6) & ";"
                ArrPartos.Add(parto)
            End If

            ' SECADOS
            If campos(7) <> "" Then
                Dim secado As String = campos(0) & ";;" & campos(7) & ";"
                ArrSecados.Add(secado)
            End If

            ' BAJAS
            If campos(8) <> "" Then
                Dim baja As String = campos(0) & ";;" & campos(8) & ";"
                ArrBajas.Add(baja)
            End If

        End While
        reader.Close()

        Dim numcsv As Integer = 0

        ' One Excel instance hosts all the workbooks; a new automation instance starts hidden, so
        ' the sheets are filled out of sight until it is shown at the end.
        Dim ExcelApp As Object = CreateObject("Excel.Application")
        Dim arrNombresHojas As New ArrayList
        ' The leading apostrophe opens the quoted external reference that the formula text closes
        ' with Hoja1', giving '<appdir>\data\[inventario.xls]Hoja1'!A$1:B$65536.
        Dim path_excel As String = "'" & My.Application.Info.DirectoryPath & "\data\[inventario.xls]"

        'ALTAS
        If ArrAltas.Count > 0 Then
            ' numcsv counts only the lists that actually produce a workbook, so empty lists add
            ' nothing to the reported total.
            numcsv += 1
            padre.label1.Text = "Preparando fichero de altas"
            Application.DoEvents()

            'cargamos el array en la hoja
            altas = ExcelApp.WorkBooks.Add
            ' Only the first worksheet of the new workbook is used, and it is renamed after the
            ' task once it has been filled.
            hoja = altas.Worksheets(1)
            Dim campos_array(,) As String
            ' The upper bounds Count + 1 and 4 give Count + 2 rows and 5 columns, while the target
            ' range covers Count + 1 rows and columns A to D, so only the header and one row per
            ' entry reach the sheet.
            ReDim campos_array(ArrAltas.Count + 1, 4)
            ' Row 0 holds the headers; Grupo is blanked for every data row by the assignment that
            ' follows the inner loop.
            campos_array(0, 0) = "Idelec" : campos_array(0, 1) = "Animal" : campos_array(0, 2) = "Fecha" : campos_array(0, 3) = "Grupo"
            For i As Integer = 0 To ArrAltas.Count - 1
                ' Splitting 123;;F gives three parts that map directly to columns A, B and C; B is
                ' overwritten by the formula below.
                Dim partes() As String = ArrAltas(i).ToString.Split(";")
                For j As Integer = 0 To partes.Length - 1
                    campos_array(i + 1, j) = partes(j)
                Next
                campos_array(i + 1, 3) = ""
            Next
            ' With 3 altas this is A1:D4, one header row plus three data rows, and assigning a 2-D
            ' array to Value writes all of those cells in one COM call.
            rango = hoja.Range("A" & 1 & ":D" & ArrAltas.Count + 1)
            rango.Value = campos_array
            For i As Integer = 0 To ArrAltas.Count - 1
                ' The microchip goes into the formula as a bare literal and is looked up in column
                ' A of Hoja1 of inventario.xls, returning column B. FALSE asks for an exact match.
                ' Row i + 2 skips the header.
                hoja.Cells(i + 2, "B").value = "=VLOOKUP(" & ArrAltas(i).ToString.Split(";")(0) & "," & path_excel & "Hoja1'!A$1:B$65536,2,FALSE)"
            Next
            hoja.Name = "ALTAS"

            'cerramos libro
            altas = Nothing
            ' Clearing the references does not close the workbook; it stays open in ExcelApp, and
            ' the variable hoja is reused by the next block.
            hoja = Nothing
        End If

        'CUBRICIONES
        If ArrCubriciones.Count > 0 Then
            numcsv += 1
            padre.label1.Text = "Preparando fichero de cubriciones"
            Application.DoEvents()
            'cargamos el array en la hoja
            cubriciones = ExcelApp.WorkBooks.Add
            hoja = cubriciones.Worksheets(1)
            Dim campos_array(,) As String
            ' Same layout and steps as altas, with the cubrición date in column C.
            ReDim campos_array(ArrCubriciones.Count + 1, 4)
            campos_array(0, 0) = "Idelec" : campos_array(0, 1) = "Animal" : campos_array(0, 2) = "Fecha" : campos_array(0, 3) = "Grupo"
            For i As Integer = 0 To ArrCubriciones.Count - 1
                Dim partes() As String = ArrCubriciones(i).ToString.Split(";")
                For j As Integer = 0 To partes.Length - 1
                    campos_array(i + 1, j) = partes(j)
                Next
                campos_array(i + 1, 3) = ""
            Next
            rango = hoja.Range("A" & 1 & ":D" & ArrCubriciones.Count + 1)
            rango.Value = campos_array
            For i As Integer = 0 To ArrCubriciones.Count - 1
                hoja.Cells(i + 2, "B").value = "=VLOOKUP(" & ArrCubriciones(i).ToString.Split(";")(0) & "," & path_excel & "Hoja1'!A$1:B$65536,2,FALSE)"
            Next
            hoja.Name = "CUBRICIONES"
            'cerramos libro
            cubriciones = Nothing
            hoja = Nothing
        End If

        'ECOGRAFIAS POSITIVAS
        If ArrEcoPositivas.Count > 0 Then
            numcsv += 1
            padre.label1.Text = "Preparando fichero de ecografías"
            Application.DoEvents()
            'cargamos el array en la hoja
            Dim eco_pos As Object = ExcelApp.WorkBooks.Add
            hoja = eco_pos.Worksheets(1)
            Dim campos_array(,) As String
            ReDim campos_array(ArrEcoPositivas.Count + 1, 4)
            ' A fifth header, Resultado, is added, and the range below widens to column E to
            ' include it.
            campos_array(0, 0) = "Idelec" : campos_array(0, 1) = "Animal" : campos_array(0, 2) = "Fecha" : campos_array(0, 3) = "Grupo" : campos_array(0, 4) = "Resultado"
            For i As Integer = 0 To ArrEcoPositivas.Count - 1
                Dim partes() As String = ArrEcoPositivas(i).ToString.Split(";")
                For j As Integer = 0 To partes.Length - 1
                    ' Parts 0 to 2 go to columns A to C; part 3, the result, moves one column
                    ' right to E so that D stays free for Grupo. Example: 123;;F;prenada becomes A
                    ' = 123, C = F, E = Preñada.
                    If j < 3 Then
                        campos_array(i + 1, j) = partes(j)
                    Else
                        ' Only results that read PRENADA in uppercase are rewritten with the
                        ' accent; any other text is copied as typed.
                        If partes(j).ToUpper = "PRENADA" Then partes(j) = "Preñada"
                        campos_array(i + 1, j + 1) = partes(j)
                    End If
                Next
                campos_array(i + 1, 3) = ""
            Next
            rango = hoja.Range("A" & 1 & ":E" & ArrEcoPositivas.Count + 1)
            rango.Value = campos_array
            For i As Integer = 0 To ArrEcoPositivas.Count - 1
                hoja.Cells(i + 2, "B").value = "=VLOOKUP(" & ArrEcoPositivas(i).ToString.Split(";")(0) & "," & path_excel & "Hoja1'!A$1:B$65536,2,FALSE)"
            Next
            hoja.Name = "ECO POSITIVAS"
            'cerramos libro
            eco_pos = Nothing
            hoja = Nothing
        End If

        'ECOGRAFIAS NEGATIVAS
        If ArrEcoNegativas.Count > 0 Then
            numcsv += 1
            padre.label1.Text = "Preparando fichero de ecografías"
            Application.DoEvents()
            'cargamos el array en la hoja
            Dim eco_neg As Object = ExcelApp.WorkBooks.Add
            hoja = eco_neg.Worksheets(1)
            Dim campos_array(,) As String
            ' Same array shape and column mapping as the positive list; results here are never
            ' PRENADA, so the rewrite below leaves them unchanged.
            ReDim campos_array(ArrEcoNegativas.Count + 1, 4)
            campos_array(0, 0) = "Idelec" : campos_array(0, 1) = "Animal" : campos_array(0, 2) = "Fecha" : campos_array(0, 3) = "Grupo" : campos_array(0, 4) = "Resultado"
            For i As Integer = 0 To ArrEcoNegativas.Count - 1
                Dim partes() As String = ArrEcoNegativas(i).ToString.Split(";")
                For j As Integer = 0 To partes.Length - 1
                    If j < 3 Then
                        campos_array(i + 1, j) = partes(j)
                    Else
                        If partes(j).ToUpper = "PRENADA" Then partes(j) = "Preñada"
                        campos_array(i + 1, j + 1) = partes(j)
                    End If
                Next
                campos_array(i + 1, 3) = ""
            Next
            rango = hoja.Range("A" & 1 & ":E" & ArrEcoNegativas.Count + 1)
            rango.Value = campos_array
            For i As Integer = 0 To ArrEcoNegativas.Count - 1
                hoja.Cells(i + 2, "B").value = "=VLOOKUP(" & ArrEcoNegativas(i).ToString.Split(";")(0) & "," & path_excel & "Hoja1'!A$1:B$65536,2,FALSE)"
            Next
            hoja.Name = "ECO NEGATIVAS"
            'cerramos libro
            eco_neg = Nothing
            hoja = Nothing
        End If

        'PARTOS
        If ArrPartos.Count > 0 Then
            numcsv += 1
            padre.label1.Text = "Preparando fichero de partos"
            Application.DoEvents()
            'cargamos el array en la hoja
            Dim partos As Object = ExcelApp.WorkBooks.Add
            hoja = partos.Worksheets(1)
            Dim campos_array(,) As String
            ReDim campos_array(ArrPartos.Count + 1, 4)
            ' The Crias header is added in column E, and the empty fourth part of each parto entry
            ' puts an empty string there, so the count starts out blank.
            campos_array(0, 0) = "Idelec" : campos_array(0, 1) = "Animal" : campos_array(0, 2) = "Fecha" : campos_array(0, 3) = "Grupo" : campos_array(0, 4) = "Crias"
            For i As Integer = 0 To ArrPartos.Count - 1
                Dim partes() As String = ArrPartos(i).ToString.Split(";")
                For j As Integer = 0 To partes.Length - 1
                    If j < 3 Then
                        campos_array(i + 1, j) = partes(j)
                    Else
                        campos_array(i + 1, j + 1) = ""
                    End If
                Next
                campos_array(i + 1, 3) = ""
            Next
            rango = hoja.Range("A" & 1 & ":E" & ArrPartos.Count + 1)
            rango.Value = campos_array
            For i As Integer = 0 To ArrPartos.Count - 1
                hoja.Cells(i + 2, "B").value = "=VLOOKUP(" & ArrPartos(i).ToString.Split(";")(0) & "," & path_excel & "Hoja1'!A$1:B$65536,2,FALSE)"
            Next
            hoja.Name = "PARTOS"
            'cerramos libro
            partos = Nothing
            hoja = Nothing
        End If

        'SECADOS
        If ArrSecados.Count > 0 Then
            numcsv += 1
            padre.label1.Text = "Preparando fichero de secados"
            Application.DoEvents()
            'cargamos el array en la hoja
            Dim secados As Object = ExcelApp.WorkBooks.Add
            hoja = secados.Worksheets(1)
            Dim campos_array(,) As String
            ReDim campos_array(ArrSecados.Count + 1, 4)
            campos_array(0, 0) = "Idelec" : campos_array(0, 1) = "Animal" : campos_array(0, 2) = "Fecha" : campos_array(0, 3) = "Grupo"
            For i As Integer = 0 To ArrSecados.Count - 1
                Dim partes() As String = ArrSecados(i).ToString.Split(";")
                For j As Integer = 0 To partes.Length - 1
                    If j < 3 Then
                        campos_array(i + 1, j) = partes(j)
                    Else
                        ' Part 3 of a secado entry is the empty trailing field; this stores 1,
                        ' converted to the string "1", in array column 4, which lies outside the
                        ' A:D range written below.
                        campos_array(i + 1, j + 1) = 1
                    End If
                Next
                campos_array(i + 1, 3) = ""
            Next
            rango = hoja.Range("A" & 1 & ":D" & ArrSecados.Count + 1)
            rango.Value = campos_array
            For i As Integer = 0 To ArrSecados.Count - 1
                hoja.Cells(i + 2, "B").value = "=VLOOKUP(" & ArrSecados(i).ToString.Split(";")(0) & "," & path_excel & "Hoja1'!A$1:B$65536,2,FALSE)"
            Next
            hoja.Name = "SECADO"
            'cerramos libro
            secados = Nothing
            hoja = Nothing
        End If

        'BAJAS
        If ArrBajas.Count > 0 Then
            numcsv += 1
            padre.label1.Text = "Preparando fichero de bajas"
            Application.DoEvents()
            'cargamos el array en la hoja
            Dim bajas As Object = ExcelApp.WorkBooks.Add
            hoja = bajas.Worksheets(1)
            Dim campos_array(,) As String
            ReDim campos_array(ArrBajas.Count + 1, 4)
            campos_array(0, 0) = "Idelec" : campos_array(0, 1) = "Animal" : campos_array(0, 2) = "Fecha" : campos_array(0, 3) = "Grupo"
            For i As Integer = 0 To ArrBajas.Count - 1
                Dim partes() As String = ArrBajas(i).ToString.Split(";")
                For j As Integer = 0 To partes.Length - 1
                    If j < 3 Then
                        campos_array(i + 1, j) = partes(j)
                    Else
                        ' As with secados, the 1 goes to array column 4, beyond the A:D range
                        ' assigned to the sheet.
                        campos_array(i + 1, j + 1) = 1
                    End If
                Next
                campos_array(i + 1, 3) = ""
            Next
            rango = hoja.Range("A" & 1 & ":D" & ArrBajas.Count + 1)
            rango.Value = campos_array
            For i As Integer = 0 To ArrBajas.Count - 1
                hoja.Cells(i + 2, "B").value = "=VLOOKUP(" & ArrBajas(i).ToString.Split(";")(0) & "," & path_excel & "Hoja1'!A$1:B$65536,2,FALSE)"
            Next
            hoja.Name = "BAJAS"
            'cerramos libro
            bajas = Nothing
            hoja = Nothing

        End If

        ' Showing Excel at the end leaves the user with one open workbook for each task that had
        ' entries.
        ExcelApp.visible = True
        Dim final As DateTime = Now()
        Dim tiempo As TimeSpan = final - inicio

        ' The status counts physical lines read, not events; one line can produce up to six
        ' entries, since an ecografía goes to only one of its two lists.
        Return "OK:Proceso finalizado." & vbCrLf & "Líneas procesadas: " & numlin & vbCrLf & "Total tareas: " & numcsv

    End Function

End Class

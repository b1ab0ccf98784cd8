''' <summary>
''' Turns two semicolon-separated text files into an Excel workbook of event sheets: the main file
''' at Origen, and a log file whose path comes from Origen. GenerarLibro files each main line under
''' every event whose trigger field is filled, and each log line under the lamb-death or lamb-sale
''' list. It then starts Excel and passes each list, with a fixed sheet, to one writer method. Each
''' writer pastes a header row plus the matching fields in one Range assignment, then names the
''' sheet. Parideras asks BuscarPartos for up to four lambs per mother, and BuscarPartos rereads the
''' log to find them.
''' </summary>
Public Class CampoOvino
    ''' <summary>
    ''' The caller's conversiones object; this class only writes progress text to its label1.
    ''' </summary>
    Private Padre As conversiones
    ''' <summary>
    ''' Path of the main file. The log path is derived from it both in GenerarLibro and on every
    ''' BuscarPartos call, so it must not change between them.
    ''' </summary>
    Private Origen As String
    ''' <summary>
    ''' Stays Nothing until GenerarLibro completes; a failed run leaves it unchanged.
    ''' </summary>
    Private Mensaje As String
    ''' <summary>
    ''' Only stores the two references; no file is touched until GenerarLibro, so a wrong path or a
    ''' missing log file shows up there as an exception.
    ''' </summary>
    Public Sub New(ByVal _padre As conversiones, _Origen As String)
        Padre = _padre
        Origen = _Origen
    End Sub
    ''' <summary>
    ''' Returns Mensaje, so callers get Nothing before a successful run and the success text after
    ''' one.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return Mensaje
    End Function

    ''' <summary>
    ''' Returns True on success and never returns False: every failure is an exception. Read or
    ''' split errors happen before Excel starts and propagate as they are. Errors after Excel starts
    ''' first shut that Excel instance down. On success the workbook is left open, visible and
    ''' unsaved for the user.
    ''' </summary>
    Public Function GenerarLibro() As Boolean
        'variables para el log
        Dim lineas() As String = System.IO.File.ReadAllLines(Origen)
        ' The log path is Origen with every ".txt" replaced by " log.txt". For example,
        ' "c:\datos\finca.txt" becomes "c:\datos\finca log.txt".
        Dim lineas2() As String = System.IO.File.ReadAllLines(RutaDelLog(Origen))
        'variables para las listas
        Dim ListaParideras As New List(Of String)
        Dim ListaAltas As New List(Of String)
        Dim ListaMuertes As New List(Of String)
        Dim ListaVentas As New List(Of String)
        Dim ListaControlLechero As New List(Of String)
        Dim ListaSaneamiento As New List(Of String)
        Dim ListaEcografias As New List(Of String)
        Dim ListaTratamiento As New List(Of String)
        Dim ListaVacunaciones As New List(Of String)
        Dim ListaCambioCinta As New List(Of String)
        Dim ListaCortePezuña As New List(Of String)
        Dim ListaEsquile As New List(Of String)
        Dim ListaRecenso As New List(Of String)
        Dim ListaLectura As New List(Of String)
        Dim ListaEsponja As New List(Of String)
        Dim ListaImplante As New List(Of String)
        Dim ListaOtros As New List(Of String)

        ' Log-file lines are sorted separately; their field layout differs from the main file's,
        ' so the two lamb writers use their own indexes.
        Dim ListaMuerteCorderos As New List(Of String)
        Dim ListaVentaCorderos As New List(Of String)

        Padre.label1.Text = "Analizando archivo(s)"
        ' Repaints the form so the new label text appears now, because the reads and the Excel
        ' work below run synchronously on the caller's thread.
        Application.DoEvents()
        'cargamos las diferentes listas
        For Each s As String In lineas
            ' Each main line must split into at least 43 fields, since index 42 is read below. A
            ' shorter line, including a blank one that splits into a single field, throws
            ' IndexOutOfRangeException here, before Excel is created.
            Dim campos() As String = s.Split(";")
            ' The tests are independent, so one line can go into several lists. For example, a
            ' line with fields 5 and 15 filled goes into both ListaParideras and ListaVentas. The
            ' whole line is stored, and each writer splits it again.
            If campos(5) <> "" Then ListaParideras.Add(s)
            If campos(8) <> "" Then ListaAltas.Add(s)
            If campos(12) <> "" Then ListaMuertes.Add(s)
            If campos(15) <> "" Then ListaVentas.Add(s)
            If campos(18) <> "" Then ListaControlLechero.Add(s)
            If campos(23) <> "" Then ListaSaneamiento.Add(s)
            If campos(26) <> "" Then ListaEcografias.Add(s)
            If campos(30) <> "" Then ListaTratamiento.Add(s)
            If campos(33) <> "" Then ListaVacunaciones.Add(s)
            If campos(35) <> "" Then ListaCambioCinta.Add(s)
            If campos(36) <> "" Then ListaCortePezuña.Add(s)
            If campos(37) <> "" Then ListaEsquile.Add(s)
            If campos(38) <> "" Then ListaRecenso.Add(s)
            If campos(39) <> "" Then ListaLectura.Add(s)
            If campos(40) <> "" Then ListaEsponja.Add(s)
            If campos(41) <> "" Then ListaImplante.Add(s)
            If campos(42) <> "" Then ListaOtros.Add(s)
        Next
        ' Each log line must split into at least 7 fields, because index 6 is read; a shorter one
        ' throws before Excel starts.
        For Each s As String In lineas2
            Dim campos() As String = s.Split(";")
            ' Field 5 holds the lamb-death date and field 6 the sale date. A log line with both
            ' filled lands on both lamb sheets.
            If campos(5) <> "" Then ListaMuerteCorderos.Add(s)
            If campos(6) <> "" Then ListaVentaCorderos.Add(s)
        Next
        'creamos el libro de excel
        Dim Aplicacion, libro As Object
        ' Late binding through Object needs Option Strict Off and Excel registered on the machine.
        ' An automation-created Excel starts invisible, which is why the Catch must quit it
        ' explicitly.
        Aplicacion = CreateObject("Excel.Application")
        ' Only the Excel work is inside the Try, so the cleanup below runs just for an Excel
        ' instance that exists.
        Try
        libro = Aplicacion.Workbooks.Add()
        'aumentamos las hojas a 19
        While libro.Worksheets.Count < 19
            ' Workbooks.Add gives Excel's configured default number of sheets. This loop tops the
            ' count up to 19 so that indexes 1 to 19 below exist. If the default is higher, the
            ' extra sheets stay under their default names.
            libro.Worksheets.Add()
        End While

        Padre.label1.Text = "Procesando partos"
        ' Sheets are addressed by 1-based index, and each writer renames its sheet. The call order
        ' therefore decides which name lands on which sheet. Excel rejects duplicate sheet names,
        ' so every writer must keep a distinct name.
        Parideras(ListaParideras, libro.worksheets(1))
        Padre.label1.Text = "Procesando altas"
        Altas(ListaAltas, libro.Worksheets(2))
        Padre.label1.Text = "Procesando muertes"
        Muertes(ListaMuertes, libro.Worksheets(3))
        Padre.label1.Text = "Procesando ventas"
        Ventas(ListaVentas, libro.Worksheets(4))
        Padre.label1.Text = "Procesando control lechero"
        ControlLechero(ListaControlLechero, libro.Worksheets(5))
        Padre.label1.Text = "Procesando saneamiento"
        Saneamiento(ListaSaneamiento, libro.Worksheets(6))
        Padre.label1.Text = "Procesando ecografías"
        Ecografias(ListaEcografias, libro.Worksheets(7))
        Padre.label1.Text = "Procesando tratamientos"
        Tratamiento(ListaTratamiento, libro.Worksheets(8))
        Padre.label1.Text = "Procesando vacunaciones"
        Vacunaciones(ListaVacunaciones, libro.Worksheets(9))
        Padre.label1.Text = "Procesando cambios de cinta"
        CambioCinta(ListaCambioCinta, libro.Worksheets(10))
        Padre.label1.Text = "Procesando cortes de pezuña"
        CortePezuña(ListaCortePezuña, libro.Worksheets(11))
        Padre.label1.Text = "Procesando esquiles"
        Esquile(ListaEsquile, libro.Worksheets(12))
        Padre.label1.Text = "Procesando recenso"
        Recenso(ListaRecenso, libro.Worksheets(13))
        Padre.label1.Text = "Procesando lecturas"
        Lectura(ListaLectura, libro.Worksheets(14))
        Padre.label1.Text = "Procesando esponjas"
        Esponja(ListaEsponja, libro.Worksheets(15))
        Padre.label1.Text = "Procesando implantes"
        Implante(ListaImplante, libro.Worksheets(16))
        Padre.label1.Text = "Procesando otros"
        Otros(ListaOtros, libro.Worksheets(17))

        ' The two log-based sheets set no progress text, so the label keeps showing "Procesando
        ' otros" until the method ends.
        MuerteCorderos(ListaMuerteCorderos, libro.Worksheets(18))
        VentaCorderos(ListaVentaCorderos, libro.Worksheets(19))
        Catch
            ' Turning alerts off stops Quit from asking whether to save the half-built workbook,
            ' which would block an unattended failure path.
            Aplicacion.DisplayAlerts = False
            Aplicacion.Quit()
            ' A bare Throw rethrows the original exception with its stack trace, so the caller
            ' sees the real cause rather than a wrapper.
            Throw
        End Try

        ' Excel is shown only after every sheet is written, so the user never sees partly filled
        ' sheets.
        Aplicacion.visible = True
        Mensaje = "Proceso finalizado con éxito"
        Return True
    End Function

    ''' <summary>
    ''' Writes one row per line that has a birth date in field 5. The row holds the ewe id from
    ''' field 0, that date, and up to four lamb and sex pairs from the log in columns D to K.
    ''' </summary>
    Private Sub Parideras(ByVal lineas As List(Of String), ByVal oHoja As Object)
        ' VB bounds are upper indexes, so the matrix has lineas.Count + 1 rows (row 0 is the
        ' header) by 11 columns, matching A to K.
        Dim Historico(lineas.Count, 10) As String
        Dim contador As Integer = 0
        'columnas:10
        Historico(0, 0) = "bolo"
        Historico(0, 1) = "grupo"
        Historico(0, 2) = "fecha parto"
        Historico(0, 3) = "cria 1"
        Historico(0, 4) = "sexo 1"
        Historico(0, 5) = "cria 2"
        Historico(0, 6) = "sexo 2"
        Historico(0, 7) = "cria 3"
        Historico(0, 8) = "sexo 3"
        Historico(0, 9) = "cria 4"
        Historico(0, 10) = "sexo 4"

        Dim i As Integer
        For i = 0 To lineas.Count - 1
            Dim Linea As String = lineas(i)
            Dim elementos() As String = Linea.Split(";")
            ' Repeats the filter used in GenerarLibro, so contador normally ends equal to
            ' lineas.Count and no matrix row is left unfilled.
            If elementos(5) <> "" Then
                contador += 1
                Historico(contador, 0) = elementos(0)
                Historico(contador, 2) = elementos(5)
                'buscamos los partos
                Dim Partos(,) As String = BuscarPartos(elementos(0))
                ' Partos has four rows of (lamb id, sex); rows with no match stay Nothing, and
                ' those cells come out blank.
                Historico(contador, 3) = Partos(0, 0)
                Historico(contador, 4) = Partos(0, 1)
                Historico(contador, 5) = Partos(1, 0)
                Historico(contador, 6) = Partos(1, 1)
                Historico(contador, 7) = Partos(2, 0)
                Historico(contador, 8) = Partos(2, 1)
                Historico(contador, 9) = Partos(3, 0)
                Historico(contador, 10) = Partos(3, 1)
            End If
        Next
        If contador > 0 Then
            ' With contador = 3 the range is "A1:K4": the header plus three data rows, the same
            ' shape as the matrix. With an empty list nothing is pasted, so the sheet gets its
            ' name but no header.
            With oHoja.Range("A1:K" & contador + 1)
                .Value = Historico
            End With
            ' Only the id column is autofitted; the date and lamb columns keep Excel's default
            ' width.
            oHoja.Columns("A:A").Autofit()
        End If
        oHoja.Name = "Parideras"
    End Sub

    ''' <summary>
    ''' Collects lambs whose log field 0 equals Madre, in log-file order. Each lamb contributes its
    ''' id from field 1 and sex from field 2, and the result is a 4 × 2 matrix.
    ''' </summary>
    Private Function BuscarPartos(ByVal Madre As String) As String(,)
        Dim Hijos(3, 1) As String
        Dim Contador As Integer = 0
        ' Each log line must have at least 3 fields for the indexes below. Every line is split,
        ' even if it does not match.
        Dim lineas2() As String = System.IO.File.ReadAllLines(RutaDelLog(Origen))

        For Each Linea As String In lineas2
            Dim elementos() As String = Linea.Split(";")
            If elementos(0) = Madre Then
                Hijos(Contador, 0) = elementos(1)
                Hijos(Contador, 1) = elementos(2)
                Contador += 1
            End If
            ' Hijos has rows 0 to 3, so the search stops at the fourth match. A fifth match would
            ' otherwise index row 4 and throw; any later lambs of the same mother are ignored.
            If Contador = 4 Then Exit For
        Next

        Return Hijos
    End Function

    ''' <summary>
    ''' Writes a sheet of registrations: the id, the lamb tag from field 7 and the date from field
    ''' 8, which is also the trigger.
    ''' </summary>
    Private Sub Altas(ByVal lineas As List(Of String), ByVal oHoja As Object)
        Dim Historico(lineas.Count, 2) As String
        Dim contador As Integer = 0
        'columnas:2
        Historico(0, 0) = "Bolo"
        Historico(0, 1) = "Crotal cordero"
        Historico(0, 2) = "Fecha alta"
        Dim i As Integer
        For i = 0 To lineas.Count - 1
            Dim Linea As String = lineas(i)
            Dim elementos() As String = Linea.Split(";")
            ' Same trigger as in GenerarLibro, which keeps contador equal to lineas.Count.
            If elementos(8) <> "" Then
                contador += 1
                Historico(contador, 0) = elementos(0)
                Historico(contador, 1) = elementos(7)
                Historico(contador, 2) = elementos(8)
            End If
        Next
        If contador > 0 Then
            ' Column C is the third column, matching matrix columns 0 to 2; with contador = 2 the
            ' range is "A1:C3".
            With oHoja.Range("A1:C" & contador + 1)
                .Value = Historico
            End With
            oHoja.Columns("A:C").Autofit()
        End If
        oHoja.Name = "Altas"
    End Sub

    ''' <summary>
    ''' Writes deaths: reason and other from fields 10 and 11, and the date from field 12, which
    ''' decides inclusion.
    ''' </summary>
    Private Sub Muertes(ByVal lineas As List(Of String), ByVal oHoja As Object)
        Dim Historico(lineas.Count, 3) As String
        Dim contador As Integer = 0
        'columnas:3
        Historico(0, 0) = "Bolo"
        Historico(0, 1) = "Motivo"
        Historico(0, 2) = "Otro"
        Historico(0, 3) = "Fecha"
        Dim i As Integer
        For i = 0 To lineas.Count - 1
            Dim Linea As String = lineas(i)
            Dim elementos() As String = Linea.Split(";")
            If elementos(12) <> "" Then
                contador += 1
                Historico(contador, 0) = elementos(0)
                Historico(contador, 1) = elementos(10)
                Historico(contador, 2) = elementos(11)
                Historico(contador, 3) = elementos(12)
            End If
        Next
        If contador > 0 Then
            ' Four matrix columns map to A to D; with no deaths the sheet keeps no header.
            With oHoja.Range("A1:D" & contador + 1)
                .Value = Historico
            End With
            oHoja.Columns("A:D").Autofit()
        End If
        oHoja.Name = "Muertes"
    End Sub

    ''' <summary>
    ''' Writes sales: sex from field 14 and date from field 15, which decides inclusion.
    ''' </summary>
    Private Sub Ventas(ByVal lineas As List(Of String), ByVal oHoja As Object)
        Dim Historico(lineas.Count, 2) As String
        Dim contador As Integer = 0
        'columnas:2
        Historico(0, 0) = "Bolo"
        Historico(0, 1) = "Sexo"
        Historico(0, 2) = "Fecha"

        Dim i As Integer
        For i = 0 To lineas.Count - 1
            Dim Linea As String = lineas(i)
            Dim elementos() As String = Linea.Split(";")
            If elementos(15) <> "" Then
                contador += 1
                Historico(contador, 0) = elementos(0)
                Historico(contador, 1) = elementos(14)
                Historico(contador, 2) = elementos(15)
            End If
        Next
        If contador > 0 Then
            With oHoja.Range("A1:C" & contador + 1)
                .Value = Historico
            End With
            oHoja.Columns("A:C").Autofit()
        End If
        oHoja.Name = "Ventas"
    End Sub

    ''' <summary>
    ''' Writes milk records from fields 17, 18, 19 and 21, skipping field 20; the date in field 18
    ''' decides inclusion.
    ''' </summary>
    Private Sub ControlLechero(ByVal lineas As List(Of String), ByVal oHoja As Object)
        Dim Historico(lineas.Count, 4) As String
        Dim contador As Integer = 0
        'columnas:4
        Historico(0, 0) = "Bolo"
        Historico(0, 1) = "Lote"
        Historico(0, 2) = "Fecha"
        Historico(0, 3) = "Hora"
        Historico(0, 4) = "Producción"

        Dim i As Integer
        For i = 0 To lineas.Count - 1
            Dim Linea As String = lineas(i)
            Dim elementos() As String = Linea.Split(";")
            If elementos(18) <> "" Then
                contador += 1
                Historico(contador, 0) = elementos(0)
                Historico(contador, 1) = elementos(17)
                Historico(contador, 2) = elementos(18)
                Historico(contador, 3) = elementos(19)
                Historico(contador, 4) = elementos(21)
            End If
        Next
        If contador > 0 Then
            ' Five columns map to A to E; with contador = 4 the range is "A1:E5".
            With oHoja.Range("A1:E" & contador + 1)
                .Value = Historico
            End With
            oHoja.Columns("A:E").Autofit()
        End If
        oHoja.Name = "Control lechero"
    End Sub

    ''' <summary>
    ''' Writes sanitary tests: tube from field 22 and date from field 23, which decides inclusion.
    ''' </summary>
    Private Sub Saneamiento(ByVal lineas As List(Of String), ByVal oHoja As Object)
        Dim Historico(lineas.Count, 2) As String
        Dim contador As Integer = 0
        'columnas:2
        Historico(0, 0) = "Bolo"
        Historico(0, 1) = "Tubo"
        Historico(0, 2) = "Fecha"

        Dim i As Integer
        For i = 0 To lineas.Count - 1
            Dim Linea As String = lineas(i)
            Dim elementos() As String = Linea.Split(";")
            If elementos(23) <> "" Then
                contador += 1
                Historico(contador, 0) = elementos(0)
                Historico(contador, 1) = elementos(22)
                Historico(contador, 2) = elementos(23)
            End If
        Next
        If contador > 0 Then
            With oHoja.Range("A1:C" & contador + 1)
                .Value = Historico
            End With
            oHoja.Columns("A:C").Autofit()
        End If
        oHoja.Name = "Saneamiento"
    End Sub

    ''' <summary>
    ''' Writes scans: result from field 25 and date from field 26, which decides inclusion.
    ''' </summary>
    Private Sub Ecografias(ByVal lineas As List(Of String), ByVal oHoja As Object)
        Dim Historico(lineas.Count, 4) As String
        Dim contador As Integer = 0
        'columnas:4
        Historico(0, 0) = "Bolo"
        Historico(0, 1) = "Resultado"
        Historico(0, 2) = "Fecha"

        Dim i As Integer
        For i = 0 To lineas.Count - 1
            Dim Linea As String = lineas(i)
            Dim elementos() As String = Linea.Split(";")
            If elementos(26) <> "" Then
                contador += 1
                Historico(contador, 0) = elementos(0)
                Historico(contador, 1) = elementos(25)
                Historico(contador, 2) = elementos(26)
            End If
        Next
        If contador > 0 Then
            ' Only three columns are filled. The range "A1:C" takes the left three columns of the
            ' wider matrix, so only they reach the sheet.
            With oHoja.Range("A1:C" & contador + 1)
                .Value = Historico
            End With
            oHoja.Columns("A:C").Autofit()
        End If
        oHoja.Name = "Ecografías"
    End Sub

    ''' <summary>
    ''' Writes treatments: two treatment fields, 28 and 29, and the date from field 30, which
    ''' decides inclusion.
    ''' </summary>
    Private Sub Tratamiento(ByVal lineas As List(Of String), ByVal oHoja As Object)
        Dim Historico(lineas.Count, 3) As String
        Dim contador As Integer = 0
        'columnas:3
        Historico(0, 0) = "Bolo"
        Historico(0, 1) = "Tratamiento 1"
        Historico(0, 2) = "Tratamiento 2"
        Historico(0, 3) = "Fecha"

        Dim i As Integer
        For i = 0 To lineas.Count - 1
            Dim Linea As String = lineas(i)
            Dim elementos() As String = Linea.Split(";")
            If elementos(30) <> "" Then
                contador += 1
                Historico(contador, 0) = elementos(0)
                Historico(contador, 1) = elementos(28)
                Historico(contador, 2) = elementos(29)
                Historico(contador, 3) = elementos(30)
            End If
        Next
        If contador > 0 Then
            With oHoja.Range("A1:D" & contador + 1)
                .Value = Historico
            End With
            oHoja.Columns("A:D").Autofit()
        End If
        oHoja.Name = "Tratamientos"
    End Sub

    ''' <summary>
    ''' Writes vaccinations: vaccine from field 32 and date from field 33, which decides inclusion.
    ''' </summary>
    Private Sub Vacunaciones(ByVal lineas As List(Of String), ByVal oHoja As Object)
        Dim Historico(lineas.Count, 4) As String
        Dim contador As Integer = 0
        'columnas:4
        Historico(0, 0) = "Bolo"
        Historico(0, 1) = "Vacuna"
        Historico(0, 2) = "Fecha"
        Dim i As Integer
        For i = 0 To lineas.Count - 1
            Dim Linea As String = lineas(i)
            Dim elementos() As String = Linea.Split(";")
            If elementos(33) <> "" Then
                contador += 1
                Historico(contador, 0) = elementos(0)
                Historico(contador, 1) = elementos(32)
                Historico(contador, 2) = elementos(33)
            End If
        Next
        If contador > 0 Then
            ' As with scans, only the left three matrix columns are pasted, matching the three
            ' headers.
            With oHoja.Range("A1:C" & contador + 1)
                .Value = Historico
            End With
            oHoja.Columns("A:C").Autofit()
        End If
        oHoja.Name = "Vacunaciones"
    End Sub

    ''' <summary>
    ''' Writes tag changes: destination from field 34 and date from field 35, which decides
    ''' inclusion.
    ''' </summary>
    Private Sub CambioCinta(ByVal lineas As List(Of String), ByVal oHoja As Object)
        Dim Historico(lineas.Count, 2) As String
        Dim contador As Integer = 0
        'columnas:2
        Historico(0, 0) = "Bolo"
        Historico(0, 1) = "Destino"
        Historico(0, 2) = "Fecha"

        Dim i As Integer
        For i = 0 To lineas.Count - 1
            Dim Linea As String = lineas(i)
            Dim elementos() As String = Linea.Split(";")
            If elementos(35) <> "" Then
                contador += 1
                Historico(contador, 0) = elementos(0)
                Historico(contador, 1) = elementos(34)
                Historico(contador, 2) = elementos(35)
            End If
        Next
        If contador > 0 Then
            With oHoja.Range("A1:C" & contador + 1)
                .Value = Historico
            End With
            oHoja.Columns("A:C").Autofit()
        End If
        oHoja.Name = "Cambio de cinta"
    End Sub

    ''' <summary>
    ''' Writes hoof trims; field 36 serves as both the trigger and the only value besides the id, so
    ''' the sheet has two columns, A and B.
    ''' </summary>
    Private Sub CortePezuña(ByVal lineas As List(Of String), ByVal oHoja As Object)
        Dim Historico(lineas.Count, 1) As String
        Dim contador As Integer = 0
        'columnas:1
        Historico(0, 0) = "Bolo"
        Historico(0, 1) = "Fecha"
        Dim i As Integer
        For i = 0 To lineas.Count - 1
            Dim Linea As String = lineas(i)
            Dim elementos() As String = Linea.Split(";")
            If elementos(36) <> "" Then
                contador += 1
                Historico(contador, 0) = elementos(0)
                Historico(contador, 1) = elementos(36)
            End If
        Next
        If contador > 0 Then
            With oHoja.Range("A1:B" & contador + 1)
                .Value = Historico
            End With
            oHoja.Columns("A:B").Autofit()
        End If
        oHoja.Name = "Corte pezuñas"
    End Sub

    ''' <summary>
    ''' Same two-column shape as CortePezuña, driven by field 37.
    ''' </summary>
    Private Sub Esquile(ByVal lineas As List(Of String), ByVal oHoja As Object)
        Dim Historico(lineas.Count, 1) As String
        Dim contador As Integer = 0
        'columnas:1
        Historico(0, 0) = "Bolo"
        Historico(0, 1) = "Fecha"
        Dim i As Integer
        For i = 0 To lineas.Count - 1
            Dim Linea As String = lineas(i)
            Dim elementos() As String = Linea.Split(";")
            If elementos(37) <> "" Then
                contador += 1
                Historico(contador, 0) = elementos(0)
                Historico(contador, 1) = elementos(37)
            End If
        Next
        If contador > 0 Then
            With oHoja.Range("A1:B" & contador + 1)
                .Value = Historico
            End With
            oHoja.Columns("A:B").Autofit()
        End If
        oHoja.Name = "Esquile"
    End Sub

    ''' <summary>
    ''' Same two-column shape, driven by field 38.
    ''' </summary>
    Private Sub Recenso(ByVal lineas As List(Of String), ByVal oHoja As Object)
        Dim Historico(lineas.Count, 1) As String
        Dim contador As Integer = 0
        'columnas:1
        Historico(0, 0) = "Bolo"
        Historico(0, 1) = "Fecha"
        Dim i As Integer
        For i = 0 To lineas.Count - 1
            Dim Linea As String = lineas(i)
            Dim elementos() As String = Linea.Split(";")
            If elementos(38) <> "" Then
                contador += 1
                Historico(contador, 0) = elementos(0)
                Historico(contador, 1) = elementos(38)
            End If
        Next
        If contador > 0 Then
            With oHoja.Range("A1:B" & contador + 1)
                .Value = Historico
            End With
            oHoja.Columns("A:B").Autofit()
        End If
        oHoja.Name = "Recenso"
    End Sub

    ''' <summary>
    ''' Same two-column shape, driven by field 39. The text is headed "Comentario" rather than
    ''' "Fecha".
    ''' </summary>
    Private Sub Lectura(ByVal lineas As List(Of String), ByVal oHoja As Object)
        Dim Historico(lineas.Count, 1) As String
        Dim contador As Integer = 0
        'columnas:1
        Historico(0, 0) = "Bolo"
        Historico(0, 1) = "Comentario"
        Dim i As Integer
        For i = 0 To lineas.Count - 1
            Dim Linea As String = lineas(i)
            Dim elementos() As String = Linea.Split(";")
            If elementos(39) <> "" Then
                contador += 1
                Historico(contador, 0) = elementos(0)
                Historico(contador, 1) = elementos(39)
            End If
        Next
        If contador > 0 Then
            With oHoja.Range("A1:B" & contador + 1)
                .Value = Historico
            End With
            oHoja.Columns("A:B").Autofit()
        End If
        oHoja.Name = "Lectura"
    End Sub

    ''' <summary>
    ''' Same two-column shape, driven by field 40.
    ''' </summary>
    Private Sub Esponja(ByVal lineas As List(Of String), ByVal oHoja As Object)
        Dim Historico(lineas.Count, 1) As String
        Dim contador As Integer = 0
        'columnas:1
        Historico(0, 0) = "Bolo"
        Historico(0, 1) = "Fecha"
        Dim i As Integer
        For i = 0 To lineas.Count - 1
            Dim Linea As String = lineas(i)
            Dim elementos() As String = Linea.Split(";")
            If elementos(40) <> "" Then
                contador += 1
                Historico(contador, 0) = elementos(0)
                Historico(contador, 1) = elementos(40)
            End If
        Next
        If contador > 0 Then
            With oHoja.Range("A1:B" & contador + 1)
                .Value = Historico
            End With
            oHoja.Columns("A:B").Autofit()
        End If
        oHoja.Name = "Esponja"
    End Sub

    ''' <summary>
    ''' Same two-column shape, driven by field 41.
    ''' </summary>
    Private Sub Implante(ByVal lineas As List(Of String), ByVal oHoja As Object)
        Dim Historico(lineas.Count, 1) As String
        Dim contador As Integer = 0
        'columnas:1
        Historico(0, 0) = "Bolo"
        Historico(0, 1) = "Fecha"
        Dim i As Integer
        For i = 0 To lineas.Count - 1
            Dim Linea As String = lineas(i)
            Dim elementos() As String = Linea.Split(";")
            If elementos(41) <> "" Then
                contador += 1
                Historico(contador, 0) = elementos(0)
                Historico(contador, 1) = elementos(41)
            End If
        Next
        If contador > 0 Then
            With oHoja.Range("A1:B" & contador + 1)
                .Value = Historico
            End With
            oHoja.Columns("A:B").Autofit()
        End If
        oHoja.Name = "Implantes"
    End Sub

    ''' <summary>
    ''' Same two-column shape, driven by field 42, the last field a main line must have.
    ''' </summary>
    Private Sub Otros(ByVal lineas As List(Of String), ByVal oHoja As Object)
        Dim Historico(lineas.Count, 1) As String
        Dim contador As Integer = 0
        'columnas:1
        Historico(0, 0) = "Bolo"
        Historico(0, 1) = "Fecha"
        Dim i As Integer
        For i = 0 To lineas.Count - 1
            Dim Linea As String = lineas(i)
            Dim elementos() As String = Linea.Split(";")
            If elementos(42) <> "" Then
                contador += 1
                Historico(contador, 0) = elementos(0)
                Historico(contador, 1) = elementos(42)
            End If
        Next
        If contador > 0 Then
            With oHoja.Range("A1:B" & contador + 1)
                .Value = Historico
            End With
            oHoja.Columns("A:B").Autofit()
        End If
        oHoja.Name = "Otros"
    End Sub

    ''' <summary>
    ''' Reads log lines, not main lines: id from field 0, reason and other from fields 3 and 4, and
    ''' the date from field 5, which decides inclusion.
    ''' </summary>
    Private Sub MuerteCorderos(ByVal lineas As List(Of String), ByVal oHoja As Object)
        Dim Historico(lineas.Count, 3) As String
        Dim contador As Integer = 0
        'columnas:3
        Historico(0, 0) = "Bolo"
        Historico(0, 1) = "Motivo"
        Historico(0, 2) = "Otro"
        Historico(0, 3) = "Fecha"
        Dim i As Integer
        For i = 0 To lineas.Count - 1
            Dim Linea As String = lineas(i)
            Dim elementos() As String = Linea.Split(";")
            If elementos(5) <> "" Then
                contador += 1
                Historico(contador, 0) = elementos(0)
                Historico(contador, 1) = elementos(3)
                Historico(contador, 2) = elementos(4)
                Historico(contador, 3) = elementos(5)
            End If
        Next
        If contador > 0 Then
            With oHoja.Range("A1:D" & contador + 1)
                .Value = Historico
            End With
            oHoja.Columns("A:D").Autofit()
        End If
        oHoja.Name = "Muertes corderos"
    End Sub

    ''' <summary>
    ''' Reads log lines: id from field 0, sex from field 2, and the sale date from field 6, which
    ''' decides inclusion. Fields 3 to 5 are skipped because they belong to deaths.
    ''' </summary>
    Private Sub VentaCorderos(ByVal lineas As List(Of String), ByVal oHoja As Object)
        Dim Historico(lineas.Count, 2) As String
        Dim contador As Integer = 0
        'columnas:2
        Historico(0, 0) = "Bolo"
        Historico(0, 1) = "Sexo"
        Historico(0, 2) = "Fecha"

        Dim i As Integer
        For i = 0 To lineas.Count - 1
            Dim Linea As String = lineas(i)
            Dim elementos() As String = Linea.Split(";")
            If elementos(6) <> "" Then
                contador += 1
                Historico(contador, 0) = elementos(0)
                Historico(contador, 1) = elementos(2)
                Historico(contador, 2) = elementos(6)
            End If
        Next
        If contador > 0 Then
            With oHoja.Range("A1:C" & contador + 1)
                .Value = Historico
            End With
            oHoja.Columns("A:C").Autofit()
        End If
        ' The last sheet written; after this GenerarLibro makes Excel visible.
        oHoja.Name = "Ventas corderos"
    End Sub

End Class

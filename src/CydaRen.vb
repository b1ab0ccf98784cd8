' Turns semicolon-separated text files into new, unsaved Excel workbooks that are left open for
' the user. Each public method reads the input file and keeps only the lines that pass a field
' check. It fills a two-dimensional string array whose row 0 holds fixed column headers and whose
' later rows hold the data, then pastes that array into the first sheet of a late-bound Excel
' instance. Both Partos methods also pair each kept line with lines from a companion log file,
' using BuscaCorderos keyed on the first field. Progress goes to padre.label1, and the outcome is
' stored in mensaje, which ToString returns after a run.
Imports LybraVb
Public Class CydaRen
    ''' <summary>
    ''' Supplied by the constructor and used by every conversion for its label1 progress text, so it
    ''' must not be Nothing.
    ''' </summary>
    Private padre As conversiones
    ''' <summary>
    ''' Result text of the most recent conversion, overwritten by each call; it stays Nothing until
    ''' the first call.
    ''' </summary>
    Private mensaje As String
    Public Sub New(ByVal _padre As conversiones)
        padre = _padre
    End Sub
    ''' <summary>
    ''' Returns False with an error message, without opening Excel, when no line passes the filter;
    ''' ReadAllLines throws if the input file is missing.
    ''' </summary>
    Public Function LibroLotes(ByVal origen As String) As Boolean
        Dim lineas() As String
        lineas = IO.File.ReadAllLines(origen)

        ' VB bounds are upper bounds, so a 120-line file gives rows 0..120 and columns 0..2; row 0
        ' is kept for headers and data starts at row 1 because R is incremented before writing.
        Dim SALIDA(lineas.Length(), 2) As String
        Dim R As Integer = 0
        Dim CAMPOS() As String

        For Each lin As String In lineas
            CAMPOS = lin.Split(";")
            ' Lines with an empty fourth field, or with fewer than five fields (CAMPOS(4) is read),
            ' a blank line included, are skipped.
            If CAMPOS.Length > 4 AndAlso CAMPOS(3) <> "" Then
                R += 1
                ' Every 50th accepted line, DoEvents lets the label repaint while the loop holds
                ' the UI thread.
                If R Mod 50 = 0 Then
                    padre.label1.Text = "Procesando línea " & CStr(R)
                    System.Windows.Forms.Application.DoEvents()
                End If

                ' For the line "a;b;c;d;e" this row becomes "b", "e".
                SALIDA(R, 0) = CAMPOS(1)
                SALIDA(R, 1) = CAMPOS(4)
            End If
        Next
        If R > 0 Then
            'ASIGNACION DE DESTINO
            SALIDA(0, 0) = "900070"
            SALIDA(0, 1) = "300003"


            'Exportar array a EXCEL
            padre.label1.Text = "Preparando libro de Excel"
            System.Windows.Forms.Application.DoEvents()
            ' CreateObject uses late binding, so it fails at run time if no Excel is registered on
            ' the machine.
            Dim objExcel As Object = CreateObject("Excel.Application")
            Dim libro As Object = objExcel.Workbooks.Add
            Dim hoja As Object = libro.Worksheets(1)
            ' The range spans every input line plus the header but only two columns, so Excel
            ' takes the array's first two columns; rows past R are Nothing and come out as blank
            ' cells.
            hoja.Range("A1:B" & CStr((lineas.Length + 1))).Value = SALIDA

            hoja.Columns("A:A").EntireColumn.AutoFit()
            ' The workbook stays open and unsaved for the user; the lines below only drop this
            ' code's references to it.
            objExcel.Visible = True

            hoja = Nothing
            libro = Nothing
            objExcel = Nothing
            mensaje = "Proceso finalizado con éxito." & vbCrLf & "Líneas procesadas: " & CStr(R)
            Return True
        Else
            mensaje = "Proceso finalizado con errores"
            Return False
        End If


    End Function
    ''' <summary>
    ''' Same filter as LibroLotes, but it writes three columns taken from input fields 1, 0 and 4.
    ''' </summary>
    Public Function LibroLotes_ALPRO(ByVal origen As String) As Boolean
        Dim lineas() As String
        lineas = IO.File.ReadAllLines(origen)

        Dim SALIDA(lineas.Length(), 3) As String
        Dim R As Integer = 0
        Dim CAMPOS() As String

        For Each lin As String In lineas
            CAMPOS = lin.Split(";")
            If CAMPOS.Length > 4 AndAlso CAMPOS(3) <> "" Then
                R += 1
                If R Mod 50 = 0 Then
                    padre.label1.Text = "Procesando línea " & CStr(R)
                    System.Windows.Forms.Application.DoEvents()
                End If

                SALIDA(R, 0) = CAMPOS(1)
                ' For the line "a;b;c;d;e" this row becomes "b", "a", "e".
                SALIDA(R, 1) = CAMPOS(0)
                SALIDA(R, 2) = CAMPOS(4)
            End If
        Next
        If R > 0 Then
            'ASIGNACION DE ORIGEN
            SALIDA(0, 0) = "303910"
            SALIDA(0, 1) = "303330"
            SALIDA(0, 2) = "300348"


            'Exportar array a EXCEL
            padre.label1.Text = "Preparando libro de Excel"
            System.Windows.Forms.Application.DoEvents()
            Dim objExcel As Object = CreateObject("Excel.Application")
            Dim libro As Object = objExcel.Workbooks.Add
            Dim hoja As Object = libro.Worksheets(1)
            hoja.Range("A1:C" & CStr((lineas.Length + 1))).Value = SALIDA

            hoja.Columns("A:A").EntireColumn.AutoFit()
            objExcel.Visible = True

            hoja = Nothing
            libro = Nothing
            objExcel = Nothing

            mensaje = "Proceso finalizado con éxito." & vbCrLf & "Líneas procesadas: " & CStr(R)
            Return True
        Else
            mensaje = "Proceso finalizado con errores"
            Return False
        End If


    End Function
    ''' <summary>
    ''' VB treats a Nothing string as equal to "", so before any conversion this returns the default
    ''' type name.
    ''' </summary>
    Public Overrides Function ToString() As String
        If mensaje = "" Then
            Return MyBase.ToString
        Else
            Return mensaje
        End If
    End Function
    ''' <summary>
    ''' Each input line whose third field is filled is matched to log lines by its first field;
    ''' every matching log line adds one output row, built only from the input line's fields.
    ''' </summary>
    Public Function PartosDelpro(ByVal origen As String) As Boolean
        Dim lineas() As String
        lineas = IO.File.ReadAllLines(origen)
        ' The array gets one row per log line, plus the header row. The log path is the input path
        ' with ".txt" replaced by " log.txt", so "partos.txt" reads "partos log.txt".
        ' Unlike BuscaCorderos, this read throws if the log is missing.
        Dim SALIDA(IO.File.ReadAllLines(RutaDelLog(origen)).Length(), 7) As String


        Dim R As Integer = 0
        Dim CAMPOS(), aux() As String

        For Each lin As String In lineas
            CAMPOS = lin.Split(";")

            ' R counts output rows, not input lines, and is tested before the filter, so the label
            ' updates on the first line (R = 0) and again for each line read while R stays on a
            ' multiple of 50.
            If R Mod 50 = 0 Then
                padre.label1.Text = "Procesando línea " & CStr(R)
                System.Windows.Forms.Application.DoEvents()
            End If
            If CAMPOS.Length > 2 AndAlso CAMPOS(2) <> "" Then
                aux = BuscaCorderos(origen, CAMPOS(0))
                If aux IsNot Nothing Then
                    For Each li As String In aux
                        Dim trozos() As String = li.Split(";")
                        R += 1
                        ' CAMPOS(2) is converted to a Date using the current culture, so text that
                        ' does not parse throws here; the three values are that date minus 150
                        ' days, minus 90 days and unchanged, each as an eight-digit yyyyMMdd
                        ' string.
                        Dim momento As String = DateAdd("d", -150, CAMPOS(2)).ToString("yyyyMMdd")
                        Dim momento2 As String = DateAdd("d", -90, CAMPOS(2)).ToString("yyyyMMdd")
                        Dim momento3 As String = DateAdd("d", 0, CAMPOS(2)).ToString("yyyyMMdd")
                        ' The row layout is: input field 1, date−150, "1", date−90 twice, "1", the
                        ' date itself, "2".
                        SALIDA(R, 0) = CAMPOS(1)
                        SALIDA(R, 1) = momento
                        SALIDA(R, 2) = "1"
                        SALIDA(R, 3) = momento2
                        SALIDA(R, 4) = momento2
                        SALIDA(R, 5) = "1"
                        SALIDA(R, 6) = momento3
                        SALIDA(R, 7) = "2"
                    Next
                End If
            End If
        Next
        If R > 0 Then
            'ASIGNACION DE DESTINO

            SALIDA(0, 0) = "900070"
            SALIDA(0, 1) = "300357"
            SALIDA(0, 2) = "303911"
            SALIDA(0, 3) = "351141"
            SALIDA(0, 4) = "300194"
            SALIDA(0, 5) = "304064"
            SALIDA(0, 6) = "300035"
            SALIDA(0, 7) = "300003"

            'Exportar array a EXCEL
            padre.label1.Text = "Preparando libro de Excel"
            System.Windows.Forms.Application.DoEvents()
            Dim objExcel As Object = CreateObject("Excel.Application")
            Dim libro As Object = objExcel.Workbooks.Add
            Dim hoja As Object = libro.Worksheets(1)
            ' Unlike the LibroLotes methods, the range is exactly the header plus R data rows.
            hoja.Range("A1:H" & CStr(R + 1)).Value = SALIDA

            hoja.Columns("A:A").EntireColumn.AutoFit()
            hoja.Columns("B:B").EntireColumn.AutoFit()
            hoja.Columns("C:C").EntireColumn.AutoFit()
            hoja.Columns("D:D").EntireColumn.AutoFit()
            hoja.Columns("E:E").EntireColumn.AutoFit()
            hoja.Columns("F:F").EntireColumn.AutoFit()
            hoja.Columns("G:G").EntireColumn.AutoFit()
            hoja.Columns("H:H").EntireColumn.AutoFit()

            objExcel.Visible = True

            hoja = Nothing
            libro = Nothing
            objExcel = Nothing

            mensaje = "Proceso finalizado con éxito." & vbCrLf & "Líneas procesadas: " & CStr(R)
            Return True
        Else
            mensaje = "Proceso finalizado con errores"
            Return False
        End If


    End Function
    ''' <summary>
    ''' Builds one row per matching log line from input fields 1 and 2 plus log fields 0–4; a log
    ''' line with fewer than five fields throws in the loop.
    ''' </summary>
    Public Function Partos(ByVal origen As String) As Boolean
        Dim lineas() As String
        lineas = IO.File.ReadAllLines(origen)
        Dim SALIDA(IO.File.ReadAllLines(RutaDelLog(origen)).Length(), 6) As String


        Dim R As Integer = 0
        Dim CAMPOS(), aux() As String

        For Each lin As String In lineas
            CAMPOS = lin.Split(";")

            If R Mod 50 = 0 Then
                padre.label1.Text = "Procesando línea " & CStr(R)
                System.Windows.Forms.Application.DoEvents()
            End If
            If CAMPOS.Length > 2 AndAlso CAMPOS(2) <> "" Then
                aux = BuscaCorderos(origen, CAMPOS(0))
                If aux IsNot Nothing Then
                    For Each li As String In aux
                        Dim trozos() As String = li.Split(";")
                        R += 1
                        SALIDA(R, 0) = CAMPOS(1)
                        ' trozos(0) is the match key, so it always equals CAMPOS(0); for input
                        ' "m;k;d" and log line "m;x;y;z;w" the row is k, m, d, x, y, z, w.
                        SALIDA(R, 1) = trozos(0)
                        SALIDA(R, 2) = CAMPOS(2)
                        SALIDA(R, 3) = trozos(1)
                        SALIDA(R, 4) = trozos(2)
                        SALIDA(R, 5) = trozos(3)
                        SALIDA(R, 6) = trozos(4)
                    Next
                End If
            End If
        Next
        If R > 0 Then
            'ASIGNACION DE ORIGEN
            SALIDA(0, 0) = "303910"
            SALIDA(0, 1) = "303330"
            SALIDA(0, 2) = "300035"
            SALIDA(0, 3) = "TIPO NACIMIENTO"
            SALIDA(0, 4) = "CROTAL"
            SALIDA(0, 5) = "SEXO"
            SALIDA(0, 6) = "REPOSICIÓN"

            'Exportar array a EXCEL
            padre.label1.Text = "Preparando libro de Excel"
            System.Windows.Forms.Application.DoEvents()
            Dim objExcel As Object = CreateObject("Excel.Application")
            Dim libro As Object = objExcel.Workbooks.Add
            Dim hoja As Object = libro.Worksheets(1)
            hoja.Range("A1:G" & CStr(R + 1)).Value = SALIDA
            hoja.Columns("A:A").EntireColumn.AutoFit()
            hoja.Columns("B:B").EntireColumn.AutoFit()
            hoja.Columns("C:C").EntireColumn.AutoFit()
            hoja.Columns("D:D").EntireColumn.AutoFit()
            hoja.Columns("E:E").EntireColumn.AutoFit()
            hoja.Columns("F:F").EntireColumn.AutoFit()
            hoja.Columns("G:G").EntireColumn.AutoFit()

            objExcel.Visible = True

            hoja = Nothing
            libro = Nothing
            objExcel = Nothing

            mensaje = "Proceso finalizado con éxito." & vbCrLf & "Líneas procesadas: " & CStr(R)
            Return True
        Else
            mensaje = "Proceso finalizado con errores"
            Return False
        End If


    End Function
    ''' <summary>
    ''' Returns every log line whose first field equals madre, in file order, or Nothing when the
    ''' log is absent or nothing matches.
    ''' </summary>
    Private Function BuscaCorderos(ByVal archivo As String, ByVal madre As String) As String()
        Dim SALIDA(0) As String
        Dim enc As Boolean = False, C As Integer = 0
        If IO.File.Exists(RutaDelLog(archivo)) Then


            For Each li As String In IO.File.ReadAllLines(RutaDelLog(archivo))

                ' Splitting a blank line yields one empty field, so an empty madre matches the
                ' blank lines of the log.
                If li.Split(";")(0) = madre Then
                    enc = True
                    ' The first match fills the initial single slot (C = 0); each later match
                    ' grows the array by one and keeps the earlier entries.
                    ReDim Preserve SALIDA(C)
                    SALIDA(C) = li
                    C += 1
                End If
            Next
            ' Nothing rather than an empty array lets callers skip the input line with an IsNot
            ' Nothing check.
            If enc Then
                Return SALIDA
            Else
                Return Nothing
            End If
        Else
            Return Nothing
        End If
    End Function
End Class

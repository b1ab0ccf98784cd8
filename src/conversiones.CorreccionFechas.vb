' Repairs semicolon-delimited source files in place after a conversion reports bad data, then
' reruns the matching conversion. Each repair reads origen (or, for correccionFechasArgn, possibly
' its log file) one line at a time and splits it on ";". Fields that match a stored bad value
' (_FechaIde/_FechaNac, the line number lineaErrorTubo, or UsuarioErrorAries) are replaced with
' values from the form's controls, and the result goes to a hidden sibling file. That sibling then
' replaces the original through File.Delete followed by Rename. In every repair except
' correccionFechasArgn, a failure closes both streams, deletes the temporary file and rethrows,
' which leaves the original untouched. Two unrelated routines are also here: one writes values
' into an Excel workbook, and one rewrites a file into a pipe-delimited "[|...|]" format.
Imports System.io
Imports System
Imports System.Windows.Forms
Imports System.Drawing
Imports System.Collections
Imports System.Math
Imports Lybra.Forms.Controls

Partial Public Class conversiones
    Inherits System.Windows.Forms.Form

#Region "Tuberculosis"
#Region "Código obsoleto"


#End Region
    Public Sub correccionFechasArgn()
        'Cuando el problema es que la fecha de Identificación es mayor que la fecha de extracción
        'Este método corrige las citadas fechas y se vuelve a generar el archivo ECC9976
        Dim ficheroOrigen As String
        ' A tipoError ending in "3" means the data is in the file returned by RutaDelLog(origen).
        ' The same ending later picks ConversionAragonLOG instead of ConversionAragon for the
        ' restart.
        If tipoError.EndsWith("3") Then
            ficheroOrigen = RutaDelLog(origen)
        Else
            ficheroOrigen = origen
        End If
        Dim lector As New StreamReader(ficheroOrigen)
        ' The output goes to a sibling file named with a trailing "_". It stays hidden while it is
        ' written and replaces the source only after the whole source has been read.
        Dim escritor As New StreamWriter(ficheroOrigen & "_")
        Dim defecto As New FileInfo(ficheroOrigen & "_")
        defecto.Attributes = FileAttributes.Hidden
        Dim linea As String
        Dim contador As Integer = 0
        Dim i As Integer = 0
        Dim vector As New ArrayList
        vector.Clear()
        Dim y As Integer = 0

        ' Any exception on a line is swallowed, and that line is left out of the output. For
        ' example, a line with fewer than ten fields fails when it reaches vector(9).
        While Not lector.EndOfStream
            vector.Clear()
            Try
                y = 0
                linea = lector.ReadLine
                Dim caracter() As Char = linea.ToCharArray

                'Guardo los campos separados por ";"
                For i = 0 To linea.Length
                    ' Only text followed by ";" becomes a field, so "a;b;c" gives {"a","b"} and
                    ' the trailing "c" is not collected. The last index, i = linea.Length, has no
                    ' character, and the empty Catch lets the loop end there.
                    Try
                        Dim car As String = caracter(i)
                        If car = ";" Then
                            vector.Add(linea.Substring(y, (i - y)))
                            y = i + 1
                        End If
                    Catch ex As Exception

                    End Try
                Next
                Dim posicion1, posicion2 As Integer
                If tipoError.Contains("and") Then
                    posicion1 = 2
                    posicion2 = 9
                End If
                ' A line with no ";" produces no fields and is not written at all.
                If vector.Count > 0 Then
                    Dim cadena As String = ""
                    Dim j As Integer
                    ' And does not short-circuit, so both fields are read. Only a line whose
                    ' fields 2 and 9 both equal the stored bad values is rebuilt, using
                    ' NuevaFechaID and NuevaFechaNac; every other line is copied exactly as read.
                    If vector(2).ToString = _FechaIde And vector(9).ToString = _FechaNac Then
                        ' Each collected field is written followed by ";", so in a corrected line
                        ' any text after the original's last ";" does not survive.
                        For j = 0 To vector.Count - 1
                            If j = 2 Then
                                cadena = cadena & NuevaFechaID & ";"
                            ElseIf j = 9 Then
                                cadena = cadena & NuevaFechaNac & ";"
                            Else
                                cadena = cadena & vector(j).ToString & ";"
                            End If
                        Next
                    Else
                        cadena = linea
                    End If
                    escritor.WriteLine(cadena)
                End If
            Catch ex As Exception
            End Try
        End While

        lector.Close()
        escritor.Close()

        ' The original must be deleted first, because Rename cannot overwrite an existing file.
        ' The hidden flag is cleared on the "_" file before it takes the original name.
        File.Delete(ficheroOrigen)
        defecto.Attributes = FileAttributes.Normal
        Rename(ficheroOrigen & "_", ficheroOrigen)

        escribe_mensaje("Se ha corregido el archivo. Se va a reiniciar el proceso...", Color.Blue)
        ' tipoError is cleared before each rerun, so the restarted conversion does not start from
        ' the error state that led here.
        If tipoError.EndsWith("3") Then
            tipoError = ""
            ConversionAragonLOG(False)
        Else
            tipoError = ""
            ConversionAragon()
        End If

    End Sub
    Private Sub CorreccionFechasAries()
        'Cuando el problema es que la fecha de Identificación es mayor que la fecha de extracción
        'Este método corrige las citadas fechas y se vuelve a generar el archivo ECC9976
        Dim lector As New StreamReader(origen)
        ' The temporary file is origen + ".tmp", and it stays hidden until it replaces origen.
        Dim escritor As New StreamWriter(origen + ".tmp")
        Dim defecto As New FileInfo(origen + ".tmp")
        defecto.Attributes = FileAttributes.Hidden
        Try
        While Not lector.EndOfStream
            Dim vector() As String = lector.ReadLine.Split(";")
            ' And evaluates vector(9) even when vector(2) differs. Any line with fewer than ten
            ' fields therefore raises an exception, which aborts the whole repair through the
            ' Catch below.
            If vector(2) = _FechaIde And vector(9) = _FechaNac Then
                ' Value is a Date, and assigning it to a String element converts it implicitly
                ' using the current culture's date format.
                vector(2) = dtpIde.Value
                vector(9) = dtpNac.Value
            End If
            Dim cadena As String = ""
            Dim i As Integer
            ' Stopping at Length - 2 drops the last split element, which is the empty piece after
            ' a trailing ";". For example, "a;b;c;" splits into {"a","b","c",""} and is rebuilt as
            ' "a;b;c;". A line without a trailing ";" loses the text after its last ";".
            For i = 0 To vector.Length - 2
                cadena = cadena & vector(i) & ";"
            Next
            escritor.WriteLine(cadena)
        End While
        Catch
            ' Both streams are closed first so the temporary file can be deleted. The exception
            ' then reaches the caller with origen unchanged.
            escritor.Close()
            lector.Close()
            File.Delete(origen + ".tmp")
            Throw
        End Try

        escritor.Close()
        lector.Close()

        ' This is the same delete-then-rename swap. A new FileInfo is made for the renamed path so
        ' that the hidden flag copied from the temporary file can be cleared.
        File.Delete(origen)
        Rename(origen + ".tmp", origen)
        defecto = New FileInfo(origen)
        defecto.Attributes = FileAttributes.Normal

        escribe_mensaje("Fichero corregido." & vbCr & "Se va a iniciar de nuevo el proceso...", Color.Blue)
        tipoError = ""
        galnetia()
    End Sub
    Private Sub CorreccionFechasCLM()
        'Cuando el problema es que la fecha de Identificación es mayor que la fecha de extracción
        'Este método corrige las citadas fechas y se vuelve a generar el archivo ECC9976
        Dim lector As New StreamReader(origen)
        Dim escritor As New StreamWriter(origen + ".tmp")
        Dim defecto As New FileInfo(origen + ".tmp")
        defecto.Attributes = FileAttributes.Hidden
        Dim colFechaIde, colFechaNac As Integer
        ' The column pair depends on the tipoError suffix. "CLM" gives identification 9 and birth
        ' 8, while "CLM2" and "CEBADERO" give 8 and 7. "CLM2" does not end in "CLM", so the first
        ' test cannot catch it. If no suffix matches, both indices stay 0.
        If tipoError.ToUpper.EndsWith("CLM") Then
            colFechaIde = 9
            colFechaNac = 8
        ElseIf tipoError.ToUpper.EndsWith("CLM2") Then
            colFechaIde = 8
            colFechaNac = 7
        ElseIf tipoError.ToUpper.EndsWith("CEBADERO") Then
            colFechaIde = 8
            colFechaNac = 7
        End If
        Try
        While Not lector.EndOfStream
            Dim cadena As String = ""
            cadena = lector.ReadLine
            Dim vector() As String = cadena.Split(";")
            ' Rows whose column colFechaIde is empty are written back exactly as read, without being
            ' rebuilt.
            If Not vector(colFechaIde) = "" Then
                ' The line is rebuilt only when both date columns equal the stored bad values.
                ' Because And does not short-circuit, a line that has colFechaIde but lacks
                ' colFechaNac aborts the repair.
                If vector(colFechaIde) = _FechaIde And vector(colFechaNac) = _FechaNac Then
                    'Puede que la clave al sacrificio sea igual a la fecha de ide 25-06-2010 y la de nacimiento sea 20/12/2009
                    vector(colFechaIde) = dtpIde.Value
                    vector(colFechaNac) = dtpNac.Value
                End If
                cadena = ""
                For i As Integer = 0 To vector.Length - 2
                    cadena = cadena & vector(i) & ";"
                Next
            End If
            escritor.WriteLine(cadena)
        End While
        Catch
            escritor.Close()
            lector.Close()
            File.Delete(origen + ".tmp")
            Throw
        End Try

        escritor.Close()
        lector.Close()

        File.Delete(origen)
        Rename(origen + ".tmp", origen)
        defecto = New FileInfo(origen)
        defecto.Attributes = FileAttributes.Normal

        escribe_mensaje("Fichero corregido." & vbCr & "Se va a iniciar de nuevo el proceso...", Color.Blue)
        ' The same suffix that chose the columns also chooses which conversion restarts.
        If tipoError.ToUpper.EndsWith("CLM2") Then
            tipoError = ""
            CastillaLaMancha2()
        ElseIf tipoError.ToUpper.EndsWith("CEBADERO") Then
            tipoError = ""
            Cebadero_CLM()
        Else
            tipoError = ""
            CastillaLaMancha()
        End If

    End Sub
    Private Sub CorreccionFechasExtremadura()
        'Cuando el problema es que la fecha de Identificación es mayor que la fecha de extracción
        'Este método corrige las citadas fechas y se vuelve a generar el archivo ECC9976
        Dim lector As New StreamReader(origen)
        Dim escritor As New StreamWriter(origen + ".tmp")
        Dim defecto As New FileInfo(origen + ".tmp")
        defecto.Attributes = FileAttributes.Hidden
        Try
        While Not lector.EndOfStream
            Dim cadena As String = ""
            cadena = lector.ReadLine
            Dim vector() As String = cadena.Split(";")
            ' Here the identification date is column 7 and the birth date column 6. Every line
            ' needs at least eight fields, or the Catch below aborts the whole repair.
            If vector(7) = _FechaIde And vector(6) = _FechaNac Then
                'Puede que la clave al sacrificio sea igual a la fecha de ide 25-06-2010 y la de nacimiento sea 20/12/2009
                vector(7) = dtpIde.Value
                vector(6) = dtpNac.Value
            End If
            cadena = ""
            For i As Integer = 0 To vector.Length - 2
                cadena = cadena & vector(i) & ";"
            Next
            escritor.WriteLine(cadena)
        End While
        Catch
            escritor.Close()
            lector.Close()
            File.Delete(origen + ".tmp")
            Throw
        End Try

        escritor.Close()
        lector.Close()

        File.Delete(origen)
        Rename(origen + ".tmp", origen)
        defecto = New FileInfo(origen)
        defecto.Attributes = FileAttributes.Normal

        escribe_mensaje("Fichero corregido." & vbCr & "Se va a iniciar de nuevo el proceso...", Color.Blue)
        ' A tipoError ending in "CEBADERO" reruns Extremadura_Cebadero; any other value reruns
        ' Extremadura.
        If tipoError.ToUpper.EndsWith("CEBADERO") Then
            tipoError = ""
            Extremadura_Cebadero()
        Else
            tipoError = ""
            Extremadura()
        End If

    End Sub
    Private Sub CorreccionFechasAND()
        'Cuando el problema es que la fecha de Identificación es mayor que la fecha de extracción
        'Este método corrige las citadas fechas y se vuelve a generar el archivo ECC9976
        Dim lector As New StreamReader(origen)
        Dim escritor As New StreamWriter(origen + ".tmp")
        Dim defecto As New FileInfo(origen + ".tmp")
        defecto.Attributes = FileAttributes.Hidden
        Try
        While Not lector.EndOfStream
            Dim vector() As String = lector.ReadLine.Split(";")
            ' This uses the same columns as CorreccionFechasAries (2 and 9), so each line needs at
            ' least ten fields.
            If vector(2) = _FechaIde And vector(9) = _FechaNac Then
                vector(2) = dtpIde.Value
                vector(9) = dtpNac.Value
            End If
            Dim cadena As String = ""
            For i As Integer = 0 To vector.Length - 2
                cadena = cadena & vector(i) & ";"
            Next
            escritor.WriteLine(cadena)
        End While
        Catch
            escritor.Close()
            lector.Close()
            File.Delete(origen + ".tmp")
            Throw
        End Try

        escritor.Close()
        lector.Close()

        File.Delete(origen)
        Rename(origen + ".tmp", origen)
        defecto = New FileInfo(origen)
        defecto.Attributes = FileAttributes.Normal

        escribe_mensaje("Fichero corregido." & vbCr & "Se va a iniciar de nuevo el proceso...", Color.Blue)
        tipoError = ""
        galnetia()
    End Sub
    Private Sub CorreccionFechasValencia()
        'Cuando el problema es que la fecha de Identificación es mayor que la fecha de extracción
        'Este método corrige las citadas fechas y se vuelve a generar el archivo ECC9976
        Dim lector As New StreamReader(origen)
        Dim escritor As New StreamWriter(origen + ".tmp")
        Dim defecto As New FileInfo(origen + ".tmp")
        defecto.Attributes = FileAttributes.Hidden
        Try
        While Not lector.EndOfStream
            Dim vector() As String = lector.ReadLine.Split(";")
            ' In this layout the identification date is column 6 and the birth date column 4, so
            ' each line needs at least seven fields.
            If vector(6) = _FechaIde And vector(4) = _FechaNac Then
                vector(6) = dtpIde.Value
                vector(4) = dtpNac.Value
            End If
            Dim cadena As String = ""
            For i As Integer = 0 To vector.Length - 2
                cadena = cadena & vector(i) & ";"
            Next
            escritor.WriteLine(cadena)
        End While
        Catch
            escritor.Close()
            lector.Close()
            File.Delete(origen + ".tmp")
            Throw
        End Try

        escritor.Close()
        lector.Close()

        File.Delete(origen)
        Rename(origen + ".tmp", origen)
        defecto = New FileInfo(origen)
        defecto.Attributes = FileAttributes.Normal

        escribe_mensaje("Fichero corregido." & vbCr & "Se va a iniciar de nuevo el proceso...", Color.Blue)
        tipoError = ""
        RIIAOC()
    End Sub

    Private Sub CorreccionFechasCanarias()
        'Cuando el problema es que la fecha de Identificación es mayor que la fecha de extracción
        'Este método corrige las citadas fechas y se vuelve a generar el archivo ECC9976
        Dim lector As New StreamReader(origen)
        Dim escritor As New StreamWriter(origen + ".tmp")
        Dim defecto As New FileInfo(origen + ".tmp")
        defecto.Attributes = FileAttributes.Hidden
        Try
        While Not lector.EndOfStream
            Dim vector() As String = lector.ReadLine.Split(";")
            ' In this layout the identification date is column 8 and the birth date column 7, so
            ' each line needs at least nine fields.
            If vector(8) = _FechaIde And vector(7) = _FechaNac Then
                vector(8) = dtpIde.Value
                vector(7) = dtpNac.Value
            End If
            Dim cadena As String = ""
            For i As Integer = 0 To vector.Length - 2
                cadena = cadena & vector(i) & ";"
            Next
            escritor.WriteLine(cadena)
        End While
        Catch
            escritor.Close()
            lector.Close()
            File.Delete(origen + ".tmp")
            Throw
        End Try

        escritor.Close()
        lector.Close()

        File.Delete(origen)
        Rename(origen + ".tmp", origen)
        defecto = New FileInfo(origen)
        defecto.Attributes = FileAttributes.Normal

        escribe_mensaje("Fichero corregido." & vbCr & "Se va a iniciar de nuevo el proceso...", Color.Blue)
        tipoError = ""
        IslasCanarias()
    End Sub
    Private Sub CorreccionFechasAriesAND()
        'Cuando el problema es que la fecha de Identificación es mayor que la fecha de extracción
        'Este método corrige las citadas fechas y se vuelve a generar el archivo ECC9976
        Dim lector As New StreamReader(origen)
        Dim escritor As New StreamWriter(origen + ".tmp")
        Dim defecto As New FileInfo(origen + ".tmp")
        defecto.Attributes = FileAttributes.Hidden
        Try
        While Not lector.EndOfStream
            Dim vector() As String = lector.ReadLine.Split(";")
            ' This uses columns 2 and 9 like the other Aries repair, but the rerun goes through
            ' ariesTubo instead of galnetia.
            If vector(2) = _FechaIde And vector(9) = _FechaNac Then
                vector(2) = dtpIde.Value
                vector(9) = dtpNac.Value
            End If
            Dim cadena As String = ""
            For i As Integer = 0 To vector.Length - 2
                cadena = cadena & vector(i) & ";"
            Next
            escritor.WriteLine(cadena)
        End While
        Catch
            escritor.Close()
            lector.Close()
            File.Delete(origen + ".tmp")
            Throw
        End Try

        escritor.Close()
        lector.Close()

        File.Delete(origen)
        Rename(origen + ".tmp", origen)
        defecto = New FileInfo(origen)
        defecto.Attributes = FileAttributes.Normal

        escribe_mensaje("Fichero corregido." & vbCr & "Se va a iniciar de nuevo el proceso...", Color.Blue)
        tipoError = ""
        ariesTubo()
    End Sub
#End Region
#Region "Hipica"
    ''' <summary>
    ''' For each line of origen, this finds the row of the chosen workbook's first sheet whose
    ''' column B text equals field 1, and writes field 0 into column C of that row.
    ''' </summary>
    Private Sub conversionHipica()
        Dim objExcel, o_book, o_sheets
        Dim contador As Integer = 0
        ' Opening and immediately closing origen makes a missing or unreadable source fail before
        ' any dialog or Excel instance appears.
        Dim lector As New StreamReader(origen)
        lector.Close()
        DlgAbrirFichero.FileName = ""
        DlgAbrirFichero.Multiselect = False
        DlgAbrirFichero.Filter = "Libro de Excel|*.xls"
        If DlgAbrirFichero.ShowDialog Then
            Dim [lib] As String = DlgAbrirFichero.FileName
            If Not [lib].Trim = "" Then
                Try
                    ' Excel is driven through late-bound COM via CreateObject, so these variables
                    ' are untyped Objects. If opening fails, Excel is quit and the method returns
                    ' without touching origen.
                    objExcel = CreateObject("Excel.Application")
                    o_book = objExcel.Workbooks.Open([lib])
                    o_sheets = o_book.Worksheets(1)
                Catch
                    If objExcel IsNot Nothing Then objExcel.Quit()
                    escribe_mensaje("Error al leer el fichero", System.Drawing.Color.Red)
                    objExcel = Nothing
                    o_book = Nothing
                    o_sheets = Nothing
                    Exit Sub
                End Try
                Dim lector2 As New StreamReader(origen)
                Dim i As Integer = 1
                Dim j As String = "B"
                While Not lector2.EndOfStream
                    contador = contador + 1
                    Dim vector() As String = lector2.ReadLine.Split(";")
                    Try
                        ' Each line restarts the scan at row 1. If no cell in column B matches,
                        ' the scan ends only when Excel raises an error; the empty Catch then
                        ' moves on to the next line and leaves the sheet unchanged.
                        i = 1
                        While i > 0
                            If o_sheets.Cells(i, j).text = vector(1) Then
                                ' The leading apostrophe makes Excel store the value as text, so
                                ' leading zeros are kept.
                                o_sheets.Cells(i, "C") = "'" & vector(0)
                                Exit While
                            End If
                            i += 1
                        End While
                    Catch
                    End Try
                    ' Every tenth line, the label shows progress and DoEvents lets the form
                    ' repaint during the long loop.
                    If contador Mod 10 = 0 Then
                        label1.Text = "Procesando línea: " & contador
                        Application.DoEvents()
                    End If
                End While
                lector2.Close()
                ' Save writes the changes back to the chosen workbook before the book and Excel
                ' are closed.
                o_book.Save()
                o_book.Close()
                objExcel.Quit()
                escribe_mensaje("El fichero se ha actualizado correctamente", Color.Blue)
            End If
        End If
    End Sub
#End Region
    ''' <summary>
    ''' The Dorrator class receives this form and origen. With no Return statement, the function
    ''' yields False.
    ''' </summary>
    Private Function Dorrator() As Boolean
        Dim reformatoDorrator As New Dorrator(Me)
        reformatoDorrator.CrearFicheros(origen)
    End Function
#Region "Ascc - MUrcia - Granada"
    Private Function AscMurGra() As String
        Dim lector As New StreamReader(origen)
        ' The output path is origen with every ".txt" replaced by "_AMG.txt", and the source file
        ' itself is never modified.
        Dim de As New StreamWriter(origen.Replace(".txt", "_AMG.txt"))
        Dim contador As Integer = 0
        Try
        While Not lector.EndOfStream
            Dim vector() As String = lector.ReadLine.Split(";")
            ' Each line is wrapped as "[|...|]" with "|" separators. For example,
            ' "X123;b;c;d;10:30;" becomes "[|A123|b|c|d|1030|]", because the first field's first
            ' character becomes "A" and the colons are removed from field 4.
            Dim cadena As String = "[|"
            For i As Integer = 0 To vector.Length - 2
                Dim cad As String = vector(i)
                If i = 0 Then
                    ' An empty first field makes Substring(1) throw. The Catch then closes both
                    ' streams and rethrows, and the partly written output file is left in place.
                    cad = "A" & vector(i).Substring(1)
                End If
                If i = 4 Then
                    cad = cad.Replace(":", "")
                End If
                cadena = cadena & cad & "|"
            Next
            cadena = cadena & "]"
            de.WriteLine(cadena)
            contador += 1
            ' The label is refreshed every 50 lines, but there is no DoEvents here.
            If contador Mod 50 = 0 Then
                label1.Text = "Procesadas: " & contador & " líneas."
            End If
        End While
        Catch
            de.Close()
            lector.Close()
            Throw
        End Try

        de.Close()
        lector.Close()

        escribe_mensaje("Proceso finalizado. Se han procesado " & contador & " líneas", Color.Blue)
        ' Process.Start opens the finished output with whatever program is associated with its
        ' extension.
        Process.Start(origen.Replace(".txt", "_AMG.txt"))

        Return ""
    End Function
#End Region
    Private Sub CorreccionTuboAragon()
        ' The correction inputs are removed from both the form and GradientPanelXP1, and the form
        ' is narrowed, before the file is processed. txtDNI and txtNumTubo are still read inside
        ' the loop after their removal.
        Me.Controls.Remove(txtDNI)
        Me.Controls.Remove(Etiqueta)
        Me.Controls.Remove(aceptar)
        Me.Controls.Remove(txtNumTubo)
        Me.GradientPanelXP1.Controls.Remove(txtNumTubo)
        Me.GradientPanelXP1.Controls.Remove(txtDNI)
        Me.GradientPanelXP1.Controls.Remove(Etiqueta)
        Me.GradientPanelXP1.Controls.Remove(aceptar)
        Me.Width = 226
        Me.Update()
        Dim lector As New StreamReader(origen)
        Dim escritor As New StreamWriter(origen + ".tmp")
        Dim fichero As New FileInfo(origen + ".tmp")
        fichero.Attributes = FileAttributes.Hidden
        Dim DNI, numTubo As String
        Dim i As Integer = 0
        Dim lineaOriginal As String = ""
        Try
        While Not lector.EndOfStream
            lineaOriginal = ""
            Dim vector() As String = lector.ReadLine.Split(";")
            DNI = vector(7)
            numTubo = vector(8)
            i = i + 1
            ' i counts lines from 1, so lineaErrorTubo is a 1-based line number. For example, with
            ' lineaErrorTubo = 3, only the third line gets txtDNI in field 7 and txtNumTubo in
            ' field 8. Fields 7 and 8 are read on every line, so each line needs at least nine
            ' fields.
            If i = lineaErrorTubo Then
                vector(7) = txtDNI.Text
                vector(8) = txtNumTubo.Text
            End If
            For j As Integer = 0 To vector.Length - 2
                lineaOriginal = lineaOriginal & vector(j) & ";"
            Next
            escritor.WriteLine(lineaOriginal)
        End While
        Catch
            lector.Close()
            escritor.Close()
            File.Delete(origen + ".tmp")
            Throw
        End Try
        lector.Close()
        escritor.Close()
        ' The hidden flag is cleared on the temporary file while it still has its ".tmp" name,
        ' after the original has been deleted.
        File.Delete(origen)
        fichero.Attributes = FileAttributes.Normal
        Rename(origen & ".tmp", origen)
        escribe_mensaje("El archivo se ha corregido. Por favor, inicie el proceso de nuevo.", Color.Blue)
        ' tipoError is not cleared in this method, so its "3" suffix still selects the log-based
        ' Aragon conversion.
        If tipoError.EndsWith("3") Then
            ConversionAragonLOG(False)
        Else
            ConversionAragon()
        End If
    End Sub


    Private Sub CorreccionTuboAries()
        Me.Controls.Remove(txtDNI)
        Me.Controls.Remove(Etiqueta)
        Me.Controls.Remove(aceptar)
        Me.Controls.Remove(txtNumTubo)
        Me.GradientPanelXP1.Controls.Remove(txtNumTubo)
        Me.GradientPanelXP1.Controls.Remove(txtDNI)
        Me.GradientPanelXP1.Controls.Remove(Etiqueta)
        Me.GradientPanelXP1.Controls.Remove(aceptar)
        Me.Width = 226
        Me.Update()
        Dim lector As New StreamReader(origen)
        Dim escritor As New StreamWriter(origen + ".tmp")
        Dim fichero As New FileInfo(origen + ".tmp")
        fichero.Attributes = FileAttributes.Hidden
        Dim DNI, numTubo As String
        Dim i As Integer = 0
        Dim lineaOriginal As String = ""
        Try
        While Not lector.EndOfStream
            lineaOriginal = ""
            Dim vector() As String = lector.ReadLine.Split(";")
            DNI = vector(7)
            numTubo = vector(8)
            i = i + 1
            ' This applies the same 1-based line rule as CorreccionTuboAragon to fields 7 and 8.
            If i = lineaErrorTubo Then
                vector(7) = txtDNI.Text
                vector(8) = txtNumTubo.Text
            End If
            For j As Integer = 0 To vector.Length - 2
                lineaOriginal = lineaOriginal & vector(j) & ";"
            Next
            escritor.WriteLine(lineaOriginal)
        End While
        Catch
            lector.Close()
            escritor.Close()
            File.Delete(origen + ".tmp")
            Throw
        End Try
        lector.Close()
        escritor.Close()
        File.Delete(origen)
        fichero.Attributes = FileAttributes.Normal
        Rename(origen & ".tmp", origen)
        escribe_mensaje("El archivo se ha corregido. Por favor, inicie el proceso de nuevo.", Color.Blue)
        ' The restart is always ConversionAragon, whatever tipoError holds.
        ConversionAragon()
    End Sub
    ''' <summary>
    ''' Replaces the user code reported as wrong with the one typed in txtDNI throughout the file,
    ''' then restarts galnetia.
    ''' </summary>
    Private Sub CorreccionUsuarioAries()
        ' The replacement is taken by value, not by line. Every line whose field 3 equals
        ' UsuarioErrorAries receives it.
        Dim palabra As String = txtDNI.Text
        Me.Controls.Remove(txtDNI)
        Me.Controls.Remove(Etiqueta)
        Me.Controls.Remove(aceptar)
        Me.GradientPanelXP1.Controls.Remove(txtDNI)
        Me.GradientPanelXP1.Controls.Remove(Etiqueta)
        Me.GradientPanelXP1.Controls.Remove(aceptar)
        Me.Width = 226
        Me.Update()
        Dim lector As New StreamReader(origen)
        Dim escritor As New StreamWriter(origen + ".tmp")
        Dim fichero As New FileInfo(origen + ".tmp")
        fichero.Attributes = FileAttributes.Hidden
        Dim valor As Integer = 0
        Dim lineaOriginal As String = ""
        Try
        While Not lector.EndOfStream
            lineaOriginal = ""
            Dim vector() As String = lector.ReadLine.Split(";")
            ' A line with fewer than four fields fails on vector(3), and the Catch aborts the
            ' whole repair and deletes the temporary file.
            If vector(3) = UsuarioErrorAries Then
                vector(3) = palabra
            End If
            For j As Integer = 0 To vector.Length - 2
                lineaOriginal = lineaOriginal & vector(j) & ";"
            Next
            escritor.WriteLine(lineaOriginal)
        End While
        Catch
            lector.Close()
            escritor.Close()
            File.Delete(origen + ".tmp")
            Throw
        End Try
        lector.Close()
        escritor.Close()
        File.Delete(origen)
        fichero.Attributes = FileAttributes.Normal
        Rename(origen & ".tmp", origen)
        escribe_mensaje("El archivo se ha corregido. Por favor, inicie el proceso de nuevo.", Color.Blue)
        galnetia()
    End Sub
End Class

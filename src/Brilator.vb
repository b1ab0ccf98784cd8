' Reads a semicolon-separated file and copies selected fields into a two-dimensional string array
' with a header row, then pushes the array into a new Excel workbook through late-bound COM
' automation. Each source line becomes one data row. Source fields 8 and 9 are merged into one
' column, and fields 30, 36 and 39 are dropped. After filling the sheet, it inserts four empty
' separator columns and colours the header row. The caller's form shows progress while lines are
' processed, and the method returns a summary message.
Imports System.IO
Imports System.Threading
Imports System.Globalization

Public Class Brilator
    Dim padre As conversiones
    ''' <summary>
    ''' padre is the form whose label1 shows progress during the line loop.
    ''' </summary>
    Public Sub New(ByVal _padre As conversiones)
        padre = _padre
    End Sub
    Public Function CreaXLS(ByVal origen As String) As String
        Dim t As Thread = Thread.CurrentThread
        ' The Spanish culture is set on the calling thread and stays in place after the method
        ' returns, because nothing restores the previous culture.
        t.CurrentCulture = New CultureInfo("es-ES")
        Dim ansi As Text.Encoding = Text.Encoding.Default
        ' The file is decoded with the system ANSI code page.
        Dim lineas() As String = File.ReadAllLines(origen, ansi)
        Dim cult As CultureInfo = CultureInfo.CurrentCulture
        ' The array holds one header row plus one row per line and has columns 0 to 43; only
        ' columns 0 to 38 are ever filled, so the rest stay Nothing and reach Excel as empty
        ' cells.
        Dim excelEscribir(lineas.Length + 1, 43) As String
        ' Row 0 holds the 39 headers, so source line k is written to row k+1.
        excelEscribir(0, 0) = "Nº BOLO"
        excelEscribir(0, 1) = "DATOS CARGADOS PREVIOS"
        excelEscribir(0, 2) = "FECHA SECADO"
        excelEscribir(0, 3) = "TIPO SECADO"
        excelEscribir(0, 4) = "CAUSA SECADO"
        excelEscribir(0, 5) = "FECHA SANEAMIENTO"
        excelEscribir(0, 6) = "HORA SANEAMIENTO"
        excelEscribir(0, 7) = "GRUPO SANEAMIENTO"
        excelEscribir(0, 8) = "Nº SANEAMIENTO CORRELATIVO"
        excelEscribir(0, 9) = "SEXO SANEAMIENTO"
        excelEscribir(0, 10) = "FECHA ECO"
        excelEscribir(0, 11) = "HORA ECOGRAFIA"
        excelEscribir(0, 12) = "RESULTADO ECOGRAFIA"
        excelEscribir(0, 13) = "OBSERV ECO"
        excelEscribir(0, 14) = "FECHA CONTROL LECHERO"
        excelEscribir(0, 15) = "HORA CONTROL LECHERO"
        excelEscribir(0, 16) = "LITROS CONTROL LECHERO"
        excelEscribir(0, 17) = "FECHA PARTO"
        excelEscribir(0, 18) = "CRIA1"
        excelEscribir(0, 19) = "SEXO CR 1"
        excelEscribir(0, 20) = "CRIA 2"
        excelEscribir(0, 21) = "SEXO CR2"
        excelEscribir(0, 22) = "FECHA BAJA"
        excelEscribir(0, 23) = "BAJA"
        excelEscribir(0, 24) = "CAUSA BAJA"
        excelEscribir(0, 25) = "CMT UB 1"
        excelEscribir(0, 26) = "CMT UB 2"
        excelEscribir(0, 27) = "CMT UB3"
        excelEscribir(0, 28) = "CMT UB4"
        excelEscribir(0, 29) = "CMT + PALP IZQ"
        excelEscribir(0, 30) = "CMT+PAL DCHA"
        excelEscribir(0, 31) = "CMT+PALP LESION 1"
        excelEscribir(0, 32) = "CMT+PALP LESION 2"
        excelEscribir(0, 33) = "CMT+PALP LESION 3"
        excelEscribir(0, 34) = "CMP OV IZQ"
        excelEscribir(0, 35) = "CMP OV DCHA"
        excelEscribir(0, 36) = "PALPACION LES1"
        excelEscribir(0, 37) = "PALPACION LES2"
        excelEscribir(0, 38) = "PALPACION LES3"


        Dim contador As Integer = 0
        For Each linea As String In lineas
            ' Every line must split into at least 43 fields, because index 42 is read; a blank or
            ' short line throws IndexOutOfRangeException before Excel is started.
            Dim datos() As String = linea.Split(";")
            ' Progress is shown every 10 lines (0, 10, 20, …) with the count already finished;
            ' DoEvents lets the label repaint during the loop.
            If contador Mod 10 = 0 Then
                padre.label1.Text = "Procesando línea " & contador & " de " & lineas.Length
                Application.DoEvents()
            End If
            excelEscribir(contador + 1, 0) = datos(0)
            excelEscribir(contador + 1, 1) = datos(1)
            excelEscribir(contador + 1, 2) = datos(2)
            excelEscribir(contador + 1, 3) = datos(3)
            excelEscribir(contador + 1, 4) = datos(4)
            excelEscribir(contador + 1, 5) = datos(5)
            excelEscribir(contador + 1, 6) = datos(6)
            excelEscribir(contador + 1, 7) = datos(7)
            ' The two fields are joined with no separator, so "12" and "034" become "12034".
            excelEscribir(contador + 1, 8) = datos(8) & datos(9)
            excelEscribir(contador + 1, 9) = datos(10)
            excelEscribir(contador + 1, 10) = datos(11)
            excelEscribir(contador + 1, 11) = datos(12)
            excelEscribir(contador + 1, 12) = datos(13)
            excelEscribir(contador + 1, 13) = datos(14)
            excelEscribir(contador + 1, 14) = datos(15)
            excelEscribir(contador + 1, 15) = datos(16)
            excelEscribir(contador + 1, 16) = datos(17)
            excelEscribir(contador + 1, 17) = datos(18)
            excelEscribir(contador + 1, 18) = datos(19)
            excelEscribir(contador + 1, 19) = datos(20)
            excelEscribir(contador + 1, 20) = datos(21)
            excelEscribir(contador + 1, 21) = datos(22)
            excelEscribir(contador + 1, 22) = datos(23)
            excelEscribir(contador + 1, 23) = datos(24)
            excelEscribir(contador + 1, 24) = datos(25)
            excelEscribir(contador + 1, 25) = datos(26)
            excelEscribir(contador + 1, 26) = datos(27)
            excelEscribir(contador + 1, 27) = datos(28)
            excelEscribir(contador + 1, 28) = datos(29)
            excelEscribir(contador + 1, 29) = datos(31)
            excelEscribir(contador + 1, 30) = datos(32)
            excelEscribir(contador + 1, 31) = datos(33)
            excelEscribir(contador + 1, 32) = datos(34)
            excelEscribir(contador + 1, 33) = datos(35)
            excelEscribir(contador + 1, 34) = datos(37)
            excelEscribir(contador + 1, 35) = datos(38)
            excelEscribir(contador + 1, 36) = datos(40)
            excelEscribir(contador + 1, 37) = datos(41)
            excelEscribir(contador + 1, 38) = datos(42)
            contador += 1
        Next

        ' CreateObject with untyped variables is late binding, so every member call below is
        ' resolved at run time and needs Excel installed.
        Dim excel = CreateObject("Excel.Application")
        Dim libro = excel.WorkBooks.Add
        Dim hoja = libro.Worksheets(1)

        ' The target range covers columns A to AQ and one row per array row that has data, e.g. 5
        ' lines give "A1:AQ6".
        Dim rango = hoja.Range("A" & 1 & ":" & "AQ" & (lineas.Length + 1))

        ' Assigning the whole array writes the block in one COM call instead of one call per cell.
        rango.Value = excelEscribir

        ' Each insert shifts later columns right, so the letters refer to the layout after the
        ' earlier inserts: the empty columns end up before FECHA SANEAMIENTO, CMT + PALP IZQ, CMP
        ' OV IZQ and PALPACION LES1, which are the places where source fields 30, 36 and 39 were
        ' skipped, plus one after CAUSA SECADO.
        hoja.Columns("F:F").Insert
        hoja.Columns("AE:AE").Insert
        hoja.Columns("AK:AK").Insert
        hoja.Columns("AN:AN").Insert
        hoja.Columns("A:AQ").Autofit
        ' The whole header row is coloured yellow first, then the header cells of the four
        ' separator columns are turned black.
        hoja.Range("A1:AQ1").Interior.Color = RGB(255, 255, 0)
        hoja.Range("F1:F1").Interior.Color = RGB(0, 0, 0)
        hoja.Range("AE1:AE1").Interior.Color = RGB(0, 0, 0)
        hoja.Range("AK1:AK1").Interior.Color = RGB(0, 0, 0)
        hoja.Range("AN1:AN1").Interior.Color = RGB(0, 0, 0)
        hoja.Columns("A:AQ").Autofit
        ' The workbook is left open, visible and unsaved for the user.
        excel.Visible = True

        hoja = Nothing
        libro = Nothing
        excel = Nothing
        Return "Proceso finalizado con éxito." & vbCrLf & _
                    "Líneas procesadas: " & lineas.Length
    End Function
End Class

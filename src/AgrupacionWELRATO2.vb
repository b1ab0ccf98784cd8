''' <summary>
''' Converts a semicolon-separated input file and its companion log file into a two-sheet Excel
''' workbook, saved in a configurable destination folder. Convertir first resolves the output folder
''' from settings.ini and picks a dated file name that does not overwrite an existing one. It then
''' reads both files fully into memory as string grids, each with a header row. While it parses,
''' progress is shown on the parent form's Label1. Excel is driven through late-bound COM: each grid
''' is written to its sheet in one range assignment, the workbook is saved and left open, and a
''' summary message is returned.
''' </summary>
Public Class AgrupacionWELRATO2
    ''' <summary>
    ''' Form whose Label1 shows parsing progress; this class uses only that label.
    ''' </summary>
    Private padre As conversiones
    Public Sub New(ByVal _padre As conversiones)
        padre = _padre
    End Sub

    Public Function Convertir(ByVal ruta As String) As String
        ' The destination root is read from key Destino in section General of settings.ini next to
        ' the executable; the last argument is passed as the fallback, a Miveto\Unitransfer folder
        ' under My Documents.
        Dim carpeta As String = INIRead(My.Application.Info.DirectoryPath & "\" & "settings.ini", "General", "Destino", My.Computer.FileSystem.SpecialDirectories.MyDocuments & "\Miveto\Unitransfer")
        ' Ensures exactly one backslash between the root and the subfolder, so both "C:\Out\" and
        ' "C:\Out" yield "C:\Out\Agrupación WELRATO\"; the trailing backslash is needed because
        ' file names are appended directly.
        If carpeta.EndsWith("\") Then
            carpeta = carpeta & "Agrupación WELRATO\"
        Else
            carpeta = carpeta & "\Agrupación WELRATO\"
        End If

        If Not System.IO.Directory.Exists(carpeta) Then
            Try
                System.IO.Directory.CreateDirectory(carpeta)
            Catch ex As Exception
                Dim msgE2 As New MsgBoxError("No se puede crear la carpeta de destino.")
                msgE2.ShowDialog()
                ' Leaving here without assigning the result makes Convertir return Nothing, so
                ' callers get Nothing instead of the success text.
                Exit Function
            End Try
        End If


        Dim nombre As String = carpeta & Now.ToString("yyyyMMdd") & ".xls"
        Dim contador As Integer = 0
        ' Avoids overwriting: if the dated name exists, it tries "(1)", "(2)" and so on until a
        ' free name is found; with the plain name and "(1)" taken, the file becomes
        ' yyyyMMdd(2).xls.
        While System.IO.File.Exists(nombre)
            contador = contador + 1
            nombre = carpeta & Now.ToString("yyyyMMdd") & "(" & contador & ").xls"
        End While


        REM Hoja 1
        Dim lineas As String() = System.IO.File.ReadAllLines(ruta)
        Dim lineas_log() As String = System.IO.File.ReadAllLines(RutaDelLog(ruta))
        ' VB array bounds are upper indices, so row 0 holds headers and rows 1 to Length hold one
        ' input line each; of the 13 columns, indices 0 to 11 are filled and written as A:L.
        Dim datos(lineas.Length, 12) As String
        ' Columns 0 to 22 give 23 columns, which match A:W exactly.
        Dim datos_log(lineas_log.Length, 22) As String

        Const COL_Microchip As Integer = 0
        Const COL_Observaciones As Integer = 1
        Const COL_Numero_crias As Integer = 2
        Const COL_Numero_vivos As Integer = 3
        Const COL_Fecha_parto As Integer = 4
        Const COL_Edad_oveja As Integer = 5
        Const COL_Causa_baja As Integer = 6
        Const COL_Fecha_baja As Integer = 7
        Const COL_Tratamiento_oveja As Integer = 8
        Const COL_Fecha_tratamiento_oveja As Integer = 9
        Const COL_Precio_bajas As Integer = 10
        Const COL_Fecha_venta As Integer = 11

        datos(0, COL_Microchip) = "Número de microchip"
        datos(0, COL_Observaciones) = "Observaciones"
        datos(0, COL_Numero_crias) = "Crías"
        datos(0, COL_Numero_vivos) = "Vivos"
        datos(0, COL_Fecha_parto) = "Fecha de parto"
        datos(0, COL_Edad_oveja) = "Edad"
        datos(0, COL_Causa_baja) = "Causa de baja"
        datos(0, COL_Fecha_baja) = "Fecha de baja"
        datos(0, COL_Tratamiento_oveja) = "Tratamiento"
        datos(0, COL_Fecha_tratamiento_oveja) = "Fecha de tratamiento"
        datos(0, COL_Precio_bajas) = "Precio"
        datos(0, COL_Fecha_venta) = "Fecha de venta"


        Dim j As Integer = 1
        Dim cuenta As Integer = 0
        Dim cuenta_log As Integer = 0
        Dim valores() As String
        For i As Integer = 0 To lineas.Length - 1
            ' cuenta is incremented before it is used, so data row = i + 1 and row 0 stays free
            ' for headers; after the loop it equals lineas.Length.
            cuenta = cuenta + 1
            ' Refreshing the label with DoEvents on every tenth line lets the form repaint during
            ' a long loop without paying that cost on each line.
            If cuenta Mod 10 = 0 Then
                padre.Label1.Text = "Procesando línea: " & cuenta
                System.Windows.Forms.Application.DoEvents()
            End If
            ' Each input line needs at least 12 fields (0 to 11), or the indexing throws; extra
            ' fields are ignored, and values are copied as text without trimming or conversion.
            valores = lineas(i).Split(";")
            datos(cuenta, COL_Microchip) = valores(COL_Microchip)
            datos(cuenta, COL_Observaciones) = valores(COL_Observaciones)
            datos(cuenta, COL_Numero_crias) = valores(COL_Numero_crias)
            datos(cuenta, COL_Numero_vivos) = valores(COL_Numero_vivos)
            datos(cuenta, COL_Fecha_parto) = valores(COL_Fecha_parto)
            datos(cuenta, COL_Edad_oveja) = valores(COL_Edad_oveja)
            datos(cuenta, COL_Causa_baja) = valores(COL_Causa_baja)
            datos(cuenta, COL_Fecha_baja) = valores(COL_Fecha_baja)
            datos(cuenta, COL_Tratamiento_oveja) = valores(COL_Tratamiento_oveja)
            datos(cuenta, COL_Fecha_tratamiento_oveja) = valores(COL_Fecha_tratamiento_oveja)
            datos(cuenta, COL_Precio_bajas) = valores(COL_Precio_bajas)
            datos(cuenta, COL_Fecha_venta) = valores(COL_Fecha_venta)
        Next i


        REM Hoja 2
        Const COL_Microchip_log As Integer = 0
        Const COL_Cordero_log As Integer = 1
        Const COL_Sexo_log As Integer = 2
        Const COL_Peso_log As Integer = 3
        Const COL_Observaciones_log As Integer = 4
        Const COL_Peso_destete_log As Integer = 5
        Const COL_Fecha_destete_log As Integer = 6
        Const COL_Numero_oficial_log As Integer = 7
        Const COL_Numero_explotacion_log As Integer = 8
        Const COL_Fecha_reposicion_log As Integer = 9
        Const COL_Edad_sacrificio_log As Integer = 10
        Const COL_Peso_sacrificio_log As Integer = 11
        Const COL_Fecha_sacrificio_log As Integer = 12
        Const COL_Edad_muerte_log As Integer = 13
        Const COL_Causa_log As Integer = 14
        Const COL_Fecha_baja_log As Integer = 15
        Const COL_Tratamiento_log As Integer = 16
        Const COL_Fecha_tratamiento_log As Integer = 17
        Const COL_Peso_vivo_log As Integer = 18
        Const COL_Peso_canal_log As Integer = 19
        Const COL_Precio_log As Integer = 20
        Const COL_Rendimiento_log As Integer = 21
        Const COL_Fecha_venta_log As Integer = 22


        datos_log(0, COL_Microchip_log) = "Número de microchip"
        datos_log(0, COL_Cordero_log) = "Cordero"
        datos_log(0, COL_Sexo_log) = "Sexo"
        datos_log(0, COL_Peso_log) = "Peso"
        datos_log(0, COL_Observaciones_log) = "Observaciones"
        datos_log(0, COL_Peso_destete_log) = "Peso destete"
        datos_log(0, COL_Fecha_destete_log) = "Fecha destete"
        datos_log(0, COL_Numero_oficial_log) = "Número oficial"
        datos_log(0, COL_Numero_explotacion_log) = "Número de explotación"
        datos_log(0, COL_Fecha_reposicion_log) = "Fecha de reposición"
        datos_log(0, COL_Edad_sacrificio_log) = "Edad sacrificio"
        datos_log(0, COL_Peso_sacrificio_log) = "Peso sacrificio"
        datos_log(0, COL_Fecha_sacrificio_log) = "Fecha sacrificio"
        datos_log(0, COL_Edad_muerte_log) = "Edad muerte"
        datos_log(0, COL_Causa_log) = "Causa"
        datos_log(0, COL_Fecha_baja_log) = "Fecha de baja"
        datos_log(0, COL_Tratamiento_log) = "Tratamientos"
        datos_log(0, COL_Fecha_tratamiento_log) = "Fecha de tratamiento"
        datos_log(0, COL_Peso_vivo_log) = "Peso vivo"
        datos_log(0, COL_Peso_canal_log) = "Peso canal"
        datos_log(0, COL_Precio_log) = "Precio"
        datos_log(0, COL_Rendimiento_log) = "Rendimiento"
        datos_log(0, COL_Fecha_venta_log) = "Fecha de venta"

        Dim valores_log() As String
        ' Uses the same row-offset scheme as the first sheet, with its own counter, so the two
        ' sheets can have different lengths.
        For i As Integer = 0 To lineas_log.Length - 1
            cuenta_log = cuenta_log + 1
            If cuenta_log Mod 10 = 0 Then
                padre.Label1.Text = "Procesando línea (LOG): " & cuenta_log
                System.Windows.Forms.Application.DoEvents()
            End If
            ' Each log line needs at least 23 fields, indices 0 to 22, or indexing throws.
            valores_log = lineas_log(i).Split(";")
            datos_log(cuenta_log, COL_Microchip_log) = valores_log(COL_Microchip_log)
            datos_log(cuenta_log, COL_Cordero_log) = valores_log(COL_Cordero_log)
            datos_log(cuenta_log, COL_Sexo_log) = valores_log(COL_Sexo_log)
            datos_log(cuenta_log, COL_Peso_log) = valores_log(COL_Peso_log)
            datos_log(cuenta_log, COL_Observaciones_log) = valores_log(COL_Observaciones_log)
            datos_log(cuenta_log, COL_Peso_destete_log) = valores_log(COL_Peso_destete_log)
            datos_log(cuenta_log, COL_Fecha_destete_log) = valores_log(COL_Fecha_destete_log)
            datos_log(cuenta_log, COL_Numero_oficial_log) = valores_log(COL_Numero_oficial_log)
            datos_log(cuenta_log, COL_Numero_explotacion_log) = valores_log(COL_Numero_explotacion_log)
            datos_log(cuenta_log, COL_Fecha_reposicion_log) = valores_log(COL_Fecha_reposicion_log)
            datos_log(cuenta_log, COL_Edad_sacrificio_log) = valores_log(COL_Edad_sacrificio_log)
            datos_log(cuenta_log, COL_Peso_sacrificio_log) = valores_log(COL_Peso_sacrificio_log)
            datos_log(cuenta_log, COL_Fecha_sacrificio_log) = valores_log(COL_Fecha_sacrificio_log)
            datos_log(cuenta_log, COL_Edad_muerte_log) = valores_log(COL_Edad_muerte_log)
            datos_log(cuenta_log, COL_Causa_log) = valores_log(COL_Causa_log)
            datos_log(cuenta_log, COL_Fecha_baja_log) = valores_log(COL_Fecha_baja_log)
            datos_log(cuenta_log, COL_Tratamiento_log) = valores_log(COL_Tratamiento_log)
            datos_log(cuenta_log, COL_Fecha_tratamiento_log) = valores_log(COL_Fecha_tratamiento_log)
            datos_log(cuenta_log, COL_Peso_vivo_log) = valores_log(COL_Peso_vivo_log)
            datos_log(cuenta_log, COL_Peso_canal_log) = valores_log(COL_Peso_canal_log)
            datos_log(cuenta_log, COL_Precio_log) = valores_log(COL_Precio_log)
            datos_log(cuenta_log, COL_Rendimiento_log) = valores_log(COL_Rendimiento_log)
            datos_log(cuenta_log, COL_Fecha_venta_log) = valores_log(COL_Fecha_venta_log)
        Next i


        padre.Label1.Text = "Preparando fichero Excel"
        ' Late-bound COM needs Excel installed; the members used below are resolved at run time,
        ' so a misspelled member fails only when executed.
        Dim Excel = CreateObject("Excel.Application")
        Dim wb = Excel.Workbooks.Add
        ' Relies on the new workbook having at least two worksheets, because sheet 2 is used
        ' below.
        Dim ws = wb.Worksheets(1)
        ' The range height is cuenta data rows plus the header row, so 25 input lines give A1:L26;
        ' assigning the 2-D array to Value writes every cell in one COM call instead of one call
        ' per cell.
        Dim rango = ws.Range("A" & 1 & ":L" & (cuenta + 1))
        rango.Value = datos
        ws.Columns("A:L").EntireColumn.AutoFit

        ws = wb.Worksheets(2)
        ' Sized the same way from the log count: 8 log lines give A1:W9.
        rango = ws.Range("A" & 1 & ":W" & (cuenta_log + 1))
        rango.Value = datos_log
        ws.Columns("A:W").EntireColumn.AutoFit

        Try
            ' First saves with an explicit file format code; if Excel rejects that call, it
            ' retries with Excel's default format under the same name.
            wb.SaveAs(nombre, 56)
        Catch ex As Exception
            wb.SaveAs(nombre)
        End Try

        ' Excel is left running and visible so the user sees the workbook; this method never
        ' closes it.
        Excel.visible = True
        ' Only main-file lines are reported; the log line count in cuenta_log is not included in
        ' the message.
        Convertir = "El procesado ha terminado correctamente." & vbNewLine & "Líneas procesadas: " & cuenta
    End Function
End Class

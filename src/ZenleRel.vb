''' <summary>
''' Converts a semicolon-separated text file into an Excel workbook through COM automation. A header
''' row is written first, then each input line becomes one worksheet row holding eight of its
''' fields. The workbook is saved beside the source file and left open for the user. The method
''' returns a status message with the number of lines read, or a localized error text if any step
''' fails.
''' </summary>
Public Class ZenleRel
    Dim padre As conversiones

    Sub New(ByVal oPadre As conversiones)
        padre = oPadre
    End Sub

    Public Function Convertir(ByVal RutaOrigen As String) As String
        Dim Lectura As IO.StreamReader
        Dim xlApp, xlLibro, xlHoja As Object
        Dim reg As String
        Dim fila As Integer
        Dim linea As Integer
        Dim pos As Integer
        Dim convertido As Integer
        linea = 0
        convertido = 0
        Try
            Lectura = New IO.StreamReader(RutaOrigen)
            xlApp = CreateObject("Excel.Application")
            xlLibro = xlApp.Workbooks.Add
            xlHoja = xlLibro.Worksheets(1)
            fila = 1
            With xlHoja
                .Cells(1, "A") = "EID"
                .Cells(1, "B") = "Fecha presencia"
                .Cells(1, "C") = "Fecha baja"
                .Cells(1, "D") = "Motivo"
                .Cells(1, "E") = "Fecha paridera"
                .Cells(1, "F") = "Corderos"
                .Cells(1, "G") = "Fecha entrada"
                .Cells(1, "H") = "Fecha salida"
            End With
            ' Data rows start below the header in row 1, and fila advances once per input line, so
            ' line n lands in row n+1.
            fila = 2
            While Lectura.EndOfStream = False
                linea = linea + 1
                reg = Lectura.ReadLine
                Dim campo() As String
                ' Each line needs at least twelve fields because index 11 is read; a shorter line
                ' throws into the Catch and stops the whole conversion.
                campo = reg.Split(";")
                With xlHoja
                    ' Fields 2, 5, 8 and 10 are skipped. The leading apostrophe makes Excel store
                    ' the identifier and dates as text, so leading zeros and the date spelling are
                    ' kept; motive and lamb count go in as plain values.
                    .Cells(fila, "A") = "'" & campo(0)
                    .Cells(fila, "B") = "'" & campo(1)
                    .Cells(fila, "C") = "'" & campo(3)
                    .Cells(fila, "D") = campo(4)
                    .Cells(fila, "E") = "'" & campo(6)
                    .Cells(fila, "F") = campo(7)
                    .Cells(fila, "G") = "'" & campo(9)
                    .Cells(fila, "H") = "'" & campo(11)
                End With
                fila = fila + 1
            End While
            ' Format 56 is the Excel 97-2003 workbook format. The name is built by changing the
            ' extension of the path.
            xlLibro.SaveAs(IO.Path.ChangeExtension(RutaOrigen, ".xls"), 56)
            ' The workbook stays open and visible, and clearing the references only drops this
            ' code's hold on the COM objects.
            xlApp.Visible = True
            xlHoja = Nothing
            xlLibro = Nothing
            xlApp = Nothing
            Return "Proceso finalizado con éxito." & vbCrLf & "Líneas procesadas: " & linea
        Catch ex As Exception
            ' On failure Excel is closed with alerts off so no save prompt blocks it, and any
            ' error while closing is ignored.
            If xlApp IsNot Nothing Then
                Try
                    xlApp.DisplayAlerts = False
                    xlApp.Quit()
                Catch
                End Try
            End If
            Dim Texto As New MultiLenguaje("es-ES")
            Return Texto.GetString("ExcelNoCompletada")
        Finally
            ' Runs on both success and failure so the source file is always released.
            If Lectura IsNot Nothing Then
                Lectura.Close()
            End If
        End Try
    End Function
End Class

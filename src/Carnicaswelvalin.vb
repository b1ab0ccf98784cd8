' Builds printable Excel annex sheets that list animal identifiers, one workbook per holding.
' GenerarArchivo first groups the semicolon-separated input lines by their fourth field, joining
' each group's lines with a Chr(7) separator. For each group it fills a seven-column grid with a
' header, then the identifiers two per row, then signature lines. It applies merges and borders
' and leaves all workbooks open in one visible Excel instance. The result text is exposed through
' ToString.
Imports System.IO
Public Class CarnicasWelvalin
    Dim padre As conversiones
    Dim mensaje As String
    Public Sub New(ByVal _padre As conversiones)
        padre = _padre
    End Sub
    ''' <summary>
    ''' Returns the result message set by the last GenerarArchivo call.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return mensaje
    End Function

    Public Function GenerarArchivo(ByVal origen As String) As Boolean
        Try
            Dim datos() As String = File.ReadAllLines(origen)
            Dim movimientos As New ArrayList
            For Each dato As String In datos
                If movimientos.Count = 0 Then
                    movimientos.Add(dato + Chr(7))
                Else
                    Dim añadido As Boolean = False
                    For i As Integer = 0 To movimientos.Count - 1
                        ' Compares the fourth field of a group's first line with the current
                        ' line's. Groups are only created for unseen keys, so at most one group
                        ' matches.
                        If movimientos(i).ToString.Split(";")(3) = dato.Split(";")(3) Then
                            movimientos(i) = movimientos(i) & dato & Chr(7)
                            añadido = True
                        End If
                    Next
                    If Not añadido Then movimientos.Add(dato + Chr(7))
                End If
            Next
            Dim Excel As Object = CreateObject("Excel.Application")

            For i As Integer = 0 To movimientos.Count - 1
                ' Each group string ends with Chr(7), so the split yields a trailing empty
                ' element. That is why the animal count below is datos.Length - 1.
                datos = movimientos(i).ToString.Split(Chr(7))
                ' Sizes the grid from half the element count plus header and footer space, using
                ' CInt, which rounds halves to even. With three animals (four elements) it gets 19
                ' rows.
                Dim lineas(CInt(datos.Length / 2 + 6 + 10), 6) As String
                lineas(0, 0) = "Nombre de ganadero : " + datos(0).Split(";")(2)
                lineas(0, 4) = "REGA : " + datos(0).Split(";")(3)
                lineas(1, 0) = "Fecha de carga : " + datos(0).Split(";")(1)
                lineas(3, 1) = "ANEXO A LA GUÍA Nº : ________________________________________________"
                lineas(6, 1) = "Nº de animales leídos: " + (datos.Length - 1).ToString
                lineas(7, 1) = "IDENTIFICACIÓN DE LOS ANIMALES"
                lineas(7, 4) = "IDENTIFICACIÓN DE LOS ANIMALES"
                ' Places the footer a fixed distance after the listing. With four elements the
                ' place-and-date line goes at index 11 and the signature at index 16.
                lineas(CInt(datos.Length / 2 + 6 + 3), 1) = "En ............................................... a ........... de ................................... 201......"
                lineas(CInt(datos.Length / 2 + 8 + 6), 2) = "Fdo. : ...................................................................."
                Dim Fila As Integer = 8

                ' Steps two lines per pass because j is also incremented inside the body, putting
                ' consecutive identifiers in columns B and E of one row. With three animals, row 8
                ' holds animals 0 and 1, and row 9 holds animal 2 plus the empty trailing element.
                For j As Integer = 0 To datos.Length - 2
                    lineas(Fila, 1) = datos(j).Split(";")(0).Replace(vbCrLf, "")
                    j += 1
                    If j <> datos.Length Then lineas(Fila, 4) = datos(j).Split(";")(0).Replace(vbCrLf, "")
                    Fila += 1
                    padre.label1.Text = "Líneas procesadas : " + (j + 1).ToString + "/" + datos.Length.ToString
                    Application.DoEvents()
                Next
                padre.label1.Text = "Preparando hoja de Excel" & vbCrLf

                Dim libro As Object = Excel.Workbooks.Add
                Dim hoja As Object = libro.Worksheets(1)
                ' Grid row index i lands on sheet row i + 1. After the loop, Fila is therefore the
                ' sheet row of the last identifier pair.
                Dim Rango = hoja.Range("A1:G" + (Fila + 8).ToString)
                Rango.value = lineas
                Dim ultimaFila As Integer = Fila
                ' Merges B:D and E:G on each row from the count line through the last pair, so
                ' each identifier spans three columns.
                For Fila = 7 To ultimaFila
                    hoja.Range("B" & Fila & ":D" & Fila).Merge()
                    hoja.Range("E" & Fila & ":G" & Fila).Merge()
                    ' Every 250 rows, toggles the label between two texts as a visible heartbeat
                    ' during slow COM merges.
                    If Fila Mod 250 = 0 Then
                        If padre.label1.Text = "Preparando hoja de Excel" & vbCrLf Then
                            padre.label1.Text = "Preparando hoja de Excel" & vbCrLf & "Por favor, espere."
                        Else
                            padre.label1.Text = "Preparando hoja de Excel" & vbCrLf
                        End If
                        Application.DoEvents()
                    End If
                Next
                ' Local values used as Excel border and line-style codes, because the late-bound
                ' COM object provides no named constants.
                Dim xlContinuous, xlThin As Integer
                Dim xlEdgeLeft, xlEdgeTop, xlEdgeBottom, xlEdgeRight, xlInsideVertical, xlInsideHorizontal As Integer
                xlContinuous = 1
                xlThin = 2
                xlEdgeLeft = 7
                xlEdgeTop = 8
                xlEdgeBottom = 9
                xlEdgeRight = 10
                xlInsideVertical = 11
                xlInsideHorizontal = 12

                ' Borders start at row 8 (the heading row) and end at the last identifier row.
                ' Alignment codes are applied to the same range.
                With hoja.Range("B8:G" + ultimaFila.ToString)
                    With .Borders(xlEdgeLeft)
                        .LineStyle = xlContinuous
                        .ColorIndex = 0
                        .TintAndShade = 0
                        .Weight = xlThin
                    End With

                    With .Borders(xlEdgeTop)
                        .LineStyle = xlContinuous
                        .ColorIndex = 0
                        .TintAndShade = 0
                        .Weight = xlThin
                    End With

                    With .Borders(xlEdgeBottom)
                        .LineStyle = xlContinuous
                        .ColorIndex = 0
                        .TintAndShade = 0
                        .Weight = xlThin
                    End With

                    With .Borders(xlEdgeRight)
                        .LineStyle = xlContinuous
                        .ColorIndex = 0
                        .TintAndShade = 0
                        .Weight = xlThin
                    End With

                    With .Borders(xlInsideVertical)
                        .LineStyle = xlContinuous
                        .ColorIndex = 0
                        .TintAndShade = 0
                        .Weight = xlThin
                    End With

                    With .Borders(xlInsideHorizontal)
                        .LineStyle = xlContinuous
                        .ColorIndex = 0
                        .TintAndShade = 0
                        .Weight = xlThin
                    End With

                    .HorizontalAlignment = -4108
                    .VerticalAlignment = -4107
                    .WrapText = False
                    .Orientation = 0
                    .AddIndent = False
                    .IndentLevel = 0
                    .ShrinkToFit = False

                End With
                ' Drops the references without saving. Each workbook stays open in the shared
                ' Excel instance for the user to review or print.
                hoja = Nothing
                libro = Nothing
            Next

            Excel.visible = True
            ' Reports the line count by reading the input file again, since datos was reused for
            ' the groups.
            mensaje = "Proceso finalizado con éxito." + vbCrLf + "Líneas procesadas : " + File.ReadAllLines(origen).Length.ToString
            Return True
        Catch ex As Exception
            mensaje = "Se ha producido un error."
            ' Writes only the exception text to errorConversion.txt beside the executable. The
            ' caller gets a generic message through ToString.
            IO.File.WriteAllText(My.Application.Info.DirectoryPath + "\errorConversion.txt", ex.Message)
            Return False
        End Try
    End Function

End Class

' Converts a semicolon-separated text export into an Excel workbook built from a template, with
' the rows split into two blocks. Convertir turns each line into a 21-value record, using
' colorCrotal and ColorPadre to translate two of the fields. It routes each record by whether
' field 18 holds a value: unconfirmed records keep file order, and confirmed ones are kept sorted
' by their column 13 text. Both arrays are then written one under the other from row 4, formatted
' and saved to a dated file in the configured folder, and Excel is left open for the user.
Imports System.IO

Public Class Meldedor3

    ''' <summary>
    ''' Form whose label1 shows progress. It is set once in the constructor, and Convertir needs it.
    ''' </summary>
    Dim padre As conversiones

    Sub New(ByVal _padre As conversiones)
        padre = _padre
    End Sub

    Public Function Convertir(ByVal origen As String) As String
        ' Checked up front because ColorPadre reads this file for every record, so without it the
        ' run would fail on the first line.
        If Not File.Exists(My.Application.Info.DirectoryPath & "\programas\global in.txt") Then Throw New Exception("No existe el archivo de padres.")

        Dim datos() As String = IO.File.ReadAllLines(origen)
        ' Both arrays have a row for every input line plus spare rows, and 44 columns, but records
        ' only fill columns 0 to 20. The sort loop reads row fila_c + 1, which is still empty.
        Dim aPartos(datos.Length + 1, 43) As String
        Dim aConfirmaciones(datos.Length + 1, 43) As String
        ' fila_p and fila_c hold the index of the last filled row in each array, so -1 means the
        ' array is empty.
        Dim fila_p As Integer = -1
        Dim fila_c As Integer = -1
        Dim excel, libro, hoja, rango, rango2 As Object
        Dim destino As String
        Dim G_registro() As String
        Dim G_confirmada As Boolean
        Dim campos() As String
        Dim pos As Integer
        Dim ultimoAnterior As String
        Dim carpeta As String


        For fila = 0 To datos.Length - 1
            ReDim G_registro(43)
            G_confirmada = False

            ' Every 50 lines the progress label is refreshed, and DoEvents lets the form repaint
            ' during the loop.
            If fila Mod 50 = 0 Then
                padre.label1.Text = "Líneas procesadas: " & fila & "/" & datos.Length
                Application.DoEvents()
            End If

            ' Each line needs at least 21 fields (indexes 0 to 20). A shorter line raises an index
            ' error that ends the whole conversion.
            campos = datos(fila).Split(";")
            G_registro(0) = campos(0)     'Código
            Try
                ' Dates are parsed with the current culture and rewritten as dd/MM/yyyy. Text that
                ' does not parse, including an empty field, is stored unchanged.
                G_registro(1) = DateTime.Parse(campos(1)).ToString("dd/MM/yyyy")      'Nacimiento
            Catch ex As Exception
                G_registro(1) = campos(1)
            End Try
            ' Output columns 2 and 3 take input fields 3 and 2, in that crossed order.
            G_registro(2) = campos(3)     'Padre
            G_registro(3) = campos(2)     'Madre
            G_registro(4) = campos(4)     'Sexo
            G_registro(5) = colorCrotal(campos(5))     'Crotal
            G_registro(6) = campos(11)  'Secundario
            G_registro(7) = campos(6)     'Propiedad
            G_registro(8) = campos(7)     'Adquirido
            G_registro(9) = ColorPadre(campos(8))     'Padre
            G_registro(10) = campos(9)     'Partido
            G_registro(11) = campos(10)     'Cruzamiento
            ' A calving date in field 18 is what makes a record confirmed. As in fields 16 and 17,
            ' a date that does not parse is kept as written.
            If campos(18) <> "" Then
                G_confirmada = True
                Try
                    G_registro(12) = DateTime.Parse(campos(18)).ToString("dd/MM/yyyy")     'Parto
                Catch ex As Exception
                    G_registro(12) = campos(18)
                End Try
                G_registro(13) = campos(19)     'A.Parto
            End If
            Try
                G_registro(14) = DateTime.Parse(campos(20)).ToString("dd/MM/yyyy")     'Gestación
            Catch ex As Exception
                G_registro(14) = campos(20)
            End Try
            Try
                G_registro(15) = DateTime.Parse(campos(12)).ToString("dd/MM/yyyy")   'T1
            Catch ex As Exception
                G_registro(15) = campos(12)
            End Try
            ' T2 and T3 are filled only when field 13 is not empty. Otherwise both output columns
            ' stay Nothing, even if field 14 has a value.
            If campos(13) <> "" Then
                Try
                    G_registro(16) = DateTime.Parse(campos(13)).ToString("dd/MM/yyyy")   'T2
                Catch ex As Exception
                    G_registro(16) = campos(13)
                End Try
                Try
                    G_registro(17) = DateTime.Parse(campos(14)).ToString("dd/MM/yyyy")   'T3
                Catch ex As Exception
                    G_registro(17) = campos(14)
                End Try
            End If
            Try
                G_registro(18) = DateTime.Parse(campos(15)).ToString("dd/MM/yyyy")    'Palpación
            Catch ex As Exception
                G_registro(18) = campos(15)
            End Try
            If campos(16) <> "" Then
                Try
                    G_registro(19) = DateTime.Parse(campos(16)).ToString("dd/MM/yyyy")   'Aborto
                Catch ex As Exception
                    G_registro(19) = campos(16)
                End Try
            End If
            If campos(17) <> "" Then
                Try
                    G_registro(20) = DateTime.Parse(campos(17)).ToString("dd/MM/yyyy")   'Baja
                Catch ex As Exception
                    G_registro(20) = campos(17)
                End Try
            End If

            If G_confirmada Then
                pos = 0
                ' The first confirmed record goes straight to row 0. Worked example for later
                ' ones: with rows holding "B" and "D" in column 13 and a new "C", the loop below
                ' stops at i = 1, so pos = 1.
                If fila_c = -1 Then
                    pos = 0
                Else
                    If fila_c = 0 Then
                        ultimoAnterior = aConfirmaciones(0, 13)
                        ' Values are compared as text, not as numbers or dates, so "10" sorts
                        ' before "9".
                        If G_registro(13) < ultimoAnterior Then     'Si el parto impuesto es menor que el de la fila existente
                            pos = 0
                        Else
                            pos = 1
                        End If
                    Else
                        ' The insertion point is the first row whose column 13 sorts after the new
                        ' record as text. If none does, pos ends at fila_c + 1, after the last row.
                        For i = 0 To fila_c + 1
                            ultimoAnterior = aConfirmaciones(i, 13)
                            pos = i
                            If G_registro(13) < ultimoAnterior Then Exit For
                        Next
                    End If

                End If
                fila_c += 1
                ' Rows from the old last row back down to pos move one place down to free row pos.
                ' Only columns 0 to 20 are moved, which are the only ones a record fills.
                For i = fila_c To pos + 1 Step -1
                    For j = 0 To 20
                        aConfirmaciones(i, j) = aConfirmaciones(i - 1, j)
                    Next
                Next
                For i = 0 To G_registro.Length - 1
                    aConfirmaciones(pos, i) = G_registro(i)
                Next
            Else
                fila_p += 1
                For i = 0 To G_registro.Length - 1
                    aPartos(fila_p, i) = G_registro(i)
                Next
            End If

        Next

        padre.label1.Text = "Preparando fichero Excel"
        excel = CreateObject("Excel.Application")
        libro = excel.Workbooks.Open(My.Application.Info.DirectoryPath & "\Data\PlanLgns3.xls")
        hoja = libro.Worksheets(1)
        ' Unconfirmed records start at row 4 in columns B to V, the 21 record columns. The range
        ' has fila_p + 1 rows, so the array's unused trailing rows are not written.
        rango = hoja.Range("B" & 4 & ":V" & fila_p + 4)
        If fila_p > -1 Then
            rango.Value = aPartos
        End If

        ' Confirmed records follow directly below. Example: fila_p = 2 and fila_c = 1 put
        ' unconfirmed rows in 4 to 6 and confirmed rows in 7 to 8.
        rango2 = hoja.Range("B" & 4 + fila_p + 1 & ":V" & fila_p + 1 + fila_c + 4)
        If fila_c > -1 Then
            rango2.Value = aConfirmaciones
        End If

        ' This range spans both blocks, from row 4 to row fila_p + fila_c + 5, so the alignment
        ' and borders below apply to every written row.
        rango = hoja.Range("B" & 4 & ":V" & fila_p + fila_c + 4 + 1)
        With rango
            .HorizontalAlignment = -4108
            .VerticalAlignment = -4107
            .WrapText = False
            .Orientation = 0
            .AddIndent = False
            .IndentLevel = 0
            .ShrinkToFit = False
            .ReadingOrder = -5002
        End With

        rango.Borders(5).LineStyle = 0
        rango.Borders(6).LineStyle = 0

        With rango.Borders(7)
            .LineStyle = 1
            .ColorIndex = 0
            .TintAndShade = 0
            .Weight = -4138
        End With

        With rango.Borders(9)
            .LineStyle = 1
            .ColorIndex = 0
            .TintAndShade = 0
            .Weight = 2
        End With

        With rango.Borders(10)
            .LineStyle = 1
            .ColorIndex = 0
            .TintAndShade = 0
            .Weight = -4138
        End With

        With rango.Borders(11)
            .LineStyle = 1
            .ColorIndex = 0
            .TintAndShade = 0
            .Weight = -4138
        End With

        With rango.Borders(12)
            .LineStyle = 1
            .ColorIndex = 0
            .TintAndShade = 0
            .Weight = 2
        End With


        ' Only the confirmed block gets this fill, so confirmed rows are shaded and the others are
        ' not.
        If fila_c > -1 Then
            With rango2.Interior
                .Pattern = 1
                .PatternColorIndex = -4105
                .ThemeColor = 1
                .TintAndShade = -0.25
                .PatternTintAndShade = 0
            End With
        End If

        ' The destination comes from the Destino key of settings.ini and falls back to a folder
        ' under My Documents. A Meldedor subfolder is appended whether or not the value ends in a
        ' backslash.
        carpeta = iniaccess.INIRead(My.Application.Info.DirectoryPath & "\settings.ini", "General", "Destino", My.Computer.FileSystem.SpecialDirectories.MyDocuments & "\Miveto\Unitransfer")
        If carpeta.EndsWith("\") Then
            carpeta &= "Meldedor\"
        Else
            carpeta &= "\Meldedor\"
        End If
        If Not Directory.Exists(carpeta) Then
            Try
                Directory.CreateDirectory(carpeta)
            Catch ex As Exception
                ' If the folder cannot be created, Excel is shown with the unsaved workbook so the
                ' user can save it by hand, as the returned message says.
                excel.visible = True
                hoja = Nothing
                libro = Nothing
                excel = Nothing
                Return "Error al crear la carpeta de destino." & vbCrLf & "Guardar archivo manualmente."
            End Try
        End If

        ' The file name is today's date. If that name is taken, a counter is added, as in
        ' dd_MM_yyyy(1).xls and then (2), until a free name is found.
        destino = carpeta & Now.ToString("dd_MM_yyyy") & ".xls"
        Dim conter As Integer = 0
        While IO.File.Exists(destino)
            conter += 1
            destino = carpeta & Now.ToString("dd_MM_yyyy") & "(" & conter & ")" & ".xls"
        End While

        Try
            ' If saving with the explicit file format argument fails, the save is retried with
            ' Excel's default format.
            libro.SaveAs(destino, 56)
        Catch Excepcion As Exception
            libro.SaveAs(destino)
        End Try
        ' Excel is left running and visible with the saved workbook open. The variables are only
        ' cleared; the application is not closed.
        excel.visible = True
        hoja = Nothing
        libro = Nothing
        excel = Nothing
        Return "El proceso ha finalizado con éxito." & vbCrLf & "Líneas procesadas: " & datos.Length

    End Function

    Private Function ColorPadre(valor As String) As String
        ' The file is reread on every call, so once per input record. Each line is split on
        ' colons, and the part after the first colon is returned when the part before it equals
        ' valor exactly. Text after a second colon is dropped, and no match returns Nothing.
        Dim datos() As String = IO.File.ReadAllLines(My.Application.Info.DirectoryPath & "\programas\global in.txt")
        Dim campo() As String
        For linea = 0 To datos.Length - 1
            campo = datos(linea).Split(":")
            If campo.Length > 1 AndAlso campo(0) = valor Then Return campo(1)
        Next
        Return Nothing
    End Function

    Private Function colorCrotal(miColor As String) As String
        ' Matching ignores case, and any value not in the list is returned as given.
        Select Case miColor.ToUpper
            Case "Azul/Am".ToUpper : Return "Azul/Amarillo"
            Case "Amarill/Az".ToUpper : Return "Amarillo/Azul"
            Case "Blancox2".ToUpper : Return "Blanco x 2"
            Case "Verdex2".ToUpper : Return "Verde x 2"
            Case "Rojo/Ama".ToUpper : Return "Rojo/Amarillo"
            Case "Butano/Am".ToUpper : Return "Butano/Amarillo"
            Case "Blanc/But".ToUpper : Return "Blanco/Butano"
            Case "Verd/Roj".ToUpper : Return "Verde/Rojo"
            Case Else : Return miColor
        End Select
    End Function


End Class

''' <summary>
''' Converts a semicolon-separated text file into an Excel workbook built from a template. Convertir
''' reads every line, copies twenty fields per line into a two-dimensional array and rewrites the
''' date columns as dd/MM/yyyy, while reporting progress on the parent's label. It then drives Excel
''' through late-bound COM to fill and format the template sheet, and saves the result under a dated
''' name that does not collide in a Meldedor folder. colorCrotal maps abbreviated two-colour labels
''' to full names and returns any other input unchanged.
''' </summary>
Public Class Meldedor_NUEVO2
    ''' <summary>
    ''' Form whose label1 receives the progress and status text.
    ''' </summary>
    Private padre As conversiones

    Public Sub New(ByVal _padre As conversiones)
        padre = _padre
    End Sub

    Public Function Convertir(ByVal origen As String) As String
        'Comprobamos que existen los archivos necesarios
        If Not IO.File.Exists(My.Application.Info.DirectoryPath & "\programas\global in.txt") Then
            Throw New Exception("No existe el archivo de padres.")
        End If
        Dim fila() As String 'Array que almacena los valores de la linea actual
        Dim mifich() As String = System.IO.File.ReadAllLines(origen)
        Dim myExcel(mifich.Length + 1, 19) As String
        Dim indice As Integer = -1

        For n = 0 To mifich.Length - 1
            Dim mifila(19) As String
            ' The label is refreshed every 50 lines, and DoEvents lets the window repaint; for 120
            ' lines it shows 0, 50 and 100 of 120.
            If n Mod 50 = 0 Then
                Me.padre.label1.Text = "Líneas procesadas: " & n & "/" & mifich.Length
                Application.DoEvents()
            End If

            ' A plain split with no quoting, so each line needs at least 20 fields; a shorter line
            ' makes fila(19) throw and aborts the whole conversion.
            fila = mifich(n).Split(";")
            mifila(0) = fila(0)
            mifila(1) = fila(1)
            mifila(2) = fila(2)
            mifila(3) = fila(3)
            mifila(4) = fila(4)
            mifila(5) = fila(5)
            mifila(6) = fila(6)
            mifila(7) = fila(7)
            mifila(8) = fila(8)
            mifila(9) = fila(9)
            mifila(10) = fila(10)
            mifila(11) = fila(11)
            mifila(12) = fila(12)
            mifila(13) = fila(13)
            Try
                ' Parsing uses the current culture; text that cannot be parsed is copied
                ' unchanged.
                mifila(14) = DateTime.Parse(fila(14)).ToString("dd/MM/yyyy")
            Catch ex As Exception
                mifila(14) = fila(14)
            End Try

            ' Columns 15 and 16 are filled only when column 15 is non-empty; otherwise both stay
            ' Nothing, even if column 16 has text.
            If fila(15) <> "" Then
                Try
                    mifila(15) = DateTime.Parse(fila(15)).ToString("dd/MM/yyyy")
                Catch ex As Exception
                    mifila(15) = fila(15)
                End Try
                Try
                    mifila(16) = DateTime.Parse(fila(16)).ToString("dd/MM/yyyy")
                Catch ex As Exception
                    mifila(16) = fila(16)
                End Try
            End If

            ' Same rule for columns 17 and 18, keyed on column 17.
            If fila(17) <> "" Then
                Try
                    mifila(17) = DateTime.Parse(fila(17)).ToString("dd/MM/yyyy")
                Catch ex As Exception
                    mifila(17) = fila(17)
                End Try
                Try
                    mifila(18) = DateTime.Parse(fila(18)).ToString("dd/MM/yyyy")
                Catch ex As Exception
                    mifila(18) = fila(18)
                End Try
            End If
            Try
                mifila(19) = DateTime.Parse(fila(19)).ToString("dd/MM/yyyy")
            Catch ex As Exception
                mifila(19) = fila(19)
            End Try

            indice += 1
            For c = 0 To mifila.Length - 1
                myExcel(indice, c) = mifila(c)
            Next
        Next
        Me.padre.label1.Text = "Preparando fichero Excel"
        Dim xls = CreateObject("Excel.Application")
        Dim libro = xls.Workbooks.Open(My.Application.Info.DirectoryPath & "\Data\PlanMelvezo_NUEVO2.xls")
        Dim hoja = libro.Worksheets(1)
        ' B to U is 20 columns, one per mifila field, starting at row 4; three input lines give
        ' indice 2 and the range B4:U6.
        Dim rango = hoja.Range("B" & 4 & ":U" & (4 + indice))

        ' With no input lines nothing is written; the array has spare rows beyond the range, and
        ' only the part that fits the range is written.
        If indice > -1 Then
            rango.Value = myExcel
        End If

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

        ' The destination is read from settings.ini, section General, key Destino, with a
        ' Documents subfolder as the default; Meldedor is then appended with exactly one
        ' separating backslash.
        Dim myDir As String = iniaccess.INIRead(My.Application.Info.DirectoryPath & "\settings.ini", "General", "Destino", My.Computer.FileSystem.SpecialDirectories.MyDocuments & "\Miveto\Unitransfer")

        If myDir.EndsWith("\") Then
            myDir &= "Meldedor\"
        Else
            myDir &= "\Meldedor\"
        End If

        If Not IO.Directory.Exists(myDir) Then
            Try
                IO.Directory.CreateDirectory(myDir)
            Catch ex As Exception
                ' Excel is shown with the filled, unsaved workbook open so the user can save it by
                ' hand.
                xls.visible = True
                hoja = Nothing
                libro = Nothing
                xls = Nothing
                Return "Error al crear la carpeta de destino." & vbNewLine & "Guardar archivo manualmente."
            End Try
        End If


        ' If the dated name exists, (1), (2) and so on are appended until a free name is found,
        ' e.g. dd_MM_yyyy(1).xls.
        Dim myFich As String = myDir & Now.ToString("dd_MM_yyyy") & ".xls"
        Dim i As Integer = 0
        While True
            If Not IO.File.Exists(myFich) Then
                Exit While
            End If
            i += 1
            myFich = myDir & Now.ToString("dd_MM_yyyy") & "(" & i & ").xls"
        End While

        Try
            ' If saving with format code 56 fails, it retries with Excel's default format.
            libro.SaveAs(myFich, 56)
        Catch ex As Exception
            libro.SaveAs(myFich)
        End Try

        ' Excel is left visible and running; only the references are released here.
        xls.visible = True
        hoja = Nothing
        libro = Nothing
        xls = Nothing

        ' The reported count is the number of input lines.
        Return "El proceso ha finalizado con éxito." & vbNewLine & "Líneas procesadas: " & mifich.Length
    End Function

    Private Function colorCrotal(ByVal miColor As String) As String
        ' Both sides are upper-cased, so matching ignores case; "verdex2" returns "Verde x 2".
        Select Case miColor.ToUpper
            Case "Azul/Am".ToUpper
                Return "Azul/Amarillo"
            Case "Amarill/Az".ToUpper
                Return "Amarillo/Azul"
            Case "Blancox2".ToUpper
                Return "Blanco x 2"
            Case "Verdex2".ToUpper
                Return "Verde x 2"
            Case "Rojo/Ama".ToUpper
                Return "Rojo/Amarillo"
            Case "Butano/Am".ToUpper
                Return "Butano/Amarillo"
            Case "Blanc/But".ToUpper
                Return "Blanco/Butano"
            Case "Verd/Roj".ToUpper
                Return "Verde/Rojo"
            Case Else
                Return miColor
        End Select
    End Function
End Class

''' <summary>
''' Reads a semicolon-separated text file, rearranges and reformats each line into fourteen columns,
''' and writes them into an Excel template opened through late-bound COM automation. The workbook is
''' then saved under a date-based name in a destination folder taken from settings.ini. Convertir
''' does all of this in order, reporting progress on the parent form's label1, while colorCrotal
''' expands abbreviated colour names. Excel is left open and visible afterwards.
''' </summary>
Public Class Meldedor_NUEVO
    Dim padre As conversiones
    Sub New(ByVal _padre As conversiones)
        padre = _padre
    End Sub
    Public Function Convertir(ByVal origen As String) As String
        ' comprobamos que exista el archivo
        If Not System.IO.File.Exists(My.Application.Info.DirectoryPath + "\programas\global in.txt") Then
            Throw New Exception("No existe el archivo de padres.")
        End If

        Dim miInput() As String = IO.File.ReadAllLines(origen)
        ' Column indexes 0 to 13 map to sheet columns B to O; the spare rows stay Nothing.
        Dim miOutput(miInput.Length + 1, 13) As String
        ' Index of the last filled row, so -1 means nothing was written.
        Dim iOutput = -1

        For i As Integer = 0 To (miInput.Length - 1)
            Dim linea(13) As String

            ' Every 50 lines the label is refreshed and DoEvents lets the form repaint; with 120
            ' lines it shows 0, 50 and 100.
            If i Mod 50 = 0 Then
                padre.label1.Text = "Líneas procesadas: " & i & "/" & miInput.Length
                Application.DoEvents()
            End If

            ' Each line needs at least 15 fields, up to sp(14), or the index throws and ends the
            ' conversion; field 1 is never copied and fields 2 and 3 swap places.
            Dim sp() As String = miInput(i).Split(";"c)
            linea(0) = sp(0)
            linea(1) = sp(3)
            linea(2) = sp(2)
            linea(3) = sp(4)
            linea(4) = colorCrotal(sp(5))
            linea(5) = sp(6)
            linea(6) = sp(7)
            linea(7) = sp(8)
            linea(8) = sp(9)
            linea(9) = sp(10)
            Try
                ' A parsable date is rewritten as day/month/year in the current culture; anything
                ' else is kept as raw text.
                linea(10) = DateTime.Parse(sp(11)).ToString("dd/MM/yyyy")
            Catch ex As Exception
                linea(10) = sp(11)
            End Try
            ' When field 12 is empty, fields 12 and 13 are skipped and their cells stay blank.
            If sp(12) <> "" Then
                Try
                    linea(11) = DateTime.Parse(sp(12)).ToString("dd/MM/yyyy")
                Catch ex As Exception
                    linea(11) = sp(12)
                End Try
                Try
                    linea(12) = DateTime.Parse(sp(13)).ToString("dd/MM/yyyy")
                Catch ex As Exception
                    linea(12) = sp(13)
                End Try
            End If
            Try
                linea(13) = DateTime.Parse(sp(14)).ToString("dd/MM/yyyy")
            Catch ex As Exception
                linea(13) = sp(14)
            End Try

            iOutput += 1
            For j As Integer = 0 To linea.Length - 1
                miOutput(iOutput, j) = linea(j)
            Next
        Next

        ' iniciamos Excel
        padre.label1.Text = "Preparando fichero Excel"
        Dim oExcel As Object = CreateObject("Excel.Application")
        Dim oBook As Object = oExcel.Workbooks.Open(My.Application.Info.DirectoryPath + "\Data\PlanLgns_NUEVO2.xls")
        Dim oSheet As Object = oBook.Worksheets(1)
        ' With N input lines iOutput is N-1, so the range covers rows 4 to N+3; 10 lines give
        ' B4:O13.
        Dim rango As Object = oSheet.Range("B" & 4 & ":O" & iOutput + 4)
        ' Writing is skipped when there are no lines, but the formatting below still runs.
        If iOutput > -1 Then rango.Value = miOutput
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
        ' Diagonal borders are cleared; left, right and inside vertical lines are medium, bottom
        ' and inside horizontal lines are thin.
        With rango.Borders(5)
            .LineStyle = 0
        End With
        With rango.Borders(6)
            .LineStyle = 0
        End With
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
        ' The Documents-based path is passed to INIRead as the fallback value.
        Dim carpetaDestino As String = INIAccess.INIRead(My.Application.Info.DirectoryPath & "\settings.ini", "General", "Destino", My.Computer.FileSystem.SpecialDirectories.MyDocuments & "\Miveto\Unitransfer")
        ' Ensures exactly one backslash before the Meldedor subfolder.
        If carpetaDestino.EndsWith("\") Then
            carpetaDestino = carpetaDestino & "Meldedor\"
        Else
            carpetaDestino = carpetaDestino & "\Meldedor\"
        End If

        If Not System.IO.Directory.Exists(carpetaDestino) Then
            Try
                System.IO.Directory.CreateDirectory(carpetaDestino)
            Catch ex As Exception
                ' The workbook stays unsaved in a visible Excel so the user can save it by hand.
                oExcel.visible = True
                oSheet = Nothing
                oBook = Nothing
                oExcel = Nothing
                Return "Error al crear la carpeta de destino." & vbNewLine & "Guardar archivo manualmente."
            End Try
        End If
        Dim fich As String = carpetaDestino & Now.ToString("dd_MM_yyyy") & ".xls"
        Dim index As Integer = 0
        ' A clashing name gets (1), (2) and so on until a free one is found.
        While System.IO.File.Exists(fich)
            index += 1
            fich = carpetaDestino & Now.ToString("dd_MM_yyyy") & "(" & index & ").xls"
        End While

        Try
            ' Format 56 is the Excel 97-2003 .xls format; if that fails, the call is retried with
            ' the default format.
            oBook.SaveAs(fich, 56)
        Catch ex As Exception
            oBook.SaveAs(fich)
        End Try
        ' Clearing the variables does not quit Excel; the saved workbook stays open for the user.
        oExcel.visible = True
        oSheet = Nothing
        oBook = Nothing
        oExcel = Nothing

        Return "El proceso ha finalizado con éxito." & vbNewLine & "Líneas procesadas: " & miInput.Length
    End Function
    Private Function colorCrotal(ByVal miColor As String) As String
        ' Both sides are uppercased, so matching ignores case; an unknown value comes back
        ' unchanged.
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

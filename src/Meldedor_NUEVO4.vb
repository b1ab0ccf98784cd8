''' <summary>
''' Converts one semicolon-separated export into a copy of the PlanLgns_NUEVO4.xls template, saved
''' in the Meldedor subfolder of the destination.
''' </summary>
Public Class Meldedor_NUEVO4
    ''' <summary>
    ''' Owner form whose label1 receives progress text.
    ''' </summary>
    Dim padre As conversiones

    Public Sub New(ByVal _padre As conversiones)
        padre = _padre
    End Sub

    ''' <summary>
    ''' Reads origen into a grid, writes it into the template workbook from B5 onwards, and saves it
    ''' under a dated name. It returns a message, and a folder that cannot be created also yields a
    ''' message rather than an exception.
    ''' </summary>
    Public Function Convertir(ByVal origen As String) As String
        ' Stops before any work unless programas\global in.txt exists beside the executable.
        If Not IO.File.Exists(My.Application.Info.DirectoryPath & "\programas\global in.txt") Then
            Throw New Exception("No existe el archivo de padres.")
        End If
        Dim Lineas As String()
        Dim Linea As String()

        Lineas = IO.File.ReadAllLines(origen)

        Dim miExcel(,) As String
        Dim tmplinea As String()
        ' Rows run from 0 to Lineas.Length + 1 and columns from 0 to 19; only rows 0 to contador
        ' and columns 0 to 15 fall inside the target range.
        ReDim miExcel(Lineas.Length + 1, 19)
        Dim contador As Integer = -1

        For z = 0 To Lineas.Length - 1
            ' A fresh 20-slot row for each line, of which slots 0 to 15 are filled; every line,
            ' blank ones included, must split into at least 16 fields or the indexing throws.
            ReDim tmplinea(19)
            If z Mod 50 = 0 Then
                padre.label1.Text = "Líneas procesadas: " & z & "/" & Lineas.Length
                Application.DoEvents()
            End If
            Linea = Lineas(z).Split(";")
            tmplinea(0) = Formato_Chip(Linea(0))
            ' Año inserts a dot after the first character, e.g. 2015 becomes 2.015.
            tmplinea(1) = Año(Linea(1))
            tmplinea(2) = Linea(2)
            tmplinea(3) = Linea(3)
            tmplinea(4) = Linea(4)
            tmplinea(5) = Linea(5)
            tmplinea(6) = Linea(6)
            tmplinea(7) = Linea(7)
            tmplinea(8) = Linea(8)
            tmplinea(9) = Linea(9)
            tmplinea(10) = Linea(10)
            ' Fields 11 to 15 are parsed with the current culture and rewritten as dd/MM/yyyy;
            ' text that does not parse is kept unchanged.
            Try
                tmplinea(11) = Date.Parse(Linea(11)).ToString("dd/MM/yyyy")
            Catch ex As Exception
                tmplinea(11) = Linea(11)
            End Try

            Try
                tmplinea(12) = Date.Parse(Linea(12)).ToString("dd/MM/yyyy")
            Catch ex As Exception
                tmplinea(12) = Linea(12)
            End Try
            Try
                tmplinea(13) = Date.Parse(Linea(13)).ToString("dd/MM/yyyy")
            Catch ex As Exception
                tmplinea(13) = Linea(13)
            End Try
            Try
                tmplinea(14) = Date.Parse(Linea(14)).ToString("dd/MM/yyyy")
            Catch ex As Exception
                tmplinea(14) = Linea(14)
            End Try
            Try
                tmplinea(15) = Date.Parse(Linea(15)).ToString("dd/MM/yyyy")
            Catch ex As Exception
                tmplinea(15) = Linea(15)
            End Try
            ' Raised once per line, so after the loop it is Lineas.Length - 1, the last filled
            ' row.
            contador += 1
            For crot = 0 To tmplinea.Length - 1
                miExcel(contador, crot) = tmplinea(crot)
            Next
        Next

        padre.label1.Text = "Preparando fichero Excel"
        Dim objApp As Object
        Dim objLibro As Object
        Dim objHojaOperaciones As Object
        Dim Rango As Object

        ' Late-bound automation: Excel must be installed, and each member call below is resolved
        ' at run time.
        objApp = CreateObject("Excel.Application")
        ' The template is only opened; results go to a new file through SaveAs, so the template
        ' file itself is not written to.
        objLibro = objApp.Workbooks.Open(My.Application.Info.DirectoryPath & "\Data\PlanLgns_NUEVO4.xls")
        objHojaOperaciones = objLibro.Worksheets(1)
        ' Data starts at row 5; e.g. 3 lines leave contador at 2, giving B5:Q7. Excel fills the 16
        ' columns from the left of the array. With no lines contador stays -1 and no values are
        ' written.
        Rango = objHojaOperaciones.Range("B" & 5 & ":Q" & contador + 5)
        If contador > -1 Then Rango.Value = miExcel

        ' Formatting runs even when no values were written; with contador at -1 the address is
        ' B5:Q4, which Excel treats as rows 4 and 5.
        With Rango
            .HorizontalAlignment = -4108
            .VerticalAlignment = -4107
            .WrapText = False
            .Orientation = 0
            .AddIndent = False
            .IndentLevel = 0
            .ShrinkToFit = False
            .ReadingOrder = -5002
        End With

        ' Border settings apply to the range as a whole, selected by index in its Borders
        ' collection.
        Rango.Borders(5).LineStyle = 0
        Rango.Borders(6).LineStyle = 0
        With Rango.Borders(7)
            .LineStyle = 1
            .ColorIndex = 0
            .TintAndShade = 0
            .Weight = -4138
        End With
        With Rango.Borders(9)
            .LineStyle = 1
            .ColorIndex = 0
            .TintAndShade = 0
            .Weight = 2
        End With
        With Rango.Borders(10)
            .LineStyle = 1
            .ColorIndex = 0
            .TintAndShade = 0
            .Weight = -4138
        End With
        With Rango.Borders(11)
            .LineStyle = 1
            .ColorIndex = 0
            .TintAndShade = 0
            .Weight = -4138
        End With
        With Rango.Borders(12)
            .LineStyle = 1
            .ColorIndex = 0
            .TintAndShade = 0
            .Weight = 2
        End With

        Dim RutaCarpetaDestino As String
        ' Same Destino lookup as in LaRioja, with a Meldedor subfolder appended.
        RutaCarpetaDestino = InIAccess.INIRead(My.Application.Info.DirectoryPath & "\settings.ini", "General", "Destino", My.Computer.FileSystem.SpecialDirectories.MyDocuments & "\Miveto\Unitransfer")
        If RutaCarpetaDestino.EndsWith("\") Then
            RutaCarpetaDestino = RutaCarpetaDestino & "Meldedor\"
        Else
            RutaCarpetaDestino = RutaCarpetaDestino & "\Meldedor\"
        End If

        If Not IO.Directory.Exists(RutaCarpetaDestino) Then
            ' On failure Excel is made visible with the filled, unsaved workbook so it can be
            ' saved by hand, and a message is returned instead of an exception.
            Try
                IO.Directory.CreateDirectory(RutaCarpetaDestino)
            Catch ex As Exception
                objApp.visible = True
                objHojaOperaciones = Nothing
                objLibro = Nothing
                objApp = Nothing
                Return "Error al crear la carpeta de destino." & vbCrLf & "Guardar archivo manualmente."
            End Try
        End If

        Dim RutaArchivoDestino As String
        RutaArchivoDestino = RutaCarpetaDestino & Now.ToString("dd_MM_yyyy") & ".xls"
        Dim NumeroCopia As Integer = 0
        ' Tries dd_MM_yyyy(1).xls, (2) and so on until a name is free.
        While System.IO.File.Exists(RutaArchivoDestino)
            NumeroCopia += 1
            RutaArchivoDestino = RutaCarpetaDestino & Now.ToString("dd_MM_yyyy") & "(" & NumeroCopia & ").xls"
        End While

        Try
            ' If saving with the explicit format argument fails, the save is retried with Excel's
            ' default format; an error there propagates.
            objLibro.SaveAs(RutaArchivoDestino, 56)
        Catch ex As Exception
            objLibro.SaveAs(RutaArchivoDestino)
        End Try

        ' Excel stays open and visible with the saved workbook; clearing the variables only drops
        ' this method's references.
        objApp.visible = True
        objHojaOperaciones = Nothing
        objLibro = Nothing
        objApp = Nothing
        ' Reports every line of origen.
        Return "El proceso ha finalizado con éxito." & vbCrLf & "Líneas procesadas: " & Lineas.Length
    End Function

    ''' <summary>
    ''' Expands abbreviated colour names case-insensitively, e.g. verdex2 gives Verde x 2; unknown
    ''' values are returned unchanged.
    ''' </summary>
    Private Function colorCrotal(ByVal miColor As String) As String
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

    Private Function Formato_Chip(ByVal chip As String) As String
        ' Replaces a leading 724 with ES, e.g. 724012345 becomes ES012345; other values pass
        ' through.
        If chip.StartsWith("724") Then
            Return "ES" & chip.Substring(3)
        Else
            Return chip
        End If
    End Function

    Private Function Año(ByVal Año_Nac As String) As String
        ' Needs at least one character; an empty string makes Substring throw.
        Return Año_Nac.Substring(0, 1) & "." & Año_Nac.Substring(1)
    End Function

End Class

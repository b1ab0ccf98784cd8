''' <summary>
''' Converts a semicolon-separated text file into a formatted Excel workbook built from a template
''' and saved under a configured destination folder. Convertir maps each input line to a 44-cell
''' row, which passes through colorCrotal for the tag colour and through ColorPadre for the father's
''' colour. Rows that have a sale date in field 35 are kept apart, sorted by their bulletin number,
''' written below the other rows and shaded. The caller's form is used only to show progress text
''' while this runs.
''' </summary>
Public Class Meldedor2
    ''' <summary>
    ''' Form whose label1 receives progress messages; Convertir touches it, so it must be set
    ''' through the constructor first.
    ''' </summary>
    Dim padre As conversiones
    Sub New(ByVal _padre As conversiones)
        padre = _padre
    End Sub
    Public Function Convertir(ByVal origen As String) As String
        ' ColorPadre reads this file once per input line, so the conversion stops before any work
        ' when the file is missing.
        If Not IO.File.Exists(My.Application.Info.DirectoryPath & "\programas\global in.txt") Then Throw New System.Exception("No existe el archivo de crotales.")
        Dim fichero As String() = IO.File.ReadAllLines(origen)
        ' Both arrays have room for every line, because each line lands in exactly one of them; 44
        ' columns match the template range B:AS.
        Dim aEnviar(fichero.Length + 1, 43) As String
        Dim aEnviar_aux(fichero.Length + 1, 43) As String
        ' Each counter holds the index of the last filled row, so -1 means its array is still
        ' empty.
        Dim num_linea As Integer = -1, num_vienede As Integer = -1
        For linea As Integer = 0 To fichero.Length - 1
            Dim aBuscar(43) As String
            Dim vieneDe As Boolean = False
            ' Every 50 lines the label is updated, and DoEvents lets the form repaint during the
            ' long loop.
            If linea Mod 50 = 0 Then padre.label1.Text = "Líneas procesadas: " & linea & "/" & fichero.Length : Application.DoEvents()
            ' Field 42 is always read, so a line needs at least 43 fields, or 45 when field 35 is
            ' filled; shorter lines raise an index error and end the conversion.
            Dim partes = fichero(linea).Split(";"c)
            aBuscar(0) = partes(0) 'nro animal = 1
            'Fecha de nacimiento
            Try : aBuscar(1) = Date.Parse(partes(1)).ToString("dd/MM/yyyy") : Catch ex As Exception : aBuscar(1) = partes(1) : End Try
            aBuscar(2) = partes(3) 'Sexo
            aBuscar(3) = partes(2) ' Raza
            aBuscar(4) = partes(4) 'Capa
            aBuscar(5) = colorCrotal(partes(5)) 'Color crotal
            aBuscar(6) = partes(11) 'Nro explotación
            aBuscar(7) = partes(6) 'Nr0 identificación
            aBuscar(8) = partes(7) 'Nro revisión
            aBuscar(9) = partes(24).ToUpper 'Procedencia
            aBuscar(10) = ColorPadre(partes(8)) 'p25 -  Color Padre
            aBuscar(11) = partes(9) 'p26 - Nº padre
            aBuscar(12) = partes(10) 'p27 - Crotal padre
            ' A non-empty field 35 marks the line as a sale row, and this Date.Parse has no
            ' fallback, so bad text here throws.
            If partes(35) <> "" Then 'columna = 36
                vieneDe = True
                aBuscar(13) = Date.Parse(partes(35)).ToString("dd/MM/yyyy") 'fecha venta
                aBuscar(14) = partes(36) 'nº boletín venta = 37
                aBuscar(15) = partes(37) 'nº transporte venta = 38
                aBuscar(16) = partes(44) 'tipo transportista venta = 44
            End If
            ' Same pattern as the birth date: a parseable date is rewritten as dd/MM/yyyy, while
            ' anything else, including an empty field, is copied unchanged.
            Try : aBuscar(17) = Date.Parse(partes(42)).ToString("dd/MM/yyyy") : Catch ex As Exception : aBuscar(17) = partes(42) : End Try
            aBuscar(18) = partes(12) 'nro guía entrada = 13
            If partes(13) <> "" Then
                aBuscar(19) = Date.Parse(partes(13)).ToString("dd/MM/yyyy") 'fecha entrada = 14
                aBuscar(20) = partes(14) 'nro traslado de salida = 15
            End If
            Try : aBuscar(21) = Date.Parse(partes(30)).ToString("dd/MM/yyyy") : Catch ex As Exception : aBuscar(21) = partes(30) : End Try
            aBuscar(22) = partes(31) 'nro guía 2 = 32
            Try : aBuscar(23) = Date.Parse(partes(32)).ToString("dd/MM/yyyy") : Catch ex As Exception : aBuscar(23) = partes(32) : End Try 'fecha llegada = 33
            Try : aBuscar(24) = Date.Parse(partes(33)).ToString("dd/MM/yyyy") : Catch ex As Exception : aBuscar(24) = partes(33) : End Try 'fecha salida = 34
            Try : aBuscar(25) = Date.Parse(partes(34)).ToString("dd/MM/yyyy") : Catch ex As Exception : aBuscar(25) = partes(34) : End Try
            Try : aBuscar(26) = Date.Parse(partes(16)).ToString("dd/MM/yyyy") : Catch ex As Exception : aBuscar(26) = partes(16) : End Try 'fecha inicio  = 17
            aBuscar(27) = partes(17) 'nro traslado = 18
            ' The transfer block fills cells 28 to 33 only when field 17 has a value; otherwise
            ' those cells stay Nothing.
            If partes(17) <> "" Then 'pertenece a traslado
                Try : aBuscar(28) = Date.Parse(partes(17)).ToString("dd/MM/yyyy") : Catch ex As Exception : aBuscar(28) = partes(17) : End Try 'fecha traslado = 18
                aBuscar(29) = partes(18) 'nro guía = 19
                aBuscar(30) = partes(19) 'nro contenedor = 20
                aBuscar(31) = partes(20) 'mareante = 21
                aBuscar(32) = partes(21) 'naviera = 22
                aBuscar(33) = partes(22) 'nro precinto = 23
            End If
            If partes(25) <> "" Then 'pertenece a comercial
                aBuscar(34) = Date.Parse(partes(25)).ToString("dd/MM/yyyy")
                aBuscar(35) = partes(27)
                aBuscar(36) = partes(28)
                aBuscar(37) = partes(26)
                aBuscar(38) = partes(29)
                aBuscar(39) = partes(23)
            End If
            aBuscar(40) = partes(38) 'tipo traslado
            aBuscar(41) = partes(40) 'tratamiento
            aBuscar(42) = partes(39) 'pais origen
            aBuscar(43) = partes(41) 'transportista
            'Cargar potros en matriz
            If vieneDe Then
                Dim pos As Integer = 0
                ' Finds the insertion index that keeps aEnviar_aux ordered by cell 14 using string
                ' comparison, so "100" sorts before "20". Example: with rows "20","35" and a new
                ' "30", the loop stops at i=1 with pos=1.
                If num_vienede = -1 Then
                    pos = 0
                ElseIf num_vienede = 0 Then 'hay uno
                    Dim ultimo = aEnviar_aux(0, 14)
                    If aBuscar(14) < ultimo Then pos = 0 Else pos = 1
                Else
                    For i As Integer = 0 To num_vienede
                        Dim act = aEnviar_aux(i, 14)
                        pos = i + 1
                        If aBuscar(14) < act Then pos = i : Exit For
                    Next
                End If
                'Hay que desplazar todo el contenido un posición completa, hasta la pos
                num_vienede += 1
                ' Shifts rows pos..old last down by one, starting from the bottom so no row is
                ' overwritten before it is copied; in the example row 1 ("35") moves to row 2.
                For pot As Integer = num_vienede To pos + 1 Step -1
                    For col As Integer = 0 To 43
                        aEnviar_aux(pot, col) = aEnviar_aux(pot - 1, col)
                    Next col
                Next pot
                'Copiar en su posición correspondiente
                For j As Integer = 0 To aBuscar.Length - 1
                    aEnviar_aux(pos, j) = aBuscar(j)
                Next
            Else
                ' Rows without a sale date keep their input order.
                num_linea += 1
                For j As Integer = 0 To aBuscar.Length - 1
                    aEnviar(num_linea, j) = aBuscar(j)
                Next
            End If
        Next
        padre.label1.Text = "Preparando fichero Excel"
        Dim oExcel As Object = CreateObject("Excel.Application")
        Dim oBooks As Object = oExcel.Workbooks.Open(My.Application.Info.DirectoryPath & "\Data\PlanLgns2.xls")
        Dim oSheet As Object = oBooks.Worksheets(1)
        ' Rows 0..num_linea go to sheet rows 4..num_linea+4; for example, num_linea=2 gives
        ' B4:AS6.
        Dim rango As Object = oSheet.Range("B" & 4 & ":AS" & num_linea + 4)
        If num_linea > -1 Then rango.Value = aEnviar
        ' Sale rows start right after the plain rows. With num_linea=2 and num_vienede=1 this is
        ' B7:AS8, and only the top rows of the larger array that fit the range are written.
        Dim rango2 As Object = oSheet.Range("B" & (4 + num_linea + 1) & ":AS" & num_linea + 1 + num_vienede + 4)
        If num_vienede > -1 Then rango2.Value = aEnviar_aux
        ' Covers every written row, plain and sale, so alignment and borders apply to the whole
        ' block; in the example this is B4:AS8.
        rango = oSheet.Range("B" & 4 & ":AS" & num_linea + num_vienede + 4 + 1)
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
        ' Shading applies only to rango2, so it is skipped when there are no sale rows.
        If num_vienede > -1 Then
            'Escribir el color SOMBREADO
            With rango2.Interior
                .Pattern = 1
                .PatternColorIndex = -4105
                .ThemeColor = 1
                .TintAndShade = -0.25
                .PatternTintAndShade = 0
            End With
        End If
        ' Destination folder from settings.ini, falling back to a folder under My Documents when
        ' the key is absent.
        Dim aGuardar As String = iniaccess.INIRead(My.Application.Info.DirectoryPath & "\settings.ini", "General", "Destino", My.Computer.FileSystem.SpecialDirectories.MyDocuments & "\Miveto\Unitransfer")
        ' Ensures exactly one separator before the Meldedor subfolder.
        If aGuardar.EndsWith("\") Then aGuardar &= "Meldedor\" Else aGuardar &= "\Meldedor\"
        ' If the folder cannot be created, Excel is shown with the unsaved workbook and a message
        ' asks the user to save it manually.
        If Not IO.Directory.Exists(aGuardar) Then Try : IO.Directory.CreateDirectory(aGuardar) : Catch ex As Exception : oExcel.visible = True : oSheet = Nothing : oBooks = Nothing : oExcel = Nothing : Return "Error al crear la carpeta de destino." & vbCrLf & "Guardar archivo manualmente." : End Try
        Dim archivo As String = aGuardar & Now.ToString("dd_MM_yyyy") & ".xls"
        Dim ind As Integer = 0
        ' Adds "(1)", "(2)" and so on to the date-based name until the name is unused, so earlier
        ' exports are never overwritten.
        While IO.File.Exists(archivo) : ind += 1 : archivo = aGuardar & Now.ToString("dd_MM_yyyy") & "(" & ind & ")" & ".xls" : End While
        Try
            ' Tries the save with an explicit file format, then retries with Excel's default
            ' format if that call fails.
            oBooks.SaveAs(archivo, 56)
        Catch ex As Exception
            oBooks.SaveAs(archivo)
        End Try
        ' Excel is left open and visible for the user; the references are only dropped, and Quit
        ' is not called.
        oExcel.visible = True
        oSheet = Nothing : oBooks = Nothing : oExcel = Nothing
        ' The reported count is the number of input lines, covering both plain and sale rows.
        Return "El proceso ha finalizado con éxito." & vbCrLf & "Líneas procesadas: " & fichero.Length
    End Function
    Private Function ColorPadre(ByVal valor As String) As String
        ' Reads lines of the form key:value and returns the first value whose key equals valor
        ' exactly; lines without a colon are skipped, and Nothing is returned when no key matches.
        Dim ficheroP As String() = System.IO.File.ReadAllLines(My.Application.Info.DirectoryPath & "\programas\global in.txt")
        For i As Integer = 0 To ficheroP.Length - 1
            Dim p() = ficheroP(i).Split(":"c)
            If p.Length > 1 AndAlso p(0) = valor Then
                Return p(1)
            End If
        Next
        Return Nothing
    End Function
    Private Function colorCrotal(ByVal miColor As String) As String
        ' Comparison is case-insensitive because both sides are upper-cased, so "verdex2" gives
        ' "Verde x 2"; unknown codes pass through unchanged.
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

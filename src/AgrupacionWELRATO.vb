''' <summary>
''' Builds an Excel workbook from a semicolon-separated source file and the log file that RutaDelLog
''' pairs with it. Convertir picks an unused dated .xls path in an "Agrupación WELRATO" folder under
''' the configured destination. It then joins each source line to the log by its first field to get
''' weights and observations. Each of a line's two birth field groups adds zero, one or two rows to
''' a string matrix under a header row. The matrix is then written into a late-bound Excel instance,
''' which saves and shows the workbook, while padre.label1 reports progress.
''' </summary>
Public Class AgrupacionWELRATO
    Private padre As conversiones

    Public Sub New(ByVal _padre As conversiones)
        Me.padre = _padre
    End Sub


    Public Function Convertir(ByVal ruta As String) As String
        ' Falls back to Miveto\Unitransfer under My Documents when settings.ini has no Destino
        ' key; the slash check below leaves exactly one separator before the subfolder either way.
        Dim directorio As String = iniaccess.INIRead(My.Application.Info.DirectoryPath & "\settings.ini", "General", "Destino", My.Computer.FileSystem.SpecialDirectories.MyDocuments + "\Miveto\Unitransfer")
        If directorio.EndsWith("\") Then
            directorio += "Agrupación WELRATO\"
        Else
            directorio += "\Agrupación WELRATO\"
        End If
        If Not IO.Directory.Exists(directorio) Then
            Try
                IO.Directory.CreateDirectory(directorio)
            Catch ex As Exception
                Dim fileerror As New MsgBoxError("No se puede crear la carpeta de destino.")
                fileerror.ShowDialog()
                ' Leaves without setting a result, so the caller gets Nothing instead of a status
                ' string.
                Exit Function
            End Try
        End If
        Dim archivo As String = directorio & Date.Now.ToString("yyyyMMdd") & ".xls"
        Dim i As Integer = 0
        ' Picks the first free name: if the dated file and its (1) variant exist, the loop stops
        ' at (2). The counter i is then reused as the line index.
        While IO.File.Exists(archivo)
            i += 1
            archivo = directorio & Date.Now.ToString("yyyyMMdd") & "(" & i & ").xls"
        End While

        Dim lineas As String() = IO.File.ReadAllLines(ruta)
        Dim lineaslog As String() = IO.File.ReadAllLines(RutaDelLog(ruta))

        'saco todos los datos
        Dim matriz(lineas.Length * 4, 6) As String
        ' Row 0 holds headers, and each source line adds at most four rows, so 4n+1 rows always
        ' fit; m is the next free row and lcor counts the data rows.
        matriz(0, 0) = "Oveja"
        matriz(0, 1) = "Número de crías"
        matriz(0, 2) = "Vivos"
        matriz(0, 3) = "Fecha de parto"
        matriz(0, 4) = "Peso"
        matriz(0, 5) = "Observaciones"
        Dim m As Integer = 1
        Dim l As Integer = 0, lcor As Integer = 0
        For i = 0 To lineas.Length - 1
            l += 1
            ' The label is refreshed and the UI pumped only every 10th line, so the loop stays
            ' fast but the window still responds.
            If l Mod 10 = 0 Then
                padre.label1.Text = "Procesando línea: " & l
                System.Windows.Forms.Application.DoEvents()
            End If

            Dim os As String() = lineas(i).Split(";"c)
            Dim numEJ As String = os(0)
            Dim numeroParto As String = os(2)
            Dim nVivos As String = os(3)
            Dim fechaparto As String = os(4)
            Dim numeroParto2 As String = os(5)
            Dim nVivos2 As String = os(6)
            Dim fechaparto2 As String = os(7)

            Dim peso As String = ""
            Dim obs As String = ""
            Dim peso2 As String = ""
            Dim obs2 As String = ""

            Dim peso3 As String = ""
            Dim obs3 As String = ""
            Dim peso4 As String = ""
            Dim obs4 As String = ""

            ' Scans the whole log for a first field equal to the ewe number. If several lines
            ' match, the last one wins; with no match, all weights and observations stay empty.
            For j = 0 To lineaslog.Length - 1
                Dim os2 As String() = lineaslog(j).Split(";"c)
                If os2(0) = numEJ Then
                    peso = os2(4)
                    obs = os2(5)
                    peso2 = os2(8)
                    obs2 = os2(9)

                    peso3 = os2(12)
                    obs3 = os2(13)
                    peso4 = os2(16)
                    obs4 = os2(17)
                End If
            Next

            ' A count that fails to parse is treated as 2. A count of 2 adds a second row, any
            ' other positive count adds one row, and zero or less adds none. Example: count "2"
            ' writes rows using log fields 4/5 and then 8/9.
            If Not fechaparto = "" Then 'es un parto, pueden ser 2 o 3 registros
                Dim int As Integer
                Try
                    int = Integer.Parse(numeroParto)
                Catch ex As Exception
                    int = 2
                End Try
                If int > 0 Then
                    matriz(m, 0) = numEJ
                    matriz(m, 1) = numeroParto
                    matriz(m, 2) = nVivos
                    matriz(m, 3) = fechaparto
                    matriz(m, 4) = peso
                    matriz(m, 5) = obs
                    lcor += 1
                    m += 1 'primer parto
                    If int = 2 Then 'son dos partos
                        matriz(m, 0) = numEJ
                        matriz(m, 1) = numeroParto
                        matriz(m, 2) = nVivos
                        matriz(m, 3) = fechaparto
                        matriz(m, 4) = peso2
                        matriz(m, 5) = obs2

                        lcor += 1
                        m += 1
                    End If
                End If
            End If
            ' The second birth group follows the same rule, using log fields 12/13 and 16/17.
            If Not fechaparto2 = "" Then
                Dim int2 As Integer
                Try
                    int2 = Integer.Parse(numeroParto2)
                Catch ex As Exception
                    int2 = 2
                End Try
                If int2 > 0 Then
                    matriz(m, 0) = numEJ
                    matriz(m, 1) = numeroParto2
                    matriz(m, 2) = nVivos2
                    matriz(m, 3) = fechaparto2
                    matriz(m, 4) = peso3
                    matriz(m, 5) = obs3
                    lcor += 1
                    m += 1
                    If int2 = 2 Then
                        matriz(m, 0) = numEJ
                        matriz(m, 1) = numeroParto2
                        matriz(m, 2) = nVivos2
                        matriz(m, 3) = fechaparto2
                        matriz(m, 4) = peso4
                        matriz(m, 5) = obs4
                        lcor += 1
                        m += 1
                    End If
                End If
            End If
        Next

        padre.label1.Text = "Preparando fichero Excel"
        Dim app As Object = CreateObject("Excel.Application")
        Dim book = app.Workbooks.Add()
        Dim hoja = book.Worksheets(1)
        ' Covers the header plus lcor data rows in columns A–F, which match matrix columns 0–5.
        Dim rango = hoja.Range("A" & 1 & ":F" & (lcor + 1))
        rango.Value = matriz
        hoja.Columns("A:" & "F").EntireColumn.AutoFit()
        ' Tries an explicit format code first and falls back to Excel's default format if that
        ' call throws; Excel is then left visible on the workbook.
        Try
            book.SaveAs(archivo, 56)
        Catch ex As Exception
            book.SaveAs(archivo)
        End Try
        app.visible = True
        Return "El procesado ha terminado correctamente." & vbNewLine &
            "Líneas procesadas: " & l
    End Function
End Class

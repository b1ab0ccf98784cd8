''' <summary>
''' Writes one workbook per batch into an undated Valtatix folder under the configured
''' destination.
''' </summary>
Public Class ValtaTix
    ''' <summary>
    ''' Form whose label1 shows the line being processed while Convertir runs.
    ''' </summary>
    Private padre As conversiones
    Private rutaArchivo, mensaje As String
    ''' <summary>
    ''' Groups source lines by their fourth semicolon field, the lot, and keeps each group as one
    ''' string in which every line is followed by "♥". For example, "a;1;M;L1", "b;2;H;L2" and
    ''' "c;3;M;L1" give "a;1;M;L1♥c;3;M;L1♥" and "b;2;H;L2♥". A line with fewer than four fields
    ''' throws an exception out of Convertir.
    ''' </summary>
    Public Function Convertir() As Boolean
        Dim lineas() As String = System.IO.File.ReadAllLines(rutaArchivo)
        Dim matriz As New ArrayList
        For x = 0 To lineas.Length - 1
            Dim linea = lineas(x)
            padre.label1.Text = "Procesando línea : " & x + 1
            ' label1 changes on every line, but DoEvents runs only on every tenth line, which
            ' still lets the form repaint.
            If (x + 1) Mod 10 = 0 Then Application.DoEvents()
            If matriz.Count = 0 Then
                matriz.Add(linea & "♥")
            Else
                Dim anadido As Boolean = False
                For y = 0 To matriz.Count - 1
                    ' The lot key comes from the first line of each group, and the search is
                    ' linear over all groups found so far.
                    Dim apiscodigo As String = matriz(y).ToString.Split("♥")(0).Split(";")(3)
                    If apiscodigo = linea.Split(";")(3) Then
                        Dim lote As String = matriz(y)
                        lote &= linea & "♥"
                        matriz(y) = lote
                        anadido = True
                        Exit For
                    End If
                Next
                If anadido = False Then
                    matriz.Add(linea & "♥")
                End If
            End If
        Next
        Dim destino As String = iniaccess.INIRead(My.Application.Info.DirectoryPath & "\settings.ini", "general", "destino", My.Computer.FileSystem.SpecialDirectories.MyDocuments & "\Miveto\Unitransfer\")
        If destino.EndsWith("\") Then
            destino &= "Valtatix\"
        Else
            destino &= "\Valtatix\"
        End If

        If Not System.IO.Directory.Exists(destino) Then
            System.IO.Directory.CreateDirectory(destino)
        End If
        For y = 0 To matriz.Count - 1
            Dim archivo As String = "Lote " & matriz(y).ToString.Split("♥")(0).Split(";")(3) & ".xls"
            Dim urlarchivo As String = destino & archivo
            Dim cont As Integer = 0
            ' Adds a counter until the name is free, so a second "Lote L1.xls" becomes "Lote
            ' L1(1).xls".
            Do While System.IO.File.Exists(urlarchivo)
                cont += 1
                archivo = "Lote " & matriz(y).ToString.Split("♥")(0).Split(";")(3) & "(" & cont & ")" & ".xls"
                urlarchivo = destino & archivo
            Loop
            ' Every line ends with "♥", so the split leaves a trailing empty element and
            ' animales.Length is the line count plus one. The loop below skips that element.
            Dim animales() As String = matriz(y).ToString.Split("♥")
            Dim cadena(animales.Length, 3) As String
            cadena(0, 0) = "Identificador"
            cadena(0, 1) = "Fecha"
            cadena(0, 2) = "Sexo"
            cadena(0, 3) = "Lote"

            For z = 0 To animales.Length - 1
                If animales(z) = "" Then Continue For
                cadena(z + 1, 0) = animales(z).Split(";")(0)
                cadena(z + 1, 1) = animales(z).Split(";")(1)
                cadena(z + 1, 2) = animales(z).Split(";")(2)
                cadena(z + 1, 3) = animales(z).Split(";")(3)
            Next
            Dim excel, libro, hoja, rango
            excel = CreateObject("Excel.Application")
            libro = excel.workbooks.Add
            hoja = libro.Worksheets(1)
            ' With two lines animales.Length is 3, so A1:D3 covers the header row and both data
            ' rows.
            rango = hoja.Range("A1:D" & animales.Length)
            rango.value = cadena
            ' Format code 56 is the Excel 97-2003 workbook format, which matches the .xls name. A
            ' separate Excel instance is started and quit for each lot.
            libro.saveas(urlarchivo, 56)
            libro.close
            excel.quit
        Next
        Process.Start(destino)
        mensaje = "El proceso ha finaliza con éxito"
        Return True
    End Function
    Public Overrides Function ToString() As String
        ' mensaje is set only at the end of a successful Convertir. Before that it is Nothing,
        ' which VB compares as equal to "", so an empty string is returned.
        If mensaje = "" Then
            Return ""
        Else
            Return mensaje
        End If

    End Function
    Public Sub New(_padre As conversiones, ruta As String)
        padre = _padre
        rutaArchivo = ruta
    End Sub
End Class

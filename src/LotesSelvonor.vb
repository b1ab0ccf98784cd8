''' <summary>
''' Keeps only the lines of a semicolon-separated file whose second field is empty, and shows their
''' first, third and fourth fields under a fixed header in a new, visible Excel sheet. Convertir
''' builds the filtered lines and copies them into a 2-D array that is written with one Range
''' assignment. It also stores a summary in mensaje, which ToString returns, so ToString gives a
''' result only after Convertir has run.
''' </summary>
Public Class LotesSelvonor
    Dim padre As conversiones
    Dim mensaje As String
    Sub New(ByVal _padre As conversiones)
        padre = _padre
    End Sub

    Function Convertir(ByVal origen As String) As Boolean
        Dim lineas() As String = System.IO.File.ReadAllLines(origen)
        Dim fic_salida() As String = {"Microchip; Fecha lote; Grupo"}

        Dim array_salida(,) As Object

        For Each linea As String In lineas
            ' Every line needs at least two fields, and every kept line at least four, or the
            ' Split indexing throws; ReDim Preserve grows the array by one slot for each kept
            ' line.
            If linea.Split(";")(1) = "" Then
                ReDim Preserve fic_salida(fic_salida.Length)
                fic_salida(fic_salida.Length - 1) = linea.Split(";")(0) & ";" & linea.Split(";")(2) & ";" & linea.Split(";")(3)
            End If
        Next

        ReDim array_salida(fic_salida.Length - 1, 2)

        ' The header row is split like the data, so columns B and C keep the space that follows
        ' each semicolon in it.
        For i As Integer = 0 To fic_salida.Length - 1
            array_salida(i, 0) = fic_salida(i).Split(";")(0)
            array_salida(i, 1) = fic_salida(i).Split(";")(1)
            array_salida(i, 2) = fic_salida(i).Split(";")(2)
        Next


        Dim excelapp As Object = CreateObject("Excel.Application")
        Dim libro As Object = excelapp.Workbooks.Add
        Dim hoja As Object = libro.Worksheets(1)
        Dim rango As Object = hoja.Range("A1:C" & fic_salida.Length)
        rango.Value = array_salida
        excelapp.Visible = True
        hoja = Nothing
        libro = Nothing
        excelapp = Nothing

        ' The filtered count leaves out the header row: with 10 input lines and 4 kept, fic_salida
        ' has 5 entries and the message reports 4.
        Me.mensaje = "Proceso finalizado con éxito." & vbCrLf & _
                     "Líneas procesadas: " & lineas.Length & vbCrLf & _
                     "Líneas filtradas : " & fic_salida.Length - 1

        Return True
    End Function

    Overrides Function ToString() As String
        Return mensaje
    End Function

End Class

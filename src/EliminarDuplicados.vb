' Writes a copy of a text file with duplicate lines removed, keeping one line per value of the
' first semicolon-separated field. Lines are loaded, sorted, then scanned from the end; a line is
' written only when its first field differs from the last one written.
Imports System.IO

Public Class EliminarDuplicados
    Private oPadre As conversiones
    Public Sub New(ByVal obj As conversiones)
        oPadre = obj
    End Sub

    ''' <summary>
    ''' Every line needs at least three ";" fields, because fields 1 and 2 are read.
    ''' </summary>
    Public Function QuitaDuplicados(ByVal origen As String) As String
        Dim listado_animales As New ArrayList
        'leer el fichero y guardarlo en el arraylist
        Dim line As String
        Dim sr As New StreamReader(origen)
        Dim sw As StreamWriter
        Dim clave1 As String
        Dim clave2 As String
        While Not sr.EndOfStream
            listado_animales.Add(sr.ReadLine)
        End While
        sr.Close()


        'ordernar la lista
        listado_animales.Sort()

        'ahora recorrer toda la lista, comprobando si existe en el otro
        Dim orden As ArrayList = New ArrayList
        Dim nombre_Linea As String
        Dim nombre_Anterior As String = ""
        ' For "C:\d\x.txt" the output is "C:\d\x_sin_dup.txt".
        Dim destino As String = Path.Combine(Path.GetDirectoryName(origen), Path.GetFileNameWithoutExtension(origen) & "_sin_dup" & Path.GetExtension(origen))
        sw = New StreamWriter(destino)
        Try

        ' Walking the sorted list backwards writes lines in descending order. Duplicates are
        ' caught only when adjacent after sorting.
        For x As Integer = listado_animales.Count - 1 To 0 Step -1


            line = listado_animales(x)
            Dim lineas() As String = line.Split(";")
            nombre_Linea = lineas(0)
            clave1 = lineas(1)
            clave2 = lineas(2)


            If nombre_Linea <> nombre_Anterior Then
                'guardar la línea
                sw.WriteLine(line)
                nombre_Anterior = nombre_Linea
            End If

        Next
        Finally
            ' Closing in Finally releases the output file even if a short line throws.
            sw.Close()
        End Try
        Process.Start(destino)
        Return "El proceso ha finalizado correctamente"
    End Function

   
End Class

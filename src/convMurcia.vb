Imports System.IO

''' <summary>
''' Murcia census: the reader's list (chip;dd/mm/yy;hh:mm;) becomes a ";" text file with the
''' official tag, the date with a four-digit year and the time, under the "Murcia" folder of destino.
''' </summary>
Public Class convMurcia
    Private padre As conversiones

    Public Sub New(ByVal oMain As conversiones)
        padre = oMain
    End Sub

    ''' <summary>
    ''' Returns the message for the window. A line with a bad chip or date stops the run and no file
    ''' is written.
    ''' </summary>
    Public Function generaFichero(ByVal origen As String) As String
        Dim lineas() As String = File.ReadAllLines(origen)
        Dim salida As New List(Of String)
        salida.Add("Crotal;Chip;Fecha;Hora")
        For j As Integer = 0 To lineas.Length - 1
            If lineas(j).Trim = "" Then Continue For
            If j Mod 100 = 0 Then
                padre.label1.Text = "Líneas procesadas: " & j
                Application.DoEvents()
            End If
            Dim c() As String = lineas(j).Split(";")
            Dim fecha As Date
            If c(0).Length <> 23 Or Not Date.TryParseExact(c(1), "dd/MM/yy", Globalization.CultureInfo.InvariantCulture, Globalization.DateTimeStyles.None, fecha) Then
                Return "Error en la línea " & j + 1 & ": " & lineas(j)
            End If
            ' The first 11 digits are replaced by "ES": the last 12 are the tag number.
            salida.Add("ES" & c(0).Substring(11) & ";" & c(0) & ";" & fecha.ToString("dd/MM/yyyy") & ";" & c(2))
        Next

        Dim carpeta As String = iniaccess.INIRead(AppDomain.CurrentDomain.BaseDirectory & "\settings.ini", "general", "destino", My.Computer.FileSystem.SpecialDirectories.MyDocuments & "\Miveto\UniTransfer") & "\Murcia"
        If Not Directory.Exists(carpeta) Then Directory.CreateDirectory(carpeta)
        Dim destino As String = NombreLibre(carpeta & "\Recenso " & Now.ToString("yyyyMMdd_HHmm"), ".txt")
        File.WriteAllLines(destino, salida.ToArray)
        Process.Start(destino)
        Return "El proceso ha finalizado con éxito." & vbNewLine & "Animales: " & salida.Count - 1
    End Function
End Class

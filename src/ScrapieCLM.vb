Imports System.IO

''' <summary>
''' Castilla-La Mancha scrapie sampling: writes the reader's list as a ";" text file, one line per
''' animal with the official tag in front, under the "Scrapie CLM" folder of destino, and opens it.
''' ToString returns the last message.
''' </summary>
Public Class ScrapieCLM
    Private padre As conversiones
    Private archivo As String
    Private mensaje As String

    Public Sub New(ByVal _padre As conversiones, ByVal _archivo As String)
        padre = _padre
        archivo = _archivo
    End Sub

    ''' <summary>
    ''' Layout: chip;especie;raza;tipo;año de nacimiento;sexo;edad;explotación;fecha;tubo; A farm
    ''' that is not 12 digits stops the run with no file written.
    ''' </summary>
    Public Function Convertir() As Boolean
        Dim lineas() As String = File.ReadAllLines(archivo)
        Dim salida As New List(Of String)
        salida.Add("Crotal;Chip;Especie;Raza;Tipo;Nacimiento;Sexo;Edad;Explotacion;Fecha;Tubo")
        For j As Integer = 0 To lineas.Length - 1
            If lineas(j).Trim = "" Then Continue For
            If j Mod 100 = 0 Then
                padre.label1.Text = "Líneas procesadas: " & j
                Application.DoEvents()
            End If
            Dim c() As String = lineas(j).Split(";")
            If c(7).Length <> 12 Then
                varios._Explotacion = c(7)
                mensaje = "Error en el número de explotación(" & c(7) & ")(Línea: " & j + 1 & ")"
                Return False
            End If
            Dim linea As String = Bolo(c(0))
            For i As Integer = 0 To 9
                linea &= ";" & If(i = 7, "ES" & c(i), c(i))
            Next
            salida.Add(linea)
        Next

        Dim carpeta As String = iniaccess.INIRead(My.Application.Info.DirectoryPath & "\settings.ini", "general", "destino", My.Computer.FileSystem.SpecialDirectories.MyDocuments & "\Miveto\Unitransfer") & "\Scrapie CLM"
        If Not Directory.Exists(carpeta) Then Directory.CreateDirectory(carpeta)
        Dim destino As String = NombreLibre(carpeta & "\Scrapie " & Now.ToString("yyyyMMdd_HHmm"), ".txt")
        File.WriteAllLines(destino, salida.ToArray)
        Process.Start(destino)
        mensaje = "Proceso finalizado con éxito" & vbCrLf & "Animales: " & salida.Count - 1
        Return True
    End Function

    ''' <summary>
    ''' "A0040000724012345678901" (23 digits, 724 at position 8) gives "ES012345678901"; other
    ''' codes are kept as read.
    ''' </summary>
    Private Function Bolo(ByVal leid As String) As String
        If leid.Length = 23 AndAlso leid.Substring(8, 3) = "724" Then Return "ES" & leid.Substring(11)
        Return leid
    End Function

    Public Overrides Function ToString() As String
        Return mensaje
    End Function
End Class

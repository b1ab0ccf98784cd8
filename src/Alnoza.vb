''' <summary>
''' ALNOZA tasks from one reader file: blood samples, census and losses. Each line holds the
''' identifier, the official mark, the tube number, the sex, the species, the loss and the date
''' (fields 0 to 6). Each task writes a pipe-delimited file with a header in destino\ALNOZA and
''' opens it. ToString holds the result message.
''' </summary>
Public Class Alnoza
    Private padre As conversiones
    Private origen As String
    Private mensaje As String

    Public Sub New(ByVal _padre As conversiones, ByVal _origen As String)
        padre = _padre
        origen = _origen
    End Sub

    Public Overrides Function ToString() As String
        Return mensaje
    End Function

    ''' <summary>
    ''' Animals with a tube number.
    ''' </summary>
    Public Function Sangres() As Boolean
        Return Generar("Sangre", "IDENTIFICACION|MARCA OFICIAL|NUM TUBO|FECHA", {0, 1, 2, 6}, 2)
    End Function

    ''' <summary>
    ''' Every animal read.
    ''' </summary>
    Public Function Censos() As Boolean
        Return Generar("Censo", "IDENTIFICACION|MARCA OFICIAL|SEXO|ESPECIE|FECHA", {0, 1, 3, 4, 6}, -1)
    End Function

    ''' <summary>
    ''' Animals with a loss code other than 0.
    ''' </summary>
    Public Function Perdidas() As Boolean
        Return Generar("Pérdidas", "IDENTIFICACION|MARCA OFICIAL|PERDIDA|FECHA", {0, 1, 5, 6}, 5)
    End Function

    ' Writes the fields of every line whose field "filtro" is filled (-1: every line). False, with
    ' the reason in mensaje, when reading or writing fails or no line qualifies.
    Private Function Generar(ByVal tarea As String, ByVal cabecera As String, ByVal columnas() As Integer, ByVal filtro As Integer) As Boolean
        Dim ficheroSalida As String
        Try
            Dim destino As String = iniaccess.INIRead(My.Application.Info.DirectoryPath & "\settings.ini", "general", "destino", My.Computer.FileSystem.SpecialDirectories.MyDocuments & "\Miveto\Unitransfer") & "\ALNOZA"
            Dim lineas() As String = IO.File.ReadAllLines(origen)
            Dim salida As New List(Of String)
            salida.Add(cabecera)
            For i As Integer = 0 To lineas.Length - 1
                padre.label1.Text = "Procesando línea " & i + 1
                Dim campos() As String = lineas(i).Split(";")
                If filtro = -1 OrElse (campos(filtro) <> "" And campos(filtro) <> "0") Then
                    Dim linea As String = campos(columnas(0))
                    For c As Integer = 1 To columnas.Length - 1
                        linea &= "|" & campos(columnas(c))
                    Next
                    salida.Add(linea)
                End If
            Next
            If salida.Count = 1 Then
                mensaje = "No hay registros de " & tarea.ToLower & "." & vbNewLine & "Líneas procesadas: " & lineas.Length
                Return False
            End If
            If Not IO.Directory.Exists(destino) Then IO.Directory.CreateDirectory(destino)
            ficheroSalida = NombreLibre(destino & "\" & tarea & "_" & Now.ToString("yyyyMMdd_HHmm"), ".txt")
            IO.File.WriteAllLines(ficheroSalida, salida.ToArray)
            mensaje = "Fichero terminado." & vbNewLine & "Líneas procesadas: " & lineas.Length & vbNewLine & tarea & ": " & salida.Count - 1
        Catch ex As Exception
            mensaje = "Error en la conversión: " & ex.Message
            Return False
        End Try
        ' Opens the finished file with its associated program.
        Process.Start(ficheroSalida)
        Return True
    End Function
End Class

' Converts a semicolon-separated input file into fixed-width records written to a fixed output
' path, with a constant header line first and a "ZN" line last. Convertir reads every input line,
' skips short ones, builds each record field by field, and reports progress through the parent
' form's label. Sexo turns sex words into one-character codes. After Convertir finishes, ToString
' returns the summary message; before that it returns Nothing.
Imports System.IO

Public Class QuesosQuadavel

    Dim archivo As String
    Dim padre As conversiones
    Dim mensaje As String

    Public Sub New(ByVal padre As conversiones, ByVal archivo As String)
        Me.padre = padre
        Me.archivo = archivo
    End Sub

    Public Overrides Function ToString() As String
        Return mensaje
    End Function

    Public Function Convertir() As Boolean
        Dim archivo_salida As String = "C:\Alpro\setisoin.txt"
        If Not Directory.Exists(Path.GetDirectoryName(archivo_salida)) Then
            Directory.CreateDirectory(Path.GetDirectoryName(archivo_salida))
        End If

        Dim lista_animales As New List(Of String)
        lista_animales.Add("DN00000000303930150003039260100030003308000303911010003039320100030033906000342010003003400600030034301000300035080003003570800030019408")
        For Each linea As String In File.ReadAllLines(archivo)

            ' The count minus the header equals the records built so far, so the label refreshes
            ' at 0, 10, 20 and so on. DoEvents keeps the form responsive during long files.
            If (lista_animales.Count - 1) Mod 10 = 0 Then
                padre.label1.Text = "Líneas procesadas = " & (lista_animales.Count - 1)
                Application.DoEvents()
            End If

            ' Each line needs at least 23 fields; a shorter line, such as a blank one, is skipped.
            Dim linea_partida() As String = linea.Split(";"c)
            If linea_partida.Length < 23 Then
                Continue For
            End If

            Dim linea_salida As String = "VN000000"
            ' Left-pads with spaces to 15 characters, so "123" becomes twelve spaces plus "123". A
            ' longer value is kept whole, which widens the record.
            While linea_partida(0).Length < 15
                linea_partida(0) = " " & linea_partida(0)
            End While
            linea_salida &= linea_partida(0)

            linea_salida &= Sexo(linea_partida(4))

            ' Date.Parse uses the current culture. An unparseable date throws and ends Convertir
            ' before any file is written.
            If linea_partida(5) <> "" Then
                linea_salida &= Date.Parse(linea_partida(5)).ToString("yyyyMMdd")
            Else
                linea_salida &= "        "
            End If

            If linea_partida(6).ToUpper() = "PRENADA" Then
                linea_salida &= "1"
            ElseIf linea_partida(6).ToUpper() = "VACIA" Then
                linea_salida &= "0"
            Else
                linea_salida &= " "
            End If

            ' A blank field 13 drops fields 8 to 13 together. The 23 spaces match the filled block
            ' (22 characters plus field 8) only when field 8 is one character long.
            If linea_partida(13) = "" Then
                linea_salida &= "                       "
            Else
                linea_salida &= linea_partida(8)

                ' Zero-pads to six digits, so "42" becomes "000042".
                While linea_partida(9).Length < 6
                    linea_partida(9) = "0" & linea_partida(9)
                End While
                linea_salida &= linea_partida(9)

                linea_salida &= Sexo(linea_partida(10))

                While linea_partida(11).Length < 6
                    linea_partida(11) = "0" & linea_partida(11)
                End While
                linea_salida &= linea_partida(11)

                linea_salida &= Sexo(linea_partida(12))

                linea_salida &= Date.Parse(linea_partida(13)).ToString("yyyyMMdd")
            End If

            If linea_partida(16) = "" Then
                linea_salida &= "        "
            Else
                linea_salida &= Date.Parse(linea_partida(16)).ToString("yyyyMMdd")
            End If

            If linea_partida(22) = "" Then
                linea_salida &= "        "
            Else
                linea_salida &= Date.Parse(linea_partida(22)).ToString("yyyyMMdd")
            End If

            lista_animales.Add(linea_salida)
        Next
        lista_animales.Add("ZN")

        File.WriteAllLines(archivo_salida, lista_animales.ToArray())

        ' Subtracting 2 leaves out the header and the "ZN" trailer, so only converted records are
        ' counted.
        mensaje = "Proceso finalizado con éxito." & vbCrLf & "Líneas procesadas = " & (lista_animales.Count - 2)
        ' Opens the output file with the program the shell associates with .txt.
        Process.Start(archivo_salida)

        Return True
    End Function

    ''' <summary>
    ''' The match ignores case: MACHO or M gives "0", HEMBRA or H gives "1", and anything else,
    ''' including "", gives a space. The field always stays one character wide.
    ''' </summary>
    Private Function Sexo(ByVal _valor As String) As String
        If _valor.ToUpper() = "MACHO" Or _valor.ToUpper() = "M" Then
            Return "0"
        ElseIf _valor.ToUpper() = "HEMBRA" Or _valor.ToUpper() = "H" Then
            Return "1"
        End If
        Return " "
    End Function

End Class

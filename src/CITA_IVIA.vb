''' <summary>
''' Reads a semicolon-separated text file and writes each line's first four fields unchanged. Each
''' of fields five and six is followed by a prefixed form and a 16-digit hex encoding. The output
''' goes to a date-named file in a configured folder, which is then opened. CrearArchivo drives the
''' work, shows progress on the owner form's label and leaves a result text in mensaje for
''' getMensaje. convierte_hex builds a 64-bit binary string with Bin.Conversion.IntToBin and
''' ToBinary.
''' </summary>
Public Class CITA_IVIA
    Private padre As conversiones
    Private mensaje As String
    Public Sub New(ByVal _padre As conversiones)
        padre = _padre
    End Sub
    Public Function CrearArchivo(ByVal Origen As String) As Boolean
        Dim lineas() As String = System.IO.File.ReadAllLines(Origen)
        Dim salida(lineas.Length) As String
        Dim ruta As String
        Dim aux As String
        Try
            For c As Integer = 0 To lineas.Length - 1
                ' Every tenth line refreshes the label and pumps pending UI messages so the form
                ' keeps responding during long files.
                If c Mod 10 = 0 Then
                    padre.label1.Text = "Líneas procesadas : " & c
                    Application.DoEvents()
                End If
                ' A line with fewer than six fields throws here, which the Catch turns into a
                ' False result with the exception text in mensaje; fields past the sixth are
                ' dropped.
                Dim aux2 = lineas(c).Split(";")
                salida(c) = aux2(0) & ";"
                salida(c) &= aux2(1) & ";"
                salida(c) &= aux2(2) & ";"
                salida(c) &= aux2(3) & ";"
                ' A 15-character value gets "10040000" prepended when it starts with "724", else
                ' "10000000", giving 23 characters; other lengths are copied as-is and their hex
                ' field stays empty.
                If (aux2(4).Length = 15) Then
                    If aux2(4).StartsWith("724") Then
                        salida(c) &= "10040000" & aux2(4) & ";"
                    Else
                        salida(c) &= "10000000" & aux2(4) & ";"
                    End If
                Else
                    salida(c) &= aux2(4) & ";"
                End If
                salida(c) &= convierte_hex(aux2(4)) & ";"
                If (aux2(5).Length = 15) Then
                    If aux2(5).StartsWith("724") Then
                        salida(c) &= "10040000" & aux2(5) & ";"
                    Else
                        salida(c) &= "10000000" & aux2(5) & ";"
                    End If
                Else
                    salida(c) &= aux2(5) & ";"
                End If
                salida(c) &= convierte_hex(aux2(5)) & ";"
            Next
        Catch ex As Exception
            mensaje = ex.Message
            Return False
        End Try
        ' The destination comes from the GENERAL/Destino key of settings.ini beside the
        ' executable, with a Documents subfolder as the default.
        ruta = iniaccess.INIRead(My.Application.Info.DirectoryPath & "\settings.ini", "GENERAL", "Destino", My.Computer.FileSystem.SpecialDirectories.MyDocuments & "\Miveto\Unitransfer")
        If ruta.EndsWith("\") Then
            ruta += "CITA IVIA\"
        Else
            ruta += "\CITA IVIA\"
        End If
        If Not System.IO.Directory.Exists(ruta) Then
            System.IO.Directory.CreateDirectory(ruta)
        End If
        ' Today's date names the file; if it exists, "(1)", "(2)" and so on are tried until a free
        ' name is found.
        aux = ruta & Now.ToString("yyyy-MM-dd") & ".txt"
        Dim i As Integer = 0
        While System.IO.File.Exists(aux)
            i += 1
            aux = ruta & Now.ToString("yyyy-MM-dd") & "(" & i & ").txt"
        End While
        System.IO.File.WriteAllLines(aux, salida)
        Process.Start(aux)
        mensaje = "El proceso ha finalizado con éxito." & vbCrLf & "Líneas procesadas : " & lineas.Length
        Return True
    End Function

    Public Function getMensaje() As String
        Return mensaje
    End Function
    Private Function convierte_hex(ByVal entrada As String) As String
        If entrada.Length <> 15 Then
            Return ""
        End If
        If entrada.StartsWith("724") Then
            entrada = "10040000" & entrada
        Else
            entrada = "10000000" & entrada
        End If
        Dim salida As String = ""
        Dim lo As UInteger = 0
        Dim hi As UInteger = 0
        Dim aux As String = ""
        Try
            ' Bit widths 1+3+5+6+1+10 encode the first 11 characters in 26 bits, and the last 12
            ' digits take 38 bits, for 64 in total.
            salida = Bin.Conversion.IntToBin(entrada.Substring(0, 1), 1)
            salida &= Bin.Conversion.IntToBin(entrada.Substring(1, 1), 3)
            salida &= Bin.Conversion.IntToBin(entrada.Substring(2, 2), 5)
            salida &= Bin.Conversion.IntToBin(entrada.Substring(4, 2), 6)
            salida &= Bin.Conversion.IntToBin(entrada.Substring(6, 1), 1)
            salida &= Bin.Conversion.IntToBin(entrada.Substring(7, 4), 10)
            aux = ToBinary(entrada.Substring(11, 12))
            While aux.Length < 38
                aux = "0" & aux
            End While
            ' Twelve digits can exceed 38 bits: 274877906944 (2^38) needs 39 bits and is rejected.
            If aux.Length > 38 Then
                Throw New Exception("Error en el número de microchip")
            End If
            salida &= aux
            ' Bits 0–31 and 32–63 become two zero-padded 8-digit hex groups, the first group
            ' written first.
            lo = Convert.ToUInt32(salida.Substring(0, 32), 2)
            hi = Convert.ToUInt32(salida.Substring(32, 32), 2)
            Dim loa As String = Convert.ToString(lo, 16)
            While loa.Length < 8
                loa = "0" & loa
            End While
            Dim hia As String = Convert.ToString(hi, 16)
            While hia.Length < 8
                hia = "0" & hia
            End While
            salida = loa & hia
            Return salida.ToUpper
        Catch ex As Exception
            ' Any failure, such as non-digit input, becomes this one message, which CrearArchivo
            ' reports through mensaje.
            Throw New Exception("Error en el número de microchip")
        End Try
    End Function

    ''' <summary>
    ''' Builds the binary digits by repeated halving, prepending each remainder; "5" gives 1, then
    ''' 0, then 1, so "101".
    ''' </summary>
    Private Function ToBinary(ByVal cadena As String) As String
        Dim num As ULong = Convert.ToUInt64(cadena)
        Dim res As String
        Do
            res = IIf(num / 2 <> Int(num / 2), 1, 0) & res
            num = Int(num / 2)
        Loop Until num = 0
        Return res
    End Function
End Class

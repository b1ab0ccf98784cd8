''' <summary>
''' Converts semicolon-separated sampling lines into a pipe-separated text file with a fixed header,
''' written to the Saneamiento folder under a name taken from the current minute, then opens it.
''' Fields read are 0 ear tag, 1 date, 2 official mark, 3 species, 4 sex, 5 tube number and 6 action
''' code. Any failed check or exception closes both streams and deletes the partial output before
''' returning an error or rethrowing.
''' </summary>
Public Class CalPrivarel
    Private padre As Form

    Public Sub New(ByRef oMain As Form)
        Me.padre = oMain
    End Sub

    Public Function Convertir(ByVal origen As String) As String
        Dim Destino = iniaccess.INIRead(My.Application.Info.DirectoryPath & "\settings.ini", "general", "destino", My.Computer.FileSystem.SpecialDirectories.MyDocuments & "\Miveto\Unitransfer") & "\Saneamiento"
        Dim ContLineas = 0
        If Not (IO.Directory.Exists(Destino)) Then IO.Directory.CreateDirectory(Destino)
        ' Runs within the same minute produce the same stamp, so the loop adds "(1)", "(2)" and so
        ' on.
        Dim ficheroSalida = Destino & "\" & Now.ToString("yyyyMMdd_HHmm") & ".txt"
        Dim ConFich = 0
        While (IO.File.Exists(ficheroSalida))
            ConFich += 1
            ficheroSalida = Destino & "\" & Now.ToString("yyyyMMdd_HHmm") & "(" & ConFich & ").txt"
        End While

        Dim ficheroOrigen As New IO.StreamReader(origen)
        Dim Salida As New IO.StreamWriter(ficheroSalida)

        Salida.WriteLine("MARCA OFICIAL|DATA|ACTUACIO|NUM TUB|ID ELECTRONIC|ESPECIE|CROTAL ANTERIOR|ID ELECTRONIC")

        Try
        While Not ficheroOrigen.EndOfStream
            ContLineas += 1
            Dim miLinea() As String = ficheroOrigen.ReadLine.Split(";")
            Dim linea = ""
            'Compruebo que el lote tenga un tamaño de 6 caracteres
            If miLinea(2).Trim.Length <> 6 Then
                ficheroOrigen.Close()
                Salida.Close()
                IO.File.Delete(ficheroSalida)
                varios._Explotacion = miLinea(2)
                Return "Error en código de MARCA OFICIAL. (Línea: " & ContLineas & ")"
            Else
                'Paso el lote
                linea = miLinea(2).ToUpper & "|"
            End If
            'Paso la fecha DATA
            linea &= Date.Parse(miLinea(1)).ToString("ddMMyyyy") & "|"
            'Paso la Actuacion. Tiene que ser 8
            linea &= "8|"
            'paso el número de tubo
            Try
                ' The tube number is padded to four digits, so "7" becomes "0007"; non-numeric
                ' text aborts the conversion.
                linea &= Integer.Parse(miLinea(5)).ToString("0000") & "|"
            Catch ex As Exception
                ficheroOrigen.Close()
                Salida.Close()
                IO.File.Delete(ficheroSalida)
                Return "Error en el número de tubo.(Línea: " & ContLineas & ")"
            End Try

            'Si la actuacion es 1 agregar el crotal nuevo
            If CDbl(miLinea(6)) = 1 Then
                ' Only the first three characters are checked, so "724123456789012" becomes
                ' "ES123456789012".
                linea &= miLinea(0).Substring(0, 3).Replace("724", "ES") & miLinea(0).Substring(3) & "|"
            Else
                linea &= "|"
            End If
            'Paso el Sexo
            linea &= miLinea(4).Substring(0, 1).ToUpper & "|"
            'Paso la especie (vacuno en Mayusculas)
            linea &= miLinea(3).ToUpper & "|"

            ' Action 1 fills both tag columns, action 2 fills only the last one, and 3 or higher
            ' fills neither.
            If CDbl(miLinea(6)) < 3 Then linea &= miLinea(0).Substring(0, 3).Replace("724", "ES") & miLinea(0).Substring(3)

            Salida.WriteLine(linea)
        End While
        Catch
            ficheroOrigen.Close()
            Salida.Close()
            IO.File.Delete(ficheroSalida)
            Throw
        End Try

        Salida.Close()
        ficheroOrigen.Close()

        ' Opens the finished file with its associated program.
        Process.Start(ficheroSalida)
        Return "Fichero terminado." & vbNewLine & "Líneas procesadas: " & ContLineas
    End Function

End Class

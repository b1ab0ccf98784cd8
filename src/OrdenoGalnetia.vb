Imports System.IO

''' <summary>
''' Rewrites a whole milking-parlour export as pipe-delimited records, in file order: unlike
''' OrdenoGalnetiaSoloOrd, lines without a milking date or time are kept, with those fields
''' empty. The form passed in must be a conversiones, since its label1 shows progress.
''' </summary>
Class OrdenoGalnetia

    Private padre As conversiones
    Public Sub New(ByRef oMain As Form)
        padre = oMain
    End Sub
    Public Function GenerarFichero(ByVal rutaOrigen As String) As String
        Dim lectura As New StreamReader(rutaOrigen)

        Dim rutaDestino As String = (INIAccess.INIRead(AppDomain.CurrentDomain.BaseDirectory + "\settings.ini", "general", "destino", My.Computer.FileSystem.SpecialDirectories.MyDocuments + "\Miveto\Unitransfer")) + "\Ordeño"
        If IO.Directory.Exists(rutaDestino) = False Then
            IO.Directory.CreateDirectory(rutaDestino)
        End If

        Dim nombre As String = rutaOrigen.Substring(rutaOrigen.LastIndexOf("\") + 1)
        Dim rutaDestinoCompleta As String = rutaDestino + "\" + nombre.Replace(".txt", "_OrdeñoCompleto.txt")
        Dim contador As Integer = 0
        ' Existing outputs are never overwritten: (1), (2)... rises until a free name is found.
        While IO.File.Exists(rutaDestinoCompleta)
            contador = contador + 1
            rutaDestinoCompleta = rutaDestino + "\" + IO.Path.GetFileNameWithoutExtension(nombre) + "_OrdeñoCompleto(" & contador & ")" + IO.Path.GetExtension(nombre)
        End While

        Dim escritura As New StreamWriter(rutaDestinoCompleta)
        Dim campos() As String
        Dim registrosprocesados As Integer
        While Not lectura.EndOfStream()
            registrosprocesados = registrosprocesados + 1
            campos = lectura.ReadLine().Split(";")

            ' Only 23-character identifiers are written, with their first character replaced by
            ' "A", as the milkings-only converter does.
            If campos(0).Length = 23 Then
                Dim texto As String = "[|A|" + "A" + campos(0).Substring(1) + "|"
                Dim fecha As String = ""
                Dim hora As String = ""
                Try
                    fecha = Date.Parse(campos(2)).ToString("yyyyMMdd")
                Catch ex As Exception
                End Try
                Try
                    hora = Date.Parse(campos(3)).ToString("HHmmss")
                Catch ex As Exception
                End Try
                texto += fecha + "|" + hora + "|" + campos(1) + "|"
                ' Field 4 is divided by 1000 with a comma decimal; empty or unparsable gives 0,00.
                Try
                    texto += (Double.Parse(campos(4).Replace(".", ",")) / 1000).ToString("0.00").Replace(".", ",") + "|"
                Catch ex As Exception
                    texto += "0,00" + "|"
                End Try
                If campos(5).Trim = "" Then
                    campos(5) = "000"
                End If
                texto += campos(5) + "|" + ".|.|.|.|.|.|.|]"
                escritura.WriteLine(texto)
            End If

            padre.label1.Text = "Procesando línea: " & registrosprocesados
            If registrosprocesados Mod 100 = 0 Then
                Application.DoEvents()
            End If
        End While
        lectura.Close()
        escritura.Close()

        Process.Start(rutaDestinoCompleta)

        Return "El proceso ha finalizado con éxito." + vbCr + "Líneas procesadas: " & registrosprocesados
    End Function

End Class

' Reads a semicolon-separated text file, sorts its lines by the date in field 2 and the time in
' field 3, and writes them to a ".tmp" file next to the source. It then turns each sorted line
' into a bracketed, pipe-delimited record in a "_Ordeño.txt" file under the destination folder.
' GenerarFichero must run OrdenPorHora first because it reads the ".tmp" file that OrdenPorHora
' writes, and it deletes that file when done. Progress is shown on the owner form's label1.
Imports System.IO

Class OrdenoGalnetiaSoloOrd

    Private padre As conversiones
    Public Sub New(ByRef oMain As Form)
        padre = oMain
    End Sub
    Public Function GenerarFichero(ByVal rutaOrigen As String) As String
        Dim texto As String = ""

        OrdenPorHora(rutaOrigen)
        rutaOrigen = rutaOrigen + ".tmp"
        Dim lectura As New StreamReader(rutaOrigen)
        Dim escritura As StreamWriter = Nothing
        Try

        ' The destination is the "destino" key in the "general" section of settings.ini, or a
        ' folder under My Documents by default, with "\Ordeño" always appended.
        Dim rutaDestino As String = (INIAccess.INIRead(AppDomain.CurrentDomain.BaseDirectory + "\settings.ini", "general", "destino", My.Computer.FileSystem.SpecialDirectories.MyDocuments + "\Miveto\UniTransfer")) + "\Ordeño"

        If IO.Directory.Exists(rutaDestino) = False Then
            IO.Directory.CreateDirectory(rutaDestino)
        End If

        ' For a source "C:\in\datos.txt", the temp path ends in "datos.txt.tmp" and the output
        ' name becomes "datos_Ordeño.txt".
        Dim rutaDestinoCompleta As String = rutaDestino + "\" + rutaOrigen.Substring(rutaOrigen.LastIndexOf("\")).Replace(".txt.tmp", "_Ordeño.txt")

        rutaDestinoCompleta = NombreLibre(IO.Path.ChangeExtension(rutaDestinoCompleta, Nothing), IO.Path.GetExtension(rutaDestinoCompleta))

        escritura = New StreamWriter(rutaDestinoCompleta)

        Dim campos() As String
        Dim registrosprocesados As Integer
        While Not lectura.EndOfStream()
            registrosprocesados = registrosprocesados + 1
            campos = lectura.ReadLine().Split(";")

            ' Only lines with a non-empty date field and a 23-character first field produce a
            ' record.
            If campos(2) <> "" Then

                If campos(0).Length = 23 Then
                    texto = "[|A|"
                    texto += "A" + campos(0).Substring(1) + "|"
                    Try
                        ' If the date or time does not parse, that field and its "|" are left out,
                        ' so the later fields move one position left.
                        texto += Date.Parse(campos(2)).ToString("yyyyMMdd") + "|"
                    Catch ex As Exception

                    End Try
                    Try
                        texto += Date.Parse(campos(3)).ToString("HHmmss") + "|"
                    Catch ex As Exception

                    End Try

                    texto = texto + campos(1) + "|"

                    Try


                        ' Field 4 is divided by 1000 and written with two decimals and a comma
                        ' separator, so "1500" gives "1,50".
                        Dim Duracion As String = (Double.Parse(campos(4).Replace(".", ",")) / 1000).ToString("0.00").Replace(".", ",")

                        texto = texto + ((Duracion)) + "|"

                    Catch ex As Exception
                        texto += "0,00" + "|"
                    End Try

                    ' An empty code is written as "000".
                    If campos(5).Trim = "" Then
                        campos(5) = "000"
                    End If
                    texto = texto + campos(5) + "|"


                    texto += ".|.|.|.|.|.|.|]"


                    escritura.WriteLine(texto)


                End If


                    padre.label1.Text = "Procesando línea: " & registrosprocesados
                    ' DoEvents runs every 100 lines so the label can repaint during long files.
                    If registrosprocesados Mod 100 = 0 Then
                        Application.DoEvents()
                    End If
            Else

            End If

        End While
        lectura.Close()
        escritura.Close()

        Process.Start(rutaDestinoCompleta)
        File.Delete(rutaOrigen)

        Return "El proceso ha finalizado con éxito." + vbCr + "Líneas procesadas: " & registrosprocesados
        Finally
            lectura.Close()
            If escritura IsNot Nothing Then escritura.Close()
            File.Delete(rutaOrigen)
        End Try
    End Function
    ''' <summary>
    ''' Lines whose date or time fails to parse are dropped here, so they never reach
    ''' GenerarFichero.
    ''' </summary>
    Private Sub OrdenPorHora(ByVal ruta As String)

        Dim aOrdenar As New ArrayList
        Dim fechasHorasOrdenadas As New ArrayList
        Dim fechasLineas As New ArrayList

        Dim lectura As StreamReader = New StreamReader(ruta)
        While Not lectura.EndOfStream
            Dim linea As String = lectura.ReadLine
            Try
                Dim fecha As String = linea.Split(";")(2)
                Dim hora As String = linea.Split(";")(3)
                ' Only the date part of field 2 and the time part of field 3, to whole seconds,
                ' are kept.
                Dim fechaHora As New DateTime(Date.Parse(fecha).Year, Date.Parse(fecha).Month, Date.Parse(fecha).Day, Date.Parse(hora).Hour, Date.Parse(hora).Minute, Date.Parse(hora).Second)
                fechasHorasOrdenadas.Add(fechaHora)
                fechasLineas.Add(fechaHora)
                aOrdenar.Add(linea)
            Catch ex As Exception
                'En el primer envío de varias documentaciones fallaron una serie de fechas con el formato 22/12/2013 . Se corrige la línea defectuosa y ya se soluciona.
            End Try

        End While
        lectura.Close()

        fechasHorasOrdenadas.Sort()

        Dim escritura As New StreamWriter(ruta + ".tmp")
        For a As Integer = 0 To fechasHorasOrdenadas.Count - 1

            Dim h As Integer = 0

            For h = 0 To aOrdenar.Count - 1
                ' Each sorted timestamp is matched back to the first remaining line with the
                ' same date and time, which is then removed.
                If fechasLineas(h).Equals(fechasHorasOrdenadas(a)) Then
                    Exit For
                End If
            Next

            ' The match takes the first remaining line with an equal timestamp, so lines with the
            ' same date and time keep their file order.
            escritura.WriteLine(aOrdenar(h))
            ' Both lists lose the same index, so aOrdenar and fechasLineas stay aligned for the
            ' next search.
            aOrdenar.RemoveAt(h)
            fechasLineas.RemoveAt(h)
        Next

        escritura.Close()
    End Sub


End Class

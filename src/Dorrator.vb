' Turns semicolon-separated animal record files into derived text files next to the source.
' FicheroSangrado rewrites each line as an identifier, a date and a time in a new file whose name
' does not clash with existing ones, and shows progress on the conversiones form given to the
' constructor. CrearFicheros routes each line into up to five lists by its S flags and sorts each
' list by a date field through OrdenarPorFecha. It then writes each non-empty list to its own
' suffixed file. Both methods open their output files with Process.Start.
Imports System.IO

Public Class Dorrator
    ''' <summary>
    ''' Form whose label1 FicheroSangrado updates with the running line count.
    ''' </summary>
    Private padre As conversiones

    Public Sub New(ByVal oPadre As conversiones)
        padre = oPadre
    End Sub
    Public Function FicheroSangrado(ByVal origen As String) As String

        Dim numLinea As Integer = 0
        '---------proceso del fichero de entrada----
        Dim Version As Integer
        ' If origen lacks ".txt", Replace changes nothing, so nomFich equals the existing source
        ' and the loop below always picks a versioned name.
        Dim nomFich As String = origen.Replace(".txt", "_Sangrado.txt")
        ' Version starts at 0, so for "a.txt" the names tried are "a_Sangrado.txt", then
        ' "a_Sangrado(1).txt", "a_Sangrado(2).txt" and so on, until one does not exist.
        While File.Exists(nomFich)
            Version += 1
            nomFich = IO.Path.ChangeExtension(origen, Nothing) & "_Sangrado(" & Version & ")" & IO.Path.GetExtension(origen)
        End While
        Dim sw As New StreamWriter(nomFich)
        Dim sr As New StreamReader(origen)
        Dim nuevoAnimal As String
        While Not sr.EndOfStream
            numLinea += 1
            padre.label1.Text = "Líneas procesadas: " & numLinea
            ' Lets the form repaint and handle events every 100 lines while the loop runs on the
            ' UI thread.
            If numLinea Mod 100 = 0 Then Application.DoEvents()
            Dim linea_actual As String = sr.ReadLine()
            ' Each line needs at least nine fields, because fields 7 and 8 are read below.
            Dim lineas() As String = linea_actual.Split(";")

            ' An empty field 0 selects field 2, which must be exactly 12 characters. Otherwise the
            ' identifier is "A" followed by field 0 without its first character.
            If lineas(0) = "" Then
                'Proceso basado en el identificativo electrónico
                If lineas(2).Length = 12 Then
                    nuevoAnimal = "A0040000724" & lineas(2)
                Else
                    ' Before throwing, the writer is closed and the partially written output is
                    ' deleted, so a failed run leaves no output file.
                    varios._Explotacion = lineas(2)
                    sw.Close()
                    File.Delete(nomFich)

                    Throw (New Exception("Error de crotal." & vbNewLine & "Línea: " & numLinea))
                End If

            Else
                'Proceso basado en el identificativo andaluz
                nuevoAnimal = "A" & lineas(0).Substring(1)

            End If

            ' Only the separators are stripped, so whatever digits fields 7 and 8 hold are kept in
            ' their original order.
            Dim fechaYyyymmdd As String = lineas(7).Replace("/", "")
            Dim horayyyymmSS As String = lineas(8).Replace(":", "")


            ' Output line: identifier, date and time separated by single spaces.
            Dim texto_a_escribir As String = nuevoAnimal & " " & fechaYyyymmdd & " " & horayyyymmSS

            sw.WriteLine(texto_a_escribir)

        End While
        sr.Close()
        sw.Close()
        Process.Start(nomFich)
        ' The count includes every line read, and the same text was last shown on label1.
        Return "Proceso finalizado" & vbNewLine & "Líneas procesadas: " & numLinea
    End Function

    ''' <summary>
    ''' Each line needs at least 25 fields, because columns 20 to 24 hold the S/N flags that choose
    ''' which lists receive the line. The flag comparison ignores case.
    ''' </summary>
    Public Function CrearFicheros(ByVal origen As String) As String
        Dim partos As New ArrayList
        Dim secado As New ArrayList
        Dim bajas As New ArrayList
        Dim listado As New ArrayList
        Dim cubriciones As New ArrayList

        '-----------------leer el fichero de entrada------------------------
        Dim sr As New StreamReader(origen)
        'hacer un array de la fila actual
        While Not sr.EndOfStream

            Dim lineas() As String = sr.ReadLine.Split(";")
            Dim crotal As String = lineas(0)

            Dim cod_listas As String = lineas(20).ToUpper
            Dim altas_partos As String = lineas(21).ToUpper
            Dim secados As String = lineas(22).ToUpper
            Dim bajas_animal As String = lineas(23).ToUpper
            Dim altas_cubriciones As String = lineas(24).ToUpper

            ' Identifiers shorter than 10 characters are added numerically to the constant, and an
            ' empty one counts as 0. For example, "123" becomes "724020000000123", which is 15
            ' characters long and starts with "724", so it is padded below.
            If crotal.Length < 10 Then
                'es OID
                If crotal.Length = 0 Then crotal = 0
                crotal = CLng("724020000000000") + crotal
            End If
            ' A 15-character value starting with "724" gets four "0"s, a "4", two "0"s and an "A"
            ' prepended, giving 23 characters: "A004" + "0000" + the original value.
            If crotal.Length = 15 And crotal.StartsWith("724") Then
                While crotal.Length < 23
                    If crotal.Length = 22 Then
                        crotal = "A" & crotal
                    ElseIf crotal.Length = 19 Then
                        crotal = "4" & crotal
                    Else
                        crotal = "0" & crotal
                    End If
                End While
            ElseIf crotal.Length = 15 And Not crotal.StartsWith("724") Then
                ' Other 15-character values get seven "0"s and an "A", also 23 characters. Values
                ' of any other length stay unchanged.
                While crotal.Length < 23
                    If crotal.Length = 22 Then
                        crotal = "A" & crotal
                    Else
                        crotal = "0" & crotal
                    End If
                End While

            End If

            ' Records start with a "[" field and end with a "]" field, so the identifier is field
            ' 1 and lineas(n) is field n+1.
            If cod_listas = "S" Then
                listado.Add("[" & ";" & crotal & ";" & lineas(1) & ";" & lineas(2) & ";" & lineas(3) & ";" & lineas(4) & ";" & lineas(5) & ";" & lineas(6) & ";" _
                & lineas(7) & ";" & lineas(8) & ";" & lineas(9) & ";" & lineas(10) & ";" & lineas(11) & ";" & lineas(12) & ";" & "]")

            End If

            If altas_partos = "S" Then

                ' In this record, field 7 holds lineas(13) and field 8 holds lineas(12); the empty
                ' fields keep those positions fixed.
                partos.Add("[" & ";" & crotal & ";" & lineas(1) & ";" & lineas(2) & ";" & ";" & ";" & ";" & lineas(13) & ";" & lineas(12) & ";" & "]")
            End If


            If secados = "S" Then
                secado.Add("[" & ";" & crotal & ";" & lineas(14).Replace("Baja Cord", "Baja Cordero") & ";" & lineas(15) & ";" & "]")

            End If
            If bajas_animal = "S" Then
                bajas.Add("[" & ";" & crotal & ";" & lineas(16) & ";" & lineas(17) & ";" & "]")
            End If
            If altas_cubriciones = "S" Then
                cubriciones.Add("[" & ";" & crotal & ";" & lineas(18) & ";" & lineas(19) & ";" & "]")
            End If

        End While
        '-------------------------------------------------------------------------------------------------------

        sr.Close()
        ' The counter is reused by every writing loop below.
        Dim contador As Integer = 0
        'ahora crear los ficheros en función de las tablas de resllatdos
        'ordenar la tabla partos por fecha
        Try

            ' Index 12 of a listado record is lineas(11). If any date fails to parse, the empty
            ' Catch skips this output file and the next block still runs.
            Dim tablaPartos As ArrayList = Me.OrdenarPorFecha(listado, 12)
            If tablaPartos.Count > 0 Then
                Dim escribir As New StreamWriter(origen.Replace(".txt", "_partos.txt"))
                For contador = 0 To tablaPartos.Count - 1
                    ' Separators become "|" and every "/" in the whole line is removed, not just
                    ' those in dates.
                    escribir.WriteLine(tablaPartos(contador).ToString.Replace(";", "|").Replace("/", ""))
                Next
                escribir.Close()
            End If
        Catch ex As Exception

        End Try

        Try
            ' Index 7 of a partos record is lineas(13).
            Dim tablaSecados As ArrayList = Me.OrdenarPorFecha(partos, 7)

            If tablaSecados.Count > 0 Then
                Dim escribir As New StreamWriter(origen.Replace(".txt", "_secado.txt"))
                For contador = 0 To tablaSecados.Count - 1
                    escribir.WriteLine(tablaSecados(contador).ToString.Replace(";", "|").Replace("/", ""))
                Next
                escribir.Close()
            End If
        Catch ex As Exception

        End Try


        Try

            ' Index 3 is the second copied field, here lineas(15).
            Dim tablaBajas2 As ArrayList = Me.OrdenarPorFecha(secado, 3)
            If tablaBajas2.Count > 0 Then
                Dim escribir As New StreamWriter(origen.Replace(".txt", "_bajas.txt"))
                For contador = 0 To tablaBajas2.Count - 1
                    escribir.WriteLine(tablaBajas2(contador).ToString.Replace(";", "|").Replace("/", ""))
                Next
                escribir.Close()
            End If
        Catch ex As Exception

        End Try


        Try

            ' Index 3 here is lineas(17).
            Dim tablaListado2 As ArrayList = Me.OrdenarPorFecha(bajas, 3)
            If tablaListado2.Count > 0 Then
                Dim escribir As New StreamWriter(origen.Replace(".txt", "_listado.txt"))
                For contador = 0 To tablaListado2.Count - 1
                    escribir.WriteLine(tablaListado2(contador).ToString.Replace(";", "|").Replace("/", ""))
                Next
                escribir.Close()
            End If
        Catch ex As Exception

        End Try

        Try

            ' Index 3 here is lineas(19).
            Dim tablaListado2 As ArrayList = Me.OrdenarPorFecha(cubriciones, 3)
            If tablaListado2.Count > 0 Then
                Dim escribir As New StreamWriter(origen.Replace(".txt", "_cubriciones.txt"))
                For contador = 0 To tablaListado2.Count - 1
                    escribir.WriteLine(tablaListado2(contador).ToString.Replace(";", "|").Replace("/", ""))
                Next
                escribir.Close()
            End If
        Catch ex As Exception

        End Try


        ' Checks only that the file exists, so a file left by an earlier run is opened even if
        ' this run did not write it.
        If File.Exists(origen.Replace(".txt", "_partos.txt")) Then Process.Start(origen.Replace(".txt", "_partos.txt"))
        If File.Exists(origen.Replace(".txt", "_secado.txt")) Then Process.Start(origen.Replace(".txt", "_secado.txt"))
        If File.Exists(origen.Replace(".txt", "_bajas.txt")) Then Process.Start(origen.Replace(".txt", "_bajas.txt"))
        If File.Exists(origen.Replace(".txt", "_listado.txt")) Then Process.Start(origen.Replace(".txt", "_listado.txt"))
        If File.Exists(origen.Replace(".txt", "_cubriciones.txt")) Then Process.Start(origen.Replace(".txt", "_cubriciones.txt"))

        Return ""
    End Function
    ''' <summary>
    ''' Insertion sort on the date in field indice after splitting by ";". Each item goes before the
    ''' first already-placed item with a strictly later date, so items with equal dates keep their
    ''' input order. The cost is quadratic in the count.
    ''' </summary>
    Private Function OrdenarPorFecha(ByVal aOrigen As ArrayList, ByVal indice As Integer) As ArrayList
        Dim partosOrdenados As ArrayList = New ArrayList
        Dim i As Integer = 0

        For x As Integer = 0 To aOrigen.Count - 1
            For i = 0 To partosOrdenados.Count - 1
                ' Date.Parse uses the current culture and throws on text it cannot read; that
                ' exception propagates to the caller.
                If Date.Parse(partosOrdenados(i).ToString.Split(";")(indice)) > Date.Parse(aOrigen(x).ToString.Split(";")(indice)) Then
                    Exit For
                End If
            Next

            ' When no later date is found, the loop leaves i equal to Count, so the item is
            ' appended.
            partosOrdenados.Insert(i, aOrigen(x))


        Next
        Return partosOrdenados
    End Function

End Class

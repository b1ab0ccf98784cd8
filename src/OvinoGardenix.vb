' Turns semicolon-separated reader exports into pipe-delimited text files. Conversion and Faltas
' build their lines in memory and write them to a temporary dated file. SepararExplotaciones then
' reads that file back, adds its lines to the shared groups and writes one file per group. Finally
' every path in Creados is opened and the temporary file is deleted. Partos instead joins each
' birth line with the matching lines of a companion lamb file and writes one combined file. Each
' entry point leaves its summary in resultado for toString.
Imports System.IO

''' <summary>
''' Converts reader exports into text files under the "Ovino Gardenix" folder of the configured
''' destination. The archivos and Creados lists live on the instance, so one object keeps groups and
''' created paths from every earlier call.
''' </summary>
Public Class OvinoGardenix
    ''' <summary>
    ''' padre supplies label1, which every entry point updates with progress.
    ''' </summary>
    Dim padre As conversiones
    ''' <summary>
    ''' Set at the end of each entry point and returned by toString; it is Nothing before any entry
    ''' point has run.
    ''' </summary>
    Dim resultado As String
    ''' <summary>
    ''' archivos holds one ArrayList of lines per group, keyed by a field of its first line; Creados
    ''' holds every file path written by SepararExplotaciones.
    ''' </summary>
    Dim archivos, Creados As ArrayList
    Public Sub New(ByVal _padre As conversiones)
        padre = _padre
        archivos = New ArrayList
        Creados = New ArrayList
    End Sub
    ''' <summary>
    ''' Always returns True when it finishes; any parse or IO exception goes to the caller. Each
    ''' input line needs at least six fields.
    ''' </summary>
    Public Function Conversion(ByVal origen As String) As Boolean
        Dim leidos() As String = File.ReadAllLines(origen)
        ' The fixed value 8 is written as the third output field of every line.
        Dim tratamiento As Integer = 8
        Dim escritos(leidos.Length - 1) As String
        Dim contador As Integer
        For i As Integer = 0 To leidos.Length - 1
            Dim datos() As String = leidos(i).Split(";")
            Dim fecha As String = datos(2)
            ' Slashes are removed from the time, so "12/05" becomes "1205".
            Dim hora As String = datos(3).Replace("/", "")
            Dim explotacion As String
            Try
                ' Numeric holdings are zero-padded to four digits ("27" becomes "0027"), while
                ' non-numeric ones are kept as read.
                explotacion = Int32.Parse(datos(4)).ToString("0000")
            Catch ex As Exception
                explotacion = datos(4)
            End Try

            Dim boloChip As String = Bolo(datos(0))
            Dim sexo As String = datos(5)
            Dim linea As String
            ' A chip that Bolo lengthened from 15 characters to 23 is written both in field 5 and
            ' at the end; any other chip goes only in field 7 and leaves field 5 empty. Both
            ' layouts split into eight fields.
            If boloChip.Length = 23 Then
                linea = fecha & "|" & hora & "|" & tratamiento & "|" & explotacion & "|" & boloChip & "|" & sexo & "||" & boloChip
            Else
                linea = fecha & "|" & hora & "|" & tratamiento & "|" & explotacion & "||" & sexo & "|" & boloChip & "|"
            End If
            escritos(contador) = linea

            If i Mod 100 = 0 Then
                padre.label1.Text = "Líneas procesadas: " & i
                Application.DoEvents()
            End If
            contador += 1
        Next
        ' The destination comes from settings.ini, section General, key destino, and falls back to
        ' Documents\Miveto\Unitransfer\.
        Dim final As String = iniaccess.INIRead(My.Application.Info.DirectoryPath & "\settings.ini", "General", "destino", My.Computer.FileSystem.SpecialDirectories.MyDocuments & "\Miveto\Unitransfer\")
        ' Ensures there is exactly one backslash before the subfolder name.
        If final.EndsWith("\") Then
            final &= "Ovino Gardenix\"
        Else
            final &= "\Ovino Gardenix\"
        End If

        If Not Directory.Exists(final) Then
            Directory.CreateDirectory(final)
        End If

        ' If the dated name and its "(1)" variant already exist, the loop settles on "(2)".
        Dim ruta As String = final & Now.ToString("dd-MM-yyyy") & ".txt"

        Dim i2 As Integer = 0
        While File.Exists(ruta)
            i2 += 1
            ruta = final & Now.ToString("dd-MM-yyyy") & "(" & i2 & ").txt"
        End While

        ' This combined file only feeds SepararExplotaciones and is deleted afterwards, so only
        ' the per-group files remain.
        File.WriteAllLines(ruta, escritos)

        ' With sonFaltas False, lines are grouped by their first field, which in these lines holds
        ' the value taken from datos(2).
        SepararExplotaciones(ruta, False)

        ' Creados accumulates across calls, so this opens files from earlier calls on the same
        ' instance too, each with its associated program.
        For j As Integer = 0 To Creados.Count - 1
            Process.Start(Creados(j))
        Next

        resultado = "Proceso finalizado con éxito." & vbCrLf & _
            "Líneas procesadas: " & leidos.Length & vbCrLf & _
            "Explotaciones: " & Creados.Count

        File.Delete(ruta)
        Return True
    End Function
    ''' <summary>
    ''' Chips starting with "724" get the prefix "A0040000", other chips starting with a digit get
    ''' "A0000000", and the rest are unchanged, so a 15-digit chip becomes 23 characters. An empty
    ''' chip throws when chip(0) is read.
    ''' </summary>
    Private Function Bolo(ByVal chip As String) As String
        If chip.StartsWith("724") Then
            Return "A0040000" & chip
        Else
            If Char.IsDigit(chip(0)) Then
                Return "A0000000" & chip
            Else
                Return chip
            End If
        End If
    End Function
    ''' <summary>
    ''' Replaces a leading "724" with "ES", so "724000012345678" becomes "ES000012345678"; other
    ''' codes are returned unchanged.
    ''' </summary>
    Private Function Bolo2(ByVal codBolo As String) As String
        If codBolo.StartsWith("724") Then
            Return "ES" & codBolo.Substring(3)
        End If
        Return codBolo
    End Function
    Public Function toString() As String
        Return resultado
    End Function
    ''' <summary>
    ''' The return type is String, so the final True reaches the caller as "True". The date field
    ''' must look like dd/MM/yyyy, because the substrings at 8, 3 and 0 build yyMMdd.
    ''' </summary>
    Public Function Faltas(ByVal origen As String) As String
        Dim lineas() As String = File.ReadAllLines(origen)
        Dim escritos(lineas.Length - 1) As String
        Dim contador As Integer
        For i As Integer = 0 To lineas.Length - 1
            Dim datos() As String = lineas(i).Split(";")
            Dim fecha As String = datos(3).Substring(8, 2) & datos(3).Substring(3, 2) & datos(3).Substring(0, 2)
            Dim explotacion As String = datos(2)
            Dim boloOficial As String = Bolo2(datos(0))
            Dim numFaltas As String = datos(6)
            ' Only the exact text "0" is skipped, so "00" would still be written; contador counts
            ' kept lines only.
            If numFaltas <> "0" Then
                escritos(contador) = fecha & "|" & explotacion & "|" & boloOficial & "|" & numFaltas
                contador += 1
            End If
            If i Mod 100 = 0 Then
                padre.label1.Text = "Líneas procesadas: " & i
                Application.DoEvents()
            End If
        Next

        Dim final As String = iniaccess.INIRead(My.Application.Info.DirectoryPath & "\settings.ini", "General", "destino", My.Computer.FileSystem.SpecialDirectories.MyDocuments & "\Miveto\Unitransfer\")

        If final.EndsWith("\") Then
            final &= "Ovino Gardenix\"
        Else
            final &= "\Ovino Gardenix\"
        End If

        If Not Directory.Exists(final) Then
            Directory.CreateDirectory(final)
        End If
        Dim ruta As String = final & "FALTAS " & Now.ToString("dd-MM-yyyy") & ".txt"
        Dim i2 As Integer = 0
        While File.Exists(ruta)
            i2 += 1
            ruta = final & "FALTAS " & Now.ToString("dd-MM-yyyy") & "(" & i2 & ").txt"
        End While

        ' Copies only the filled prefix; with no kept lines this is an empty array, which produces
        ' an empty file and no new groups.
        Dim escritosFinal(contador - 1) As String
        For i As Integer = 0 To contador - 1
            escritosFinal(i) = escritos(i)
        Next


        File.WriteAllLines(ruta, escritosFinal)

        ' Here the grouping key is field 1, the holding.
        SepararExplotaciones(ruta, True)

        For j As Integer = 0 To Creados.Count - 1
            Process.Start(Creados(j))
        Next

        resultado = "Proceso finalizado con éxito." & vbCrLf & _
                   "Líneas procesadas: " & lineas.Length & vbCrLf & _
                   "Explotaciones: " & Creados.Count

        File.Delete(ruta)
        Return True
    End Function
    ''' <summary>
    ''' Lines are grouped by their holding '|' field (first for conversions, second for absences),
    ''' compared case-insensitively. Each group's file is named after the first line's casing of that field.
    ''' </summary>
    Private Sub SepararExplotaciones(ByVal ruta As String, Optional ByVal sonFaltas As Boolean = False)
        Dim lineas() As String = File.ReadAllLines(ruta)
        ' campo selects which '|' field is the grouping key.
        Dim campo As Integer = If(sonFaltas, 1, 0)

        For Each linea As String In lineas
            Dim explota As String = linea.Split("|")(campo)
            If archivos.Count = 0 Then
                Dim array As New ArrayList
                array.Add(linea)
                archivos.Add(array)
            Else
                Dim i As Integer
                ' Linear search over the groups; when no group matches, the loop ends with i equal
                ' to archivos.Count, which triggers creation of a new group below.
                For i = 0 To archivos.Count - 1
                    Dim array As ArrayList = archivos(i)
                    Dim s As String = array(0).ToString.Split("|")(campo).ToUpper
                    If s = explota.ToUpper Then
                        array.Add(linea)
                        Exit For
                    End If
                Next
                If i = archivos.Count Then
                    Dim array As New ArrayList
                    array.Add(linea)
                    archivos.Add(array)
                End If
            End If
        Next

        ' Every group in archivos is written, including groups filled by earlier calls, so their
        ' lines are written again to new numbered files.
        For i As Integer = 0 To archivos.Count - 1
            padre.label1.Text = "Separando explotaciones" & vbCrLf & (i + 1) & " de " & archivos.Count
            Application.DoEvents()
            Dim array As ArrayList = archivos(i)
            Dim s As String = array(0).ToString.Split("|")(campo)
            Dim final As String = iniaccess.INIRead(My.Application.Info.DirectoryPath & "\settings.ini", "General", "destino", My.Computer.FileSystem.SpecialDirectories.MyDocuments & "\Miveto\Unitransfer\")

            If final.EndsWith("\") Then
                final &= "Ovino Gardenix\"
            Else
                final &= "\Ovino Gardenix\"
            End If

            If Not Directory.Exists(final) Then
                Directory.CreateDirectory(final)
            End If

            ' A name that is taken gets "(1)", "(2)" and so on, so earlier outputs are never
            ' overwritten.
            Dim nombre As String
            If sonFaltas Then
                nombre = final & "Faltas " & s & ".txt"
            Else
                nombre = final & s & ".txt"
            End If
            Dim num As Integer = 0
            While File.Exists(nombre)
                num += 1
                If sonFaltas Then
                    nombre = final & "Faltas " & s & "(" & num & ").txt"
                Else
                    nombre = final & s & "(" & num & ").txt"
                End If
            End While

            Dim escritor As New StreamWriter(nombre)
            ' The same header is written for both conversions and absences.
            escritor.WriteLine("DATA|MARCA OFICIAL|ID ELECTRONIC|FALTA")
            For j As Integer = 0 To array.Count - 1
                escritor.WriteLine(array(j))
            Next
            escritor.Close()
            ' Recorded so the caller can open the file and count it in its summary.
            Creados.Add(nombre)
        Next


    End Sub
    ''' <summary>
    ''' Needs a companion file whose name is the path with ".txt" replaced by " log.txt",
    ''' e.g. "C:\DATOS\P.txt" becomes "C:\DATOS\P log.txt".
    ''' </summary>
    Public Function Partos(ByVal origen As String) As Boolean
        ' Throws before anything is read if the companion lamb file is missing.
        If Not File.Exists(RutaDelLog(origen)) Then
            Throw New Exception("Falta el archivo de corderos")
        End If
        Dim lineasOri() As String = File.ReadAllLines(origen)
        Dim escritos As String = ""
        Dim MadresTresPartos As String = ""
        Dim contadorLineas As Integer = 0
        Dim contador As Integer = 0
        For Each linea As String In lineasOri
            contadorLineas += 1
            ' Blank lines are skipped but still counted in contadorLineas; other lines need at
            ' least eleven fields.
            If linea = "" Then Continue For
            Dim bolo As String = linea.Split(";")(0)
            Dim fechaParto As String = linea.Split(";")(9).Replace("/", "")
            Dim estadoUbre As String = linea.Split(";")(10)
            ' Only lines with a birth date count as births and are written.
            If Not fechaParto.Trim() = "" Then
                contador += 1
                ' The lamb file is read again in full for each birth.
                Dim corderos() As String = BuscarCorderos(RutaDelLog(origen), bolo)
                ' Each record is wrapped in brackets and holds chip, date and udder state, then
                ' four fields for each of three lambs; slots for missing lambs are Nothing and
                ' concatenate as empty text.
                escritos &= "[" & bolo & "|" & fechaParto & "|" & estadoUbre & "|" & corderos(0) & "|" & corderos(1) & "|" & _
                                corderos(2) & "|" & corderos(3) & "|" & corderos(4) & "|" & corderos(5) & "|" & corderos(6) & "|" & _
                                corderos(7) & "|" & corderos(8) & "|" & corderos(9) & "|" & corderos(10) & "|" & corderos(11) & "|]" & vbCrLf

                ' Slot 12 holds the total number of matching lamb lines, so the warning lists
                ' mothers with four or more lambs, as the message says.
                If Integer.Parse(corderos(12)) > 3 Then
                    MadresTresPartos &= bolo & vbCrLf
                End If
            End If
            If contadorLineas Mod 10 = 0 Then
                padre.label1.Text = "Líneas procesadas : " & contadorLineas & vbCrLf & _
                    "Partos : " & contador
                Application.DoEvents()
            End If
        Next
        ' The output file is written and opened only when at least one birth was found.
        If contador > 0 Then
            Dim header As String = "[chip|Fecha|estado ubre|num cordero 1|sexo cordero 1|peso cordero 1|estado cordero 1|num cordero 2|sexo cordero 2|peso cordero 2|estado cordero 2|num cordero 3|sexo cordero 3|peso cordero 3|estado cordero 3|]" & vbCrLf
            Dim final As String = iniaccess.INIRead(My.Application.Info.DirectoryPath & "\settings.ini", "General", "destino", My.Computer.FileSystem.SpecialDirectories.MyDocuments & "\Miveto\Unitransfer\")

            If final.EndsWith("\") Then
                final &= "Ovino Gardenix\"
            Else
                final &= "\Ovino Gardenix\"
            End If

            If Not Directory.Exists(final) Then
                Directory.CreateDirectory(final)
            End If
            Dim ruta As String = final & "Partos " & Now.ToString("dd-MM-yyyy") & ".txt"
            Dim i As Integer = 0
            While File.Exists(ruta)
                i += 1
                ruta = final & "Partos " & Now.ToString("dd-MM-yyyy") & "(" & i & ").txt"
            End While
            ' Header and records are both uppercased before writing.
            File.WriteAllText(ruta, header.ToUpper & escritos.ToUpper)
            Process.Start(ruta)
        End If
        If Not MadresTresPartos = "" Then
            MsgBox("Los siguientes animales tienen 4 o más corderos en el parto:" & vbCrLf & MadresTresPartos, MsgBoxStyle.Critical + MsgBoxStyle.OkOnly, "ATENCIÓN")
        End If
        resultado = "Proceso finalizado con éxito." & vbCrLf & _
                   "Líneas procesadas: " & lineasOri.Length & vbCrLf & _
                   "Partos: " & contador

        ' Returns False even on success; the outcome is reported through resultado.
        Return False
    End Function
    ''' <summary>
    ''' Lamb n fills slots 4*(n-1) to 4*(n-1)+3 with number, sex, weight and state; only the first
    ''' three matches are stored, and slot 12 gets the count of all matches, e.g. 4 for four
    ''' matching lines. The mother is matched exactly, case included.
    ''' </summary>
    Private Function BuscarCorderos(ByVal archivo As String, ByVal madre As String) As String()
        Dim lineas() As String = File.ReadAllLines(archivo)
        Dim datos(12) As String
        Dim contador As Integer = 0
        For Each linea As String In lineas
            If linea.Split(";")(0) = madre Then
                contador += 1
                Dim cont As Integer
                Select Case contador
                    Case 1
                        cont = 0
                    Case 2
                        cont = 4
                    Case 3
                        cont = 8
                End Select

                If contador < 4 Then
                    datos(cont) = linea.Split(";")(1)
                    datos(cont + 1) = linea.Split(";")(3)
                    ' The decimal point becomes a comma, so "3.5" is stored as "3,5".
                    datos(cont + 2) = linea.Split(";")(4).Replace(".", ",")
                    datos(cont + 3) = EstadoCordero(linea.Split(";")(2))
                End If
            End If
        Next
        datos(12) = contador
        Return datos
    End Function
    ''' <summary>
    ''' Matching ignores case but not surrounding spaces: "VIVO" gives V, "muerto" gives A, "Muerto
    ''' 48h" gives M, and any other value gives an empty string.
    ''' </summary>
    Private Function EstadoCordero(ByVal _estado As String) As String
        Dim estado As String = _estado.ToUpper()
        Select Case estado
            Case "vivo".ToUpper()
                Return "V"
            Case "Muerto".ToUpper
                Return "A"
            Case "Muerto 48h".ToUpper
                Return "M"
            Case Else
                Return ""
        End Select
    End Function
End Class

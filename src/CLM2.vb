' Converts semicolon-separated sheep and goat identification exports into bracketed,
' pipe-delimited records, and converts those records back. GenerarFichero and
' GenerarFicheroCebadero read the source line by line and keep only rows with a value in column 8.
' Each kept field goes through a validator that throws on bad input after storing the offending
' value in varios. The record is written to a fresh file under the folder named in settings.ini,
' and any failure deletes that file and returns the message with the line count.
' GenerarFicheroSaneamiento writes a shorter three-field record, while InversoCLM rebuilds
' semicolon rows in a hidden temp file using the i-prefixed inverse helpers.
Imports LybraVb
Imports System.IO
Imports universal.templates

Public Class CLM2
    ''' <summary>
    ''' Form whose label1 shows progress; only GenerarFichero and GenerarFicheroCebadero touch it,
    ''' once per written row.
    ''' </summary>
    Private padre As conversiones
    ''' <summary>
    ''' oMain may be omitted, but the two Generar functions above then fail on their first written
    ''' row when they set padre.label1.
    ''' </summary>
    Public Sub New(Optional ByVal oMain As conversiones = Nothing)
        padre = oMain
    End Sub

    ''' <summary>
    ''' Genera fichero de identificación.
    ''' </summary>
    ''' <param name="origen">Fichero origen desde donde se va a hacer la conversión.</param>
    ''' <returns>Mensaje de resultado. Se puede usar para mostrarselo al usuario</returns>
    Public Function GenerarFicheroCebadero(ByVal origen As String) As String
        ' Counts every line read, including skipped ones, so progress text and error line numbers
        ' match the source file; totalLineasGeneradas counts only written rows and alone decides
        ' success.
        Dim totalLineasLeidas As Integer
        Dim totalLineasGeneradas As Integer = 0
        ' The base folder is the "destino" key of section "general" in settings.ini, defaulting
        ' under MyDocuments; this converter adds a Cebadero subfolder so its output never collides
        ' with GenerarFichero's.
        Dim destino As String = iniaccess.INIRead(AppDomain.CurrentDomain.BaseDirectory & "\settings.ini", "general", "destino", My.Computer.FileSystem.SpecialDirectories.MyDocuments & "\Miveto\UniTransfer") & "\Castilla-La Mancha\Cebadero"
        'Construimos el sistema de directorios
        If Not Directory.Exists(destino) Then Directory.CreateDirectory(destino)

        'Obtenemos el nombre del fichero de destino
        ' The "(n)" is inserted between the file name and its extension. For C:\in\a.txt the
        ' name is destino\a.txt, then destino\a(1).txt.
        Dim nombreDestino As String = NombreLibre(destino & "\" & Path.GetFileNameWithoutExtension(origen), Path.GetExtension(origen))

        ' The writer stays Nothing until the first qualifying row, so a source with no such rows
        ' leaves no empty output file behind.
        Dim sr As New StreamReader(origen)
        Dim sw As StreamWriter = Nothing
        While sr.EndOfStream = False
            Dim linea() As String = sr.ReadLine.Split(";")
            totalLineasLeidas += 1
            'Solo se genera si la fecha de identificación contiene algún valor
            If linea.Length > 8 AndAlso linea(8) <> "" Then
                If sw Is Nothing Then sw = New StreamWriter(nombreDestino)
                totalLineasGeneradas += 1
                'El proceso de cambio no se hace directamente, ya que se pueden generar errores en mitad del proceso, y como trabajamos
                'con archivos 'de texto, estos errores no se desharían. La variable de texto 'm' llevará los datos originales.
                Dim m(9) As String
                'Realizamos los cambios
                Try
                    ' m(0) drives the breed branch: a source "0" becomes "1" (ovine, breed from
                    ' column 4, m(3) left empty) and "1" becomes "2" (caprine, breed from column
                    ' 3, m(4) left empty).
                    m(0) = Especie(linea(1))
                    ' The first character of column 0 is replaced by "A", e.g. "1724…" becomes
                    ' "A724…"; an empty column 0 makes Substring throw, which the Catch reports.
                    m(1) = "A" & linea(0).Substring(1)
                    m(2) = Sexo(linea(2))
                    If CInt(m(0)) = 1 Then
                        'Ovino
                        m(3) = ""
                        m(4) = RazaOvino(linea(4))
                    ElseIf CInt(m(0)) = 2 Then
                        'Caprino
                        m(4) = ""
                        m(3) = RazaCaprino(linea(3))
                    End If
                    m(5) = TipoID(linea(5))
                    ' This format carries two holdings: m(6) comes from column 9 and m(9) from
                    ' column 6, giving ten fields per record.
                    m(6) = Explotacion(linea(9))
                    ' Its Boolean result is ignored; only the exception matters, and it fires
                    ' before the dates are reformatted.
                    CompruebaFechas(linea(7), linea(8))
                    ' Date.Parse follows the current culture, then the date is rewritten as
                    ' ddMMyyyy, e.g. 05/03/2021 becomes 05032021.
                    m(7) = Date.Parse(linea(7)).ToString("ddMMyyyy")
                    m(8) = Date.Parse(linea(8)).ToString("ddMMyyyy")
                    m(9) = Explotacion(linea(6))
                Catch ex As Exception
                    ' sw is always set by this point because it is created before the Try. Both
                    ' streams are closed first because the open writer would block File.Delete, so
                    ' a bad row discards every row already written.
                    sw.Close()
                    sr.Close()
                    sw.Dispose()
                    sr.Dispose()
                    File.Delete(nombreDestino)
                    ' The line count is appended directly, e.g. "Error en el sexo(Línea: 12)".
                    Return ex.Message & "(Línea: " & totalLineasLeidas & ")"
                End Try

                'Si llegamos hasta aquí es que los datos se han transformado correctamente
                Dim resultado As String = "["
                ' Joins the fields with "|" inside brackets, e.g.
                ' "[1|A…|01||ov|02|ES…|05032021|10032021|ES…]"; the empty breed slot shows as two
                ' adjacent pipes.
                For z As Integer = 0 To m.Length - 2
                    resultado &= m(z) & "|"
                Next
                resultado &= m(m.Length - 1) & "]"
                sw.WriteLine(resultado)
                ' Both statements run only for written rows, so DoEvents fires when a written
                ' row's read count is a multiple of 100.
                padre.label1.Text = "Procesadas: " & totalLineasLeidas & " líneas"
                If (totalLineasLeidas Mod 100) = 0 Then Application.DoEvents()
            End If
        End While
        sr.Close()
        If sw IsNot Nothing Then sw.Close()
        If totalLineasGeneradas > 0 Then
            ' Opens the finished file with whatever program the system associates with its
            ' extension.
            Process.Start(nombreDestino)
            Return "El proceso ha finalizado con éxito." & vbCrLf & "Líneas procesadas: " & totalLineasGeneradas
        Else
            Return "No se ha creado ningún archivo de identificación."
        End If

    End Function

    ''' <summary>
    ''' Same pipeline as GenerarFicheroCebadero, but it writes into the Castilla-La Mancha folder
    ''' itself and produces nine fields with a single holding.
    ''' </summary>
    Public Function GenerarFichero(ByVal origen As String) As String
        Dim totalLineasLeidas As Integer
        Dim totalLineasGeneradas As Integer = 0
        Dim destino As String = iniaccess.INIRead(AppDomain.CurrentDomain.BaseDirectory & "\settings.ini", "general", "destino", My.Computer.FileSystem.SpecialDirectories.MyDocuments & "\Miveto\UniTransfer") & "\Castilla-La Mancha"
        'Construimos el sistema de directorios
        If Not Directory.Exists(destino) Then Directory.CreateDirectory(destino)

        'Obtenemos el nombre del fichero de destino
        Dim nombreDestino As String = NombreLibre(destino & "\" & Path.GetFileNameWithoutExtension(origen), Path.GetExtension(origen))

        Dim sr As New StreamReader(origen)
        Dim sw As StreamWriter = Nothing
        While sr.EndOfStream = False
            Dim linea() As String = sr.ReadLine.Split(";")
            totalLineasLeidas += 1
            'Solo se genera si la fecha de identificación contiene algún valor
            If linea.Length > 8 AndAlso linea(8) <> "" Then
                If sw Is Nothing Then sw = New StreamWriter(nombreDestino)
                totalLineasGeneradas += 1
                'El proceso de cambio no se hace directamente, ya que se pueden generar errores en mitad del proceso, y como trabajamos
                'con archivos 'de texto, estos errores no se desharían. La variable de texto 'm' llevará los datos originales.
                Dim m(8) As String
                'Realizamos los cambios
                Try
                    m(0) = Especie(linea(1))
                    m(1) = "A" & linea(0).Substring(1)
                    m(2) = Sexo(linea(2))
                    If CInt(m(0)) = 1 Then
                        'Ovino
                        m(3) = ""
                        m(4) = RazaOvino(linea(4))
                    ElseIf CInt(m(0)) = 2 Then
                        'Caprino
                        m(4) = ""
                        m(3) = RazaCaprino(linea(3))
                    End If
                    m(5) = TipoID(linea(5))
                    ' Here the holding comes from column 6, while GenerarFicheroCebadero puts
                    ' column 9 in this slot.
                    m(6) = Explotacion(linea(6))
                    CompruebaFechas(linea(7), linea(8))
                    m(7) = Date.Parse(linea(7)).ToString("ddMMyyyy")
                    m(8) = Date.Parse(linea(8)).ToString("ddMMyyyy")
                Catch ex As Exception
                    sw.Close()
                    sr.Close()
                    sw.Dispose()
                    sr.Dispose()
                    File.Delete(nombreDestino)
                    Return ex.Message & "(Línea: " & totalLineasLeidas & ")"
                End Try

                'Si llegamos hasta aquí es que los datos se han transformado correctamente
                Dim resultado As String = "["
                For z As Integer = 0 To m.Length - 2
                    resultado &= m(z) & "|"
                Next
                resultado &= m(m.Length - 1) & "]"
                sw.WriteLine(resultado)
                padre.label1.Text = "Procesadas: " & totalLineasLeidas & " líneas"
                If (totalLineasLeidas Mod 100) = 0 Then Application.DoEvents()
            End If
        End While
        sr.Close()
        If sw IsNot Nothing Then sw.Close()

        If totalLineasGeneradas > 0 Then
            Process.Start(nombreDestino)
            Return "El proceso ha finalizado con éxito." & vbCrLf & "Líneas procesadas: " & totalLineasGeneradas
        Else
            Return "No se ha creado ningún archivo de identificación."
        End If
    End Function

    ''' <summary>
    ''' Accepts only 23-character values and returns the last 16 characters (23 − 7).
    ''' </summary>
    Private Function NumeroID(ByVal _Bolo As String) As String
        If _Bolo.Length = 23 Then
            Return _Bolo.Substring(7)
        Else
            Throw New Exception("Error en el número de bolo, no es un número válido.")
        End If
    End Function

    ''' <summary>
    ''' Both failure kinds land in this method's own Catch, which tells them apart only by message
    ''' text, so the two identical strings must stay in step. Equal dates are rejected because
    ''' Compare must be strictly negative, e.g. 01/02/2020 and 01/02/2020 fail.
    ''' </summary>
    Private Function CompruebaFechas(ByVal FN As String, ByVal FId As String) As Boolean
        Try
            If Date.Compare(Date.Parse(FN), Date.Parse(FId)) < 0 Then
                Return True
            Else
                varios._FechaNac = FN
                varios._FechaIde = FId
                Throw New Exception("La fecha de nacimiento tiene que ser anterior a la de identificación.")
            End If
        Catch ex As Exception
            varios._FechaNac = FN
            varios._FechaIde = FId
            If ex.Message = "La fecha de nacimiento tiene que ser anterior a la de identificación." Then
                Throw New Exception("La fecha de nacimiento tiene que ser anterior a la de identificación.")
            Else
                Throw New Exception("La fecha de nacimiento y/o de identificación no son válidas.")
            End If
        End Try
    End Function

    ''' <summary>
    ''' Case-insensitive mapping: "m" or "M" gives "01", "h" or "H" gives "02", and anything else,
    ''' including empty, throws.
    ''' </summary>
    Private Function Sexo(ByVal _Sexo As String) As String
        If _Sexo.ToUpper = "M" Then
            Return "01"
        ElseIf _Sexo.ToUpper = "H" Then
            Return "02"
        Else
            varios._Sexo = _Sexo
            Throw New Exception("Error en el sexo")
        End If
    End Function

    Private Function Explotacion(ByVal _explo As String) As String
        ' Val reads only a leading number, so "ABC…" or "000…" both yield 0 and are rejected; Or
        ' evaluates both tests, which is harmless here.
        If _explo.Trim.Length = 0 Or
            Val(_explo) = 0 Then
            varios._Explotacion = _explo
            Throw New Exception("Error en la explotación " & _explo)
        Else
            Dim TestCp As Boolean
            Try
                ' A one-character value makes Substring throw; the Catch turns that into the
                ' generic holding error.
                TestCp = codigoProvincia(_explo.Substring(0, 2))
            Catch ex As Exception
                varios._Explotacion = _explo
                Throw New Exception("Error en la explotación " & _explo)
            End Try
            ' The value must be exactly 12 characters and is returned with "ES" in front, e.g.
            ' "450010000001" becomes "ES450010000001".
            If TestCp And _explo.Length = 12 Then
                Return "ES" & _explo
            ElseIf _explo.Length <> 12 Then
                varios._Explotacion = _explo
                Throw New Exception("Error en la explotación (no tiene 12 dígitos)" & _explo)
            Else
                varios._Explotacion = _explo
                Throw New Exception("Error en la explotación " & _explo)
            End If
        End If
    End Function

    ''' <summary>
    ''' Returns True for any two characters, so the length test in Explotacion is what decides.
    ''' </summary>
    Private Function codigoProvincia(ByVal cp As String) As Boolean
        Return True
    End Function

    ''' <summary>
    ''' Case-insensitive codes: CR→01, BCR→02, CH→03, CRE→04; any other value is stored in varios
    ''' and throws.
    ''' </summary>
    Private Function TipoID(ByVal _tipoId) As String
        Select Case _tipoId.ToUpper
            Case "CR"
                Return "01"
            Case "BCR"
                Return "02"
            Case "CH"
                Return "03"
            Case "CRE"
                Return "04"
            Case Else
                varios._TipoID = _tipoId
                Throw New Exception("Error en el tipo de identificación")
        End Select
    End Function

    ''' <summary>
    ''' Source "0" becomes "1" and "1" becomes "2"; ToUpper has no effect on digits.
    ''' </summary>
    Private Function Especie(ByVal _esp As String) As String
        If _esp.ToUpper = "0" Then
            Return "1"
        ElseIf _esp.ToUpper = "1" Then
            Return "2"
        Else
            varios._Especie = _esp
            Throw New Exception("Error en la especie.")
        End If
    End Function

    Private Function RazaOvino(ByVal _raza As String) As String
        ' The table is reread from disk on every call, which means once per converted ovine row.
        ' Each line is "source;target", and the first line whose source matches case-insensitively
        ' supplies the result.
        Dim sr As StreamReader = New StreamReader(AppDomain.CurrentDomain.BaseDirectory & "data\rzclmo.und")
        Dim cList As New ArrayList
        cList.Clear()
        While sr.EndOfStream = False
            cList.Add(sr.ReadLine())
        End While
        sr.Close()
        For i As Integer = 0 To cList.Count - 1
            Dim linea() As String = cList.Item(i).ToString.Split(";")
            If linea(0).ToUpper = _raza.ToUpper Then Return linea(1)
        Next
        varios._RazaAntigua = _raza
        Throw New Exception("No se encuentra la raza ovina " & _raza)
    End Function

    Private Function RazaCaprino(ByVal _raza As String) As String
        ' Same lookup as RazaOvino but against the caprine table rzclmc.und.
        Dim sr As StreamReader = New StreamReader(AppDomain.CurrentDomain.BaseDirectory & "data\rzclmc.und")
        Dim cList As New ArrayList
        cList.Clear()
        While sr.EndOfStream = False
            cList.Add(sr.ReadLine())
        End While
        sr.Close()
        For i As Integer = 0 To cList.Count - 1
            Dim linea() As String = cList.Item(i).ToString.Split(";")
            If linea(0).ToUpper = _raza.ToUpper Then Return linea(1)
        Next
        varios._RazaAntigua = _raza
        Throw New Exception("No se encuentra la raza caprina " & _raza)
    End Function

    ''' <summary>
    ''' Reads columns 0 and 10–12, needs no validators, and reports failures through a dialog
    ''' instead of the returned text.
    ''' </summary>
    Public Function GenerarFicheroSaneamiento(ByVal origen As String) As String
        ' Here the counter includes only written rows, so it doubles as the success test below.
        Dim totalLineasLeidas As Integer = 0
        Dim sr As New StreamReader(origen)
        Dim destino As String = iniaccess.INIRead(AppDomain.CurrentDomain.BaseDirectory & "\settings.ini", "general", "destino", My.Computer.FileSystem.SpecialDirectories.MyDocuments & "\Miveto\UniTransfer") & "\Castilla-La Mancha"
        If Not Directory.Exists(destino) Then Directory.CreateDirectory(destino)
        Dim contador As Integer = 0
        ' The substring keeps the leading backslash, so it joins directly to destino; Replace
        ' changes every ".txt" in the name, e.g. "a.txt" becomes "\a.Saneamiento.txt".
        Dim nombreDestino As String = destino & origen.Substring(origen.LastIndexOf("\")).Replace(".txt", ".Saneamiento.txt")
        While File.Exists(nombreDestino)
            contador += 1
            ' Collision names use no dot before the suffix, e.g. "aSaneamiento(1).txt", unlike the
            ' first candidate.
            nombreDestino = destino & "\" & Path.GetFileNameWithoutExtension(origen) & "Saneamiento(" & contador & ")" & Path.GetExtension(origen)
        End While

        Dim linea() As String
        Dim sw As StreamWriter = Nothing
        While Not sr.EndOfStream
            linea = sr.ReadLine.Split(";")
            ' A row needs at least 13 columns and a non-empty column 12 to be written.
            If linea.Length > 12 AndAlso linea(12) <> "" Then
                totalLineasLeidas += 1

                Try
                    If sw Is Nothing Then sw = New StreamWriter(nombreDestino)
                    Dim resultado = "["
                    ' Column 0 from index 7 on, then column 10 with column 11 padded to four
                    ' digits (e.g. "45" and "7" give "450007"), then column 12 without slashes
                    ' (e.g. "05/03/2021" gives "05032021").
                    resultado &= linea(0).Substring(7) & "|"
                    resultado &= linea(10) & Integer.Parse(linea(11)).ToString("0000") & "|"
                    resultado &= linea(12).Replace("/", "") & "]"
                    sw.WriteLine(resultado)
                Catch ex As Exception
                    ' Both an error and an input with no qualifying rows return Nothing; only the
                    ' dialog shown here separates the two cases.
                    Dim msg As New MsgBoxError("Se ha producido un error inesperado en la conversión de saneamiento. No se creará fichero.")
                    If sw IsNot Nothing Then sw.Close()
                    sr.Close()
                    File.Delete(nombreDestino)
                    msg.ShowDialog()
                    Return Nothing
                End Try
            End If
        End While
        If sw IsNot Nothing Then sw.Close()
        sr.Close()
        If totalLineasLeidas > 0 Then
            Process.Start(nombreDestino)
            Return "El proceso ha finalizado correctamente." & vbCrLf & "Líneas procesadas: " & totalLineasLeidas
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Returns the path of a temp file rather than a message, and the caller reads the result from
    ''' there.
    ''' </summary>
    Public Function InversoCLM(ByVal origen As String) As String
        'Creación del directorio temporal
        Dim directorioTemporal As String = AppDomain.CurrentDomain.BaseDirectory & "Temp"
        If Not Directory.Exists(directorioTemporal) Then
            Try
                'Creamos los directorios
                Directory.CreateDirectory(directorioTemporal)
                'Establecemos atributos
                Dim di As New DirectoryInfo(directorioTemporal)
                di.CreationTime = Now
                di.LastAccessTime = Now
                di.LastWriteTime = Now
                ' 0 + Hidden leaves Hidden as the only attribute. Failures in this block are
                ' swallowed, so a directory that could not be created surfaces later when the
                ' StreamWriter opens.
                di.Attributes = 0 + FileAttributes.Hidden
            Catch ex As Exception

            End Try
        End If
        Dim rnd As New Random
        ' Random.Next excludes its upper bound, so the prefix runs 0001–9998, e.g.
        ' "0042cm153012.txt.tmp".
        Dim destino As String = directorioTemporal & "\" & rnd.Next(1, 9999).ToString("0000") & "cm" & Now.ToString("HHmmss") & ".txt.tmp"
        'Inicios de proceso
        Dim sr As StreamReader
        Dim sw As StreamWriter

        sr = New StreamReader(origen)
        sw = New StreamWriter(destino)
        Dim formatoBolo As Boolean = False
        Dim linea As Integer = 1
        ' First pass stops at the first nine-field record whose second field matches either
        ' identifier pattern.
        While Not sr.EndOfStream
            Dim linea_ As String = sr.ReadLine
            ' Only nine-field records are converted, which is GenerarFichero's layout;
            ' GenerarFicheroCebadero's ten-field records are skipped.
            Dim dt() As String = linea_.Replace("[", "").Replace("]", "").Split("|")
            If dt.Length = 9 Then
                Dim RegEx As New reg_ex
                If RegEx.MatchRegex(dt(1), "A(\d{22})") Or RegEx.MatchRegex(dt(1), "\d{16}") Then
                    formatoBolo = True
                    Exit While
                End If
            End If
            linea += 1
        End While
        sr.Close()
        sr = Nothing
        sr = New StreamReader(origen)
        Dim lineasProcesadas As Integer = 0
        Try
        While Not sr.EndOfStream
            lineasProcesadas += 1
            Dim linea_ As String = sr.ReadLine
            Dim dt() As String = linea_.Replace("[", "").Replace("]", "").Split("|")
            If dt.Length = 9 Then
                Dim RegEx As New reg_ex
                If RegEx.MatchRegex(dt(1), "A(\d{22})") Or RegEx.MatchRegex(dt(1), "\d{16}") Then
                    Dim registro As String = ""
                    ' Output columns: 0 identifier, 1 empty, 2 species, 3 sex, 4 caprine breed, 5
                    ' ovine breed, 6 identification type, 7 holding, 8 birth date, 9
                    ' identification date, then four more separators.
                    registro &= inversoChip(dt(1)) & ";;"
                    registro &= iEspecie(dt(0)) & ";"
                    registro &= iSexo(dt(2)) & ";"
                    ' Only "1" takes the ovine branch; any other species code, including "2", is
                    ' treated as caprine.
                    If dt(0) = "1" Then
                        'Raza Ovino
                        registro &= ";" & iRazaOvino(dt(4)) & ";"
                    Else
                        'Raza Caprino
                        registro &= iRazaCaprino(dt(3)) & ";;"
                    End If
                    registro &= iTipoID(dt(5)) & ";"
                    registro &= iExplotacion(dt(6)) & ";"
                    registro &= iFnac(dt(7)) & ";"
                    registro &= iFId(dt(8)) & ";;;;"
                    sw.WriteLine(registro)
                End If
            End If
        End While
        Finally
            ' Finally closes both streams even when a helper throws; the exception still reaches
            ' the caller and the partial temp file remains.
            sw.Close()
            sr.Close()
        End Try
        Return destino
    End Function

    Private Function inversoChip(ByVal _chip As String) As String
        ' A 23-character identifier has its first character (the "A") replaced by "1"; a
        ' 16-character one gets "1004000" prepended, also reaching 23 characters.
        If _chip.Length = 23 Then
            Return "1" & _chip.Substring(1)
        ElseIf _chip.Length = 16 Then
            Return "1004000" & _chip
        End If
    End Function

    ''' <summary>
    ''' Inverse of Sexo; an empty value passes through as empty.
    ''' </summary>
    Private Function iSexo(ByVal _Sexo As String) As String
        If _Sexo = "" Then
            Return ""
        ElseIf _Sexo.ToUpper = "01" Then
            Return "M"
        ElseIf _Sexo.ToUpper = "02" Then
            Return "H"
        Else
            varios._Sexo = _Sexo
            Throw New Exception("Error en el sexo")
        End If
    End Function

    ''' <summary>
    ''' Searches the same ovine table in reverse, matching column 1 and returning column 0, so when
    ''' several source codes share one target the first line wins.
    ''' </summary>
    Private Function iRazaOvino(ByVal _raza As String) As String
        If _raza = "" Then
            Return ""
        Else
            Dim sr As StreamReader = New StreamReader(AppDomain.CurrentDomain.BaseDirectory & "data\rzclmo.und")
            Dim cList As New ArrayList
            cList.Clear()
            While sr.EndOfStream = False
                cList.Add(sr.ReadLine())
            End While
            sr.Close()
            For i As Integer = 0 To cList.Count - 1
                Dim linea() As String = cList.Item(i).ToString.Split(";")
                If linea(1).ToUpper = _raza.ToUpper Then Return linea(0)
            Next
            varios._RazaAntigua = _raza
            Throw New Exception("No se encuentra la raza ovina " & _raza)
        End If
    End Function

    ''' <summary>
    ''' Reverse caprine lookup with the same first-match rule.
    ''' </summary>
    Private Function iRazaCaprino(ByVal _raza As String) As String
        If _raza = "" Then
            Return ""
        Else
            Dim sr As StreamReader = New StreamReader(AppDomain.CurrentDomain.BaseDirectory & "data\rzclmc.und")
            Dim cList As New ArrayList
            cList.Clear()
            While sr.EndOfStream = False
                cList.Add(sr.ReadLine())
            End While
            sr.Close()
            For i As Integer = 0 To cList.Count - 1
                Dim linea() As String = cList.Item(i).ToString.Split(";")
                If linea(1).ToUpper = _raza.ToUpper Then Return linea(0)
            Next
            varios._RazaAntigua = _raza
            Throw New Exception("No se encuentra la raza caprina " & _raza)
        End If
    End Function

    ''' <summary>
    ''' Inverse of Especie: "1" becomes "0", "2" becomes "1", and empty stays empty.
    ''' </summary>
    Private Function iEspecie(ByVal _esp As String) As String
        If _esp = "" Then
            Return ""
        ElseIf _esp.ToUpper = "1" Then
            Return "0"
        ElseIf _esp.ToUpper = "2" Then
            Return "1"
        Else
            varios._Especie = _esp
            Throw New Exception("Error en la especie.")
        End If
    End Function

    ''' <summary>
    ''' Returns "BCr" for every input.
    ''' </summary>
    Private Function iTipoID(ByVal _tipoId) As String
        Return "BCr"
    End Function

    Private Function iExplotacion(ByVal _Explo As String) As String
        ' Removes every "ES" after uppercasing, not only the prefix, e.g. "ES450010000001" becomes
        ' "450010000001".
        Return _Explo.ToUpper.Replace("ES", "")
    End Function

    Private Function iFnac(ByVal _FN As String) As String
        If _FN = "" Then
            Return ""
        Else
            ' Rewrites ddMMyyyy as dd/MM/yyyy, e.g. "05032021" becomes "05/03/2021"; values
            ' shorter than four characters throw.
            Return _FN.Substring(0, 2) & "/" & _FN.Substring(2, 2) & "/" & _FN.Substring(4)
        End If
    End Function

    Private Function iFId(ByVal _FId As String) As String
        If _FId = "" Then
            Return ""
        Else
            ' Same reformatting as iFnac, applied to the identification date.
            Return _FId.Substring(0, 2) & "/" & _FId.Substring(2, 2) & "/" & _FId.Substring(4)
        End If
    End Function


End Class

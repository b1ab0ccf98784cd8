' Turns semicolon-separated animal record files into per-holding outputs. Recenso builds bracketed
' pipe-separated records, groups them by holding and writes one text file per holding. generar
' splits records into holding-and-species groups with SepararExplotaciones, orders each group by
' field 2 or 3 with OrdenarShell, and fills an Excel template through late-bound COM, saving one
' workbook per group. Archivos carries those groups from SepararExplotaciones to generar, and
' miError holds the last validation failure, set just before the matching exception is thrown and
' read through getError. Progress text goes to padre.label1, so generar and the helpers it calls
' need the constructor that takes the form.
Imports System.Windows.Forms.Application
Imports System.Text
Imports System.IO
Public Class CLM_Saneamiento2
    ''' <summary>
    ''' Receives progress text through label1 in generar, HojaNueva, SepararExplotaciones and
    ''' OrdenarShell. Only the form-taking constructor assigns it, so with the parameterless
    ''' constructor those methods fail when they reach label1.
    ''' </summary>
    Private padre As conversiones
    ''' <summary>
    ''' Each item is an ArrayList of raw input lines that share field 7 (holding) and field 8
    ''' (species). SepararExplotaciones clears and refills it, and generar then reads it group by
    ''' group.
    ''' </summary>
    Private Archivos As New ArrayList
    ''' <summary>
    ''' Assigned just before a validation exception is thrown, and never reset. After a successful
    ''' run it can still hold the error from an earlier call.
    ''' </summary>
    Private miError As ErrorCLM

    ''' <summary>
    ''' Lets a caller that caught one of the validation exceptions find the file, zero-based line
    ''' and field index recorded for it.
    ''' </summary>
    Function getError() As ErrorCLM
        Return miError
    End Function

    ''' <summary>
    ''' Leaves padre as Nothing. That is enough for Recenso, InformePerdidas and
    ''' OficialToSaneamientoLOG, which never touch padre.
    ''' </summary>
    Public Sub New()
    End Sub
    ''' <summary>
    ''' The form is stored in a field typed conversiones, so the object passed in must be a
    ''' conversiones form or the implicit conversion fails at run time.
    ''' </summary>
    Public Sub New(ByRef oMain As Windows.Forms.Form)
        padre = oMain
    End Sub

    ''' <summary>
    ''' Reads origen, where field 0 is the identifier, field 7 the holding, field 8 the species
    ''' letter and field 17 the date (field 12 as a fallback when conSaneamiento is set). Each
    ''' record becomes "[species|identifier|holding|date]" followed by a ♥ separator. With
    ''' conIdentificacion it also merges records from a sibling table file. It then writes one text
    ''' file per holding under the Recenso CLM folder, opens each one and returns the number of
    ''' files written.
    ''' </summary>
    Function Recenso(ByVal origen As String, Optional ByVal conSaneamiento As Boolean = False, Optional ByVal conIdentificacion As Boolean = False) As String
        Dim Cont As Integer = 0
        Dim listaArchivos As New ArrayList
        Dim Hojas As Integer = 0
        Dim H_Total As Integer = 0
        Dim codigo As New StringBuilder
        If File.Exists(origen) Then
            Dim regs As String() = File.ReadAllLines(origen)
            Dim reg_total As Integer = regs.Length
            For reg = 0 To regs.Length - 1
                Dim linea As String = ""
                Cont += 1
                ' Pumps the message loop every tenth line so the form stays responsive during long
                ' files.
                If Cont Mod 10 = 0 Then
                    DoEvents()
                End If
                Hojas += 1
                H_Total += 1
                ' Blank lines are skipped. Any other line needs at least nine fields, because
                ' fields 7 and 8 are indexed without a guard and a shorter line throws an index
                ' exception that is not caught here.
                If Not regs(reg).ToString = "" Then
                    Dim campos As String() = regs(reg).ToString.Split(";")
                    Dim rBolo As String = campos(0)
                    Dim rEspecie As String
                    ' The holding must be exactly 12 characters so that "ES" plus it makes 14; for
                    ' example "123456789012" becomes "ES123456789012". On failure lineaError is
                    ' one-based while the ErrorCLM gets the zero-based reg.
                    Dim rExplo As String = "ES" & campos(7)
                    If Not rExplo.Length = 14 Then
                        varios.lineaError = reg + 1
                        varios._Explotacion = rExplo.Replace("ES", "")
                        miError = New ErrorCLM(origen, reg, 7, ErrorCLM.TipoErrorCLM.Explotacion, varios._Explotacion, ErrorCLM.TipoArchivoCLM.Log)
                        Throw New Exception("Explotación no válida")
                    End If
                    Dim Fecha As String = ""
                    ' A line with fewer than 18 fields throws on field 17. Without conSaneamiento
                    ' the whole record is dropped here, before its species is even checked; with
                    ' it, Fecha stays empty and the fallback below applies.
                    Try
                        Fecha = campos(17).Replace("/", "")
                    Catch ex As Exception
                        If Not conSaneamiento Then
                            Continue For
                        End If
                    End Try
                    ' In sanitation mode an empty or missing field-17 date is replaced by field
                    ' 12, with slashes removed like the main date.
                    If Fecha = "" And conSaneamiento Then
                        Fecha = campos(12).Replace("/", "")
                    End If
                    ' Species letters map to codes, O to "1" and C to "2". Any other value,
                    ' including empty, stops the whole run with an ErrorCLM pointing at field 8.
                    If campos(8) = "O" Then
                        rEspecie = "1"
                    ElseIf campos(8) = "C" Then
                        rEspecie = "2"
                    Else
                        varios._Especie = campos(8)
                        varios._Bolo = rBolo
                        varios.lineaError = reg + 1
                        miError = New ErrorCLM(origen, reg, 8, ErrorCLM.TipoErrorCLM.Especie, varios._Especie, ErrorCLM.TipoArchivoCLM.Log)
                        Throw New Exception("Especie no válida")
                    End If
                    ' Identifiers that ConvierteBolo cannot normalise come back as Nothing, and
                    ' their records are dropped without an error.
                    rBolo = ConvierteBolo(rBolo)
                    If rBolo Is Nothing Then
                        Continue For
                    End If
                    ' A record that still has no date after the fallback is dropped.
                    If Not Fecha = "" Then
                        linea = "[" & rEspecie & "|" & rBolo & "|" & rExplo & "|" & Fecha & "]♥"
                        codigo.Append(linea)
                    End If
                End If
            Next
        End If
        If conIdentificacion Then
            ' The table file is found by replacing " log.txt" in the path; for example "Lote
            ' log.txt" becomes "Lote.txt". If origen does not contain " log.txt", the path is
            ' unchanged and origen itself is read again with the table layout.
            Dim log As String = origen.Replace(" log.txt", ".txt")
            If File.Exists(log) Then
                Dim archivo As String() = File.ReadAllLines(log)
                Dim linea As Integer = -1
                For Each registro As String In archivo
                    linea += 1
                    ' In the table layout, field 0 is the identifier, field 1 the species code,
                    ' field 6 the holding and field 8 the date.
                    Dim rBolo As String = registro.Split(";")(0)
                    rBolo = ConvierteBolo(rBolo)
                    If rBolo Is Nothing Then
                        Continue For
                    Else
                        ' Identifiers already present in the accumulated text are skipped, so the
                        ' log file wins over the table file. The test is a substring search over
                        ' all text built so far, not a per-record comparison.
                        If codigo.ToString.Contains(rBolo) Then
                            Continue For
                        End If
                    End If
                    Dim rEspecie As String
                    ' Species codes "0" and "1" become "1" and "2". Any other code leaves rEspecie
                    ' unassigned, and the record is written with an empty species slot instead of
                    ' raising an error.
                    If registro.Split(";")(1) = "0" Then
                        rEspecie = 1
                    ElseIf registro.Split(";")(1) = "1" Then
                        rEspecie = 2
                    End If
                    Dim rExplo As String = "ES" & registro.Split(";")(6)
                    Dim rFecha As String = registro.Split(";")(8).Replace("/", "")
                    ' Uses the same 12-character holding rule as the log pass, but reports the
                    ' table file, its zero-based line and field 6.
                    If Not rExplo.Length = 14 Then
                        varios._Explotacion = registro.Split(";")(6)
                        miError = New ErrorCLM(log, linea, 6, ErrorCLM.TipoErrorCLM.Explotacion, registro.Split(";")(6), ErrorCLM.TipoArchivoCLM.Table)
                        Throw New Exception("Error de explotación")
                    End If
                    If Not rFecha = "" Then
                        Dim linea_registro As String = ""
                        linea_registro = "[" & rEspecie & "|" & rBolo & "|" & rExplo & "|" & rFecha & "]♥"
                        codigo.Append(linea_registro)
                    End If
                Next
            End If
        End If
        ' Groups records by holding. Each record goes into the entry whose first record has the
        ' same third pipe field; for example "[1|A…|ES123456789012|…]" is keyed on
        ' "ES123456789012". Each entry accumulates its records separated by CRLF.
        Dim lineas As String() = codigo.ToString.Split("♥")
        Dim final As New ArrayList
        For Each l As String In lineas
            If l.Trim = "" Then
                Continue For
            Else
                If final.Count = 0 Then
                    final.Add(l.Trim & vbCrLf)
                Else
                    Dim encontrada As Boolean = False
                    For i = 0 To final.Count - 1
                        ' The first record of an entry is taken by splitting on the first
                        ' character of vbCrLf, so index 0 is that record. The loop does not stop
                        ' on a match, but keys are unique per entry, so at most one entry matches.
                        If l.Split("|")(2) = final.Item(i).ToString.Split(vbCrLf)(0).Split("|")(2) Then
                            encontrada = True
                            final.Item(i) = final.Item(i).ToString & l & vbCrLf
                        End If
                    Next
                    If Not encontrada Then
                        final.Add(l.Trim & vbCrLf)
                    End If
                End If
            End If
        Next
        ' Each entry goes to "<holding>.txt" in the destino folder plus "\Recenso CLM". An
        ' existing name gets a counter instead of being overwritten, so ES123456789012.txt is
        ' followed by ES123456789012(1).txt, then (2).
        For i = 0 To final.Count - 1
            Dim explo As String = final.Item(i).ToString.Split(vbCrLf)(0).Split("|")(2)
            ' The base folder comes from the destino key of the general section in settings.ini,
            ' with a path under My Documents passed as the default.
            Dim ruta As String = iniaccess.INIRead(My.Application.Info.DirectoryPath & "\settings.ini", "general", "destino", My.Computer.FileSystem.SpecialDirectories.MyDocuments & "\Miveto\Unitransfer") & "\Recenso CLM"
            Dim archivo As String = explo & ".txt"
            Dim ruta_completa As String = ruta & "\" & archivo
            Dim contador2 As Integer = 0
            If Not Directory.Exists(ruta) Then
                Directory.CreateDirectory(ruta)
            End If
            Do While File.Exists(ruta_completa)
                contador2 += 1
                archivo = explo & "(" + CStr(contador2) + ").txt"
                ruta_completa = ruta + "\" + archivo
            Loop
            ' Every entry holds at least one trimmed record plus CRLF, so its length is positive
            ' whenever the entry exists.
            If final.Item(i).Length > 0 Then
                File.WriteAllText(ruta_completa, final.Item(i))
                listaArchivos.Add(ruta_completa)
            End If
        Next
        For a = 0 To listaArchivos.Count - 1
            ' Each written file is opened with whatever program the shell associates with .txt.
            Process.Start(listaArchivos.Item(a))
        Next
        Return "Proceso finalizado con éxito" & vbCrLf & "Total archivos: " & listaArchivos.Count
    End Function

    ''' <summary>
    ''' Returns a normalised identifier or Nothing. An all-digit value must have 15 or 23 digits. A
    ''' 15-digit value such as "724012345678901" has a first-three-digit zone of 724, below 900, and
    ''' becomes "A0040000724012345678901". A 23-digit value such as "10040000724012345678901" is
    ''' checked on digits 8–10 and keeps its tail after "A". A value starting "900…" returns
    ''' Nothing.
    ''' </summary>
    Private Function ConvierteBolo(ByVal bolo As String) As String
        Dim EsNumero As Boolean = True
        Dim vacio As String = Nothing
        ' An empty string passes this loop as numeric and then fails the length test, so it
        ' returns Nothing. Char.IsNumber also accepts non-ASCII numeric characters, which
        ' Integer.Parse may then reject with an exception.
        For Each caracter As Char In bolo.ToCharArray
            If Not Char.IsNumber(caracter) Then
                EsNumero = False
                Exit For
            End If
        Next
        If EsNumero Then
            If Not (bolo.Length = 15 Or bolo.Length = 23) Then
                Return vacio
            Else
                If bolo.Length = 15 Then
                    Dim zona As Integer = Integer.Parse(bolo.Substring(0, 3))
                    If zona < 0 Or zona >= 900 Then
                        Return vacio
                    Else
                        Return "A0040000" & bolo
                    End If
                Else
                    Dim zona As Integer = Integer.Parse(bolo.Substring(8, 3))
                    If zona < 0 Or zona >= 900 Then
                        Return vacio
                    Else
                        Return "A" + bolo.Substring(1)
                    End If
                End If
            End If
        Else
            ' Only reached when some character is not numeric. It requires two word characters
            ' followed by 12 digits; for example "ES012345678901" passes and its first two
            ' characters are replaced by the code that varios.getCodigoPais returns for them.
            Dim rgx As New System.Text.RegularExpressions.Regex("^\w{2}\d{12}\Z")
            If rgx.IsMatch(bolo) = False Then
                Return vacio
            Else
                Dim pais As String = bolo.Substring(0, 2)
                Return "A0040000" & varios.getCodigoPais(pais) & bolo.Substring(2)
            End If
        End If
    End Function

    ''' <summary>
    ''' Produces one protected Excel listing per holding-and-species group. The first page holds up
    ''' to 30 animals, and each further page holds 50 with its own header and footer block. Finished
    ''' files are opened afterwards. The return text counts processed lines and groups.
    ''' </summary>
    Function generar(ByVal origen As String) As String
        Dim inicio As Date = Now
        Dim dirTemp As String = My.Application.Info.DirectoryPath & "\Temp"
        ' Clears the application's Temp folder first. Files that cannot be deleted are left in
        ' place and their errors are ignored.
        If System.IO.Directory.Exists(dirTemp) Then
            For Each filename As String In System.IO.Directory.GetFiles(dirTemp)
                Try
                    System.IO.File.Delete(filename)
                Catch ex As Exception
                End Try
            Next
        End If
        ' Listings go to the destino folder plus "\Saneamiento CLM", which is created if it is
        ' missing.
        Dim ruta As String = iniaccess.INIRead(My.Application.Info.DirectoryPath & "\settings.ini", "general", "destino", My.Computer.FileSystem.SpecialDirectories.MyDocuments & "\Miveto\Unitransfer") & "\Saneamiento CLM"
        If Not Directory.Exists(ruta) Then
            Directory.CreateDirectory(ruta)
        End If
        ' lineasProcesadas counts records across all groups and is reported in the return message.
        Dim lineasProcesadas As String = 0
        Try
            SepararExplotaciones(origen, True)
        Catch ex As Exception
            ' Only "Animal sin explotación" is swallowed, and generation continues with the groups
            ' already collected. The ErrorCLM set before the
            ' throw stays available through getError.
            If ex.Message = "Explotación no válida" Then
                ' The known validation messages are rethrown as new exceptions that carry only the
                ' message text, so callers tell failures apart by comparing messages. Unknown
                ' exceptions keep their original type through the bare Throw.
                Throw New Exception(ex.Message)
            ElseIf ex.Message = "Animal sin explotación" Then
                Exit Try
            ElseIf ex.Message = "Especie no válida" Then
                Throw New Exception(ex.Message)
            ElseIf ex.Message = "Sexo no válido" Then 'sexo
                Throw New Exception(ex.Message)
            Else
                Throw
            End If
        End Try
        'Listado de archivos generados
        Dim fileFinal As New ArrayList
        'Pasar a Excel
        Dim oExcel As Object = CreateObject("Excel.Application")
        ' Processes one group at a time; each group becomes one workbook.
        For contador = 0 To Archivos.Count - 1
            Console.WriteLine(Now.ToString)
            Dim Archiv As ArrayList = Archivos.Item(contador)
            Dim Arch As ArrayList
            Dim tubo As Integer
            Try
                ' The group's first record decides the numeric field used for ordering: field 2
                ' for ovine, field 3 for everything else. These are the same fields later shown as
                ' the identifier column. A value that Integer.Parse rejects aborts generation with
                ' a "TUBO: " prefix on the message.
                If Archiv.Item(0).ToString.Split(";")(8) = "O" Then
                    tubo = 2
                Else
                    tubo = 3
                End If
                Arch = OrdenarShell(Archiv, tubo)
            Catch ex As Exception
                Throw New Exception("TUBO: " & ex.Message)
            End Try
            Console.WriteLine(Now.ToString)
            Dim total_ovino As Integer = 0
            Dim total_caprino As Integer = 0
            DoEvents()
            Dim total_registros2 As Integer = Archiv.Count
            ' Page count from CalculoHojas; for example 81 animals give 3 pages, 30 on the first
            ' and 50 plus 1 after it.
            Dim total_hojas As Integer = CalculoHojas(total_registros2)
            Dim oLibro As Object
            ' Opens the listing template from data\hoja_tipo.fls. The code treats it as already
            ' laid out for 104 pages, so only counts above that need extra page blocks pasted in
            ' by HojaNueva.
            oLibro = oExcel.Workbooks.Open(My.Application.Info.DirectoryPath & "\data\hoja_tipo.fls")
            Dim oHoja As Object = oLibro.Worksheets.Item(1)
            If total_hojas > 104 Then
                HojaNueva(oExcel, oLibro, oHoja, total_hojas - 104)
            End If
            DoEvents()
            padre.label1.Text = "Generando listados" & vbCrLf & "(" & contador + 1 & " de " & Archivos.Count & ")"
            Dim registro As Integer = 26
            Dim total_pagina As Integer = 0 'Cantidad animales por hoja
            Dim total_pagina_global As Integer = 0 'Cantidad animales entre las hojas
            Dim total_hoja As Integer = 0 'Nº de página
            ' Holding, species and date for the headers come from the group's first record (fields
            ' 7, 8 and 12). All records in a group share fields 7 and 8.
            Dim explo As String = "ES" + Archiv.Item(0).ToString.Split(";")(7)
            Dim especie As String = Archiv.Item(0).ToString.Split(";")(8)
            Dim fecha As String = Archiv.Item(0).ToString.Split(";")(12)
            oHoja.Cells(5, "K").Value = explo
            Dim tot_reg As Integer = 0
            Dim reg_base_ini As Integer = 26
            Dim reg_base_fin As Integer = 55
            ' Buffer for the first page, written to A26:U55 (30 rows by 21 columns). It is
            ' dimensioned larger than that range.
            Dim listado(51, 21) As String
            ' Buffer for all later pages. Each page occupies a 63-row block, and block n starts at
            ' buffer row 63·(n−1).
            Dim listado2((total_hojas - 1) * 64, 21) As String
            Dim vacia As Boolean = True
            For registro = 0 To Arch.Count - 1
                Try
                    lineasProcesadas += 1
                    padre.label1.Text = "Generando listados" & vbCrLf & "(" & contador + 1 & " de " & Archivos.Count & ")" & vbCrLf & "Línea: " & lineasProcesadas
                    If lineasProcesadas Mod 10 = 0 Then
                        DoEvents()
                    End If
                    total_pagina += 1
                    total_pagina_global += 1
                    ' Field 2 is the ovine identifier, field 3 the caprine one, field 4 the
                    ' substitute flag, field 6 sex, fields 9 and 10 breed, field 11 birth date,
                    ' fields 14 and 15 readings, and field 16 aptitude.
                    Dim campos As String() = Arch.Item(registro).ToString.Split(";")
                    Dim rCrotal As String
                    If campos(8) = "O" Then
                        rCrotal = campos(2)
                    Else
                        rCrotal = campos(3)
                    End If
                    Dim rCrotal_sust As String = campos(4)
                    Dim rBolo As String = campos(0)
                    If campos(8) = "O" Then
                        total_ovino += 1
                    ElseIf campos(8) = "C" Then
                        total_caprino += 1
                    End If
                    Dim rCrotal2 As String
                    ' Identifiers beginning with "724" are shown with "ES" in place of those three
                    ' digits; for example "724012345678901" becomes "ES012345678901".
                    If rBolo.StartsWith("724") Then
                        rCrotal2 = "ES" & rBolo.Substring(3)
                    Else
                        rCrotal2 = rBolo
                    End If
                    ' A substitute flag of "SI" (any case) moves the identifier to the CROTAL SUST
                    ' column and blanks the main one. Otherwise the substitute column stays empty,
                    ' whatever field 4 held.
                    If Arch.Item(registro).ToString.Split(";")(4).ToUpper = "SI" Then
                        rCrotal2 = ""
                        rCrotal_sust = rBolo
                    Else
                        rCrotal_sust = ""
                    End If
                    ' The first 30 animals fill the first-page buffer. When the 30th is stored,
                    ' total_hoja becomes 1 and the page counters reset, so every later animal
                    ' takes the else branch.
                    If total_pagina <= 30 And total_hoja = 0 Then 'Hay total_pagina animales en una página
                        listado(tot_reg, 0) = rCrotal
                        If campos(8) = "O" Then 'Ovino
                            ' Column 0 is first set to the identifier and then overwritten with
                            ' the running per-species count, so the TUBO column numbers the
                            ' animals 1, 2, 3 in sorted order.
                            listado(tot_reg, 0) = total_ovino
                        Else
                            listado(tot_reg, 0) = total_caprino
                        End If
                        ' The character Ø in identifiers is written as the digit zero.
                        listado(tot_reg, 2) = rCrotal2.Replace("Ø", "0")
                        listado(tot_reg, 4) = rCrotal_sust.Replace("Ø", "0")
                        If campos(8) = "O" Then 'Ovino
                            ' Breed names longer than six characters are cut to six and given a
                            ' trailing dot; for example "Manchega" becomes "Manche.".
                            If campos(9).Length > 6 Then
                                listado(tot_reg, 7) = campos(9).Substring(0, 6) & "."
                            Else
                                listado(tot_reg, 7) = campos(9)
                            End If
                        Else
                            If campos(10).Length > 6 Then
                                listado(tot_reg, 7) = campos(10).Substring(0, 6) & "."
                            Else
                                listado(tot_reg, 7) = campos(10).ToLower
                            End If
                        End If

                        listado(tot_reg, 8) = campos(16)
                        listado(tot_reg, 9) = campos(6)
                        listado(tot_reg, 11) = campos(11)
                        Try
                            If campos(8) = "C" Then 'Caprino
                                ' For caprine records only, fields 14 and 15 are divided by 10 as
                                ' readings; for example "35" gives 3.5. Empty or non-numeric
                                ' values, and all ovine records, leave the cell empty.
                                listado(tot_reg, 12) = Integer.Parse(campos(14)) / 10
                            Else
                                listado(tot_reg, 12) = Nothing
                            End If
                        Catch ex As Exception
                            listado(tot_reg, 12) = Nothing
                        End Try
                        Try
                            If campos(8) = "C" Then 'Caprino
                                listado(tot_reg, 13) = Integer.Parse(campos(15)) / 10
                            Else
                                listado(tot_reg, 13) = Nothing
                            End If
                        Catch ex As Exception
                            listado(tot_reg, 13) = Nothing
                        End Try
                        tot_reg += 1
                        vacia = False
                        If total_pagina = 30 And total_hoja = 0 Then
                            total_hoja += 1
                            total_pagina = 0
                            tot_reg = 0
                        End If
                    Else
                        ' Starts a new later-page block at the 1st, 51st, 101st… animal after the
                        ' first page. Fix(total_pagina/50)·63 puts the blocks at buffer rows 0, 63
                        ' and 126. Inside a block, rows 0–1 hold holding, page and date, rows 4–6
                        ' the column titles, rows 7–56 the 50 animals, and rows 58–62 the
                        ' laboratory and signature footer.
                        If (total_pagina - 1) Mod 50 = 0 Then
                            total_hoja += 1
                            tot_reg = Fix(total_pagina / 50) * 63
                            listado2(tot_reg, 0) = "Explotación"
                            listado2(tot_reg, 2) = explo
                            listado2(tot_reg, 16) = "Pág."
                            listado2(tot_reg, 17) = total_hoja
                            listado2(tot_reg, 18) = "de"
                            listado2(tot_reg, 19) = total_hojas
                            tot_reg += 1
                            listado2(tot_reg, 17) = "Fecha"
                            If Not fecha = "" Then
                                ' Date.Parse uses the current culture, so field 12 must be in a
                                ' format it accepts or the record's exception is shown in the
                                ' message box.
                                listado2(tot_reg, 19) = Date.Parse(fecha).ToString("dd/MM/yy")
                            End If
                            tot_reg += 3
                            listado2(tot_reg, 0) = "TUBO"
                            listado2(tot_reg, 2) = "CROTAL"
                            listado2(tot_reg, 4) = "CROTAL SUST"
                            listado2(tot_reg, 7) = "RAZA"
                            listado2(tot_reg, 8) = "APT."
                            listado2(tot_reg, 9) = "SEXO" & vbCrLf & "M/H"
                            listado2(tot_reg, 11) = "FECHA" & vbCrLf & "NAC"
                            listado2(tot_reg, 12) = "TUBERCULOSIS"
                            listado2(tot_reg, 16) = "OBSERVACIONES OTRAS" & vbCrLf & "ENFERMEDADES"
                            tot_reg += 1
                            listado2(tot_reg, 12) = "LECTURA"
                            listado2(tot_reg, 14) = "OTROS" & vbCrLf & "SIG."
                            listado2(tot_reg, 15) = "RESULT."
                            tot_reg += 1
                            listado2(tot_reg, 12) = "1ª"
                            listado2(tot_reg, 13) = "2ª"
                            tot_reg += 1
                            Dim ttot2 As Integer = tot_reg + 51
                            listado2(ttot2, 0) = "ENTRADA LABORATORIO"
                            listado2(ttot2, 3) = "SALIDA LABORATORIO"
                            ttot2 += 1
                            listado2(ttot2, 0) = "Número"
                            listado2(ttot2, 2) = "Fecha"
                            listado2(ttot2, 3) = "Número"
                            listado2(ttot2, 5) = "Fecha"
                            ttot2 += 2
                            listado2(ttot2, 15) = "Firma Ganadero/       Nombre"
                            ttot2 += 1
                            listado2(ttot2, 8) = "Nombre, NIF y Firma del Veterinario Actuante"
                            listado2(ttot2, 15) = "NIF y Firma del Representante"
                        End If
                        listado2(tot_reg, 0) = rCrotal
                        If campos(8) = "O" Then 'Ovino
                            listado2(tot_reg, 0) = total_ovino
                        Else
                            listado2(tot_reg, 0) = total_caprino
                        End If
                        listado2(tot_reg, 2) = rCrotal2.Replace("Ø", "0")
                        listado2(tot_reg, 4) = rCrotal_sust.Replace("Ø", "0")
                        listado2(tot_reg, 9) = campos(6)
                        If campos(8) = "O" Then 'Ovino
                            If campos(9).Length > 6 Then
                                listado2(tot_reg, 7) = campos(9).Substring(0, 6) & "."
                            Else
                                listado2(tot_reg, 7) = campos(9)
                            End If
                        Else
                            If campos(10).Length > 6 Then
                                listado2(tot_reg, 7) = campos(10).Substring(0, 6) & "."
                            Else
                                listado2(tot_reg, 7) = campos(10)
                            End If
                        End If
                        listado2(tot_reg, 8) = campos(16)
                        listado2(tot_reg, 11) = campos(11)
                        ' On later pages the readings are parsed for both species, not only
                        ' caprine.
                        Try
                            listado2(tot_reg, 12) = Integer.Parse(campos(14)) / 10
                        Catch ex As Exception
                            listado2(tot_reg, 12) = Nothing
                        End Try
                        Try
                            listado2(tot_reg, 13) = Integer.Parse(campos(15)) / 10
                        Catch ex As Exception
                            listado2(tot_reg, 13) = Nothing
                        End Try
                        tot_reg += 1
                    End If
                Catch ex As Exception
                    MsgBox(ex.Message & vbCrLf & lineasProcesadas)
                End Try
            Next
            Dim rango1 As Object = oHoja.Range("A" & 26 & ":U" & 55)
            rango1.Value = listado
            total_pagina = 0
            oHoja.Cells(1, "R").value = 1
            oHoja.Cells(1, "T").value = total_hojas
            If Not fecha = "" Then
                oHoja.Cells(2, "T").value = Date.Parse(fecha).ToString("dd/MM/yy")
            End If
            oHoja.Cells(1, "R").value = 1
            oHoja.Cells(1, "T").value = total_hojas
            reg_base_ini = 70
            reg_base_fin = 119
            ' Later-page blocks are written from sheet row 62 onward, matching the 63-row spacing
            ' that HojaNueva gives each extra page.
            Dim rango2 As Object = oHoja.Range("A" & 62 & ":U" & (124 * total_hojas))
            rango2.Value = listado2
            Dim oca As String = padre.label1.Text
            padre.label1.Text = ""
            DoEvents()
            varios.espera(0.15)
            padre.label1.Text = oca
            DoEvents()
            Dim celdas_totales As Integer = oHoja.Cells(oHoja.Rows.Count, "Q").End(-4162).Row
            ' The end of the deletion range is fixed at row 6550, just above row 6551 where
            ' HojaNueva pastes extra pages. The row found through End on column Q is discarded.
            celdas_totales = 6550 'muchas temp
            ' Removes unused template pages. Fewer than 30 animals deletes everything from row 62.
            ' Otherwise deletion starts at row 63·total_hoja−1; for example 80 animals give
            ' total_hoja 2, so rows 125 to 6552 are removed, leaving the second page in rows
            ' 62–124. Exactly 30 animals gives total_hoja 1 and also deletes from row 62.
            If total_pagina_global < 30 Then
                oHoja.Rows(62 & ":" & celdas_totales).delete
            Else
                Dim desde_fila As Integer = 63 * total_hoja
                oHoja.Rows((desde_fila - 1) & ":" & celdas_totales + 2).delete
            End If
            ' Per-species totals go to Q19 and Q20.
            oHoja.Cells(19, "Q").Value = total_ovino
            oHoja.Cells(20, "Q").Value = total_caprino
            oHoja.Range("A1:A1").Select
            ' File name is "<species>_ES<holding>.xls", for example "O_ES123456789012.xls", with
            ' "(1)", "(2)"… appended while the name exists.
            Dim nombreArchivo As String = especie & "_ES" & Archiv.Item(0).ToString.Split(";")(7) & ".xls"
            Dim file2 As String = ruta & "\" & nombreArchivo
            Dim contador2 As Integer = 0
            Do While File.Exists(file2)
                contador2 += 1
                nombreArchivo = especie & "_ES" & Archiv.Item(0).ToString.Split(";")(7) & "(" + CStr(contador2) + ").xls"
                file2 = ruta + "\" + nombreArchivo
            Loop
            oHoja.Protect("<SHEET_PASSWORD>")

            Try
                ' The save with the numeric format argument is tried first, and if it throws, the
                ' save is repeated without it. In both cases the workbook is closed without saving
                ' again and Excel is told to quit.
                oHoja.SaveAs(file2, 56)
                fileFinal.Add(file2)
                oLibro.close(False)
                oExcel.Quit()
            Catch ex As Exception
                oHoja.SaveAs(file2)
                fileFinal.Add(file2)
                oLibro.close(False)
                oExcel.Quit()
            End Try
            oHoja = Nothing
            oLibro = Nothing
        Next
        Dim fin As Date = Now
        Dim tiempo As TimeSpan = (fin - inicio)
        Console.WriteLine("Tiempo transcurrido: " & tiempo.Seconds)
        For a = 0 To fileFinal.Count - 1
            Process.Start(fileFinal.Item(a))
        Next
        Return "Proceso finalizado con éxito." & vbCrLf & "Líneas procesadas: " & lineasProcesadas & vbCrLf & "Total archivos : " & Archivos.Count
    End Function

    ''' <summary>
    ''' Appends Hojas extra page blocks by copying template rows A692:U754 (63 rows) to row 6551 and
    ''' every 63 rows after it, then sets the row heights of each block. The heights cover 4 single
    ''' rows, 3, 50, 2 and 4 more, which adds up to 63, so cont2 lands on the next block's first
    ''' row. For example, the second extra page starts at row 6614. Copy and paste go through
    ''' Select, Selection and ActiveSheet, so the template sheet must be the active one.
    ''' </summary>
    Private Sub HojaNueva(ByVal oExcel As Object, ByVal oLibro As Object, ByRef oHoja As Object, ByVal Hojas As Integer)
        Dim cont As Integer
        Dim cont2 As Integer = 6551
        With oHoja
            For cont = 0 To Hojas - 1
                padre.label1.Text = "Preparando páginas" & vbCrLf & "(" & 104 + cont & " de " & Hojas + 104 & ")"
                If cont Mod 5 = 0 Then
                    DoEvents()
                End If
                Dim rango2 As Object = .Range("A692:U754")
                rango2.Select()
                oExcel.Selection.Copy
                Dim rango3 As Object = .Range("A" & CStr(cont2))
                rango3.Select()
                oLibro.ActiveSheet.Paste
                .Rows(CStr(cont2) & ":" & CStr(cont2)).RowHeight = 9.75
                cont2 += 1
                .Rows(CStr(cont2) & ":" & CStr(cont2)).RowHeight = 10.5
                cont2 += 1
                .Rows(CStr(cont2) & ":" & CStr(cont2)).RowHeight = 12
                cont2 += 1
                .Rows(CStr(cont2) & ":" & CStr(cont2)).RowHeight = 15
                cont2 += 1
                .Rows(CStr(cont2) & ":" & CStr(cont2 + 2)).RowHeight = 9
                cont2 += 3
                .Rows(CStr(cont2) & ":" & CStr(cont2 + 49)).Select
                oExcel.Selection.RowHeight = 12.75
                cont2 += 50
                .Rows(cont2 & ":" & cont2 + 1).RowHeight = 15.75
                cont2 += 2
                .Rows(CStr(cont2) & ":" & CStr(cont2)).RowHeight = 9
                cont2 += 1
                .Rows(CStr(cont2) & ":" & CStr(cont2)).RowHeight = 9.75
                cont2 += 1
                .Rows(CStr(cont2) & ":" & CStr(cont2)).RowHeight = 9.75
                cont2 += 1
                .Rows(CStr(cont2) & ":" & CStr(cont2)).RowHeight = 7.5
                cont2 += 1
            Next
        End With
    End Sub

    ''' <summary>
    ''' Page count with 30 animals on the first page and 50 on each one after. For example, 80 gives
    ''' Fix(50/50)+1 = 2 with no remainder, so 2 pages. 81 gives 2 plus 1 for the remainder, so 3
    ''' pages. 0 to 30 give 1.
    ''' </summary>
    Private Function CalculoHojas(ByVal Total As Integer) As Integer
        Dim Sobrantes As Integer
        If Total > 30 Then
            Sobrantes = CInt(Fix((Total - 30) / 50) + 1)
            If (Total - 30) Mod 50 > 0 Then
                Sobrantes += 1
            End If
        Else
            Sobrantes = 1
        End If
        Return Sobrantes
    End Function

    ''' <summary>
    ''' Streams the input file into Archivos, one ArrayList per distinct pair of holding (field 7)
    ''' and species (field 8). Validation errors close the reader, record an ErrorCLM with the
    ''' zero-based line and throw. With paraSaneamiento, a record is kept only if it is ovine with
    ''' field 2 set or caprine with field 3 set; any other record, including other species letters,
    ''' is dropped.
    ''' </summary>
    Sub SepararExplotaciones(ByVal RutaOrigen As String, ByVal paraSaneamiento As Boolean)
        Dim archi As New StreamReader(RutaOrigen)
        Try
        Dim StrReg As String = ""
        Archivos.Clear()
        padre.label1.Text = "Separando explotaciones" & vbCrLf
        DoEvents()
        Dim cont1 As Integer = 0
        ' cont2 is the zero-based line index used in ErrorCLM and cont1 the one-based count shown
        ' to the user. Both include blank lines.
        Dim cont2 As Integer = -1
        Do While Not archi.EndOfStream
            cont2 += 1
            cont1 += 1
            If cont1 Mod 100 = 0 Then
                padre.label1.Text = "Separando explotaciones." & vbCrLf & "Líneas procesadas: " & cont1
                DoEvents()
            End If
            Dim Registro As String = archi.ReadLine
            If Registro.Trim = "" Then
                Continue Do
            End If
            ' In sanitation mode an empty sex field is an error only when field 12 is filled. A
            ' line with fewer than 13 fields throws an index exception here, which reaches generar
            ' through its final Throw.
            If Registro.Split(";")(6) = "" Then
                If paraSaneamiento And Not Registro.Split(";")(12) = "" Then
                    archi.Close()
                    varios._Bolo = Registro.Split(";")(0)
                    varios.lineaError = cont1
                    miError = New ErrorCLM(RutaOrigen, cont2, 6, ErrorCLM.TipoErrorCLM.Sexo, Registro.Split(";")(6), ErrorCLM.TipoArchivoCLM.Log)
                    Throw New Exception("Sexo no válido")
                End If
            End If
            ' Field 7 must be exactly 12 characters in both modes.
            If Not Registro.Split(";")(7).Length = 12 Then
                archi.Close()
                varios._Explotacion = Registro.Split(";")(7)
                varios.lineaError = cont1
                miError = New ErrorCLM(RutaOrigen, cont2, 7, ErrorCLM.TipoErrorCLM.Explotacion, Registro.Split(";")(7), ErrorCLM.TipoArchivoCLM.Log)
                Throw New Exception("Explotación no válida")
            End If
            If Registro.Split(";")(8) = "" And paraSaneamiento Then
                archi.Close()
                varios._Especie = Registro.Split(";")(8)
                varios._Bolo = Registro.Split(";")(0)
                varios.lineaError = cont1
                miError = New ErrorCLM(RutaOrigen, cont2, 8, ErrorCLM.TipoErrorCLM.Especie, Registro.Split(";")(8), ErrorCLM.TipoArchivoCLM.Log)
                Throw New Exception("Especie no válida")
            End If
            If Archivos.Count = 0 Then
                Dim Arch As New ArrayList
                If paraSaneamiento Then 'Filtrado específico tratamiento en campaña
                    If Not Registro.Split(";")(7) = "" Then 'Exigimos que tenga explotación
                        If Registro.Split(";")(8) = "O" And Not Registro.Split(";")(2) = "" Then 'Es ovino y tiene crotal
                            Arch.Add(Registro)
                            Archivos.Add(Arch)
                        Else
                            If Registro.Split(";")(8) = "C" And Not Registro.Split(";")(3) = "" Then 'Es caprino y tiene crotal
                                Arch.Add(Registro)
                                Archivos.Add(Arch)
                            End If
                        End If
                    End If
                Else 'No es filtro de saneamiento permisivo
                    Arch.Add(Registro)
                    Archivos.Add(Arch)
                End If
            Else
                Dim enc As Boolean = False
                Dim Arch As ArrayList
                Dim exist As Integer = 0
                ' Linear search on the first record of each group. When nothing matches, the For
                ' counter ends at Archivos.Count, which is what the test below relies on. After
                ' Exit For, Arch is the matching group.
                For exist = 0 To Archivos.Count - 1
                    Arch = Archivos.Item(exist)
                    If Arch.Item(0).ToString.Split(";")(7) = Registro.Split(";")(7) And Arch.Item(0).ToString.Split(";")(8) = Registro.Split(";")(8) Then
                        Exit For
                    End If
                Next

                If exist = Archivos.Count Then
                    Arch = New ArrayList
                    ' A new group is created only when the record passes the sanitation filter, so
                    ' a group never starts empty.
                    If paraSaneamiento Then
                        If Registro.Split(";")(8) = "O" And Not Registro.Split(";")(2) = "" Then
                            Arch.Add(Registro)
                            Archivos.Add(Arch)
                        Else
                            If Registro.Split(";")(8) = "C" And Not Registro.Split(";")(3) = "" Then
                                Arch.Add(Registro)
                                Archivos.Add(Arch)
                            End If
                        End If
                    Else
                        Arch.Add(Registro)
                        Archivos.Add(Arch)
                    End If
                Else
                    If paraSaneamiento Then
                        If Not Registro.Split(";")(7) = "" Then 'Exigimos que tenga explotación
                            If Registro.Split(";")(8) = "O" And Not Registro.Split(";")(2) = "" Then
                                Arch.Add(Registro)
                            Else
                                If Registro.Split(";")(8) = "C" And Not Registro.Split(";")(3) = "" Then
                                    Arch.Add(Registro)
                                End If
                            End If
                        End If
                    Else
                        Arch.Add(Registro)
                    End If
                End If
            End If
        Loop
        Finally
            archi.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Sorts arr in place by the integer in field tubo and returns the same list. Each pass
    ''' compares every element with the one iStep ahead and swaps out-of-order pairs; the gap
    ''' shrinks by one only after a pass with no swaps, and the loop stops at gap 0. For example
    ''' [5,3,4] gets gap 1, swaps to [3,5,4] then [3,4,5], and a clean pass ends it. Lists of 0 or 1
    ''' items return unchanged.
    ''' </summary>
    Function OrdenarShell(ByVal arr As ArrayList, ByVal tubo As Integer) As ArrayList
        padre.label1.Text = "Ordenando por tubo" & vbCrLf
        My.Application.DoEvents()
        Dim iStep As Integer
        iStep = Fix(arr.Count / 2)
        Do While iStep
            Dim tempNum1 As Integer
            Dim tempNum2 As Integer
            Dim o As Integer
            Dim t As Integer
            ' t has no initializer, so VB keeps its value across loop iterations. Every 100 passes
            ' the label toggles its "Por favor, espere" line and the message loop is pumped.
            If t = 100 Then
                If padre.label1.Text = "Ordenando por tubo" & vbCrLf & "Por favor, espere" Then
                    padre.label1.Text = "Ordenando por tubo" & vbCrLf
                Else
                    padre.label1.Text = "Ordenando por tubo" & vbCrLf & "Por favor, espere"
                End If
                DoEvents()
                t = 0
            End If
            t += 1
            o = 0
            Dim i As Integer = 0
            Do While arr.Count > (o + iStep)
                tempNum1 = Integer.Parse(arr.Item(o).ToString.Split(";")(tubo))
                tempNum2 = Integer.Parse(arr.Item(o + iStep).ToString.Split(";")(tubo))
                If tempNum1 > tempNum2 Then
                    Dim temp As String = arr.Item(o).ToString
                    arr.Item(o) = arr.Item(o + iStep)
                    arr.Item(o + iStep) = temp
                    i = 1
                End If
                o += 1
            Loop
            If Not i = 1 Then
                iStep -= 1
            End If
        Loop
        Return arr
    End Function

    ''' <summary>
    ''' Sorts a in place ascending by the integer in field 1. For each position i, any later smaller
    ''' value is swapped in and becomes the new comparison value. For example [3,1,2] becomes
    ''' [1,3,2] and then [1,2,3].
    ''' </summary>
    Function OrdenarBurbuja(ByVal a As ArrayList) As ArrayList
        Dim ini, fin As Integer
        Dim sw As Integer
        For i = 0 To a.Count - 2
            ini = Integer.Parse(a.Item(i).ToString.Split(";")(1))
            sw = 0
            For j = i To a.Count - 1
                fin = Integer.Parse(a.Item(j).ToString.Split(";")(1))
                If ini > fin Then
                    Dim temp As String = a.Item(i).ToString
                    a.Item(i) = a.Item(j).ToString
                    a.Item(j) = temp
                    ini = fin
                    sw = 1
                End If
            Next
        Next
        Return a
    End Function

    ''' <summary>
    ''' Rewrites the file at arch with its lines ordered by the integer in field 1, using insertion
    ''' into a growing list. Every line, blank ones included, must have a numeric field 1, or
    ''' Integer.Parse throws and the file is left open and unchanged.
    ''' </summary>
    Private Sub OrdenarArchivo(ByVal arch As String)
        Dim codesOrdenados As New ArrayList
        Dim escritura As StreamWriter
        Dim lectura As New StreamReader(arch)
        Dim actual As String
        Dim recibido As Integer
        Dim anterior, posterior As Integer
        Dim i, j As Integer
        While Not lectura.EndOfStream
            actual = lectura.ReadLine
            recibido = Integer.Parse(actual.Split(";")(1))
            If codesOrdenados.Count = 0 Then
                codesOrdenados.Add(actual)
            Else
                If codesOrdenados.Count < 1 Then Continue While
                ' A value goes in front of the first element it does not exceed, so equal values
                ' land before existing equals; for example inserting 2 into [1,2,5] gives
                ' [1,2,2,5]. If no slot is found, the loop leaves i equal to Count and the value
                ' is appended.
                For i = 0 To codesOrdenados.Count - 1
                    If i = 0 Then
                        posterior = Integer.Parse(codesOrdenados(i).ToString.Split(";")(1))
                        If recibido <= posterior Then
                            codesOrdenados.Insert(0, actual)
                            Exit For
                        End If
                    Else
                        anterior = Integer.Parse(codesOrdenados(i - 1).ToString.Split(";")(1))
                        posterior = Integer.Parse(codesOrdenados(i).ToString.Split(";")(1))
                        If anterior < recibido And recibido <= posterior Then
                            codesOrdenados.Insert(i, actual)
                            Exit For
                        End If
                    End If
                Next
                If i = codesOrdenados.Count Then
                    codesOrdenados.Add(actual)
                End If
            End If
        End While
        lectura.Close()
        escritura = New StreamWriter(arch, False)
        For j = 0 To codesOrdenados.Count - 1
            escritura.WriteLine(codesOrdenados.Item(j).ToString)
        Next
        escritura.Close()
    End Sub

    ''' <summary>
    ''' Same insertion ordering by field 1 as the file version, but it builds and returns a new list
    ''' and leaves the argument's order unchanged.
    ''' </summary>
    Private Function OrdenarArchivo(ByVal arch As ArrayList) As ArrayList
        Dim codesOrdenados As New ArrayList
        Dim min, max As Integer
        For p = 0 To arch.Count - 1
            Dim actual As String = arch.Item(p)
            Dim recibido As Integer = Integer.Parse(actual.Split(";")(1))
            If codesOrdenados.Count = 0 Then
                codesOrdenados.Add(actual)
            Else
                If codesOrdenados.Count < 1 Then Continue For
                Dim i As Integer
                For i = 0 To codesOrdenados.Count - 1
                    If i = 0 Then
                        max = Integer.Parse(codesOrdenados(i).ToString.Split(";")(1))
                        If recibido <= max Then
                            codesOrdenados.Insert(0, actual)
                            Exit For
                        End If
                    Else
                        min = Integer.Parse(codesOrdenados(i - 1).ToString.Split(";")(1))
                        max = Integer.Parse(codesOrdenados(i).ToString.Split(";")(1))
                        If min < recibido And recibido <= max Then
                            codesOrdenados.Insert(i, actual)
                            Exit For
                        End If
                    End If
                Next
                If i = codesOrdenados.Count Then
                    codesOrdenados.Add(actual)
                End If
            End If
        Next
        Return codesOrdenados
    End Function

    ''' <summary>
    ''' Returns the index at which t would be inserted into a list already ordered by field 1. It
    ''' gives 0 when t is less than or equal to the first value, i when t falls after element i−1
    ''' and at or before element i, and Count when t exceeds all values. For example, with values
    ''' [2,5,9], t=6 gives 2 and t=10 gives 3. An empty list returns 0. Every path returns during
    ''' the first pass of the outer loop.
    ''' </summary>
    Private Function OrdenarArchivo(ByVal arch As ArrayList, ByVal t As Integer) As Integer
        Dim codesOrdenados As ArrayList = arch
        Dim min, max As Integer
        For p = 0 To arch.Count - 1
            Dim recibido As Integer = t
            If codesOrdenados.Count = 0 Then
                Return 0
            Else
                If codesOrdenados.Count < 1 Then Return 0
                Dim i As Integer
                For i = 0 To codesOrdenados.Count - 1
                    If i = 0 Then
                        max = Integer.Parse(codesOrdenados(i).ToString.Split(";")(1))
                        If recibido <= max Then
                            Return 0
                        End If
                    Else
                        min = Integer.Parse(codesOrdenados(i - 1).ToString.Split(";")(1))
                        max = Integer.Parse(codesOrdenados(i).ToString.Split(";")(1))
                        If min < recibido And recibido <= max Then
                            Return i
                        End If
                    End If
                Next
                If i = codesOrdenados.Count Then
                    Return codesOrdenados.Count
                End If
            End If
        Next
        Return codesOrdenados.Count
    End Function

    ''' <summary>
    ''' Groups lines by field 7 and writes one workbook per holding to the Pérdidas CLM folder. Each
    ''' workbook lists records whose field 5 is neither "No" nor empty, showing "ES" plus the
    ''' holding, field 0 and field 5. A workbook is saved and opened only if at least one such
    ''' record exists.
    ''' </summary>
    Public Function InformePerdidas(ByVal origen As String) As String 'ÑAPA RÁPIDA PARA PERDIDAS
        Dim Cont As Integer = 0
        Dim oExcel As Object
        Dim ruta As String = iniaccess.INIRead(My.Application.Info.DirectoryPath & "\settings.ini", "general", "destino", My.Computer.FileSystem.SpecialDirectories.MyDocuments & "\Miveto\Unitransfer") & "\Pérdidas CLM"
        If Not Directory.Exists(ruta) Then
            Directory.CreateDirectory(ruta)
        End If
        Dim explotaciones As New ArrayList
        Dim lineas As String() = IO.File.ReadAllLines(origen)
        For Each l As String In lineas
            If l.Trim = "" Then Continue For
            If explotaciones.Count = 0 Then
                explotaciones.Add(l)
            Else
                Dim encontrada As Boolean = False
                For i = 0 To explotaciones.Count - 1
                    ' Records of one holding are joined with ♥ into a single string, which the
                    ' loop below splits back apart.
                    If explotaciones.Item(i).ToString.Split(";")(7) = l.Split(";")(7) Then
                        explotaciones.Item(i) = explotaciones.Item(i) & "♥" & l
                        encontrada = True
                        Exit For
                    End If
                Next
                If Not encontrada Then
                    explotaciones.Add(l)
                End If
            End If
        Next
        oExcel = CreateObject("Excel.Application")
        For c As Integer = 0 To explotaciones.Count - 1
            Dim oLibro As Object = oExcel.Workbooks.Add
            Dim oHoja As Object = oExcel.Worksheets(1)
            Dim rango(49, 3) As String
            Dim fila = 0
            Dim filaInicio = 2
            Dim filaFin = 51
            Dim noinif As Boolean = True
            Dim sw As Boolean = False
            Dim perdidos As Integer = 0
            Dim rExplotacion As String
            For Each cod As String In explotaciones.Item(c).ToString.Split("♥")
                rExplotacion = cod.Split(";")(7)
                Cont += 1
                If Not cod.Split(";")(5) = "No" And Not cod.Split(";")(5) = "" Then
                    perdidos += 1
                    rango(fila, 0) = "ES" & cod.Split(";")(7)
                    rango(fila, 1) = cod.Split(";")(0)
                    rango(fila, 2) = cod.Split(";")(5)
                    fila += 1
                    noinif = False
                    sw = True
                    ' Rows are written in blocks of 50 under a header row: header in row 1 with
                    ' data in 2–51, the next header in row 52 with data in 53–102, and so on. For
                    ' example, 120 listed records fill two full blocks and put the last 20 under a
                    ' header in row 103.
                    If fila = 50 Then
                        fila = 0
                        oHoja.Cells(filaInicio - 1, "A").Value = "Explotación"
                        oHoja.Cells(filaInicio - 1, "B").Value = "EID"
                        oHoja.cells(filaInicio - 1, "C").value = "Elemento perdido"
                        oHoja.Range("A" & filaInicio & ":" & "C" & filaFin).Value = rango
                        filaInicio += 51
                        filaFin += 51
                        ' The buffer is cleared after each full block, so a later partial block
                        ' writes blanks instead of rows from the previous block. noinif marks that
                        ' nothing is pending.
                        Array.Clear(rango, 0, rango.Length)
                        noinif = True
                    End If
                End If
            Next
            ' Writes the last partial block, if any rows are pending.
            If Not noinif Then
                oHoja.Cells(filaInicio - 1, "A").Value = "Explotación"
                oHoja.Cells(filaInicio - 1, "B").Value = "EID"
                oHoja.cells(filaInicio - 1, "C").value = "Elemento perdido"
                oHoja.Range("A" & filaInicio & ":" & "C" & filaFin).Value = rango
            End If
            oHoja.Columns("A").ColumnWidth = 15
            oHoja.Columns("B").ColumnWidth = 15
            oHoja.Columns("C").ColumnWidth = 16.29
            ' rExplotacion holds field 7 of the last record in the group, which equals the group
            ' key. The name carries today's date in dd-MM-yyyy, with a counter appended while the
            ' name exists.
            Dim nombreArchivo = "ES" & rExplotacion & " " & Today.ToString("dd-MM-yyyy") & ".xls"
            Dim rutaArchivo = ruta & "\" & nombreArchivo
            Dim num As Integer = 0
            Do While File.Exists(rutaArchivo)
                num += 1
                nombreArchivo = "ES" & rExplotacion & " " & Today.ToString("dd-MM-yyyy") & "(" & num & ").xls"
                rutaArchivo = ruta & "\" & nombreArchivo
            Loop
            If sw Then
                ' The save with the numeric format argument is tried first, with a plain save as
                ' the fallback.
                Try
                    oHoja.SaveAs(rutaArchivo, 56)
                    oLibro.close(False)
                Catch ex As Exception
                    oHoja.SaveAs(rutaArchivo)
                    oLibro.close(False)
                End Try
                Process.Start(rutaArchivo)
            End If
        Next
        Return "Informe finalizado."
    End Function

    ''' <summary>
    ''' Converts each bracketed, pipe-separated record into a 15-field semicolon line and writes
    ''' them all to a hidden .tmp file in the application folder, named from the current time, whose
    ''' path is returned. Two calls within the same second produce the same name. The pipe fields
    ''' read are 0 species code, 1 identifier, 2 sex code, 3 caprine breed, 4 ovine breed, 6 holding
    ''' and 7 birth date.
    ''' </summary>
    Public Function OficialToSaneamientoLOG(ByVal ruta As String) As String
        Dim cTemp As String = My.Application.Info.DirectoryPath & "\" & Now.ToString("HHmmss") & ".tmp"
        Dim codes As String() = File.ReadAllLines(ruta)
        Dim codesFinal(codes.Length - 1) As String
        For i = 0 To codes.Length - 1
            Dim cSaneamiento As String = ""
            Dim cFields As String() = codes(i).Replace("[", "").Replace("]", "").Split("|")
            ' The identifier loses its first character and becomes field 0. Fields 1–3 are empty,
            ' so sex lands at index 4, holding at 5, species at 6, ovine breed at 7, caprine breed
            ' at 8 and age band at 9, followed by five empty fields. Any helper that throws aborts
            ' the whole conversion.
            cSaneamiento = cFields(1).Substring(1) & ";"
            cSaneamiento &= ";;;"
            cSaneamiento &= iSexo(cFields(2)) & ";"
            cSaneamiento &= iExplotacion(cFields(6)) & ";"
            cSaneamiento &= iEspecie(cFields(0)) & ";"
            cSaneamiento &= iRazaOvino(cFields(4)) & ";"
            cSaneamiento &= iRazaCaprino(cFields(3)) & ";"
            cSaneamiento &= iFnac(cFields(7)) & ";"
            cSaneamiento &= ";;;;"
            codesFinal(i) = cSaneamiento
        Next
        File.WriteAllLines(cTemp, codesFinal)
        Dim f As New IO.FileInfo(cTemp)
        f.Attributes = IO.FileAttributes.Hidden
        Return cTemp
    End Function

    Private Function iExplotacion(ByVal _Explo As String) As String
        ' Uppercases the value and removes every "ES" in it, not only a leading one; for example
        ' "es123456789012" becomes "123456789012".
        Return _Explo.ToUpper.Replace("ES", "")
    End Function
    Private Function iFnac(ByVal _FN As String) As String
        If _FN = "" Then Return ""
        ' The first two characters are taken as the day, the next two as the month and the rest as
        ' the year, parsed with the current culture. The value needs at least four characters and
        ' a parseable date, or this throws.
        Dim RealFN As Date = Date.Parse(_FN.Substring(0, 2) & "/" & _FN.Substring(2, 2) & "/" & _FN.Substring(4))
        Dim difFN As TimeSpan = Now - RealFN
        ' Fewer than 12 calendar-month boundaries since birth gives "<1". More than five
        ' calendar-year boundaries gives ">5", and anything else is "1-5". Because DateDiff counts
        ' boundaries, an animal born late in a year can reach ">5" a few months after turning
        ' five.
        If DateDiff(DateInterval.Month, RealFN, Now) < 12 Then
            Return "<1"
        ElseIf DateDiff(DateInterval.Year, RealFN, Now) > 5 Then
            Return ">5"
        Else
            Return "1-5"
        End If
    End Function
    Private Function iEspecie(ByVal _esp As String) As String
        ' Empty maps to empty, "1" to O and "2" to C. Any other code is stored in varios._Especie
        ' and stops the conversion.
        If _esp = "" Then Return ""
        If _esp.ToUpper = "1" Then Return "O"
        If _esp.ToUpper = "2" Then Return "C"
        varios._Especie = _esp
        Throw New Exception("Error en la especie.")
    End Function
    Private Function iRazaOvino(ByVal _raza As String) As String
        If _raza = "" Then Return ""
        ' The breed table data\rzclmo.und is read again on every call. Each line is "code;name",
        ' the name is compared without regard to case, and the code is returned. An unknown breed
        ' is stored in varios._RazaAntigua and throws.
        Dim reader As New StreamReader(System.AppDomain.CurrentDomain.BaseDirectory & "data\rzclmo.und")
        Dim Respuesta As New ArrayList
        Respuesta.Clear()
        Do While Not reader.EndOfStream
            Respuesta.Add(reader.ReadLine)
        Loop
        reader.Close()
        For i As Integer = 0 To Respuesta.Count - 1
            Dim Campos As String() = Respuesta.Item(i).ToString.Split(";")
            If Campos(1).ToUpper = _raza.ToUpper Then
                Return Campos(0)
            End If
        Next
        varios._RazaAntigua = _raza
        Throw New Exception("No se encuentra la raza ovina " & _raza)
    End Function
    Private Function iRazaCaprino(ByVal _raza As String) As String
        If _raza = "" Then Return ""
        ' Caprine counterpart, using the table data\rzclmc.und with the same "code;name" layout
        ' and the same failure handling.
        Dim reader As New StreamReader(System.AppDomain.CurrentDomain.BaseDirectory & "data\rzclmc.und")
        Dim Respuesta As New ArrayList
        Respuesta.Clear()
        Do While Not reader.EndOfStream
            Respuesta.Add(reader.ReadLine)
        Loop
        reader.Close()
        For i As Integer = 0 To Respuesta.Count - 1
            Dim Campos As String() = Respuesta.Item(i).ToString.Split(";")
            If Campos(1).ToUpper = _raza.ToUpper Then
                Return Campos(0)
            End If
        Next
        varios._RazaAntigua = _raza
        Throw New Exception("No se encuentra la raza caprina " & _raza)
    End Function
    Private Function iSexo(ByVal _Sexo As String) As String
        ' Empty maps to empty, "01" to M and "02" to H. Any other code is stored in varios._Sexo
        ' and stops the conversion.
        If _Sexo = "" Then Return ""
        If _Sexo.ToUpper = "01" Then Return "M"
        If _Sexo.ToUpper = "02" Then Return "H"
        varios._Sexo = _Sexo
        Throw New Exception("Error en el sexo")
    End Function
End Class

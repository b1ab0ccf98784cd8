''' <summary>
''' Turns semicolon-separated animal records into grouped output files. Recenso writes one text list
''' per explotación, Saneamiento fills one copy of an Excel template per explotación and species,
''' and InformePerdidas builds one Excel sheet of lost elements per explotación. Each method groups
''' lines by column 7, picks a file name not yet taken inside a subfolder of the destination read
''' from settings.ini, and opens what it saved. Saneamiento reads the path given to the constructor,
''' shows progress on the parent's label and collects its groups in the listados field. Recenso
''' records the failing position in miError before it throws, for getError; on success each method
''' stores a summary that ToString returns.
''' </summary>
Public Class CLM_Saneamiento4

    ''' <summary>
    ''' Parent object whose label1 shows progress text during Saneamiento; nothing else of it is
    ''' used here.
    ''' </summary>
    Private padre As universal.conversiones
    ''' <summary>
    ''' Summary of the last completed run, set at the end of each public method and returned by
    ''' ToString.
    ''' </summary>
    Private mensaje As String
    ''' <summary>
    ''' Semicolon-separated input read by Saneamiento; Recenso and InformePerdidas take their own
    ''' path instead.
    ''' </summary>
    Private archivo As String
    ''' <summary>
    ''' Set just before Recenso throws on a bad explotación or species, so a caller that catches the
    ''' exception can fetch the file, line and column through getError.
    ''' </summary>
    Private miError As universal.ErrorCLM
    ''' <summary>
    ''' One list per explotación and species pair, filled by Saneamiento. Every list it adds holds
    ''' at least one animal, so element 0 is always there to read. Nothing in the class empties it.
    ''' </summary>
    Private listados As New List(Of List(Of Animal))

    ''' <summary>
    ''' One parsed record from the Saneamiento input. The Aviar and Bovino values are stored as text
    ''' already divided by ten, or as an empty string when the source field does not parse.
    ''' </summary>
    Private Class Animal
        Implements IComparable(Of Animal)
        Public LEID As String
        Public Mensaje As String
        Public Tubo As Integer
        Public Sustituto As Boolean
        Public Perdida As String
        Public Sexo As String
        Public Especie As String
        Public Explotacion As String
        Public OtrosSig As String
        Public Resultado As String
        Public Fecha As String
        Public Aviar1 As String
        Public Aviar2 As String
        Public Bovino1 As String
        Public Bovino2 As String

        ''' <summary>
        ''' Orders animals by Tubo alone, so listAnimal.Sort in Saneamiento lays the rows out by
        ''' ascending tube number; equal tubes compare as 0 and keep no guaranteed order.
        ''' </summary>
        Public Function CompareTo(other As Animal) As Integer Implements IComparable(Of Animal).CompareTo
            If Me.Tubo = other.Tubo Then Return 0
            If Me.Tubo < other.Tubo Then
                Return -1
            Else
                Return 1
            End If
        End Function

        ''' <summary>
        ''' Shortens the identifier for the Crotal column. With 23 characters the first 8 are
        ''' dropped, and if the next three are 724 they become ES, giving ES plus the last 12
        ''' characters; other 23-character values give their last 15. A 15-character value starting
        ''' with 724 gets the same ES swap. Any other length is returned unchanged.
        ''' </summary>
        Public Function getBolo() As String
            If Me.LEID.Length = 23 Then
                If Me.LEID.Substring(8, 3) = "724" Then
                    Return "ES" & Me.LEID.Substring(11)
                Else
                    Return Me.LEID.Substring(8)
                End If
            ElseIf Me.LEID.Length = 15 Then
                If Me.LEID.Substring(0, 3) = "724" Then
                    Return "ES" & Me.LEID.Substring(3)
                Else
                    Return Me.LEID
                End If
            Else
                Return Me.LEID
            End If
        End Function
    End Class

    ''' <summary>
    ''' Stores the progress owner and the Saneamiento input path; no file is read until a public
    ''' method runs.
    ''' </summary>
    Public Sub New(_padre As conversiones, _archivo As String)
        padre = _padre
        archivo = _archivo
    End Sub

    ''' <summary>
    ''' Returns the location recorded by the last failing Recenso call, for callers that caught its
    ''' exception.
    ''' </summary>
    Public Function getError() As ErrorCLM
        Return miError
    End Function

    ''' <summary>
    ''' Normalizes an identifier to a form beginning with A, or returns Nothing when it fits none of
    ''' the accepted shapes; both callers skip records that come back as Nothing.
    ''' </summary>
    Private Function ConvierteBolo(bolo As String) As String
        'revisamos que todo sean números
        Dim TodosNumeros As Boolean = True
        ' An empty string passes this loop as all digits and then fails the length test below.
        For Each q As Char In bolo.ToCharArray()
            If Not Char.IsNumber(q) Then
                TodosNumeros = False
                Exit For
            End If
        Next

        If TodosNumeros Then
            'es un texto con solo números, ha de ser de longitud 15 o 23
            If Not (bolo.Length = 15 Or bolo.Length = 23) Then
                Return Nothing
            Else
                'es de longitud 15 o 23
                If bolo.Length = 15 Then
                    'agregamos cabecera A0040000
                    If Integer.Parse(bolo.Substring(0, 3)) < 0 Or Integer.Parse(bolo.Substring(0, 3)) >= 900 Then
                        ' In the 15-digit case a first three-digit group of 900 or more is
                        ' rejected. Example: 123456789012345 starts with 123, below 900, and
                        ' becomes A0040000123456789012345, 23 characters.
                        Return Nothing
                    Else
                        Return "A0040000" & bolo
                    End If
                Else
                    'longitud 23, sustituimos el primer carácter por A
                    If Integer.Parse(bolo.Substring(8, 3)) < 0 Or Integer.Parse(bolo.Substring(8, 3)) >= 900 Then
                        Return Nothing
                    Else
                        ' For 23 digits the group at positions 8-10 is checked instead, and only
                        ' the first character is replaced by A, so the length stays 23.
                        Return "A" & bolo.Substring(1)
                    End If
                End If
            End If
        Else
            'tiene letras y números, ha de ser de longitud 14 y cumplir con el reglas
            Dim regla As New System.Text.RegularExpressions.Regex("^\w{2}\d{12}\Z")
            ' Text with any non-digit must be exactly two word characters followed by 12 digits,
            ' 14 characters in all.
            If Not regla.IsMatch(bolo) Then
                Return Nothing
            Else
                Dim pais As String = bolo.Substring(0, 2)
                ' The two-character prefix is mapped by varios.getCodigoPais and placed between
                ' the fixed A0040000 prefix and the 12 digits.
                Return "A0040000" & varios.getCodigoPais(pais) & bolo.Substring(2)
            End If
        End If
    End Function

    ''' <summary>
    ''' Builds one text file per explotación of [species|identifier|explotación|date] records, one
    ''' per line, for animals that have a date. Records come from origen and, with
    ''' conIdentificacion, from a companion file. With conSaneamiento, lines lacking a date in
    ''' column 16 fall back to column 11. A bad explotación or species throws after setting miError;
    ''' otherwise it returns True.
    ''' </summary>
    Public Function Recenso(origen As String, Optional conSaneamiento As Boolean = False, Optional conIdentificacion As Boolean = False) As Boolean
        Dim total As Integer = 0
        Dim listCSV As New ArrayList

        Dim contador As Integer = 0
        Dim cont As Integer = 0
        Dim conpadre As Boolean = True
        Dim texto As String = ""

        'comenzamos el recenso
        If IO.File.Exists(origen) Then
            Dim lineas As String() = IO.File.ReadAllLines(origen)
            Dim totalLineas As Integer = lineas.Length
            'filtramos los que tienen fecha
            For j = 0 To lineas.Length - 1
                Dim linea As String = ""
                total = total + 1
                ' DoEvents on every tenth line keeps the window responsive during long reads.
                If total Mod 10 = 0 Then
                    Application.DoEvents()
                End If
                contador = contador + 1
                cont = cont + 1

                If lineas(j).ToString = "" Then Continue For

                ' The line needs at least nine fields here, with explotación at index 7 and
                ' species at 8; a shorter line makes the indexing below throw.
                Dim partes() As String = lineas(j).ToString.Split(";")

                Dim bolo As String = partes(0)
                Dim fecha As String = ""
                ' The explotación must come out as ES plus 12 characters. Anything else aborts the
                ' whole run, not just the line, and because the files are written after this loop,
                ' none is written.
                Dim expl As String = "ES" & partes(7)

                If Not expl.Length = 14 Then
                    varios.lineaError = j + 1
                    varios._Explotacion = expl.Replace("ES", "")
                    miError = New ErrorCLM(origen, j, 7, ErrorCLM.TipoErrorCLM.Explotacion, varios._Explotacion, ErrorCLM.TipoArchivoCLM.Log)
                    Throw New Exception("Explotación no válida")
                End If


                ' A missing column 16 throws here. Without conSaneamiento that line is dropped;
                ' with it, the fallback below reads column 11. Slashes are removed, so dd/mm/yyyy
                ' becomes ddmmyyyy.
                Try
                    fecha = partes(16).Replace("/", "")
                Catch ex As Exception
                    If Not conSaneamiento Then Continue For
                End Try

                If fecha = "" And conSaneamiento Then
                    fecha = partes(11).Replace("/", "")
                End If

                Dim especie As String
                ' Species letter O maps to 1 and C to 2. Any other value aborts the run, with the
                ' species and the identifier stored in varios for the error report.
                If partes(8) = "O" Then
                    especie = "1"
                ElseIf partes(8) = "C" Then
                    especie = "2"
                Else
                    varios._Especie = partes(8)
                    varios._Bolo = bolo
                    varios.lineaError = j + 1
                    miError = New ErrorCLM(origen, j, 8, ErrorCLM.TipoErrorCLM.Especie, varios._Especie, ErrorCLM.TipoArchivoCLM.Log)
                    Throw New Exception("Especie no válida")
                End If

                ' Conversion comes after the checks above, so a bad explotación or species still
                ' aborts the run even when the identifier would have been rejected.
                bolo = ConvierteBolo(bolo)
                If bolo Is Nothing Then Continue For

                ' Records without a date are dropped. Each kept record ends with the ♥ separator
                ' that the grouping step splits on.
                If Not fecha = "" Then
                    linea = "[" & especie & "|" & bolo & "|" & expl & "|" & fecha & "]♥"
                    texto = texto & linea
                End If
            Next

        End If

        If conIdentificacion Then
            ' The companion file is the source path with " log.txt" replaced by ".txt". If the
            ' path does not end that way, the same file is read again.
            Dim txtIdentificacion As String = origen.Replace(" log.txt", ".txt")
            If IO.File.Exists(txtIdentificacion) Then
                Dim lineasId() As String = IO.File.ReadAllLines(txtIdentificacion)

                Dim j As Integer = -1
                For Each l0 In lineasId
                    j += 1
                    Dim lineaArray() As String = l0.Split(";")

                    Dim bolo As String = lineaArray(0)
                    bolo = ConvierteBolo(bolo)
                    ' An animal already present in texto is skipped by a plain substring search on
                    ' its converted identifier, so the companion file only adds animals the main
                    ' file lacked.
                    If bolo Is Nothing Then Continue For

                    'buscamos el perdido en el texto final
                    If texto.Contains(bolo) Then Continue For

                    ' This file codes species as 0 and 1 rather than letters; any other value
                    ' leaves especie Nothing, which concatenates as an empty field.
                    Dim especie As String
                    If lineaArray(1) = "0" Then
                        especie = 1
                    ElseIf lineaArray(1) = "1" Then
                        especie = 2
                    End If

                    ' Companion rows carry explotación in column 6 and the date in column 8; a row
                    ' with fewer than nine fields throws at the date read.
                    Dim expl As String = "ES" & lineaArray(6)
                    Dim fecha As String = lineaArray(8).Replace("/", "")
                    If Not expl.Length = 14 Then
                        varios._Explotacion = lineaArray(6)
                        ' The error points at the companion file, using the zero-based line index
                        ' j.
                        miError = New ErrorCLM(txtIdentificacion, j, 6, ErrorCLM.TipoErrorCLM.Explotacion, lineaArray(6), ErrorCLM.TipoArchivoCLM.Table)
                        Throw New Exception("Error de explotación")
                    End If

                    If Not fecha = "" Then
                        Dim linea As String = ""
                        linea = "[" & especie & "|" & bolo & "|" & expl & "|" & fecha & "]♥"
                        texto = texto & linea
                    End If
                Next
            End If

        End If


        ' Splitting on ♥ leaves an empty last element, which the blank check below skips.
        Dim arrayAnimales() As String = texto.Split("♥")


        ' Each entry is one explotación's block of records joined with CRLF. Field 2 after
        ' splitting on | is the explotación, because field 0 is the opening bracket plus the
        ' species.
        Dim listAnimales As New ArrayList

        'asignamos el listado
        For Each animal In arrayAnimales
            If animal.Trim = "" Then Continue For
            If listAnimales.Count = 0 Then
                'primer animal
                listAnimales.Add(animal.Trim & vbCrLf)
            Else
                'añadir a mitad
                Dim esta As Boolean = False
                For index = 0 To listAnimales.Count - 1
                    ' Each record is compared with the first record of each block, read up to its
                    ' first CR. Blocks have distinct explotaciones, so at most one matches; a
                    ' record with ES plus 12 characters in field 2 joins the block whose first
                    ' record has the same value there, or starts a new block.
                    If animal.Split("|")(2) = listAnimales(index).ToString.Split(vbCr)(0).Split("|")(2) Then
                        esta = True
                        listAnimales(index) = listAnimales(index).ToString & animal & vbCrLf
                    End If
                Next

                If Not esta Then listAnimales.Add(animal.Trim & vbCrLf)

            End If
        Next


        For index = 0 To listAnimales.Count - 1
            'conseguimos la explotación
            Dim explotacion As String = listAnimales(index).ToString.Split(vbCr)(0).Split("|")(2)

            'generamos el directorio y el archivo de destino
            Dim carpeta As String = iniaccess.INIRead(My.Application.Info.DirectoryPath & "\settings.ini", "general", "destino", My.Computer.FileSystem.SpecialDirectories.MyDocuments & "\Miveto\Unitransfer") & "\Recenso CLM"
            Dim archivo_recenso As String = explotacion & ".txt"
            Dim destino As String = carpeta & "\" & archivo_recenso
            Dim contador2 As Integer = 0
            If Not IO.Directory.Exists(carpeta) Then IO.Directory.CreateDirectory(carpeta)
            ' Appends (1), (2) and so on until the name is free, so earlier outputs are never
            ' overwritten; with X.txt and X(1).txt present, the new file is X(2).txt.
            While IO.File.Exists(destino)
                contador2 += 1
                archivo_recenso = explotacion & "(" & contador2 & ").txt"
                destino = carpeta & "\" & archivo_recenso
            End While

            If listAnimales(index).Length > 0 Then
                IO.File.WriteAllText(destino, listAnimales(index))
                listCSV.Add(destino)
            End If

        Next

        ' Each written file is opened with its associated application, only after all of them are
        ' saved.
        For index = 0 To listCSV.Count - 1
            Process.Start(listCSV(index))
        Next

        mensaje = "Proceso finalizado con éxito" & vbCrLf & "Total archivos: " & listCSV.Count
        Return True
    End Function

    ''' <summary>
    ''' Reads archivo, groups dated goat and sheep records by explotación and species, and fills one
    ''' copy of the data\CSG2017.xls template per group: 30 rows on the first sheet and 51 on each
    ''' later one. Needs Excel through COM. Returns True; file or Excel failures surface as
    ''' exceptions.
    ''' </summary>
    Public Function Saneamiento() As Boolean
        padre.label1.Text = "Separando animales"
        Application.DoEvents()
        ' cont counts accepted animals for the summary; tabla collects the saved workbook paths.
        Dim cont As Integer = 0, tabla = New List(Of String)
        For Each l In IO.File.ReadAllLines(archivo)
            If l.Trim = "" Then Continue For
            Dim d = l.Split(";")

            ' Rows without a date in column 11, or whose column 8 is neither C nor O, are skipped
            ' without error, unlike in Recenso.
            If d(11) = "" Then Continue For
            If Not (d(8) = "C" Or d(8) = "O") Then Continue For
            cont += 1

            Dim nuevoAnimal = New Animal
            With nuevoAnimal
                .LEID = d(0)
                .Mensaje = d(1)
                If d(8) = "C" Then
                    ' The tube number comes from column 3 for goats and column 2 for sheep and is
                    ' converted to Integer implicitly, so a non-numeric value throws.
                    .Tubo = d(3)
                    .Especie = "Caprino"
                ElseIf d(8) = "O" Then
                    .Tubo = d(2)
                    .Especie = "Ovino"
                End If
                ' Column 4 marks a substitute when it reads SI in any letter case.
                .Sustituto = d(4).ToUpper = "SI"
                .Perdida = d(5)
                .Sexo = d(6)
                .Explotacion = d(7)
                .OtrosSig = d(9)
                .Resultado = d(10)
                .Fecha = d(11)
                ' Each reading is parsed, divided by ten and stored as text, so 25 becomes 2.5 in
                ' the current culture's format; a missing or unparseable field leaves an empty
                ' string.
                Try
                    .Aviar1 = Double.Parse(d(12)) / 10
                Catch ex As Exception
                    .Aviar1 = ""
                End Try
                Try
                    .Aviar2 = Double.Parse(d(13)) / 10
                Catch ex As Exception
                    .Aviar2 = ""
                End Try
                Try
                    .Bovino1 = Double.Parse(d(14)) / 10
                Catch ex As Exception
                    .Bovino1 = ""
                End Try
                Try
                    .Bovino2 = Double.Parse(d(15)) / 10
                Catch ex As Exception
                    .Bovino2 = ""
                End Try
            End With

            ' Looks for the list with the same explotación and species, keyed on element 0; these
            ' pairs are unique across lists, so at most one matches.
            Dim listAdd As List(Of Animal) = Nothing
            For Each listAnimal In listados
                If listAnimal(0).Explotacion = nuevoAnimal.Explotacion And listAnimal(0).Especie = nuevoAnimal.Especie Then
                    listAdd = listAnimal
                End If
            Next
            If listAdd Is Nothing Then
                listAdd = New List(Of Animal)
                listados.Add(listAdd)
            End If
            listAdd.Add(nuevoAnimal)
        Next

        padre.label1.Text = "Preparando archivos de Excel"
        Application.DoEvents()

        ' There are 33 columns, one for each sheet column from B to AH. Columns added with an
        ' empty name get default names and act as spacers, so each named value lands under its
        ' template column. The dRow lookups below match names regardless of case.
        Dim miDT As New DataTable
        miDT.Columns.Add("Tubo")
        miDT.Columns.Add("")
        miDT.Columns.Add("Crotal")
        miDT.Columns.Add("")
        miDT.Columns.Add("")
        miDT.Columns.Add("")
        miDT.Columns.Add("")
        miDT.Columns.Add("")
        miDT.Columns.Add("")
        miDT.Columns.Add("")
        miDT.Columns.Add("")
        miDT.Columns.Add("Especie")
        miDT.Columns.Add("")
        miDT.Columns.Add("")
        miDT.Columns.Add("Sexo")
        miDT.Columns.Add("")
        miDT.Columns.Add("Aviar1")
        miDT.Columns.Add("")
        miDT.Columns.Add("")
        miDT.Columns.Add("Aviar2")
        miDT.Columns.Add("")
        miDT.Columns.Add("")
        miDT.Columns.Add("Bovino1")
        miDT.Columns.Add("")
        miDT.Columns.Add("Bovino2")
        miDT.Columns.Add("")
        miDT.Columns.Add("OtroSig")
        miDT.Columns.Add("")
        miDT.Columns.Add("")
        miDT.Columns.Add("Result")
        miDT.Columns.Add("")
        miDT.Columns.Add("")
        miDT.Columns.Add("Observaciones")
        miDT.Rows.Clear()

        ' A late-bound Excel instance shared by all groups and quit after the last one.
        Dim excelapp = CreateObject("Excel.Application")

        For Each listAnimal In listados
            ' Each group starts from a fresh copy of the template, whose sheet Hoja2 serves as the
            ' continuation page.
            Dim excelworkbook = excelapp.Workbooks.open(My.Application.Info.DirectoryPath & "\data\CSG2017.xls")
            Dim excelworksheet1st = excelworkbook.worksheets(1)
            ' Sorting by Tubo puts the lowest and highest tubes at the two ends, which the summary
            ' cells read later.
            listAnimal.Sort()
            Dim explot As String = "ES" & listAnimal(0).Explotacion
            Dim especie As String = listAnimal(0).Especie

            Dim num_paginas As Integer = 0 'controla el número de páginas
            Dim pag_act As Integer = 1 'almacena la página actual

            ' Page count: 30 rows fit the first sheet and 51 each later one. With 100 animals, 70
            ' remain after page one; 70/51 truncates to 1, plus 1 gives 2, and the remainder of 19
            ' adds a third page, since 30+51+19 = 100.
            If listAnimal.Count <= 30 Then
                num_paginas = 1
            Else
                num_paginas = Math.Truncate((listAnimal.Count - 30) / 51) + 1
                If (listAnimal.Count - 30) Mod 51 > 0 Then
                    num_paginas += 1
                End If
            End If

            'cargamos una páginas en blanco suficientes
            While excelworkbook.sheets.count < num_paginas
                ' Copies Hoja2 after the last sheet until there are enough pages.
                excelworkbook.Sheets("Hoja2").Copy(After:=excelworkbook.Sheets(excelworkbook.sheets.count))
            End While

            For Each animal In listAnimal
                Dim dRow = miDT.NewRow
                ' This Tubo column holds the running row position across pages, not the animal's
                ' tube number. Row n of page 1 shows n, and the first row of page 3 shows 1+30+51
                ' = 82.
                If pag_act = 1 Then
                    dRow("tubo") = miDT.Rows.Count + 1
                Else
                    dRow("tubo") = miDT.Rows.Count + 1 + 30 + 51 * (pag_act - 2)
                End If
                dRow("crotal") = animal.getBolo
                dRow("Especie") = animal.Especie
                dRow("sexo") = animal.Sexo
                dRow("aviar1") = animal.Aviar1
                dRow("aviar2") = animal.Aviar2
                dRow("bovino1") = animal.Bovino1
                dRow("bovino2") = animal.Bovino2
                dRow("OtroSig") = animal.OtrosSig
                dRow("result") = animal.Resultado
                miDT.Rows.Add(dRow)

                ' A full page is written and the table cleared: 30 rows into B33:AH62 on page 1,
                ' and 51 rows into B12:AH62 on later pages. Page 1 keeps its page and year cells
                ' one row lower than later pages. Each written sheet is renamed Hoja plus its page
                ' number.
                If pag_act = 1 And miDT.Rows.Count Mod 30 = 0 Then
                    Dim excelworksheet = excelworkbook.worksheets(pag_act)
                    excelworksheet.Range("B33:AH62").value = DatatableToArray(miDT)
                    excelworksheet.Range("AF4").Value = "Pág.   " & pag_act & "  de    " & num_paginas
                    excelworksheet.Range("AH5").value = "Año " & Now.ToString("yyyy")
                    excelworksheet.Name = "Hoja 1"
                    pag_act += 1
                    miDT.Rows.Clear()
                ElseIf miDT.Rows.Count Mod 51 = 0 Then
                    Dim excelworksheet = excelworkbook.worksheets(pag_act)
                    excelworksheet.Range("B12:AH62").value = DatatableToArray(miDT)
                    excelworksheet.Range("AF3").Value = "Pág.   " & pag_act & "   de    " & num_paginas
                    excelworksheet.Range("AH4").value = "Año " & Now.ToString("yyyy")
                    excelworksheet.Name = "Hoja " & pag_act
                    pag_act += 1
                    miDT.Rows.Clear()
                End If
            Next

            ' Leftover rows go to a range sized to them; 19 rows on a later page fill B12:AH30.
            If miDT.Rows.Count > 0 Then
                If pag_act = 1 Then
                    Dim excelworksheet = excelworkbook.worksheets(pag_act)
                    excelworksheet.Range("B33:AH" & 33 + miDT.Rows.Count - 1).value = DatatableToArray(miDT)
                    excelworksheet.Range("AF4").Value = "Pág.   " & pag_act & "   de    " & num_paginas
                    excelworksheet.Range("AH5").value = "Año " & Now.ToString("yyyy")
                    excelworksheet.Name = "Hoja 1"
                Else
                    Dim excelworksheet = excelworkbook.worksheets(pag_act)
                    excelworksheet.Range("B12:AH" & 12 + miDT.Rows.Count - 1).value = DatatableToArray(miDT)
                    excelworksheet.Range("AF3").Value = "Pág.   " & pag_act & "   de    " & num_paginas
                    excelworksheet.Range("AH4").value = "Año " & Now.ToString("yyyy")
                    excelworksheet.Name = "Hoja " & pag_act
                End If
            End If


            ' The group summary goes on the first sheet: animal count and first and last Tubo, in
            ' different cells for goats and sheep. miDT.Clear then empties the table for the next
            ' group.
            Dim excelsheet = excelworkbook.worksheets("Hoja 1")

            If especie.ToUpper = "CAPRINO" Then
                excelsheet.Range("AG25").Value = listAnimal.Count
                excelsheet.Range("U27").Value = listAnimal(0).Tubo
                excelsheet.Range("U28").Value = listAnimal(listAnimal.Count - 1).Tubo
                miDT.Clear()
            ElseIf especie.ToUpper = "OVINO" Then
                excelsheet.Range("X25").Value = listAnimal.Count
                excelsheet.Range("I27").Value = listAnimal(0).Tubo
                excelsheet.Range("I28").Value = listAnimal(listAnimal.Count - 1).Tubo
                miDT.Clear()
            End If

            excelworkbook.Sheets("Hoja 1").Select()

            Dim carpeta As String = iniaccess.INIRead(My.Application.Info.DirectoryPath & "\settings.ini", "general", "destino", My.Computer.FileSystem.SpecialDirectories.MyDocuments & "\Miveto\Unitransfer") & "\Saneamiento CLM"
            If Not IO.Directory.Exists(carpeta) Then
                IO.Directory.CreateDirectory(carpeta)
            End If

            If Not carpeta.EndsWith("\") Then carpeta &= "\"

            ' The name is ES plus explotación, a dash and the species; a (n) suffix is added while
            ' that name is taken.
            Dim nombrereal As String = explot & " - " & especie & ".xls"

            Dim contador As Integer = 0
            While IO.File.Exists(carpeta & nombrereal)
                contador += 1
                nombrereal = explot & " - " & especie & "(" & contador & ").xls"
            End While

            ' SaveAs writes the filled copy to the new path and leaves the template file on disk
            ' as it was.
            excelworkbook.SaveAs(carpeta & nombrereal)
            tabla.Add(carpeta & nombrereal)
            excelworkbook.close()

        Next

        excelapp.quit()

        mensaje = "Proceso finalizado correctamente." & vbCrLf & "Listados generados = " & listados.Count & vbCrLf & "Total animales = " & cont

        ' A single workbook is opened directly with its associated application.
        If tabla.Count = 1 Then
            Process.Start(tabla(0))
        ElseIf tabla.Count > 1 Then
            ' With several files, Explorer opens their folder with the first file selected.
            Shell("explorer /select,""" & tabla(0) & """", AppWinStyle.NormalFocus)
        End If

        Return True
    End Function

    ''' <summary>
    ''' Copies the table into a two-dimensional string array for assignment to an Excel range. The
    ''' array has one more column than the table, and that column is never filled. DBNull cells stay
    ''' Nothing in the array and are set to an empty string in the table itself.
    ''' </summary>
    Private Function DatatableToArray(dt As DataTable) As String(,)
        Dim ArrayDatos(dt.Rows.Count - 1, dt.Columns.Count) As String

        For io As Integer = 0 To dt.Rows.Count - 1
            For iJ As Integer = 0 To dt.Columns.Count - 1
                If IsDBNull(dt.Rows(io)(iJ)) = False Then
                    ArrayDatos(io, iJ) = dt.Rows(io)(iJ)
                Else
                    dt.Rows(io)(iJ) = ""
                End If
            Next
        Next

        Return ArrayDatos
    End Function

    ''' <summary>
    ''' Groups the lines of origen by explotación (column 7) and writes one new workbook per
    ''' explotación. It lists each animal whose column 5 is neither No nor empty, with the
    ''' explotación, the identifier and that column-5 value. Entries go in blocks of 50 rows, each
    ''' with its own header row. Returns True.
    ''' </summary>
    Public Function InformePerdidas(origen As String) As Boolean
        'comprobamos que existe la carpeta de destino
        Dim carpeta As String = iniaccess.INIRead(My.Application.Info.DirectoryPath & "\settings.ini", "general", "destino", My.Computer.FileSystem.SpecialDirectories.MyDocuments & "\Miveto\Unitransfer") & "\Pérdidas CLM"
        If Not IO.Directory.Exists(carpeta) Then IO.Directory.CreateDirectory(carpeta)


        Dim contador As Integer = 0


        'Ordenamos los perdidos por explotación
        Dim listPerdidos As New ArrayList

        ' Lines of the same explotación are joined with ♥, keeping their original order within
        ' each group.
        Dim lineasPerdidos() As String = IO.File.ReadAllLines(origen)
        For Each P In lineasPerdidos
            If P.Trim = "" Then Continue For
            If listPerdidos.Count = 0 Then
                'es el primero
                listPerdidos.Add(P)
            Else
                Dim Encontrado = False
                For I = 0 To listPerdidos.Count - 1
                    If listPerdidos(I).tostring.split(";")(7) = P.Split(";")(7) Then
                        listPerdidos(I) = listPerdidos(I) & "♥" & P
                        Encontrado = True
                        Exit For
                    End If
                Next
                If Not Encontrado Then
                    'otra explotación
                    listPerdidos.Add(P)
                End If
            End If
        Next

        'creamos el objeto excel
        Dim excelapp = CreateObject("Excel.Application")

        For i = 0 To listPerdidos.Count - 1

            'añadimos un libro y una hoja
            Dim excelworkbook = excelapp.Workbooks.Add
            ' Worksheets on the application object refers to the active workbook, which is the one
            ' just added.
            Dim excelworksheet1st = excelapp.Worksheets(1)

            ' creamos un array temporal para imprimir los datos
            Dim temporalArray(49, 3) As String
            ' temporalArray holds 50 rows by 4 columns; only the first three are filled, and the
            ' range it is written to is three columns wide.
            Dim temporalX = 0
            ' rowTitleX is the first data row of the current block, with its header one row above,
            ' and rowMax is the block's last data row. The first block uses header row 1 and data
            ' rows 2-51; each later block moves 51 rows down, so the second uses row 52 and rows
            ' 53-102.
            Dim rowTitleX = 2
            Dim rowMax = 51

            Dim estaVacio As Boolean = True
            Dim esta As Boolean = False

            Dim contadorPerdidos As Integer = 0

            Dim expPerdidos As String

            ' expPerdidos is taken from each line; all lines in a group share it, so after the
            ' loop it names the file.
            For Each lineaPerdido In listPerdidos(i).ToString.Split("♥")
                expPerdidos = lineaPerdido.Split(";")(7)
                contador = contador + 1
                'línea válida
                If Not lineaPerdido.Split(";")(5) = "No" And Not lineaPerdido.Split(";")(5) = "" Then

                    contadorPerdidos = contadorPerdidos + 1
                    'añadimos
                    temporalArray(temporalX, 0) = "ES" & lineaPerdido.Split(";")(7)
                    temporalArray(temporalX, 1) = lineaPerdido.Split(";")(0)
                    temporalArray(temporalX, 2) = lineaPerdido.Split(";")(5)
                    temporalX += 1
                    ' estaVacio is False while entries in temporalArray are still waiting to be
                    ' written.
                    estaVacio = False
                    esta = True

                    'si llega a 50
                    If temporalX = 50 Then
                        ' Every 50th entry writes a full block, then the array is cleared so the
                        ' final partial block does not repeat old entries.
                        temporalX = 0

                        'pedimos de la celda x hasta la y
                        excelworksheet1st.Cells(rowTitleX - 1, "A").Value = "Explotación"
                        excelworksheet1st.Cells(rowTitleX - 1, "B").Value = "EID"
                        excelworksheet1st.cells(rowTitleX - 1, "C").value = "Elemento perdido"
                        Dim rangeSeleccionador = excelworksheet1st.Range("A" & rowTitleX & ":C" & rowMax)

                        rangeSeleccionador.Value = temporalArray

                        rowTitleX += 51
                        rowMax += 51
                        Array.Clear(temporalArray, 0, temporalArray.Length)

                        estaVacio = True
                    End If
                End If
            Next

            'si llega acavar la explotación, y no estaba vacio
            If Not estaVacio Then
                'pedimos de la celda x hasta la y
                excelworksheet1st.Cells(rowTitleX - 1, "A").Value = "Explotación"
                ' A partial last block is written with the full 50-row range, and the cleared rows
                ' past its entries come out empty.
                excelworksheet1st.Cells(rowTitleX - 1, "B").Value = "EID"
                excelworksheet1st.cells(rowTitleX - 1, "C").value = "Elemento perdido"
                Dim rangeSeleccionador = excelworksheet1st.Range("A" & rowTitleX & ":C" & rowMax)
                rangeSeleccionador.Value = temporalArray
            End If


            'ajustamos el tamaño
            excelworksheet1st.Columns("A").ColumnWidth = 15.0
            excelworksheet1st.Columns("B").ColumnWidth = 15.0
            excelworksheet1st.Columns("C").ColumnWidth = 16.29

            'guardamos
            Dim nombre As String = "ES" & expPerdidos & " " & Today.ToString("dd-MM-yyyy") & ".xls"
            ' The name is ES, the explotación and today's date as day-month-year; a (n) suffix is
            ' added while that name is taken.
            Dim archivo_destino As String = carpeta & "\" & nombre
            Dim contador3 As Integer = 0
            While IO.File.Exists(archivo_destino)
                contador3 += 1
                nombre = "ES" & expPerdidos & " " & Today.ToString("dd-MM-yyyy") & "(" & contador3 & ").xls"
                archivo_destino = carpeta & "\" & nombre
            End While
            ' Only an explotación with at least one qualifying entry is saved and opened. The save
            ' first asks for file format 56 and, if that call throws, retries with Excel's default
            ' format.
            If esta Then
                Try
                    excelworksheet1st.SaveAs(archivo_destino, 56)
                    excelworkbook.close(False)
                Catch ex As Exception
                    excelworksheet1st.SaveAs(archivo_destino)
                    excelworkbook.close(False)
                End Try
                Process.Start(archivo_destino)
            End If

        Next
        mensaje = "Informe finalizado."
        Return True
    End Function

    ''' <summary>
    ''' Returns the summary of the last completed method, or Nothing before any has finished.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return mensaje
    End Function
End Class

' Turns semicolon-separated livestock exports, whose column positions are all shifted right by
' conBusquedas, into per-farm outputs. Recenso writes census text files, generar writes paged
' Excel sampling sheets, and InformePerdidas writes a one-sheet loss report. generar depends on
' SepararExplotaciones filling the shared Archivos list with one group of lines per farm, and each
' group is then sorted by tube number with OrdenarShell before it is laid out.
' OficialToSaneamientoLOG goes the other way: it rewrites bracketed, pipe-separated records into
' the semicolon column layout read elsewhere. Progress text goes to the owning form's label1, so
' the form constructor must be the one used.
Imports System.IO
Imports System.Text.RegularExpressions
Public Class CLM_Saneamiento
    ''' <summary>
    ''' Owning form, typed as conversiones; generar, HojaNueva, SepararExplotaciones and
    ''' OrdenarShell write progress to its label1, so it must be set before they run.
    ''' </summary>
    Private padre As conversiones
    ''' <summary>
    ''' One ArrayList of raw input lines per farm, in first-seen order; cleared and filled by
    ''' SepararExplotaciones and then read by generar.
    ''' </summary>
    Private Archivos As New ArrayList
    ''' <summary>
    ''' Leaves padre unset, so only the methods that never touch padre.label1 (Recenso,
    ''' InformePerdidas, OficialToSaneamientoLOG and the helpers they call) can be used on an
    ''' instance built this way.
    ''' </summary>
    Public Sub New()

    End Sub
    ''' <summary>
    ''' The form passed in is stored as padre, so it has to be a conversiones instance for the
    ''' assignment to succeed.
    ''' </summary>
    Public Sub New(ByRef oMain As System.Windows.Forms.Form)
        padre = oMain
    End Sub
    ''' <summary>
    ''' Builds one census text file per farm from a semicolon-separated export, with column
    ''' positions shifted right by conBusquedas. Each kept line becomes "[species|tag|ES+farm|year]".
    ''' The files are opened once written, and the returned text gives their count.
    ''' </summary>
    Public Function Recenso(ByVal origen As String, ByVal conBusquedas As Integer, Optional ByVal conSaneamiento As Boolean = False, Optional ByVal conIdentificacion As Boolean = False) As String
        Dim archivos2 As New ArrayList
        Dim linea As String
        Dim lineas() As String
        Dim especie As String
        Dim lineasArray() As String
        Dim numlineas As Integer
        Dim cBarridas As Integer = 0
        Dim arch As String = ""
        Dim Lineanumero As Integer = 0
        Dim OrdenEntrada As Integer = 0
        Dim New_Bolo As String

        ' If the export file does not exist, arch stays empty, the companion step may still add
        ' records, and with neither source no file is written and the returned count is 0.
        If IO.File.Exists(origen) Then
            lineasArray = IO.File.ReadAllLines(origen)
            numlineas = lineasArray.Length
            For i As Integer = 0 To lineasArray.Length - 1
                linea = ""
                Lineanumero += 1
                ' Every tenth line yields to the message loop so the form stays responsive during
                ' long imports.
                If Lineanumero Mod 10 = 0 Then Application.DoEvents()
                OrdenEntrada += 1
                cBarridas += 1
                linea = lineasArray(i).ToString
                New_Bolo = linea.Split(";")(0)
                Dim ano As String = ""
                ' The farm column must hold exactly 12 characters, so "ES" plus it is 14.
                ' Otherwise the 1-based line and the bare farm code are stored in varios and the
                ' whole run aborts, since nothing is caught here.
                Dim ExplotacionProcedente As String = "ES" & linea.Split(";")(5 + conBusquedas)
                If ExplotacionProcedente.Length <> 14 Then
                    varios.lineaError = i + 1
                    varios._Explotacion = ExplotacionProcedente.Replace("ES", "")
                    Throw New Exception("Explotación no válida")
                End If
                ' A line too short to have the year column throws here; without conSaneamiento
                ' that line is skipped, and with it the year stays empty and falls back below.
                Try
                    ano = linea.Split(";")(15 + conBusquedas).Replace("/", "")
                Catch ex As Exception
                    If conSaneamiento = False Then Continue For
                End Try
                ' In saneamiento mode an empty or missing year is taken from the column five
                ' places earlier (10 + conBusquedas), again with slashes removed.
                If ano = "" And conSaneamiento = True Then ano = linea.Split(";")(10 + conBusquedas).Replace("/", "")
                ' Species letter O maps to 1 and C to 2; any other value stores the tag, species
                ' and line number in varios and aborts the import.
                If linea.Split(";")(6 + conBusquedas) = "O" Then
                    especie = "1"
                ElseIf linea.Split(";")(6 + conBusquedas) = "C" Then
                    especie = "2"
                Else
                    varios._Especie = linea.Split(";")(6 + conBusquedas)
                    varios._Bolo = New_Bolo
                    varios.lineaError = i + 1
                    Throw New Exception("Especie no válida")
                End If
                ' Tags that ConvierteBolo rejects drop the line silently, unlike bad farms or
                ' species, which abort.
                New_Bolo = ConvierteBolo(New_Bolo)
                If New_Bolo Is Nothing Then Continue For
                ' Lines still without a year are left out. A kept line reads, for example,
                ' "[1|A0040000...|ES123456789012|<date digits>]" followed by CRLF.
                If ano <> "" Then
                    linea = "[" & especie & "|" & New_Bolo & "|" & ExplotacionProcedente & "|" & ano & "]" & vbCrLf
                    arch += linea
                End If
            Next i
        End If

        If conIdentificacion Then
            ' The companion file has the same path with " log.txt" replaced by ".txt":
            ' "C:\X\FARM log.txt" gives "C:\X\FARM.txt".
            Dim identificadas As String = origen.Replace(" log.txt", ".txt")
            ' Records from the companion file are added only for tags not already present anywhere
            ' in arch (a substring test on the accumulated text), so the export wins when both
            ' sources have an animal.
            If File.Exists(identificadas) Then
                Dim Lineas_Identificadas() As String = File.ReadAllLines(identificadas)
                Dim especieIdent As String
                Dim NewBolo As String
                Dim NewExplo As String
                Dim NewAnio As String
                For Each linea_ As String In Lineas_Identificadas
                    NewBolo = linea_.Split(";")(0)
                    NewBolo = ConvierteBolo(NewBolo)
                    If NewBolo Is Nothing Then Continue For
                    If arch.Contains(NewBolo) Then Continue For
                    ' Here species arrive as digits: "0" becomes 1 and "1" becomes 2, and the farm
                    ' and year come from columns 6 and 8 of this file's layout.
                    If linea_.Split(";")(1 + conBusquedas) = "0" Then especieIdent = 1 Else If linea_.Split(";")(1 + conBusquedas) = "1" Then especieIdent = 2
                    NewExplo = "ES" & linea_.Split(";")(6 + conBusquedas)
                    NewAnio = linea_.Split(";")(8 + conBusquedas).Replace("/", "")
                    If NewAnio <> "" Then
                        Dim linea_identi As String = ""
                        linea_identi = "[" & especieIdent & "|" & NewBolo & "|" & NewExplo & "|" & NewAnio & "]" & vbCrLf
                        arch += linea_identi
                    End If
                Next
            End If
        End If

        ' Splitting on vbCr leaves a leading line feed on every record after the first. Trim
        ' removes it.
        lineas = arch.Split(vbCr)
        ' Groups records by their third pipe field (the "ES"+farm value): each arrayaux entry is
        ' one CRLF-joined string of records for a single farm, in first-seen order.
        Dim arrayaux As New ArrayList

        'conflictivo
        For Each linex As String In lineas
            If linex.Trim = "" Then
            Else
                If arrayaux.Count = 0 Then
                    arrayaux.Add(linex.Trim & vbCrLf)
                Else
                    Dim agregado As Boolean = False
                    For j As Integer = 0 To arrayaux.Count - 1
                        ' Compares against the first record of each group. Because groups never
                        ' share a farm, at most one group matches and receives the record.
                        If linex.Split("|")(2) = arrayaux(j).ToString.Split(vbCr)(0).Split("|")(2) Then
                            agregado = True
                            arrayaux(j) = arrayaux(j).ToString & linex.Trim & vbCrLf
                        End If
                    Next
                    If agregado = False Then arrayaux.Add(linex.Trim & vbCrLf)
                End If
            End If
        Next
        'conflictivo

        Dim kontador As Integer = 0
        ' Writes one file per farm group, named after the group's "ES"+farm field, under the
        ' configured destination folder plus "Recenso CLM", creating the folder if needed.
        For i As Integer = 0 To arrayaux.Count - 1
            Dim _explotacion_ As String = arrayaux(i).ToString.Split(vbCr)(0).Split("|")(2)
            ' The destination root comes from the "destino" key of the [general] section of
            ' settings.ini next to the executable, with a Documents-based default.
            Dim rutaDestino As String = iniaccess.INIRead(My.Application.Info.DirectoryPath & "\settings.ini", "general", "destino", _
My.Computer.FileSystem.SpecialDirectories.MyDocuments & "\Miveto\Unitransfer") & "\Recenso CLM"
            Dim ArchSalida As String = _explotacion_ & ".txt"
            Dim rutaSalida As String = rutaDestino & "\" & ArchSalida
            kontador = 0
            If Directory.Exists(rutaDestino) = False Then Directory.CreateDirectory(rutaDestino)
            ' Existing files are never overwritten: "ES123456789012.txt" taken gives
            ' "ES123456789012(1).txt", then "(2)" and so on.
            While File.Exists(rutaSalida)
                kontador += 1
                ArchSalida = _explotacion_ & "(" & kontador & ").txt"
                rutaSalida = rutaDestino & "\" & ArchSalida
            End While

            If arrayaux(i).Length > 0 Then
                File.WriteAllText(rutaSalida, arrayaux(i))
                archivos2.Add(rutaSalida)

            End If
        Next
        ' Each written file is opened with its associated program once all of them are saved.
        For j As Integer = 0 To archivos2.Count - 1
            Process.Start(archivos2(j))
        Next

        Return "Proceso finalizado con éxito" & vbCrLf & "Total archivos: " & archivos2.Count
    End Function
    ''' <summary>
    ''' Normalises an animal tag to an "A"-prefixed 23-character form, or returns Nothing if the tag
    ''' cannot be used. An empty string passes the digit test but fails the length test, so it also
    ''' yields Nothing.
    ''' </summary>
    Private Function ConvierteBolo(ByVal bolo As String) As String
        Dim valido As Boolean = True
        For Each c As Char In bolo.ToCharArray
            If Char.IsNumber(c) = False Then
                valido = False
                Exit For
            End If
        Next
        If valido Then
            ' All-digit tags must have 15 or 23 digits; in both cases the same three-digit block
            ' (first three of the 15-digit body) must be below 900.
            If Not (bolo.Length = 15 Or bolo.Length = 23) Then
                Return Nothing
            ElseIf bolo.Length = 15 Then
                ' 15 digits: "724098100123456" starts with 724 (< 900), so the result is
                ' "A0040000724098100123456", 23 characters.
                Dim salida2 As Integer = Integer.Parse(bolo.Substring(0, 3))
                If salida2 < 0 Or salida2 >= 900 Then
                    Return Nothing
                Else
                    Return "A0040000" & bolo
                End If
            Else
                ' 23 digits: positions 8 to 10 are the same block as above, and the leading digit
                ' is replaced by "A", giving the same shape as the 15-digit case.
                Dim salida As Integer = Integer.Parse(bolo.Substring(8, 3))
                If salida < 0 Or salida >= 900 Then
                    Return Nothing
                Else
                    Return "A" & bolo.Substring(1)
                End If
            End If
        Else
            ' Non-numeric tags must be two word characters followed by exactly 12 digits; the
            ' two-letter prefix is turned into a code by varios.getCodigoPais and placed after
            ' "A0040000", ahead of the 12 digits.
            Dim reg As New Regex("^\w{2}\d{12}\Z")
            If reg.IsMatch(bolo) = False Then
                Return Nothing
            Else
                Dim pais As String = bolo.Substring(0, 2)
                Return "A0040000" & varios.getCodigoPais(pais) & bolo.Substring(2)
            End If
        End If
    End Function


    ''' <summary>
    ''' Builds one protected Excel workbook per farm from the template data\hoja_tipo.fls, saves it
    ''' under the destination plus "Saneamiento CLM", and opens all of them at the end. A single
    ''' Excel instance serves every farm and is quit on the handled failure paths and after the
    ''' loop.
    ''' </summary>
    Public Function generar(ByVal origen As String, ByVal conBusquedas As Integer) As String
        Dim cronoini As DateTime
        cronoini = Now
        Dim rutaTemp As String = My.Application.Info.DirectoryPath & "\Temp"
        ' Files in the Temp folder are deleted on a best-effort basis; one that cannot be deleted
        ' is skipped without error.
        If IO.Directory.Exists(rutaTemp) Then
            For Each Talegon As String In IO.Directory.GetFiles(rutaTemp)
                Try
                    IO.File.Delete(Talegon)
                Catch ex As Exception
                End Try
            Next
        End If

        Dim rutaDestino As String = iniaccess.INIRead(My.Application.Info.DirectoryPath & "\settings.ini", "general", "destino", My.Computer.FileSystem.SpecialDirectories.MyDocuments & "\Miveto\Unitransfer") & "\Saneamiento CLM"
        If Directory.Exists(rutaDestino) = False Then Directory.CreateDirectory(rutaDestino)


        Dim lineasProcesadas As String = 0
        ' Excel is started before splitting so it can be quit on the failure path; the exception
        ' is rethrown with only its message.
        Dim aExcel As Object = CreateObject("Excel.Application")
        Try
            SepararExplotaciones(origen, True, conBusquedas)
        Catch ex As Exception
            ' Any failure while splitting, an invalid farm included, stops generar after Excel is
            ' quit.
            aExcel.Quit()
            Throw New Exception(ex.Message)
        End Try
        Dim Archivos2 As New ArrayList

        ' Per farm: sort by tube, size the sheet, fill two in-memory arrays (the first page and
        ' the extra pages), paste them in bulk, trim unused rows, then save.
        For i As Integer = 0 To Archivos.Count - 1
            Console.WriteLine(Now.ToString)
            Dim ArrayEntrada As ArrayList = Archivos(i)
            Dim ArrayOrdenado As ArrayList
            Try
                ' Tube values that do not parse as integers make the sort throw, which ends
                ' generar with a "TUBO: " message after Excel is quit.
                ArrayOrdenado = OrdenarShell(ArrayEntrada, conBusquedas)
            Catch ex As Exception
                aExcel.Quit()
                Throw New Exception("TUBO: " & ex.Message)
            End Try
            Console.WriteLine(Now.ToString)
            Dim ovinos As Integer = 0, caprinos As Integer = 0
            Dim np_actual As Integer = 0
            Dim pagina As Integer = 0
            Application.DoEvents()
            Dim nTotalanimales As Integer
            nTotalanimales = ArrayEntrada.Count
            ' The sheet count uses the layout of 30 animals on the first page and 50 on each
            ' following page.
            Dim nHojas As Integer = CalculoHojas(nTotalanimales)
            '104 = Páginas del documento
            Dim aLibro As Object = aExcel.Workbooks.open(My.Application.Info.DirectoryPath & "\data\hoja_tipo.fls")
            Dim aHoja As Object = aLibro.Worksheets.Item(1)

            ' The template holds 104 pages; larger farms get the extra 63-row page blocks appended
            ' by HojaNueva before any data is written.
            If nHojas > 104 Then
                HojaNueva(aExcel, aLibro, aHoja, nHojas - 104)
            End If
            Application.DoEvents()

            padre.label1.Text = "Generando listados" & vbCrLf & "(" & i + 1 & " de " & Archivos.Count & ")"
            Dim desde As Integer = 30 - 4
            Dim pasa As Integer = 0
            Dim registros As Integer = 0

            'Escribe datos

            'Mostrar explotación
            Dim explo As String = "ES" & ArrayEntrada(0).ToString.Split(";")(5 + conBusquedas)
            ' The date for the page headers is taken from the first line of the group, column 10 +
            ' conBusquedas.
            Dim _fecha As String = ArrayEntrada(0).ToString.Split(";")(10 + conBusquedas)
            aHoja.Cells(5, "K").Value = explo
            Dim linini As Integer = 26


            Dim linfin As Integer = 55
            ' Staging grid for the first page; only its first 30 rows and 21 columns (A to U)
            ' reach the sheet at A26:U55.
            Dim datosHojas(51, 21) As String
            ' Staging grid for every page after the first, one 63-row block each, addressed from
            ' sheet row 62 onward.
            Dim datosImprimir((nHojas - 1) * 64, 21) As String

            Dim primerInforme As Boolean = True
            For j As Integer = 0 To ArrayOrdenado.Count - 1
                ' Any failure on one animal shows a message box with the running line count and
                ' moves on to the next animal, so a bad line leaves a gap rather than stopping the
                ' farm.
                Try
                    lineasProcesadas += 1
                    Dim tubo As String, cc As String
                    padre.label1.Text = "Generando listados" & vbCrLf & "(" & i + 1 & " de " & Archivos.Count & ")" & vbCrLf & "Línea: " & lineasProcesadas
                    If lineasProcesadas Mod 10 = 0 Then Application.DoEvents()
                    np_actual += 1
                    pasa += 1

                    Dim array As String() = ArrayOrdenado(j).ToString.Split(";")
                    tubo = array(1 + conBusquedas)
                    cc = array(0)


                    If array(6 + conBusquedas) = "O" Then
                        ovinos += 1
                    Else
                        If array(6 + conBusquedas) = "C" Then
                            caprinos += 1
                        End If
                    End If
                    Dim ES_Correcta As String
                    ' A tag starting with 724 is shown as "ES" plus the rest: "724098100123456"
                    ' becomes "ES098100123456". Other tags are shown unchanged.
                    If cc.StartsWith("724") Then
                        ES_Correcta = "ES" & cc.Substring(3)
                    Else
                        ES_Correcta = cc
                    End If
                    Dim CrotalSustituido As String = array(2 + conBusquedas)
                    ' When the substitution column holds "SI" (any case), the tag moves to the
                    ' substituted-tag column and the main tag column is left empty.
                    If array(2 + conBusquedas).ToUpper = "SI" Then
                        ES_Correcta = ""
                        CrotalSustituido = cc
                    Else
                        CrotalSustituido = ""
                    End If
                    ' The first 30 animals, taken while pagina is still 0, fill the first page
                    ' grid row by row.
                    If np_actual <= 30 And pagina = 0 Then
                        datosHojas(registros, 0) = tubo
                        datosHojas(registros, 2) = ES_Correcta.Replace("Ø", "0")
                        datosHojas(registros, 4) = CrotalSustituido.Replace("Ø", "0")
                        If array(6 + conBusquedas) = "O" Then
                            ' Sheep use the breed in column 7 and goats the one in column 8, cut
                            ' to six characters and lowercased, with "O." or "C. " before it.
                            If array(7 + conBusquedas).Length > 5 Then
                                datosHojas(registros, 7) = "O." & array(7 + conBusquedas).Substring(0, 6).ToLower
                            Else
                                datosHojas(registros, 7) = "O." & array(7 + conBusquedas).ToLower
                            End If
                        Else
                            If array(8 + conBusquedas).Length > 5 Then
                                datosHojas(registros, 7) = "C. " & array(8 + conBusquedas).Substring(0, 6).ToLower
                            Else
                                datosHojas(registros, 7) = "C. " & array(8 + conBusquedas).ToLower
                            End If
                        End If
                        datosHojas(registros, 8) = array(14 + conBusquedas)
                        datosHojas(registros, 9) = array(4 + conBusquedas)
                        datosHojas(registros, 11) = array(9 + conBusquedas)

                        ' Goats' two readings are integers divided by 10, so "35" shows as 3.5;
                        ' sheep, or readings that fail to parse, get an empty cell.
                        Try
                            If array(6 + conBusquedas) = "C" Then
                                datosHojas(registros, 12) = Integer.Parse(array(12 + conBusquedas)) / 10
                            Else
                                datosHojas(registros, 12) = Nothing
                            End If
                        Catch ex As Exception
                            datosHojas(registros, 12) = Nothing
                        End Try
                        Try
                            If array(6 + conBusquedas) = "C" Then
                                datosHojas(registros, 13) = Integer.Parse(array(13 + conBusquedas)) / 10
                            Else
                                datosHojas(registros, 13) = Nothing
                            End If
                        Catch ex As Exception
                            datosHojas(registros, 13) = Nothing
                        End Try
                        registros += 1
                        primerInforme = False

                        ' After the 30th animal the first page is closed: pagina becomes 1 and
                        ' np_actual restarts at 0, so the next animal starts an extra page.
                        If np_actual = 30 And pagina = 0 Then
                            pagina += 1
                            np_actual = 0
                            registros = 0
                        End If
                    Else
                        ' np_actual values 1, 51, 101 and so on start a new 50-animal page and
                        ' write its header and footer first.
                        If (np_actual - 1) Mod 50 = 0 Then


                            pagina += 1
                            'Cabecera
                            registros = Fix(np_actual / 50) * 63
                            datosImprimir(registros, 0) = "Explotación"
                            datosImprimir(registros, 2) = explo
                            datosImprimir(registros, 16) = "Pág."
                            datosImprimir(registros, 17) = pagina
                            datosImprimir(registros, 18) = "de"
                            datosImprimir(registros, 19) = nHojas
                            registros += 1
                            datosImprimir(registros, 17) = "Fecha"
                            datosImprimir(registros, 19) = Date.Parse(_fecha).ToString("dd/MM/yy")
                            registros += 3
                            'Cabeceras
                            datosImprimir(registros, 0) = "TUBO"
                            datosImprimir(registros, 2) = "CROTAL"
                            datosImprimir(registros, 4) = "CROTAL SUST"
                            datosImprimir(registros, 7) = "RAZA"
                            datosImprimir(registros, 8) = "APT."
                            datosImprimir(registros, 9) = "SEXO" & vbCrLf & "M/H"
                            datosImprimir(registros, 11) = "FECHA" & vbCrLf & "NAC"
                            datosImprimir(registros, 12) = "TUBERCULOSIS"
                            datosImprimir(registros, 16) = "OBSERVACIONES OTRAS" & vbCrLf & "ENFERMEDADES"
                            registros += 1

                            datosImprimir(registros, 12) = "LECTURA"
                            datosImprimir(registros, 14) = "OTROS" & vbCrLf & "SIG."
                            datosImprimir(registros, 15) = "RESULT."
                            registros += 1

                            datosImprimir(registros, 12) = "1ª"
                            datosImprimir(registros, 13) = "2ª"
                            registros += 1

                            ' The footer starts 51 rows after the first data row (block row 58)
                            ' and ends at block row 62, closing the 63-row block.
                            Dim registros_aux As Integer = registros + 51
                            datosImprimir(registros_aux, 0) = "ENTRADA LABORATORIO"
                            datosImprimir(registros_aux, 3) = "SALIDA LABORATORIO"
                            registros_aux += 1
                            datosImprimir(registros_aux, 0) = "Número"
                            datosImprimir(registros_aux, 2) = "Fecha"
                            datosImprimir(registros_aux, 3) = "Número"
                            datosImprimir(registros_aux, 5) = "Fecha"
                            registros_aux += 2
                            datosImprimir(registros_aux, 15) = "Firma Ganadero/       Nombre"
                            registros_aux += 1
                            datosImprimir(registros_aux, 8) = "Nombre, NIF y Firma del Veterinario Actuante"
                            datosImprimir(registros_aux, 15) = "NIF y Firma del Representante"

                        End If
                        ' On extra pages the breed is not lowercased, and the readings are divided
                        ' by 10 for every species, not only for goats.
                        datosImprimir(registros, 0) = tubo
                        datosImprimir(registros, 2) = ES_Correcta.Replace("Ø", "0")
                        datosImprimir(registros, 4) = CrotalSustituido.Replace("Ø", "0")
                        datosImprimir(registros, 9) = array(4 + conBusquedas)
                        If array(6 + conBusquedas) = "O" Then
                            If array(7 + conBusquedas).Length > 5 Then
                                datosImprimir(registros, 7) = "O." & array(7 + conBusquedas).Substring(0, 6)
                            Else
                                datosImprimir(registros, 7) = "O." & array(7 + conBusquedas)
                            End If
                        Else
                            If array(8 + conBusquedas).Length > 5 Then
                                datosImprimir(registros, 7) = "C. " & array(8 + conBusquedas).Substring(0, 6)
                            Else
                                datosImprimir(registros, 7) = "C. " & array(8 + conBusquedas)
                            End If
                        End If
                        datosImprimir(registros, 8) = array(14 + conBusquedas)
                        datosImprimir(registros, 11) = array(9 + conBusquedas)
                        Try
                            datosImprimir(registros, 12) = Integer.Parse(array(12 + conBusquedas)) / 10
                        Catch ex As Exception
                            datosImprimir(registros, 12) = Nothing
                        End Try
                        Try
                            datosImprimir(registros, 13) = Integer.Parse(array(13 + conBusquedas)) / 10
                        Catch ex As Exception
                            datosImprimir(registros, 13) = Nothing
                        End Try
                        registros += 1
                    End If
                Catch ex As Exception

                    MsgBox(ex.Message & vbCrLf & lineasProcesadas)
                End Try

            Next
            ' The grids are written in bulk through Range.Value rather than cell by cell.
            Dim xHoja As Object = aHoja.Range("A" & 26 & ":U" & 55)
            xHoja.Value = datosHojas
            np_actual = 0
            With aHoja
                .Cells(1, "R").value = 1
                .Cells(1, "T").value = nHojas
                ' The first-page date is set only when the group has one; the extra-page headers
                ' parse it without that check.
                If _fecha <> "" Then .Cells(2, "T").value = Date.Parse(_fecha).ToString("dd/MM/yy")
                .Cells(1, "R").value = 1
                .Cells(1, "T").value = nHojas
            End With
            linini = 70
            linfin = 119
            With aHoja
                ' Extra-page rows begin at sheet row 62, just below the first page.
                xHoja = aHoja.Range("A" & 62 & ":U" & 124 * nHojas)
                xHoja.Value = datosImprimir
                padre.label1.Text = "Preparando Excel para mostrar"
                Application.DoEvents()
                Dim row_number As Integer = .Cells(aHoja.Rows.Count(), "Q").end(-4162).Row
                row_number = 6550
                ' With fewer than 30 animals all extra-page rows 62 to 6550 are deleted. Otherwise
                ' deletion starts after the last used block: with pagina 2 (one extra page, rows
                ' 62 to 124), y = 126 and rows 125 to 6552 are removed.
                If pasa < 30 Then
                    .Rows("62:" & row_number).delete
                Else
                    Dim y As Integer = 63 * pagina
                    .Rows(y - 1 & ":" & row_number + 2).delete
                End If
                ' The farm's sheep and goat totals go in Q19 and Q20 of the first page.
                .Cells(19, "Q").Value = ovinos
                .Cells(20, "Q").Value = caprinos
                .Range("A1:A1").select()
            End With
            Dim sFinal As String = "ES" & ArrayEntrada(0).ToString.Split(";")(5 + conBusquedas) & ".xls"
            Dim sDestinoGlobal As String = rutaDestino & "\" & sFinal
            Dim Chekkka As Integer = 0
            ' The output name is "ES"+farm.xls, with "(1)", "(2)" and so on added until the name
            ' is free.
            While IO.File.Exists(sDestinoGlobal)
                Chekkka += 1
                sFinal = "ES" & ArrayEntrada(0).ToString.Split(";")(5 + conBusquedas) & "(" & Chekkka & ")" & ".xls"
                sDestinoGlobal = rutaDestino & "\" & sFinal
            End While
            aHoja.Protect("SHEET_PASSWORD")
            Try
                ' Format 56 is Excel's .xls (Excel 97-2003) format; if that save fails, the
                ' default format is used with the same path.
                aHoja.SaveAs(sDestinoGlobal, 56)
                Archivos2.Add(sDestinoGlobal)
                aLibro.close(False)
            Catch ex As Exception
                aHoja.SaveAs(sDestinoGlobal)
                Archivos2.Add(sDestinoGlobal)
                aLibro.close(False)
            End Try
            aHoja = Nothing
            aLibro = Nothing

        Next
        ' Excel is quit once, after the last farm's workbook.
        aExcel.Quit()

        Dim cronofin As DateTime
        cronofin = Now
        Dim tiempo As TimeSpan
        tiempo = cronofin - cronoini
        Console.WriteLine("Tiempo transcurrido: " & tiempo.Seconds)
        For i As Integer = 0 To Archivos2.Count - 1
            Process.Start(Archivos2(i))
        Next
        ' The file total reported is the number of farm groups, and the line count includes only
        ' lines that reached the layout loop.
        Return "Proceso finalizado con éxito." & vbCrLf & "Líneas procesadas: " & lineasProcesadas & vbCrLf & "Total archivos : " & Archivos.Count
    End Function
    ''' <summary>
    ''' Appends Hojas extra page blocks below the template's 104 pages by copying the template block
    ''' at rows 692 to 754 and re-setting each row height. The copy goes through the clipboard and
    ''' the workbook's active sheet, so oHoja must be the active sheet.
    ''' </summary>
    Private Sub HojaNueva(ByVal oExcel As Object, ByVal oLibro As Object, ByRef oHoja As Object, ByVal Hojas As Integer)
        Dim oPagina As Object = oHoja
        ' 62 + 103 × 63 = 6551: the template's extra-page blocks end at row 6550, so the first
        ' appended block starts at 6551.
        Dim desde As Integer = 6551
        For i As Integer = 0 To Hojas - 1
            padre.label1.Text = "Preparando páginas" & vbCrLf & "(" & 104 + i & " de " & Hojas + 104 & ")"
            If i Mod 5 = 0 Then Application.DoEvents()
            oPagina.Range("A692:U754").Select()
            oExcel.Selection.Copy()
            oPagina.Range("A" & desde).Select()
            oLibro.ActiveSheet.Paste()

            ' The heights follow the block layout (4 header rows, 3 spacer rows, 50 data rows,
            ' then 6 footer rows) and add up to 63, so desde lands on the next block's first row.
            oPagina.Rows(desde & ":" & desde).RowHeight = 9.75
            desde += 1

            oPagina.Rows(desde & ":" & desde).RowHeight = 10.5
            desde += 1
            oPagina.Rows(desde & ":" & desde).RowHeight = 12
            desde += 1
            oPagina.Rows(desde & ":" & desde).RowHeight = 15
            desde += 1
            oPagina.Rows(desde & ":" & desde + 2).RowHeight = 9
            desde += 3

            oPagina.Rows(desde & ":" & desde + 49).Select()

            oExcel.Selection.RowHeight = 12.75
            desde += 50

            oPagina.Rows(desde & ":" & desde + 1).RowHeight = 15.75
            desde += 2

            oPagina.Rows(desde & ":" & desde).RowHeight = 9

            desde += 1

            oPagina.Rows(desde & ":" & desde).RowHeight = 9.75
            desde += 1

            oPagina.Rows(desde & ":" & desde).RowHeight = 9.75
            desde += 1

            oPagina.Rows(desde & ":" & desde).RowHeight = 7.5
            desde += 1

        Next i
        oPagina = Nothing
    End Sub

    ''' <summary>
    ''' Counts pages as one page for up to 30 animals plus one per started group of 50 beyond that:
    ''' 30 gives 1, 31 gives 2, 80 gives 2, and 81 gives 3.
    ''' </summary>
    Private Function CalculoHojas(ByVal Total As Integer) As Integer
        Dim nPaginas As Integer
        If Total > 30 Then
            nPaginas = ((Total - 30) \ 50) + 1
            If (Total - 30) Mod 50 > 0 Then nPaginas += 1
        Else
            nPaginas = 1
        End If
        Return nPaginas
    End Function
    ''' <summary>
    ''' Splits a semicolon export into per-farm groups in Archivos, reading it as a stream. Any farm
    ''' value that is not exactly 12 characters closes the reader, stores the value and the 1-based
    ''' line in varios, and throws.
    ''' </summary>
    Public Sub SepararExplotaciones(ByVal RutaOrigen As String, ByVal paraSaneamiento As Boolean, ByVal conBusquedas As Integer)

        Dim sStream As New StreamReader(RutaOrigen)
        Dim lineActual As String = ""
        ' Archivos is reset on every call, so each generar run sees only the current file.
        Archivos.Clear()
        padre.label1.Text = "Separando explotaciones" & vbCrLf
        Application.DoEvents()

        Dim c As Integer = 0
        While Not sStream.EndOfStream
            c += 1
            If c Mod 100 = 0 Then
                padre.label1.Text = "Separando explotaciones." & vbCrLf & "Líneas procesadas: " & c
                Application.DoEvents()
            End If
            lineActual = sStream.ReadLine
            ' Blank lines are skipped but still counted, so the reported error line matches the
            ' physical line in the file.
            If lineActual.Trim = "" Then Continue While
            If Not (lineActual.Split(";")(5 + conBusquedas).Length = 12) Then
                sStream.Close()
                varios._Explotacion = lineActual.Split(";")(5 + conBusquedas)
                varios.lineaError = c
                Throw New Exception("Explotación no válida")
            End If


            If Archivos.Count = 0 Then
                Dim ArrayNuevo As New ArrayList
                ' For saneamiento, lines with an empty tube column are dropped, so a farm whose
                ' lines all lack a tube never gets a group.
                If paraSaneamiento Then
                    If Not lineActual.Split(";")(1 + conBusquedas) = "" Then
                        ArrayNuevo.Add(lineActual)
                        Archivos.Add(ArrayNuevo)
                    End If

                Else
                    ArrayNuevo.Add(lineActual)
                    Archivos.Add(ArrayNuevo)
                End If

            Else
                Dim j As Integer
                Dim ArrayEncontrado As ArrayList
                ' Linear search comparing the farm column of each group's first line; if the loop
                ' ends without Exit For, j equals Archivos.Count and a new group is created.
                For j = 0 To Archivos.Count - 1
                    ArrayEncontrado = Archivos(j)
                    If ArrayEncontrado(0).ToString.Split(";")(5 + conBusquedas) = lineActual.Split(";")(5 + conBusquedas) Then Exit For
                Next
                If j = Archivos.Count Then

                    ArrayEncontrado = New ArrayList
                    If paraSaneamiento Then
                        If Not lineActual.Split(";")(1 + conBusquedas) = "" Then
                            ArrayEncontrado.Add(lineActual)
                            Archivos.Add(ArrayEncontrado)
                        End If
                    Else
                        ArrayEncontrado.Add(lineActual)
                        Archivos.Add(ArrayEncontrado)
                    End If
                Else
                    If paraSaneamiento Then
                        If Not lineActual.Split(";")(1 + conBusquedas) = "" Then
                            ArrayEncontrado.Add(lineActual)
                        End If
                    Else
                        ArrayEncontrado.Add(lineActual)
                    End If
                End If
            End If
        End While
    End Sub
    ''' <summary>
    ''' Sorts the list in place by the integer tube column (1 + conBusquedas) and returns the same
    ''' list. The gap starts at half the count and shrinks by one only after a pass with no swaps,
    ''' so it ends after a swap-free pass at gap 1. Lists of 0 or 1 items return at once.
    ''' </summary>
    Public Function OrdenarShell(ByVal arr As ArrayList, ByVal conBusquedas As Integer) As ArrayList
        padre.label1.Text = "Ordenando por tubo" & vbCrLf
        My.Application.DoEvents()
        Dim intervalo As Integer, i As Integer, j As Integer
        Dim a As Integer, b As Integer, aux As String
        Dim k As Integer = 0


        intervalo = arr.Count \ 2

        While intervalo <> 0

            ' Every 100 passes the label toggles between two texts, so a long sort still shows
            ' activity.
            If k = 100 Then
                If padre.label1.Text = "Ordenando por tubo" & vbCrLf & "Por favor, espere" Then
                    padre.label1.Text = "Ordenando por tubo" & vbCrLf
                Else
                    padre.label1.Text = "Ordenando por tubo" & vbCrLf & "Por favor, espere"
                End If
                Application.DoEvents()
                k = 0
            End If
            k += 1

            j = 0
            i = 0
            While (i + intervalo) < arr.Count
                ' Both keys are parsed on every comparison; a non-integer tube throws out of the
                ' sort.
                a = Integer.Parse(arr(i).ToString.Split(";")(1 + conBusquedas))
                b = Integer.Parse(arr(i + intervalo).ToString.Split(";")(1 + conBusquedas))
                If (a > b) Then
                    aux = arr(i)
                    arr(i) = arr(i + intervalo)
                    arr(i + intervalo) = aux
                    j = 1
                End If
                i += 1
            End While
            ' Example [3,1,2] at gap 1: the first pass gives [1,2,3] with swaps, the second pass
            ' has none, so the gap drops to 0 and the loop stops.
            If j <> 1 Then
                intervalo -= 1
            End If
        End While
        Return arr
    End Function
    ''' <summary>
    ''' Sorts ascending in place by the integer in column 1 (no conBusquedas offset). For each i,
    ''' any later smaller item is swapped into position i, so position i ends holding the minimum of
    ''' the rest.
    ''' </summary>
    Public Function OrdenarBurbuja(ByVal a As ArrayList) As ArrayList
        Dim act As Integer, sig As Integer, bandera As Integer
        For i As Integer = 0 To a.Count - 2
            act = Integer.Parse(a(i).ToString.Split(";")(1))
            bandera = 0
            For j As Integer = i To a.Count - 1
                sig = Integer.Parse(a(j).ToString.Split(";")(1))

                If act > sig Then
                    Dim aux As String
                    aux = a(i)
                    a(i) = a(j)
                    a(j) = aux
                    act = sig
                    bandera = 1
                End If
            Next
        Next
        Return a
    End Function
    ''' <summary>
    ''' Rewrites a file with its lines ordered by the integer in column 1, by inserting each line
    ''' into a sorted list t and then overwriting the file.
    ''' </summary>
    Private Sub OrdenarArchivo(ByVal arch As String)
        Dim t As New ArrayList, f As Integer, lineaActual As String
        Dim origen As New StreamReader(arch)
        Dim anterior As Integer, posterior As Integer
        While Not origen.EndOfStream
            lineaActual = origen.ReadLine
            f = Integer.Parse(lineaActual.Split(";")(1))
            If t.Count = 0 Then
                t.Add(lineaActual)
            Else
                If Not t.Count < 1 Then
                    Dim i As Integer
                    For i = 0 To t.Count - 1

                        If i = 0 Then
                            posterior = Integer.Parse(t(i).ToString.Split(";")(1))
                            If f <= posterior Then
                                t.Insert(0, lineaActual)
                                Exit For
                            End If
                        Else
                            anterior = Integer.Parse(t(i - 1).ToString.Split(";")(1))
                            posterior = Integer.Parse(t(i).ToString.Split(";")(1))
                            ' A new line goes just before the first item whose key is at least as
                            ' large as its own, so equal keys end up with later lines ahead of
                            ' earlier ones.
                            If anterior < f And f <= posterior Then
                                t.Insert(i, lineaActual)
                                Exit For
                            End If
                        End If
                    Next
                    ' When the loop ends without Exit For, i equals the old count, which is still
                    ' t.Count, so the line is appended; after an insertion t has grown, so this
                    ' test fails.
                    If i = t.Count Then
                        t.Add(lineaActual)
                    End If
                End If
            End If
        End While
        origen.Close()
        ' The reader is closed before the same path is reopened for writing, with False so the
        ' file is replaced and not appended to.
        Dim destino As New StreamWriter(arch, False)
        For i As Integer = 0 To t.Count - 1
            destino.WriteLine(t(i).ToString)
        Next
        destino.Close()
    End Sub
    ''' <summary>
    ''' In-memory form of the insertion sort above: returns a new list ordered by the integer in
    ''' column 1 and leaves the input list unchanged.
    ''' </summary>
    Private Function OrdenarArchivo(ByVal arch As ArrayList) As ArrayList
        Dim t As New ArrayList, f As Integer, lineaActual As String, anterior As Integer, posterior As Integer

        For n As Integer = 0 To arch.Count - 1
            lineaActual = arch(n)
            f = Integer.Parse(lineaActual.Split(";")(1))
            ' si es el primer elemento
            If t.Count = 0 Then
                t.Add(lineaActual)
            Else
                If Not t.Count < 1 Then
                    Dim i As Integer
                    For i = 0 To t.Count - 1

                        If i = 0 Then
                            posterior = Integer.Parse(t(i).ToString.Split(";")(1))
                            If f <= posterior Then
                                t.Insert(0, lineaActual)
                                Exit For
                            End If
                        Else
                            anterior = Integer.Parse(t(i - 1).ToString.Split(";")(1))
                            posterior = Integer.Parse(t(i).ToString.Split(";")(1))
                            If anterior < f And f <= posterior Then
                                t.Insert(i, lineaActual)
                                Exit For
                            End If
                        End If
                    Next
                    If i = t.Count Then
                        t.Add(lineaActual)
                    End If
                End If
            End If
        Next
        Return t
    End Function

    ''' <summary>
    ''' Returns the index at which key t would be inserted into the already sorted list, using the
    ''' same rule as the insertion sorts: keys [2,5,9] give 1 for t = 5, 0 for t = 1, and 3 for t =
    ''' 10. The outer loop returns during its first pass, and an empty list returns 0.
    ''' </summary>
    Private Function OrdenarArchivo(ByVal arch As ArrayList, ByVal t As Integer) As Integer
        Dim rr As ArrayList = arch
        Dim ff As Integer
        For n As Integer = 0 To arch.Count - 1
            ff = t
            ' si es el primer elemento
            If rr.Count = 0 Then
                Return 0
            Else
                If Not rr.Count < 1 Then
                    Dim i As Integer
                    Dim anterior As Integer
                    Dim posterior As Integer
                    For i = 0 To rr.Count - 1

                        If i = 0 Then
                            posterior = Integer.Parse(rr(i).ToString.Split(";")(1))
                            If ff <= posterior Then
                                Return 0
                            End If
                        Else
                            anterior = Integer.Parse(rr(i - 1).ToString.Split(";")(1))
                            posterior = Integer.Parse(rr(i).ToString.Split(";")(1))
                            If anterior < ff And ff <= posterior Then
                                Return i
                            End If
                        End If
                    Next
                    If i = rr.Count Then
                        Return rr.Count
                    End If
                End If
            End If
        Next
        Return rr.Count
    End Function
    ''' <summary>
    ''' Lists every line whose column 3 is neither empty nor "No" as a loss, writing its tag (column
    ''' 0) and that value into a new workbook in 50-row blocks. The file is saved and opened only
    ''' when at least one loss exists.
    ''' </summary>
    Public Function InformePerdidas(ByVal origen As String) As String
        Dim ls As Integer = 0
        Dim sStream As New StreamReader(origen)
        Dim rutaDestino As String = iniaccess.INIRead(My.Application.Info.DirectoryPath & "\settings.ini", "general", "destino", My.Computer.FileSystem.SpecialDirectories.MyDocuments & "\Miveto\Unitransfer") & "\Saneamiento CLM"
        If Directory.Exists(rutaDestino) = False Then Directory.CreateDirectory(rutaDestino)

        Dim aExcel As Object = CreateObject("Excel.Application")
        Dim aLibro As Object = aExcel.Workbooks.Add
        Dim aHoja As Object = aExcel.Worksheets(1)
        ' A 50-row buffer; only its first two columns land in the A:B range.
        Dim datos(49, 2) As String
        Dim contador As Integer = 0
        Dim Fila As Integer = 2, Hasta As Integer = 51
        Dim lineaactual As String
        Dim vacia As Boolean = True, hayperdidas As Boolean = False
        Dim pcounter As Integer = 0
        While sStream.EndOfStream = False
            ls += 1
            lineaactual = sStream.ReadLine
            If lineaactual.Trim = "" Then Continue While
            If lineaactual.Split(";")(3) <> "No" And lineaactual.Split(";")(3) <> "" Then
                pcounter += 1
                datos(contador, 0) = lineaactual.Split(";")(0)
                datos(contador, 1) = lineaactual.Split(";")(3)
                contador += 1
                vacia = False
                hayperdidas = True
                ' Each full buffer goes under an "EID" header row, and the next block starts 51
                ' rows lower: data at rows 2 to 51, then 53 to 102, and so on.
                If contador = 50 Then
                    contador = 0
                    aHoja.Cells(Fila - 1, "A").Value = "EID"
                    aHoja.cells(Fila - 1, "B").value = "Elemento perdido"
                    Dim xHoja As Object
                    xHoja = aHoja.Range("A" & Fila & ":B" & Hasta)
                    xHoja.Value = datos
                    Fila += 51
                    Hasta += 51
                    Array.Clear(datos, 0, datos.Length)
                    vacia = True
                End If
            End If
        End While
        ' A partly filled last buffer is flushed too. With 120 losses, the last 20 land at rows
        ' 104 to 123 and the rest of that range is left empty by the cleared buffer.
        If vacia = False Then
            aHoja.Cells(Fila - 1, "A").Value = "EID"
            aHoja.cells(Fila - 1, "B").value = "Elemento perdido"
            Dim xHoja As Object
            xHoja = aHoja.Range("A" & Fila & ":B" & Hasta)
            xHoja.Value = datos
        End If
        sStream.Close()
        aHoja.Columns("A").ColumnWidth = 14.86
        aHoja.Columns("B").ColumnWidth = 16.29
        ' The name uses today's date as dd-MM-yyyy, and the (n) suffix keeps existing reports
        ' untouched.
        Dim sFinal As String = "Pérdidas " & Date.Today.ToString("dd-MM-yyyy") & ".xls"
        Dim sDestinoGlobal As String = rutaDestino & "\" & sFinal
        Dim Chekkka As Integer = 0
        While IO.File.Exists(sDestinoGlobal)
            Chekkka += 1
            sFinal = "Pérdidas " & Date.Today.ToString("dd-MM-yyyy") & "(" & Chekkka & ")" & ".xls"
            sDestinoGlobal = rutaDestino & "\" & sFinal
        End While

        If hayperdidas Then
            Try
                aHoja.SaveAs(sDestinoGlobal, 56)
            Catch ex As Exception
                aHoja.SaveAs(sDestinoGlobal)
            End Try
        End If
        ' The workbook is closed without saving and Excel is quit on both paths, including when
        ' there were no losses and nothing was saved.
        aLibro.close(False)
        aExcel.Quit()
        If hayperdidas Then Process.Start(sDestinoGlobal)
        Return "Informe finalizado." & vbCrLf & "Líneas procesadas : " & ls & vbCrLf & "Pérdidas procesadas: " & pcounter
    End Function

    ''' <summary>
    ''' Converts each "[f0|f1|...|f7]" line into a 15-column semicolon record with the tag in column
    ''' 0, sex in 4, farm in 5, species in 6, sheep breed in 7, goat breed in 8 and age band in 9,
    ''' the positions generar reads with conBusquedas = 0. Any unknown species, sex or breed throws
    ''' and no file is written.
    ''' </summary>
    Public Function OficialToSaneamientoLOG(ByVal ruta As String) As String
        ' The output sits beside the executable and is named from the current time in hours,
        ' minutes and seconds, so two calls in the same second use the same path.
        Dim rutaSalida As String = My.Application.Info.DirectoryPath & "\" & Now.ToString("HHmmss") & ".tmp"
        Dim lineas() As String = System.IO.File.ReadAllLines(ruta)
        Dim Array_Salida(lineas.Length - 1) As String
        Dim Linea_aux As String
        For i As Integer = 0 To lineas.Length - 1
            Linea_aux = ""
            ' Brackets are stripped and fields split on "|"; lines with fewer than 8 fields throw
            ' an index error.
            Dim lin() As String = lineas(i).Replace("[", "").Replace("]", "").Split("|")
            ' The first character of the tag field is dropped.
            Linea_aux = lin(1).Substring(1) & ";"
            Linea_aux &= ";;;"
            Linea_aux &= iSexo(lin(2)) & ";"
            Linea_aux &= iExplotacion(lin(6)) & ";"
            Linea_aux &= iEspecie(lin(0)) & ";"
            Linea_aux &= iRazaOvino(lin(4)) & ";"
            Linea_aux &= iRazaCaprino(lin(3)) & ";"
            Linea_aux &= iFnac(lin(7)) & ";"
            Linea_aux &= ";;;;"
            Array_Salida(i) = Linea_aux
        Next
        IO.File.WriteAllLines(rutaSalida, Array_Salida)
        Dim resultado As New IO.FileInfo(rutaSalida)
        ' The temporary file is marked hidden before its path is returned to the caller.
        resultado.Attributes = System.IO.FileAttributes.Hidden
        Return rutaSalida

    End Function
    ''' <summary>
    ''' Uppercases and removes every "ES": "es123456789012" gives "123456789012", the 12-character
    ''' form SepararExplotaciones requires.
    ''' </summary>
    Private Function iExplotacion(ByVal _Explo As String) As String
        Return _Explo.ToUpper.Replace("ES", "")
    End Function

    ''' <summary>
    ''' Takes an 8-character ddMMyyyy birth date and returns an age band: "&lt;1" under 12 counted
    ''' months, "&gt;5" when more than 5 calendar years apart, otherwise "1-5". An empty value
    ''' returns an empty band.
    ''' </summary>
    Private Function iFnac(ByVal _FN As String) As String
        If _FN = "" Then Return ""

        ' The date is rebuilt as dd/MM/yyyy and parsed with the current culture, so it depends on
        ' the machine's date order.
        Dim fnac As Date = Date.Parse(_FN.Substring(0, 2) & "/" & _FN.Substring(2, 2) & "/" & _FN.Substring(4))

        Dim relax As TimeSpan = Now() - fnac
        ' DateDiff counts calendar boundaries crossed, not whole elapsed periods, so an animal
        ' born late in one year counts a year older as soon as the next year begins.
        If DateDiff(DateInterval.Month, fnac, Now) < 12 Then
            Return "<1"
        Else
            If DateDiff(DateInterval.Year, fnac, Now) > 5 Then
                Return ">5"
            Else
                Return "1-5"
            End If
        End If

    End Function
    ''' <summary>
    ''' "1" maps to O (sheep) and "2" to C (goat); an empty value passes through, and anything else
    ''' is stored in varios._Especie before throwing.
    ''' </summary>
    Private Function iEspecie(ByVal _esp As String) As String
        If _esp = "" Then Return ""
        If _esp.ToUpper = "1" Then Return "O"
        If _esp.ToUpper = "2" Then Return "C"
        varios._Especie = _esp
        Throw New Exception("Error en la especie.")
    End Function

    ''' <summary>
    ''' Looks up the sheep breed in data\rzclmo.und, reread on every call, whose lines hold
    ''' code;name. It returns the code whose name matches, ignoring case, or stores the value in
    ''' varios._RazaAntigua and throws.
    ''' </summary>
    Private Function iRazaOvino(ByVal _raza As String) As String
        If _raza = "" Then Return ""
        Dim objReader As New StreamReader(AppDomain.CurrentDomain.BaseDirectory & "data\rzclmo.und")
        Dim razas As New ArrayList
        razas.Clear()
        Do While objReader.EndOfStream = False
            razas.Add(objReader.ReadLine)
        Loop
        objReader.Close()
        For i As Integer = 0 To razas.Count - 1
            Dim temporal() As String = razas(i).ToString.Split(";")
            ' The first matching line wins if a name appears more than once.
            If temporal(1).ToUpper = _raza.ToUpper Then Return temporal(0)
        Next
        varios._RazaAntigua = _raza
        Throw New Exception("No se encuentra la raza ovina " & _raza)
    End Function
    ''' <summary>
    ''' Same lookup as iRazaOvino but for goats, using data\rzclmc.und.
    ''' </summary>
    Private Function iRazaCaprino(ByVal _raza As String) As String
        If _raza = "" Then Return ""
        Dim objReader As New StreamReader(AppDomain.CurrentDomain.BaseDirectory & "data\rzclmc.und")
        Dim razas As New ArrayList
        razas.Clear()
        Do While objReader.EndOfStream = False
            razas.Add(objReader.ReadLine)
        Loop
        objReader.Close()
        For i As Integer = 0 To razas.Count - 1
            Dim temporal() As String = razas(i).ToString.Split(";")
            If temporal(1).ToUpper = _raza.ToUpper Then Return temporal(0)
        Next
        varios._RazaAntigua = _raza
        Throw New Exception("No se encuentra la raza caprina " & _raza)

    End Function

    ''' <summary>
    ''' "01" maps to M and "02" to H; an empty value passes through, and any other value is stored
    ''' in varios._Sexo before throwing.
    ''' </summary>
    Private Function iSexo(ByVal _Sexo As String) As String
        If _Sexo = "" Then Return ""
        If _Sexo.ToUpper = "01" Then Return "M"
        If _Sexo.ToUpper = "02" Then Return "H"
        varios._Sexo = _Sexo
        Throw New Exception("Error en el sexo")
    End Function
End Class

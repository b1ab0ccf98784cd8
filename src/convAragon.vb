' Converts semicolon-separated animal reading exports into the output files used for Aragón:
' bracketed pipe-delimited text, per-holding spreadsheets or text files, sample tube lists,
' present-animal lists and loss lists. Each public method reads a source file line by line and
' maps its fields through the shared helpers Bolo, Especie, Raza or RazaXls, Sexo,
' compruebaExplotacion and CompruebaFechas. It then writes results under a dated or
' counter-suffixed name and opens them with the shell. The constructor must load the breed table
' before any conversion, and CargaMunicipios must run before BuscaMunicipio. Progress appears on
' the owner form's label1 through Application.DoEvents; Boolean-returning methods leave their
' outcome text for getMensaje.
Imports LybraVb
Public Class convAragon
    ''' <summary>
    ''' Whole text of munargn.und, filled by CargaMunicipios; it stays Nothing until that call.
    ''' </summary>
    Private Municipios As String
    ''' <summary>
    ''' One raw line per breed from rzargn.und. Raza returns field 1 and RazaXls returns field 2 of
    ''' the line whose field 0 matches, ignoring case.
    ''' </summary>
    Private ArrayRazas As ArrayList
    ''' <summary>
    ''' Owner form; only its label1 is used, to show progress and results.
    ''' </summary>
    Dim padre As conversiones

#Region "Constructores y destructores"
    ''' <summary>
    ''' The Form is assigned to a conversiones field, so any other form type fails here at runtime.
    ''' Breeds load immediately, so a missing data file makes construction throw.
    ''' </summary>
    Public Sub New(ByRef oMain As Form)
        padre = oMain
        ArrayRazas = New ArrayList
        cargarRazas()
    End Sub
#End Region

    'Carga las razas desde el fichero de datos
    Private Sub cargarRazas()
        ' Resolved against the application base directory, whereas CargaMunicipios uses a path
        ' relative to the current working directory.
        Dim lector As New IO.StreamReader(AppDomain.CurrentDomain.BaseDirectory & "data\rzargn.und")
        Do While Not lector.EndOfStream
            ArrayRazas.Add(lector.ReadLine)
        Loop
        lector.Close()
    End Sub

    ''' <summary>
    ''' Source fields are read by position: 0 code, 1 holding, 2 date, 3 second holding, 4 second
    ''' date, 5 species, 6 breed, 7 sex. An empty source leaves an empty output file and returns
    ''' Nothing, because the success message is only returned when cont &gt; 0.
    ''' </summary>
    Public Function CrearFicheroAragonCebadero(ByVal origen As String) As String
        Dim linea As String()
        Dim cont As Integer = 0

        Dim destino As String
        destino = INIRead(AppDomain.CurrentDomain.BaseDirectory & "\settings.ini", "general", "destino", My.Computer.FileSystem.SpecialDirectories.MyDocuments & "\Miveto\UniTransfer")
        destino &= "\Aragón\Cebadero"
        If Not IO.Directory.Exists(destino) Then IO.Directory.CreateDirectory(destino)

        ' A name that already exists gets a counter: "lote.txt" becomes "lote(1).txt", then
        ' "lote(2).txt".
        Dim fdestino As String = NombreLibre(destino & "\" & IO.Path.GetFileNameWithoutExtension(origen), IO.Path.GetExtension(origen))

        ' The writer creates the output file before any line is read, so every failure path below
        ' must delete it.
        Dim lector As New IO.StreamReader(origen)
        Dim writer As New IO.StreamWriter(fdestino)
        Dim nuevalinea As String

        Try
        Do While Not lector.EndOfStream
            cont += 1
            linea = lector.ReadLine.Split(";")
            Dim TextoSalida(7) As String
            ' The first character is replaced, e.g. "0123" becomes "A123"; an empty field 0 throws
            ' here.
            TextoSalida(0) = "A" & linea(0).Substring(1)
            TextoSalida(1) = "ES" & compruebaExplotacion(linea(1))
            Try
                ' CompruebaFechas takes (birth, reading), so field 2 must not be later than field
                ' 4.
                CompruebaFechas(linea(2), linea(4))
            Catch ex As Exception
                lector.Close()
                writer.Close()
                IO.File.Delete(fdestino)
                Return ex.Message & " (Línea: " & cont & ")"
            End Try

            ' The date is parsed with the current culture and rewritten without separators, e.g.
            ' 05/03/2021 becomes "05032021".
            TextoSalida(2) = Date.Parse(linea(2)).ToString("ddMMyyyy")
            TextoSalida(3) = "ES" & compruebaExplotacion(linea(3))
            TextoSalida(4) = Date.Parse(linea(4)).ToString("ddMMyyyy")
            TextoSalida(5) = Especie(linea(5))
            TextoSalida(6) = Raza(linea(6))
            TextoSalida(7) = Sexo(linea(7))

            ' The eight fields are joined by "|" inside brackets with no leading separator, e.g.
            ' "[A123|ES…|05032021|…|01]", unlike CrearFicheroAragon's "[|…|]".
            nuevalinea = "["
            For i As Integer = 0 To 6
                nuevalinea &= TextoSalida(i) & "|"
            Next
            nuevalinea = nuevalinea & TextoSalida(7) & "]"
            writer.WriteLine(nuevalinea)
            ' The label is refreshed every 100 lines, and DoEvents lets the form repaint during
            ' long files.
            If cont Mod 100 = 0 Then
                padre.label1.Text = "Procesadas: " & cont & " líneas"
                Application.DoEvents()
            End If

        Loop
        Catch
            lector.Close()
            writer.Close()
            IO.File.Delete(fdestino)
            Throw
        End Try
        lector.Close()
        writer.Close()
        If cont > 0 Then
            ' Opens the finished file with its associated program.
            Process.Start(fdestino)
            Return "El proceso ha finalizado con éxito." + vbNewLine + "Se han procesado " & cont & " líneas."
        End If
    End Function

    ''' <summary>
    ''' Source fields: 0 code, 1 crotal, 2 reading date, 3 number, 4 holding, 5 species, 6 breed, 7
    ''' and 8 mother parts, 9 birth date, 10 sex. The second-to-last field flags new animals. The
    ''' converted file is only temporary: Explotaciones splits it per holding and it is then
    ''' deleted.
    ''' </summary>
    Public Function CrearFicheroAragon(ByVal Ruta As String, Optional ByVal SoloNuevos As Boolean = False) As String
        Dim linea As String()
        Dim cont As Integer = 0

        ' Every "log " is removed, so "C:\x\a log log.txt" becomes "C:\x\a log.txt".
        If Ruta.ToUpper.Contains("LOG LOG") Then Ruta = Ruta.Replace("log ", "")

        Dim lector As New IO.StreamReader(Ruta)
        'ACTUALIZACIÓN PARA IDENTIFICAR ANIMALES NUEVOS DIFERENTES
        Dim ruta_destino As String
        ' The suffix goes before the last dot, e.g. "C:\d\lote.txt" becomes
        ' "C:\d\lote_Aragón.txt". A path with no dot gives index -1 and Insert throws.
        If SoloNuevos = True Then
            ruta_destino = Ruta.Insert(Ruta.LastIndexOf("."), "_Aragón_Nuevos")
        Else
            ruta_destino = Ruta.Insert(Ruta.LastIndexOf("."), "_Aragón")
        End If
        Dim writer As New IO.StreamWriter(ruta_destino)
        Dim salida As String

        Do While Not lector.EndOfStream
            cont += 1
            linea = lector.ReadLine.Split(";")
            ' With SoloNuevos, only lines whose second-to-last field is "SI" in any case are
            ' converted. The others are skipped but still counted in cont.
            If SoloNuevos = True AndAlso linea(linea.Length - 2).ToUpper <> "SI" Then
            Else

                linea(0) = "A" & linea(0).Substring(1)
                ' For a blank crotal the code supplies it. "A0040000724012345678901" has
                ' "724012345678901" from position 8, so the crotal becomes "ES012345678901", the
                ' part from position 11. Codes shorter than 8 characters throw.
                If linea(1) = "" And linea(0).Substring(8).StartsWith("724") Then linea(1) = "ES" & linea(0).Substring(11)

                Try
                    ' Field 9 is the birth date and field 2 the reading date. On rejection the raw
                    ' values are kept in _FechaIde and _FechaNac before returning.
                    CompruebaFechas(linea(9), linea(2))
                Catch ex As Exception
                    lector.Close()
                    writer.Close()
                    IO.File.Delete(ruta_destino)
                    'REGISTRO DATA
                    _FechaIde = linea(2)
                    _FechaNac = linea(9)
                    Return ex.Message & " (Línea: " & cont & ")"
                End Try
                ' Only the slashes are removed; the text is not reparsed, so "05/03/2021" becomes
                ' "05032021" but other source formats pass through as they are.
                linea(2) = linea(2).Replace("/", "") 'fecha de lectura

                Try
                    ' A value such as "7" becomes "07" and "123" stays "123". A blank or
                    ' non-numeric field makes CInt fail.
                    linea(3) = CInt(linea(3)).ToString("00") 'Nº Hierro
                Catch
                    lector.Close()
                    writer.Close()
                    IO.File.Delete(ruta_destino)
                    Return "El usuario no puede estar en blanco." + vbCr + " (Línea: " & cont & ")"
                End Try

                Try
                    ' The holding must be exactly 12 digits; on failure the raw value is kept in
                    ' _Explotacion.
                    linea(4) = "ES" & compruebaExplotacion(linea(4))   'Explotación
                Catch ex As Exception
                    lector.Close()
                    writer.Close()
                    _Explotacion = linea(4)
                    IO.File.Delete(ruta_destino)
                    Return ex.Message & vbNewLine & "(Línea: " & cont & ")"
                End Try

                Try
                    linea(5) = Especie(linea(5))   'Especie
                Catch ex As Exception
                    lector.Close()
                    writer.Close()
                    _Especie = linea(5)
                    IO.File.Delete(ruta_destino)
                    Return ex.Message & " (Línea: " & cont & ")"
                End Try

                Try
                    linea(6) = Raza(linea(6))
                Catch ex As Exception
                    _RazaAntigua = linea(6)
                    lector.Close()
                    writer.Close()
                    IO.File.Delete(ruta_destino)
                    Return ex.Message & " (Línea: " & cont & ")"
                End Try

                'Introducimos el número de la madre.
                Try
                If linea(8).Trim <> "" Then
                    ' The mother number is field 7 followed by field 8 padded to four digits, e.g.
                    ' "X" and "37" give "X0037". A non-numeric field 8 deletes the output and
                    ' rethrows.
                    linea(7) = linea(7) & CInt(linea(8)).ToString("0000")
                End If
                Catch
                    lector.Close()
                    writer.Close()
                    IO.File.Delete(ruta_destino)
                    Throw
                End Try

                ' Field 8 has been consumed above, so it is reused for the birth month and year,
                ' e.g. 14/06/2020 gives "0620". This must run before field 9 is overwritten with
                ' the sex code.
                linea(8) = FechaDeNacimiento(linea(9))

                Try
                    linea(9) = Sexo(linea(10))
                Catch ex As Exception
                    lector.Close()
                    writer.Close()
                    IO.File.Delete(ruta_destino)
                    Return ex.Message & vbNewLine & " (Línea: " & cont & ")"
                End Try

                ' The line starts with "[|" and ends with "|]", holding ten fields. Split on "|",
                ' the bracket is item 0, so Explotaciones finds the holding, field 4 here, at
                ' index 5.
                salida = "[|"
                For i As Integer = 0 To 9
                    salida = salida & linea(i) & "|"
                Next
                salida = salida & "]"
                writer.WriteLine(salida)
                If cont Mod 100 = 0 Then
                    padre.label1.Text = "Procesadas: " & cont & " líneas"
                    Application.DoEvents()
                End If
            End If
        Loop
        lector.Close()
        writer.Close()

        If SoloNuevos Then
            ' Both modes hand the temporary file to Explotaciones, which appends its lines to
            ' per-holding files. The temporary file is deleted after espera(1).
            Explotaciones(ruta_destino)
        Else
            Explotaciones(ruta_destino)
        End If
        espera(1)
        IO.File.Delete(ruta_destino)

        ' The message picks singular or plural. cont also counts lines skipped by SoloNuevos, and
        ' an empty source returns Nothing.
        If cont > 1 Then
            Return "El proceso ha finalizado con éxito." + vbNewLine + "Se han procesado " & cont & " líneas."
        ElseIf cont = 1 Then
            Return "El proceso ha finalizado con éxito." + vbNewLine + "Se ha procesado " & cont & " línea."
        End If
    End Function

    ''' <summary>
    ''' Outcome text of the Boolean-returning methods, read by the caller through getMensaje after
    ''' each call.
    ''' </summary>
    Private mensaje As String
    ''' <summary>
    ''' Only lines with a non-empty field 8 become rows. Column A holds field 7 plus field 8 padded
    ''' to four digits, B the crotal (rebuilt from the code when blank), C the code normalised by
    ''' Bolo, and D the first letter of field 10, e.g. "HEMBRA" gives "H".
    ''' </summary>
    Public Function TubosXLS(ByVal ruta As String) As Boolean
        Dim xl As Object = Nothing
        Try
            xl = CreateObject("Excel.Application") 'Objeto Excel
            Dim libro = xl.WorkBooks.Add() 'Objeto libro del nuevo archivo
            Dim hoja = libro.WorkSheets(1) 'Objeto hoja del nuevo archivo
            Dim contador As Integer = 0
            Dim texto As String() = IO.File.ReadAllLines(ruta)

            Dim linea As String()
            ' Upper bounds are inclusive, so matriz has one row per source line plus the header,
            ' and it can hold every line even when all of them qualify.
            Dim matriz(texto.Length, 3) As String
            matriz(0, 0) = "Nº Orden/Tubo" : matriz(0, 1) = "Crotal" : matriz(0, 2) = "Microchip" : matriz(0, 3) = "MACHO / HEMBRA (M => MACHO, H: HEMBRA)"

            For Each t In texto
                linea = t.Split(";")
                If linea(8) <> "" Then
                    contador += 1
                    matriz(contador, 0) = linea(7) & Integer.Parse(linea(8)).ToString("0000")
                    If linea(1) = "" And linea(0).Substring(8).StartsWith("724") Then linea(1) = "ES" & linea(0).Substring(11)
                    matriz(contador, 1) = linea(1)
                    matriz(contador, 2) = Bolo(linea(0))
                    Try
                        ' A blank or missing sex field throws inside Substring or the index, and
                        ' the catch leaves column D empty.
                        matriz(contador, 3) = linea(10).Substring(0, 1)
                    Catch ex As Exception
                        matriz(contador, 3) = ""
                    End Try
                End If
            Next

            'Rellenar Hoja Excel
            Dim rango = hoja.Range("A1:D" & contador + 1)
            rango.value = matriz

            hoja.Columns("A:D").EntireColumn.AutoFit()

            ' The output folder sits beside the source file; a path without a backslash makes
            ' Substring throw.
            Dim directorio As String = (ruta.Substring(0, ruta.LastIndexOf("\"))) & "\Aragón\Saneamiento"

            If Not IO.Directory.Exists(directorio) Then IO.Directory.CreateDirectory(directorio)
            directorio = directorio & "\"

            ' The name comes from today's date, with "(1)", "(2)" and so on added while a file of
            ' that name exists, e.g. 05-03-2021(1).xls.
            Dim archivo As String = directorio & Now.ToString("dd-MM-yyyy") & ".xls"

            Dim contador2 As Integer = 1

            Do While IO.File.Exists(archivo)
                archivo = directorio & Now.ToString("dd-MM-yyyy") & "(" & contador2 & ").xls"
                contador2 += 1
            Loop
            Try
                ' The sheet is first saved with format 56; if that call fails, it is saved again
                ' with the default format.
                hoja.SaveAs(archivo, 56)
                libro.close(False)
                xl.Quit()
            Catch ex As Exception
                hoja.SaveAs(archivo)
                libro.close(False)
                xl.Quit()
            End Try

            ' The reported count is the upper bound of matriz, which equals the number of source
            ' lines rather than contador.
            mensaje = "El proceso ha finalizado con éxito." + vbNewLine + "Líneas procesadas: " & matriz.GetUpperBound(0)
            Process.Start(archivo)

            Return True

        Catch ex As Exception
            ' Alerts are turned off before quitting so the unsaved workbook cannot raise a prompt,
            ' and errors while quitting are ignored.
            If xl IsNot Nothing Then
                Try
                    xl.DisplayAlerts = False
                    xl.Quit()
                Catch
                End Try
            End If
            ' The fallback to plain text is chosen only when the message contains this text. Any
            ' other error is stored in mensaje and False is returned.
            If ex.Message.ToUpper.Contains("NO SE PUEDE CREAR EL COMPONENTE ACTIVEX") Then
                Return TubosXLS_SinExcel(ruta)
            Else
                mensaje = ex.Message
                Return False
            End If
        End Try

        Return TubosXLS_SinExcel(ruta)
    End Function

    ''' <summary>
    ''' Selects the same rows and columns as TubosXLS but writes tab-separated lines into a file
    ''' with an .xls name. It returns False only when the created file cannot be opened.
    ''' </summary>
    Public Function TubosXLS_SinExcel(ByVal ruta As String) As Boolean
        Dim contador As Integer = 0

        Dim texto As String() = IO.File.ReadAllLines(ruta)
        ' Entries beyond contador stay Nothing and are written as empty lines at the end of the
        ' file.
        Dim matriz(texto.Length) As String
        matriz(0) = "N Orden/Tubo" : matriz(0) &= vbTab & "Crotal" : matriz(0) &= vbTab & "Microchip" : matriz(0) &= vbTab & "MACHO / HEMBRA (M => MACHO, H: HEMBRA)"

        Dim linea As String()
        For Each t In texto
            linea = t.Split(";")
            If linea(8) <> "" Then
                contador += 1
                matriz(contador) = linea(7) & Integer.Parse(linea(8)).ToString("0000")
                If linea(1) = "" And linea(0).Substring(8).StartsWith("724") Then linea(1) = "ES" & linea(0).Substring(11)
                matriz(contador) &= vbTab & linea(1)
                matriz(contador) &= vbTab & Bolo(linea(0))
                Try
                    matriz(contador) &= vbTab & linea(10).Substring(0, 1)
                Catch ex As Exception
                    matriz(contador) &= vbTab
                End Try
            End If
        Next

        Dim directorio As String = (ruta.Substring(0, ruta.LastIndexOf("\"))) & "\Aragón\Saneamiento"
        If Not IO.Directory.Exists(directorio) Then IO.Directory.CreateDirectory(directorio)
        directorio = directorio & "\"

        Dim archivo As String = directorio & Now.ToString("dd-MM-yyyy") & ".xls"

        Dim contador2 As Integer = 1

        Do While IO.File.Exists(archivo)
            archivo = directorio & Now.ToString("dd-MM-yyyy") & "(" & contador2 & ").xls"
            contador2 += 1
        Loop

        IO.File.WriteAllLines(archivo, matriz)
        ' Unlike TubosXLS, this count is contador, the number of rows that had a tube number.
        mensaje = "El proceso ha finalizado con éxito." + vbNewLine + "Líneas procesadas: " & contador
        Try
            Process.Start(archivo)
        Catch ex As Exception
            mensaje = "El archivo ha sido creado pero no puede abrirse"
            Return False
        End Try

        Return True
    End Function

    ''' <summary>
    ''' Distributes the lines of a pipe-formatted file into one text file per holding in a dated
    ''' folder beside the source. Each holding's lines are appended, so lines of the same holding
    ''' within one run end up together.
    ''' </summary>
    Private Sub Explotaciones(ByVal origen As String)
        Dim carpeta As String = origen.Substring(0, origen.LastIndexOf("\")) & "\Aragón\Identificación\" & Today.ToString("dd_MM_yyyy")
        If Not IO.Directory.Exists(carpeta) Then IO.Directory.CreateDirectory(carpeta)
        carpeta &= "\"
        ' This listing is taken once, before writing. Files created during this run are not in it,
        ' so later lines of a holding append to the file chosen for its first line.
        Dim ficheros() As String = IO.Directory.GetFiles(carpeta)
        Dim arraydefiles As New ArrayList


        'Obtenemos las explotaciones del fichero
        Dim lector As New IO.StreamReader(origen)
        Do While Not lector.EndOfStream
            Dim linea As String = lector.ReadLine
            Dim explotacion As String = linea.Split("|")(5)
            Dim archivo As String = carpeta & explotacion & ".txt"
            Dim repetido As Boolean = False
            Dim i As Integer = 0
            ' On a clash the name becomes "holding(i+1).txt" and i is set to -1, so Next restarts
            ' the scan at 0. With existing ES1.txt and ES1(1).txt, the name goes to ES1(1).txt and
            ' then to ES1(2).txt.
            For i = 0 To ficheros.Length - 1
                If archivo.ToUpper = ficheros(i).ToUpper Then
                    archivo = carpeta & explotacion & "(" & i + 1 & ").txt"
                    i = -1
                End If
            Next

            Dim writer As New IO.StreamWriter(archivo, True)
            writer.WriteLine(linea)
            writer.Close()
        Loop
        lector.Close()
        Process.Start(carpeta)
    End Sub

    ''' <summary>
    ''' A blank birth date is rejected, and so is a reading date earlier than the birth date; equal
    ''' dates pass. An unparsable or blank date throws from Date.Parse, and callers report that
    ''' message with the line number.
    ''' </summary>
    Private Sub CompruebaFechas(ByVal FNac As String, ByVal FLec As String)
        If FNac.Trim = "" Then Throw New Exception("La fecha de nacimiento no puede estar en blanco.")
        If Date.Parse(FNac) > Date.Parse(FLec) Then Throw New Exception("ERROR: La fecha de lectura no puede ser anterior a la de nacimiento")
    End Sub

    ''' <summary>
    ''' A linear scan over the breed lines: for a line "NAME;C1;C2", Raza("name") returns "C1". An
    ''' unknown breed is stored in _RazaAntigua before throwing.
    ''' </summary>
    Private Function Raza(ByVal _raza As String) As String
        For i As Integer = 0 To ArrayRazas.Count - 1
            Dim separador As String() = ArrayRazas.Item(i).ToString.Split(";")

            If separador(0).ToUpper = _raza.ToUpper Then
                Return separador(1)
            End If
        Next
        _RazaAntigua = _raza
        Throw New Exception("ERROR. No se encuentra la raza (" & _raza & ")")
    End Function

    Private Function FechaDeNacimiento(ByVal _fecha As String) As String
        ' Parsed with the current culture, e.g. 14/06/2020 gives "0620".
        Return Date.Parse(_fecha).ToString("MMyy")
    End Function

    ''' <summary>
    ''' Matching ignores case. Any other value, blank included, is stored in _Sexo before throwing.
    ''' </summary>
    Private Function Sexo(ByVal SexoActual As String) As String
        If SexoActual.ToUpper = "HEMBRA" Then
            Return "02"
        ElseIf SexoActual.ToUpper = "MACHO" Then
            Return "01"
        Else
            _Sexo = SexoActual
            Throw New Exception("No se reconoce el sexo.")
        End If
    End Function

    ''' <summary>
    ''' Matching ignores case, and an unrecognised species is stored in _Especie before throwing.
    ''' </summary>
    Private Function Especie(ByVal Espec As String) As String
        If Espec.ToUpper = "OVINO" Then
            Return "02"
        ElseIf Espec.ToUpper = "CAPRINO" Then
            Return "04"
        Else
            _Especie = Espec
            Throw New Exception("Error en la especie")
        End If
    End Function

    Public Sub CargaMunicipios()
        ' Relative path, resolved against the current working directory.
        Dim lector As New IO.StreamReader("data/munargn.und")
        Dim mun As String = lector.ReadToEnd
        lector.Close()
        Municipios = mun
    End Sub

    ''' <summary>
    ''' Returns the value unchanged only when it is exactly 12 characters long and every character
    ''' is a digit. Spaces or "ES" prefixes fail, and the error shows the value with "ES" prepended.
    ''' </summary>
    Public Function compruebaExplotacion(ByVal numEx As String) As String


        Dim numeric As Boolean = True

        For i As Integer = 0 To numEx.ToCharArray.Length - 1 And numeric
            If Not Char.IsDigit(numEx.ToCharArray()(i)) Then numeric = False
        Next

        If numEx.Length = 12 And numeric = True Then
            Return numEx
        Else
            Throw New Exception("Error en el número de explotación(ES" & numEx & ").")

        End If
    End Function

    Public miExcepcion As Boolean

    ''' <summary>
    ''' A plain substring search over the whole data text, so a fragment of a number also matches.
    ''' Municipios must be loaded by CargaMunicipios first.
    ''' </summary>
    Public Function BuscaMunicipio(ByVal numEx As String) As Boolean
        If Municipios.Contains(numEx) Then
            Return True
        Else
            Return False
        End If
    End Function

    'UNIFICA SALIDA ARAGÓN Y CREA XLS
    Public Function CrearFicheroAragonXls(ByVal Ruta As String) As String
        Dim linea As String()
        Dim cont As Integer = 0
        Dim lector As New IO.StreamReader(Ruta)
        Dim carpetadestino As String = INIRead(My.Application.Info.DirectoryPath & "\settings.ini", "GENERAL", "Destino", My.Computer.FileSystem.SpecialDirectories.MyDocuments & "\Miveto\Unitransfer")
        Dim array As New ArrayList
        Try
        While Not lector.EndOfStream
            cont += 1
            ' The label is refreshed on nine of every ten lines, skipping only multiples of 10.
            If cont Mod 10 <> 0 Then
                padre.label1.Text = "Líneas procesadas: " & cont
                Application.DoEvents()
            End If

            linea = lector.ReadLine.Split(";")

            Dim num_explotacion As String = compruebaExplotacion(linea(4))
            Dim codBolo As String = "A" & linea(0).Substring(1)

            Dim registro
            Dim num_crotal As String
            If linea(1) = "" And linea(0).Substring(8).StartsWith("724") Then
                num_crotal = "ES" & linea(0).Substring(11)
            Else
                num_crotal = linea(1)
            End If

            Dim fec_nacimiento As String = linea(9)
            Dim fec_ide As String = linea(2)
            Dim _raza As String = RazaXls(linea(6))
            Dim especie As String = linea(5)
            Dim sexo As String = linea(10)

            ' Record order is code, crotal, birth date, ID date, sex, species, breed, matching
            ' sheet headers A to G. Dates, sex and species stay as in the source.
            registro = codBolo & ";" & num_crotal & ";" & fec_nacimiento & ";" & fec_ide & ";" & sexo & ";" & especie & ";" & _raza

            ' array holds one ArrayList per holding: item 0 is the holding number and the rest are
            ' its records. Holdings keep the order of first appearance.
            If array.Count = 0 Then
                Dim Licopia As New ArrayList
                Licopia.Add(num_explotacion)
                Licopia.Add(registro)
                array.Add(Licopia)
            Else
                Dim repetido As Boolean = False
                For i As Integer = 0 To array.Count - 1 Step 1
                    Dim miarray As ArrayList = CType(array.Item(i), ArrayList)
                    If miarray.Item(0) = num_explotacion Then
                        miarray.Add(registro)
                        repetido = True
                    End If
                Next
                If repetido = False Then
                    Dim Licopia As New ArrayList
                    Licopia.Add(num_explotacion)
                    Licopia.Add(registro)
                    array.Add(Licopia)
                End If
            End If
        End While
        Catch
            lector.Close()
            Throw
        End Try
        lector.Close()

        ' Builds the configured destination plus "Aragón\Identificación\dd_MM_yyyy", adding a
        ' separator only when the setting lacks a trailing backslash.
        If carpetadestino.EndsWith("\") Then
            carpetadestino = carpetadestino & "Aragón\Identificación\" & Today.ToString("dd_MM_yyyy")
        Else
            carpetadestino = carpetadestino & "\Aragón\Identificación\" & Today.ToString("dd_MM_yyyy")
        End If

        If Not (IO.Directory.Exists(carpetadestino)) Then IO.Directory.CreateDirectory(carpetadestino)
        Dim excel = CreateObject("Excel.Application") 'Objeto Excel

        For j As Integer = 0 To array.Count - 1
            Dim miarray As ArrayList = CType(array.Item(j), ArrayList)
            padre.label1.Text = "Preparando fichero " & j + 1 & " de " & array.Count

            ' Only columns 0–6 are filled; the eighth column, under "Baja/Muerte", stays empty,
            ' and the range below covers A to G only.
            Dim valores(miarray.Count - 1, 7) As String

            For i As Integer = 1 To miarray.Count - 1
                Dim valor As String() = miarray.Item(i).ToString.Split(";")

                Dim k As Integer = 0
                Do
                    valores(i - 1, k) = valor(k)
                    k += 1
                Loop While k <= 6
                ' Cycles the suffix through "", ".", "..", "..." and back, one step per record, as
                ' a busy indicator.
                If padre.label1.Text = "Preparando fichero " & j + 1 & " de " & array.Count Then
                    padre.label1.Text = "Preparando fichero " & j + 1 & " de " & array.Count & vbNewLine & "."
                ElseIf padre.label1.Text = "Preparando fichero " & j + 1 & " de " & array.Count & vbNewLine & "." Then
                    padre.label1.Text = "Preparando fichero " & j + 1 & " de " & array.Count & vbNewLine & ".."
                ElseIf padre.label1.Text = "Preparando fichero " & j + 1 & " de " & array.Count & vbNewLine & ".." Then
                    padre.label1.Text = "Preparando fichero " & j + 1 & " de " & array.Count & vbNewLine & "..."
                ElseIf padre.label1.Text = "Preparando fichero " & j + 1 & " de " & array.Count & vbNewLine & "..." Then
                    padre.label1.Text = "Preparando fichero " & j + 1 & " de " & array.Count & vbNewLine & ""
                End If
                Application.DoEvents()
            Next


            Dim libros As Object = excel.Workbooks ' Workbooks
            Dim libro As Object = libros.Add ' Workbook
            Dim hojas As Object = libro.Worksheets(1) ' Worksheet
            ' Row 1 holds the holding as "ES" plus its number, row 2 holds the headers, and data
            ' starts at row 3.
            hojas.Cells(1, "A") = "Explotación"
            Dim nombrearchivo As String = CType(miarray(0), String)
            hojas.Cells(1, "B") = "ES" & nombrearchivo
            hojas.Cells(2, "A") = "Bolo"
            hojas.Cells(2, "B") = "Crotal"
            hojas.Cells(2, "C") = "Fecha Nacimiento"
            hojas.Cells(2, "D") = "Fecha ID"
            hojas.Cells(2, "E") = "Sexo"
            hojas.Cells(2, "F") = "Especie"
            hojas.Cells(2, "G") = "Raza"
            hojas.Cells(2, "H") = "Baja/Muerte"

            Dim rango As Object = hojas.Range("A" & 3 & ":G" & miarray.Count + 2) ' va desde celda A3 hasta la columna G
            rango.Value = valores 'coloca los valores en el rango de celdas
            hojas.Columns("A:H").EntireColumn.AutoFit() 'Autoajusta el ancho de las celdas

            ' The name is "ES" plus the holding, with "(1)", "(2)" and so on added while a file of
            ' that name exists.
            Dim archivo As String = carpetadestino & "\ES" & nombrearchivo & ".xlsx"
            Dim i_archivo As Integer = 0
            Do While IO.File.Exists(archivo)
                i_archivo += 1
                archivo = carpetadestino & "\ES" & nombrearchivo & "(" & i_archivo & ").xlsx"
            Loop
            libro.saveas(archivo)

            libro.Close()
        Next
        Process.Start(carpetadestino)
        ' The same Excel instance serves every holding and quits only after all workbooks are
        ' saved and closed.
        excel.Quit()
        Return "El proceso ha finalizado con éxito." & vbNewLine & "Se han procesado " & cont & " líneas."
    End Function

    ''' <summary>
    ''' Same lookup as Raza, but it returns the third column of the breed line.
    ''' </summary>
    Private Function RazaXls(ByVal _raza As String) As String
        For i As Integer = 0 To ArrayRazas.Count - 1
            Dim separador As String() = ArrayRazas.Item(i).ToString.Split(";")

            If separador(0).ToUpper = _raza.ToUpper Then
                Return separador(2)
            End If
        Next
        _RazaAntigua = _raza
        Throw New Exception("ERROR. No se encuentra la raza (" & _raza & ")")

    End Function

    'PARA SACAR EL FICHERO DESDE ANIMALES PRESENTES
    Public Sub AnimalesPresentes(ByVal origen As String)

        'Eliminar duplicados
        Dim archivo_limpio As String = QuitaDuplicados(origen)

        ' AnimalesPresentes groups the deduplicated file's lines by field 3 and writes each group
        ' as "code date time" lines to its own text file in a dated "Presentes" folder under the
        ' configured destination.
        Dim carpeta As String = INIRead(My.Application.Info.DirectoryPath & "\settings.ini", "general", "destino", My.Computer.FileSystem.SpecialDirectories.MyDocuments & "\Miveto\Unitransfer\")
        carpeta = (carpeta & "\Aragón\Presentes\" & Today.ToString("dd_MM_yyyy") & "\")

        ' A failure to create the folder is only shown on the label, and processing continues.
        If Not IO.Directory.Exists(carpeta) Then
            Try
                IO.Directory.CreateDirectory(carpeta)
            Catch ex As Exception
                padre.label1.Text = "No hay permisos para crear la carpeta"
            End Try
        End If

        Dim fecha As String = ""
        Dim hora As String = ""
        Dim fecha_anterior As String = ""
        Dim hora_anterior As String = ""
        Dim finales As New ArrayList
        Dim Explotacion As ArrayList
        Dim cont As Integer = 0
        Dim texto() As String = IO.File.ReadAllLines(archivo_limpio)
        ' Lines are walked from last to first, so groups are created, and lines added, in reverse
        ' file order. A line with an empty field 3 joins the group of the previous line walked;
        ' only the first one walked opens a group itself.
        For i As Integer = texto.Length - 1 To 0 Step -1
            cont += 1
            Dim linea As String = texto(i)
            Dim valores As String() = linea.Split(";")
            If cont = 1 Or valores(3) <> "" Then
                Dim fecha_comprobacion As String = valores(3) 'fecha_de_id
                Dim existe As Boolean = False
                Dim pos As Integer
                For pos = 0 To finales.Count - 1 Step 1
                    Explotacion = CType(finales.Item(pos), ArrayList)
                    If Explotacion.Item(0) = fecha_comprobacion Then
                        existe = True
                        Exit For
                    End If
                Next
                If existe = False Then
                    Explotacion = New ArrayList
                    Explotacion.Add(valores(3))
                    finales.Add(Explotacion)
                End If
            End If
            If cont Mod 10 = 0 Then
                padre.label1.Text = "Líneas procesadas: " & cont & vbNewLine & "Explotaciones: " & finales.Count
                Application.DoEvents()
            End If
            Explotacion.Add(linea)
        Next

        For i As Integer = 0 To finales.Count - 1
            Dim Marray As ArrayList = CType(finales.Item(i), ArrayList)
            Dim NFecha As String = CType(Marray.Item(0), String)
            ' A group keyed by an empty value is named after the current time, e.g. "143205.txt".
            If NFecha = "" Then NFecha = Now.ToString("HHmmss")
            Dim _archivo As String = carpeta & NFecha & ".txt"
            Dim x As Integer = 0
            Do While IO.File.Exists(_archivo)
                x += 1
                _archivo = carpeta & NFecha & "(" & x & ").txt"
            Loop
            Dim writer As New IO.StreamWriter(_archivo)

            For j As Integer = 1 To Marray.Count - 1
                Dim linea As String() = Marray.Item(j).ToString.Split(";")
                If linea(0) <> "" Then

                    Try
                        'Recuperamos la fecha de identificación
                        fecha = Date.Parse(linea(1)).ToString("ddMMyy")
                    Catch
                        ' An unparsable date reuses the last good one. That value carries across
                        ' groups, and before any success it is empty; the time below works the
                        ' same way.
                        fecha = fecha_anterior
                    End Try

                    Try
                        'Recuperamos la hora de identificación
                        hora = Date.Parse(linea(2)).ToString("HHmmss")
                    Catch
                        hora = hora_anterior
                    End Try

                    ' Produces lines such as "A0040000724012345678901 050321 143000", with the
                    ' code normalised by Bolo.
                    writer.WriteLine(Bolo(linea(0)) & " " & fecha & " " & hora)
                    fecha_anterior = fecha
                    hora_anterior = hora
                End If
            Next
            writer.Close()
        Next
        padre.label1.Text = "Proceso finalizado con éxito." & vbNewLine & "Líneas procesadas: " & cont & vbNewLine & "Explotaciones: " & finales.Count
        Process.Start(carpeta)
    End Sub

    ''' <summary>
    ''' A 23-character code gets "A" as its first character. A 15-character code is prefixed to 23
    ''' characters, e.g. "724012345678901" gives "A0040000724012345678901", while other 15-character
    ''' codes get "A0000000". Any other length is returned unchanged.
    ''' </summary>
    Private Function Bolo(ByVal _bolo As String) As String
        If _bolo.Length = 23 Then
            Return "A" & _bolo.Substring(1)
        ElseIf _bolo.Length = 15 Then
            If _bolo.StartsWith("724") Then
                Return "A0040000" & _bolo
            Else
                Return "A0000000" & _bolo
            End If
        Else
            Return _bolo
        End If
    End Function

    'Sacar fichero AP, el de interfaz
    Public Function NuevoAnimalesPresentes(ByVal origen As String) As Boolean
        ' Builds the present-animals file: a line is taken when field 1 is set, using fields 1 and
        ' 2 for date and time, or otherwise when field 9 is set, using fields 9 and 10. Lines with
        ' neither are skipped.
        Dim lineas() As String
        lineas = IO.File.ReadAllLines(origen)
        Dim contador As Integer = 0
        ' salida starts with one slot and grows by one per accepted line. With no accepted lines,
        ' a single empty line is written and the reported count is 1.
        Dim salida(0) As String
        Dim fecha_id As String
        Dim hora_id As String

        For Each linea As String In lineas
            Dim valores As String() = linea.Split(";")
            If valores(1) <> "" Then
                Array.Resize(salida, contador + 1)
                Try
                    fecha_id = Date.Parse(valores(1)).ToString("ddMMyy")
                Catch ex As Exception
                    fecha_id = ""
                End Try

                Try
                    hora_id = Date.Parse(valores(2)).ToString("HHmmss")
                Catch ex As Exception
                    hora_id = ""
                End Try
                salida(contador) = Bolo(valores(0)) & " " & fecha_id & " " & hora_id
                contador += 1
                ' The label refreshes each time 50 more lines have been accepted.
                If contador Mod 50 = 0 Then
                    padre.label1.Text = "Líneas procesadas: " & contador
                    Application.DoEvents()
                End If
            Else
                ' Reaching here requires at least ten fields, and eleven once field 9 is set;
                ' shorter lines throw out of the method.
                If valores(9) <> "" Then
                    Array.Resize(salida, contador + 1)


                    Try
                        fecha_id = Date.Parse(valores(9)).ToString("ddMMyy")
                    Catch ex As Exception
                        fecha_id = ""
                    End Try

                    Try
                        hora_id = Date.Parse(valores(10)).ToString("HHmmss")
                    Catch ex As Exception
                        hora_id = ""
                    End Try

                    salida(contador) = Bolo(valores(0)) & " " & fecha_id & " " & hora_id
                    contador += 1
                    If contador Mod 50 = 0 Then
                        padre.label1.Text = "Líneas procesadas: " & contador
                        Application.DoEvents()
                    End If
                End If
            End If
        Next

        Dim directorio As String = INIRead(My.Application.Info.DirectoryPath & "\settings.ini", "General", "destino", My.Computer.FileSystem.SpecialDirectories.MyDocuments & "\Miveto\Unitransfer") + "\Aragón\Animales presentes\"
        If Not IO.Directory.Exists(directorio) Then IO.Directory.CreateDirectory(directorio)
        ' Named by today's date, with "(1)", "(2)" and so on added while a file of that name
        ' exists.
        Dim fichero As String = directorio & Now.ToString("dd-MM-yyyy") & ".txt"
        contador = 0
        Do While IO.File.Exists(fichero)
            contador += 1
            fichero = directorio & Now.ToString("dd-MM-yyyy") & "(" & contador & ").txt"
        Loop
        Try
            ' Only the write is guarded: failure stores a message and returns False without
            ' opening anything.
            IO.File.WriteAllLines(fichero, salida)
        Catch ex As Exception
            mensaje = "No se puede crear el archivo de animales presentes."
            Return False
        End Try

        Process.Start(fichero)
        ' The count is salida.Length, the number of lines written.
        mensaje = "El proceso ha finalizado con éxito." & vbNewLine & "Líneas procesadas: " & salida.Length
        Return True
    End Function

    ''' <summary>
    ''' Returns the text left by the last call to TubosXLS, TubosXLS_SinExcel,
    ''' NuevoAnimalesPresentes or ListaPerdidas.
    ''' </summary>
    Public Function getMensaje() As String
        Return mensaje
    End Function

    ''' <summary>
    ''' Writes one line per source line whose field 3 is set, as the Bolo-normalised code, a tab,
    ''' then field 3, into a dated file under "Pérdidas".
    ''' </summary>
    Public Function ListaPerdidas(ByVal origen As String) As Boolean
        Dim lineas() As String
        lineas = IO.File.ReadAllLines(origen)
        Dim salida(0) As String
        Dim contador As Integer = 0

        For Each linea As String In lineas
            Dim valores As String() = linea.Split(";")
            If valores(3) <> "" Then
                Array.Resize(salida, contador + 1)
                salida(contador) = Bolo(valores(0)) & vbTab & valores(3)
                contador += 1
            End If
            ' This check sits outside the If, so while contador stays at a multiple of 50,
            ' including 0 before the first accepted line, the label refreshes on every source
            ' line.
            If contador Mod 50 = 0 Then
                padre.label1.Text = "Líneas procesadas: " & contador
                Application.DoEvents()
            End If
        Next

        Dim directorio As String = INIRead(My.Application.Info.DirectoryPath & "\settings.ini", "General", "destino", My.Computer.FileSystem.SpecialDirectories.MyDocuments & "\Miveto\Unitransfer") + "\Aragón\Pérdidas\"
        If Not IO.Directory.Exists(directorio) Then IO.Directory.CreateDirectory(directorio)
        Dim fichero As String = directorio & Now.ToString("dd-MM-yyyy") & ".txt"
        contador = 0
        Do While IO.File.Exists(fichero)
            contador += 1
            fichero = directorio & Now.ToString("dd-MM-yyyy") & "(" & contador & ").txt"
        Loop
        ' With no accepted lines, salida still has one empty entry, so the file holds one blank
        ' line and the reported count is 1.
        Try
            IO.File.WriteAllLines(fichero, salida)
        Catch ex As Exception
            mensaje = "No se puede crear el archivo de pérdidas."
            Return False
        End Try

        Process.Start(fichero)
        mensaje = "El proceso ha finalizado con éxito." & vbNewLine & "Líneas procesadas: " & salida.Length
        Return True
    End Function
End Class

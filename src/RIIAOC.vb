' Converts semicolon-delimited animal record files into three kinds of output: per-holding text
' files (Convertir, Convertir2, Censo), Excel workbooks built through late-bound COM (Saneamiento,
' Lectura, LecturaNuevo, LibroExplotacion, EcografiasDramerix), and a Word document (Guias). Each
' public method reads the whole source file, splits each line on ";" and picks fields by fixed
' position, so every line must have enough fields for the highest index that method uses. While it
' runs, progress goes to padre.label1, with Application.DoEvents so the form keeps repainting.
' Each method stores a summary or error message in resultado, which the caller reads through
' getResultado after the Boolean return. Convertir and Convertir2 also share the archivos grouping
' list through Explotaciones.
Imports System.IO



Public Class RIIAOC
    ''' <summary>
    ''' Owning form; only its label1 is used, for progress text and, in Guias, its colour.
    ''' </summary>
    Private padre As conversiones
    ''' <summary>
    ''' One ArrayList per holding, each holding the converted lines whose first field matches. It
    ''' lives as long as the instance, and nothing in this class clears it, so its groups carry over
    ''' between Convertir or Convertir2 calls on the same object.
    ''' </summary>
    Private archivos As New ArrayList
    ''' <summary>
    ''' Last status or error message, exposed through getResultado.
    ''' </summary>
    Private resultado As String

    Public Sub New(ByVal _padre As conversiones)
        padre = _padre
    End Sub


    ''' <summary>
    ''' Validates and reformats each line, groups the results by holding, then writes one RIIAOC_
    ''' file per holding. The first invalid line returns False before any file is written, with the
    ''' reason in resultado.
    ''' </summary>
    Public Function Convertir(ByVal origen As String) As Boolean
        Dim lineas() As String = File.ReadAllLines(origen)
        ' Temporary holder only: each converted line is stored here and then handed to
        ' Explotaciones. VB bounds make it one slot longer than the input.
        Dim _lineas(lineas.Length) As String
        Dim contador As Integer = 0
        For Each linea In lineas
            Dim campos() As String = linea.Split(";")

            ' The holding code must be exactly 12 characters. A mismatch stops the whole
            ' conversion and leaves the bad value in varios._Explotacion for the caller.
            If campos(5).Length <> 12 Then
                varios._Explotacion = campos(5)
                resultado = "Error en la explotación."
                Return False
            Else
                Dim _explotacion, _especie, _raza, _sexo, _nacimiento, _tipoId, _identificador, _fechaId As String
                Try
                    _explotacion = "ES" & campos(5) & ";"
                    ' getEspecie runs before getRaza, so an unknown species throws here before
                    ' getRaza can try to build a file path from it.
                    _especie = getEspecie(campos(0)) & ";"
                    _raza = getRaza(campos(2), campos(0)) & ";"
                    _sexo = getSexo(campos(3)) & ";"
                    ' Gets no ";" appended, because getFechaNacimiento already ends with one, or
                    ' returns ";;;" when the date is empty, so the column count stays fixed.
                    _nacimiento = getFechaNacimiento(campos(4))
                    _tipoId = getTipoId(campos(7)) & ";"
                    _identificador = getBolo23(campos(1)) & ";"
                    _fechaId = campos(6)
                    ' Any exception from the helpers above, including a Date.Parse FormatException
                    ' on a malformed date, is caught below and its message becomes resultado.
                    CompruebaFechas(campos(4), _fechaId)
                Catch ex As Exception
                    resultado = ex.Message
                    Return False
                End Try
                ' Resulting layout: ES+holding;species code;breed;sex code;day;month;year;id type
                ' code;23-character id;id date. The id date is copied as given.
                _lineas(contador) = _explotacion & _especie & _raza & _sexo & _nacimiento & _tipoId & _identificador & _fechaId
                Explotaciones(_lineas(contador))
                contador += 1
                ' Refreshes the label once every 100 converted lines, rather than on every line.
                If contador Mod 100 = 0 Then
                    padre.label1.Text = "Líneas procesadas: " & contador
                    Application.DoEvents()
                End If
            End If
        Next

        ' Output root comes from the Destino key of the [General] section in settings.ini, and
        ' defaults to MyDocuments\Miveto\Unitransfer. A RIIAOC subfolder is then appended, with a
        ' single backslash either way.
        Dim dest As String = iniaccess.INIRead(My.Application.Info.DirectoryPath & "\settings.ini", "General", "Destino", My.Computer.FileSystem.SpecialDirectories.MyDocuments & "\Miveto\Unitransfer")
        If dest.EndsWith("\") Then
            dest &= "RIIAOC\"
        Else
            dest &= "\RIIAOC\"
        End If
        If Not Directory.Exists(dest) Then
            Directory.CreateDirectory(dest)
        End If
        Dim ind As Integer
        ' Each group becomes one file, in the order its holding first appeared in the input.
        For ind = 0 To archivos.Count - 1
            Dim actual As ArrayList = archivos(ind)
            ' Name is built from the first field of the group's first line, which already carries
            ' the "ES" prefix. Example: RIIAOC_ES123456789012_20240115.txt.
            Dim nombre As String = dest + "RIIAOC_" & actual(0).ToString.Split(";")(0) & "_" & Now.ToString("yyyyMMdd") & ".txt"
            Dim cont As Integer = 0
            ' On a name clash, tries suffixes (0), (1) and so on until a free name is found, so
            ' earlier output is never overwritten.
            Do While (File.Exists(nombre))
                nombre = dest & "RIIAOC_" & actual(0).ToString.Split(";")(0) & "_" & Now.ToString("yyyyMMdd") & "(" & cont & ").txt"
                cont += 1
            Loop
            Dim cadena As String = ""
            Dim i As Integer
            For i = 0 To actual.Count - 1
                cadena &= actual(i) & vbNewLine
            Next
            ' Trailer line: "FIN;" plus the number of data lines in the file. For a group of 3
            ' lines the file ends with "FIN;3".
            cadena &= "FIN;" & actual.Count
            File.WriteAllText(nombre, cadena)
            ' Opens each written file with its default associated program.
            Process.Start(nombre)
        Next
        resultado = "Proceso finalizado con éxito" & vbNewLine & "Líneas procesadas: " & contador & vbNewLine & "Explotaciones procesadas: " & archivos.Count
        Return True
    End Function

    ''' <summary>
    ''' Same flow as Convertir, but with one extra output column after the birth date: field 8
    ''' prefixed with "ES". Lines therefore need at least 9 fields.
    ''' </summary>
    Public Function Convertir2(ByVal origen As String) As Boolean
        Dim lineas() As String = File.ReadAllLines(origen)
        Dim _lineas(lineas.Length) As String
        Dim contador As Integer = 0
        For Each linea In lineas
            Dim campos() As String = linea.Split(";")

            If campos(5).Length <> 12 Then
                varios._Explotacion = campos(5)
                resultado = "Error en la explotación."
                Return False
            Else
                Dim _explotacion, _especie, _raza, _sexo, _nacimiento, _nac, _tipoId, _identificador, _fechaId As String
                Try
                    _explotacion = "ES" & campos(5) & ";"
                    _especie = getEspecie(campos(0)) & ";"
                    _raza = getRaza(campos(2), campos(0)) & ";"
                    _sexo = getSexo(campos(3)) & ";"
                    _nacimiento = getFechaNacimiento(campos(4))
                    ' Unlike _explotacion, field 8 is not length-checked.
                    _nac = "ES" & campos(8) & ";"
                    _tipoId = getTipoId(campos(7)) & ";"
                    _identificador = getBolo23(campos(1)) & ";"
                    _fechaId = campos(6)
                    CompruebaFechas(campos(4), _fechaId)
                Catch ex As Exception
                    resultado = ex.Message
                    Return False
                End Try
                _lineas(contador) = _explotacion & _especie & _raza & _sexo & _nacimiento & _nac & _tipoId & _identificador & _fechaId
                Explotaciones(_lineas(contador))
                contador += 1
                If contador Mod 100 = 0 Then
                    padre.label1.Text = "Líneas procesadas: " & contador
                    Application.DoEvents()
                End If
            End If
        Next

        Dim dest As String = iniaccess.INIRead(My.Application.Info.DirectoryPath & "\settings.ini", "General", "Destino", My.Computer.FileSystem.SpecialDirectories.MyDocuments & "\Miveto\Unitransfer")
        If dest.EndsWith("\") Then
            dest &= "RIIAOC\"
        Else
            dest &= "\RIIAOC\"
        End If
        If Not Directory.Exists(dest) Then
            Directory.CreateDirectory(dest)
        End If
        Dim ind As Integer
        For ind = 0 To archivos.Count - 1
            Dim actual As ArrayList = archivos(ind)
            Dim nombre As String = dest + "RIIAOC_" & actual(0).ToString.Split(";")(0) & "_" & Now.ToString("yyyyMMdd") & ".txt"
            Dim cont As Integer = 0
            Do While (File.Exists(nombre))
                nombre = dest & "RIIAOC_" & actual(0).ToString.Split(";")(0) & "_" & Now.ToString("yyyyMMdd") & "(" & cont & ").txt"
                cont += 1
            Loop
            Dim cadena As String = ""
            Dim i As Integer
            For i = 0 To actual.Count - 1
                cadena &= actual(i) & vbNewLine
            Next
            cadena &= "FIN;" & actual.Count
            File.WriteAllText(nombre, cadena)
            Process.Start(nombre)
        Next
        resultado = "Proceso finalizado con éxito" & vbNewLine & "Líneas procesadas: " & contador & vbNewLine & "Explotaciones procesadas: " & archivos.Count
        Return True
    End Function

    ''' <summary>
    ''' Adds a converted line to the archivos group whose first line has the same first field, or
    ''' starts a new group. Grouping is by exact string equality on that field.
    ''' </summary>
    Private Sub Explotaciones(ByVal c As String)
        If archivos.Count = 0 Then '' Si está vacío
            Dim list As New ArrayList '' Cargamos el primer elemento
            ' Lines with an empty first field are never stored. From Convertir the first field
            ' always starts with "ES", so this applies only to other callers.
            If c.Split(";")(0) <> "" Then
                list.Add(c)
                archivos.Add(list)
            End If
        Else  ' Si NO está vacío
            Dim list As ArrayList = Nothing
            Dim i As Integer  ''Por cada elemento....
            For i = 0 To archivos.Count - 1
                list = archivos(i)
                ' Linear search; when it leaves early, i holds the matching group's index and list
                ' already references that group.
                If list(0).ToString.Split(";")(0) = c.Split(";")(0) Then ''Justo el registro que esta buscando
                    Exit For ''... salimos del bucle.
                End If
            Next
            ' A completed VB For loop leaves i at archivos.Count, so this test means no group
            ' matched.
            If i = archivos.Count Then ''Si llegamos al ultimo ... Es que no lo ha encontrado
                list = New ArrayList
                If c.Split(";")(0) <> "" Then
                    list.Add(c)
                    archivos.Add(list)  '' Y lo añadimos.
                End If
            Else  ''El registro existe en el indice i .. así que añadimos la linea.
                If c.Split(";")(0) <> "" Then
                    list.Add(c)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Keeps only the last 12 characters of an identifier. A 15-character value loses its first 3
    ''' characters; a shorter value is returned unchanged.
    ''' </summary>
    Private Function getBolo(ByVal _bolo As String) As String
        If _bolo.Length >= 12 Then
            Return _bolo.Substring(_bolo.Length - 12)
        Else
            Return _bolo
        End If
    End Function

    ''' <summary>
    ''' Pads a 15-character identifier to 23 characters with an 8-character prefix. Which prefix is
    ''' used depends on whether the identifier starts with "724". Values of length 23, or of any
    ''' other length, pass through unchanged.
    ''' </summary>
    Private Function getBolo23(ByVal _bolo As String) As String
        If _bolo.Length = 23 Then
            Return _bolo
        ElseIf _bolo.Length = 15 Then
            ' 8 prefix characters + 15 = 23, the length accepted unchanged above.
            If _bolo.StartsWith("724") Then
                Return "10040000" & _bolo
            Else
                Return "10000000" & _bolo
            End If
        Else
            Return _bolo
        End If
    End Function

    Private Function getEspecie(ByVal valor As String) As String
        '' 1  Bovino    
        '' 2  Porcino
        '' 3  Ovino
        '' 4  Caprino
        '' 5  Equino
        '' 9  Otros

        If valor.ToUpper = "OVINO" Then
            ' Only ovine and caprine names are accepted, case-insensitively. Every other code
            ' listed above, and any other text, throws.
            Return "03"
        ElseIf valor.ToUpper = "CAPRINO" Then
            Return "04"
        Else
            Throw New Exception("Error en la especie.")
        End If
    End Function

    Private Function getSexo(ByVal valor As String) As String
        ' Case-insensitive; any value other than macho or hembra throws, which aborts the
        ' conversion through the caller's Catch.
        If valor.ToUpper = "MACHO" Then
            Return "01"
        ElseIf valor.ToUpper = "HEMBRA" Then
            Return "02"
        Else
            Throw New Exception("Error en el sexo.")
        End If
    End Function

    ''' <summary>
    ''' Checks the breed against a per-species list file under data\ in the application base
    ''' directory, and returns it unchanged when accepted.
    ''' </summary>
    Private Function getRaza(ByVal _raza As String, ByVal _esp As String) As String
        Dim archivo As String = System.AppDomain.CurrentDomain.BaseDirectory() & "\data\"
        If _esp.ToUpper = "OVINO" Then
            archivo &= "rzcvo.und"
        ElseIf _esp.ToUpper = "CAPRINO" Then
            archivo &= "rzcvc.und"
        End If
        ' The file is read fresh on every call, once per input line, and closed before the check.
        Dim reader As New StreamReader(archivo)
        Dim cadena As String = reader.ReadToEnd
        reader.Close()
        reader.Dispose()
        ' The test is a substring search over the whole file text, not a comparison against
        ' separate entries. On rejection the breed is kept in varios._RazaAntigua.
        If cadena.Contains(_raza) Then
            Return _raza
        Else
            varios._RazaAntigua = _raza

            Throw New Exception("Error en la raza" & vbNewLine & "La raza " & _raza & " no es válida para " & _esp.ToLower)
        End If
    End Function

    ''' <summary>
    ''' Turns a parseable date into "dd;MM;yyyy;". Example: 7 March 2015 gives "07;03;2015;".
    ''' Date.Parse uses the current culture to read the input.
    ''' </summary>
    Private Function getFechaNacimiento(ByVal fecha As String) As String
        If fecha = "" Then
            ' An empty date still yields three empty fields, so later columns keep their
            ' positions.
            Return ";;;"
        Else
            Dim d As Date = Date.Parse(fecha)
            Return d.Day.ToString("00") & ";" & d.Month.ToString("00") & ";" & d.Year & ";"
        End If

    End Function

    ''' <summary>
    ''' Maps the identifier type text, case-insensitively, to the output code. Only the three cases
    ''' below are accepted; any other text throws.
    ''' </summary>
    Private Function getTipoId(ByVal valor As String) As String
        '' 1  Bolo cerámico  
        '' 2  Bolo electr.   (antes 02)
        '' 3  Inyectable                  
        '' 4  Crotal 
        Select Case valor.ToUpper
            ' Each literal is upper-cased so it compares against the upper-cased input.
            Case "Bolo".ToUpper
                Return "02"
            Case "Crotal Ele".ToUpper
                Return "04"
            Case "Inyectable".ToUpper
                Return "03"
            Case Else
                Throw New Exception("Error en el tipo de identificador")
        End Select
    End Function

    ''' <summary>
    ''' Throws when the identification date is earlier than the birth date. Both values are left in
    ''' varios for the caller to show.
    ''' </summary>
    Private Sub CompruebaFechas(ByVal FechaN As String, ByVal FechaID As String)
        ' No birth date means there is nothing to compare. With a birth date present, an empty or
        ' malformed identification date makes Date.Parse throw instead.
        If FechaN = "" Then Exit Sub
        Dim f1 As Date = Date.Parse(FechaN)
        Dim f2 As Date = Date.Parse(FechaID)
        ' An identification on the same day as birth passes; only a strictly earlier date fails.
        If f2 < f1 Then
            varios._FechaIde = FechaID
            varios._FechaNac = FechaN
            Throw New Exception("Error de fechas." & vbNewLine & "El nacimiento no puede ser posterior a la identificación.")
        End If
    End Sub
    ''' <summary>
    ''' Has no declared return type, so callers receive the message as Object.
    ''' </summary>
    Public Function getResultado()
        Return resultado
    End Function

    ''' <summary>
    ''' Genera documento con todas las líneas con explotación vacía de un saneamiento.
    ''' </summary>
    ''' <param name="origen">Explotación</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function Saneamiento(ByVal origen As String) As Boolean
        ' Builds an Excel sheet of the lines whose field 5 is filled, with one header row, and
        ' saves it as an .xls file under the RIIAOC folder.
        Dim lineas() As String = File.ReadAllLines(origen)
        ' Row 0 is the header, and there is room for one row per input line. Seven columns:
        ' identifier, id date, tube number, holding, species, sex, observation.
        Dim _lineas(lineas.Length, 6) As String
        Dim lineasValidas As Integer = 1

        ' Walks the input from last line to first, so sheet rows come out in reverse file order.
        ' lineasValidas is always the next free row.
        For _lineas3 = lineas.Length - 1 To 0 Step -1 'utilizo unos contadores distintos xq no me interesa que se paren los contadores.
            Dim campos() As String
            campos = lineas(_lineas3).Split(";")
            ' Updates progress whenever either the input index or the row counter is a multiple of
            ' 50.
            If _lineas3 Mod 50 = 0 Or lineasValidas Mod 50 = 0 Then
                padre.label1.Text = "Procesando línea : " & lineas.Length - _lineas3 & vbNewLine & "Líneas en el libro : " & lineasValidas
                Application.DoEvents()
            End If
            ' Rewritten on every pass with the same values; row 0 ends up as the header either
            ' way.
            _lineas(0, 0) = "Identificación individual" : _lineas(0, 1) = "Fecha de Identificación" : _lineas(0, 2) = "Num. tubo" : _lineas(0, 3) = "Explotación" : _lineas(0, 4) = "Especie" : _lineas(0, 5) = "Sexo" : _lineas(0, 6) = "Observación"
            ' Lines with an empty field 5 are skipped and leave no gap in the sheet.
            If campos(5) <> "" Then
                _lineas(lineasValidas, 0) = getBolo(campos(0))
                _lineas(lineasValidas, 1) = campos(5)
                _lineas(lineasValidas, 2) = campos(4)
                '3 => explotación
                If campos(2) <> "" Then _lineas(lineasValidas, 3) = "ES" & campos(2)
                _lineas(lineasValidas, 4) = campos(3)
                _lineas(lineasValidas, 5) = campos(7)
                _lineas(lineasValidas, 6) = campos(6)
                lineasValidas = lineasValidas + 1
            End If
        Next

        If lineasValidas > 1 Then
            Dim app As Object = CreateObject("Excel.Application")
            Dim libro As Object = app.WorkBooks.Add
            Dim ws As Object = libro.Worksheets(1)
            ' lineasValidas counts the header plus the filled rows. Example: 3 kept lines make it
            ' 4, so the range is A1:G4 and only rows 0 to 3 of the array land in the sheet.
            With ws.Range("A1:G" & lineasValidas)
                .value = _lineas
                .columns.autofit()
            End With
            ' The default root here is MyDocuments\Miveto, not the Unitransfer folder used by
            ' Convertir.
            Dim dest As String = iniaccess.INIRead(My.Application.Info.DirectoryPath & "\settings.ini", "General", "Destino", My.Computer.FileSystem.SpecialDirectories.MyDocuments & "\Miveto\")

            If dest.EndsWith("\") Then
                dest &= "RIIAOC"
            Else
                dest &= "\RIIAOC"
            End If
            If Not Directory.Exists(dest) Then
                Directory.CreateDirectory(dest)
            End If
            ' File names use the date as ddMMyyyy, with the same (0), (1)... suffix loop on
            ' clashes.
            Dim nombre As String = dest & "\Saneamiento " & Now.ToString("ddMMyyyy") & ".xls"
            Dim cont As Integer = 0
            Do While File.Exists(nombre)
                nombre = dest & "\Saneamiento " & Now.ToString("ddMMyyyy") & "(" & cont & ").xls"
                cont += 1
            Loop

            Try
                ' Format 56 is Excel's xlExcel8, the 97-2003 .xls format. Excel is left open and
                ' visible for the user, and only the COM references are released.
                ws.SaveAs(nombre, 56)
                app.Visible = True
                ws = Nothing
                libro = Nothing
                app = Nothing
            Catch ex As Exception
                ' Fallback: saves in Excel's default format and closes the workbook without saving
                ' again. An error here is not caught and propagates to the caller.
                ws.SaveAs(nombre)
                libro.close(False)
                app.Visible = True
                ws = Nothing
                libro = Nothing
                app = Nothing
            End Try
            resultado = "El proceso ha finalizado con éxito" & vbNewLine & "Líneas procesadas: " & lineas.Length & vbNewLine & "Líneas de saneamiento: " & lineasValidas - 1
            Return True
        Else
            resultado = "El proceso ha finalizado con éxito" & vbNewLine & "Líneas procesadas: " & lineas.Length & vbNewLine & "Líneas de saneamiento: " & 0
            Return True
        End If
    End Function

    ''' <summary>
    ''' Same sheet flow as Saneamiento, with four columns: identifier, reading date from field 10,
    ''' number from field 9, and holding from field 8. Only lines with field 10 filled are kept.
    ''' </summary>
    Public Function Lectura(ByVal origen As String) As Boolean
        Dim lineas() As String = File.ReadAllLines(origen)
        ' Row 0 is the header; columns run from 0 to 3.
        Dim _lineas(lineas.Length, 3) As String
        Dim lineasValidas As Integer = 1

        For _lineas3 = lineas.Length - 1 To 0 Step -1 'utilizo unos contadores distintos xq no me interesa que se paren los contadores.
            Dim campos() As String
            campos = lineas(_lineas3).Split(";")
            If _lineas3 Mod 50 = 0 Or lineasValidas Mod 50 = 0 Then
                padre.label1.Text = "Procesando línea : " & lineas.Length - _lineas3 & vbNewLine & "Líneas en el libro : " & lineasValidas
                Application.DoEvents()
            End If
            _lineas(0, 0) = "Identificación individual" : _lineas(0, 1) = "Fecha de lectura" : _lineas(0, 2) = "Número" : _lineas(0, 3) = "Explotación"
            If campos(10) <> "" Then
                _lineas(lineasValidas, 0) = getBolo(campos(0))
                _lineas(lineasValidas, 1) = campos(10)
                _lineas(lineasValidas, 2) = campos(9)
                If campos(8) <> "" Then _lineas(lineasValidas, 3) = "ES" & campos(8)
                lineasValidas = lineasValidas + 1
            End If
        Next

        If lineasValidas > 1 Then
            Dim app As Object = CreateObject("Excel.Application")
            Dim libro As Object = app.WorkBooks.Add
            Dim ws As Object = libro.Worksheets(1)
            With ws.Range("A1:D" & lineasValidas)
                .value = _lineas
                .columns.autofit()
            End With
            Dim dest As String = iniaccess.INIRead(My.Application.Info.DirectoryPath & "\settings.ini", "General", "Destino", My.Computer.FileSystem.SpecialDirectories.MyDocuments & "\Miveto\")
            dest &= If(dest.EndsWith("\"), "RIIAOC", "\RIIAOC")
            If Not Directory.Exists(dest) Then
                Directory.CreateDirectory(dest)
            End If
            Dim nombre As String = dest + "\Lectura " & Now.ToString("ddMMyyyy") & ".xls"
            Dim cont As Integer = 0
            Do While File.Exists(nombre)
                nombre = dest & "\Lectura " & Now.ToString("ddMMyyyy") & "(" & cont & ").xls"
                cont += 1
            Loop

            Try
                ws.SaveAs(nombre, 56)
                app.Visible = True
                ws = Nothing
                libro = Nothing
                app = Nothing
            Catch ex As Exception
                ws.SaveAs(nombre)
                libro.close(False)
                app.Visible = True
                ws = Nothing
                libro = Nothing
                app = Nothing
            End Try
            resultado = "El proceso ha finalizado con éxito" & vbNewLine & "Líneas procesadas: " & lineas.Length & vbNewLine & "Líneas de lectura: " & lineasValidas - 1
            Return True
        Else
            resultado = "El proceso ha finalizado con éxito" & vbNewLine & "Líneas procesadas: " & lineas.Length & vbNewLine & "Líneas de lectura: " & 0
            Return True
        End If
    End Function

    ''' <summary>
    ''' Variant of Lectura for a layout where field 9 holds the reading date and field 10 the
    ''' observations. It filters on field 9 and saves under the same "Lectura" file name.
    ''' </summary>
    Public Function LecturaNuevo(ByVal origen As String) As Boolean
        Dim lineas() As String = File.ReadAllLines(origen)
        Dim _lineas(lineas.Length, 3) As String
        Dim lineasValidas As Integer = 1

        For _lineas3 = lineas.Length - 1 To 0 Step -1 'utilizo unos contadores distintos xq no me interesa que se paren los contadores.
            Dim campos() As String
            campos = lineas(_lineas3).Split(";")
            If _lineas3 Mod 50 = 0 Or lineasValidas Mod 50 = 0 Then
                padre.label1.Text = "Procesando línea : " & lineas.Length - _lineas3 & vbNewLine & "Líneas en el libro : " & lineasValidas
                Application.DoEvents()
            End If
            _lineas(0, 0) = "Identificación individual" : _lineas(0, 1) = "Fecha de lectura" : _lineas(0, 2) = "Observaciones" : _lineas(0, 3) = "Explotación"
            ' The filter field is 9 here, not 10 as in Lectura.
            If campos(9) <> "" Then
                _lineas(lineasValidas, 0) = getBolo(campos(0))
                _lineas(lineasValidas, 1) = campos(9)
                _lineas(lineasValidas, 2) = campos(10)
                If campos(8) <> "" Then _lineas(lineasValidas, 3) = "ES" & campos(8)
                lineasValidas = lineasValidas + 1
            End If
        Next

        If lineasValidas > 1 Then
            Dim app As Object = CreateObject("Excel.Application")
            Dim libro As Object = app.WorkBooks.Add
            Dim ws As Object = libro.Worksheets(1)
            With ws.Range("A1:D" & lineasValidas)
                .value = _lineas
                .columns.autofit()
            End With
            Dim dest As String = iniaccess.INIRead(My.Application.Info.DirectoryPath & "\settings.ini", "General", "Destino", My.Computer.FileSystem.SpecialDirectories.MyDocuments & "\Miveto\")
            dest &= If(dest.EndsWith("\"), "RIIAOC", "\RIIAOC")
            If Not Directory.Exists(dest) Then
                Directory.CreateDirectory(dest)
            End If
            Dim nombre As String = dest + "\Lectura " & Now.ToString("ddMMyyyy") & ".xls"
            Dim cont As Integer = 0
            Do While File.Exists(nombre)
                nombre = dest & "\Lectura " & Now.ToString("ddMMyyyy") & "(" & cont & ").xls"
                cont += 1
            Loop

            Try
                ws.SaveAs(nombre, 56)
                app.Visible = True
                ws = Nothing
                libro = Nothing
                app = Nothing
            Catch ex As Exception
                ws.SaveAs(nombre)
                libro.close(False)
                app.Visible = True
                ws = Nothing
                libro = Nothing
                app = Nothing
            End Try
            resultado = "El proceso ha finalizado con éxito" & vbNewLine & "Líneas procesadas: " & lineas.Length & vbNewLine & "Líneas de lectura: " & lineasValidas - 1
            Return True
        Else
            resultado = "El proceso ha finalizado con éxito" & vbNewLine & "Líneas procesadas: " & lineas.Length & vbNewLine & "Líneas de lectura: " & 0
            Return True
        End If
    End Function

    ''' <summary>
    ''' Splits animals into ovine and caprine lists, groups each list by holding, and writes one
    ''' CENS_O_ or CENS_C_ text file per holding into a "Censo Valencia" folder. All files of a
    ''' species are opened once that species is written.
    ''' </summary>
    Public Function Censo(ByVal origen As String) As Boolean
        Dim lineas() As String = File.ReadAllLines(origen)
        Dim lstO As String = ""
        Dim lstC As String = ""
        Dim ovinos As New ArrayList, caprinos As New ArrayList 'mejor arrayLists xq luego las líneas se agruparan por animal (e id) y será una ArrayList

        For i As Integer = lineas.Length - 1 To 0 Step -1
            Dim campos() As String = lineas(i).Split(";")
            Dim id As String = campos(0)
            Dim explotacion As String = "ES" & campos(8)
            Dim linea_s As String = ""
            ' Record layout: ES+holding;;identifier;. The "♥" character marks the end of each
            ' record so the string can be split apart again.
            linea_s = explotacion & ";;" & id & ";" & "♥"
            ' Exact, case-sensitive match: any value other than "Ovino", including an empty one,
            ' is treated as caprine.
            If campos(11) = "Ovino" Then
                lstO &= linea_s
            Else
                lstC &= linea_s
            End If
        Next
        ' The trailing separator leaves an empty last element, which the Trim check below skips.
        Dim listOvinos() As String = lstO.Split("♥")
        Dim listCaprinos() As String = lstC.Split("♥")

        '' ordenamos los ovinos
        Dim o As New ArrayList, c As New ArrayList
        For Each ovino In listOvinos
            ' Empty pieces are ignored.
            If ovino.Trim = "" Then

            ElseIf o.Count = 0 Then ''si esta vacio lo ponemos.
                o.Add(ovino.Trim & vbNewLine)
            Else ''si no esta vacio...buscamos un registro con esa explotación
                Dim existe As Boolean = False
                For i As Integer = 0 To o.Count - 1
                    ' Compares holdings: Split(vbCr)(0) takes the group's first line, and its
                    ' first field is the holding key.
                    If ovino.Split(";")(0) = o.Item(i).ToString.Split(vbCr)(0).Split(";")(0) Then
                        existe = True
                        ' Appended lines are not trimmed; only a group's first line is.
                        o.Item(i) = o.Item(i).ToString & ovino & vbNewLine
                    End If
                Next
                If existe = False Then o.Add(ovino.Trim & vbNewLine)
            End If
        Next

        '' Creamos los ficheros de ovinos
        For indice As Integer = 0 To o.Count - 1
            ' Holding taken from the group's first line gives the file name. Example:
            ' CENS_O_ES123456789012_20240115.txt.
            Dim explotacion As String = o.Item(indice).ToString.Split(vbCr)(0).Split(";")(0)
            ' The INI path is read for every file, and "\Censo Valencia" is appended without
            ' checking for a trailing backslash.
            Dim directorio As String = iniaccess.INIRead(My.Application.Info.DirectoryPath & "\settings.ini", "general", "destino", My.Computer.FileSystem.SpecialDirectories.MyDocuments & "\Miveto\Unitransfer") + "\Censo Valencia"
            Dim archivo As String = "CENS_O_" & explotacion & "_" & Now.Year & Now.Month.ToString("00") & Now.Day.ToString("00") & ".txt"
            Dim pathArchivo As String = directorio & "\" & archivo
            Dim cont As Integer = 0
            If Not Directory.Exists(directorio) Then
                Directory.CreateDirectory(directorio)
            End If
            Do While File.Exists(pathArchivo)
                archivo = "CENS_O_" & explotacion & "_" & Now.Year & Now.Month.ToString("00") & Now.Day.ToString("00") & "(" & cont & ").txt"
                pathArchivo = directorio & "\" & archivo
                cont += 1
            Loop
            If o.Item(indice).Length > 0 Then
                File.WriteAllText(pathArchivo, o.Item(indice))
                ovinos.Add(pathArchivo)
            End If
        Next
        ' Files are opened only after every ovine file has been written.
        For i As Integer = 0 To ovinos.Count - 1
            Process.Start(ovinos(i))
        Next


        '' ordenamos los caprinos
        For Each caprino In listCaprinos
            If caprino.Trim = "" Then
                ''Una línea vacia, pasamos a la siguiente

            ElseIf c.Count = 0 Then ''si esta vacio lo ponemos.
                c.Add(caprino.Trim & vbNewLine)
            Else ''si no esta vacio...buscamos un registro con esa explotación
                Dim existe As Boolean = False
                For i As Integer = 0 To c.Count - 1
                    ' Same grouping rule as for ovines above.
                    If caprino.Split(";")(0) = c.Item(i).ToString.Split(vbCr)(0).Split(";")(0) Then
                        existe = True
                        c.Item(i) = c.Item(i).ToString & caprino & vbNewLine
                    End If
                Next
                If existe = False Then c.Add(caprino.Trim & vbNewLine)
            End If
        Next


        '' Creamos los ficheros de caprinos
        For indice As Integer = 0 To c.Count - 1
            ' Same naming and clash handling as the ovine files, with a CENS_C_ prefix.
            Dim explotacion As String = c.Item(indice).ToString.Split(vbCr)(0).Split(";")(0)
            Dim directorio As String = iniaccess.INIRead(My.Application.Info.DirectoryPath & "\settings.ini", "general", "destino", My.Computer.FileSystem.SpecialDirectories.MyDocuments & "\Miveto\Unitransfer") + "\Censo Valencia"
            Dim archivo As String = "CENS_C_" & explotacion & "_" & Now.Year & Now.Month.ToString("00") & Now.Day.ToString("00") & ".txt"
            Dim pathArchivo As String = directorio & "\" & archivo
            Dim cont As Integer = 0
            If Not Directory.Exists(directorio) Then
                Directory.CreateDirectory(directorio)
            End If
            Do While File.Exists(pathArchivo)
                archivo = "CENS_C_" & explotacion & "_" & Now.Year & Now.Month.ToString("00") & Now.Day.ToString("00") & "(" & cont & ").txt"
                pathArchivo = directorio & "\" & archivo
                cont += 1
            Loop
            If c.Item(indice).Length > 0 Then
                File.WriteAllText(pathArchivo, c.Item(indice))
                caprinos.Add(pathArchivo)
            End If

        Next
        ' The resulting counts are of files written, one per holding, not of animals.
        For i As Integer = 0 To caprinos.Count - 1
            Process.Start(caprinos(i))
        Next

        resultado = "Proceso finalizado con éxito" & vbNewLine & _
                    "Total archivos Ovino: " & ovinos.Count & vbNewLine & _
                    "Total archivos Caprino: " & caprinos.Count
        Return True
    End Function
    ''' <summary>
    ''' Fills rows from 3 onward of the data\SnmtRiiaoc.xls template with the lines whose field 12
    ''' is filled, then saves a copy under the RIIAOC folder.
    ''' </summary>
    Public Function LibroExplotacion(ByVal origen As String) As Boolean
        Dim lineas() As String = File.ReadAllLines(origen)
        ' Has no header row; rows start at 0 because the template supplies the headings, and there
        ' are 15 columns, A to O.
        Dim _lineas(lineas.Length, 14) As String
        '' estado = 0 ''Negativo(Anulada)
        '' estado = 1 ''Positivo
        '' estado = 2 ''Sin resolver
        Dim lineasValidas As Integer = 0
        Dim estado As Integer = 0
        For i As Integer = lineas.Length - 1 To 0 Step -1
            Dim campos() As String = lineas(i).Split(";")

            ' At the start lineasValidas is 0, so the first pass always updates the label.
            If i Mod 50 = 0 Or lineasValidas Mod 50 = 0 Then
                padre.label1.Text = "Procesando línea : " & lineas.Length - i & vbNewLine & "Líneas en el libro : " & lineasValidas
                Application.DoEvents()
            End If
            ' Columns left as "" stay blank in the template; columns 8 and 12 both get the
            ' category code from field 17.
            If campos(12) <> "" Then
                _lineas(lineasValidas, 0) = getBolo(campos(0))
                _lineas(lineasValidas, 1) = campos(12)
                _lineas(lineasValidas, 2) = campos(13)
                _lineas(lineasValidas, 3) = campos(14)
                _lineas(lineasValidas, 4) = campos(7)
                _lineas(lineasValidas, 5) = ""
                _lineas(lineasValidas, 6) = campos(15)
                _lineas(lineasValidas, 7) = ""
                ' The Integer result is stored as its text, for example "2", in the string array.
                _lineas(lineasValidas, 8) = cambioCategoria(campos(17))
                _lineas(lineasValidas, 9) = ""
                _lineas(lineasValidas, 10) = ""
                If campos(16) <> "" Then _lineas(lineasValidas, 11) = "ES" & campos(16)
                _lineas(lineasValidas, 12) = cambioCategoria(campos(17))
                _lineas(lineasValidas, 13) = ""
                _lineas(lineasValidas, 14) = ""
                lineasValidas = lineasValidas + 1
            End If
        Next

        If lineasValidas > 0 Then
            Dim app As Object = CreateObject("Excel.Application")
            ' Opens the template from the application folder; the template file itself is only
            ' saved under the new name.
            Dim libro As Object = app.WorkBooks.Open(My.Application.Info.DirectoryPath & "\data\SnmtRiiaoc.xls")
            Dim ws As Object = libro.Worksheets(1)
            ' Offset by 2 for the template's heading rows. Example: 5 kept lines write A3:O7.
            ws.Range("A3:O" & lineasValidas + 2).value = _lineas
            Dim dest As String = iniaccess.INIRead(My.Application.Info.DirectoryPath & "\settings.ini", "General", "Destino", My.Computer.FileSystem.SpecialDirectories.MyDocuments & "\Miveto\")
            dest &= If(dest.EndsWith("\"), "RIIAOC", "\RIIAOC")
            If Not Directory.Exists(dest) Then
                Directory.CreateDirectory(dest)
            End If
            Dim nombre As String = dest + "\Libro explotación " & Now.ToString("ddMMyyyy") & ".xls"
            Dim cont As Integer = 0
            Do While File.Exists(nombre)
                nombre = dest & "\Libro explotación " & Now.ToString("ddMMyyyy") & "(" & cont & ").xls"
                cont += 1
            Loop

            Try
                ws.SaveAs(nombre, 56)
                app.Visible = True
                ws = Nothing
                libro = Nothing
                app = Nothing
            Catch ex As Exception
                ws.SaveAs(nombre)
                libro.close(False)
                app.Visible = True
                ws = Nothing
                libro = Nothing
                app = Nothing
            End Try
            resultado = "El proceso ha finalizado con éxito" & vbNewLine & "Líneas procesadas: " & lineas.Length & vbNewLine & "Líneas en el libro: " & lineasValidas
            Return True
        Else
            resultado = "El proceso ha finalizado con éxito" & vbNewLine & "Líneas procesadas: " & lineas.Length & vbNewLine & "Líneas en el libro: " & 0
            Return True
        End If
    End Function

    ''' <summary>
    ''' Maps an age or sex category, case-insensitively, to 1 to 4. Any other text gives 0, so an
    ''' unknown category never throws.
    ''' </summary>
    Private Function cambioCategoria(ByVal cat As String) As Integer
        Select Case cat.ToUpper
            Case "<4 MESES"
                Return 1
            Case "4-12 MESES"
                Return 2
            Case "MACHO"
                Return 3
            Case "HEMBRA"
                Return 4
            Case Else
                Return 0
        End Select
    End Function
    ''' <summary>
    ''' Collects lines with ultrasound data in field 18 or 19 and shows them in a new, unsaved Excel
    ''' workbook, with the identifier and both fields.
    ''' </summary>
    Public Function EcografiasDramerix(ByVal archivo As String) As Boolean
        Dim lineas() As String = File.ReadAllLines(archivo)
        Dim ecografias As New List(Of String())
        Dim i As Integer = 0
        For Each linea In lineas
            i += 1
            Dim campos() As String = linea.Split(";")
            '' 18: Tamaño, 19: resultadoTamaño
            If Not (campos(18) = "" And campos(19) = "") Then
                ' A line is kept when at least one of fields 18 and 19 is filled. Both fields are
                ' evaluated, so every line needs at least 20 fields.
                ecografias.Add({campos(0), campos(18), campos(19)})
            End If
            If i Mod 10 = 0 Then
                padre.label1.Text = "Líneas procesadas = " & i
                Application.DoEvents()
            End If
        Next

        If ecografias.Count > 0 Then
            ' One header row plus one row per kept line, with three columns.
            Dim datos(ecografias.Count, 2) As String
            datos(0, 0) = "EID" : datos(0, 1) = "Explotación" : datos(0, 2) = "Resultado"

            For y As Integer = 0 To ecografias.Count - 1
                datos(y + 1, 0) = ecografias.Item(y)(0) 'Bolo
                datos(y + 1, 1) = ecografias.Item(y)(1) 'Explotación
                datos(y + 1, 2) = ecografias.Item(y)(2) 'Res
            Next
            'Incluimos en una hoja de cálculo
            Dim XL As Object
            Dim WB As Object
            Dim WS As Object
            Dim Datos2 As Object

            XL = CreateObject("Excel.Application")
            WB = XL.WorkBooks.add
            WS = WB.WorkSheets(1)
            ' Range height matches the array exactly: Count data rows plus the header. Example: 4
            ' results fill A1:C5.
            Datos2 = WS.Range("A1:C" & ecografias.Count + 1)
            Datos2.Value = datos
            ' The workbook is only shown, never saved, so the user must save it from Excel.
            XL.Visible = True
        End If
        resultado = "Proceso finalizado." & vbNewLine & "Líneas procesadas = " & lineas.Length & vbNewLine & "Ecografías = " & ecografias.Count
        Return True
    End Function

    ''' <summary>
    ''' Reads the source line by line and types one "ES"-prefixed 12-character code per line into a
    ''' new landscape Word document, with each code followed by "#".
    ''' </summary>
    Public Function Guias(ByVal origen As String) As Boolean
        Dim contador As Integer = 0
        Dim reader As New StreamReader(origen)
        Dim objWord = CreateObject("Word.Application")
        objWord.Documents.Add()
        ' 1 is Word's wdOrientLandscape.
        objWord.Selection.PageSetup.Orientation = 1
        padre.label1.ForeColor = Color.Blue
        Do While Not reader.EndOfStream
            Dim linea As String = reader.ReadLine()
            ' Takes characters 3 to 14 of the line, so each line must be at least 15 characters
            ' long. Example: "xyz123456789012rest" gives "ES123456789012".
            linea = "ES" & linea.Substring(3, 12)
            ' Text is typed without line breaks; "#" is the only separator between codes.
            objWord.Selection.TypeText(linea & "#")

            contador += 1
        Loop
        ' The Word document is shown to the user unsaved, and the source reader is closed only
        ' after every line is typed.
        objWord.visible = True
        reader.Close()
        resultado = "Proceso finalizado." & vbNewLine & "Líneas procesadas = " & contador
        Return True
    End Function


End Class

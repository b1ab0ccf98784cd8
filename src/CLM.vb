' Converts a semicolon-separated animal record file into a bracketed, pipe-separated
' identification file in a Castilla-La Mancha output folder, then builds a second Saneamiento file
' from columns 10 to 12 of the same source, and can also turn an identification file back into
' semicolon form. GenerarFichero passes each row's fields through the private validators (Especie,
' NumeroID, Sexo, the breed lookups, Explotacion, CompruebaFechas), each of which returns a code
' or throws. The first throw deletes the partial output and returns the message with the source
' line number. When no validator fails, it then calls GenerarFicheroSaneamiento on the same
' source. InversoCLM writes converted lines to a temporary file using the i-prefixed mappers,
' which mirror the forward ones. Validators store the rejected value in shared fields such as
' _RazaAntigua before throwing.
Imports System.IO

''' <summary>
''' Generación de archivo de identificación intermunicipal
''' </summary>
''' <remarks>Castilla-La Mancha</remarks>
Public Class CLM
    ''' <summary>
    ''' GenerarFichero writes progress to padre.label1 for every accepted row, so padre must be set
    ''' by then; the constructor accepts Nothing, and the other public methods never read padre.
    ''' </summary>
    Private padre As conversiones

    Public Sub New(Optional oMain As conversiones = Nothing)
        padre = oMain
    End Sub

    ''' <summary>
    ''' Generar ficheros de Identificación
    ''' </summary>
    ''' <param name="origen">Nombre del fichero de origen</param>
    ''' <returns>Resultado de la generación</returns>
    ''' <remarks>Identificación Intermunicipal, Castilla-La Mancha</remarks>
    Public Function GenerarFichero(ByVal origen As String) As String
        Dim lineasProcesadas As Integer = 0
        Dim nLineas As Integer = 0
        ' The folder is the value INIRead gives for key destino in section general of settings.ini
        ' beside the executable, with a Documents-based path passed as its last argument, plus a
        ' Castilla-La Mancha subfolder that is created if missing.
        Dim Carpeta As String = INIRead(AppDomain.CurrentDomain.BaseDirectory & "\settings.ini", "general", "destino", My.Computer.FileSystem.SpecialDirectories.MyDocuments & "\Miveto\UniTransfer") & "\Castilla-La Mancha"
        If Not IO.Directory.Exists(Carpeta) Then
            IO.Directory.CreateDirectory(Carpeta)
        End If
        Dim Destino As String = NombreLibre(Carpeta & "\" & Path.GetFileNameWithoutExtension(origen), Path.GetExtension(origen))
        Dim lector As StreamReader = New StreamReader(origen)
        ' The writer is opened lazily at the first accepted row, so a source with no usable rows
        ' creates no identification file.
        Dim escritor As StreamWriter = Nothing
        While (Not lector.EndOfStream)
            Dim lineas As String() = lector.ReadLine().Split(CChar(";"))
            nLineas += 1
            ' A row is used only if it has at least ten fields and field 9 (the identification
            ' date) is non-empty; other rows still advance nLineas but are skipped silently.
            If lineas.Length > 9 AndAlso Not lineas(9) = "" Then
                If escritor Is Nothing Then
                    escritor = New StreamWriter(Destino)
                End If

                lineasProcesadas += 1
                ' Nine output slots: species, identifier, sex, caprine breed, ovine breed, ID
                ' type, holding, birth date, identification date.
                Dim datos As String() = New String(8) {}
                Try
                    ' Especie returns only "1" or "2", so CInt below sees just those two values: 1
                    ' blanks slot 3 and puts the ovine breed from field 5 in slot 4, while 2
                    ' blanks slot 4 and puts the caprine breed from field 4 in slot 3.
                    datos(0) = Me.Especie(lineas(2))
                    datos(1) = Me.NumeroID(lineas(0))
                    datos(2) = Me.Sexo(lineas(3))
                    If CInt(datos(0)) = 1 Then
                        datos(3) = ""
                        datos(4) = Me.RazaOvino(lineas(5))
                    ElseIf CInt(datos(0)) = 2 Then
                        datos(4) = ""
                        datos(3) = Me.RazaCaprino(lineas(4))
                    End If
                    datos(5) = Me.TipoID(lineas(6))
                    datos(6) = Me.Explotacion(lineas(7))
                    ' CompruebaFechas throws unless both dates parse and birth is strictly
                    ' earlier, so the two Date.Parse calls below only see valid, ordered dates; a
                    ' date parsed as 5 March 2020 is written 05032020.
                    Me.CompruebaFechas(lineas(8), lineas(9))
                    datos(7) = Date.Parse(lineas(8)).ToString("ddMMyyyy")
                    datos(8) = Date.Parse(lineas(9)).ToString("ddMMyyyy")
                Catch ex As Exception
                    escritor.Close()
                    lector.Close()
                    escritor.Dispose()
                    lector.Dispose()
                    File.Delete(Destino)
                    Return (ex.Message & "(Línea: " & nLineas & ")")
                End Try

                ' Slots are joined as [s0|s1|...|s8], so an ovine row looks like
                ' [1|id|01||breed|02|ESholding|ddMMyyyy|ddMMyyyy].
                Dim linea As String = "["
                For i As Integer = 0 To datos.Length - 2
                    linea &= datos(i) & "|"
                Next
                linea &= datos(8) & "]"
                escritor.WriteLine(linea)
                ' The label shows nLineas, all rows read so far, and DoEvents runs only on
                ' accepted rows whose line count is a multiple of 100.
                padre.label1.Text = "Procesadas: " & nLineas & " líneas"
                If nLineas Mod 100 = 0 Then
                    Application.DoEvents()
                End If
            End If
        End While
        lector.Close()
        If Not escritor Is Nothing Then
            escritor.Close()
        End If

        ' The Saneamiento file is generated whether or not any identification row was accepted,
        ' and its result string is discarded.
        Me.GenerarFicheroSaneamiento(origen)

        ' The file is opened with its associated application only when at least one row was
        ' written.
        If lineasProcesadas > 0 Then
            Process.Start(Destino)
            Return "El proceso ha finalizado con éxito." & vbNewLine & "Líneas procesadas: " & lineasProcesadas
        Else
            Return "No se ha creado ningún archivo de identificación."
        End If
    End Function

    ''' <summary>
    ''' Only a 23-character bolus number is accepted, and it is returned from character 7 onward,
    ''' which is its last 16 characters; inversoChip prepends seven characters to get back to 23.
    ''' </summary>
    Private Function NumeroID(ByVal _Bolo As String) As String
        If _Bolo.Length = 23 Then
            Return _Bolo.Substring(7)
        End If
        Throw New Exception("Error en el número de bolo, no es un número válido.")
    End Function

    ''' <summary>
    ''' Returns True only when the birth date is strictly before the identification date; otherwise
    ''' it stores both raw strings in _FechaNac and _FechaIde and throws. The ordering exception is
    ''' caught by its own Catch, which tells it apart from a parse failure by comparing the message
    ''' text, so the two identical strings must stay in step.
    ''' </summary>
    Private Function CompruebaFechas(ByVal FN As String, ByVal FId As String) As Boolean
        Try
            If Date.Parse(FN) < Date.Parse(FId) Then
                Return True
            End If
            _FechaNac = FN
            _FechaIde = FId
            Throw New Exception("La fecha de nacimiento tiene que ser anterior a la de identificación.")
        Catch ex As Exception
            _FechaNac = FN
            _FechaIde = FId
            If ex.Message = "La fecha de nacimiento tiene que ser anterior a la de identificación." Then
                Throw New Exception("La fecha de nacimiento tiene que ser anterior a la de identificación.")
            Else
                Throw New Exception("La fecha de nacimiento y/o de identificación no son válidas.")
            End If
        End Try
    End Function

    ''' <summary>
    ''' Case-insensitively, M maps to 01 and H to 02; anything else, empty included, is stored in
    ''' varios._Sexo and rejected.
    ''' </summary>
    Private Function Sexo(ByVal _Sexo As String) As String
        If _Sexo.ToUpper = "M" Then
            Return "01"
        ElseIf _Sexo.ToUpper = "H" Then
            Return "02"
        End If
        varios._Sexo = _Sexo
        Throw New Exception("Error en el sexo")
    End Function

    Private Function Explotacion(ByVal _explo As String) As String
        ' A holding code must be non-blank, have a non-zero Val and be exactly 12 characters; it
        ' is returned with ES prepended, e.g. 450010000001 becomes ES450010000001. Every rejection
        ' stores the raw value in _Explotacion and throws the same message.
        If _explo.Trim.Length = 0 Or Val(_explo) = 0 Then
            _Explotacion = _explo
            Throw New Exception("Error en la explotación " & _explo)
        End If
        Dim prov As Boolean
        Try
            ' codigoProvincia returns True for any input, so only the length test below decides; a
            ' one-character code makes Substring throw, and that becomes the same holding error.
            prov = codigoProvincia(_explo.Substring(0, 2))
        Catch ex As Exception
            _Explotacion = _explo
            Throw New Exception("Error en la explotación " & _explo)
        End Try

        If prov And _explo.Length = 12 Then
            Return "ES" & _explo
        End If
        If _explo.Length <> 12 Then
            _Explotacion = _explo
            Throw New Exception("Error en la explotación " & _explo)
        Else
            _Explotacion = _explo
            Throw New Exception("Error en la explotación " & _explo)
        End If
    End Function

    Private Function codigoProvincia(ByVal cp As String) As Boolean
        Return True
    End Function

    ''' <summary>
    ''' The argument is ignored: every row gets ID type 02.
    ''' </summary>
    Private Function TipoID(ByVal _tipoId) As String
        Return "02"
    End Function

    ''' <summary>
    ''' Source species 0 becomes 1 and 1 becomes 2; iEspecie reverses this mapping.
    ''' </summary>
    Private Function Especie(ByVal _esp As String) As String
        If _esp.ToUpper = "0" Then
            Return "1"
        ElseIf _esp.ToUpper = "1" Then
            Return "2"
        End If
        _Especie = _esp
        Throw New Exception("Error en la especie.")
    End Function

    ''' <summary>
    ''' Rereads data\rzclmo.und from the executable folder on every call and returns the second
    ''' field of the first line whose first field equals the code, ignoring case. An unmatched code
    ''' is stored in _RazaAntigua and rejected; iRazaOvino does the reverse lookup on the same file.
    ''' </summary>
    Private Function RazaOvino(ByVal _raza As String) As String
        Dim lector As StreamReader = New StreamReader(AppDomain.CurrentDomain.BaseDirectory & "data\rzclmo.und")
        Dim razas As New ArrayList()
        razas.Clear()
        While Not (lector.EndOfStream)
            razas.Add(lector.ReadLine)
        End While
        lector.Close()
        For x As Integer = 0 To razas.Count - 1
            Dim elemento() As String = razas(x).ToString.Split(";")
            If elemento(0).ToUpper = _raza.ToUpper Then
                Return elemento(1)
            End If
        Next x
        _RazaAntigua = _raza
        Throw New Exception("No se encuentra la raza ovina " & _raza)
    End Function

    ''' <summary>
    ''' Same lookup as RazaOvino, against data\rzclmc.und for caprine breeds.
    ''' </summary>
    Private Function RazaCaprino(ByVal _raza As String) As String
        Dim lector As StreamReader = New StreamReader(AppDomain.CurrentDomain.BaseDirectory & "data\rzclmc.und")
        Dim razas As New ArrayList()
        razas.Clear()
        While Not (lector.EndOfStream)
            razas.Add(lector.ReadLine)
        End While
        lector.Close()
        For x As Integer = 0 To razas.Count - 1
            Dim elemento() As String = razas(x).ToString.Split(";")
            If elemento(0).ToUpper = _raza.ToUpper Then
                Return elemento(1)
            End If
        Next x
        _RazaAntigua = _raza
        Throw New Exception("No se encuentra la raza caprina " & _raza)
    End Function

#Region "Ficheros de saneamiento"
    ''' <summary>
    ''' Generación de ficheros de saneamiento
    ''' </summary>
    Public Function GenerarFicheroSaneamiento(ByVal origen As String) As String
        Dim lineasProcesadas As Integer = 0
        Dim nLineas As Integer = 0
        Dim lector As StreamReader = New StreamReader(origen)
        Dim Carpeta As String = INIRead(AppDomain.CurrentDomain.BaseDirectory & "\settings.ini", "general", "destino", My.Computer.FileSystem.SpecialDirectories.MyDocuments & "\Miveto\UniTransfer") & "\Castilla-La Mancha"
        If Not IO.Directory.Exists(Carpeta) Then
            IO.Directory.CreateDirectory(Carpeta)
        End If
        Dim iArchivo As Integer = 0
        ' The source name keeps its leading backslash and has .txt replaced by .Saneamiento.txt; a
        ' name without a lowercase .txt is kept as is. On a clash the numbered names drop that
        ' dot, so x.Saneamiento.txt is followed by xSaneamiento(1).txt, then (2).
        Dim Destino As String = Carpeta & origen.Substring(origen.LastIndexOf("\")).Replace(".txt", ".Saneamiento.txt")
        While File.Exists(Destino)
            iArchivo += 1
            Destino = Carpeta & "\" & Path.GetFileNameWithoutExtension(origen) & "Saneamiento(" & iArchivo & ")" & Path.GetExtension(origen)
        End While
        Dim sArray As String()
        Dim escritor As StreamWriter = Nothing
        While (Not lector.EndOfStream)
            sArray = lector.ReadLine.Split(CChar(";"))
            ' A row needs at least 13 fields with field 12 non-empty, and nLineas counts only such
            ' rows.
            If sArray.Length > 12 AndAlso Not sArray(12) = "" Then
                nLineas += 1
                Try
                    If escritor Is Nothing Then
                        escritor = New StreamWriter(Destino)
                    End If
                    Dim linea As String = "["
                    ' The output line is [bolus from char 7|field 10 then field 11 padded to four
                    ' digits|field 12 without slashes]; fields 10 = AB, 11 = 7 and 12 = 01/02/2020
                    ' give AB0007 and 01022020.
                    linea &= sArray(0).Substring(7) & "|"
                    linea &= sArray(10) & Int32.Parse(sArray(11)).ToString("0000") & "|"
                    linea &= sArray(12).Replace("/", "") & "]"
                    escritor.WriteLine(linea)
                Catch ex As Exception
                    Dim frmError As MsgBoxError = New MsgBoxError("Se ha producido un error inesperado en la conversión de saneamiento. No se creará fichero.")
                    escritor.Close()
                    lector.Close()
                    File.Delete(Destino)
                    frmError.ShowDialog()
                    Return Nothing
                End Try
            End If
        End While
        If Not escritor Is Nothing Then
            escritor.Close()
        End If
        lector.Close()
        ' Nothing is returned both here, when no row qualified, and after a failure.
        If nLineas > 0 Then
            Process.Start(Destino)
            Return "El proceso ha finalizado correctamente." & vbNewLine & "Líneas procesadas: " & nLineas
        Else
            Return Nothing
        End If
    End Function
#End Region

#Region "Inversos de CLM"
    ''' <summary>
    ''' Output goes to a Temp folder beside the executable, marked hidden when first created; errors
    ''' while setting up the folder are ignored. The returned value is the path of the new .txt.tmp
    ''' file.
    ''' </summary>
    Public Function InversoCLM(ByVal origen As String) As String
        Dim carpeta = AppDomain.CurrentDomain.BaseDirectory & "Temp"
        If Not Directory.Exists(carpeta) Then
            Try
                Directory.CreateDirectory(carpeta)
                Dim dirInfo As DirectoryInfo = New DirectoryInfo(carpeta)
                dirInfo.CreationTime = Now
                dirInfo.LastAccessTime = Now
                dirInfo.LastWriteTime = Now
                dirInfo.Attributes = FileAttributes.Hidden
            Catch ex As Exception

            End Try
        End If
        Dim r As Random = New Random()
        ' The name is a random four-digit number, cm and the current time, e.g.
        ' 0427cm153012.txt.tmp.
        Dim destino As String = carpeta & "\" & r.Next(1, 9999).ToString("0000") & "cm" & Now.ToString("HHmmss") & ".txt.tmp"
        Dim lector = New StreamReader(origen)
        Dim escritor = New StreamWriter(destino)
        Dim NuevoIdentificador As Boolean = False
        Dim nlinea As Integer = 1
        While Not lector.EndOfStream
            Dim lineaOrigen As String() = lector.ReadLine.Replace("[", "").Replace("]", "").Split("|")
            If lineaOrigen.Length = 9 Then
                Dim _tr As reg_ex = New reg_ex()
                If _tr.MatchRegex(lineaOrigen(1), "A(\d{22})") Or _tr.MatchRegex(lineaOrigen(1), "\d{16}") Then
                    NuevoIdentificador = True
                    Exit While
                End If
            End If
            nlinea += 1
        End While
        lector.Close()
        lector = Nothing
        lector = New StreamReader(origen)
        nlinea = 0
        Try
        While Not lector.EndOfStream
            nlinea += 1
            Dim linea As String = lector.ReadLine()
            ' Brackets are stripped and the line is split on |, undoing the format GenerarFichero
            ' writes.
            Dim lineaOrigen As String() = linea.Replace("[", "").Replace("]", "").Split("|")
            'Si hay un nuevo identificador
            'Y contiene 9 campos
            If lineaOrigen.Length = 9 Then
                Dim _tr As reg_ex = New reg_ex()
                ' Only nine-field lines whose identifier passes MatchRegex with A plus 22 digits
                ' or with 16 digits are converted; other lines are skipped without error.
                If _tr.MatchRegex(lineaOrigen(1), "A(\d{22})") Or _tr.MatchRegex(lineaOrigen(1), "\d{16}") Then
                    Dim lineaDestino As String = ""
                    ' Columns written are chip; species; sex; caprine breed; ovine breed; ID type;
                    ' holding; birth; identification, then three empty fields. Species 1 leaves
                    ' the caprine column empty and fills the ovine one, and any other value does
                    ' the opposite.
                    lineaDestino &= Me.inversoChip(lineaOrigen(1)) & ";"
                    lineaDestino &= Me.iEspecie(lineaOrigen(0)) & ";"
                    lineaDestino &= Me.iSexo(lineaOrigen(2)) & ";"
                    If lineaOrigen(0) = "1" Then
                        lineaDestino &= ";" & Me.iRazaOvino(lineaOrigen(4)) & ";"
                    Else
                        lineaDestino &= Me.iRazaCaprino(lineaOrigen(3)) & ";;"
                    End If
                    lineaDestino &= Me.iTipoID(lineaOrigen(5)) & ";"
                    lineaDestino &= Me.iExplotacion(lineaOrigen(6)) & ";"
                    lineaDestino &= Me.iFnac(lineaOrigen(7)) & ";"
                    lineaDestino &= Me.iFId(lineaOrigen(8)) & ";;;;"
                    escritor.WriteLine(lineaDestino)
                End If
            End If
        End While
        Catch
            ' Any exception closes both streams and is rethrown unchanged; the partial temp file
            ' is left in place.
            escritor.Close()
            lector.Close()
            Throw
        End Try
        escritor.Close()
        lector.Close()
        Return destino
    End Function

    ''' <summary>
    ''' A 23-character chip has its first character replaced by 1, and a 16-character one gets the
    ''' seven-character prefix 1004000, giving 23 characters either way.
    ''' </summary>
    Private Function inversoChip(ByVal _chip As String) As String
        If _chip.Length = 23 Then
            Return "1" & _chip.Substring(1)
        ElseIf _chip.Length = 16 Then
            Return "1004000" & _chip
        End If
    End Function

    ''' <summary>
    ''' Reverses Sexo: 01 becomes M, 02 becomes H, and empty stays empty; anything else is rejected.
    ''' </summary>
    Private Function iSexo(ByVal _Sexo As String) As String
        If _Sexo = "" Then
            Return ""
        ElseIf _Sexo.ToUpper = "01" Then
            Return "M"
        ElseIf _Sexo.ToUpper = "02" Then
            Return "H"
        End If
        varios._Sexo = _Sexo
        Throw New Exception("Error en el sexo")
    End Function

    ''' <summary>
    ''' Reverse of RazaOvino: matches the second column of rzclmo.und and returns the first; empty
    ''' input returns at once without opening the file.
    ''' </summary>
    Private Function iRazaOvino(ByVal _raza As String) As String
        If _raza = "" Then
            Return ""
        Else
            Dim lector As StreamReader = New StreamReader(AppDomain.CurrentDomain.BaseDirectory & "data\rzclmo.und")
            Dim razas As New ArrayList()
            razas.Clear()
            While Not (lector.EndOfStream)
                razas.Add(lector.ReadLine)
            End While
            lector.Close()
            For x As Integer = 0 To razas.Count - 1
                Dim elemento() As String = razas(x).ToString.Split(";")
                If elemento(1).ToUpper = _raza.ToUpper Then
                    Return elemento(0)
                End If
            Next x
            _RazaAntigua = _raza
            Throw New Exception("No se encuentra la raza ovina " & _raza)
        End If
    End Function

    ''' <summary>
    ''' Reverse of RazaCaprino on rzclmc.und, with the same empty-input shortcut.
    ''' </summary>
    Private Function iRazaCaprino(ByVal _raza As String) As String
        If _raza = "" Then
            Return ""
        Else
            Dim lector As StreamReader = New StreamReader(AppDomain.CurrentDomain.BaseDirectory & "data\rzclmc.und")
            Dim razas As New ArrayList()
            razas.Clear()
            While Not (lector.EndOfStream)
                razas.Add(lector.ReadLine)
            End While
            lector.Close()
            For x As Integer = 0 To razas.Count - 1
                Dim elemento() As String = razas(x).ToString.Split(";")
                If elemento(1).ToUpper = _raza.ToUpper Then
                    Return elemento(0)
                End If
            Next x
            _RazaAntigua = _raza
            Throw New Exception("No se encuentra la raza caprina " & _raza)
        End If
    End Function

    ''' <summary>
    ''' Reverses Especie: 1 becomes 0, 2 becomes 1, and empty stays empty.
    ''' </summary>
    Private Function iEspecie(ByVal _esp As String) As String
        If _esp = "" Then
            Return ""
        ElseIf _esp.ToUpper = "1" Then
            Return "0"
        ElseIf _esp.ToUpper = "2" Then
            Return "1"
        End If
        _Especie = _esp
        Throw New Exception("Error en la especie.")
    End Function

    Private Function iTipoID(ByVal _tipoId) As String
        ' Every line gets ID type BCr, whatever the input.
        Return "BCr"
    End Function

    Private Function iExplotacion(ByVal _Explo As String) As String
        ' Upper-cases the value, then removes every ES it contains, not just a leading one;
        ' es450010000001 becomes 450010000001.
        Return _Explo.ToUpper.Replace("ES", "")
    End Function

    ''' <summary>
    ''' Turns ddMMyyyy back into dd/MM/yyyy, e.g. 05032020 into 05/03/2020; non-empty input shorter
    ''' than four characters throws.
    ''' </summary>
    Private Function iFnac(ByVal _FN As String) As String
        If _FN = "" Then
            Return ""
        Else
            Return _FN.Substring(0, 2) & "/" & _FN.Substring(2, 2) & "/" & _FN.Substring(4)
        End If
    End Function

    ''' <summary>
    ''' Same conversion as iFnac, for the identification date.
    ''' </summary>
    Private Function iFId(ByVal _FId As String) As String
        If _FId = "" Then
            Return ""
        Else
            Return _FId.Substring(0, 2) & "/" & _FId.Substring(2, 2) & "/" & _FId.Substring(4)
        End If
    End Function
#End Region
End Class

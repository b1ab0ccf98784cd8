' Converts a semicolon-separated input file of animal records into a new semicolon-separated text
' file in an Andalucia folder under the configured destination. GenerarFichero reads each line,
' passes its fields through the private converters (microchip to hex, farm code, dates, species,
' race, vet ID, sex) and writes one output row. The first converter that throws aborts the whole
' run, deletes the partial output and reports the line. Race lookups set four instance flags that
' decide whether F_AndaluciaMestizo is shown before the result file is opened.
Imports LybraVb
Imports System.IO
Public Class ConversionAndalucia
    Private fichXml As System.Xml.XmlDocument
    Private listaNodos As System.Xml.XmlNodeList
    Private Nodo As System.Xml.XmlNode
    Private Valores As New ArrayList
    ''' <summary>
    ''' Whole text of munand.und, loaded on first use by ExisteMunicipio and reused for every later
    ''' check.
    ''' </summary>
    Private Municipios As String
    Private padre As conversiones
    ''' <summary>
    ''' Set by RazaOvino and RazaCaprino when a matched race code is one of the flagged values;
    ''' never cleared, so they accumulate over every GenerarFichero call on the same instance.
    ''' </summary>
    Private OvMestiza As Boolean = False
    Private CbMestiza As Boolean = False
    Private OvPuras As Boolean = False
    Private CbPuras As Boolean = False

    ''' <summary>
    ''' Reloads andalucia.xml on every call and returns the inner text of the child of the
    ''' /Guia/_lista nodes whose name matches _Nodo case-insensitively; with no such nodes it
    ''' returns an empty string. When no child matches, Item runs past the end and returns Nothing,
    ''' and the resulting exception is reported as a field error.
    ''' </summary>
    Public Function LeeXml(ByVal _lista As String, ByVal _Nodo As String) As String
        fichXml = New System.Xml.XmlDocument
        fichXml.XmlResolver = Nothing
        fichXml.Load(AppDomain.CurrentDomain.BaseDirectory & "\definiciones\andalucia.xml")
        listaNodos = fichXml.SelectNodes("/Guia/" & _lista)
        Dim _valor As String = ""
        Dim _cont As Integer = 0
        For Each Nodo In listaNodos
            Try
                ' Once a value is found this condition is false for all remaining nodes, so the
                ' first match wins.
                Do While _valor = ""
                    If Nodo.ChildNodes.Item(_cont).Name.ToUpper = _Nodo.ToUpper Then
                        _valor = Nodo.ChildNodes.Item(_cont).InnerText
                    End If
                    _cont += 1
                Loop
            Catch ex As Exception
                ' Strips the two-character suffix so the message names the list, e.g. "Razas/O"
                ' becomes "Razas".
                If _lista = "Razas/O" Or _lista = "Razas/C" Then
                    _lista = _lista.Substring(0, _lista.Length - 2)
                End If
                Throw New Exception("Error en el campo " & _lista)
            End Try
        Next
        Return _valor
    End Function
    ''' <summary>
    ''' The form is kept so GenerarFichero can show progress in its label1.
    ''' </summary>
    Public Sub New(ByRef oMain As System.Windows.Forms.Form)
        padre = oMain
    End Sub
    ''' <summary>
    ''' Packs the bolo digits into 64 bits and returns them as 16 hex digits: positions 0, 1, 2-3,
    ''' 4-5, 6 and 7-10 are requested at 1, 3, 5, 6, 1 and 10 bits, and the 12 digits at 11-22 fill
    ''' the last 38 bits, 64 in total. Any parse or range failure is reported as a microchip error.
    ''' </summary>
    Private Function convierte_hex(ByVal entrada As String) As String
        Dim binario As String = ""
        Dim microchip1 As UInt32 = 0
        Dim microchip2 As UInt32 = 0
        Dim _hexA As String = "", _hexb As String
        Dim bin As String = ""
        Try
            binario = Global.Bin.Conversion.IntToBin(CInt(entrada.Substring(0, 1)), 1)
            binario += Global.Bin.Conversion.IntToBin(CInt(entrada.Substring(1, 1)), 3)
            binario += Global.Bin.Conversion.IntToBin(CInt(entrada.Substring(2, 2)), 5) 'Tipo de animal
            binario += Global.Bin.Conversion.IntToBin(CInt(entrada.Substring(4, 2)), 6)
            binario += Global.Bin.Conversion.IntToBin(CInt(entrada.Substring(6, 1)), 1)
            binario += Global.Bin.Conversion.IntToBin(CInt(entrada.Substring(7, 4)), 10) 'Código país
            bin = ToBinary(entrada.Substring(11, 12))
            ' Left-pads to exactly 38 bits; since 2^38 is 274877906944, a 12-digit number above
            ' 274877906943 yields more bits and is rejected.
            Do While bin.Length < 38
                bin = "0" & bin
            Loop
            If bin.Length > 38 Then
                Throw New Exception("Error en el número de microchip")
            End If
            binario += bin
            ' Each 32-bit half is converted on its own so it fits a UInt32, and each hex half is
            ' padded to 8 digits, so 1 becomes 00000001 and the result is always 16 characters.
            microchip1 = Convert.ToUInt32(binario.Substring(0, 32), 2)
            microchip2 = Convert.ToUInt32(binario.Substring(32, 32), 2)
            _hexA = Convert.ToString(microchip1, 16)
            Do While _hexA.Length < 8
                _hexA = "0" & _hexA
            Loop
            _hexb = Convert.ToString(microchip2, 16)
            Do While _hexb.Length < 8
                _hexb = "0" & _hexb
            Loop
            binario = _hexA & _hexb
            Return binario
        Catch ex As Exception
            Throw New Exception("Error en el número de microchip")
        End Try
    End Function
    ''' <summary>
    ''' Builds binary digits by repeated halving, prepending 1 when the half has a fraction and 0
    ''' otherwise; e.g. 6 gives 0, then 3 gives 1, then 1 gives 1, producing "110". The post-tested
    ''' loop makes an input of 0 yield "0".
    ''' </summary>
    Function ToBinary(ByVal cadena As String) As String
        Dim resultado As String
        Dim dec As UInt64 = Convert.ToUInt64(cadena)
        Do
            resultado = IIf(dec / 2 <> Int(dec / 2), 1, 0) & resultado
            dec = Int(dec / 2)
        Loop While dec
        Return resultado
    End Function
    ''' <summary>
    ''' ID, Pais, Especie and Dupli slice fixed positions of the bolo in input column 0.
    ''' </summary>
    Private Function ID(ByVal Bolo As String) As String
        Return Bolo.Substring(11)
    End Function
    Private Function Iden_elec(ByVal Bolo As String) As String
        Return convierte_hex(Bolo)
    End Function
    Private Function Pais(ByVal Bolo As String) As String
        Return Bolo.Substring(7, 4)
    End Function
    ''' <summary>
    ''' Accepts only 12-character farm codes and prefixes "ES". When cebadero is True the
    ''' municipality check is skipped; otherwise ExisteMunicipio must pass, and it throws rather
    ''' than return False. E.g. 041234567890 becomes ES041234567890 if 04123 appears in the
    ''' municipality list.
    ''' </summary>
    Private Function NumExplo(ByVal _explo As String, ByVal cebadero As Boolean) As String
        If _explo.Length = 12 Then
            If cebadero = True Then
                Return "ES" & _explo
            ElseIf ExisteMunicipio(_explo) = True Then
                Return "ES" & _explo
            End If
        End If
        ' Keeps the rejected value in _Explotacion before reporting the error.
        _Explotacion = _explo
        Throw New Exception("Error en el número de explotación(" & _explo & ")")
    End Function
    Private Function ExisteMunicipio(ByVal _explo As String) As Boolean
        ' Municipios starts as Nothing, which equals "" in VB, so the first call loads the list;
        ' the check is a substring search of the whole file text for the first five characters.
        If Municipios = "" Then
            CargaMunicipios()
        End If
        If Municipios.Contains(_explo.Substring(0, 5)) Then
            Return True
        Else
            Throw New Exception("Error en el número de explotación(" & _explo & "), no pertenece a Andalucía")
        End If
    End Function
    Private Sub CargaMunicipios()
        Dim _fichLee As New StreamReader(AppDomain.CurrentDomain.BaseDirectory & "\data\munand.und")
        Municipios = _fichLee.ReadToEnd
        _fichLee.Close()
    End Sub
    ''' <summary>
    ''' Birth must be strictly before identification, so equal dates fail. The message is compared
    ''' to tell this rule apart from a parse failure, and both raw strings are kept in _FechaNac and
    ''' _FechaIde before rethrowing.
    ''' </summary>
    Private Sub ComprobarFechas(ByVal _FNacimiento As String, ByVal _FIdentificacion As String)
        Try
            Dim FechaNac As Date = Date.Parse(_FNacimiento)
            Dim FechaIde As Date = Date.Parse(_FIdentificacion)
            If FechaNac >= FechaIde Then
                Throw New Exception("La fecha de nacimiento ha de ser anterior a la de identificación.")
            End If
        Catch ex As Exception
            Dim _error As String
            If ex.Message = "La fecha de nacimiento ha de ser anterior a la de identificación." Then
                _error = ex.Message
            Else
                _error = "Error en la fecha de nacimiento y/o de identificación"
            End If
            _FechaNac = _FNacimiento
            _FechaIde = _FIdentificacion
            Throw New Exception(_error)
        End Try
    End Sub
    Private Function Especie(ByVal Bolo As String) As String
        Return Bolo.Substring(2, 2)
    End Function
    ''' <summary>
    ''' Maps species 0 to 3 and 1 to 2; anything else throws, so by the time GenerarFichero picks a
    ''' race column the species is 0 or 1.
    ''' </summary>
    Private Function Espe_ID(ByVal _Especie As String) As String
        If _Especie = "0" Then
            Return "3"
        ElseIf _Especie = "1" Then
            Return "2"
        Else
            Throw New Exception("La especie introducida no existe.")
        End If
    End Function
    Private Function Dupli(ByVal Bolo As String) As String
        Return Bolo.Substring(1, 1)
    End Function
    ''' <summary>
    ''' Scans rzando.und for name;code lines with a case-insensitive name match and returns the
    ''' code; codes 15 and 16 set OvPuras and OvMestiza. An unknown name is kept in _RazaAntigua
    ''' before throwing.
    ''' </summary>
    Private Function RazaOvino(ByVal _Raza As String) As String
        Dim _fichLee As New StreamReader(AppDomain.CurrentDomain.BaseDirectory & "\Data\rzando.und")
        Dim _Raza2 As String()
        Do Until _fichLee.EndOfStream
            _Raza2 = _fichLee.ReadLine.Split(";")
            If _Raza2(0).ToUpper = _Raza.ToUpper Then
                If _Raza2(1) = "15" Then
                    OvPuras = True
                End If
                If _Raza2(1) = "16" Then
                    OvMestiza = True
                End If
                _fichLee.Close()
                Return _Raza2(1)
            End If
        Loop
        _fichLee.Close()
        _RazaAntigua = _Raza
        Throw New Exception("La raza ovina " & _Raza.ToUpper & " no existe.")
    End Function
    ''' <summary>
    ''' Same lookup against rzandc.und for goats; codes 8 and 9 set CbPuras and CbMestiza.
    ''' </summary>
    Private Function RazaCaprino(ByVal _Raza As String) As String
        Dim _fichLee As New StreamReader(AppDomain.CurrentDomain.BaseDirectory & "\Data\rzandc.und")
        Dim _Raza2 As String()
        Do Until _fichLee.EndOfStream
            _Raza2 = _fichLee.ReadLine.Split(";")
            If _Raza2(0).ToUpper = _Raza.ToUpper Then
                If _Raza2(1) = "9" Then
                    CbMestiza = True
                End If
                If _Raza2(1) = "8" Then
                    CbPuras = True
                End If
                _fichLee.Close()
                Return _Raza2(1)
            End If
        Loop
        _fichLee.Close()
        _RazaAntigua = _Raza
        Throw New Exception("La raza caprina " & _Raza.ToUpper & " no existe.")
    End Function
    Private Function Tipo_Iden(ByVal _TID As String) As String
        Return LeeXml("Tipo_Iden", _TID)
    End Function
    ''' <summary>
    ''' Normalises the vet ID to 10 characters: a leading letter gets a trailing 0 when 9 long and
    ''' is checked with Verificar_CIF; a leading digit is zero-padded when 8 or 9 long, e.g.
    ''' 12345678Z becomes 012345678Z, and is checked with Verificar_NIF. Other lengths and failed
    ''' checks keep the input in _DNIAntiguo and throw. An ID starting with neither a letter nor a
    ''' digit is returned unchanged.
    ''' </summary>
    Private Function Tec(ByVal _DNI As String) As String
        Dim _dniTrab As String = _DNI
        If Trim(_dniTrab) = "" Then
            Throw New Exception("Error en el CIF/NIF del veterinario. No ha sido introducido")
        End If
        If Char.IsLetter(_dniTrab.Substring(0, 1)) = True Then
            If _dniTrab.Length = 9 Then
                _dniTrab = _dniTrab & "0"
            ElseIf _dniTrab.Length = 10 Then
            Else
                _DNIAntiguo = _DNI
                Throw New Exception("Error en CIF/NIF del veterinario(" & _dniTrab & ").")
            End If
            If Verificar_CIF(_dniTrab, "") = False Then
                _DNIAntiguo = _DNI
                Throw New Exception("Error en el CIF/NIF del veterinario(" & _dniTrab & ").")
            End If
        ElseIf Char.IsNumber(_dniTrab.Substring(0, 1)) = True Then
            If _dniTrab.Length = 9 Or _dniTrab.Length = 8 Then
                Do While _dniTrab.Length < 10
                    _dniTrab = "0" & _dniTrab
                Loop
            ElseIf _dniTrab.Length = 10 Then
            Else
                _DNIAntiguo = _DNI
                Throw New Exception("Error en CIF/NIF del veterinario(" & _dniTrab & ").")
            End If
            If Verificar_NIF(_dniTrab, "") = False Then
                _DNIAntiguo = _DNI
                Throw New Exception("Error en el CIF/NIF del veterinario(" & _dniTrab & ").")
            End If
        End If
        Return _dniTrab
    End Function
    Private Function Sexo(ByVal _Sexo As String) As String
        ' M maps to 01 and H to 02, case-insensitively.
        If _Sexo.ToUpper = "M" Then
            Return "01"
        ElseIf _Sexo.ToUpper = "H" Then
            Return "02"
        Else
            Throw New Exception("El sexo introducido no es válido")
        End If
    End Function
    ''' <summary>
    ''' Returns a message for directory and per-line failures, but a failure to create the writer is
    ''' rethrown after closing the reader. Input columns: 0 bolo, 1 Cr, 2 identification date, 3 vet
    ''' ID, 4 farm code, 5 species, 6 sheep race, 7 goat race, 8 identification type, 9 birth date,
    ''' 10 sex, optional 11 SI/NO feedlot flag.
    ''' </summary>
    Public Function GenerarFichero(ByVal origen As String) As String
        Dim _Resultado As String
        Dim _LineasProcesadas As Integer
        ' The destination comes from settings.ini and defaults to Miveto\Unitransfer in My
        ' Documents.
        Dim _DirDestino As String = INIRead(AppDomain.CurrentDomain.BaseDirectory & "\settings.ini", "GENERAL", "Destino", My.Computer.FileSystem.SpecialDirectories.MyDocuments & "\Miveto\Unitransfer") & "\Andalucia"
        If Not Directory.Exists(_DirDestino) Then
            Try
                Directory.CreateDirectory(_DirDestino)
            Catch e As Exception
                _Resultado = "La carpeta de destino no existe y/o no se puede crear"
                GoTo Fin
            End Try
        End If
        ' Names the file by minute; if it exists, (1), (2) and so on are appended until a free
        ' name is found.
        Dim _FiltroProcesar As String = _DirDestino & "\" & Now.ToString("yyyyMMdd_HHmm") & ".txt"
        Dim _ContAdmInterno As Integer = 0
        Do While File.Exists(_FiltroProcesar)
            _ContAdmInterno += 1
            _FiltroProcesar = _DirDestino & "\" & Now.ToString("yyyyMMdd_HHmm") & "(" & _ContAdmInterno & ").txt"
        Loop
        Dim _Leer As New StreamReader(origen)
        Dim _Escribir As StreamWriter
        Try
            _Escribir = New StreamWriter(_FiltroProcesar)
        Catch ex As Exception
            _Leer.Close()
            Throw
        End Try
        _Escribir.WriteLine("ID;Iden_elec;Pais;NumExplo;FNaci;FId;Espe;Espe_ID;Dupli;Raza;Tipo_Iden;Tec;Cr;Sexo;Cebo;")
        Dim linea As String
        Dim _CadenaEscribir As String
        Do Until _Leer.EndOfStream
            _LineasProcesadas += 1
            ' Every 100 lines the label is updated and pending UI messages are processed so the
            ' window stays responsive.
            If _LineasProcesadas Mod 100 = 0 Then
                padre.label1.Text = "Líneas procesadas: " & _LineasProcesadas
                Application.DoEvents()
            End If
            linea = _Leer.ReadLine
            ' Blank lines are skipped but still counted, so reported line numbers match the input
            ' file.
            If linea = "" Then

            Else
                Dim _Linea As String() = linea.Split(";")
                Try
                    _CadenaEscribir = ID(_Linea(0)) & ";"
                    _CadenaEscribir &= Iden_elec(_Linea(0)) & ";"
                    _CadenaEscribir &= Pais(_Linea(0)) & ";"
                    ' A line without column 11 raises an index error and is treated as not a
                    ' feedlot; an error from NumExplo(True) also falls back to the full check,
                    ' which then throws its own message.
                    Try
                        Select Case _Linea(11)
                            Case "SI"
                                _CadenaEscribir &= NumExplo(_Linea(4), True) & ";"
                            Case "NO"
                                _CadenaEscribir &= NumExplo(_Linea(4), False) & ";"
                            Case Else
                                _CadenaEscribir &= NumExplo(_Linea(4), False) & ";"
                        End Select
                    Catch ex As Exception
                        _CadenaEscribir &= NumExplo(_Linea(4), False) & ";"
                    End Try
                    ' Dates are validated first so these parses, done with the current culture,
                    ' cannot fail; both are written as yyyy-MM-dd.
                    ComprobarFechas(_Linea(9), _Linea(2))
                    _CadenaEscribir &= Date.Parse(_Linea(9)).ToString("yyyy-MM-dd") & ";"
                    _CadenaEscribir &= Date.Parse(_Linea(2)).ToString("yyyy-MM-dd") & ";"
                    _CadenaEscribir &= Especie(_Linea(0)) & ";"
                    _CadenaEscribir &= Espe_ID(_Linea(5)) & ";"
                    _CadenaEscribir &= Dupli(_Linea(0)) & ";"
                    If _Linea(5) = "0" Then
                        _CadenaEscribir &= RazaOvino(_Linea(6)) & ";"
                    ElseIf _Linea(5) = "1" Then
                        _CadenaEscribir &= RazaCaprino(_Linea(7)) & ";"
                    End If
                    _CadenaEscribir &= Tipo_Iden(_Linea(8)) & ";"
                    _CadenaEscribir &= Tec(_Linea(3)) & ";"
                    _CadenaEscribir &= _Linea(1) & ";"
                    _CadenaEscribir &= Sexo(_Linea(10)) & ";"
                    Try
                        ' Outputs 1 only for exactly SI; NO, other text or a missing column give
                        ' 0.
                        Select Case _Linea(11)
                            Case "SI"
                                _CadenaEscribir &= 1 & ";"
                            Case "NO"
                                _CadenaEscribir &= 0 & ";"
                            Case Else
                                _CadenaEscribir &= 0 & ";"
                        End Select
                    Catch ex As Exception
                        _CadenaEscribir &= 0 & ";"
                    End Try
                    _Escribir.WriteLine(_CadenaEscribir)
                Catch ex As Exception
                    _Escribir.Close()
                    _Leer.Close()
                    File.Delete(_FiltroProcesar)
                    _Resultado = ex.Message & "(Línea: " & _LineasProcesadas & ")"
                    GoTo Fin
                End Try
            End If
        Loop
        _Escribir.Close()
        _Leer.Close()
        ' The flags may also have been set by earlier runs on this instance.
        If OvMestiza = True Or OvPuras = True Or CbMestiza = True Or CbPuras = True Then
            Dim f As New F_AndaluciaMestizo(_FiltroProcesar, OvMestiza, OvPuras, CbMestiza, CbPuras)
            f.ShowDialog()
        End If
        Process.Start(_FiltroProcesar)
        _Resultado = "El proceso ha finalizado correctamente. Se han procesado " & _LineasProcesadas & " líneas"
Fin:
        Return _Resultado
    End Function
End Class

' Converts semicolon-separated livestock files into three kinds of output: lamb-birth guides
' (Partos, PartosTecnicos), pipe-framed records (CrearArchivoAries) and semicolon records with a
' header (CrearFicheroAndalucia). Each entry point reads every input line, takes fields by fixed
' column position and maps them through private getters. It then writes one file under the Destino
' folder from settings.ini, choosing a dated name not yet in use, opens it with Process.Start and
' stores a summary in Mensaje. Problems are thrown as exceptions with Spanish messages; the two
' record converters also classify some messages into miError, which callers read through getError.
' Lookups read data files under the application base directory, and the municipality list is kept
' after its first load.
Imports System.IO

Public Class SELBERIX
    ''' <summary>
    ''' Form whose label1 shows progress every 25 or 50 lines during the record converters.
    ''' </summary>
    Private oPadre As conversiones
    ''' <summary>
    ''' Success summary, set only at the end of a successful run and returned by getMensaje.
    ''' </summary>
    Private Mensaje As String
    ''' <summary>
    ''' Set only when a record converter fails with a message containing a recognised keyword;
    ''' otherwise it keeps whatever value it held before.
    ''' </summary>
    Private miError As ErrorSELBERIX
    ''' <summary>
    ''' Raw "code;value" lines from rzarand.und, appended by cargarRazasAries and searched by
    ''' getRazaAries.
    ''' </summary>
    Private listaRazas As New List(Of String)
    ''' <summary>
    ''' Nothing means not loaded yet; ExisteMunicipio fills it on first use and reuses it
    ''' afterwards.
    ''' </summary>
    Private Municipios As List(Of String)

    ''' <summary>
    ''' These four flags are set to True when getRazaOvino or getRazaCaprino returns the matching
    ''' code (16, 9, 15, 8), and they stay True for the life of the object.
    ''' </summary>
    Private OvMestiza As Boolean = False
    Private CbMestiza As Boolean = False
    Private OvPuras As Boolean = False
    Private CbPuras As Boolean = False


    Public Sub New(ByVal _padre As universal.conversiones)
        Me.oPadre = _padre
    End Sub
    Public Function getMensaje() As String
        Return Me.Mensaje
    End Function
    Public Function getError() As ErrorSELBERIX
        Return Me.miError
    End Function

    ' Convierte el archivo de entrada en un archivo con dos lineas por cordero
    ' para guiar los partos de corderos.
    Public Function Partos(ByVal origen As String) As Boolean
        ' Each line needs at least six ';' fields (farm, name, mother tag, lamb tag, birth type,
        ' birth date); a shorter line raises IndexOutOfRangeException and stops the run before
        ' anything is written.
        Dim lineas() As String = IO.File.ReadAllLines(origen)
        Dim listaPartos As New List(Of Parto)
        For Each item As String In lineas

            Dim Explo As String = item.Split(";")(0)
            Dim Nombre As String = item.Split(";")(1)
            Dim CrotalM As String = item.Split(";")(2)
            Dim CrotalC As String = item.Split(";")(3)
            Dim tipo As String = item.Split(";")(4)
            ' Slashes are stripped, so dd/mm/yyyy becomes ddmmyyyy; this form is both the grouping
            ' key and the value passed to Parto.
            Dim FechaP As String = item.Split(";")(5).Replace("/", "")
            Dim miParto As Parto = Nothing
            ' Linear search for an existing group with the same farm and date; if several report
            ' Existe, the last one wins.
            For Each item2 As Parto In listaPartos
                If item2.Existe(Explo, FechaP) = True Then
                    miParto = item2
                End If
            Next
            ' The first line seen for a farm/date pair creates its group, so listaPartos, and
            ' therefore the output rows, follow first-appearance order.
            If miParto Is Nothing Then
                miParto = New Parto(Explo, Nombre, FechaP)
                listaPartos.Add(miParto)
            End If
            ' Arguments go lamb tag first, then mother tag, then birth type.
            miParto.AñadirCordero(CrotalC, CrotalM, tipo)

        Next

        ' The fallback argument is the Documents folder; a trailing backslash is enforced before
        ' the subfolder is appended.
        Dim Destino As String = iniaccess.INIRead(My.Application.Info.DirectoryPath & "\settings.ini", "GENERAL", "Destino", My.Computer.FileSystem.SpecialDirectories.MyDocuments & "\Miveto\Unitransfer\")
        If Not Destino.EndsWith("\") Then
            Destino &= "\"
        End If
        Destino &= "SELBERIX Ganaderos\Partos\"
        If Not IO.Directory.Exists(Destino) Then
            Try
                IO.Directory.CreateDirectory(Destino)
            Catch ex As Exception
                ' The original exception is replaced, so the caller only sees this generic
                ' message.
                Throw New Exception("No se puede crear la carpeta de destino")
            End Try
        End If

        Dim cont As Integer = 0
        ' Tries the plain dated name first, then "(0)", "(1)" and so on; if today's file and "(0)"
        ' both exist, the run writes "(1)".
        Dim nombreFinal As String = Destino & Now.ToString("dd-MM-yyyy") & ".txt"
        While IO.File.Exists(nombreFinal)
            nombreFinal = Destino & Now.ToString("dd-MM-yyyy") & "(" & cont & ").txt"
            cont += 1
        End While

        ' VB arrays take an upper bound, so Count gives Count+1 slots: row 0 for the header and
        ' one row per group. For three groups, indices run from 0 to 3.
        Dim salidas(listaPartos.Count) As String
        ' The header provides birth-type, tag and sex columns for up to four lambs per row.
        salidas(0) = "MADRE|CROTAL MADRE|TIPO PARTO|FECHA PARTO|TIPO_NAC_1|CROTAL 1|SEXO 1|TIPO_NAC_2|CROTAL 2|SEXO 2|TIPO_NAC_3|CROTAL 3|SEXO 3|TIPO_NAC_4|CROTAL 4|SEXO 4"
        For posicion = 0 To listaPartos.Count - 1
            salidas(posicion + 1) = listaPartos(posicion).ToString()
        Next
        IO.File.WriteAllLines(nombreFinal, salidas)

        ' Mensaje is set before the file is opened, so an exception from Process.Start still
        ' leaves the summary in place.
        Me.Mensaje = "El proceso ha finalizado con éxito." & vbNewLine & "Total Partos = " & listaPartos.Count
        Process.Start(nombreFinal)
        Return True
    End Function

    ''' <summary>
    ''' Keeps only lines whose field 7 is "0" and turns each into a "[|...|]" record. Any exception
    ''' aborts the whole run before the destination is created, so nothing is written.
    ''' </summary>
    Public Function CrearArchivoAries(ByVal archivo As String) As Boolean

        Dim Bolo, Crotal, FInicial, Tubo, FNaci, Sexo As String
        Dim TipoId As String = "012"
        ' The breed table must be loaded before the loop because getRazaAries searches listaRazas.
        Call cargarRazasAries()

        Dim Lineas() As String = IO.File.ReadAllLines(archivo)
        Dim salida As New List(Of String)
        Dim cont As Integer = 0
        For Each linea As String In Lineas
            ' Counted before the Try and including skipped lines, so it is one-based here; the
            ' error handler subtracts one to get the zero-based row.
            cont += 1
            Try
                Dim campo() As String = linea.Split(";")
                ' Because of this filter, getEspecieAries only ever receives "0" from this method,
                ' so Especie is always "02".
                If campo(7) <> "0" Then
                    Continue For
                End If
                Bolo = Me.getBoloAries(campo(0))
                ' The tag is fields 2 and 3 joined; when that is blank, getCrotalAries tries to
                ' derive it from the raw bolo.
                Crotal = getCrotalAries(campo(0), campo(2) & campo(3))
                FInicial = campo(4).Replace("/", "")
                Dim Explo As String = "ES" & campo(6)
                ' Field 6 must be exactly 12 characters so that "ES" plus the field makes 14; the
                ' message contains "explotación", which the handler below classifies.
                If Explo.Length <> 14 Then
                    Throw New Exception("Error en la explotación (" & Explo & ").")
                End If
                Dim Especie As String = getEspecieAries(campo(7))
                Dim Raza As String = getRazaAries(campo(8))
                Tubo = Me.getTubo(campo(13), campo(14))
                FNaci = getFechaNacimientoAries(campo(11))
                Sexo = getSexoAries(campo(12))

                salida.Add("[|" & Bolo & "|" & Crotal & "|" & FInicial & "|" & TipoId & "|" & Explo & "|" & Especie & "|" & Raza & "|" & Tubo & "|" & FNaci & "|" & Sexo & "|]")
                ' Every 25th line updates the label and pumps the message queue so the form can
                ' repaint during long files.
                If cont Mod 25 = 0 Then
                    Me.oPadre.label1.Text = "Líneas procesadas : " & cont
                    Application.DoEvents()
                End If
            Catch ex As Exception
                ' Classification works on message text. "EXPLOTACI" comes from the check above and
                ' "NACIMIENTO" from getFechaNacimientoAries; breed and species errors leave
                ' miError unchanged. The rethrow keeps only the message.
                If ex.Message.ToUpper.Contains("EXPLOTACI") Then
                    ' Passes the file, the error kind, the zero-based line index, the column
                    ' number and that column's raw text.
                    Me.miError = New ErrorSELBERIX(archivo, universal.ErrorSELBERIX.tipoError.Explotacion, cont - 1, 6, linea.Split(";")(6))
                ElseIf ex.Message.ToUpper.Contains("NACIMIENTO") Then
                    Me.miError = New ErrorSELBERIX(archivo, universal.ErrorSELBERIX.tipoError.FechaNacimiento, cont - 1, 11, linea.Split(";")(11))
                End If

                Throw New Exception(ex.Message)
            End Try
        Next


        ' This uses section "general" with a fallback that has no trailing backslash, so both
        ' cases of the separator are handled explicitly below.
        Dim destino As String = iniaccess.INIRead(My.Application.Info.DirectoryPath & "\settings.ini", "general", "Destino", My.Computer.FileSystem.SpecialDirectories.MyDocuments & "\Miveto\Unitransfer")
        If destino.EndsWith("\") Then
            destino &= "SELBERIX\ARIES\"
        Else
            destino &= "\SELBERIX\ARIES\"
        End If
        If Not IO.Directory.Exists(destino) Then
            IO.Directory.CreateDirectory(destino)
        End If

        Dim numero As Integer = 0
        Dim rutaFinal As String
        ' The first pass uses the plain dated name, and later passes use "(1)", "(2)" and so on.
        ' Unlike Partos, this loop never produces "(0)".
        Do
            If numero = 0 Then
                rutaFinal = destino & Now.ToString("dd-MM-yyyy") & ".txt"
            Else
                rutaFinal = destino & Now.ToString("dd-MM-yyyy") & "(" & numero & ").txt"
            End If
            numero += 1
        Loop While IO.File.Exists(rutaFinal)

        IO.File.WriteAllLines(rutaFinal, salida.ToArray())
        Process.Start(rutaFinal)
        ' The count of input lines includes lines skipped by the species filter, while the second
        ' count is only the records written.
        Me.Mensaje = "El proceso ha finalizado con éxito." & vbNewLine & "Líneas procesadas : " & Lineas.Length & vbNewLine & "Líneas ARIES : " & salida.Count
        Return True
    End Function

    Private Sub cargarRazasAries()
        ' Each line is stored unsplit; the split happens at lookup time.
        Dim lector As New IO.StreamReader(System.AppDomain.CurrentDomain.BaseDirectory & "data\rzarand.und")
        Do Until lector.EndOfStream

            Me.listaRazas.Add(lector.ReadLine())
        Loop
        lector.Close()
    End Sub

    ''' <summary>
    ''' Case-insensitive match on the first field that returns the second field; the first matching
    ''' line wins. When no line matches, the message contains neither classifier keyword.
    ''' </summary>
    Private Function getRazaAries(ByVal _raza As String) As String
        For cont = 0 To Me.listaRazas.Count - 1
            Dim lineaActual As String() = listaRazas(cont).Split(";")
            If lineaActual(0).ToUpper() = _raza.ToUpper() Then
                Return lineaActual(1)
            End If
        Next
        Throw New Exception("No se encuentra la raza " & _raza)
    End Function


    Private Function getBoloAries(ByVal _bolo As String) As String

        ' A 23-character bolo is returned as is. A 15-character bolo gets one of two fixed
        ' 8-character prefixes, chosen by whether it starts with "724", which brings it to 23
        ' characters. Any other length passes through unchanged.
        If _bolo.Length = 23 Then
            ' Se devuelve el bolo completo.
            Return _bolo
        ElseIf _bolo.Length = 15 Then
            ' Se devuelve el bolo añadiendo proviene del propio sistema y pais de procedencia
            If _bolo.StartsWith("724") Then
                Return "10040000" & _bolo
            Else
                Return "10000000" & _bolo
            End If
        Else
            Return _bolo
        End If

    End Function

    Private Function getCrotalAries(ByVal _bolo As String, ByVal _crotal As String) As String
        ' A non-blank tag is always returned unchanged; derivation is only attempted when the tag
        ' is blank.
        If _crotal.Trim() = "" Then
            ' Si está en blanco compruebo si el bolo le puedo sacr el crotal
            If _bolo.Length = 23 Then
                'Ej. 10040000000724000001125 ==> ES000001125
                If _bolo.Substring(8).StartsWith("724") Then
                    Return "ES" & _bolo.Substring(11)
                Else
                    Return _crotal
                End If
            ElseIf _bolo.Length = 15 Then
                'Ej. 724000001125 ==> ES000001125
                If _bolo.StartsWith("724") Then
                    ' For a 15-character bolo, the first three characters are dropped, leaving
                    ' "ES" plus the remaining 12.
                    Return "ES" & _bolo.Substring(3)
                Else
                    Return _crotal
                End If
            Else
                Return _crotal
            End If
        Else
            Return _crotal
        End If
    End Function

    Private Function getFechaIDAries(ByVal _fecha As String) As String
        Try
            ' Date.Parse follows the current culture; any failure becomes a fixed message.
            Dim Fecha As Date = Date.Parse(_fecha)
            Return Fecha.ToString("ddMMyyyy")
        Catch ex As Exception
            Throw New Exception("Error en la fecha de identificación.")
        End Try
    End Function

    Private Function getFechaNacimientoAries(ByVal _fecha As String) As String
        Try
            Dim Fecha As Date = Date.Parse(_fecha)
            ' Produces the month and a two-digit year as four characters. The failure message
            ' contains "nacimiento", which both converters classify as FechaNacimiento.
            Return Fecha.ToString("MMyy")
        Catch ex As Exception
            Throw New Exception("Error en la fecha de nacimiento.")
        End Try
    End Function

    Private Function getEspecieAries(ByVal _especie As String) As String
        ' "0" maps to "02" and "1" maps to "03"; any other value throws a message with no
        ' classifier keyword.
        If _especie = "0" Then
            Return "02"
        ElseIf _especie = "1" Then
            Return "03"
        Else
            Throw New Exception("Error en la especie.")
        End If
    End Function

    Public Function getTubo(_letras As String, _numero As String) As String
        Dim Tubo As String
        Try
            ' Pads numeric parts to at least four digits, so "AB" and "7" give "AB0007" while
            ' "12345" stays "AB12345". A non-numeric or overflowing part falls back to plain
            ' concatenation.
            Tubo = _letras & Integer.Parse(_numero).ToString("0000")
        Catch ex As Exception
            Tubo = _letras & _numero
        End Try

        Return Tubo
    End Function

    Public Function getSexoAries(ByVal _Sexo As String) As String
        Try
            ' Only an exact uppercase "H" gives "02"; anything else, including "h" or an empty
            ' string, gives "01".
            If _Sexo = "H" Then
                Return "02"
            Else
                Return "01"
            End If
        Catch ex As Exception

        End Try
    End Function

    ''' <summary>
    ''' Converts every line, with no species filter, into 15 ';'-terminated fields. It returns False
    ''' without writing anything only when the input has no lines, because any bad line throws
    ''' instead.
    ''' </summary>
    Public Function CrearFicheroAndalucia(ByVal archivo As String) As Boolean
        Dim Lineas() As String = IO.File.ReadAllLines(archivo)
        Dim Salida As New List(Of String)
        Dim cont As Integer = 0
        For Each linea As String In Lineas
            Try

                Dim id As String = getID(linea.Split(";")(0))
                Dim Iden_elec As String = getIden_elec(linea.Split(";")(0)).ToUpper()
                Dim Pais As String = getPais(linea.Split(";")(0))
                Dim NumExplo As String = getNumExplo(linea.Split(";")(6))
                ' Checked before the two Date.Parse calls below, so unparsable dates surface with
                ' ComprobarFechas's message, which the handler classifies as a birth-date error.
                ComprobarFechas(linea.Split(";")(11), linea.Split(";")(4))
                ' Output dates use the ISO yyyy-MM-dd form regardless of the input culture.
                Dim FNaci As String = Date.Parse(linea.Split(";")(11)).ToString("yyyy-MM-dd")
                Dim FId As String = Date.Parse(linea.Split(";")(4)).ToString("yyyy-MM-dd")
                Dim Espe As String = getEspecie(linea.Split(";")(0))
                Dim Espe_ID As String = getEspe_ID(linea.Split(";")(7))
                Dim Dupli As String = getDupli(linea.Split(";")(0))
                Dim Raza As String = getRaza(linea.Split(";")(7), linea.Split(";")(8), linea.Split(";")(9))
                Dim Tipo_Iden As String = getTipo_Iden(linea.Split(";")(10))
                Dim Tec As String = getTec(linea.Split(";")(5))
                Dim Crot As String = linea.Split(";")(2) & linea.Split(";")(3)
                Dim sexo2 = getSexo(linea.Split(";")(12))
                Dim cebo2 = ""

                Salida.Add(id & ";" & _
                    Iden_elec & ";" & _
                    Pais & ";" & _
                    NumExplo & ";" & _
                    FNaci & ";" & _
                    FId & ";" & _
                    Espe & ";" & _
                    Espe_ID & ";" & _
                    Dupli & ";" & _
                    Raza & ";" & _
                    Tipo_Iden & ";" & _
                    Tec & ";" & _
                    Crot & ";" & _
                    sexo2 & ";" & _
                    cebo2 & ";")

                ' Incremented only after a successful Add, so in the handler cont is the
                ' zero-based index of the failing line.
                cont += 1
                If cont Mod 50 = 0 Then
                    Me.oPadre.label1.Text = "Líneas procesadas : " & cont
                    Application.DoEvents()
                End If
            Catch ex As Exception
                ' The first matching keyword wins. "EXPLOTACI" comes from getNumExplo, "NIF" from
                ' any getTec message (all contain "CIF/NIF") and "NACIMIENTO" from
                ' ComprobarFechas; chip, breed, species, sex and id-type errors are not
                ' classified.
                If ex.Message.ToUpper.Contains("EXPLOTACI") Then
                    Me.miError = New ErrorSELBERIX(archivo, universal.ErrorSELBERIX.tipoError.Explotacion, cont, 6, linea.Split(";")(6))
                ElseIf ex.Message.ToUpper.Contains("NIF") Then
                    Me.miError = New ErrorSELBERIX(archivo, universal.ErrorSELBERIX.tipoError.DNI, cont, 5, linea.Split(";")(5))
                ElseIf ex.Message.ToUpper.Contains("NACIMIENTO") Then
                    Me.miError = New ErrorSELBERIX(archivo, universal.ErrorSELBERIX.tipoError.FechaNacimiento, cont, 11, linea.Split(";")(11))
                End If

                Throw New Exception(ex.Message)
            End Try
        Next
        If Salida.Count > 0 Then
            ' The header is inserted only after conversion, so it is counted in Salida.Count.
            Salida.Insert(0, "ID;Iden_elec;Pais;NumExplo;FNaci;FId;Espe;Espe_ID;Dupli;Raza;Tipo_Iden;Tec;Cr;Sexo;Cebo;")

            Dim destino As String = iniaccess.INIRead(My.Application.Info.DirectoryPath & "\settings.ini", "general", "Destino", My.Computer.FileSystem.SpecialDirectories.MyDocuments & "\Miveto\Unitransfer")
            If destino.EndsWith("\") Then
                destino &= "SELBERIX\Andalucía\"
            Else
                destino &= "\SELBERIX\Andalucía\"
            End If
            If Not IO.Directory.Exists(destino) Then
                IO.Directory.CreateDirectory(destino)
            End If

            Dim numero As Integer = 0
            Dim rutaFinal As String
            Do
                If numero = 0 Then
                    rutaFinal = destino & Now.ToString("dd-MM-yyyy") & ".txt"
                Else
                    rutaFinal = destino & Now.ToString("dd-MM-yyyy") & "(" & numero & ").txt"
                End If
                numero += 1
            Loop While IO.File.Exists(rutaFinal)

            IO.File.WriteAllLines(rutaFinal, Salida.ToArray())
            Process.Start(rutaFinal)
            ' Salida.Count includes the header, so it is one more than the number of converted
            ' lines.
            Me.Mensaje = "El proceso ha finalizado con éxito." & vbNewLine & "Líneas procesadas : " & Lineas.Length & vbNewLine & "Líneas SIGGAN : " & Salida.Count
            Return True
        Else
            Return False
        End If
    End Function

    Public Function LeeXml(ByVal _lista As String, ByVal _Nodo As String) As String
        Dim documento As New Xml.XmlDocument()
        ' With no resolver, loading does not fetch external entities or DTDs.
        documento.XmlResolver = Nothing
        documento.Load(System.AppDomain.CurrentDomain.BaseDirectory & "\definiciones\andalucia.xml")
        ' Each call reloads andalucia.xml and selects the nodes at /Guia/ followed by the
        ' requested path; if nothing matches, the result is "".
        Dim nodos As Xml.XmlNodeList = documento.SelectNodes("/Guia/" & _lista)
        Dim resultado As String = ""
        Dim posicion As Integer = 0
        For Each nodo As Xml.XmlNode In nodos
            Try
                ' The search scans children until one's name matches _Nodo, ignoring case, and
                ' takes its text. Once resultado is set, the loop condition is false for every
                ' later node, so the first node with a match decides. Running past the last child
                ' throws and is reported below.
                Do While resultado = ""
                    If nodo.ChildNodes.Item(posicion).Name.ToUpper() = _Nodo.ToUpper() Then
                        resultado = nodo.ChildNodes.Item(posicion).InnerText
                    End If
                    posicion += 1
                Loop
            Catch ex As Exception
                If _lista = "Razas/O" Or _lista = "Razas/C" Then
                    ' "Razas/O" or "Razas/C" is trimmed to "Razas" so the message names the field
                    ' group.
                    _lista = _lista.Substring(0, _lista.Length - 2)
                End If
                Throw New Exception("Error en el campo " & _lista)
            End Try
        Next
        Return resultado
    End Function

    Private Function getID(ByVal Bolo As String) As String
        ' These bolo slicers expect the 23-character layout that convierte_hex also parses: index
        ' 1 is the duplicate flag, indices 2–3 the species, 7–10 four characters, and 11 onward
        ' the 12-character variable part.
        Return Bolo.Substring(11)
    End Function

    Private Function getIden_elec(ByVal Bolo As String) As String
        Return Me.convierte_hex(Bolo)
    End Function

    Private Function getPais(ByVal Bolo As String) As String
        Return Bolo.Substring(7, 4)
    End Function

    Private Function getNumExplo(ByVal _explo As String) As String
        ' The value must be exactly 12 characters and its first five must be a known municipality;
        ' otherwise the "explotación" message is thrown and classified by the caller.
        If _explo.Length = 12 Then
            If Me.ExisteMunicipio(_explo) Then
                Return "ES" & _explo
            End If
        End If
        Throw New Exception("Error en el número de explotación(" & _explo & ")")
    End Function

    Private Function ExisteMunicipio(ByVal _explo As String) As Boolean
        If Me.Municipios Is Nothing Then Call Me.CargaMunicipios()

        ' Compares the first five characters against whole file lines exactly, with no trimming
        ' and case-sensitive.
        If Me.Municipios.Contains(_explo.Substring(0, 5)) Then
            Return True
        Else
            Return False
        End If
    End Function

    Private Sub CargaMunicipios()
        If Not Me.Municipios Is Nothing Then Me.Municipios = Nothing
        Me.Municipios = New List(Of String)

        ' The file is read once per load; each line becomes one entry as is.
        Dim Municipios As String() = IO.File.ReadAllLines(System.AppDomain.CurrentDomain.BaseDirectory & "\data\munand.und")
        For Each item As String In Municipios
            Me.Municipios.Add(item)
        Next
    End Sub

    Private Sub ComprobarFechas(ByVal _FNacimiento As String, ByVal _FIdentificacion As String)
        Try
            Dim FNac As Date = Date.Parse(_FNacimiento)
            Dim FIden As Date = Date.Parse(_FIdentificacion)
            ' The birth date must be strictly earlier; equal dates are rejected too.
            If Date.Compare(FNac, FIden) >= 0 Then
                Throw New Exception("La fecha de nacimiento ha de ser anterior a la de identificación.")
            End If
        Catch ex As Exception
            Dim Mensaje As String
            ' The ordering error thrown inside the Try lands in this Catch, so it is recognised by
            ' its text and kept; parse failures get the generic message. Both messages contain
            ' "nacimiento".
            If ex.Message = "La fecha de nacimiento ha de ser anterior a la de identificación." Then
                Mensaje = ex.Message
            Else
                Mensaje = "Error en la fecha de nacimiento y/o de identificación"

            End If
            ' The raw failing pair is stored in varios before throwing, so code that reads those
            ' fields sees the inputs that failed.
            varios._FechaNac = _FNacimiento
            varios._FechaIde = _FIdentificacion
            Throw New Exception(Mensaje)

        End Try

    End Sub


    Private Function getEspecie(ByVal Bolo As String) As String
        Return Bolo.Substring(2, 2)
    End Function

    Private Function getEspe_ID(ByVal _Especie As String) As String
        ' The mapping here is "0" to "3" and "1" to "2", unlike getEspecieAries.
        If _Especie = "0" Then
            Return "3"
        ElseIf _Especie = "1" Then
            Return "2"
        Else
            Throw New Exception("La especie introducida no existe.")
        End If
    End Function

    Private Function getDupli(ByVal Bolo As String) As String
        Return Bolo.Substring(1, 1)
    End Function

    Private Function getRaza(ByVal Especie As String, ByVal RazaO As String, ByVal RazaC As String) As String
        ' The species code decides the column: "0" uses the ovine breed in field 8 and "1" the
        ' caprine breed in field 9.
        If Especie = "0" Then
            Return Me.getRazaOvino(RazaO)
        ElseIf Especie = "1" Then
            Return Me.getRazaCaprino(RazaC)
        Else
            Throw New Exception("Error en raza")
        End If
    End Function

    Private Function getRazaOvino(ByVal _Raza As String) As String
        ' Rereads rzando.und on each call and returns the second field of the first
        ' case-insensitive match, closing the reader before returning.
        Dim lector As New IO.StreamReader(System.AppDomain.CurrentDomain.BaseDirectory & "\Data\rzando.und")
        Do Until lector.EndOfStream
            Dim campos() As String = lector.ReadLine().Split(";")
            If campos(0).ToUpper = _Raza.ToUpper Then
                If campos(1) = "15" Then Me.OvPuras = True
                If campos(1) = "16" Then Me.OvMestiza = True
                lector.Close()
                Return campos(1)
            End If
        Loop
        lector.Close()
        ' The unmatched raw breed is stored in varios before the error is thrown.
        varios._RazaAntigua = _Raza
        Throw New Exception("La raza ovina " & _Raza.ToUpper & " no existe.")

    End Function

    Private Function getRazaCaprino(ByVal _Raza As String) As String
        ' Same lookup over rzandc.und, where codes "9" and "8" set the caprine flags.
        Dim lector As New IO.StreamReader(System.AppDomain.CurrentDomain.BaseDirectory & "\Data\rzandc.und")
        Do Until lector.EndOfStream
            Dim campos() As String = lector.ReadLine().Split(";")
            If campos(0).ToUpper = _Raza.ToUpper Then
                If campos(1) = "9" Then Me.CbMestiza = True
                If campos(1) = "8" Then Me.CbPuras = True
                lector.Close()
                Return campos(1)
            End If
        Loop
        lector.Close()
        varios._RazaAntigua = _Raza
        Throw New Exception("La raza caprina " & _Raza.ToUpper & " no existe.")

    End Function

    Private Function getTipo_Iden(ByVal _TID As String) As String
        ' The value of field 10 is used as the child element name under /Guia/Tipo_Iden.
        Return LeeXml("Tipo_Iden", _TID)
    End Function


    Private Function getTec(ByVal _DNI As String) As String
        Dim call_tec As String = _DNI
        ' Only this emptiness test trims the value. A leading space makes the first character
        ' neither a letter nor a digit, so both branches are skipped and the value is returned
        ' unchanged.
        If Trim(call_tec) = "" Then
            Throw New Exception("Error en el CIF/NIF del veterinario. No ha sido introducido")
        ElseIf Char.IsLetter(call_tec.Substring(0, 1)) Then
            ' Estudiamos el caso del cif
            If call_tec.Length = 9 Then
                call_tec &= "0"
            ElseIf call_tec.Length = 10 Then

            Else
                varios._DNIAntiguo = _DNI
                Throw New Exception("Error en CIF/NIF del veterinario(" & call_tec & ").")
            End If
            If Not nif.Verificar_CIF(call_tec, "") Then
                varios._DNIAntiguo = _DNI
                Throw New Exception("Error en el CIF/NIF del veterinario(" & call_tec & ").")
            End If
        ElseIf Char.IsNumber(call_tec.Substring(0, 1)) Then

            ' Estudiamos el caso del nif
            If call_tec.Length = 9 Or call_tec.Length = 8 Then
                Do Until call_tec.Length = 10
                    call_tec = "0" & call_tec
                Loop

            ElseIf call_tec.Length = 10 Then
            Else
                varios._DNIAntiguo = _DNI
                Throw New Exception("Error en CIF/NIF del veterinario(" & call_tec & ").")
            End If
            If Not nif.Verificar_NIF(call_tec, "") Then
                varios._DNIAntiguo = _DNI
                Throw New Exception("Error en el CIF/NIF del veterinario(" & call_tec & ").")
            End If
        End If
        Return call_tec
    End Function

    Private Function getSexo(ByVal _Sexo As String) As String
        ' Case-insensitive and strict: only M and H are accepted, and the error message has no
        ' classifier keyword.
        If _Sexo.ToUpper() = "M" Then
            Return "01"
        ElseIf _Sexo.ToUpper() = "H" Then
            Return "02"
        Else
            Throw New Exception("El sexo introducido no es válido")
        End If
    End Function


    Private Function convierte_hex(ByVal entrada As String) As String

        'Esta funcion convierte identificadores electrónicos de ovinos/caprinos SIGGAN a HEXADECIMAL
        Dim bin_string As String = ""
        Dim parteAlta As UInt32 = 0
        Dim parteBaja As UInt32 = 0
        Dim identificador_hex As String = ""

        Try
            Dim lateraliadad As String = entrada.Substring(0, 1)
            Dim duplicidad As String = entrada.Substring(1, 1)
            Dim especie As String = entrada.Substring(2, 2)
            Dim codigo_raza As String = entrada.Substring(4, 2)
            Dim categoria As String = entrada.Substring(6, 1)
            Dim codigo_fabricante As String = entrada.Substring(7, 4)
            ' The field widths 1+3+5+6+1+10 give 26 header bits; adding the 38-bit variable part
            ' makes exactly 64 bits for the two 32-bit halves below.
            bin_string = Bin.Conversion.IntToBin(CInt(lateraliadad), 1)
            bin_string &= Bin.Conversion.IntToBin(CInt(duplicidad), 3)
            bin_string &= Bin.Conversion.IntToBin(CInt(especie), 5)
            bin_string &= Bin.Conversion.IntToBin(CInt(codigo_raza), 6)
            bin_string &= Bin.Conversion.IntToBin(CInt(categoria), 1)
            bin_string &= Bin.Conversion.IntToBin(CInt(codigo_fabricante), 10)
            Dim parte_variable As String = Me.ToBinary(entrada.Substring(11, 12))
            Do While parte_variable.Length < 38
                parte_variable = "0" & parte_variable
            Loop
            ' A 12-digit number needs more than 38 bits once it exceeds 274877906943, and such
            ' numbers end up here.
            If parte_variable.Length > 38 Then
                Throw New Exception("Error en el número de microchip")
            End If
            bin_string &= parte_variable

            parteAlta = Convert.ToUInt32(bin_string.Substring(0, 32), 2)
            parteBaja = Convert.ToUInt32(bin_string.Substring(32, 32), 2)
            ' Convert.ToString with base 16 gives lowercase digits without padding, so each half
            ' is left-padded to 8 for a 16-digit result; the caller uppercases it.
            identificador_hex = Convert.ToString(parteAlta, 16)
            Do While identificador_hex.Length < 8
                identificador_hex = "0" & identificador_hex
            Loop
            Dim identificador_hex2 As String = Convert.ToString(parteBaja, 16)
            Do While identificador_hex2.Length < 8
                identificador_hex2 = "0" & identificador_hex2
            Loop
            identificador_hex = identificador_hex & identificador_hex2

            Return identificador_hex

        Catch ex As Exception
            ' Every failure, including non-numeric fields or short input, collapses into this
            ' single unclassified message.
            Throw New Exception("Error en el número de microchip")
        End Try

    End Function

    Public Function ToBinary(cadena As String) As String
        Dim dato As UInt64
        Dim resultado As String
        ' Convert.ToUInt64 throws on non-digit input. The loop then takes the low bit by comparing
        ' the half with its integer part and stops when the value reaches zero: 6 gives "110", and
        ' "0" gives "0".
        dato = Convert.ToUInt64(cadena)
        Do
            resultado = IIf(dato / 2 <> Int(dato / 2), 1, 0) & resultado
            dato = Int(dato / 2)
        Loop While dato


        Return resultado
    End Function

    ''' <summary>
    ''' Each line with a non-blank field 17 adds that many lambs, numbered by a running total, to
    ''' the group for its farm and its field 4 date; the output is built exactly as in Partos.
    ''' </summary>
    Public Function PartosTecnicos(origen As String)
        Dim lineas() As String = IO.File.ReadAllLines(origen)
        Dim listaPartos As New List(Of Parto)
        ' The running number starts at 1 and is shared across the whole file, so lines with 2 and
        ' then 3 lambs get numbers 1–2 and 3–5.
        Dim total As Integer = 1
        For Each item As String In lineas


            If item.Split(";")(17) = "" Then
                Continue For
            End If
            Dim Explo As String = item.Split(";")(0)
            Dim Nombre As String = item.Split(";")(1)
            Dim CrotalM As String = item.Split(";")(17)
            Dim FechaP As String = item.Split(";")(4).Replace("/", "")
            Dim tipo As String = "N"
            Dim Sexo As String = "H"


            Dim miParto As Parto = Nothing
            For Each item2 As Parto In listaPartos
                If item2.Existe(Explo, FechaP) = True Then
                    miParto = item2
                End If
            Next
            If miParto Is Nothing Then
                miParto = New Parto(Explo, Nombre, FechaP)
                listaPartos.Add(miParto)
            End If
            ' Integer.Parse throws on a non-numeric count, and that exception propagates uncaught.
            For i = 0 To Integer.Parse(item.Split(";")(17)) - 1
                miParto.AñadirCordero(total, tipo, Sexo)
                total += 1
            Next


        Next

        Dim Destino As String = iniaccess.INIRead(My.Application.Info.DirectoryPath & "\settings.ini", "GENERAL", "Destino", My.Computer.FileSystem.SpecialDirectories.MyDocuments & "\Miveto\Unitransfer\")
        If Not Destino.EndsWith("\") Then
            Destino &= "\"
        End If
        Destino &= "SELBERIX Ganaderos\Partos\"
        If Not IO.Directory.Exists(Destino) Then
            Try
                IO.Directory.CreateDirectory(Destino)
            Catch ex As Exception
                Throw New Exception("No se puede crear la carpeta de destino")
            End Try
        End If

        Dim cont As Integer = 0
        Dim nombreFinal As String = Destino & Now.ToString("dd-MM-yyyy") & ".txt"
        While IO.File.Exists(nombreFinal)
            nombreFinal = Destino & Now.ToString("dd-MM-yyyy") & "(" & cont & ").txt"
            cont += 1
        End While

        Dim salidas(listaPartos.Count) As String
        salidas(0) = "MADRE|CROTAL MADRE|TIPO PARTO|FECHA PARTO|TIPO_NAC_1|CROTAL 1|SEXO 1|TIPO_NAC_2|CROTAL 2|SEXO 2|TIPO_NAC_3|CROTAL 3|SEXO 3|TIPO_NAC_4|CROTAL 4|SEXO 4"
        For posicion = 0 To listaPartos.Count - 1
            salidas(posicion + 1) = listaPartos(posicion).ToString()
        Next
        IO.File.WriteAllLines(nombreFinal, salidas)

        Me.Mensaje = "El proceso ha finalizado con éxito." & vbNewLine & "Total Partos = " & listaPartos.Count
        Process.Start(nombreFinal)
        Return True
    End Function
End Class

''' <summary>
''' Converts a semicolon-separated source file, plus a companion log read by buscaPartos and
''' BajasCorderos, into three bracketed, pipe-separated text files: births, removals and lamb
''' removals. Each file gets a header row first and a "[CSWORK]" line last. convertir goes through
''' the source once. It adds a births row when field 4 is set and a removal row when field 6 is set.
''' It then takes the lamb rows from BajasCorderos and writes all three files into a dated JALDEVIO
''' folder under the configured destination. getResultado returns Nothing until convertir has
''' finished.
''' </summary>
Public Class JALDEVIO
    Private padre As conversiones
    Private origen, resultado As String
    ''' <summary>
    ''' Codes 0 to 6 map to themselves, and 7, 8, 9 and 10 map to 9, 10, 11 and 13. A non-numeric
    ''' value is caught and gives 0. An integer outside 0 to 10 matches no Case, so the function
    ''' ends and returns the Integer default of 0.
    ''' </summary>
    Private Function Bajas(Valor As String) As Integer
        Try
            Select Case Integer.Parse(Valor)

                Case 0
                    Return 0
                Case 1
                    Return 1
                Case 2
                    Return 2
                Case 3
                    Return 3
                Case 4
                    Return 4
                Case 5
                    Return 5
                Case 6
                    Return 6
                Case 7
                    Return 9
                Case 8
                    Return 10
                Case 9
                    Return 11
                Case 10
                    Return 13
            End Select
        Catch ex As Exception
            Return 0
        End Try
    End Function
    ''' <summary>
    ''' The value is upper-cased before matching. Unmatched text returns the Integer default of 0,
    ''' the same result as "DESCONOCID".
    ''' </summary>
    Private Function Nacimientos(valor As String) As Integer
        Select Case valor.ToUpper
            Case "DESCONOCID"
                Return 0
            Case "SIMPLE"
                Return 1
            Case "DOBLE"
                Return 2
            Case "TRIPLE"
                Return 3
            Case "CUADRUPLE"
                Return 4
            Case "QUINTUPLE"
                Return 5
            Case "ABORTO"
                Return 6
            Case "ABORTO DOB"
                Return 7
            Case "ABORTO TRI"
                Return 8
            Case "ABORTO CUA"
                Return 9
            Case "ABORTO QUI"
                Return 10
        End Select

    End Function
    ''' <summary>
    ''' Parsing follows the current culture. In a day-first culture "05/03/2021" becomes "05032021".
    ''' An unparseable value returns Nothing, which concatenates as an empty field.
    ''' </summary>
    Private Function cambiofecha(valor As String) As String
        Try
            Return Date.Parse(valor).ToString("ddMMyyyy")
        Catch ex As Exception
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Reads the companion log, whose path is the source path with ".txt" replaced by " log.txt".
    ''' Each slot holds one offspring as two fields ending in "|", matching the header's sex and
    ''' transitory tag pairs. Slots are padded with "A||" up to the birth type count, then with
    ''' "||". For example, type 2 with one log match gives "S|T|", "A||", "||", "|". Any exception
    ''' is passed on to the caller.
    ''' </summary>
    Private Function buscaPartos(madre As String, tipoParto As Integer) As String()

        Dim abortos(4) As String
        Dim x = 0
        Try
            Dim lineas() = System.IO.File.ReadAllLines(RutaDelLog(origen))

            For Each linea In lineas
                Dim trozos = linea.Split(";")
                If trozos(0) = madre Then
                    abortos(x) = trozos(2) & "|" & trozos(1) & "|"
                    x += 1
                End If
            Next
            ' Pads with "A||" until the slot count reaches the birth type, stopping at four slots,
            ' the most the births row holds.
            Do While x < tipoParto And x < 4
                abortos(x) = "A||"
                x += 1
            Loop
            For x = x To 3
                abortos(x) = "||"
            Next
            abortos(3) = abortos(3).Substring(0, abortos(3).Length - 1)
            Return abortos
        Catch ex As Exception
            Throw
        End Try


    End Function
    ''' <summary>
    ''' Walks the log from its last line to its first, so rows come out in reverse log order. Only
    ''' lines whose field 5 (removal date) is set produce a row: field 1 as the tag, the formatted
    ''' date, the Bajas code of field 3 and field 4 as observations.
    ''' </summary>
    Private Function BajasCorderos() As String()
        Dim lineas() = System.IO.File.ReadAllLines(RutaDelLog(origen))
        ' The size fits the header, at most one row per log line and the terminator. Resize then
        ' keeps only the filled part.
        Dim listaBajas(lineas.Length + 2) As String
        Dim cont As Integer = 1
        listaBajas(0) = "[CROTAL TRANS.|FECHA BAJA|DESTINO|OBSERVACIONES]"
        For x = lineas.Length - 1 To 0 Step -1
            Dim trozos = lineas(x).Split(";")
            If trozos(5) <> "" Then
                Dim linea = "[" & trozos(1) & "|" & cambiofecha(trozos(5)) & "|" & Bajas(trozos(3)) & "|" & trozos(4) & "]"
                listaBajas(cont) = linea
                cont += 1
            End If
        Next
        listaBajas(cont) = "[CSWORK]"
        Array.Resize(listaBajas, cont + 1)
        Return listaBajas
    End Function
    Public Function getResultado() As String
        Return resultado
    End Function
    Public Function convertir() As Boolean

        ' Index 0 of each array holds its header, so the counters n and m start at 1. Each array
        ' is sized for the header, at most one row per line and the terminator.
        Dim partos(0), listaBajas(0) As String
        Dim n As Integer = 1
        Dim m As Integer = 1
        Dim min As Integer = 1
        Dim lineas As String() = System.IO.File.ReadAllLines(origen)
        Array.Resize(partos, lineas.Length + 2)
        Array.Resize(listaBajas, lineas.Length + 2)
        partos(0) = "[IDEO|Fecha Parto|Modo Nacimiento|Sexo Cria 1|Cr.Transitorio 1|Sexo Cria 2|Cr.Transitorio 2|Sexo Cria 3|Cr.Transitorio 3|Sexo Cria 4|Cr.Transitorio 4]"
        listaBajas(0) = "[IDEO|FECHA BAJA|MOTIVO BAJA]"
        Dim cont As Integer = 0
        For Each linea In lineas
            cont += 1
            ' Progress is shown and DoEvents runs only on every fiftieth line.
            If cont Mod 50 = 0 Then
                padre.label1.Text = "Procesando línea: " & cont
                Application.DoEvents()
            End If
            Dim trozos = linea.Split(";")

            Dim identificador = trozos(0)
            ' A 23-character identifier gets an "A" prefix. A 15-character one gets "A0000000" if
            ' it starts with "9" and "A0040000" otherwise, so both become 23 characters. Any other
            ' length is kept as it is.
            If identificador.Length = 23 Then
                identificador = "A" & identificador
            ElseIf identificador.Length = 15 Then
                If identificador.StartsWith("9") Then
                    identificador = "A0000000" & identificador
                Else
                    identificador = "A0040000" & identificador
                End If
            Else
                '1711120NHA0009880 Ej valido
                'AES12800101700855 Ej valido
            End If

            If trozos(4) <> "" Then
                Dim fechaparto = cambiofecha(trozos(4))
                Dim tipoParto = Nacimientos(trozos(3))
                ' buscaPartos matches log lines against the raw field 0, not the normalized
                ' identifier.
                Dim abortos = buscaPartos(trozos(0), tipoParto)
                ' For birth type 2 with one log match, the row reads "[ID|date|2|S|T|A|||||]",
                ' which gives the header's eleven fields because buscaPartos drops the last "|" of
                ' its fourth slot.
                Dim partolinea As String = "[" & identificador & "|" & fechaparto & "|" & tipoParto & "|" & abortos(0) & abortos(1) & abortos(2) & abortos(3) & "]"
                partos(n) = partolinea
                n += 1
            End If
            If trozos(6) <> "" Then
                Dim fechabaja = cambiofecha(trozos(6))
                Dim motivobaja = Bajas(trozos(5))
                Dim bajalinea As String = "[" & identificador & "|" & fechabaja & "|" & motivobaja & "]"
                listaBajas(m) = bajalinea
                m += 1
            End If

        Next
        ' Each terminator sits right after the last row, and the Resize calls before writing drop
        ' the unused slots that follow it.
        listaBajas(m) = "[CSWORK]"
        partos(n) = "[CSWORK]"
        Dim listaCorderos() As String = BajasCorderos()
        Dim archivos(2) As String
        Dim destino = iniaccess.INIRead(My.Application.Info.DirectoryPath & "\settings.ini", "GENERAL", "Destino", My.Computer.FileSystem.SpecialDirectories.MyDocuments & "\Miveto\Unitransfer\")
        If destino.EndsWith("\") Then
            ' The folder is named by day, so runs on the same day share it and rely on the " (n)"
            ' suffixes below to avoid overwriting earlier files.
            destino &= "JALDEVIO\" & Now.ToString("dd-MM-yyyy") & "\"
        Else
            destino &= "\JALDEVIO\" & Now.ToString("dd-MM-yyyy") & "\"
        End If
        If Not System.IO.Directory.Exists(destino) Then
            System.IO.Directory.CreateDirectory(destino)
        End If
        Dim partosURL As String = destino & "Partos.txt"
        Dim contador As Integer = 0
        ' The first free name wins: "Partos.txt", then "Partos (1).txt", "Partos (2).txt" and so
        ' on.
        While System.IO.File.Exists(partosURL)
            contador += 1
            partosURL = destino & "Partos (" & contador & ").txt"
        End While
        archivos(0) = partosURL
        Array.Resize(partos, n + 1)
        System.IO.File.WriteAllLines(partosURL, partos)
        Dim bajasURL As String = destino & "Bajas.txt"
        contador = 0
        While System.IO.File.Exists(bajasURL)
            contador += 1
            bajasURL = destino & "Bajas (" & contador & ").txt"
        End While
        archivos(1) = bajasURL
        Array.Resize(listaBajas, m + 1)
        System.IO.File.WriteAllLines(bajasURL, listaBajas)
        Dim bajascorderosURL As String = destino & "Bajas Corderos.txt"
        contador = 0
        While System.IO.File.Exists(bajascorderosURL)
            contador += 1
            bajascorderosURL = destino & "Bajas Corderos (" & contador & ").txt"
        End While
        archivos(2) = bajascorderosURL
        System.IO.File.WriteAllLines(bajascorderosURL, listaCorderos)
        Dim cont2 As Integer = 0
        ' Each file is opened with its default application. Failures are swallowed and cont2
        ' counts only the files that opened, so "Total archivos" can be lower than the three files
        ' written.
        For Each archivo In archivos
            Try
                Process.Start(archivo)
                cont2 += 1
            Catch ex As Exception

            End Try

        Next
        resultado = "Proceso finalizado con éxito." & vbNewLine & "Líneas procesadas: " & lineas.Length.ToString & vbNewLine & "Total archivos: " & cont2
        Return True
    End Function
    Public Sub New(_padre As conversiones, ruta As String)
        padre = _padre
        origen = ruta
    End Sub
End Class

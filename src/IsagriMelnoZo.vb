''' <summary>
''' Converts a semicolon-separated file of mother records, plus an optional companion log of
''' offspring records, into dated text files grouped by species and by kind of record, then opens
''' each file it wrote. AdaptarFichero drives the whole run. It reads the output root from
''' settings.ini and collects exit rows from the source. When RutaDelLog(origen) names an existing
''' file, it asks the user for a letter through a dialog and collects births and exits from that
''' log. Especie, Causa and getCliente translate text codes, and BuscarDatosMadre rereads the source
''' to find a row by its first column. All files are written only after both scans finish, so an
''' exception thrown during a scan leaves no output.
''' </summary>
Public Class IsagriMelnoZo

    Private oPadre As conversiones

    Public Sub New(ByVal padre As conversiones)
        oPadre = padre
    End Sub

    Public Function AdaptarFichero(ByVal origen As String) As String

        Dim destino As String
        ' The output root comes from the Destino key in the GENERAL section of settings.ini beside
        ' the executable, with a folder under My Documents as the default when the key is absent.
        Dim destinoini As String = iniaccess.INIRead(My.Application.Info.DirectoryPath & "\settings.ini", "GENERAL", "Destino", My.Computer.FileSystem.SpecialDirectories.MyDocuments & "\Miveto\Unitransfer")
        ' Guarantees exactly one separator before the subfolder: both "C:\Out\" and "C:\Out"
        ' become "C:\Out\ISAGRI\".
        If destinoini.EndsWith("\") Then : destino = destinoini & "ISAGRI\" : Else : destino = destinoini & "\ISAGRI\" : End If
        If Not IO.Directory.Exists(destino) Then IO.Directory.CreateDirectory(destino)

        ' Each source line is split on ";" and read by index. Every row needs at least 10 fields.
        ' A row with an exit date also needs an 11th field, and a 12th when that 11th is
        ' non-empty, because And evaluates both sides. A shorter row throws.
        Dim lector As New IO.StreamReader(origen)
        Dim LineasSalidasOvino As New ArrayList
        Dim LineasSalidasCaprino As New ArrayList
        ' Counts lines from the source and the log together and is reported in the returned
        ' message.
        Dim lineascontador As Integer = 0

        Dim ficheros As New ArrayList
        Dim fichero_log As String

        While Not lector.EndOfStream
            lineascontador += 1

            Dim linea() As String = lector.ReadLine.Split(";")
            Dim Madre As String
            Dim Cria As String
            Dim Sexo As String
            Dim Raza As String
            Dim EspecieAnimal As String
            Dim ForVet As String
            Dim FechaNac As String
            Dim FechaSalida As String
            Dim CausaSalida As String
            Dim NombreDestino As String
            Dim NIFDestino As String

            Madre = linea(0)
            Madre = linea(0)
            ' A 15-character EID starting with "724" has those three digits replaced by "ES":
            ' "724012345678901" becomes "ES012345678901".
            If Madre.Length = 15 And Madre.StartsWith("724") Then : Madre = "ES" & Madre.Substring(3) : End If

            Cria = linea(2)
            Sexo = linea(3)
            ' Especie returns 1 or 2 or throws. One unrecognised species cell therefore aborts the
            ' whole conversion before any file is written.
            EspecieAnimal = CStr(Especie(linea(4)))
            ForVet = linea(5)
            Raza = linea(6)
            FechaNac = linea(7)
            ' Unknown cause codes become an empty string rather than failing.
            CausaSalida = Causa(linea(8))
            FechaSalida = linea(9)

            If FechaSalida <> "" Then
                ' A row with both an exit date and a buyer code counts as a sale. Its cause is
                ' replaced by "Venta matadero", the buyer code is mapped to a name, and the NIF is
                ' copied from column 11.
                If linea(9) <> "" And linea(10) <> "" Then
                    CausaSalida = Causa("venta")
                    NombreDestino = getCliente(linea(10))
                    NIFDestino = linea(11)
                Else
                    NombreDestino = ""
                    NIFDestino = ""
                End If
            End If

            If FechaSalida <> "" Then

                ' The EID goes in the first column. CROTAL and the two spare columns stay empty,
                ' and so do the last two columns, matching the exit header written later.
                Dim linea_salida As String = Madre & ";" & ";;;" & FechaSalida & ";" & CausaSalida & ";" & NombreDestino & ";" & NIFDestino & ";;"

                ' Since Especie yields only 1 or 2, every exit row lands in exactly one of the two
                ' lists.
                If EspecieAnimal.ToUpper = "1" Then
                    LineasSalidasOvino.Add(linea_salida)
                ElseIf EspecieAnimal.ToUpper = "2" Then
                    LineasSalidasCaprino.Add(linea_salida)
                End If
            End If
        End While

        ' Offspring files are produced only when the log file exists. Otherwise only the mother
        ' exit files below are written.
        fichero_log = RutaDelLog(origen)
        If IO.File.Exists(fichero_log) Then

            Dim ListaNovillosOvino As New ArrayList
            Dim ListaNovillosCaprino As New ArrayList
            Dim ListaSalidasOvino As New ArrayList
            Dim ListaSalidasCaprino As New ArrayList
            Dim letra As String = ""

            ' The dialog reopens until it returns a non-empty letter, so the user cannot skip it.
            ' The letter prefixes every offspring tag number.
            While letra = ""
                Dim cuadro As New LetraCorderosIsagriRG
                cuadro.ShowDialog()
                letra = cuadro.getLetra
                cuadro.Dispose()
            End While

            Dim reader As New IO.StreamReader(fichero_log)

            While Not reader.EndOfStream
                lineascontador += 1

                ' Log layout: EID, tag number, birth date, species, sex, cause, exit date, buyer
                ' code, CIF. A line needs at least 9 fields.
                Dim line() As String = reader.ReadLine.Split(";")
                Dim CriaEid As String = ""
                Dim CriaCrotal As String = ""
                Dim CriaEspecie As String = ""
                Dim CriaSexo As String = ""
                Dim CriaFechaNac As String = ""
                Dim CriaCausaSalida As String = ""
                Dim CriaFechaSalida As String = ""
                Dim CriaDestino As String = ""
                Dim CriaCIFDestino As String = ""

                CriaEid = line(0)
                If CriaEid.Length = 15 And CriaEid.StartsWith("724") Then : CriaEid = "ES" & CriaEid.Substring(3) : End If

                ' The tag number is parsed as an integer and zero-padded to four digits. "37"
                ' becomes "0037", written as "A0037" with letter "A". Five or more digits are kept
                ' as they are, and non-numeric text throws.
                If line(1) = "" Then : CriaCrotal = "" : Else : CriaCrotal = Integer.Parse(line(1)).ToString("0000") : End If
                CriaFechaNac = line(2)
                CriaEspecie = CStr(Especie(line(3)))
                CriaSexo = line(4)
                CriaCausaSalida = Causa(line(5))
                CriaFechaSalida = line(6)

                If line(7) <> "" And line(8) <> "" Then
                    CriaCausaSalida = Causa("venta")
                    CriaDestino = getCliente(line(7))
                    CriaCIFDestino = line(8)
                Else
                    CriaDestino = ""
                    CriaCIFDestino = ""
                End If

                ' Birth lines are produced only for log rows that carry an EID. Rows without one
                ' can still yield an exit line.
                If CriaEid <> "" Then
                    Dim linea_alta_cordero As String = CriaEid & ";" & BuscarDatosMadre(origen, CriaEid) & ";" & CriaFechaNac & ";"
                    ' Columns are EID, letter plus tag, sex, species code and birth date, giving
                    ' five fields to match the birth header.
                    Dim linea_nacimiento As String = CriaEid & ";" & letra & CriaCrotal & ";" & CriaSexo & ";" & CriaEspecie & ";" & CriaFechaNac & ";"
                    If CriaEspecie = "1" Then
                        ListaNovillosOvino.Add(linea_nacimiento)
                    ElseIf CriaEspecie = "2" Then
                        ListaNovillosCaprino.Add(linea_nacimiento)
                    End If
                End If

                If CriaFechaSalida <> "" Then
                    ' Unlike mother exits, the EID column is left empty and the letter-prefixed
                    ' tag fills CROTAL.
                    Dim linea_salida As String = ";" & letra & CriaCrotal & ";;;" & CriaFechaSalida & ";" & CriaCausaSalida & ";" & CriaDestino & ";" & CriaCIFDestino & ";;"
                    If CriaEspecie = "1" Then
                        ListaSalidasOvino.Add(linea_salida)
                    ElseIf CriaEspecie = "2" Then
                        ListaSalidasCaprino.Add(linea_salida)
                    End If
                End If
            End While

            If ListaNovillosOvino.Count > 0 Then

                ' The name is the kind, the species and Now formatted dd_MM_yy. If that name is
                ' taken, "(1)", then "(2)" and so on are appended until a free name is found, so
                ' earlier output is never overwritten.
                Dim fichero_nuevo As String = destino & "Partos Ovino_" & Now.ToString("dd_MM_yy") & ".txt"
                Dim contador_ficheros As Integer = 1

                While IO.File.Exists(fichero_nuevo)
                    fichero_nuevo = destino & "Partos Ovino_" & Now.ToString("dd_MM_yy") & "(" & contador_ficheros & ").txt"
                    contador_ficheros += 1
                End While

                Dim writer As New IO.StreamWriter(fichero_nuevo)
                ' Every written path is added to ficheros so it can be opened after all files are
                ' complete.
                writer.WriteLine("?EID_MADRE;CROTAL;SEXO;RAZA;FECHANAC;")

                For k As Integer = 0 To ListaNovillosOvino.Count - 1
                    writer.WriteLine(ListaNovillosOvino.Item(k))
                Next
                writer.Close()
                ficheros.Add(fichero_nuevo)
            End If

            If ListaNovillosCaprino.Count > 0 Then

                Dim fichero_nuevo As String = destino & "Partos Caprino_" & Now.ToString("dd_MM_yy") & ".txt"
                Dim contador_ficheros As Integer = 1

                While IO.File.Exists(fichero_nuevo)
                    fichero_nuevo = destino & "Partos Caprino_" & Now.ToString("dd_MM_yy") & "(" & contador_ficheros & ").txt"
                    contador_ficheros += 1
                End While

                Dim writer As New IO.StreamWriter(fichero_nuevo)
                writer.WriteLine("?EID_MADRE;CROTAL;SEXO;RAZA;FECHANAC;")

                For k As Integer = 0 To ListaNovillosCaprino.Count - 1
                    writer.WriteLine(ListaNovillosCaprino.Item(k))
                Next
                writer.Close()
                ficheros.Add(fichero_nuevo)
            End If

            If ListaSalidasOvino.Count > 0 Then

                Dim fichero_nuevo As String = destino & "Salidas Crias Ovino_" & Now.ToString("dd_MM_yy") & ".txt"
                Dim contador_ficheros As Integer = 1

                While IO.File.Exists(fichero_nuevo)
                    fichero_nuevo = destino & "Salidas Crias Ovino_" & Now.ToString("dd_MM_yy") & "(" & contador_ficheros & ").txt"
                    contador_ficheros += 1
                End While

                Dim writer As New IO.StreamWriter(fichero_nuevo)
                writer.WriteLine("?EID_MADRE;CROTAL;;;FECHA SALIDA;CAUSA SALIDA;NOMBRE DESTINO;GUIA SALIDA;TRANSPORTISTA;")

                For k As Integer = 0 To ListaSalidasOvino.Count - 1
                    writer.WriteLine(ListaSalidasOvino.Item(k))
                Next
                writer.Close()
                ficheros.Add(fichero_nuevo)
            End If

            If ListaSalidasCaprino.Count > 0 Then

                Dim fichero_nuevo As String = destino & "Salidas Crias Caprino_" & Now.ToString("dd_MM_yy") & ".txt"
                Dim contador_ficheros As Integer = 1

                While IO.File.Exists(fichero_nuevo)
                    fichero_nuevo = destino & "Salidas Crias Caprino_" & Now.ToString("dd_MM_yy") & "(" & contador_ficheros & ").txt"
                    contador_ficheros += 1
                End While

                Dim writer As New IO.StreamWriter(fichero_nuevo)
                writer.WriteLine("?EID_MADRE;CROTAL;;;FECHA SALIDA;CAUSA SALIDA;NOMBRE DESTINO;GUIA SALIDA;TRANSPORTISTA;")

                For k As Integer = 0 To ListaSalidasCaprino.Count - 1
                    writer.WriteLine(ListaSalidasCaprino.Item(k))
                Next
                writer.Close()
                ficheros.Add(fichero_nuevo)
            End If

        End If

        ' Mother exit files are written whether or not the log existed.
        If LineasSalidasOvino.Count > 0 Then

            Dim fichero_nuevo As String = destino & "Salidas Ovino_" & Now.ToString("dd_MM_yy") & ".txt"
            Dim contador_ficheros As Integer = 1

            While IO.File.Exists(fichero_nuevo)
                fichero_nuevo = destino & "Salidas Ovino_" & Now.ToString("dd_MM_yy") & "(" & contador_ficheros & ").txt"
                contador_ficheros += 1
            End While

            Dim writer As New IO.StreamWriter(fichero_nuevo)
            writer.WriteLine("?EID_MADRE;CROTAL;;;FECHA SALIDA;CAUSA SALIDA;NOMBRE DESTINO;GUIA SALIDA;TRANSPORTISTA;")

            For k As Integer = 0 To LineasSalidasOvino.Count - 1
                writer.WriteLine(LineasSalidasOvino.Item(k))
            Next
            writer.Close()
            ficheros.Add(fichero_nuevo)
        End If

        If LineasSalidasCaprino.Count > 0 Then

            Dim fichero_nuevo As String = destino & "Salidas Caprino_" & Now.ToString("dd_MM_yy") & ".txt"
            Dim contador_ficheros As Integer = 1

            While IO.File.Exists(fichero_nuevo)
                fichero_nuevo = destino & "Salidas Caprino_" & Now.ToString("dd_MM_yy") & "(" & contador_ficheros & ").txt"
                contador_ficheros += 1
            End While

            Dim writer As New IO.StreamWriter(fichero_nuevo)
            writer.WriteLine("?EID_MADRE;CROTAL;;;FECHA SALIDA;CAUSA SALIDA;NOMBRE DESTINO;GUIA SALIDA;TRANSPORTISTA;")

            For k As Integer = 0 To LineasSalidasCaprino.Count - 1
                writer.WriteLine(LineasSalidasCaprino.Item(k))
            Next
            writer.Close()
            ficheros.Add(fichero_nuevo)
        End If

        ' Each written file is passed to Process.Start so it opens for the user, in the order the
        ' files were created.
        For Each f As String In ficheros
            Process.Start(f)
        Next

        ' The count includes every line read, whether or not it produced output.
        Return "El proceso ha finalizado." & vbCrLf & "Líneas procesadas: " & lineascontador
    End Function

    ''' <summary>
    ''' Applies the same rule used inline above: a 15-character value starting with "724" gets "ES"
    ''' in place of those digits, and anything else is returned unchanged.
    ''' </summary>
    Private Function BoloES(ByVal Eid As String) As String

        If Eid.StartsWith("724") And Eid.Length = 15 Then
            Return "ES" & Eid.Substring(3)
        Else
            Return Eid
        End If
    End Function


    ''' <summary>
    ''' Rereads the source from its start on each call and stops at the first row whose raw first
    ''' column equals madre exactly and case-sensitively. It returns column 3, the species code and
    ''' column 2 joined by ";", or Nothing when no row matches. Rows it scans are subject to the
    ''' same field-count and species rules.
    ''' </summary>
    Private Function BuscarDatosMadre(ByVal fich As String, ByVal madre As String) As String
        Dim b As New IO.StreamReader(fich)
        Dim linea() As String

        Do While Not b.EndOfStream

            linea = b.ReadLine.Split(";")
            If linea(0) = madre Then
                b.Close()
                Return linea(3) & ";" & Especie(linea(4)) & ";" & linea(2)
            End If
        Loop
        b.Close()
        Return Nothing
    End Function

    ''' <summary>
    ''' The match ignores case. Any other text, including an empty cell, throws.
    ''' </summary>
    Private Function Especie(ByVal _Especie As String) As Integer
        If _Especie.ToUpper() = "OVINO" Then
            Return 1
        ElseIf _Especie.ToUpper = "CAPRINO" Then
            Return 2
        Else
            Throw New Exception("Especie desconocida.")
        End If
    End Function

    ''' <summary>
    ''' Maps a buyer code to a display name, ignoring case. An unknown code gives an empty name, but
    ''' the row is still treated as a sale because the caller tests the raw cell.
    ''' </summary>
    Private Function getCliente(ByVal _Cliente As String) As String

        Select Case _Cliente.ToUpper
            Case "CRIBALLES" : Return "EXPLOTACIONES EJEMPLO, S.L."
            Case "CENTRAL" : Return "CARNICERIA CENTRAL"
            Case "PERE" : Return "PERE"
            Case "MANLLEU" : Return "MATADERO COMARCAL"
            Case Else : Return ""
        End Select
    End Function

    ''' <summary>
    ''' Maps a cause code to its output text, ignoring case. Unknown or empty codes give an empty
    ''' string.
    ''' </summary>
    Private Function Causa(ByVal _Causa As String) As String
        Select Case _Causa.ToUpper
            Case "NACIMIENTO" : Return "Al nacimiento"
            Case "DESCONOC." : Return "Razón desconocida"
            Case "LENGUA AZ." : Return "Lengua Azul"
            Case "PULMONIA" : Return "Pulmonia"
            Case "VENTA" : Return "Venta matadero"
            Case "CUERVOS" : Return "Cuervos"
            Case Else : Return ""
        End Select
    End Function
End Class

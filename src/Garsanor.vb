' Converts a ";"-separated export, one animal per line, into several "|"-separated files, one per
' kind of event. Convertir first creates a new output folder under the destination from
' settings.ini, then reads each line once and, by "S" flags in columns 23 to 29 and a value in
' column 22, adds a built row to the matching list. It then writes each non-empty list to its own
' file with a header and opens it. Lambing rows pull their lambs from a companion log through
' BuscarCrias, and FicheroBajasCorderos reads that same log into the folder already chosen.
Imports System.IO
Imports universal.manejoCadenas
Imports universal.varios
''' <summary>
''' Clase de Garsanor.
''' </summary>
''' <remarks></remarks>
Public Class Garsanor
    ''' <summary>
    ''' Read for radioCustom and txtNombre when naming the folder, and written through label1 for
    ''' progress and results.
    ''' </summary>
    Private padre As conversiones
    ''' <summary>
    ''' La clase necesita un conversor padre para poder mostrar mensajes en el label inferior
    ''' </summary>
    ''' <param name="oPadre"></param>
    ''' <remarks></remarks>
    Public Sub New(ByVal oPadre As conversiones)
        padre = oPadre
    End Sub
    ''' <summary>
    ''' Conversor al formato de Garsanor
    ''' </summary>
    ''' <param name="origen"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function Convertir(ByVal origen As String) As String
        ' Counts only non-empty input lines; it drives the progress label, the line number quoted
        ' in errors and the total in the final message.
        Dim contador As Integer
        'Aquí se crea el fichero de salida basado en la fecha
        Dim carpetaDestinoNueva As String = "\GARSANOR\" & Now.ToString("dd_MM_yyyy") & "\"
        ' With the custom option the folder is named from txtNombre, e.g. "\GARSANOR\Lote\",
        ' instead of the dd_MM_yyyy date.
        If padre.radioCustom.Checked Then
            carpetaDestinoNueva = "\GARSANOR\" & padre.txtNombre.Text & "\"
        End If
        Dim destino As String = INIRead(My.Application.Info.DirectoryPath & "\settings.ini", _
                                            "GENERAL", "destino", My.Computer.FileSystem.SpecialDirectories.MyDocuments & "\Miveto\Unitransfer") & carpetaDestinoNueva
        'comprobar la carpeta
        Try

            ' An existing folder is never reused: suffixes (1), (2) and so on are tried until a
            ' free name is found, so an existing "\GARSANOR\Lote\" leads to "\GARSANOR\Lote(1)\".
            ' Each pass reads settings.ini again to rebuild the base path.
            If Not IO.Directory.Exists(destino) Then
                IO.Directory.CreateDirectory(destino)
            Else
                Dim i As Integer = 1
                While IO.Directory.Exists(destino)
                    If padre.radioCustom.Checked Then
                        carpetaDestinoNueva = "\GARSANOR\" & padre.txtNombre.Text & "(" & i & ")\"
                    Else
                        carpetaDestinoNueva = "\GARSANOR\" & Now.ToString("dd_MM_yyyy") & "(" & i & ")\"
                    End If
                    i = i + 1
                    destino = INIRead(My.Application.Info.DirectoryPath & "\settings.ini", _
                                                    "GENERAL", "destino", My.Computer.FileSystem.SpecialDirectories.MyDocuments & "\Miveto\Unitransfer") & carpetaDestinoNueva
                End While
                IO.Directory.CreateDirectory(destino)
            End If
        Catch ex As Exception
            ' A failure creating the folder ends the conversion with this message, before the
            ' input file is opened, so nothing is written.
            Return "No se puede crear la carpeta de destino."

        End Try

        ' Each list gathers finished "|" rows for one output file; nothing is written until the
        ' whole input has been read.
        Dim paridera As New ArrayList
        Dim bajasOvejas As New ArrayList
        Dim alta As New ArrayList
        Dim reposicion As New ArrayList
        Dim bajasCorderos As New ArrayList
        Dim lecturaContinua As New ArrayList
        Dim perdidas As New ArrayList
        'AUXILIAR PARA BUSCAR CAMBIOS DE BOLO PARA AGRUPAR LAS CRÍAS
        Dim codigosBolo As New ArrayList
        ' Gathers, each after a ";", the column 0 identifier of every mother whose log lists more
        ' than four lambs; those mothers get no lambing row, and the list is appended to the final
        ' message.
        Dim errorCrias As String = ""

        Dim brOrigen As StreamReader = New StreamReader(origen)
        Try

        ' Each non-empty line is indexed up to column 29, so it needs at least 30 fields; a
        ' shorter line raises an exception that leaves Convertir, with Finally still closing the
        ' reader.
        While Not brOrigen.EndOfStream
            Dim cad As String = brOrigen.ReadLine()
            If cad = "" Then
                Continue While
            End If
            contador = contador + 1
            'Para actualizar el progreso
            If contador Mod 10 = 0 Then
                ' Every tenth counted line updates the label and calls DoEvents so the form
                ' repaints during a long read.
                padre.label1.ForeColor = Color.Blue
                padre.label1.Text = "Procesando línea " & contador
                Application.DoEvents()
            End If
            Dim registro() As String = cad.Split(";")
            Dim lineaSalida As String = ""

            'INICIO DE PARO BIOLÓGICO
            '-------------------------------------------------------------------------------------------
            If registro(26) = "S" Then
                ' A lambing row (column 26 = "S") holds bolo, tag, lamb count, the date from
                ' column 16 with "/" removed, then the lamb slots.
                lineaSalida = lineaSalida & Bolo(registro(0)) & "|"
                lineaSalida = lineaSalida & registro(1) & "|"

                Try
                    Dim datosCrias() As String
                    ' BuscarCrias reopens and scans the whole log once for every lambing line.
                    datosCrias = BuscarCrias(registro(0), origen)
                    lineaSalida = lineaSalida & datosCrias(0) & "|" & registro(16).Replace("/", "") & "|" & datosCrias(1)
                    paridera.Add(lineaSalida)
                Catch ex As Exception
                    ' The messages are matched by text, so they must stay identical to those
                    ' thrown in BuscarCrias. Without a log the row still goes out with count 0,
                    ' the date from column 2 and empty lamb fields.
                    If ex.Message = "No hay log" Then
                        lineaSalida = lineaSalida & "0|" & registro(2).Replace("/", "") & "|||||||||||||"
                        paridera.Add(lineaSalida)
                    ElseIf ex.Message = "No puede haber 4 crías" Then
                        errorCrias = errorCrias & ";" & registro(0)
                    Else
                        ' Any other error is rethrown with the line number appended, stopping the
                        ' conversion.
                        Throw New Exception(ex.Message & vbCrLf & "Línea: " & contador)
                    End If
                End Try
            End If
            '----------------------------------------------------------------------------------
            'FIN DE PARO BIOLÓGICO
            'CÓDIGOS DE BOLO
            '-------------------------------------------------------------------------------------------
            If registro(22) <> "" Then
                codigosBolo.Add(Bolo(registro(0)) & "|" & registro(22))
            End If
            'FIN DE CÓDIGOS DE BOLO
            '-------------------------------------------------------------------------------------------
            If registro(24) = "S" Then
                Try
                    lineaSalida = ""
                    lineaSalida = registro(1) & "|"
                    lineaSalida = lineaSalida & registro(10) & "|"
                    ' Sex from column 11 is upper-cased; the cause in column 18 must be one that
                    ' CausaMuerte accepts.
                    lineaSalida = lineaSalida & registro(11).ToUpper & "|"
                    lineaSalida = lineaSalida & registro(17).Replace("/", "") & "|"
                    lineaSalida = lineaSalida & CausaMuerte(registro(18))

                    bajasOvejas.Add(lineaSalida)
                Catch ex As Exception
                    ' The original message is replaced, so any failure building this row, not only
                    ' an unknown cause, is reported as a cause error with its line.
                    Throw New Exception("Error en la causa de la baja." & vbCrLf & "Línea: " & contador)
                End Try
            End If
            '-------------------------------------------------------------------------------------------
            'INICIO DE ALTAS
            If registro(25) = "S" Then
                lineaSalida = ""
                lineaSalida = lineaSalida & Bolo(registro(0)) & "|"
                lineaSalida = lineaSalida & registro(19) & "|"
                If registro(20) <> "" Then
                    ' A non-empty column 20 gets a "0" appended, so "5" becomes "50"; an empty one
                    ' leaves the field empty.
                    lineaSalida = lineaSalida & registro(20) & "0|"
                Else
                    lineaSalida = lineaSalida & "|"
                End If
                lineaSalida = lineaSalida & registro(21)
                alta.Add(lineaSalida)
            End If
            'FIN DE ALTAS
            '-------------------------------------------------------------------------------------------
            'INICIO DE REPOSICIÓN
            If registro(27) = "S" Then
                lineaSalida = ""
                lineaSalida = lineaSalida & Bolo(registro(0)) & "|"
                lineaSalida = lineaSalida & registro(1) & "|"
                lineaSalida = lineaSalida & registro(2)
                reposicion.Add(lineaSalida)
            End If
            'FIN DE REPOSICIÓN
            '-------------------------------------------------------------------------------------------
            'INICIO DE BAJA DE CORDERO
            If registro(23) = "S" Then
                lineaSalida = ""
                lineaSalida = lineaSalida & Bolo(registro(0)) & "|"
                lineaSalida = lineaSalida & registro(1) & "|"
                Try
                    ' Only the first character of column 10 is kept; when column 10 is empty
                    ' Chars(0) throws and the field is left empty.
                    lineaSalida = lineaSalida & registro(10).Chars(0) & "|"
                Catch ex As Exception
                    lineaSalida = lineaSalida & "|"
                End Try
                lineaSalida = lineaSalida & registro(11).ToUpper & "|"
                lineaSalida = lineaSalida & registro(14) & "|"
                lineaSalida = lineaSalida & registro(15).Replace("/", "")
                bajasCorderos.Add(lineaSalida)
            End If
            'FIN DE BAJA DE CORDERO
            '-------------------------------------------------------------------------------------------

            'LECTURA CONTINUA
            If registro(29) = "S" Then
                lineaSalida = ""
                lineaSalida = lineaSalida & Bolo(registro(0))
                lecturaContinua.Add(lineaSalida)
            End If
            'FIN DE LECTURA CONTINUA

        End While
        Finally
            brOrigen.Close()
        End Try
        'Lanzar la exportación una vez obtenido todos los datos
        Dim niVeces As Integer = 0
        ' tareas counts every file written below plus the log step, and is reported in the final
        ' message.
        Dim tareas As Integer = 0
        Dim fichero As String

        '--------------------------------------------------------------------------------
        'PARIDERAS
        If paridera.Count > 0 Then
            tareas = tareas + 1
            fichero = destino & "Parideras.txt"
            While IO.File.Exists(fichero)
                niVeces = niVeces + 1
                fichero = destino & "Parideras(" & niVeces & ").txt"
            End While
            Dim swParideras As StreamWriter
            swParideras = New StreamWriter(fichero)
            swParideras.WriteLine("MADRE|CROTAL MADRE|TIPO PARTO|FECHA PARTO|TIPO_NAC_1|CROTAL 1|SEXO 1|TIPO_NAC_2|CROTAL 2|SEXO 2|TIPO_NAC_3|CROTAL 3|SEXO 3|TIPO_NAC_4|CROTAL 4|SEXO 4")
            For i As Integer = 0 To paridera.Count - 1
                swParideras.WriteLine(paridera.Item(i))
            Next

            swParideras.Close()
            Process.Start(fichero)
        End If

        'BAJAS DE OVEJAS
        If bajasOvejas.Count > 0 Then
            fichero = destino & "Bajas.txt"
            tareas = tareas + 1
            ' niVeces is reset before each later file so its numbering starts again from (1).
            niVeces = 0
            While IO.File.Exists(fichero)
                niVeces = niVeces + 1
                fichero = destino & "Bajas(" & niVeces & ").txt"
            End While
            Dim swBajas As StreamWriter
            swBajas = New StreamWriter(fichero)
            swBajas.WriteLine("CROTAL ANIMAL|SEXO|ESPECIE|FECHA BAJA|CAUSA BAJA")
            For i As Integer = 0 To bajasOvejas.Count - 1
                swBajas.WriteLine(bajasOvejas.Item(i))
            Next
            swBajas.Close()
            Process.Start(fichero)
        End If

        '--------------------------------------------------------------------------------
        'ALTAS
        If alta.Count > 0 Then
            ' The column 25 list goes to Reposición.txt, the column 27 list to Lista.txt and the
            ' column 23 list to Altas.txt, each with the header written below it.
            fichero = destino & "Reposición.txt"
            tareas = tareas + 1
            niVeces = 0
            While IO.File.Exists(fichero)
                niVeces = niVeces + 1
                fichero = destino & "Reposición(" & niVeces & ").txt"
            End While
            Dim swAlta As StreamWriter
            swAlta = New StreamWriter(fichero)
            swAlta.WriteLine("BOLO|CROTAL|PUNTOS|OBSERVACIONES")
            For i As Integer = 0 To alta.Count - 1
                swAlta.WriteLine(alta.Item(i))
            Next
            swAlta.Close()
            Process.Start(fichero)
        End If

        '--------------------------------------------------------------------------------
        'REPOSICIÓN
        If reposicion.Count > 0 Then
            fichero = destino & "Lista.txt"
            tareas = tareas + 1
            niVeces = 0
            While IO.File.Exists(fichero)
                niVeces = niVeces + 1
                fichero = destino & "Lista(" & niVeces & ").txt"
            End While
            Dim swReposicion As StreamWriter
            swReposicion = New StreamWriter(fichero)
            swReposicion.WriteLine("NIE|IDENTIFICACION|COMENTARIO")
            For i As Integer = 0 To reposicion.Count - 1
                swReposicion.WriteLine(reposicion.Item(i))
            Next
            swReposicion.Close()
            Process.Start(fichero)
        End If

        '-------------------------------------------------------------------------------------------
        'LECTURA CONTINUA
        If lecturaContinua.Count > 0 Then
            fichero = destino & "Lectura Continua.txt"
            tareas = tareas + 1
            niVeces = 0
            While IO.File.Exists(fichero)
                niVeces = niVeces + 1
                fichero = destino & "Lectura Continua(" & niVeces & ").txt"
            End While
            Dim swLectura As StreamWriter
            swLectura = New StreamWriter(fichero)
            swLectura.WriteLine("NIE")
            For i As Integer = 0 To lecturaContinua.Count - 1
                swLectura.WriteLine(lecturaContinua.Item(i))
            Next
            swLectura.Close()
            Process.Start(fichero)
        End If
        'FIN LECTURA CONTINUA
        '-------------------------------------------------------------------------------------------
        'BAJAS DE CORDEROS DEL REGISTRO
        If bajasCorderos.Count > 0 Then
            fichero = destino & "Altas.txt"
            tareas = tareas + 1
            niVeces = 0
            While IO.File.Exists(fichero)
                niVeces = niVeces + 1
                fichero = destino & "Altas(" & niVeces & ").txt"
            End While
            Dim swAltas As StreamWriter
            swAltas = New StreamWriter(fichero)
            swAltas.WriteLine("NIE|IDENTIFICACION|SEXO|ESPECIE|RAZA|FECHAALTA")
            For i As Integer = 0 To bajasCorderos.Count - 1
                swAltas.WriteLine(bajasCorderos.Item(i))
            Next

            swAltas.Close()
            Process.Start(fichero)
        End If

        ' BAJAS DE CORDEROS DEL LOG
        If File.Exists(RutaDelLog(origen)) Then
            ' This step runs whenever the log exists, even with no lambing rows, and counts as a
            ' task even if it ends up deleting an empty file.
            tareas = tareas + 1
            ' This writes to the same folder chosen above.
            FicheroBajasCorderos(RutaDelLog(origen), destino)
        End If

        '-------------------------------------------------------------------------------------------
        'INICIO PÉRDIDAS
        If codigosBolo.Count > 0 Then
            ' Every line with a column 22 value gets a row here, whatever its other flags.
            fichero = destino & "Perdidas.txt"
            tareas = tareas + 1
            niVeces = 0
            While IO.File.Exists(fichero)
                niVeces = niVeces + 1
                fichero = destino & "Perdidas(" & niVeces & ").txt"
            End While
            Dim swPerdidas As StreamWriter
            swPerdidas = New StreamWriter(fichero)
            swPerdidas.WriteLine("NIE|PERDIDA")
            For i As Integer = 0 To codigosBolo.Count - 1
                swPerdidas.WriteLine(codigosBolo.Item(i))
            Next
            swPerdidas.Close()
            Process.Start(fichero)
        End If
        '-------------------------------------------------------------------------------------------
        'FIN PÉRDIDAS
        '-------------------------------------------------------------------------------------------
        'El mensaje final
        Return "El proceso ha finalizado." & vbCrLf & "Se han procesado " & contador & " líneas." _
                    & vbCrLf & "Se han procesado " & tareas & " tareas." & errorCrias
    End Function

    ''' <summary>
    ''' Reads log fields 3 to 6, so every log line needs at least 7 fields. BajasCorderos.txt is
    ''' written into destino, the folder the conversion chose, and is overwritten, not numbered.
    ''' </summary>
    Public Sub FicheroBajasCorderos(ByVal fichero As String, ByVal destino As String)

        'comprobar la carpeta
        Try

            ' A failure to create the folder is swallowed here, so any problem surfaces when the
            ' output file is opened below.
            If Not IO.Directory.Exists(destino) Then
                IO.Directory.CreateDirectory(destino)
            End If
        Catch ex As Exception
        End Try

        Dim brLog As StreamReader = New StreamReader(fichero)
        Dim swFichero As String = destino & "BajasCorderos.txt"
        Dim swLog As StreamWriter = New StreamWriter(swFichero)
        swLog.WriteLine("CROTAL|SEXO|CAUSA|FECHA BAJA")
        Dim numRegistros As Integer = 0
        Try
        While Not brLog.EndOfStream
            Dim cad() As String = brLog.ReadLine().Split(";")
            ' Lines with an empty date in field 6 are skipped; the others write tag, sex, the
            ' cause mapped by BajaCordero and the date with "/" removed, so "dd/MM/yy" becomes
            ' "ddMMyy".
            If cad(6) <> "" Then
                numRegistros = numRegistros + 1
                swLog.WriteLine(cad(3) & "|" & cad(4) & "|" & BajaCordero(cad(5)) & "|" & cad(6).Replace("/", ""))
            End If
        End While
        Finally
            ' An unknown cause throws out of the loop; Finally still closes both streams, leaving
            ' the rows written so far on disk.
            brLog.Close()
            swLog.Close()
        End Try
        ' A file holding only the header is deleted rather than opened.
        If numRegistros > 0 Then
            Process.Start(swFichero)
        Else
            IO.File.Delete(swFichero)
        End If
    End Sub

    ''' <summary>
    ''' Reads a log on its own, outside a conversion: it always writes to today's dated GARSANOR
    ''' folder, with no custom name and no "(n)" suffix, so a second run the same day overwrites
    ''' BajasCorderos.txt. It reads fields 2 to 5, one position earlier than FicheroBajasCorderos,
    ''' so each line needs at least 6 fields.
    ''' </summary>
    Public Sub SoloFicheroBajasCorderos(ByVal fichero As String)

        Dim carpetaDestinoNueva As String = "\GARSANOR\" & Now.ToString("dd_MM_yyyy") & "\"
        Dim destino As String = INIRead(My.Application.Info.DirectoryPath & "\settings.ini", _
                                            "GENERAL", "destino", My.Computer.FileSystem.SpecialDirectories.MyDocuments & "\Miveto\Unitransfer") & carpetaDestinoNueva
        'comprobar la carpeta
        Try

            If Not IO.Directory.Exists(destino) Then
                IO.Directory.CreateDirectory(destino)
            End If
        Catch ex As Exception
        End Try

        Dim brLog As StreamReader = New StreamReader(fichero)
        Dim swFichero As String = destino & "BajasCorderos.txt"
        Dim swLog As StreamWriter = New StreamWriter(swFichero)
        swLog.WriteLine("CROTAL|SEXO|CAUSA|FECHA BAJA")
        Dim numRegistros As Integer = 0
        Try
        While Not brLog.EndOfStream
            Dim cad() As String = brLog.ReadLine().Split(";")
            If cad(5) <> "" Then
                numRegistros = numRegistros + 1
                swLog.WriteLine(cad(2) & "|" & cad(3) & "|" & BajaCordero(cad(4)) & "|" & cad(5).Replace("/", ""))
            End If
        End While
        Finally
            brLog.Close()
            swLog.Close()
        End Try
        If numRegistros > 0 Then
            ' Unlike the conversion path, the count, or the lack of records, is shown on the
            ' parent's label.
            padre.label1.Text = "Bajas encontradas: " & numRegistros
            Process.Start(swFichero)
        Else
            padre.label1.Text = "No se han encontrado registros de bajas."
            IO.File.Delete(swFichero)
        End If
    End Sub

    ''' <summary>
    ''' Convierte un bolo de 14, 15 o 23 caracteres alfanuméricos al formato oficial
    ''' </summary>
    ''' <param name="aux"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function Bolo(ByVal aux As String) As String
        'Los bolos de 15 llevan un prefijo
        If aux.Length = 15 Then
            ' Los españoles con un prefijo distinto
            If aux.StartsWith("724") Then
                ' Adding this 8-character prefix to a 15-character code gives 23 characters, the
                ' length the 23-character branch keeps.
                Return "A0040000" & aux
            Else
                Return "A0000000" & aux
            End If
            'Los de 23 caracteres.
        ElseIf aux.Length = 23 Then
            ' A 23-character code keeps its length, with its first character replaced by "A".
            Return "A" & aux.Substring(1)
        ElseIf aux.ToUpper.StartsWith("ES") And aux.Length = 14 Then
            'Los españoles de 14 letras se convierten con el código de país
            Return "A0040000724" & aux.Substring(2)
        Else
            ' The "ES" branch above drops the two letters and adds an 11-character prefix, so 12 +
            ' 11 = 23 characters; any other length, or a 14-character code not starting with "ES"
            ' in any case, comes back unchanged.
            Return aux
        End If
    End Function

    ''' <summary>
    ''' Matching ignores case, so "enfermedad" gives "A2 ENFERMEDAD"; any other text, including an
    ''' empty cell, throws, and Convertir reports it with the line number.
    ''' </summary>
    Private Function CausaMuerte(ByVal aux As String) As String
        Select Case aux.ToUpper
            Case "MUERTE"
                Return "A1 MUERTE"
            Case "ENFERMEDAD"
                Return "A2 ENFERMEDAD"
            Case "ACCIDENTE"
                Return "A3 ACCIDENTE"
            Case "BAJAPARTO"
                Return "A4 BAJA PARTO"
            Case "DESVIEJE"
                Return "B1 DESVIEJE"
            Case Else
                Throw New Exception("Error en la causa de la muerte")
        End Select
    End Function

    ''' <summary>
    ''' Case-insensitive like CausaMuerte, e.g. "Desconoc." gives "028 MUERTO"; an unknown cause
    ''' throws out of the log loop of whichever method called it.
    ''' </summary>
    Private Function BajaCordero(ByVal aux As String) As String
        Select Case aux.ToUpper
            Case "DESCONOC."
                Return "028 MUERTO"
            Case "ENFERMEDAD"
                Return "026 ENFERMEDAD"
            Case "ACCIDENTE"
                Return "027 ACCIDENTE"
            Case "POCA LECHE"
                Return "001 POCA LECHE"
            Case Else
                Throw New Exception("Error en la causa de la muerte del cordero")
        End Select
    End Function

    ''' <summary>
    ''' Case-sensitive, unlike the two maps above: "normal" yields an empty field rather than "N",
    ''' and nothing is thrown.
    ''' </summary>
    Private Function TipoNacimiento(ByVal aux As String) As String
        Select Case aux
            Case "Normal"
                Return "N"
            Case "Aborto"
                Return "A"
            Case "Muerto"
                Return "M"
            Case Else
                Return ""
        End Select
    End Function

    Private Function CrotalMadre(ByVal Crotal As String, ByVal I_gen As String, ByVal Genot As String) As String
        Dim registro As String = ""
        Try
            If Char.IsLetter(Crotal.Chars(Crotal.Length - 1)) And Char.IsLetter(Crotal.Chars(Crotal.Length - 2)) Then
                registro = Crotal.Substring(0, 5) & "-" & Crotal.Substring(5)
            Else
                registro = Crotal.Substring(0, 5) & "   "
            End If
        Catch ex As Exception
            registro = "        "
        End Try
        If I_gen = "" Then
            I_gen = "     "
        End If
        If Genot = "" Then
            Genot = "  "
        End If
        registro = registro & " " & I_gen & " " & Genot
        Return registro
    End Function
    ''' <summary>
    ''' Busca en el log las crías de una madre y devuelve su número y sus datos.
    ''' </summary>
    ''' <param name="madre"></param>
    ''' <param name="origen"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function BuscarCrias(ByVal madre As String, ByVal origen As String) As String()
        Dim aux As String = ""
        Dim contador As Integer = 0
        ' Throws "No hay log" when the log is missing; Convertir matches that exact text and
        ' writes a row with zero lambs.
        Dim nombreFichero As String = RutaDelLog(origen)
        If Not IO.File.Exists(nombreFichero) Then
            Throw New Exception("No hay log")
        End If
        Dim log As StreamReader = New StreamReader(nombreFichero)
        Try
        While Not log.EndOfStream
            Dim cad As String = log.ReadLine
            Dim registro2() As String = cad.Split(";")
            ' The mother is matched on log field 0 against the raw input column 0, before any Bolo
            ' conversion, and fields 2 to 4 are read, so each log line needs at least 5 fields.
            If madre = registro2(0) Then              ' Busca la madre
                ' Each match goes in front of the earlier ones, so lambs come out in reverse log
                ' order, each as "type|tag|sex|".
                aux = TipoNacimiento(registro2(2)) & "|" & registro2(3) & "|" & registro2(4) & "|" & aux
                contador = contador + 1
            End If
        End While
        Finally
            log.Close()
        End Try
        ' Una madre no puede tener más de 4 crías.
        If contador > 4 Then
            Throw New Exception("No puede haber 4 crías")
        End If
        ' Pads to four lamb slots: two lambs get two more "|||", four get none.
        For i As Integer = contador To 3
            aux = aux & "|||"
        Next

        ' Element 0 holds the lamb count as text and element 1 the lamb fields.
        BuscarCrias = {CStr(contador), aux}
        Return BuscarCrias
    End Function
End Class

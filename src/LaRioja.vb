''' <summary>
''' Turns semicolon-separated animal records into bracketed, pipe-delimited text files in a La Rioja
''' subfolder of the configured destination, then opens each new file. generarAltas reads the table
''' file, checks and recodes each line's fields, and puts the records between a [W99] line and a
''' [W20] line. generarCensos builds the same frame from the log file and, when conTable is set,
''' adds table records whose bolo is not already present. Most failed checks store an ErrorLaRioja
''' in miError before throwing, so the caller can read getError and use Corregir to rewrite that
''' field in the source file. After a successful run, toString returns the summary message.
''' </summary>
Public Class LaRioja
    ''' <summary>
    ''' Owning form; its label1 shows which line is being processed.
    ''' </summary>
    Dim padre As conversiones
    Dim archivoTable As String
    Dim archivoLog As String
    ''' <summary>
    ''' Replaced by each check that records its failure before throwing, and returned by getError;
    ''' it keeps its value across later calls.
    ''' </summary>
    Dim miError As ErrorLaRioja
    ''' <summary>
    ''' Summary set at the end of a successful run and returned by toString.
    ''' </summary>
    Dim mensaje As String
    ''' <summary>
    ''' Lines of the breed table, read on the first getRaza call and reused for the rest of the
    ''' instance's life.
    ''' </summary>
    Dim listaRazas() As String

    Public Sub New(ByVal _padre As conversiones, ByVal _table As String, ByVal _log As String)
        padre = _padre
        archivoTable = _table
        archivoLog = _log
    End Sub

    ''' <summary>
    ''' Each line needs at least seven ';' fields: field 0 is copied unchanged and the rest are
    ''' checked and recoded in order. Any invalid field ends the whole run with an exception, so no
    ''' partial file is written.
    ''' </summary>
    Public Function generarAltas() As Boolean
        Dim arreglo() As String
        ' Starts at -1 and is raised before any other step, so it equals the zero-based index into
        ' arreglo with blank lines included; Corregir uses it to find the same line again.
        Dim contador As Integer = -1
        Dim Altas As New List(Of String)
        Altas.Add("[W99]")
        arreglo = IO.File.ReadAllLines(archivoTable)
        For Each linea As String In arreglo
            contador += 1
            padre.label1.Text = "Procesando línea : " & contador

            ' Yielding every 50 lines lets the label repaint and keeps the window responsive on
            ' long files.
            If contador Mod 50 = 0 Then Application.DoEvents()
            If linea = "" Then Continue For
            Dim campos() As String = linea.Split(";")
            Dim bolo As String = campos(0)
            ' Field 1 must be 10 characters long so that the prefixed code is 14, e.g. 0123456789
            ' gives ES260123456789.
            Dim ues As String = "ES" & "26" & campos(1)
            Dim especie As String
            ' Slashes are stripped, so a dd/MM/yyyy value with two-digit day and month leaves the
            ' 8 characters the later check requires.
            Dim fechaInscripcion As String = campos(3).Replace("/", "")
            Dim fechaNac As String = campos(4).Replace("/", "")
            Dim Sexo As String = campos(5)
            Dim raza As String = campos(6)
            If ues.Length <> 14 Then
                ' The column numbers passed to ErrorLaRioja are the campos indexes, so Corregir
                ' overwrites exactly that field.
                miError = New ErrorLaRioja(archivoTable, ErrorLaRioja.tipoError.Explotacion, contador, 1, campos(1))
                varios._Explotacion = campos(1)
                Throw New Exception("Error de explotación.")
            End If
            Try
                especie = getEspecie(campos(2))
            Catch ex As Exception
                varios._Bolo = bolo
                miError = New ErrorLaRioja(archivoTable, ErrorLaRioja.tipoError.Especie, contador, 2, campos(2))
                Throw New Exception(ex.Message)
            End Try
            ' Unlike the checks around it, this one throws without replacing miError.
            If fechaInscripcion.Length <> 8 Then
                Throw New Exception("Error en la fecha de identificación")
            End If
            If fechaNac.Length <> 8 Then
                varios._Bolo = bolo
                miError = New ErrorLaRioja(archivoTable, ErrorLaRioja.tipoError.FechaNacimiento, contador, 4, campos(4))
                Throw New Exception("Error en la fecha de nacimiento")
            End If
            Try
                Sexo = getSexo(Sexo)
            Catch ex As Exception
                varios._Bolo = bolo
                miError = New ErrorLaRioja(archivoTable, ErrorLaRioja.tipoError.Sexo, contador, 5, Sexo)
                Throw New Exception("Error en el sexo")
            End Try
            Try
                raza = getRaza(raza)
            Catch ex As Exception
                varios._Bolo = bolo
                miError = New ErrorLaRioja(archivoTable, ErrorLaRioja.tipoError.Raza, contador, 6, raza)
                Throw New Exception("Error en la raza")
            End Try

            ' Output record order is bolo, ues, especie, fechaInscripcion, fechaNac, Sexo and
            ' raza, with species, sex and breed already replaced by their codes.
            Dim miAlta As String = "["
            miAlta &= bolo & "|"
            miAlta &= ues & "|"
            miAlta &= especie & "|"
            miAlta &= fechaInscripcion & "|"
            miAlta &= fechaNac & "|"
            miAlta &= Sexo & "|"
            miAlta &= raza & "]"
            Altas.Add(miAlta)
        Next
        Altas.Add("[W20]")

        ' Every entry, the closing [W20] included, ends with CRLF.
        Dim texto As String = ""
        For Each str As String In Altas
            texto &= str & vbCrLf
        Next

        ' The folder comes from the Destino key in the General section of settings.ini beside the
        ' executable, or defaults to a folder under My Documents; a La Rioja subfolder is appended
        ' either way.
        Dim ruta_carpeta_destino As String = InIAccess.INIRead(My.Application.Info.DirectoryPath & "\settings.ini", "General", "Destino", My.Computer.FileSystem.SpecialDirectories.MyDocuments & "\Miveto\Unitransfer")
        If ruta_carpeta_destino.EndsWith("\") Then
            ruta_carpeta_destino &= "La Rioja\"
        Else
            ruta_carpeta_destino &= "\La Rioja\"
        End If
        If Not IO.Directory.Exists(ruta_carpeta_destino) Then
            IO.Directory.CreateDirectory(ruta_carpeta_destino)
        End If
        Dim nombreAltas As String = ruta_carpeta_destino & Now.ToString("dd-MM-yyyy") & " Altas.txt"

        Dim i As Integer = 0
        ' Existing files are never overwritten: (1), (2) and so on are tried until a free name is
        ' found.
        While IO.File.Exists(nombreAltas)
            i += 1
            nombreAltas = ruta_carpeta_destino & Now.ToString("dd-MM-yyyy") & " Altas(" & i & ").txt"
        End While


        ' Only the two frame lines means there are no records, so nothing is written or opened,
        ' yet True is still returned.
        If Altas.Count > 2 Then
            IO.File.WriteAllText(nombreAltas, texto)
            ' Opens the new file with the program the system associates with .txt.
            Process.Start(nombreAltas)
        End If

        ' Count minus the two frame lines is the number of records written; blank input lines are
        ' not counted.
        mensaje = "Proceso finalizado con éxito." & vbCr & "Líneas procesadas: " & Altas.Count - 2
        Return True
    End Function

    ''' <summary>
    ''' Log lines carry bolo, holding and date in fields 0 to 2; table lines, read only when
    ''' conTable is True, take the date from field 3.
    ''' </summary>
    Public Function generarCensos(ByVal conTable As Boolean) As Boolean
        Dim arreglo() As String
        Dim Censos As New List(Of String)
        Dim contador As Integer = -1
        ' Counts every line read from both files, blank ones included, and is the figure the final
        ' message reports.
        Dim contGeneral As Integer = 0
        Dim miCenso As String = ""
        Censos.Add("[W99]")
        Try

            arreglo = IO.File.ReadAllLines(archivoLog)
            For Each linea As String In arreglo
                contador += 1
                contGeneral += 1
                padre.label1.Text = "Procesando línea : " & contador
                If contador Mod 50 = 0 Then Application.DoEvents()
                If linea = "" Then Continue For
                Dim campos() As String = linea.Split(";")
                Dim bolo As String = campos(0)
                Dim ues As String = "ES" & "26" & campos(1)
                Dim fechaInscripcion As String = campos(2).Replace("/", "")
                If ues.Length <> 14 Then
                    varios._Explotacion = campos(1)
                    miError = New ErrorLaRioja(archivoLog, ErrorLaRioja.tipoError.Explotacion, contador, 1, campos(1))
                    Throw New Exception("Error de explotación.")
                End If
                If fechaInscripcion.Length <> 8 Then
                    Throw New Exception("Error en la fecha de identificación")
                End If
                Dim lineaCenso As String = "["
                lineaCenso &= bolo & "|"
                lineaCenso &= fechaInscripcion & "|"
                lineaCenso &= ues & "]"
                Censos.Add(lineaCenso)
            Next
        Catch ex As Exception
            ' An error in the log loop ends that loop but keeps the records gathered so far. With
            ' conTable every such error is swallowed; without it, only exceptions whose message
            ' starts with Referencia are swallowed and the rest propagate.
            If Not conTable Then
                If Not ex.Message.StartsWith("Referencia") Then Throw ex
            End If
        End Try
        For Each str As String In Censos
            miCenso &= str & vbCrLf
        Next
        If conTable Then
            Dim arreglo2() As String
            arreglo2 = IO.File.ReadAllLines(archivoTable)
            Dim Censos2 As New List(Of String)
            Dim contador2 As Integer = -1
            For Each linea As String In arreglo2
                contador2 += 1
                contGeneral += 1
                ' Shows the combined position across both files.
                padre.label1.Text = "Procesando línea : " & contador + contador2
                If contador2 Mod 50 = 0 Then Application.DoEvents()
                If linea = "" Then Continue For
                Dim campos() As String = linea.Split(";")
                Dim bolo As String = campos(0)
                Dim ues As String = "ES" & "26" & campos(1)
                Dim fechaInscripcion As String = campos(3).Replace("/", "")
                If ues.Length <> 14 Then
                    varios._Explotacion = campos(1)
                    miError = New ErrorLaRioja(archivoTable, ErrorLaRioja.tipoError.Explotacion, contador2, 1, campos(1))
                    Throw New Exception("Error de explotación.")
                End If
                If fechaInscripcion.Length <> 8 Then
                    Throw New Exception("Error en la fecha de identificación")
                End If
                Dim lineaCenso As String = "["
                lineaCenso &= bolo & "|"
                lineaCenso &= fechaInscripcion & "|"
                lineaCenso &= ues & "]"
                ' The bolo is matched as the first field of a record in the text built so far. Duplicates
                ' within the table itself are all kept, since Censos2 joins the text only after this loop.
                If Not miCenso.Contains("[" & bolo & "|") Then
                    Censos2.Add(lineaCenso)
                End If
            Next
            For Each str As String In Censos2
                miCenso &= str & vbCrLf
            Next
        End If
        ' Unlike generarAltas, no line break follows the closing marker.
        miCenso &= "[W20]"

        Dim ruta_carpeta_destino As String = InIAccess.INIRead(My.Application.Info.DirectoryPath & "\settings.ini", "General", "Destino", My.Computer.FileSystem.SpecialDirectories.MyDocuments & "\Miveto\Unitransfer")
        If ruta_carpeta_destino.EndsWith("\") Then
            ruta_carpeta_destino &= "La Rioja\"
        Else
            ruta_carpeta_destino &= "\La Rioja\"
        End If
        If Not IO.Directory.Exists(ruta_carpeta_destino) Then
            IO.Directory.CreateDirectory(ruta_carpeta_destino)
        End If
        Dim nombreCenso As String = ruta_carpeta_destino & Now.ToString("dd-MM-yyyy") & " Censo.txt"

        Dim i As Integer = 0
        While IO.File.Exists(nombreCenso)
            i += 1
            nombreCenso = ruta_carpeta_destino & Now.ToString("dd-MM-yyyy") & " Censo(" & i & ").txt"
        End While

        ' Splitting on CR counts lines: with no records the text is [W99], CRLF, [W20], which
        ' gives 2 pieces, so nothing is written; one record gives 3.
        If miCenso.Split(vbCr).Length > 2 Then
            IO.File.WriteAllText(nombreCenso, miCenso)
            Process.Start(nombreCenso)
        End If

        mensaje = "Proceso finalizado con éxito." & vbCr & "Líneas procesadas: " & contGeneral
        Return True
    End Function

    ''' <summary>
    ''' Returns the error stored by the most recent failed check, or Nothing if none has failed on
    ''' this instance.
    ''' </summary>
    Public Function getError() As ErrorLaRioja
        Return miError
    End Function

    Public Overrides Function toString() As String
        Return mensaje
    End Function

#Region "Funciones privadas"

    ''' <summary>
    ''' Breed lines need at least three ';' fields. The first line whose field 2 equals valor
    ''' exactly (case-sensitive) supplies field 0 as the code; no match throws.
    ''' </summary>
    Private Function getRaza(ByVal valor As String) As String
        If listaRazas Is Nothing Then
            listaRazas = IO.File.ReadAllLines(My.Application.Info.DirectoryPath & "\data\rzrio.und")
        End If
        For Each linea As String In listaRazas
            If linea.Split(";")(2) = valor Then
                Return linea.Split(";")(0)
            End If
        Next
        Throw New Exception("Error en la raza")
    End Function

    ''' <summary>
    ''' Case-insensitive: HEMBRA maps to 02 and MACHO to 01; anything else throws, which
    ''' generarAltas records as a Sexo error.
    ''' </summary>
    Private Function getSexo(ByVal valor As String)
        If valor.ToUpper = "HEMBRA" Then
            Return "02"
        ElseIf valor.ToUpper = "MACHO" Then
            Return "01"
        Else
            Throw New Exception("Error en el sexo")
        End If
    End Function

    ''' <summary>
    ''' Case-insensitive: OVINO maps to 03 and CAPRINO to 04; other values throw, and generarAltas
    ''' records an Especie error.
    ''' </summary>
    Private Function getEspecie(ByVal valor As String) As String
        If valor.ToUpper = "OVINO" Then
            Return "03"
        ElseIf valor.ToUpper = "CAPRINO" Then
            Return "04"
        Else
            Throw New Exception("Error en la especie")
        End If
    End Function

#End Region


End Class

''' <summary>
''' Holds where a conversion failed (file path, error kind, zero-based line index, field index and
''' bad value) so that Corregir can rewrite that file.
''' </summary>
Public Class ErrorLaRioja
    Private archivo As String
    Private tipo As tipoError
    Private fila, columna As Integer
    Private valorError As String
    Public Enum archivoError
        Table
        Log
    End Enum

    Public Enum tipoError
        Explotacion
        Especie
        Sexo
        Raza
        FechaNacimiento
    End Enum

    Public Sub New(ByVal _archivo As String, ByVal _tipo As tipoError, ByVal _fila As Integer, ByVal _columna As Integer, ByVal _valorError As String)
        archivo = _archivo
        tipo = _tipo
        fila = _fila
        columna = _columna
        valorError = _valorError

    End Sub

    Public Function getTipo() As tipoError
        Return tipo
    End Function

    Public Function Corregir(ByVal valorCorrecto As String, ByVal todos As Boolean) As Boolean
        Dim arreglo() As String = IO.File.ReadAllLines(archivo)
        If Not todos Then
            Dim miLinea() As String = arreglo(fila).Split(";")
            miLinea(columna) = valorCorrecto
            Dim miString As String = ""
            ' The rebuild keeps every split element, so a line keeps all its fields and any
            ' trailing ";".
            For x = 0 To miLinea.Length - 1
                miString &= miLinea(x) & ";"
            Next
            ' Drops the last ';' the loop appended, e.g. A, B and C become A;B;C; and then A;B;C.
            arreglo(fila) = miString.Substring(0, miString.Length - 1)
        Else
            For z = 0 To arreglo.Length - 1
                ' Blank lines are kept as they are; every other line must have at least columna +
                ' 1 fields.
                If arreglo(z) = "" Then Continue For
                Dim miLinea() As String = arreglo(z).Split(";")
                If miLinea(columna) = valorError Then
                    miLinea(columna) = valorCorrecto
                End If
                Dim miString As String = ""
                For x = 0 To miLinea.Length - 1
                    miString &= miLinea(x) & ";"
                Next
                arreglo(z) = miString.Substring(0, miString.Length - 1)
            Next
        End If

        IO.File.WriteAllLines(archivo, arreglo)
        Return True
    End Function

End Class

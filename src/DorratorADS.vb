' Converts a semicolon-separated export into per-group output files under a dated folder whose
' root comes from settings.ini. Convertir is the main path. It first calls SepararExplotaciones,
' which removes duplicates through QuitaDuplicadosDorratorADS and a temporary file, then groups
' lines by column 4 into arrayGeneral. AnimalesPresentes, Sangrado and Perdidas then each walk
' arrayGeneral, keep some files and delete others, and raise the shared cuentaTareas and
' cuentaErrores counters. ReposicionXLS is a separate path that reads a file directly and builds
' one spreadsheet and one text file, leaving its summary in mensaje for ToString. Convertir resets
' only cuentaErrores, so cuentaLineas, cuentaTareas and arrayGeneral keep growing if the same
' instance converts twice.
Option Explicit On
Imports System.IO

Public Class DorratorADS
    ''' <summary>
    ''' List of groups. Each group is an ArrayList whose item 0 is the grouping key and whose later
    ''' items are the raw lines with that key, in file order.
    ''' </summary>
    Private arrayGeneral As New ArrayList
    ''' <summary>
    ''' Number of output files kept by the three writers; a file counts when at least one record in
    ''' its group qualified.
    ''' </summary>
    Private cuentaTareas As Integer
    ''' <summary>
    ''' Lines read by SepararExplotaciones on this instance, the first line included; it is shown in
    ''' progress and summary text.
    ''' </summary>
    Private cuentaLineas As Integer
    ''' <summary>
    ''' Form whose label1 shows progress and folder-creation failures.
    ''' </summary>
    Private padre As conversiones
    ''' <summary>
    ''' Summary of the last ReposicionXLS run; it stays empty until that method sets it.
    ''' </summary>
    Private mensaje As String = ""
    ''' <summary>
    ''' Records rejected because no output code could be built from them.
    ''' </summary>
    Private cuentaErrores As Integer
    ''' <summary>
    ''' Breed table loaded by getRaza on its first call and reused afterwards.
    ''' </summary>
    Private arrayRazas As ArrayList

    ''' <summary>
    ''' Returns the ReposicionXLS summary once one exists, otherwise the default type name.
    ''' </summary>
    Public Overrides Function ToString() As String
        If (mensaje = "") Then
            Return MyBase.ToString()
        Else
            Return mensaje
        End If
    End Function

    Public Sub New(ByVal oPadre As conversiones)
        padre = oPadre
    End Sub

    ''' <summary>
    ''' Groups the deduplicated lines by the field at indiceExplotacion. The line that makes
    ''' cuentaLineas 1 is grouped even when its key is empty; any later line with an empty key is
    ''' dropped.
    ''' </summary>
    Private Sub SepararExplotaciones(ByVal origen As String, ByVal indiceExplotacion As Integer)
        ' Works on a deduplicated temporary copy, which is deleted once it has been read.
        Dim archivo2 = QuitaDuplicadosDorratorADS(origen)
        Dim lectura = New StreamReader(archivo2)
        Dim _tabla As ArrayList
        While Not lectura.EndOfStream
            cuentaLineas += 1
            Dim linea = lectura.ReadLine
            Dim arraySeparador = linea.Split(";")
            If cuentaLineas <> 1 Then
                If arraySeparador(indiceExplotacion) = "" Then Continue While
            End If
            Dim numExplotacion = arraySeparador(indiceExplotacion)
            Dim encontrado As Boolean = False
            For i = 0 To arrayGeneral.Count - 1
                _tabla = arrayGeneral(i)
                If _tabla(0) = numExplotacion Then
                    encontrado = True
                    Exit For
                End If
            Next
            If Not encontrado Then
                _tabla = New ArrayList
                _tabla.Add(arraySeparador(indiceExplotacion))
                arrayGeneral.Add(_tabla)
            End If
            ' Every tenth line refreshes the label and pumps the message loop so the form stays
            ' responsive during long reads.
            If cuentaLineas Mod 10 = 0 Then

                padre.label1.Text = "Líneas procesadas: " & cuentaLineas & vbCrLf & "Explotaciones: " & arrayGeneral.Count
                Application.DoEvents()
            End If
            ' _tabla is either the matching group, left in place by Exit For, or the group just
            ' created, so the line always joins the group of its own key.
            _tabla.Add(linea)
        End While
        lectura.Close()
        File.Delete(archivo2)
    End Sub

    ''' <summary>
    ''' Keeps the first line for each value of field 0 and writes the kept lines to a new file in
    ''' the application folder, returning that path. Every line needs at least three fields, because
    ''' field 2 is read.
    ''' </summary>
    Public Function QuitaDuplicadosDorratorADS(ByVal origen As String) As String
        Dim lista = New ArrayList
        Dim Bolo, Ex As String
        Dim lectura = New StreamReader(origen)
        While Not lectura.EndOfStream
            lista.Add(lectura.ReadLine)
        End While
        lectura.Close()
        Dim arrayControl As New ArrayList
        Dim fecha As String = ""
        Dim generador As New Random
        ' The name is the day and month followed by a random number from 1 to 99 padded to three
        ' digits, for example ddMM then 005. StreamWriter overwrites a file that already has that
        ' name.
        Dim destino = My.Application.Info.DirectoryPath & "\" & Now.ToString("ddMM") & generador.Next(1, 100).ToString("000")

        Dim index As Integer = 0
        Dim cadenaEscritura As String = ""
        While index < lista.Count
            Dim registro As String = lista.Item(index)
            Dim separarRegistro = registro.Split(";")
            Bolo = separarRegistro(0)
            Ex = separarRegistro(2)
            ' A record is kept when its first field is empty or does not equal the first field of
            ' any earlier kept line.
            If Bolo = "" OrElse Not arrayControl.Contains(Bolo) Then
                ' The whole output is built in memory before a single write.
                cadenaEscritura &= registro & vbCrLf
                arrayControl.Add(Bolo)
            End If
            index += 1
        End While
        Dim escritor = New StreamWriter(destino)
        escritor.Write(cadenaEscritura)
        escritor.Close()
        Return destino
    End Function

    ''' <summary>
    ''' The order matters: grouping must fill arrayGeneral before the three writers run, and
    ''' cuentaErrores is reset after grouping because grouping never touches it.
    ''' </summary>
    Public Function Convertir(ByVal origen As String) As String
        SepararExplotaciones(origen, 4)
        cuentaErrores = 0
        AnimalesPresentes()
        Sangrado()
        Perdidas()
        ' The dated output folder is opened only when some file was kept; a failure to open it is
        ' ignored.
        If cuentaTareas > 0 Then
            Try
                Process.Start(INIAccess.INIRead(My.Application.Info.DirectoryPath & "\settings.ini", "GENERAL", "destino", My.Computer.FileSystem.SpecialDirectories.MyDocuments & "\Miveto\Unitransfer") & "\DATOS ADS\" & Now.ToString("dd_MM_yyyy"))
            Catch ex As Exception

            End Try
        End If
        ' The summary reports lines read and files kept, and adds the error count when any record
        ' was rejected.
        If cuentaErrores = 0 Then
            Return "Proceso finalizado con éxito." & vbCrLf &
                "Líneas procesadas: " & cuentaLineas & vbCrLf &
                 "Total tareas: " & cuentaTareas
        Else
            Return "Proceso finalizado con errores (" & cuentaErrores & ")." & vbCrLf &
               "Líneas procesadas: " & cuentaLineas & vbCrLf &
                "Total tareas: " & cuentaTareas
        End If
    End Function

    ''' <summary>
    ''' Writes one text file per group into the Presentes folder, with one line "code date time" for
    ''' each qualifying record. Files with no qualifying record are removed.
    ''' </summary>
    Private Sub AnimalesPresentes()
        ' The destination root comes from key destino in settings.ini, with a default under My
        ' Documents.
        Dim carpetaGeneral = INIAccess.INIRead(My.Application.Info.DirectoryPath & "\settings.ini", "general", "destino", My.Computer.FileSystem.SpecialDirectories.MyDocuments & "\Miveto\Unitransfer\")
        carpetaGeneral &= "\DATOS ADS\" & Today.ToString("dd_MM_yyyy") & "\Presentes\"
        Dim codigoCrotal, fechaEscritura, horaEscritura As String
        If Not Directory.Exists(carpetaGeneral) Then
            Try
                Directory.CreateDirectory(carpetaGeneral)
            Catch ex As Exception
                padre.label1.Text = "No hay permisos para crear la carpeta"
            End Try
        End If

        codigoCrotal = ""
        fechaEscritura = ""
        horaEscritura = ""
        Dim fecha As String = ""
        Dim hora As String = ""
        For i = 0 To arrayGeneral.Count - 1
            Dim _Tabla As ArrayList = arrayGeneral(i)
            Dim explotacion As String = _Tabla(0)
            ' An empty key becomes the current time HHmmss, only in this local variable.
            If explotacion = "" Then explotacion = Now.ToString("HHmmss")
            Dim archivo = carpetaGeneral & explotacion & ".txt"
            Dim puntero As Integer = 0
            ' Adds (1), (2) and so on until the name is unused, so earlier files are never
            ' overwritten.
            While File.Exists(archivo)
                puntero += 1
                archivo = carpetaGeneral & explotacion & "(" & puntero & ").txt"
            End While
            Dim destino = New StreamWriter(archivo)
            Dim markFile As Boolean = False
            For j = 1 To _Tabla.Count - 1
                Dim campos = _Tabla(j).ToString.Split(";")
                Dim borrarLinea As Boolean = False

                ' And binds tighter than Or here, so a record qualifies when field 0 or field 2 is
                ' set and fields 6 and 7 are both set, or whenever field 11 is S.
                If (campos(0) <> "" Or campos(2) <> "") And campos(6) <> "" And campos(7) <> "" Or campos(11).ToUpper = "S" Then
                    markFile = True
                    If campos(0) <> "" Then
                        ' Drops the first character of field 0 and puts A in front; for example
                        ' X123 becomes A123.
                        codigoCrotal = "A" & campos(0).Substring(1)
                    ElseIf campos(2) <> "" And campos(2).Length = 12 Then
                        ' A 12-character field 2 is appended to a fixed prefix; any other case
                        ' counts an error and the record is not written.
                        codigoCrotal = "A0040000724" & campos(2)
                    Else
                        cuentaErrores += 1
                        borrarLinea = True
                    End If
                    Try
                        If campos(6).Trim = "" Then
                            ' Field 9 stands in for an empty field 6 as the date, and field 10
                            ' stands in for an empty field 7 as the time.
                            fechaEscritura = Date.Parse(campos(9)).ToString("ddMMyy")
                        Else
                            fechaEscritura = Date.Parse(campos(6)).ToString("ddMMyy")
                        End If
                    Catch ex As Exception
                        ' On a parse failure the date of the previous qualifying record is reused;
                        ' it starts empty and carries across groups within this call.
                        fechaEscritura = fecha
                    End Try
                    Try
                        If campos(7).Trim = "" Then
                            horaEscritura = Date.Parse(campos(10)).ToString("HHmmss")
                        Else
                            horaEscritura = Date.Parse(campos(7)).ToString("HHmmss")
                        End If
                    Catch ex As Exception
                        horaEscritura = hora
                    End Try
                    If Not borrarLinea Then
                        destino.WriteLine(codigoCrotal & " " & fechaEscritura & " " & horaEscritura)
                    End If
                    ' The date and time are remembered even for a rejected record, so a later
                    ' failed parse can fall back to them.
                    fecha = fechaEscritura
                    hora = horaEscritura
                End If
            Next
            destino.Close()
            ' markFile is set for every qualifying record, whether it was written or rejected.
            If markFile Then
                cuentaTareas += 1
            Else
                File.Delete(archivo)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Builds one spreadsheet per non-empty group in the Sangrado folder from records whose field
    ''' 11 is S. A single COM automation instance serves all groups and is quit in Finally, even
    ''' when an exception escapes.
    ''' </summary>
    Private Sub Sangrado()
        Dim BoloActual As String
        Dim numOrden As Integer
        Dim aplicacioneXLSSangShow As Object = CreateObject("Excel.Application")
        Try

        For i = 0 To arrayGeneral.Count - 1
            Dim _Tabla As ArrayList = arrayGeneral(i)
            ' Groups that hold only their key have no records and are skipped.
            If _Tabla.Count <= 1 Then Continue For
            Dim carpetaSangrado = INIAccess.INIRead(My.Application.Info.DirectoryPath & "\settings.ini", "GENERAL", "destino", My.Computer.FileSystem.SpecialDirectories.MyDocuments & "\Miveto\Unitransfer") & "\DATOS ADS\" & Now.ToString("dd_MM_yyyy") & "\Sangrado"
            If Not Directory.Exists(carpetaSangrado) Then
                Try
                    Directory.CreateDirectory(carpetaSangrado)

                Catch ex As Exception

                End Try
            End If

            ' The time replacement is written back into the group, so Perdidas later uses this
            ' same key.
            If _Tabla(0) = "" Then _Tabla(0) = Now.ToString("HHmmss")
            Dim archivoSangrado As String = carpetaSangrado & "\" & _Tabla(0) & ".xls"
            Dim cont2 As Integer = 0
            While System.IO.File.Exists(archivoSangrado)
                cont2 += 1
                archivoSangrado = carpetaSangrado & "\" & _Tabla(0) & "(" & cont2 & ").xls"
            End While

            ' The array has 4401 rows by 5 columns with row 0 as the header, so a group can hold
            ' at most 4400 records.
            Dim arraySangradoShow(4400, 4)
            arraySangradoShow(0, 0) = "Nº ORDEN"
            arraySangradoShow(0, 1) = "Nº CROTAL"
            arraySangradoShow(0, 2) = "Nº MICROCHIP"
            arraySangradoShow(0, 3) = "OBSERVACIONES"

            Dim markFile As Boolean = False
            Dim j As Integer
            For j = 1 To _Tabla.Count - 1
                Dim borrarLinea As Boolean = False
                Dim datosLinea() As String = _Tabla(j).ToString.Split(";")
                If datosLinea(11).ToUpper = "S" Then
                    BoloActual = ""
                    numOrden = 0
                    Dim boloMicrochip As String = ""
                    Dim observacionesBolo As String = ""

                    markFile = True

                    ' CInt throws on a non-numeric field 3; that exception leaves the method after
                    ' Finally quits the automation instance.
                    numOrden = CInt(datosLinea(3))
                    ' The second field comes from field 2 when it is set. Otherwise it is ES plus
                    ' the last 12 characters of field 0, and a field 0 shorter than 12 characters
                    ' is an error.
                    If datosLinea(2) = "" Then
                        If datosLinea(0).Length < 12 Then
                            cuentaErrores += 1
                            borrarLinea = True
                        Else
                            boloMicrochip = "ES" & datosLinea(0).Substring(datosLinea(0).Length - 12)
                        End If
                    Else
                        boloMicrochip = datosLinea(2)
                    End If
                    If datosLinea(0) <> "" Then
                        BoloActual = "A" & datosLinea(0).Substring(1)
                    ElseIf datosLinea(2).Length = 12 Then
                        BoloActual = "A0040000724" & datosLinea(2)
                        boloMicrochip = "ES" & BoloActual.Substring(11)
                    Else
                        ' This rejection does not add to cuentaErrores.
                        borrarLinea = True
                    End If

                    If datosLinea(5) = "" Then
                        observacionesBolo = ""
                    Else
                        ' Only the first character of field 5 is kept.
                        observacionesBolo = datosLinea(5)(0)
                    End If

                    If Not borrarLinea Then
                        ' Rows are placed at the record's position j, so records that do not
                        ' qualify leave blank rows.
                        arraySangradoShow(j, 0) = numOrden
                        arraySangradoShow(j, 1) = boloMicrochip
                        arraySangradoShow(j, 2) = BoloActual
                        arraySangradoShow(j, 3) = observacionesBolo
                    End If
                End If
            Next

            Dim libroSangradoShow, hojaSangradoShow, rangoSangradoShow As Object
            libroSangradoShow = aplicacioneXLSSangShow.Workbooks.Add
            hojaSangradoShow = libroSangradoShow.Worksheets.Item(1)
            ' After the loop j equals _Tabla.Count. For example, 3 records give Count 4, and the
            ' range A1:E4 holds the header plus 3 rows.
            rangoSangradoShow = hojaSangradoShow.Range("A" & CStr(1) & ":E" & CStr(j))
            rangoSangradoShow.Value = arraySangradoShow


            Try
                ' Saves with an explicit format code first and falls back to the default format if
                ' that call fails.
                hojaSangradoShow.SaveAs(archivoSangrado, 56)
                libroSangradoShow.close(False)
            Catch exception As Exception
                hojaSangradoShow.SaveAs(archivoSangrado)
                libroSangradoShow.close(False)
            End Try

            ' Files with no record marked S are deleted after saving.
            If markFile Then
                cuentaTareas += 1
            Else
                File.Delete(archivoSangrado)
            End If
        Next
        Finally
            aplicacioneXLSSangShow.Quit()
        End Try
    End Sub

    ''' <summary>
    ''' Writes a semicolon file with a header per group into the Pérdidas folder, with one line for
    ''' each record whose field 8 is set. Each line carries the code, field 8 and field 9.
    ''' </summary>
    Private Sub Perdidas()
        Dim bolo As String
        Dim tipoPerdida, fecha As String
        For i = 0 To arrayGeneral.Count - 1
            Dim _Tabla As ArrayList = arrayGeneral(i)
            'CREACION CARPETA PÉRDIDAS
            Dim carpetaPerdidas = INIAccess.INIRead(My.Application.Info.DirectoryPath & "\settings.ini", "GENERAL", "destino", My.Computer.FileSystem.SpecialDirectories.MyDocuments & "\Miveto\Unitransfer") & "\DATOS ADS\" & Now.ToString("dd_MM_yyyy") & "\Pérdidas\"
            If Not Directory.Exists(carpetaPerdidas) Then
                Try
                    Directory.CreateDirectory(carpetaPerdidas)
                Catch ex As Exception

                End Try
            End If

            'ARCHIVO DESTINO
            If _Tabla(0) = "" Then _Tabla(0) = Now.ToString("HHmmss")
            ' The key may already hold the time set by Sangrado.
            Dim archivo As String = carpetaPerdidas & "\" & _Tabla(0) & ".txt"
            Dim numeroArchivo As Integer = 0
            While File.Exists(archivo)
                numeroArchivo += 1
                archivo = carpetaPerdidas & "\" & _Tabla(0) & "(" & numeroArchivo & ").txt"
            End While
            Dim destino = New StreamWriter(archivo)
            destino.WriteLine("BOLO;TIPO PÉRDIDA;FECHA")
            Dim markFile As Boolean = False
            For j = 1 To _Tabla.Count - 1
                Dim campos = _Tabla(j).ToString.Split(";")
                Dim borrarLinea As Boolean = False
                ' markFile is set for every record with field 8 set, whether it was written or
                ' rejected.
                If campos(8) <> "" Then
                    Dim linea As String
                    If campos(0) <> "" Then
                        bolo = "A" & campos(0).Substring(1)
                    Else
                        If campos(2).Length = 12 Then
                            bolo = "A0040000724" & campos(2)
                        Else
                            cuentaErrores += 1
                            borrarLinea = True
                        End If
                    End If
                    tipoPerdida = campos(8)
                    fecha = campos(9)
                    linea = bolo & ";" & tipoPerdida & ";" & fecha
                    markFile = True
                    If Not borrarLinea Then
                        destino.WriteLine(linea)
                    End If
                End If
            Next
            destino.Close()
            If Not markFile Then
                File.Delete(archivo)
            Else
                cuentaTareas += 1
            End If
        Next
    End Sub

    ''' <summary>
    ''' Reads a file on its own path, independent of arrayGeneral. It builds a spreadsheet row for
    ''' each line that has any of fields 12, 13, 14 or 21 set, and a bracketed, pipe-delimited
    ''' record for each line that converts cleanly. Per-line failures are collected into mensaje
    ''' instead of stopping the run.
    ''' </summary>
    Public Function ReposicionXLS(ByVal archivo As String) As Boolean
        Dim _lineas() As String = System.IO.File.ReadAllLines(archivo)
        ' Holds one row per input line plus a header row in row 0, with 7 columns.
        Dim arrayExcel(_lineas.Length, 6) As String
        ' Starts with one empty slot; the first good record fills it and each later record grows
        ' the array by one.
        Dim arrayReposicion() As String = New String(0) {}
        arrayExcel(0, 0) = "Bolo"
        arrayExcel(0, 1) = "Cría"
        arrayExcel(0, 2) = "Collar"
        arrayExcel(0, 3) = "Calif."
        arrayExcel(0, 4) = "Sexo"
        arrayExcel(0, 5) = "Tubo"
        arrayExcel(0, 6) = "Explotación"
        Dim contEscribir = 0, cont = 0
        Dim erroresLineas As String = ""
        For Each linea As String In _lineas
            cont += 1
            If cont Mod 10 = 0 Then
                padre.label1.Text = "Procesando línea " & cont
                Application.DoEvents()
            End If
            ' A row is skipped only when all four fields are empty.
            If Not (linea.Split(";")(12) = "" And linea.Split(";")(13) = "" And linea.Split(";")(14) = "" And linea.Split(";")(21) = "") Then
                contEscribir += 1
                Try
                    ' If a later field fails, the row is cleared and not counted.
                    arrayExcel(contEscribir, 0) = "A" & linea.Split(";")(0).Substring(1)
                    arrayExcel(contEscribir, 1) = linea.Split(";")(12)
                    arrayExcel(contEscribir, 2) = linea.Split(";")(13)
                    arrayExcel(contEscribir, 3) = linea.Split(";")(14)
                    arrayExcel(contEscribir, 4) = linea.Split(";")(16)
                    Try
                        ' The tube is field 17 followed by field 18 padded to four digits, so AB
                        ' and 7 give AB0007. A non-integer field 18 is kept as it is.
                        arrayExcel(contEscribir, 5) = linea.Split(";")(17) & Integer.Parse(linea.Split(";")(18)).ToString("0000")
                    Catch ex As Exception
                        arrayExcel(contEscribir, 5) = linea.Split(";")(17) & linea.Split(";")(18)
                    End Try
                    arrayExcel(contEscribir, 6) = "ES" & linea.Split(";")(21)
                Catch ex As Exception
                    For k = 0 To 6
                        arrayExcel(contEscribir, k) = Nothing
                    Next
                    ' Decrementing lets the next good line reuse the cleared row, so written rows
                    ' stay packed from row 1.
                    contEscribir -= 1
                    erroresLineas &= vbCrLf & "Línea " & cont & ": " & ex.Message
                End Try
            End If
            'GENERACION DEL ARRAY DE REPOSICION
            Try
                Dim bolo As String = "A" & linea.Split(";")(0).Substring(1)
                Dim microchip As String = ""
                ' A microchip is set only when field 0 from position 8 starts with 724; it is then
                ' ES plus field 0 from position 11.
                If linea.Split(";")(0).Substring(8).StartsWith("724") Then microchip = "ES" & linea.Split(";")(0).Substring(11)

                ' Slashes are removed from field 22.
                Dim fechaLinea As String = linea.Split(";")(22).Replace("/", "")
                Dim tipoInforme As String = "24"
                ' The helpers throw on unknown values, which drops this line's record and appends
                ' the first failure message.
                Dim explotacion As String = compruebaExplotacion(linea.Split(";")(21))
                Dim especie As String = getEspecie(linea.Split(";")(19))
                Dim raza As String = getRaza(linea.Split(";")(20))
                Dim tubo As String
                Try
                    tubo = linea.Split(";")(17) & Integer.Parse(linea.Split(";")(18)).ToString("0000")
                Catch ex As Exception
                    tubo = linea.Split(";")(17) & linea.Split(";")(18)
                End Try
                Dim mesAnio As String
                Try
                    ' Field 15 is turned into month and two-digit year; unparseable text is kept
                    ' as it is.
                    mesAnio = Date.Parse(linea.Split(";")(15)).ToString("MMyy")
                Catch ex As Exception
                    mesAnio = linea.Split(";")(15)
                End Try

                Dim sexo As String = getSexo(linea.Split(";")(16))
                ' A Nothing string equals "" in VB, so this is true only before the first record
                ' is stored.
                If arrayReposicion.Length = 1 And arrayReposicion(0) = "" Then
                    arrayReposicion(0) = "[|" & bolo & "|" & microchip & "|" & fechaLinea & "|" & tipoInforme & "|" & explotacion & "|" & especie & "|" & raza & "|" & tubo & "|" & mesAnio & "|" & sexo & "|]"
                Else
                    ReDim Preserve arrayReposicion(arrayReposicion.Length)
                    arrayReposicion(arrayReposicion.Length - 1) = "[|" & bolo & "|" & microchip & "|" & fechaLinea & "|" & tipoInforme & "|" & explotacion & "|" & especie & "|" & raza & "|" & tubo & "|" & mesAnio & "|" & sexo & "|]"
                End If

            Catch ex As Exception
                erroresLineas &= vbCrLf & "Línea " & cont & ": " & ex.Message
            End Try
        Next


        Dim aplicacioneXLS As Object = CreateObject("Excel.Application")
        Dim libroXLS, hojaXLS, rangoXLS As Object
        libroXLS = aplicacioneXLS.Workbooks.Add
        hojaXLS = libroXLS.Worksheets(1)
        ' The range covers the header plus contEscribir rows, which matches the packed rows.
        rangoXLS = hojaXLS.Range("A1:G" & contEscribir + 1)
        rangoXLS.Value = arrayExcel
        rangoXLS.Columns("A:G").Autofit
        'RUTA & NOMBRE: _libroDestino
        Dim carpetaDestino = INIAccess.INIRead(My.Application.Info.DirectoryPath & "\settings.ini", "general", "destino", My.Computer.FileSystem.SpecialDirectories.MyDocuments & "\Miveto\Unitransfer\")
        carpetaDestino &= "\DATOS ADS\" & Today.ToString("dd_MM_yyyy") & "\Reposición\"
        If Not Directory.Exists(carpetaDestino) Then
            Try
                Directory.CreateDirectory(carpetaDestino)

            Catch ex As Exception
                padre.label1.Text = "No hay permisos para crear la carpeta"
            End Try
        End If
        ' The name takes the form REP_ plus the date, with a counter from 1 added while the name
        ' is in use.
        Dim _libroDestino As String = carpetaDestino & "REP_" & Now.ToString("dd-MM-yy") & ".xls"


        Dim cont2 As Integer = 1
        While File.Exists(_libroDestino)
            _libroDestino = carpetaDestino & "REP_" & Now.ToString("dd-MM-yy") & "(" & cont2 & ").xls"
            cont2 += 1
        End While

        ' The upper bound equals the input line count, so only an empty input closes the workbook
        ' unsaved and quits.
        If arrayExcel.GetUpperBound(0) <> 0 Then
            Try
                libroXLS.SaveAs(_libroDestino, 56)
            Catch ex As Exception
                libroXLS.SaveAs(_libroDestino)
            End Try

            ' The saved workbook is left open and visible for the user instead of being quit.
            aplicacioneXLS.Visible = True
        Else
            libroXLS.Close(False)
            aplicacioneXLS.Quit()
        End If

        ' Releases the local references to the COM objects.
        hojaXLS = Nothing
        libroXLS = Nothing
        aplicacioneXLS = Nothing

        'RUTA & NOMBRE: _libroDestino
        carpetaDestino = INIAccess.INIRead(My.Application.Info.DirectoryPath & "\settings.ini", "general", "destino", My.Computer.FileSystem.SpecialDirectories.MyDocuments & "\Miveto\Unitransfer\")
        carpetaDestino &= "\DATOS ADS\" & Today.ToString("dd_MM_yyyy") & "\Reposición\"
        If Not Directory.Exists(carpetaDestino) Then
            Try
                Directory.CreateDirectory(carpetaDestino)

            Catch ex As Exception
                padre.label1.Text = "No hay permisos para crear la carpeta"
            End Try
        End If
        ' The text output uses the same folder, with the prefix RIIA_ and the same collision
        ' counter.
        _libroDestino = carpetaDestino & "RIIA_" & Now.ToString("dd-MM-yy") & ".txt"


        cont2 = 1
        While File.Exists(_libroDestino)
            _libroDestino = carpetaDestino & "RIIA_" & Now.ToString("dd-MM-yy") & "(" & cont2 & ").txt"
            cont2 += 1
        End While

        IO.File.WriteAllLines(_libroDestino, arrayReposicion)
        ' Opens the written text file with its associated program.
        Process.Start(_libroDestino)

        ' The summary counts spreadsheet rows and text records, followed by every collected
        ' per-line error.
        mensaje = If(erroresLineas = "", "El proceso ha finalizado con éxito.", "El proceso ha finalizado con errores.") &
            vbCrLf & "Líneas reposición : " & contEscribir &
             vbCrLf & "Líneas RIIA : " & arrayReposicion.Length & erroresLineas
        ' Returns True whenever it finishes; problems are reported only through mensaje.
        Return True
    End Function

    ''' <summary>
    ''' Returns ES plus the value when it is exactly 12 digit characters; otherwise it throws with
    ''' the value in the message.
    ''' </summary>
    Function compruebaExplotacion(ByVal numEx As String) As String
        'a)Que sea un número de 12 dígitos 
        Dim todoDigitos As Boolean = True
        Dim numerosEx() As Char = numEx.ToCharArray
        Dim i As Integer
        For i = 0 To numerosEx.Length - 1 And todoDigitos
            If (Not Char.IsDigit(numerosEx(i))) Then
                todoDigitos = False
            End If
        Next
        If numEx.Length = 12 And todoDigitos Then
            'todo OK
            Return "ES" & numEx
        Else
            Throw New Exception("Error en el número de explotación(ES" & numEx & ").")
        End If
    End Function
    ''' <summary>
    ''' Maps OVINO to 02 and CAPRINO to 04, ignoring case; any other value is stored in
    ''' varios._Especie before the method throws.
    ''' </summary>
    Private Function getEspecie(ByVal Espec As String) As String
        If Espec.ToUpper = "OVINO" Then
            getEspecie = "02"
        ElseIf Espec.ToUpper = "CAPRINO" Then
            getEspecie = "04"
        Else
            varios._Especie = Espec
            Throw New Exception("Error en la especie")
        End If
    End Function
    ''' <summary>
    ''' Looks up the breed, ignoring case, against the first field of each line in data\rzargn.und
    ''' and returns that line's second field. On no match it stores the value in varios._RazaAntigua
    ''' and throws.
    ''' </summary>
    Private Function getRaza(ByVal _raza As String) As String
        If arrayRazas Is Nothing Then
            Dim archivo As New IO.StreamReader(AppDomain.CurrentDomain.BaseDirectory & "data\rzargn.und")
            arrayRazas = New ArrayList
            While Not archivo.EndOfStream
                arrayRazas.Add(archivo.ReadLine)
            End While
            archivo.Close()

        End If

        For i = 0 To arrayRazas.Count - 1
            Dim linea() As String = arrayRazas(i).ToString.Split(";")
            If linea(0).ToUpper = _raza.ToUpper Then
                Return linea(1)
            End If
        Next
        varios._RazaAntigua = _raza
        Throw New Exception("ERROR. No se encuentra la raza (" & _raza & ")")

    End Function
    ''' <summary>
    ''' Maps HEMBRA to 02 and MACHO to 01, ignoring case; any other value is stored in varios._Sexo
    ''' before the method throws.
    ''' </summary>
    Private Function getSexo(ByVal SexoActual As String) As String
        If SexoActual.ToUpper = "HEMBRA" Then
            getSexo = "02"
        ElseIf SexoActual.ToUpper = "MACHO" Then
            getSexo = "01"
        Else
            varios._Sexo = SexoActual
            Throw New Exception("No se reconoce el sexo.")
        End If
    End Function
End Class

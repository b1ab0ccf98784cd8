' Converts semicolon-separated records into bracketed, pipe-separated lines for Extremadura,
' either as a full identification file (CrearFichero) or as bolus-only lists (LecturaContinua).
' CrearFichero runs each row through the private checks, which return the normalized value or
' throw after storing the rejected input in shared fields, and it stops at the first failure,
' deleting the partial file. LecturaContinua writes one dated file when the first input line has
' four fields; otherwise it groups bolus numbers by holding and writes one file per holding.
' CrearFichero returns its status text, while LecturaContinua returns True or False and leaves the
' text in Mensaje for getMensaje.
Imports System.IO

''' <summary>
''' Clase para generar los ficheros de identificación y movimiento de Extremadura.
''' </summary>
''' <remarks>Extremadura</remarks>
Public Class Extremadura
    ''' <summary>
    ''' Both conversions write progress to Padre.label1; the constructor assigns any Form to this
    ''' conversiones field, so the form passed must really be a conversiones or the assignment
    ''' throws.
    ''' </summary>
    Private Padre As conversiones
    ''' <summary>
    ''' This status text is set only by LecturaContinua and is read through getMensaje.
    ''' </summary>
    Private Mensaje As String

    Public Sub New(ByRef oMain As Form)
        Padre = oMain
    End Sub

    ''' <summary>
    ''' Scans Data\rzexto.und line by line and returns the second field of the first line whose
    ''' first field matches, ignoring case; a miss stores the code in _RazaAntigua and throws.
    ''' </summary>
    Private Function RazaOvino(ByVal _Raza As String) As String
        Dim lector As New StreamReader(AppDomain.CurrentDomain.BaseDirectory & "\Data\rzexto.und")
        While Not (lector.EndOfStream)
            Dim linea As String() = lector.ReadLine().Split(CChar(";"))
            If (linea(0).ToUpper = _Raza.ToUpper) Then
                lector.Close()
                Return linea(1)
            End If
        End While
        lector.Close()
        _RazaAntigua = _Raza
        Throw New Exception("La raza ovina " & _Raza.ToUpper & " no existe.")
    End Function

    ''' <summary>
    ''' Same lookup against Data\rzextc.und, for caprine breeds.
    ''' </summary>
    Private Function RazaCaprino(ByVal _Raza As String) As String
        Dim lector As New StreamReader(AppDomain.CurrentDomain.BaseDirectory & "\Data\rzextc.und")
        While Not (lector.EndOfStream)
            Dim linea As String() = lector.ReadLine().Split(CChar(";"))
            If (linea(0).ToUpper = _Raza.ToUpper) Then
                lector.Close()
                Return linea(1)
            End If
        End While
        lector.Close()
        _RazaAntigua = _Raza
        Throw New Exception("La raza caprina " & _Raza.ToUpper & " no existe.")
    End Function

    ''' <summary>
    ''' Throws unless both dates parse and birth is strictly earlier. The Catch recognizes the
    ''' ordering error by its exact message, and any parse failure gets the generic one. Both raw
    ''' strings go to _FechaNac and _FechaIde before rethrowing; the local Mensaje shadows the
    ''' field, so the field is untouched.
    ''' </summary>
    Private Sub ComprobarFechas(ByVal _FNacimiento As String, ByVal _FIdentificacion As String)
        Try
            If Not Date.Parse(_FNacimiento) < Date.Parse(_FIdentificacion) Then
                Throw New Exception("La fecha de nacimiento ha de ser anterior a la de identificación.")
            End If
        Catch ex As Exception
            Dim Mensaje As String
            If ex.Message = "La fecha de nacimiento ha de ser anterior a la de identificación." Then
                Mensaje = ex.Message
            Else
                Mensaje = "Error en la fecha de nacimiento y/o de identificación"
            End If
            _FechaNac = _FNacimiento
            _FechaIde = _FIdentificacion
            Throw New Exception(Mensaje)
        End Try
    End Sub

    ''' <summary>
    ''' Only species 2 and 3 are accepted, and CrearFichero treats 2 as ovine and 3 as caprine.
    ''' </summary>
    Private Function compruebaEspecie(ByVal _Especie As Integer) As Integer
        If _Especie = 2 Or _Especie = 3 Then
            Return _Especie
        End If
        Throw New Exception("La especie indicada no existe.")
    End Function

    ''' <summary>
    ''' A 23-character bolus keeps its length, with its first character replaced by A: 1 followed by
    ''' 22 digits becomes A followed by the same 22 digits.
    ''' </summary>
    Private Function CambiaChip(ByVal _Chip As String) As String
        If _Chip.Length = 23 Then
            Return "A" & _Chip.Substring(1)
        End If
        Throw New Exception("El número de bolo no es válido.")
    End Function

    ''' <summary>
    ''' A holding must be exactly 9 characters and is returned unchanged; its content is not
    ''' checked.
    ''' </summary>
    Private Function CompruebaExplotacion(ByVal _Explotacion As String) As String
        If _Explotacion.Length = 9 Then
            Return _Explotacion
        End If
        varios._Explotacion = _Explotacion
        Throw New Exception("El número de explotación no es válido(" & _Explotacion & ".")

    End Function

    ''' <summary>
    ''' H and M are accepted in either case and returned upper-cased.
    ''' </summary>
    Private Function CompruebaSexo(ByVal _Sexo As String) As String
        If _Sexo.ToUpper = "H" Or _Sexo.ToUpper = "M" Then
            Return _Sexo.ToUpper
        End If
        varios._Sexo = _Sexo
        Throw New Exception("El sexo introducido no es válido.")
    End Function

    Public Function CrearFichero(ByVal _origen As String) As String
        Dim _Destino, _Error As String
        ' The folder is the destino setting from settings.ini plus an Extremadura subfolder; if it
        ' cannot be created, that message is returned before the source is read.
        Dim _Carpeta As String = INIRead(AppDomain.CurrentDomain.BaseDirectory & "\settings.ini", "general", "destino", My.Computer.FileSystem.SpecialDirectories.MyDocuments & "\Miveto\Unitransfer") & "\Extremadura"
        Try
            If Not IO.Directory.Exists(_Carpeta) Then
                IO.Directory.CreateDirectory(_Carpeta)
            End If
        Catch ex As Exception
            _Error = "No se puede acceder a la carpeta de destino"
            GoTo salida
        End Try

        ' On a clash, "x.txt" becomes "x(1).txt", then "x(2).txt", and so on.
        _Destino = NombreLibre(_Carpeta & "\" & Path.GetFileNameWithoutExtension(_origen), Path.GetExtension(_origen))
        ' The output file is created before any row is read, so an empty source still produces an
        ' empty file, which is opened at the end.
        Dim escritor As New StreamWriter(_Destino)
        Dim lector As New StreamReader(_origen)
        Dim NumeroLinea As Integer = 0
        While (Not lector.EndOfStream)
            NumeroLinea += 1
            ' Progress and DoEvents run every 100 lines, counted before the line is read.
            If NumeroLinea Mod 100 = 0 Then
                Padre.label1.Text = "Líneas procesadas: " & NumeroLinea
                Application.DoEvents()
            End If
            Try
                ' Row layout: 0 bolus, 1 holding, 2 species, 3 ovine breed, 4 caprine breed, 5
                ' sex, 6 birth, 7 identification. Every line must validate, so a blank line fails
                ' in CambiaChip.
                Dim linea As String() = lector.ReadLine().Split(CChar(";"))
                Dim nLinea As String = "["
                nLinea &= Me.CambiaChip(linea(0)) & "|"
                nLinea &= Me.CompruebaExplotacion(linea(1)) & "|"
                Dim especie As Integer = Me.compruebaEspecie(CInt(linea(2)))
                nLinea &= especie & "|"
                ' Species 2 fills the ovine slot and leaves the caprine one empty, and 3 does the
                ' opposite, giving [chip|holding|species|ovine|caprine|sex|birth|id].
                If especie = 2 Then
                    nLinea &= Me.RazaOvino(linea(3)) & "||"
                ElseIf especie = 3 Then
                    nLinea &= "|" & Me.RazaCaprino(linea(4)) & "|"
                End If
                nLinea &= Me.CompruebaSexo(linea(5)) & "|"
                Me.ComprobarFechas(linea(6), linea(7))
                nLinea &= (Date.Parse(linea(6))).ToString("ddMMyyyy") & "|"
                nLinea &= (Date.Parse(linea(7))).ToString("ddMMyyyy") & "]"
                escritor.WriteLine(nLinea)
            Catch ex As Exception
                ' The first failure closes both streams, deletes the output and returns the
                ' message with the 1-based line number.
                lector.Close()
                escritor.Close()

                lector.Dispose()
                escritor.Dispose()

                File.Delete(_Destino)
                _Error = ex.Message & vbNewLine & "Línea:" & NumeroLinea
                GoTo salida
            End Try
        End While

        escritor.Close()
        lector.Close()

        ' On success the file is opened, and the reported count includes every line read.
        Process.Start(_Destino)
        _Error = "El proceso ha finalizado con éxito." & vbNewLine & "Líneas procesadas: " & NumeroLinea

salida:
        Return _Error
    End Function

    ''' <summary>
    ''' Lectura continua de Extremadura
    ''' </summary>
    ''' <param name="ruta">Ruta del fichero a transformar</param>
    ''' <remarks>Lectura Continua de Extremadura</remarks>
    Public Function LecturaContinua(ByVal ruta As String) As Boolean
        ' Any unexpected exception becomes False, with ERROR: and its message stored in Mensaje.
        Try
            '_______________________________________________________________________________________________
            'Control de carpeta destino
            Dim Carpeta As String = INIRead(AppDomain.CurrentDomain.BaseDirectory & "\settings.ini", "general", "destino", My.Computer.FileSystem.SpecialDirectories.MyDocuments & "\Miveto\Unitransfer") & "\Extremadura"

            Try
                If Not IO.Directory.Exists(Carpeta) Then
                    IO.Directory.CreateDirectory(Carpeta)
                End If
            Catch ex As Exception
                Mensaje = "No se puede acceder a la carpeta de destino"
                Return False
            End Try
            '_______________________________________________________________________________________________

            'Situar el archivo de destino
            Dim Destino As String = Carpeta & "\Lengua azul " & Now.ToString("dd-MM-yyyy") & ".txt"
            ' Simple-mode output is named Lengua azul plus today's date, with (1), (2) and so on
            ' appended on a clash.
            Dim iFichero As Integer = 0
            While (File.Exists(Destino))
                iFichero += 1
                Destino = Carpeta & "\Lengua azul " & Now.ToString("dd-MM-yyyy") & "(" & iFichero & ").txt"
            End While

            ' The mode is chosen from the first line only: four fields selects the simple list and
            ' anything else the per-holding grouping. An empty input file throws on
            ' lineasEntrada(0) and is reported through the outer Catch.
            Dim lineasEntrada As String() = IO.File.ReadAllLines(ruta)
            If lineasEntrada(0).Split(CChar(";")).Length = 4 Then
                '_______________________________________________________________________________________________
                'Versión simplificada, pocas líneas
                Dim lineasProcesadas As New List(Of String)
                For Each l As String In lineasEntrada
                    If l = "" Then
                        GoTo siguiente
                    End If
                    ' Each non-empty line becomes [A + bolus without its first character];
                    ' duplicates are kept in this mode.
                    lineasProcesadas.Add("[A" & l.Split(CChar(";"))(0).Substring(1) & "]")
                    If lineasProcesadas.Count Mod 50 = 0 Then
                        Padre.label1.Text = "Líneas procesadas = " & lineasProcesadas.Count
                        Application.DoEvents()
                    End If
siguiente:
                Next
                IO.File.WriteAllLines(Destino, lineasProcesadas.ToArray)

                Process.Start(Destino)
                Mensaje = "Proceso terminado con éxito." & vbNewLine & "Líneas procesadas = " & lineasProcesadas.Count
                Return True
                '_______________________________________________________________________________________________
            Else
                'Versión compleja, muchas líneas
                Dim lineasProcesadas As New List(Of List(Of String))
                iFichero = 0
                For Each l As String In lineasEntrada
                    iFichero += 1
                    If l = "" Then
                        GoTo siguienteExplotacion
                    End If
                    Dim _Linea As String = "[A" & l.Split(CChar(";"))(0).Substring(1) & "]"
                    ' The holding comes from field 3, so in this mode every non-empty line needs
                    ' at least four fields.
                    Dim _explo As String = l.Split(CChar(";"))(3)
                    Dim lineaSelecionada As List(Of String) = Nothing
                    For Each _la As List(Of String) In lineasProcesadas
                        If _la(0) = _explo Then
                            lineaSelecionada = _la
                            Exit For
                        End If
                    Next
                    If lineaSelecionada Is Nothing Then
                        lineaSelecionada = New List(Of String)
                        lineaSelecionada.Add(_explo)
                        lineasProcesadas.Add(lineaSelecionada)
                    End If
                    ' A bolus line repeated within one holding is written only once.
                    If Not lineaSelecionada.Contains(_Linea) Then
                        lineaSelecionada.Add(_Linea)
                    End If
                    ' The label and DoEvents run on every line whose count is not a multiple of
                    ' 10.
                    If iFichero Mod 10 <> 0 Then
                        Padre.label1.Text = "Líneas procesadas = " & iFichero
                        Application.DoEvents()
                    End If
siguienteExplotacion:
                Next

                'Salvar los archivos
                iFichero = 0
                For Each _la As List(Of String) In lineasProcesadas
                    iFichero += 1
                    Padre.label1.Text = "Creando archivo " & iFichero & " de " & lineasProcesadas.Count
                    Application.DoEvents()
                    espera(1)
                    ' Each holding gets its own file, Lengua Azul plus the code, numbered on a
                    ' clash. The code at index 0 is removed in place just before writing, so the
                    ' list then holds only bolus lines.
                    Destino = Carpeta & "\Lengua Azul " & _la(0) & ".txt"
                    Dim nFichero As Integer = 0
                    While (File.Exists(Destino))
                        nFichero += 1
                        Destino = Carpeta & "\Lengua Azul " & _la(0) & "(" & nFichero & ").txt"
                    End While
                    _la.RemoveAt(0)
                    IO.File.WriteAllLines(Destino, _la.ToArray)
                Next
                Process.Start(Carpeta)
                ' The reported line count is the total number of input lines, blank ones included.
                Mensaje = "Proceso terminado con éxito." & vbNewLine & "Líneas procesadas = " & lineasEntrada.Length & vbNewLine & "Explotaciones = " & lineasProcesadas.Count
                Return True
                '_______________________________________________________________________________________________
            End If
        Catch ex As Exception
            Mensaje = "ERROR:" & ex.Message
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Obtener el mensaje de error o conversión con éxito.
    ''' </summary>
    ''' <returns>Texto con el mensaje</returns>
    ''' <remarks>Mensaje de estado</remarks>
    Public Function getMensaje() As String
        ' Returns the text from the last LecturaContinua call; CrearFichero never sets it.
        Return Mensaje
    End Function
End Class

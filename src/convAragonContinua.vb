' Converts a semicolon-separated reading file into pipe-delimited records for Aragón, then splits
' those records into one text file per holding inside a dated folder. CrearFicheroAragon reads the
' reading date from the first line and asks the user for the shared values through a
' ValoresContAragon dialog. It then builds each record from the line's identifier and date plus
' those values, and writes it to an intermediate file. Explotaciones distributes that file into
' per-holding files, and both the intermediate and the source copy are then deleted. The breed
' table is loaded once in the constructor, and Raza looks codes up in it.
Imports System.IO


Public Class convAragonContinua
    ''' <summary>
    ''' Whole text of the municipalities file, set only by CargaMunicipios and searched by
    ''' BuscaMunicipio.
    ''' </summary>
    Private Municipios As String
    ''' <summary>
    ''' One entry per line of the breed file, each expected as "name;code" and read by Raza.
    ''' </summary>
    Private ArrayRazas As ArrayList
    Private padre As conversiones

    Public miExcepcion As Boolean

    ''' <summary>
    ''' The form is kept as padre so CrearFicheroAragon can show progress on its label1, and the
    ''' breed table is read now so every later Raza call can rely on it.
    ''' </summary>
    Public Sub New(ByRef oMain As Form)
        padre = oMain
        ArrayRazas = New ArrayList

        cargarRazas()
    End Sub

    Private Sub cargarRazas()
        Dim lecturaRazas As New StreamReader(System.AppDomain.CurrentDomain.BaseDirectory & "data\rzargn.und")

        While Not lecturaRazas.EndOfStream
            ArrayRazas.Add(lecturaRazas.ReadLine)
        End While

        lecturaRazas.Close()
    End Sub

    ''' <summary>
    ''' On any per-line failure it closes both streams, deletes the partial output and returns the
    ''' error text with the line count, so the caller always receives a message rather than an
    ''' exception from these checks.
    ''' </summary>
    Public Function CrearFicheroAragon(ByVal Ruta As String) As String
        Dim Origen As String

        Dim campos(9) As String
        Dim registro() As String
        Dim file As New StreamReader(Ruta)
        Dim FechaLec As Date
        Try
            ' The second field of the first line is the reading date, and it only serves to preset
            ' the dialog; the file is reopened later from the start.
            FechaLec = Date.Parse(file.ReadLine.Split(";")(1))
        Finally
            file.Close()
        End Try

        Dim contador As Integer = 0

        Dim MiValores As New ValoresContAragon(FechaLec)

        If MiValores.ShowDialog = Windows.Forms.DialogResult.OK Then
            ' Records are read from what QuitaDuplicados returns, not from Ruta itself, and that
            ' file is deleted at the end.
            Origen = QuitaDuplicados(Ruta)

            Dim vExp As String = MiValores.Explotacion
            Dim vSex As String = MiValores.Sexo
            Dim vFechaNac As String = MiValores.fNac
            Dim vEsp As String = MiValores.especie
            Dim vRaza As String = MiValores.raza

            Dim lecturaFichero As New StreamReader(Origen)
            Dim escriturarFichero As New StreamWriter(RutaSalida(Ruta))

            Dim cont As Integer = 1

            'Recorre el origen
            While Not lecturaFichero.EndOfStream
                ' Counts every line read, blank ones included, so it is the line number used in
                ' error messages and in the final total.
                contador += 1

                registro = lecturaFichero.ReadLine.Split(";")

                'Cuando termine el fichero deja de hacerlo
                If registro(0) <> "" Then
                    For i As Integer = 0 To campos.Length - 1
                        campos(i) = ""
                    Next

                    ' The identifier keeps everything after its first character behind an "A". For
                    ' example "X1234567724000111222" becomes "A1234567724000111222".
                    campos(0) = "A" & registro(0).Substring(1)
                    ' campos(1) was just cleared, so only the "724" test decides this. With the
                    ' identifier above, characters 8 to 10 are "724", so campos(1) becomes
                    ' "ES000111222".
                    If campos(1) = "" And registro(0).Substring(8).StartsWith("724") Then 'Cuando el campo es
                        campos(1) = "ES" & registro(0).Substring(11)      'en blanco se usa
                    End If                                                  'la de la ID

                    Try
                        ' A birth date equal to the reading date passes. Only a blank birth date
                        ' or a later one throws.
                        CompruebaFechas(vFechaNac, registro(1))
                    Catch ex As Exception
                        lecturaFichero.Close()
                        escriturarFichero.Close()

                        System.IO.File.Delete(RutaSalida(Ruta))

                        _FechaIde = registro(2)
                        _FechaNac = vFechaNac


                        Return ex.Message & " (Línea: " & contador & ")"
                    End Try

                    ' The reading date is stored without separators, e.g. "15/03/2021" becomes
                    ' "15032021".
                    campos(2) = registro(1).Replace("/", "")

                    Try
                        campos(3) = "24"
                    Catch ex As Exception
                        lecturaFichero.Close()
                        escriturarFichero.Close()

                        System.IO.File.Delete(RutaSalida(Ruta))

                        Return "El usuario no puede estar en blanco." & vbCr & " (Línea: " & contador & ")"
                    End Try

                    Try
                        campos(4) = vExp
                    Catch ex As Exception
                        lecturaFichero.Close()
                        escriturarFichero.Close()
                        _Explotacion = vExp

                        System.IO.File.Delete(RutaSalida(Ruta))

                        Return ex.Message & " (Línea: " & contador & ")"
                    End Try

                    campos(5) = Especie(vEsp)

                    Try
                        campos(6) = Raza(vRaza)
                    Catch ex As Exception
                        lecturaFichero.Close()
                        escriturarFichero.Close()
                        System.IO.File.Delete(RutaSalida(Ruta))

                        Return ex.Message & " (Línea: " & contador & ")"
                    End Try

                    ' cont only advances on written records, giving AAA0001, AAA0002 and so on.
                    ' Past 9999 the number simply grows to five digits.
                    campos(7) = "AAA" & cont.ToString("0000")
                    cont += 1
                    ' Birth date is reduced to month and two-digit year, e.g. "15/03/2021" gives
                    ' "0321".
                    campos(8) = FechaDeNacimiento(vFechaNac)
                    campos(9) = Sexo(vSex)

                    ' Builds "[|f0|f1|...|f9|]". Splitting it on "|" puts "[" at index 0, so
                    ' holding field campos(4) lands at index 5, which Explotaciones relies on.
                    Dim mistring As String = "[|"
                    For i As Integer = 0 To 9
                        mistring += campos(i) & "|"
                    Next

                    mistring += "]"

                    escriturarFichero.WriteLine(mistring)

                    ' Refreshes the label every 100 lines, and DoEvents lets the form repaint
                    ' during the long loop.
                    If contador Mod 100 = 0 Then
                        padre.label1.Text = "Procesadas: " & contador & " líneas"
                        Application.DoEvents()
                    End If
                End If
            End While

            lecturaFichero.Close()
            escriturarFichero.Close()

            ' The intermediate file must be closed before it is split. It is deleted right after,
            ' so only the per-holding files remain.
            Explotaciones(RutaSalida(Ruta))
            espera(1)

            'Borra el origen del fichero
            System.IO.File.Delete(Origen)
            System.IO.File.Delete(RutaSalida(Ruta))

            ' The total includes blank lines, since contador counts every line read.
            If contador > 1 Then
                Return "El proceso ha finalizado con éxito." & vbCrLf & "Se han procesado " & contador & " líneas."
            ElseIf contador = 1 Then
                Return "El proceso ha finalizado con éxito." & vbCrLf & "Se ha procesado " & contador & " línea."
            End If
        Else
            Return "Proceso cancelado por el usuario"
        End If
    End Function

    ''' <summary>
    ''' Inserts "_Aragón" before the extension, e.g. "C:\d\lect.txt" becomes "C:\d\lect_Aragón.txt".
    ''' </summary>
    Private Function RutaSalida(ByVal Ruta As String) As String
        Return Path.ChangeExtension(Ruta, Nothing) & "_Aragón" & Path.GetExtension(Ruta)
    End Function

    Private Sub Explotaciones(ByVal origen As String)
        ' The target folder sits beside the intermediate file and is named after today's date as
        ' dd_MM_yyyy.
        Dim nombreDir As String = origen.Substring(0, origen.LastIndexOf("\")) & "\" & Today.ToString("dd_MM_yyyy")
        'Creamos el directorio para guardar los ficheros y verificamos su existencia
        If Not IO.Directory.Exists(nombreDir) Then
            IO.Directory.CreateDirectory(nombreDir)
        End If

        nombreDir += "\"


        ' Listed once before the loop. Files created during the loop are absent from it, so later
        ' lines of the same holding append to the same new file.
        Dim files() As String = IO.Directory.GetFiles(nombreDir)

        Dim idfile As New ArrayList
        Dim ficheroOrigen As New IO.StreamReader(origen)                'StreamReader que lee el fichero original del que extraeremos
        'los campos por separar y los grababremos en los ficheros fuente
        Dim linea As String

        While Not ficheroOrigen.EndOfStream
            linea = ficheroOrigen.ReadLine

            Dim cadenaSplit() As String = linea.Split("|")          'Se hace un Split de los caracteres | que viene desde la lectura

            'del fihero origen para sacar los cuatro primeros campos, que son los que
            'realmente nos interesan y nos quedamos con ellos para crear el
            'nombre del fichero
            Dim identificador As String = cadenaSplit(5)     'Se guarda el identificador en la variable

            'de tipo string creada al efecto

            Dim ficheroDestino As String = nombreDir & identificador & ".txt"
            'conforme los datos del ficheero origen

            Dim idExistente As Boolean = False

            Dim contador As Integer = 0                                     'Variable contadora para un bucle For

            Dim grabacionDestino As IO.StreamWriter

            ' If the name is already taken it becomes identificador(n).txt, where n is the
            ' matching file's index plus one, and setting i to -1 rescans the whole list from
            ' index 0 with that new name.
            For i As Integer = 0 To files.Length - 1
                If ficheroDestino.ToUpper = files(i).ToUpper Then               ' Busca el nombre en la carpeta destino
                    ficheroDestino = nombreDir & identificador & "(" & i + 1 & ")" & ".txt" ' En caso de que exista le ponemos un número
                    i = -1
                End If
            Next

            ' Opened in append mode and closed after each line, so lines sharing a holding
            ' accumulate in one file.
            grabacionDestino = New IO.StreamWriter(ficheroDestino, True)        ' Creamos el fichero y ponemos linea
            grabacionDestino.WriteLine(linea)   ' Escribimos la línea
            grabacionDestino.Close()

        End While

        ficheroOrigen.Close()

        'Abre el directorio con los ficheros creados
        Process.Start(nombreDir)

    End Sub


    ''' <summary>
    ''' Both dates are parsed with Date.Parse under the current culture, and a malformed date throws
    ''' from Parse itself.
    ''' </summary>
    Private Sub CompruebaFechas(ByVal FNac As String, ByVal FLec As String)

        'Comprueba que la fecha no está en blanco
        If FNac.Trim = "" Then
            Throw New Exception("La fecha de nacimiento no puede estar en blanco.")
        End If

        'Comprueba que la fecha de nacimiento no es posterior a la de lectura
        If Date.Compare(Date.Parse(FNac), Date.Parse(FLec)) > 0 Then
            Throw New Exception("ERROR: La fecha de lectura no puede ser anterior a la de nacimiento")
        End If

    End Sub

    ''' <summary>
    ''' Matches field 0 of each breed entry case-insensitively and returns its field 1. An unknown
    ''' breed is stored in _RazaAntigua and raises the error that CrearFicheroAragon turns into its
    ''' return message.
    ''' </summary>
    Private Function Raza(ByVal _raza As String) As String
        Dim index As Integer

        For index = 0 To ArrayRazas.Count - 1
            Dim rz() As String = ArrayRazas(index).ToString.Split(";")
            If rz(0).ToUpper = _raza.ToUpper Then
                Return rz(1)
            End If
        Next
        _RazaAntigua = _raza
        Throw New Exception("ERROR. No se encuentra la raza (" & _raza & ")")
    End Function

    Private Function FechaDeNacimiento(ByVal _fecha As String) As String
        Return Date.Parse(_fecha).ToString("MMyy")
    End Function

    ''' <summary>
    ''' Maps HEMBRA to "02" and MACHO to "01", ignoring case. Any other value returns the error
    ''' text, which is then written into the record as the sex field.
    ''' </summary>
    Private Function Sexo(ByVal _Sexo As String) As String

        If _Sexo.ToUpper = "HEMBRA" Then
            Return "02"
        ElseIf _Sexo.ToUpper = "MACHO" Then
            Return "01"
        Else
            Return "Error en el sexo."
        End If
    End Function

    ''' <summary>
    ''' OVINO gives "02" and CAPRINO gives "04", ignoring case. Any other value returns the error
    ''' text and ends up in the record.
    ''' </summary>
    Private Function Especie(ByVal _Especie As String) As String

        If _Especie.ToUpper = "OVINO" Then
            Return "02"
        ElseIf _Especie.ToUpper = "CAPRINO" Then
            Return "04"
        Else
            Return "Error en la especie"
        End If
    End Function

    Public Sub CargaMunicipios()
        ' This path is relative to the current working directory, whereas the breed file is
        ' resolved from the application base directory.
        Dim lector As New StreamReader("data/munargn.und")

        Dim Mun As String = lector.ReadToEnd
        lector.Close()

        Municipios = Mun
    End Sub

    Public Function compruebaExplotacion(ByVal numEx As String) As String
        Dim result As Boolean = True

        For Each c As Char In numEx.ToCharArray()
            If Not Char.IsDigit(c) Then
                result = False
            End If
        Next

        ' Accepts only exactly twelve characters that Char.IsDigit recognises, so an empty string
        ' throws too. The message shows the value prefixed with "ES".
        If numEx.Length = 12 And result = True Then
            Return numEx
        Else
            Throw New Exception("Error en el número de explotación(ES" & numEx & ").")
        End If

    End Function

    ''' <summary>
    ''' CargaMunicipios must have run first. The test is a substring search over the whole file
    ''' text, so a number matches anywhere it appears, including inside a longer entry.
    ''' </summary>
    Public Function BuscaMunicipio(ByVal numEx As String) As Boolean
        If Municipios.Contains(numEx) Then
            Return True
        Else
            Return False
        End If
    End Function

End Class

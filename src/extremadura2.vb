Public Class Extremadura2
    Private Padre As conversiones
    Private Mensaje As String
    Public Sub New(ByRef oMain As System.Windows.Forms.Form)
        Padre = oMain
    End Sub
    ''' <summary>
    ''' Each line of rzexto.und is read as "code;value", the code is matched without regard to case,
    ''' and the first match wins. An unknown breed throws and stops the whole file.
    ''' </summary>
    Private Function RazaOvino(ByVal _Raza As String) As String
        Dim Linea As String
        Dim fichero As New System.IO.StreamReader(System.AppDomain.CurrentDomain.BaseDirectory & "\Data\rzexto.und")

        Do While fichero.EndOfStream = False
            Linea = fichero.ReadLine
            Dim datos() As String = Linea.Split(";")
            If datos(0).ToUpper = _Raza.ToUpper Then
                Return datos(1)
            End If
        Loop

        varios._RazaAntigua = _Raza
        Throw New Exception("La raza ovina " & _Raza.ToUpper & " no existe.")
    End Function
    Private Function RazaCaprino(ByVal _Raza As String) As String
        Dim Linea As String
        Dim fichero As New System.IO.StreamReader(System.AppDomain.CurrentDomain.BaseDirectory & "\Data\rzextc.und")

        Do While fichero.EndOfStream = False
            Linea = fichero.ReadLine
            Dim datos() As String = Linea.Split(";")
            If datos(0).ToUpper = _Raza.ToUpper Then
                fichero.Close()
                Return datos(1)
            End If
        Loop

        fichero.Close()
        varios._RazaAntigua = _Raza
        Throw New Exception("La raza caprina " & _Raza.ToUpper & " no existe.")
    End Function
    Private Sub ComprobarFechas(ByVal _FNacimiento As String, ByVal _FIdentificacion As String)
        Try
            Dim FN, FI As DateTime
            FN = DateTime.Parse(_FNacimiento)
            FI = DateTime.Parse(_FIdentificacion)

            ' Equal dates also fail, because birth must be strictly earlier than identification.
            If Not FN < FI Then
                Throw New Exception("La fecha de nacimiento ha de ser anterior a la de identificación.")
            End If

        Catch ex As Exception
            Dim ext As String

            ' The date-order message is kept as is, and any parse failure is reported with one
            ' generic message instead.
            If ex.Message = "La fecha de nacimiento ha de ser anterior a la de identificación." Then
                ext = ex.Message
            Else
                ext = "Error en la fecha de nacimiento y/o de identificación"
            End If

            ' The offending values are stored in varios before rethrowing, as the other checks do.
            varios._FechaNac = _FNacimiento
            varios._FechaIde = _FIdentificacion

            Throw New Exception(ext)
        End Try
    End Sub
    Private Function compruebaEspecie(ByVal _Especie As Integer) As Integer

        ' Codes 0 and 1 map to 2 and 3, while 2 and 3 pass unchanged. Any other value throws. The
        ' caller passes a string field, so a non-numeric species also throws on conversion.
        If _Especie = 2 Or _Especie = 3 Then
            Return _Especie
        ElseIf _Especie = 0 Then
            Return 2
        ElseIf _Especie = 1 Then
            Return 3
        Else
            Throw New Exception("La especie indicada no existe.")
        End If

    End Function
    ''' <summary>
    ''' La funcion lo que hace es cambiar el chip del ganado.
    ''' </summary>
    ''' <param name="_Chip">El numero de chip.</param>
    ''' <returns>Devuelve el numero de chip.</returns>
    Private Function CambiaChip(ByVal _Chip As String) As String
        ' Only 23-character codes pass. The first character is replaced with "A", so the result is
        ' still 23 characters long.
        If _Chip.Length = 23 Then 'Si mide 23...
            Return "A" & _Chip.Substring(1)
        Else
            Throw New Exception("El número de bolo no es válido.")
        End If
    End Function
    ''' <summary>
    ''' La funcion lo que hace es comprobar el numero de explotacion del ganado.
    ''' </summary>
    ''' <param name="_Explotacion"></param>
    ''' <returns>Devuelve el numero de la explotacion del ganado.</returns>
    Private Function CompruebaExplotacion(ByVal _Explotacion As String) As String
        If _Explotacion.Length = 9 Then
            Return _Explotacion
        Else
            varios._Explotacion = _Explotacion
            Throw New Exception("El número de explotación no es válido(" & _Explotacion & ".")
        End If
    End Function
    ''' <summary>
    ''' La funcion lo que hace es comprobar que el sexo del ganado sea "H" hembra o "M" macho. 
    ''' </summary>
    ''' <param name="_Sexo">El sexo del animal en una letra.</param>
    ''' <returns>Devuelve el sexo del animal.</returns>
    Private Function CompruebaSexo(ByVal _Sexo As String) As String
        If _Sexo.ToUpper = "H" Or _Sexo.ToUpper = "M" Then
            Return _Sexo.ToUpper
        Else

            varios._Sexo = _Sexo
            Throw New Exception("El sexo introducido no es válido.")
        End If
    End Function
    ''' <summary>
    ''' La funcion lo que hace es transformar el fichero de origen en un fichero de unitransfer.
    ''' </summary>
    ''' <param name="_origen"> Ruta del archivo origen.</param>
    ''' <returns>Devuelve un string con un mensaje del proceso y cantidad de filas procesadas.</returns>
    Public Function CrearFicheroCebadero(ByVal _origen As String) As String

        Dim nombrefichero, ruta As String
        ' The destination root is "destino" in settings.ini, with a folder under Documents as the
        ' default.
        ruta = iniaccess.INIRead(AppDomain.CurrentDomain.BaseDirectory & "\settings.ini", "general", "destino", My.Computer.FileSystem.SpecialDirectories.MyDocuments & "\Miveto\Unitransfer")
        ruta = ruta & "\Extremadura\Cebadero"

        Try

            If Not System.IO.Directory.Exists(ruta) Then
                System.IO.Directory.CreateDirectory(ruta)
            End If

        Catch ex As Exception
            Return "No se puede acceder a la carpeta de destino"
        End Try

        'Creamos el nombre del archivo
        ' On a name clash ".txt" becomes "(n).txt", so "altas.txt" is followed by
        ' "altas(1).txt", "altas(2).txt" and so on until a free name is found.
        nombrefichero = NombreLibre(ruta & "\" & IO.Path.GetFileNameWithoutExtension(_origen), IO.Path.GetExtension(_origen))

        'Abrimos la corriente al nuevo archivo
        Dim oSw As New System.IO.StreamWriter(nombrefichero)
        'Abrimos la corriente al archivo de origen.
        Dim oSr As New System.IO.StreamReader(_origen)
        Dim i As Integer = 0

        Do While Not oSr.EndOfStream
            i += 1

            ' Every 100 lines the label is updated, and DoEvents lets the form repaint while the
            ' loop runs.
            If (i Mod 100) = 0 Then
                'Mostramos mensaje
                Padre.label1.Text = "Líneas procesadas: " & i
                'Hacemos una pausa para permitir la actualizacion del objeto.
                System.Windows.Forms.Application.DoEvents()
            End If

            'Trapamos el error para borrar el archivo en caso de error.
            Try
                ' Fields: 0 chip, 1 farm, 2 species, 3 ovine breed, 4 caprine breed, 5 sex, 6
                ' birth date, 7 identification date, 8 identification type, 9 destination farm. A
                ' short line throws and is handled like any failed check.
                Dim datos() As String = oSr.ReadLine.Split(";")
                Dim str As String

                str = "["

                ''//////////////////////////////////TRATAMIENTO DE LOS DATOS///////////////////////////////////
                'Transformamos el chip
                str = str & CambiaChip(datos(0)) & "|"
                ''//////////////////////////////////////Número de explotación////////////////////////////////////
                str = str & CompruebaExplotacion(datos(1)) & "|"
                ''/////////////compruebo la especie y si no es ovino lo paso por el caprino//////
                str = str & compruebaEspecie(datos(2)) & "|"
                ''///////////////////rellenamos la columna de raza///////////////////////////////////////////////
                If datos(2) = "2" Or datos(2) = "0" Then
                    str = str & RazaOvino(datos(3)) & "||"
                ElseIf datos(2) = "3" Or datos(2) = "1" Then
                    str = str & "|" & RazaCaprino(datos(4)) & "|"
                End If
                ''//////////////////////////////////Sexo del animal//////////////////////////////////////////////
                str = str & CompruebaSexo(datos(5)) & "|"

                ''///////////////////////////////////Fechas///////////////////////////////////////////////////////
                ComprobarFechas(datos(6), datos(7))
                ' Dates are written as ddMMyyyy, so 5 March 2021 becomes "05032021".
                str = str & Date.Parse(datos(6)).ToString("ddMMyyyy") & "|"

                str = str & Date.Parse(datos(7)).ToString("ddMMyyyy") & "|"
                ''/////////////////////////////////Tipo de identificacion//////////////////////////////////////////
                str = str & TipoID(datos(8)) & "|"

                ''//////////////////////////////////Explotacion de destino/////////////////////////////////////
                str = str & CompruebaExplotacion(datos(9)) & "]"


                'Guardamos los datos.
                oSw.WriteLine(str)

            Catch ex As Exception
                'Cerramos los archivos y borramos el fichero creado.
                oSr.Close()
                oSw.Close()
                oSr.Dispose()
                oSw.Dispose()

                ' Deleting the output makes each run all or nothing: one bad line discards every
                ' line already written.
                IO.File.Delete(nombrefichero)
                ' i counts the failing line itself, starting at 1.
                Return ex.Message & vbCrLf & "Línea:" & i
            End Try

        Loop

        oSw.Close()
        oSr.Close()
        Process.Start(nombrefichero)
        Return "El proceso ha finalizado con éxito." & vbCrLf & "Líneas procesadas: " & i
    End Function
    Public Function CrearFichero(ByVal _origen As String) As String
        Dim nombrefichero, ruta As String

        ruta = iniaccess.INIRead(AppDomain.CurrentDomain.BaseDirectory & "\settings.ini", "general", "destino", My.Computer.FileSystem.SpecialDirectories.MyDocuments & "\Miveto\Unitransfer")
        ruta = ruta & "\Extremadura"

        Try

            If Not System.IO.Directory.Exists(ruta) Then
                System.IO.Directory.CreateDirectory(ruta)
            End If

        Catch ex As Exception
            Return "No se puede acceder a la carpeta de destino"
        End Try

        'Creamos el nombre del archivo
        nombrefichero = NombreLibre(ruta & "\" & IO.Path.GetFileNameWithoutExtension(_origen), IO.Path.GetExtension(_origen))

        'Abrimos la corriente al nuevo archivo
        Dim oSw As New System.IO.StreamWriter(nombrefichero)
        'Abrimos la corriente al archivo de origen.
        Dim oSr As New System.IO.StreamReader(_origen)
        Dim i As Integer = 0

        Do While Not oSr.EndOfStream
            i += 1

            If (i Mod 100) = 0 Then
                'Mostramos mensaje
                Padre.label1.Text = "Líneas procesadas: " & i
                'Hacemos una pausa para permitir la actualizacion del objeto.
                System.Windows.Forms.Application.DoEvents()
            End If

            'Trapamos el error para borrar el archivo en caso de error.
            Try
                ' Same field layout as CrearFicheroCebadero, without field 9.
                Dim datos() As String = oSr.ReadLine.Split(";")
                Dim str As String

                str = "["

                ''//////////////////////////////////TRATAMIENTO DE LOS DATOS///////////////////////////////////
                'Transformamos el chip
                str = str & CambiaChip(datos(0)) & "|"
                ''//////////////////////////////////////Número de explotación////////////////////////////////////
                str = str & CompruebaExplotacion(datos(1)) & "|"
                ''/////////////compruebo la especie y si no es ovino lo paso por el caprino//////
                str = str & compruebaEspecie(datos(2)) & "|"
                ''///////////////////rellenamos la columna de raza///////////////////////////////////////////////
                If datos(2) = "2" Or datos(2) = "0" Then
                    str = str & RazaOvino(datos(3)) & "||"
                ElseIf datos(2) = "3" Or datos(2) = "1" Then
                    str = str & "|" & RazaCaprino(datos(4)) & "|"
                End If
                ''//////////////////////////////////Sexo del animal//////////////////////////////////////////////
                str = str & CompruebaSexo(datos(5)) & "|"

                ''///////////////////////////////////Fechas///////////////////////////////////////////////////////
                ComprobarFechas(datos(6), datos(7))
                str = str & Date.Parse(datos(6)).ToString("ddMMyyyy") & "|"

                str = str & Date.Parse(datos(7)).ToString("ddMMyyyy") & "|"
                ''/////////////////////////////////Tipo de identificacion//////////////////////////////////////////
                str = str & TipoID(datos(8)) & "]"

                'Guardamos los datos.
                oSw.WriteLine(str)

            Catch ex As Exception
                'Cerramos los archivos y borramos el fichero creado.
                oSr.Close()
                oSw.Close()
                oSr.Dispose()
                oSw.Dispose()

                IO.File.Delete(nombrefichero)
                Return ex.Message & vbCrLf & "Línea:" & i
            End Try

        Loop

        oSw.Close()
        oSr.Close()
        Process.Start(nombrefichero)
        Return "El proceso ha finalizado con éxito." & vbCrLf & "Líneas procesadas: " & i
    End Function
    ''' <summary>
    ''' Returns False on any failure and True on success, and the text for either case is read
    ''' through getMensaje.
    ''' </summary>
    Public Function LecturaContinua(ByVal ruta As String) As Boolean
        Try
            Dim rutaFinal As String = iniaccess.INIRead(AppDomain.CurrentDomain.BaseDirectory & "\settings.ini", "general", "destino", My.Computer.FileSystem.SpecialDirectories.MyDocuments & "\Miveto\Unitransfer")
            rutaFinal = rutaFinal & "\Extremadura"

            Dim archivoFinal As String
            Try 'Comprobamos si la ruta existe.
                If Not System.IO.Directory.Exists(rutaFinal) Then 'Si no existe...
                    System.IO.Directory.CreateDirectory(rutaFinal) 'La creamos.
                End If
            Catch ex As Exception
                Mensaje = "No se puede acceder a la carpeta de destino"
                Return False
            End Try

            'Creamos el nombre del archivo
            archivoFinal = rutaFinal & "\Lengua azul " & Now.ToString("dd-MM-yyyy") & ".txt"
            Dim cont As Integer = 0
            Do While System.IO.File.Exists(archivoFinal)
                cont += 1
                archivoFinal = rutaFinal & "\Lengua azul " & Now.ToString("dd-MM-yyyy") & "(" & cont & ").txt"
            Loop

            'Leemos el archivo
            Dim archivoOrigen() As String
            archivoOrigen = System.IO.File.ReadAllLines(ruta)

            ' The first line decides the mode for the whole file: exactly four fields gives one
            ' file, and anything else groups the chips by the farm code in field 3. An empty file
            ' makes archivoOrigen(0) throw, so it ends in the outer Catch and returns False.
            If archivoOrigen(0).Split(";").Length = 4 Then
                Dim Final As List(Of String)
                Final = New List(Of String)

                For Each linea As String In archivoOrigen
                    If linea = "" Then
                    Else
                        ' Each chip keeps all but its first character, which becomes "A", and is
                        ' wrapped in brackets. Blank lines are skipped and not counted.
                        Final.Add("[A" & linea.Split(";")(0).Substring(1) & "]")
                        If Final.Count Mod 50 = 0 Then
                            Padre.label1.Text = "Líneas procesadas = " & Final.Count
                            Application.DoEvents()
                        End If
                    End If
                Next
                System.IO.File.WriteAllLines(archivoFinal, Final.ToArray)
                Process.Start(archivoFinal)
                Mensaje = "Proceso terminado con éxito." & vbCrLf & _
                            "Líneas procesadas = " & Final.Count
                Return True
            Else
                'Para cada explotacion recoger los chips
                Dim final As List(Of List(Of String))
                final = New List(Of List(Of String))
                cont = 0
                'Recorremos el archivo de origen.
                For Each linea As String In archivoOrigen
                    cont += 1
                    If linea = "" Then
                    Else
                        Dim chip As String = "[A" & linea.Split(";")(0).Substring(1) & "]"
                        Dim explotacion As String = linea.Split(";")(3)
                        Dim aExplotacion As List(Of String) = Nothing

                        For Each _aExplotacion In final
                            If _aExplotacion(0) = explotacion Then
                                aExplotacion = _aExplotacion
                                Exit For
                            End If
                        Next

                        If aExplotacion Is Nothing Then
                            aExplotacion = New List(Of String)
                            aExplotacion.Add(explotacion)
                            final.Add(aExplotacion)
                        End If

                        'Añado el chip al array si no existe.
                        If Not aExplotacion.Contains(chip) Then
                            aExplotacion.Add(chip)
                        End If

                        If cont Mod 10 Then
                            Padre.label1.Text = "Líneas procesadas = " & cont
                            Application.DoEvents()
                        End If
                    End If
                Next
                cont = 0

                For Each aExplotacion In final
                    cont += 1
                    Padre.label1.Text = "Creando archivo " & cont & " de " & final.Count
                    Application.DoEvents()
                    varios.espera(1)
                    Dim archivo As String = rutaFinal & "\Lengua Azul " & aExplotacion(0) & ".txt"
                    Dim cont2 As Integer = 0
                    Do While System.IO.File.Exists(archivo)
                        cont2 += 1
                        archivo = rutaFinal & "\Lengua Azul " & aExplotacion(0) & "(" & cont2 & ").txt"
                    Loop

                    ' Index 0 is the farm code, so it is removed here and only the chips are
                    ' written.
                    aExplotacion.RemoveAt(0)

                    System.IO.File.WriteAllLines(archivo, aExplotacion.ToArray)

                Next

                Process.Start(rutaFinal)
                Mensaje = "Proceso terminado con éxito." & vbCrLf & _
                    "Líneas procesadas = " & archivoOrigen.Length & vbCrLf & _
                    "Explotaciones = " & final.Count
                Return True
            End If
        Catch ex As Exception
            Mensaje = "ERROR:" & ex.Message
            Return False
        End Try
    End Function
    ''' <summary>
    ''' An unknown identification type gives an empty field, and the line is still written.
    ''' </summary>
    Private Function TipoID(ByVal _tipoID As String)
        Select Case _tipoID.ToUpper
            Case "CROTAL"
                Return "04"
            Case "INYEC"
                Return "03"
            Case "BOLO"
                Return "02"
            Case Else
                Return ""
        End Select
    End Function
    Public Function getMensaje() As String
        Return Mensaje
    End Function

End Class

Public Class Aries
    Dim Municipios As String
    Private padre As conversiones
    Public miExcepcion As Boolean
    Dim ArrayRazas As New ArrayList

    ''' <summary>
    ''' The form assigned to padre must be a conversiones instance, or the assignment fails at run
    ''' time. The breed table is loaded once here.
    ''' </summary>
    Public Sub New(ByRef oMain As Form)
        Me.padre = oMain
        'Cargar el array de razas
        cargarRazas()
    End Sub

    Private Sub cargarRazas()
        ' Each line has the form "code;Aries breed". A missing file throws from the constructor.
        Dim ficheroRazas As New IO.StreamReader(AppDomain.CurrentDomain.BaseDirectory & "data\rzaries.und")
        While Not ficheroRazas.EndOfStream
            'linea format: RAZAUNITRANSFE;Raza Aries
            ArrayRazas.Add(ficheroRazas.ReadLine)
        End While
        ficheroRazas.Close()
    End Sub

    ''' <summary>
    ''' Converts each line into a bracketed, pipe-delimited Aries record. On the first bad date,
    ''' user, holding or breed it closes the output, deletes it and returns the line number. The
    ''' file is named after Explot when one is given.
    ''' </summary>
    Public Function CrearFicheroRmtg(ByVal Ruta As String, Optional ByVal Explot As String = "") As String
        Dim Contador = 0
        Dim miLinea() As String
        Dim Ficheroentrada As New IO.StreamReader(Ruta)
        Dim Destino = iniaccess.INIRead(AppDomain.CurrentDomain.BaseDirectory & "\settings.ini", "GENERAL", "Destino", My.Computer.FileSystem.SpecialDirectories.MyDocuments & "\Miveto\UniTransfer") & "\Aries"
        'Si no existe el directorio destino crearlo
        If Not (IO.Directory.Exists(Destino)) Then IO.Directory.CreateDirectory(Destino)
        ' The replace runs before the cut at the last backslash, so "\lote.txt" becomes
        ' "\lote_Aries.txt".
        Dim ficheroSalida = Destino & Ruta.Replace(".txt", "_Aries.txt").Substring(Ruta.LastIndexOf("\"))
        'si me han pasado una explotacion, el fichero se llamará según explotación
        If Explot <> "" Then
            ficheroSalida = Destino & "\" & Explot & ".txt"
        End If
        'Buscar el siguiente nombre libre
        Dim ConFich = 0
        While (IO.File.Exists(ficheroSalida))
            ConFich += 1
            'si me han pasado una explotacion, el fichero se llamará según explotación
            If Explot = "" Then
                ficheroSalida = Destino & Ruta.Replace(".txt", "_Aries(" & ConFich & ").txt").Substring(Ruta.LastIndexOf("\"))
            Else
                ficheroSalida = Destino & "\" & Explot & "(" & ConFich & ").txt"
            End If
        End While
        'Fin busca siguiente nombre libre
        'creo el fichero de salida
        Dim Salida As New IO.StreamWriter(ficheroSalida)
        'Procesar línea
        While Not Ficheroentrada.EndOfStream()
            Contador = Contador + 1
            miLinea = Ficheroentrada.ReadLine().Split(";")

            'Completar siempre el crotal del animal: groupID
            If miLinea(0).Length = 15 Then
                ' The prefix makes the identifier 23 characters, so Substring(11) skips "A0040000"
                ' plus "724". The value after "ES" is the 12 remaining digits.
                If miLinea(0).StartsWith("724") Then
                    miLinea(0) = "A0040000" & miLinea(0)
                    miLinea(1) = "ES" & miLinea(0).Substring(11)
                End If
            ElseIf miLinea(0).Length = 23 Then
                miLinea(0) = "A" & miLinea(0).Substring(1)
                If miLinea(0).Substring(8).StartsWith("724") Then
                    miLinea(1) = "ES" & miLinea(0).Substring(11)
                End If
            ElseIf miLinea(0).Length = 14 Then
                If miLinea(0).StartsWith("ES") Then
                    miLinea(1) = miLinea(0)
                    ' The ES form is kept in field 1. Field 0 gets the same 23-character layout as
                    ' the branch above.
                    miLinea(0) = "A0040000724" & miLinea(0).Substring(2)
                End If
            End If

            'Paso la fecha de la identificación
            Try
                ' Equal dates are accepted. Slashes are removed, so dd/mm/yyyy becomes ddmmyyyy.
                If Date.Parse(miLinea(2)) < Date.Parse(miLinea(9)) Then
                    'Cerrar ficheros, borrar fichero, y avisar de error y abortar
                    Salida.Close()
                    Ficheroentrada.Close()
                    IO.File.Delete(ficheroSalida)
                    _FechaIde = miLinea(2)
                    _FechaNac = miLinea(9)
                    Return "Error de fechas. La identificación no puede ser anterior al nacimiento." & vbCr & "(Línea: " & Contador & ")"
                Else
                    miLinea(2) = miLinea(2).Replace("/", "")
                End If
            Catch ec As Exception
                'Cerrar ficheros, borrar fichero, y avisar de error y abortar
                Salida.Close()
                Ficheroentrada.Close()
                IO.File.Delete(ficheroSalida)
                _FechaIde = miLinea(2)
                _FechaNac = miLinea(9)
                Return "Error en la fecha de nacimiento o de identificación." & vbCr & "(Línea: " & Contador & ")"
            End Try

            'Paso el Usuario
            Try
                ' The user is padded to three digits, so 5 becomes "005". A non-numeric value
                ' aborts the conversion.
                miLinea(3) = CInt(miLinea(3)).ToString("000")
            Catch eu As Exception
                'Cerrar ficheros, borrar fichero, y avisar de error y abortar
                Salida.Close()
                Ficheroentrada.Close()
                IO.File.Delete(ficheroSalida)
                UsuarioErrorAries = miLinea(3)
                Return "Error en el usuario de Aries." & vbCr & "(Línea: " & Contador & ")"
            End Try

            'Paso la Explotación
            If miLinea(4).Length = 12 Then
                ' Only 12-character holdings are accepted. The "ES" prefix makes them 14
                ' characters.
                miLinea(4) = "ES" & miLinea(4)
            Else
                'Cerrar ficheros, borrar fichero, y avisar de error y abortar
                Salida.Close()
                Ficheroentrada.Close()
                IO.File.Delete(ficheroSalida)
                _Explotacion = "ES" & miLinea(4)
                Return "Error en el número de explotación (" & _Explotacion & ")." & vbCr & "(Línea: " & Contador & ")"
            End If

            'Paso la Especie
            'Destino Aries: 02- ovino
            'Destino UniT : A
            miLinea(5) = "02"

            'Paso la Raza
            Try
                ' Raza throws when the code is not in the table. Its message is returned with the
                ' line number.
                miLinea(6) = Raza(miLinea(6))
            Catch er As Exception
                'Cerrar ficheros, borrar fichero, y avisar de error y abortar
                Salida.Close()
                Ficheroentrada.Close()
                IO.File.Delete(ficheroSalida)
                Return er.Message & vbCr & "(Línea: " & Contador & ")"
            End Try

            'Paso la Ganaderia
            Try
                ' This step must run before fields 8 and 9 are overwritten below. If field 8 is
                ' not numeric, field 7 stays unchanged.
                miLinea(7) = "OV#" & miLinea(7) & CInt(miLinea(8)).ToString("0000")
            Catch ex As Exception

            End Try

            Try
                'Paso la Año de nacimiento
                miLinea(8) = FechaDeNacimiento(miLinea(9))
                'Paso el sexo
                'Destino Aries: 01- macho; 02 hembra
                'Destino UniT : H M
                miLinea(9) = Sexo(miLinea(10))
            Catch es As Exception
                'Cerrar ficheros, borrar fichero, y avisar de error y abortar
                Ficheroentrada.Close()
                Salida.Close()
                IO.File.Delete(ficheroSalida)
                Return "Error en el sexo del animal." & vbCr & "(Línea: " & Contador & ")"
            End Try
            'grabo la linea
            Dim Escritura As String = "[|"
            ' Only fields 0 to 9 are written, as "[|f0|...|f9|]". Field 10 must still exist
            ' because the sex is read from it.
            For n = 0 To 9
                Escritura &= miLinea(n) & "|"
            Next
            Escritura &= "]"
            'grabo la línea antes de pasar a la siguiente
            Salida.WriteLine(Escritura)
            'Actualizo el contador
            If Contador Mod 50 = 0 Then
                padre.label1.Text = "Procesadas: " & Contador & " líneas"
            End If
        End While
        'Fin
        Ficheroentrada.Close()
        Salida.Close()
        Process.Start(ficheroSalida)
        Return "El proceso ha finalizado con éxito"
    End Function

    Private Function Raza(ByVal _raza As String) As String
        'Buscar el valor en el array.
        Dim mm As String
        Dim nCont As Integer
        For nCont = 0 To ArrayRazas.Count - 1
            mm = ArrayRazas(nCont).ToString
            Dim valotRaza As String() = mm.Split(";")
            If valotRaza(0).ToUpper = _raza.ToUpper Then
                Return valotRaza(1)
            End If
        Next
        _RazaAntigua = _raza
        'Este mensaje lo he de procesar en la función que me ha llamado
        Throw New Exception("ERROR. No se encuentra la raza " & _raza)
    End Function

    Private Function FechaDeNacimiento(ByVal _fecha As String) As String
        ' Gives the month followed by a two-digit year.
        Return Date.Parse(_fecha).ToString("MMyy")
    End Function

    ''' <summary>
    ''' Accepts full words or initials. Anything else throws an Exception, which CrearFicheroRmtg
    ''' reports as an error for the line.
    ''' </summary>
    Private Function Sexo(ByVal _Sexo As String) As String
        Select Case _Sexo.ToUpper
            Case "HEMBRA"
                Return "02"
            Case "MACHO"
                Return "01"
            Case "H"
                Return "02"
            Case "M"
                Return "01"
        End Select
        Throw New Exception
    End Function

End Class

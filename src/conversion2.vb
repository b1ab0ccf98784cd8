''' <summary>
''' Rewrites semicolon-separated text records one field at a time and drives a line-by-line file
''' conversion. Each field function counts semicolons to find the zero-based field numCampo, changes
''' only that field's text, and splices it back between the untouched prefix and suffix so the
''' delimiters survive. Leer_CrearFichero2 reads an input file and passes every record through
''' FormatoExplotacion, ObtenerEspecie, ObtenerSexo and ObtenerTipo in turn. It writes the results
''' to a time-stamped file named by nombre_salida2. Convierte_cvs_rmtg separately checks a
''' pipe-separated reading and turns it into semicolon form. Failures surface as new exceptions with
''' fixed messages, and some paths first raise the shared miExcepcion flag.
''' </summary>
Module conversion2

    ''' <summary>
    ''' Set to True just before Convierte_cvs_rmtg rejects its input and in the catch blocks of
    ''' CambioFormFecha, SeparacionCampos and ObtenerMesAnnoNac; nothing in this module sets it back
    ''' to False, so callers must reset it themselves.
    ''' </summary>
    Public miExcepcion As Boolean

    ''' <summary>
    ''' Accepts a reading only when, after its first two characters are dropped, it starts with "A"
    ''' and its first "|" sits at index 23. The result has the leading "A" turned into "1", the last
    ''' character removed and every "|" turned into ";".
    ''' </summary>
    Function Convierte_cvs_rmtg(ByVal cadEntrada As String) As String
        Dim cont As Short
        Dim chars As Char() 'Tabla de caracteres
        Dim caracter As Char
        Dim salida As String

        ' Drops the first two characters. Inputs shorter than two characters make the length
        ' negative and throw here, before any check and without setting miExcepcion.
        cadEntrada = Microsoft.VisualBasic.Right(cadEntrada, cadEntrada.Length - 2 )
        ReDim chars(cadEntrada.Length)
        chars = cadEntrada.ToCharArray
        cont = 0

        ' Leaves cont as the zero-based index of the first "|". If there is no "|", the scan runs
        ' past the array and throws IndexOutOfRangeException instead of the validation messages
        ' below.
        While chars(cont) <> "|"
            cont = cont + 1
        End While
        ' Example: after stripping, "A" followed by 22 digits and then "|x|" puts the first pipe
        ' at index 23 and is accepted.
        If cont = 23 And chars(0) = "A" Then
            ' Start 1 with Count 1 replaces only the first "A", which is index 0 because of the
            ' check above; later "A"s stay as they are.
            cadEntrada = Replace(cadEntrada, "A", "1", 1, 1)
            ' Removes the last character before the pipes are converted, so "A"+22 digits+"|x|"
            ' becomes "1"+22 digits+";x".
            salida = Left(cadEntrada, cadEntrada.Length - 1)
            salida = Replace(salida, "|", ";")
            Return salida
        Else
            Dim mensaje As String = ""
            ' The prefix test comes first, so a reading that fails both conditions reports only
            ' the prefix message.
            If chars(0) <> "A" Then
                mensaje = "El microchip no es indicado para identificación animal"
            ElseIf cont <> 23 Then
                mensaje = "El microchip no tiene el número de caracteres requerido"
            End If
            ' The flag is raised before the throw so callers can tell a rejected reading apart
            ' even after catching the exception.
            miExcepcion = True
            Throw New Exception(mensaje)
        End If

    End Function

    ''' <summary>
    ''' Replaces every occurrence of SubcadenaEntrada with SubcadenaSalida, but only inside field
    ''' NumCampo; the other fields are copied unchanged.
    ''' </summary>
    Function Sustituye(ByVal cadenaEntrada As String, ByVal NumCampo As Short, ByVal SubcadenaEntrada As String, ByVal SubcadenaSalida As String) As String
        Try
            Dim salReplace As String
            Dim salLeft As String
            Dim salMid As String
            Dim cadSeccionMedio As String

            Dim chars() As Char
            Dim punteroLeft As Short
            Dim punteroRight As Short

            ReDim chars(cadenaEntrada.Length)
            chars = cadenaEntrada.ToCharArray
            punteroLeft = 0
            ' punteroRight counts semicolons passed minus one, so the loop below stops right after
            ' the NumCampo-th ";". For NumCampo 0 the test -1 < -1 fails at once and the field
            ' starts at index 0.
            punteroRight = -1


            'Este while obtiene el puntero de final de la primera sección de la cadena
            While punteroLeft < chars.Length And punteroRight < NumCampo - 1
                If chars(punteroLeft) = ";" Then
                    punteroRight = punteroRight + 1
                End If
                punteroLeft = punteroLeft + 1
            End While

            ' pleft is the zero-based index of the field's first character. If the record has
            ' fewer fields, it equals the length and the field is empty.
            Dim pleft As Short = punteroLeft
            Dim pright As Short

            'Este while obtiene el puntero de inicio de la tercera sección de la cadena
            While punteroLeft < chars.Length AndAlso chars(punteroLeft) <> ";"
                punteroLeft = punteroLeft + 1
            End While

            ' pright is the index of the ";" that ends the field, or the length for the last
            ' field, so pright - pleft is the field length.
            pright = punteroLeft
            'Esta es la sección que voy a procesar
            cadSeccionMedio = ""
            ' Mid is 1-based, hence pleft + 1. For "a;bc;d" with NumCampo 1, pleft is 2 and pright
            ' is 4, giving "bc".
            cadSeccionMedio = Mid(cadenaEntrada, pleft + 1, pright - pleft)
            cadSeccionMedio = Replace(cadSeccionMedio, SubcadenaEntrada, SubcadenaSalida)


            ' Left keeps everything up to and including the ";" before the field, and Mid from
            ' pright + 1 starts at the ";" after it, so "a;" & field & ";d" rebuilds the record.
            salLeft = Left(cadenaEntrada, pleft)
            salMid = Mid(cadenaEntrada, pright + 1)
            salReplace = salLeft & cadSeccionMedio & salMid

            Return salReplace
        Catch ex As Exception
            ' The original exception is discarded; callers get only this message.
            Throw New Exception("Se produjo un error en la conversión")
        End Try
    End Function

    ''' <summary>
    ''' Formats field numCampo from eight packed digits into slash-separated form, taking characters
    ''' 1–2, 3–4 and the last four.
    ''' </summary>
    Function CambioFormFecha(ByVal cadenaEntrada As String, ByVal numCampo As Short) As String
        Try
            Dim salReplace As String
            Dim salLeft As String
            Dim salMid As String
            Dim cadSeccionMedio As String

            Dim chars() As Char
            Dim punteroLeft As Short
            Dim punteroRight As Short

            ReDim chars(cadenaEntrada.Length)
            chars = cadenaEntrada.ToCharArray
            punteroLeft = 0
            punteroRight = -1

            'Este while obtiene el puntero de final de la primera sección de la cadena
            While punteroLeft < chars.Length And punteroRight < numCampo - 1
                If chars(punteroLeft) = ";" Then
                    punteroRight = punteroRight + 1
                End If
                punteroLeft = punteroLeft + 1
            End While

            Dim pleft As Short = punteroLeft
            Dim pright As Short

            'Este while obtiene el puntero de inicio de la tercera sección de la cadena
            While punteroLeft < chars.Length AndAlso chars(punteroLeft) <> ";"
                punteroLeft = punteroLeft + 1
            End While

            pright = punteroLeft
            'Esta es la sección que voy a procesar
            cadSeccionMedio = ""
            cadSeccionMedio = Mid(cadenaEntrada, pleft + 1, pright - pleft)
            ' Positions are fixed, so "12345678" becomes "12/34/5678". A field of another length
            ' still uses the same slices, and an empty field yields "//".
            Dim dia As String = Left(cadSeccionMedio, 2)
            Dim mes As String = Mid(cadSeccionMedio, 3, 2)
            Dim anno As String = Right(cadSeccionMedio, 4)
            cadSeccionMedio = dia & "/" & mes & "/" & anno

            salLeft = Left(cadenaEntrada, pleft)
            salMid = Mid(cadenaEntrada, pright + 1)
            salReplace = salLeft & cadSeccionMedio & salMid

            Return salReplace
        Catch ex As Exception
            ' Unlike Sustituye, this failure also raises the shared flag.
            miExcepcion = True
            Throw New Exception("Se produjo un error en el cambio de formato de fecha")
        End Try
    End Function

    ''' <summary>
    ''' Splits field numCampo in two at its first non-letter character by inserting a ";", so every
    ''' later field moves one index to the right.
    ''' </summary>
    Function SeparacionCampos(ByVal cadenaEntrada As String, ByVal numCampo As Short) As String
        Try
            Dim salReplace As String
            Dim salLeft As String
            Dim salMid As String
            Dim cadSeccionMedio As String

            Dim chars() As Char
            Dim punteroLeft As Short
            Dim punteroRight As Short

            ReDim chars(cadenaEntrada.Length)
            chars = cadenaEntrada.ToCharArray
            punteroLeft = 0
            punteroRight = -1

            'Este while obtiene el puntero de final de la primera sección de la cadena
            While punteroLeft < chars.Length And punteroRight < numCampo - 1
                If chars(punteroLeft) = ";" Then
                    punteroRight = punteroRight + 1
                End If
                punteroLeft = punteroLeft + 1
            End While

            Dim pleft As Short = punteroLeft
            Dim pright As Short

            'Este while obtiene el puntero de inicio de la tercera sección de la cadena
            While punteroLeft < chars.Length AndAlso chars(punteroLeft) <> ";"
                punteroLeft = punteroLeft + 1
            End While

            pright = punteroLeft
            'Esta es la sección que voy a procesar
            cadSeccionMedio = ""
            cadSeccionMedio = Mid(cadenaEntrada, pleft + 1, pright - pleft)
            Dim chars2() As Char
            chars2 = cadSeccionMedio.ToCharArray
            punteroLeft = 0
            punteroRight = cadSeccionMedio.Length


            cadSeccionMedio = ""

            ' Copies leading letters (Char.IsLetter, so accented letters count) and, at the first
            ' non-letter, appends ";" and leaves that character for the next loop.
            While punteroLeft < punteroRight

                If Char.IsLetter(chars2(punteroLeft)) Then
                    cadSeccionMedio = cadSeccionMedio & chars2(punteroLeft)
                Else
                    cadSeccionMedio = cadSeccionMedio & ";"
                    Exit While
                End If
                punteroLeft = punteroLeft + 1
            End While

            ' Copies the rest of the field unchanged, starting with the character that stopped the
            ' previous loop. Example: "ABC123" becomes "ABC;123", and "123" becomes ";123".
            While punteroLeft < punteroRight
                cadSeccionMedio = cadSeccionMedio & chars2(punteroLeft)
                punteroLeft = punteroLeft + 1
            End While

            salLeft = Left(cadenaEntrada, pleft)
            salMid = Mid(cadenaEntrada, pright + 1)
            ' A field made only of letters gets no ";", so the field count grows only when the
            ' field contains a non-letter.
            salReplace = salLeft & cadSeccionMedio & salMid

            Return salReplace
        Catch ex As Exception
            miExcepcion = True
            Throw New Exception("Se produjo un error en la unión de campos")
        End Try
    End Function

    ''' <summary>
    ''' Converts the file at rutaLectura record by record into a new file inside the rutaEscritura
    ''' folder and returns the full path of the file it wrote.
    ''' </summary>
    Function Leer_CrearFichero2(ByVal rutaLectura As String, ByVal rutaEscritura As String) As String

        ' The output name comes from the current date and time, so each run normally produces a
        ' new file rather than overwriting an earlier one.
        rutaEscritura = nombre_salida2(rutaEscritura)

        FileOpen(1, rutaLectura, OpenMode.Input)
        Dim sw As IO.StreamWriter
        Try
            ' Opening file number 2 for output creates the file or empties it, and it is closed at
            ' once so the StreamWriter can open the same path. If either step fails, file 1 is
            ' closed and the original exception is rethrown.
            FileOpen(2, rutaEscritura, OpenMode.Output)
            FileClose(2)
            sw = New IO.StreamWriter(rutaEscritura)
        Catch
            FileClose(1)
            Throw
        End Try


        Dim Linea As String = ""

        Dim cont As Integer = 0
        ' Input reads the next delimited value from file 1, and commas as well as line ends act as
        ' delimiters, so each iteration handles whatever single value Input returns.
        While Not EOF(1)
            Try
                cont = cont + 1
                Input(1, Linea)
                ' A record beginning with "FIN" ends the conversion; it and anything after it are
                ' not written.
                If Linea.StartsWith("FIN") Then
                    Exit While
                End If

                ' Fields 0, 1, 3 and 7 are converted in this order. None of these steps adds a
                ' ";", so the indices keep referring to the record's original layout; a splitting
                ' step such as SeparacionCampos placed earlier would shift them.
                Linea = FormatoExplotacion(Linea, 0)
                Linea = ObtenerEspecie(Linea, 1)

                Linea = ObtenerSexo(Linea, 3)
                Linea = ObtenerTipo(Linea, 7)

                ' Each output record ends with ";", giving an empty trailing field.
                Linea = Linea & ";"
                sw.WriteLine(Linea)
            Catch ex As Exception
                ' Both files are closed before the throw, and the message carries cont, the
                ' 1-based number of the record that failed; the file keeps the records already
                ' written.
                FileClose(1)
                sw.Close()
                Throw New Exception("Error en la línea nº " & cont)
            End Try
        End While

        FileClose(1)
        sw.Close()
        Return rutaEscritura
    End Function

    ''' <summary>
    ''' Replaces a numeric species code in field numCampo with its name using a two-row table where
    ''' column 1 holds the code and column 0 the name.
    ''' </summary>
    Function ObtenerEspecie(ByVal cadenaEntrada As String, ByVal numCampo As String) As String

        Dim chars() As Char
        Dim punteroLeft, punteroRight As Short

        Dim salida As String

        Dim equivalencias(1, 1) As String
        equivalencias(0, 0) = "Ovino"
        equivalencias(0, 1) = "03"
        equivalencias(1, 0) = "Caprino"
        equivalencias(1, 1) = "04"

        Try
            ReDim chars(cadenaEntrada.Length)
            chars = cadenaEntrada.ToCharArray
            punteroLeft = 0
            punteroRight = -1


            'Este while obtiene el puntero de final de la primera sección de la cadena
            While punteroLeft < chars.Length And punteroRight < numCampo - 1
                If chars(punteroLeft) = ";" Then
                    punteroRight = punteroRight + 1
                End If
                punteroLeft = punteroLeft + 1
            End While

            Dim pleft As Short = punteroLeft
            Dim pright As Short

            'Este while obtiene el puntero de inicio de la tercera sección de la cadena
            While punteroLeft < chars.Length AndAlso chars(punteroLeft) <> ";"
                punteroLeft = punteroLeft + 1
            End While

            pright = punteroLeft
            'Esta es la sección que voy a procesar
            Dim cadSeccionMedio As String = ""
            cadSeccionMedio = Mid(cadenaEntrada, pleft + 1, pright - pleft)
            Dim cont As Short = 0
            ' Compares without regard to case and stops at the first matching row. A field
            ' matching neither code moves cont to 2, outside the table, and the call ends in the
            ' generic error below.
            While cadSeccionMedio.ToUpper <> equivalencias(cont, 1).ToUpper
                cont = cont + 1
            End While

            ' Because the field equals the code, the replace turns the whole field into the name,
            ' e.g. "03" becomes "Ovino".
            cadSeccionMedio = Replace(cadSeccionMedio, equivalencias(cont, 1), equivalencias(cont, 0))

            salida = Microsoft.VisualBasic.Left(cadenaEntrada, pleft) & cadSeccionMedio & Microsoft.VisualBasic.Mid(cadenaEntrada, pright + 1)
            Return salida
        Catch ex As Exception
            Throw New Exception("Se ha producido un error")
        End Try

    End Function

    ''' <summary>
    ''' Turns field numCampo into a date string for the first day of the month, taking the month
    ''' from the first two characters and the year from the last two.
    ''' </summary>
    Function ObtenerMesAnnoNac(ByVal cadenaEntrada As String, ByVal numCampo As Short)
        Try
            Dim salReplace As String
            Dim salLeft As String
            Dim salMid As String
            Dim cadSeccionMedio As String

            Dim chars() As Char
            Dim punteroLeft As Short
            Dim punteroRight As Short

            ReDim chars(cadenaEntrada.Length)
            chars = cadenaEntrada.ToCharArray
            punteroLeft = 0
            punteroRight = -1

            'Este while obtiene el puntero de final de la primera sección de la cadena
            While punteroLeft < chars.Length And punteroRight < numCampo - 1
                If chars(punteroLeft) = ";" Then
                    punteroRight = punteroRight + 1
                End If
                punteroLeft = punteroLeft + 1
            End While

            Dim pleft As Short = punteroLeft
            Dim pright As Short

            'Este while obtiene el puntero de inicio de la tercera sección de la cadena
            While punteroLeft < chars.Length AndAlso chars(punteroLeft) <> ";"
                punteroLeft = punteroLeft + 1
            End While

            pright = punteroLeft
            'Esta es la sección que voy a procesar
            cadSeccionMedio = ""
            cadSeccionMedio = Mid(cadenaEntrada, pleft + 1, pright - pleft)
            Dim mes As String = Left(cadSeccionMedio, 2)
            Dim annno As String = Right(cadSeccionMedio, 2)

            ' Example: "0712" becomes "01/07/12". Any middle characters of a longer field are
            ' ignored.
            cadSeccionMedio = "01/" & mes & "/" & annno

            salLeft = Left(cadenaEntrada, pleft)
            salMid = Mid(cadenaEntrada, pright + 1)
            salReplace = salLeft & cadSeccionMedio & salMid

            Return salReplace
        Catch ex As Exception
            miExcepcion = True
            Throw New Exception("Se produjo un error en el cambio de formato de fecha")
        End Try
    End Function

    ''' <summary>
    ''' Replaces a three-digit breed code in field numCampo with its short name. The table has 16
    ''' rows but only rows 0 to 14 are filled.
    ''' </summary>
    Function ObtenerRaza(ByVal cadenaEntrada As String, ByVal numCampo As Short)
        Dim equivalencias(15, 1) As String
        equivalencias(0, 0) = "Rasa"
        equivalencias(0, 1) = "021"
        equivalencias(1, 0) = "Ansota"
        equivalencias(1, 1) = "037"
        equivalencias(2, 0) = "Carter"
        equivalencias(2, 1) = "042"
        equivalencias(3, 0) = "Churra"
        equivalencias(3, 1) = "045"
        equivalencias(4, 0) = "Maella"
        equivalencias(4, 1) = "050"
        equivalencias(5, 0) = "Roya"
        equivalencias(5, 1) = "056"
        equivalencias(6, 0) = "C.Mest"
        equivalencias(6, 1) = "999"

        equivalencias(7, 0) = "Merina"
        equivalencias(7, 1) = "010"
        equivalencias(8, 0) = "Berric"
        equivalencias(8, 1) = "016"
        equivalencias(9, 0) = "Fleich"
        equivalencias(9, 1) = "017"
        equivalencias(10, 0) = "Ile de"
        equivalencias(10, 1) = "018"
        equivalencias(11, 0) = "Lansc"
        equivalencias(11, 1) = "019"
        equivalencias(12, 0) = "Ojineg"
        equivalencias(12, 1) = "013"
        equivalencias(13, 0) = "Charmo"
        equivalencias(13, 1) = "020"
        equivalencias(14, 0) = "ASSAFF"
        equivalencias(14, 1) = "063"

        Try
            Dim salida As String

            Dim chars() As Char
            Dim punteroLeft, punteroRight As Short

            Dim salReplace As String
            Dim salLeft As String
            Dim salMid As String
            Dim cadSeccionMedio As String


            ReDim chars(cadenaEntrada.Length)
            chars = cadenaEntrada.ToCharArray
            punteroLeft = 0
            punteroRight = -1

            'Este while obtiene el puntero de final de la primera sección de la cadena
            While punteroLeft < chars.Length And punteroRight < numCampo - 1
                If chars(punteroLeft) = ";" Then
                    punteroRight = punteroRight + 1
                End If
                punteroLeft = punteroLeft + 1
            End While

            Dim pleft As Short = punteroLeft
            Dim pright As Short

            'Este while obtiene el puntero de inicio de la tercera sección de la cadena
            While punteroLeft < chars.Length AndAlso chars(punteroLeft) <> ";"
                punteroLeft = punteroLeft + 1
            End While

            pright = punteroLeft
            'Esta es la sección que voy a procesar
            cadSeccionMedio = ""
            cadSeccionMedio = Mid(cadenaEntrada, pleft + 1, pright - pleft)
            Dim cont As Short = 0
            ' And evaluates both sides, so when no filled row matches, row 15 is read, its empty
            ' entry fails on ToUpper, and the call ends in the generic error; every unknown code
            ' therefore fails instead of passing through.
            While cadSeccionMedio.ToUpper <> equivalencias(cont, 1).ToUpper And cont < 15
                cont = cont + 1
            End While

            ' On a match the field becomes the name, e.g. "045" becomes "Churra" and "999" becomes
            ' "C.Mest".
            cadSeccionMedio = Replace(cadSeccionMedio, equivalencias(cont, 1), equivalencias(cont, 0))


            salida = Microsoft.VisualBasic.Left(cadenaEntrada, pleft) & cadSeccionMedio & Microsoft.VisualBasic.Mid(cadenaEntrada, pright + 1)

            Return salida
        Catch ex As Exception
            Throw New Exception("Se ha producido un error")
        End Try
    End Function

    ''' <summary>
    ''' Replaces a sex code in field numCampo: "01" becomes "M" and "02" becomes "H". Only rows 0
    ''' and 1 of the table are filled.
    ''' </summary>
    Function ObtenerSexo(ByVal cadenaEntrada As String, ByVal numCampo As Short)

        Dim equivalencias(14, 1) As String
        equivalencias(0, 0) = "M"
        equivalencias(0, 1) = "01"
        equivalencias(1, 0) = "H"
        equivalencias(1, 1) = "02"

        Try
            Dim salida As String

            Dim chars() As Char
            Dim punteroLeft, punteroRight As Short

            Dim salReplace As String
            Dim salLeft As String
            Dim salMid As String
            Dim cadSeccionMedio As String


            ReDim chars(cadenaEntrada.Length)
            chars = cadenaEntrada.ToCharArray
            punteroLeft = 0
            punteroRight = -1

            'Este while obtiene el puntero de final de la primera sección de la cadena
            While punteroLeft < chars.Length And punteroRight < numCampo - 1
                If chars(punteroLeft) = ";" Then
                    punteroRight = punteroRight + 1
                End If
                punteroLeft = punteroLeft + 1
            End While

            Dim pleft As Short = punteroLeft
            Dim pright As Short

            'Este while obtiene el puntero de inicio de la tercera sección de la cadena
            While punteroLeft < chars.Length AndAlso chars(punteroLeft) <> ";"
                punteroLeft = punteroLeft + 1
            End While

            pright = punteroLeft
            'Esta es la sección que voy a procesar
            cadSeccionMedio = ""
            cadSeccionMedio = Mid(cadenaEntrada, pleft + 1, pright - pleft)
            Dim cont As Short = 0
            ' Any other code reaches row 2, whose empty entry fails on ToUpper, so the call ends
            ' in the generic error.
            While cadSeccionMedio.ToUpper <> equivalencias(cont, 1).ToUpper And cont < 15
                cont = cont + 1
            End While

            cadSeccionMedio = Replace(cadSeccionMedio, equivalencias(cont, 1), equivalencias(cont, 0))


            salida = Microsoft.VisualBasic.Left(cadenaEntrada, pleft) & cadSeccionMedio & Microsoft.VisualBasic.Mid(cadenaEntrada, pright + 1)

            Return salida
        Catch ex As Exception
            Throw New Exception("Se ha producido un error")
        End Try
    End Function

    ''' <summary>
    ''' Replaces an identification-type code in field numCampo with its label. Rows 0 to 3 are
    ''' filled, and "03" and "04" are listed in reverse order, which does not affect the lookup.
    ''' </summary>
    Function ObtenerTipo(ByVal cadenaEntrada As String, ByVal numCampo As Short)

        Dim equivalencias(4, 1) As String
        equivalencias(0, 0) = "Crotal"
        equivalencias(0, 1) = "01"
        equivalencias(1, 0) = "Bolo"
        equivalencias(1, 1) = "02"
        equivalencias(2, 0) = "Cr.elect."
        equivalencias(2, 1) = "04"
        equivalencias(3, 0) = "Inyec."
        equivalencias(3, 1) = "03"

        Try
            Dim salida As String

            Dim chars() As Char
            Dim punteroLeft, punteroRight As Short

            Dim salReplace As String
            Dim salLeft As String
            Dim salMid As String
            Dim cadSeccionMedio As String

            ReDim chars(cadenaEntrada.Length)
            chars = cadenaEntrada.ToCharArray
            punteroLeft = 0
            punteroRight = -1

            'Este while obtiene el puntero de final de la primera sección de la cadena
            While punteroLeft < chars.Length And punteroRight < numCampo - 1
                If chars(punteroLeft) = ";" Then
                    punteroRight = punteroRight + 1
                End If
                punteroLeft = punteroLeft + 1
            End While

            Dim pleft As Short = punteroLeft
            Dim pright As Short

            'Este while obtiene el puntero de inicio de la tercera sección de la cadena
            While punteroLeft < chars.Length AndAlso chars(punteroLeft) <> ";"
                punteroLeft = punteroLeft + 1
            End While

            pright = punteroLeft
            'Esta es la sección que voy a procesar
            cadSeccionMedio = ""
            cadSeccionMedio = Mid(cadenaEntrada, pleft + 1, pright - pleft)
            Dim cont As Short = 0
            ' A code other than "01" to "04" reaches unfilled row 4, fails on ToUpper and ends in
            ' the generic error.
            While cadSeccionMedio.ToUpper <> equivalencias(cont, 1).ToUpper And cont < 15
                cont = cont + 1
            End While

            cadSeccionMedio = Replace(cadSeccionMedio, equivalencias(cont, 1), equivalencias(cont, 0))

            salida = Microsoft.VisualBasic.Left(cadenaEntrada, pleft) & cadSeccionMedio & Microsoft.VisualBasic.Mid(cadenaEntrada, pright + 1)
            Return salida
        Catch ex As Exception
            Throw New Exception("Se ha producido un error")
        End Try
    End Function

    ''' <summary>
    ''' Removes a leading zero from field numCampo, but only when the field is exactly three
    ''' characters long.
    ''' </summary>
    Function FormatoUsuario(ByVal cadenaEntrada As String, ByVal numCampo As Short)
        Try
            Dim salReplace As String
            Dim salLeft As String
            Dim salMid As String
            Dim cadSeccionMedio As String

            Dim chars() As Char
            Dim punteroLeft As Short
            Dim punteroRight As Short

            ReDim chars(cadenaEntrada.Length)
            chars = cadenaEntrada.ToCharArray
            punteroLeft = 0
            punteroRight = -1

            'Este while obtiene el puntero de final de la primera sección de la cadena
            While punteroLeft < chars.Length And punteroRight < numCampo - 1
                If chars(punteroLeft) = ";" Then
                    punteroRight = punteroRight + 1
                End If
                punteroLeft = punteroLeft + 1
            End While

            Dim pleft As Short = punteroLeft
            Dim pright As Short

            'Este while obtiene el puntero de inicio de la tercera sección de la cadena
            While punteroLeft < chars.Length AndAlso chars(punteroLeft) <> ";"
                punteroLeft = punteroLeft + 1
            End While

            pright = punteroLeft
            'Esta es la sección que voy a procesar
            cadSeccionMedio = ""
            cadSeccionMedio = Mid(cadenaEntrada, pleft + 1, pright - pleft)

            ' "012" becomes "12", while "0012", "12" and "120" are left unchanged.
            If cadSeccionMedio.Length = 3 And Left(cadSeccionMedio, 1) = "0" Then
                cadSeccionMedio = Right(cadSeccionMedio, 2)
            End If



            salLeft = Left(cadenaEntrada, pleft)
            salMid = Mid(cadenaEntrada, pright + 1)
            salReplace = salLeft & cadSeccionMedio & salMid

            Return salReplace
        Catch ex As Exception
            Throw New Exception("Se ha producido un error")
        End Try
    End Function

    ''' <summary>
    ''' Builds the output path as the folder plus "\UN1_CONV_", the date as yyMMdd, "_", the time as
    ''' HHmmss and ".txt". Two calls within the same second produce the same name.
    ''' </summary>
    Function nombre_salida2(ByVal ruta As String) As String
        Dim fecha As String = Format(Date.Today, "yyMMdd")
        Dim hora As String = Format(Date.Now, "HHmmss")
        Return ruta & "\UN1_CONV_" & fecha & "_" & hora & ".txt"
    End Function

    ''' <summary>
    ''' Removes the first "ES" found in field numCampo; the other fields are untouched.
    ''' </summary>
    Function FormatoExplotacion(ByVal cadenaEntrada As String, ByVal numCampo As Short)
        Try
            Dim salReplace As String
            Dim salLeft As String
            Dim salMid As String
            Dim cadSeccionMedio As String

            Dim chars() As Char
            Dim punteroLeft As Short
            Dim punteroRight As Short

            ReDim chars(cadenaEntrada.Length)
            chars = cadenaEntrada.ToCharArray
            punteroLeft = 0
            punteroRight = -1

            'Este while obtiene el puntero de final de la primera sección de la cadena
            While punteroLeft < chars.Length And punteroRight < numCampo - 1
                If chars(punteroLeft) = ";" Then
                    punteroRight = punteroRight + 1
                End If
                punteroLeft = punteroLeft + 1
            End While

            Dim pleft As Short = punteroLeft
            Dim pright As Short

            'Este while obtiene el puntero de inicio de la tercera sección de la cadena
            While punteroLeft < chars.Length AndAlso chars(punteroLeft) <> ";"
                punteroLeft = punteroLeft + 1
            End While

            pright = punteroLeft
            'Esta es la sección que voy a procesar
            cadSeccionMedio = ""
            cadSeccionMedio = Mid(cadenaEntrada, pleft + 1, pright - pleft)

            ' Start 1 with Count 1 removes only the first match, wherever it sits in the field, so
            ' "ES123" becomes "123" and a field without "ES" is returned as it was.
            cadSeccionMedio = Replace(cadSeccionMedio, "ES", "", 1, 1)

            salLeft = Left(cadenaEntrada, pleft)
            salMid = Mid(cadenaEntrada, pright + 1)
            salReplace = salLeft & cadSeccionMedio & salMid

            Return salReplace
        Catch ex As Exception
            Throw New Exception("Se ha producido un error")
        End Try

    End Function

    ''' <summary>
    ''' Changes the record only when field numCampo ends exactly at index 38; in that case the field
    ''' loses all but its last two characters.
    ''' </summary>
    Private Function EliminarCampo(ByVal cadenaEntrada As String, ByVal numCampo As Short) As String 'Elimina el enésimo campo
        Dim chars() As Char  'Tabla de caracteres
        Dim salida As String = ""
        Dim punteroLeft As Short
        Dim punteroRight As Short

        'Obtiene el punteroRight con el nº de puntos y comas = numCampo-1
        ReDim chars(cadenaEntrada.Length)
        chars = cadenaEntrada.ToCharArray
        punteroLeft = 0
        punteroRight = -1

        While punteroLeft < chars.Length And punteroRight < numCampo - 1
            If chars(punteroLeft) = ";" Then
                punteroRight = punteroRight + 1
            End If
            punteroLeft = punteroLeft + 1
        End While

        Dim p1 As Short = punteroLeft
        Dim p2 As Short
        While punteroLeft < chars.Length AndAlso chars(punteroLeft) <> ";"
            punteroLeft = punteroLeft + 1
        End While

        p2 = punteroLeft
        Dim salidaMid As String = ""

        ' Mid from p2 - 1 (1-based) starts two characters before the closing ";". With p1 = 30 and
        ' p2 = 38, the result keeps characters 0–29, then characters 36–37 of the field, then the
        ' rest of the record from the ";" on.
        If p2 = 38 Then
            salida = Microsoft.VisualBasic.Left(cadenaEntrada, p1) & Microsoft.VisualBasic.Mid(cadenaEntrada, p2 - 1)

            Return salida
        Else
            Return cadenaEntrada
        End If

    End Function

End Module

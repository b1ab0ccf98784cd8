' Turns semicolon-separated animal records into coded output lines and files. Each field helper
' finds one field by its zero-based position, rewrites only that field, and glues the line back
' together from the text before it, the new field and the text after it. The file routines read
' input through VB file number 1. They pass each line through a fixed chain of helpers (herd
' prefix, species, sex, identification type), write the results with a StreamWriter, and close
' with a "FIN;count" line. Several helpers set the shared miExcepcion flag before throwing so the
' caller can see that a conversion failed.
Imports System.IO

Module conversion_aa
    ''' <summary>
    ''' Set to True by Convierte_cvs_rmtg, CambioFormFecha, UnionCampos and ObtenerMesAnnoNac just
    ''' before they throw. Nothing in this module sets it back to False, so a caller that reuses it
    ''' must reset it.
    ''' </summary>
    Public miExcepcion As Boolean

   
    ''' <summary>
    ''' Checks the first field of a record and turns the record into the bracketed, pipe-separated
    ''' form. The record is accepted only when the first field is exactly 23 characters and starts
    ''' with "1". Every other record sets miExcepcion and throws with a message that says which rule
    ''' failed.
    ''' </summary>
    Public Function Convierte_cvs_rmtg(ByVal cadEntrada As String) As String


        '' convierte un fichero cvs generado en el Inventario aa a un formato de 22 digitos es decir sin el ES delante

        Dim indiceCaracter As Int16 = 0   'Indice sobre cadena devuelta.
        Dim pos2 As Int16 = 0   'Indice sobre cadena devuelta.
        Dim mensaje As String
        Dim Caracteres() As Char = New Char(cadEntrada.Length) {}    'Array de caracteres.
        Dim CadExplot As String

        'Leemos el primer campo (campo 1)
        Caracteres = cadEntrada.ToCharArray
        ' Counts characters up to the first ';', so indiceCaracter ends as the length of the first
        ' field. A record with no ';' runs past the array and throws a raw index exception; this
        ' method does not wrap it.
        While Caracteres(indiceCaracter) <> ";"
            indiceCaracter = indiceCaracter + 1
        End While
        'primer campo de un cvs mal generado, 1 caracteres chip
        If indiceCaracter = 23 And Caracteres(0) = "1" Then
            ' Start 1 and Count 1 change only the first "1", which is character 0 here. The length
            ' stays the same, so positions in Caracteres still match cadEntrada for the Remove
            ' below.
            cadEntrada = Replace(cadEntrada, "1", "A", 1, 1, CompareMethod.Binary)
            ' Mid is 1-based, so this tests characters 9 to 11 of the first field.
            If Mid(cadEntrada, 9, 3) = "724" Then
                ' cogemos la subcadena de caracteres
                CadExplot = Mid(Replace(cadEntrada, "724", "ES", 1, 1, CompareMethod.Binary), 9, 15)
                ' Finds the ';' that ends the second field in the original array; a record with no
                ' second ';' throws. Remove then starts right after the first ';' and takes pos2 -
                ' 23 characters, which is the second field plus its ';'. For a second field "XYZ",
                ' pos2 is 27 and 4 characters go.
                pos2 = indiceCaracter + 1
                While Caracteres(pos2) <> ";"
                    pos2 = pos2 + 1
                End While
                'eliminamos toda la subcadena de caracteres
                cadEntrada = cadEntrada.Remove((indiceCaracter + 1), pos2 - indiceCaracter)
            Else
            End If
            'voy a pasar a pasar el otro string  ojo si fuera de 12 hay que coger todos menos el 9
            Dim cabeza As String = Microsoft.VisualBasic.Left(cadEntrada, 23)
            ' cabeza is the 23-character first field and cola is everything after the ';' at
            ' position 24. In the "724" case the result is the first field, ';', CadExplot, then
            ' the remaining fields. Otherwise CadExplot is Nothing and joins as empty, so the
            ' record keeps its second field and only the leading "1" has changed.
            Dim cola As String = Mid(cadEntrada, 25)
            Convierte_cvs_rmtg = cabeza & ";" & CadExplot & cola


            ' A trailing ';' makes sure the last field also gets a closing '|'. For example
            ' "A1;ES2;x" becomes "A1;ES2;x;" and then "[|A1|ES2|x|]".
            If Right(Convierte_cvs_rmtg, 1) <> ";" Then
                Convierte_cvs_rmtg = Convierte_cvs_rmtg & ";"
            End If
            'vamos a obtener el string para el archivo rmtg
            Convierte_cvs_rmtg = "[|" & Replace(Convierte_cvs_rmtg, ";", "|") & "]"

        Else
            ' Only the first character and the first-field length are checked here. Whichever
            ' check fails first decides the message, and the character check comes before the
            ' length check.
            mensaje = ""
            If Caracteres(0) <> "1" Then
                mensaje = "El microchip no es indicado para identificación animal"
            Else
                If indiceCaracter <> 23 Then
                    mensaje = "El microchip no tiene el número de caracteres requerido"
                Else

                End If
            End If

            ' The flag is raised before the throw so it is already set when the caller catches the
            ' exception.
            miExcepcion = True
            Throw New Exception(mensaje)

        End If

    End Function


    ''' <summary>
    ''' Replaces every occurrence of SubcadenaEntrada with SubcadenaSalida, but only inside field
    ''' NumCampo (counted from zero). All other fields are copied as they are.
    ''' </summary>
    Public Function Sustituye(ByVal cadenaEntrada As String, ByVal NumCampo As Int16, ByVal SubcadenaEntrada As String, ByVal SubcadenaSalida As String) As String
        Try


            Dim caracteres() As Char = New Char(cadenaEntrada.Length) {}    'Array de caracteres.
            Dim indiceCaracter As Int16 = 0                                   'Indice para recorrer los caracteres de la cadena de entrada.
            Dim indiceDelimitador As Int16 = -1
            Dim Inicio As Int16
            Dim Fin As Int16
            Dim cfinal As String = ""   'Cadena final devuelta.

            'Para leer tendré que  localizar.
            caracteres = cadenaEntrada.ToCharArray
            ' indiceDelimitador starts at -1, so the loop stops right after the NumCampo-th ';'.
            ' For "A;B;C" and field 2 it passes both ';' and stops at index 4, where "C" starts.
            ' For field 0 the condition is false at once and Inicio is 0.
            While indiceCaracter < caracteres.Length And indiceDelimitador < NumCampo - 1
                If caracteres(indiceCaracter) = ";" Then
                    indiceDelimitador = indiceDelimitador + 1
                End If
                indiceCaracter = indiceCaracter + 1
            End While
            ' If the line has fewer fields than asked for, Inicio ends at the line length and the
            ' field is empty. The line then comes back unchanged.
            Inicio = indiceCaracter

            ' AndAlso stops at caracteres.Length, so the target field may be the last one with no
            ' ';' after it. The field functions below that use And still need a ';' after their
            ' target field.
            While indiceCaracter < caracteres.Length AndAlso caracteres(indiceCaracter) <> ";"
                indiceCaracter = indiceCaracter + 1
            End While

            Fin = indiceCaracter

            Dim cadCambiado As String = ""
            ' Mid counts from 1, hence Inicio + 1. The length Fin - Inicio covers the field and
            ' not its closing ';'.
            cadCambiado = Mid(cadenaEntrada, Inicio + 1, Fin - Inicio)
            'sustituye subcadena
            cadCambiado = Microsoft.VisualBasic.Replace(cadCambiado, SubcadenaEntrada, SubcadenaSalida, 1, -1, CompareMethod.Binary)

            ' Left keeps everything up to and including the ';' before the field. Mid from Fin + 1
            ' starts at the ';' after it, so all delimiters survive.
            cfinal = Microsoft.VisualBasic.Left(cadenaEntrada, Inicio) & cadCambiado & Mid(cadenaEntrada, Fin + 1)

            Return cfinal

        Catch
            ' Any failure comes out as one generic message. Unlike the date and join helpers, this
            ' one leaves miExcepcion untouched.
            Throw New Exception("Se produjo un error en la conversión")
        End Try
    End Function
    ''' <summary>
    ''' Removes every '/' from field numCampo, so "12/03/2020" becomes "12032020". Failures set
    ''' miExcepcion and throw a date-format message.
    ''' </summary>
    Public Function CambioFormFecha(ByVal cadenaEntrada As String, ByVal numCampo As Int16) As String
        Try


            Dim caracteres() As Char = New Char(cadenaEntrada.Length) {}    'Array de caracteres.
            Dim indiceCaracter As Int16 = 0                                   'Indice para recorrer los caracteres de la cadena de entrada.
            Dim indiceDelimitador As Int16 = -1
            Dim Inicio As Int16
            Dim Fin As Int16
            Dim cfinal As String = ""   'Cadena final devuelta.

            'Para leer tendré que  localizar.
            caracteres = cadenaEntrada.ToCharArray

            While indiceCaracter < caracteres.Length And indiceDelimitador < numCampo - 1
                If caracteres(indiceCaracter) = ";" Then
                    indiceDelimitador = indiceDelimitador + 1
                End If
                indiceCaracter = indiceCaracter + 1
            End While
            Inicio = indiceCaracter

            While indiceCaracter < caracteres.Length And caracteres(indiceCaracter) <> ";"
                indiceCaracter = indiceCaracter + 1
            End While

            Fin = indiceCaracter

            Dim cadCambiado As String = ""
            cadCambiado = Mid(cadenaEntrada, Inicio + 1, Fin - Inicio)
            cadCambiado = Microsoft.VisualBasic.Replace(cadCambiado, "/", "", 1, -1, CompareMethod.Binary)

            cfinal = Microsoft.VisualBasic.Left(cadenaEntrada, Inicio) & cadCambiado & Mid(cadenaEntrada, Fin + 1)

            Return cfinal

        Catch
            miExcepcion = True
            Throw New Exception("Se produjo un error en el cambio de formato de fecha")
        End Try

    End Function
    ''' <summary>
    ''' Joins field numCampo with the next one by removing the ';' between them.
    ''' </summary>
    Public Function UnionCampos(ByVal cadenaEntrada As String, ByVal numCampo As Int16) As String
        Try


            Dim caracteres() As Char = New Char(cadenaEntrada.Length) {}    'Array de caracteres.
            Dim indiceCaracter As Int16 = 0                                   'Indice para recorrer los caracteres de la cadena de entrada.
            Dim indiceDelimitador As Int16 = -1
            Dim Inicio As Int16
            Dim Fin As Int16
            Dim cfinal As String = ""   'Cadena final devuelta.

            'Para leer tendré que  localizar.
            caracteres = cadenaEntrada.ToCharArray

            While indiceCaracter < caracteres.Length And indiceDelimitador < numCampo - 1
                If caracteres(indiceCaracter) = ";" Then
                    indiceDelimitador = indiceDelimitador + 1
                End If
                indiceCaracter = indiceCaracter + 1
            End While
            Inicio = indiceCaracter

            While indiceCaracter < caracteres.Length And caracteres(indiceCaracter) <> ";"
                indiceCaracter = indiceCaracter + 1
            End While

            Fin = indiceCaracter

            Dim cadCambiado As String = ""
            ' When Replace gets a start position, it returns only the text from that position on,
            ' with the first ';' there removed. For "A;B;C" and field 1, Inicio is 2, this gives
            ' "BC", and the Left prefix "A;" restores the front, giving "A;BC".
            cadCambiado = Replace(cadenaEntrada, ";", "", Inicio + 1, 1)

            cfinal = Microsoft.VisualBasic.Left(cadenaEntrada, Inicio) & cadCambiado

            Return cfinal

        Catch
            miExcepcion = True
            Throw New Exception("Se produjo un error en la unión de campos")
        End Try

    End Function
    ''' <summary>
    ''' Converts the input file line by line into ruta and ends it with a FIN line holding the
    ''' record count. It returns False only when the input cannot be opened. Conversion errors close
    ''' both files and pass the exception on.
    ''' </summary>
    Public Function Leer_CrearFichero(ByVal rutalectura As String, ByVal ruta As String) As Boolean

        Dim registro As Integer = 0


        Dim nombreEntrada As String
        nombreEntrada = ruta


        Try


            ' File number 1 is hard-coded here and in the other two file readers, so none of them
            ' may run while another has it open. Open fails before the output file is created, so
            ' nothing is written in that case.
            FileOpen(1, rutalectura, OpenMode.Input)

        Catch ex As Exception
            Return False
        End Try


        ' A StreamWriter on a path creates the file, or overwrites one that already exists.
        Dim fs2 As New IO.StreamWriter(nombreEntrada)
        Dim linea_E As String = ""

        Try
        While Not EOF(1)
            registro = registro + 1

            ' LineInput reads the whole line, commas and quotes included.
            linea_E = LineInput(1)

            ' The field numbers refer to positions in the incoming line. None of these helpers
            ' adds or removes a ';', so each index stays valid for the next step. An empty line
            ' throws in the first helper, because its field scan reads index 0 of an empty array.
            linea_E = FormatoExplotacion(linea_E, 0)
            linea_E = ObtenerEspecie(linea_E, 1)
            linea_E = ObtenerSexo(linea_E, 3)
            linea_E = ObtenerTipo(linea_E, 7)
            ' Drops the last character, whatever it is. For a line ending in ';' that is the
            ' trailing delimiter.
            linea_E = linea_E.Remove(linea_E.Length - 1, 1)

            fs2.WriteLine(linea_E)
        End While
        Catch
            ' Both handles are closed before the original exception is rethrown, so file number 1
            ' is free for the next run.
            FileClose(1)
            fs2.Close()
            Throw
        End Try

        FileClose(1)
        ' registro counts every line read. On this path every line was also written, so the footer
        ' matches the number of data lines.
        fs2.WriteLine("FIN" & ";" & registro.ToString)
        fs2.Close()
        Return True

    End Function

    ''' <summary>
    ''' Writes only the ninth field of each input item to ruta, with no footer. It returns False
    ''' only when the input cannot be opened.
    ''' </summary>
    Public Function Leer_CrearFichero_solo_chip(ByVal rutalectura As String, ByVal ruta As String) As Boolean

        Dim nombreEntrada As String
        nombreEntrada = ruta


        Try


            FileOpen(1, rutalectura, OpenMode.Input)

        Catch ex As Exception
            Return False
        End Try


        Dim fs2 As New IO.StreamWriter(nombreEntrada)
        Dim linea_E As String = ""

        Try
        While Not EOF(1)
            ' Input, unlike LineInput, stops at a comma or at the end of the line, so a line that
            ' contains commas arrives as several items.
            Input(1, linea_E)
            ' Field index 8 is the ninth field. An item with fewer fields gives an empty output
            ' line.
            linea_E = solo_chip(linea_E, 8)

            fs2.WriteLine(linea_E)

        End While
        Catch
            fs2.Close()
            FileClose(1)
            Throw
        End Try
        fs2.Close()

        FileClose(1)
        Return True

    End Function

    ''' <summary>
    ''' Returns the text of field NumCampo alone. AndAlso lets the target be the last field, with no
    ''' ';' after it. When there are too few fields, Inicio and Fin both equal the length and Mid
    ''' gives "".
    ''' </summary>
    Public Function solo_chip(ByVal cadenaEntrada As String, ByVal NumCampo As Int16) As String

        Try


            Dim caracteres() As Char = New Char(cadenaEntrada.Length) {}    'Array de caracteres.
            Dim indiceCaracter As Int16 = 0                                   'Indice para recorrer los caracteres de la cadena de entrada.
            Dim indiceDelimitador As Int16 = -1
            Dim Inicio As Int16
            Dim Fin As Int16
            Dim cfinal As String = ""   'Cadena final devuelta.

            'Para leer tendré que  localizar.
            caracteres = cadenaEntrada.ToCharArray

            While indiceCaracter < caracteres.Length And indiceDelimitador < NumCampo - 1
                If caracteres(indiceCaracter) = ";" Then
                    indiceDelimitador = indiceDelimitador + 1
                End If
                indiceCaracter = indiceCaracter + 1
            End While
            Inicio = indiceCaracter

            While indiceCaracter < caracteres.Length AndAlso caracteres(indiceCaracter) <> ";"
                indiceCaracter = indiceCaracter + 1
            End While

            Fin = indiceCaracter


            cfinal = Mid(cadenaEntrada, Inicio + 1, Fin - Inicio)

            Return cfinal


        Catch

            Throw New Exception("Se produjo un error en la conversión")
        End Try

    End Function


    ''' <summary>
    ''' Converts records like Leer_CrearFichero, but starts a new output file each time field 0
    ''' changes between consecutive records. Each file ends with its own FIN count line.
    ''' </summary>
    Public Function Leer_CrearFichero_distintas_explotaciones(ByVal rutalectura As String, ByVal ruta As String) As Boolean

        Dim nombreEntrada As String
        Dim anterior_expl As String = ""
        Dim actual_expl As String = ""
        Dim linea_E As String = ""
        Dim i As Integer = 0

        Dim s_explot_fecha_crear(20, 1) As String
        Dim ii As Int32
        Dim primera As Boolean = True
        Dim registros_fichero As Integer = 0

        ii = 0
        While ii <= 19
            s_explot_fecha_crear(ii, 0) = ""
            s_explot_fecha_crear(ii, 1) = ""

            ii = ii + 1
        End While


        'leemos el archivo para obtener las distintas explotaciones que vienen en el archivo
        nombreEntrada = ruta

        Try

            FileOpen(1, rutalectura, OpenMode.Input)

        Catch ex As Exception
            Return False
        End Try


        Dim fs2 As New IO.StreamWriter(nombreEntrada)


        Try
        While Not EOF(1)

            Input(1, linea_E)

            ' This is the same transform chain as in Leer_CrearFichero, but records come from
            ' Input, so each comma-delimited item is handled as one line.
            linea_E = FormatoExplotacion(linea_E, 0)
            linea_E = ObtenerEspecie(linea_E, 1)
            linea_E = ObtenerSexo(linea_E, 3)
            linea_E = ObtenerTipo(linea_E, 7)
            linea_E = linea_E.Remove(linea_E.Length - 1, 1)

            ' The grouping key is field 0 after FormatoExplotacion, so it includes the "ES"
            ' prefix.
            actual_expl = LeoExplotacion(linea_E, 0)

            ' primera sends the first record to the first file no matter what the empty
            ' anterior_expl holds.
            If actual_expl = anterior_expl Or primera Then
                'vamos a incluir un contador en el archivo
                registros_fichero = registros_fichero + 1
                fs2.WriteLine(linea_E)

                primera = False

            Else
                ' The current file gets its footer and is closed before the next one opens, so
                ' every file ends with its own count.
                fs2.WriteLine("FIN;" & registros_fichero.ToString)
                fs2.Close()


                i = i + 1
                ' The letter is "A" moved forward by i, so the second file gets "B" before ".txt",
                ' the third "C", and so on. Replace changes every ".txt" in the path, and a path
                ' without ".txt" keeps its name.
                fs2 = New IO.StreamWriter(nombreEntrada.Replace(".txt", Chr(Asc("A") + i) + ".txt"))
                ' The count restarts at 1, because the record that caused the switch is the first
                ' line of the new file.
                registros_fichero = 1
                fs2.WriteLine(linea_E)
            End If
            ' Only neighbouring records are compared, so a herd code that comes back after a
            ' different one opens another file instead of joining its earlier one.
            anterior_expl = actual_expl
        End While
        Catch
            fs2.Close()
            FileClose(1)
            Throw
        End Try
        ' The last file gets its footer here, after the loop has used up the input.
        fs2.WriteLine("FIN;" & registros_fichero.ToString)
        fs2.Close()
        FileClose(1)

        Return True


    End Function

    ''' <summary>
    ''' Replaces the species name in field numCampo with its two-digit code: "Ovino" becomes "03"
    ''' and "Caprino" becomes "04".
    ''' </summary>
    Public Function ObtenerEspecie(ByVal cadenaEntrada As String, ByVal numCampo As String) As String


        '----Devuelve el código de la especie del animal que se está cargando.
        Dim diccionarioCodigos(1, 1) As String

        diccionarioCodigos(0, 0) = "Ovino"
        diccionarioCodigos(0, 1) = "03"

        diccionarioCodigos(1, 0) = "Caprino"
        diccionarioCodigos(1, 1) = "04"

        Try

            Dim caracteres() As Char = New Char(cadenaEntrada.Length) {}    'Array de caracteres.
            Dim indiceCaracter As Int16 = 0                                   'Indice para recorrer los caracteres de la cadena de entrada.
            Dim indiceDelimitador As Int16 = -1
            Dim Inicio As Int16
            Dim Fin As Int16
            Dim cfinal As String = ""   'Cadena final devuelta.
            Dim i As Int16

            'Para leer tendré que  localizar.

            caracteres = cadenaEntrada.ToCharArray

            ' numCampo is declared String, so numCampo - 1 converts it to a number at run time. A
            ' value that is not numeric throws, and that ends as the generic error.
            While indiceCaracter < caracteres.Length And indiceDelimitador < numCampo - 1
                If caracteres(indiceCaracter) = ";" Then
                    indiceDelimitador = indiceDelimitador + 1
                End If
                indiceCaracter = indiceCaracter + 1
            End While
            Inicio = indiceCaracter

            While indiceCaracter < caracteres.Length And caracteres(indiceCaracter) <> ";"
                indiceCaracter = indiceCaracter + 1
            End While

            Fin = indiceCaracter

            Dim cadCambiado As String = ""
            cadCambiado = Mid(cadenaEntrada, Inicio + 1, Fin - Inicio)

            i = 0
            ' And evaluates both sides, so when no name matches, i reaches 2 and
            ' diccionarioCodigos(2, 0) is read out of range. An unknown species ends in the
            ' generic error. The match and the Replace below both ignore case, so "ovino" is
            ' found and written as its code.
            While cadCambiado.ToUpper <> diccionarioCodigos(i, 0).ToUpper And i < 2
                i = i + 1
            End While

            ' With the field "caprino", the loop stops at i = 1, and the Text comparison lets
            ' Replace turn it into "04".
            cadCambiado = Microsoft.VisualBasic.Replace(cadCambiado, diccionarioCodigos(i, 0), diccionarioCodigos(i, 1), 1, -1, CompareMethod.Text)
            cfinal = Microsoft.VisualBasic.Left(cadenaEntrada, Inicio) & cadCambiado & Mid(cadenaEntrada, Fin + 1)


            Return cfinal

        Catch
            Throw New Exception("Se ha producido un error")
        End Try

    End Function


    ''' <summary>
    ''' Turns a dd/mm/yyyy field into month plus two-digit year. "15/03/2021" loses its slashes to
    ''' "15032021", Mid(…, 3, 2) takes "03", Right takes "21", and the field becomes "0321".
    ''' </summary>
    Public Function ObtenerMesAnnoNac(ByVal cadenaEntrada As String, ByVal numCampo As Int16)
        Try


            Dim caracteres() As Char = New Char(cadenaEntrada.Length) {}    'Array de caracteres.
            Dim indiceCaracter As Int16 = 0                                   'Indice para recorrer los caracteres de la cadena de entrada.
            Dim indiceDelimitador As Int16 = -1
            Dim Inicio As Int16
            Dim Fin As Int16
            Dim cfinal As String = ""   'Cadena final devuelta.

            'Para leer tendré que  localizar.
            caracteres = cadenaEntrada.ToCharArray

            While indiceCaracter < caracteres.Length And indiceDelimitador < numCampo - 1
                If caracteres(indiceCaracter) = ";" Then
                    indiceDelimitador = indiceDelimitador + 1
                End If
                indiceCaracter = indiceCaracter + 1
            End While
            Inicio = indiceCaracter

            While indiceCaracter < caracteres.Length And caracteres(indiceCaracter) <> ";"
                indiceCaracter = indiceCaracter + 1
            End While

            Fin = indiceCaracter

            Dim cadCambiado As String = ""
            cadCambiado = Mid(cadenaEntrada, Inicio + 1, Fin - Inicio)
            cadCambiado = Microsoft.VisualBasic.Replace(cadCambiado, "/", "", 1, -1, CompareMethod.Binary)
            cadCambiado = Mid(cadCambiado, 3, 2) & Right(cadCambiado, 2)

            cfinal = Microsoft.VisualBasic.Left(cadenaEntrada, Inicio) & cadCambiado & Mid(cadenaEntrada, Fin + 1)

            Return cfinal

        Catch
            miExcepcion = True
            Throw New Exception("Se produjo un error en el cambio de formato de fecha")
        End Try

    End Function

    ''' <summary>
    ''' Swaps a breed name in field numCampo for the code stored next to it in ArrayRazas. The table
    ''' has 15 entries, indexed 0 to 14.
    ''' </summary>
    Public Function ObtenerRaza(ByVal cadenaEntrada As String, ByVal numCampo As Int16)
        Dim ArrayRazas(15, 1) As String

        ArrayRazas(0, 0) = "Rasa"
        ArrayRazas(0, 1) = "021"

        ArrayRazas(1, 0) = "Ansota"
        ArrayRazas(1, 1) = "037"

        ArrayRazas(2, 0) = "Carter"
        ArrayRazas(2, 1) = "042"

        ArrayRazas(3, 0) = "Churra"
        ArrayRazas(3, 1) = "045"

        ArrayRazas(4, 0) = "Maella"
        ArrayRazas(4, 1) = "050"

        ArrayRazas(5, 0) = "Roya"
        ArrayRazas(5, 1) = "056"

        ArrayRazas(6, 0) = "C.Mest"
        ArrayRazas(6, 1) = "999"

        ArrayRazas(7, 0) = "Merina"
        ArrayRazas(7, 1) = "010"

        ArrayRazas(8, 0) = "Berric"
        ArrayRazas(8, 1) = "016"

        ArrayRazas(9, 0) = "Fleich"
        ArrayRazas(9, 1) = "17"

        ArrayRazas(10, 0) = "Ile de"
        ArrayRazas(10, 1) = "018"

        ArrayRazas(11, 0) = "Lansc"
        ArrayRazas(11, 1) = "019"

        ArrayRazas(12, 0) = "Ojineg"
        ArrayRazas(12, 1) = "013"

        ArrayRazas(13, 0) = "Charmo"
        ArrayRazas(13, 1) = "020"

        ArrayRazas(14, 0) = "ASSAFF"
        ArrayRazas(14, 1) = "063"
        Try


            Dim caracteres() As Char = New Char(cadenaEntrada.Length) {}    'Array de caracteres.
            Dim indiceCaracter As Int16 = 0                                   'Indice para recorrer los caracteres de la cadena de entrada.
            Dim indiceDelimitador As Int16 = -1
            Dim Inicio As Int16
            Dim Fin As Int16
            Dim cfinal As String = ""   'Cadena final devuelta.
            Dim i As Int16

            'Para leer tendré que localizar.

            caracteres = cadenaEntrada.ToCharArray

            While indiceCaracter < caracteres.Length And indiceDelimitador < numCampo - 1
                If caracteres(indiceCaracter) = ";" Then
                    indiceDelimitador = indiceDelimitador + 1
                End If
                indiceCaracter = indiceCaracter + 1
            End While
            Inicio = indiceCaracter

            While indiceCaracter < caracteres.Length And caracteres(indiceCaracter) <> ";"
                indiceCaracter = indiceCaracter + 1
            End While

            Fin = indiceCaracter

            Dim cadCambiado As String = ""
            cadCambiado = Mid(cadenaEntrada, Inicio + 1, Fin - Inicio)

            i = 0
            ' i moves forward until the upper-cased field equals an upper-cased table name. For
            ' the field "Churra" it stops at 3, and the Replace below writes "045".
            While cadCambiado.ToUpper <> ArrayRazas(i, 0).ToUpper And i < 15
                i = i + 1
            End While
            cadCambiado = Microsoft.VisualBasic.Replace(cadCambiado, ArrayRazas(i, 0), ArrayRazas(i, 1), 1, -1, CompareMethod.Binary)
            cfinal = Microsoft.VisualBasic.Left(cadenaEntrada, Inicio) & cadCambiado & Mid(cadenaEntrada, Fin + 1)

            Return cfinal

        Catch
            Throw New Exception("Se ha producido un error")
        End Try
    End Function
    ''' <summary>
    ''' Swaps the sex letter in field numCampo for its code: "M" becomes "01" and "H" becomes "02".
    ''' </summary>
    Public Function ObtenerSexo(ByVal cadenaEntrada As String, ByVal numCampo As Int16)
        Dim ArraySexos(14, 1) As String


        ArraySexos(0, 0) = "M"
        ArraySexos(0, 1) = "01"

        ArraySexos(1, 0) = "H"
        ArraySexos(1, 1) = "02"

        Try


            Dim caracteres() As Char = New Char(cadenaEntrada.Length) {}    'Array de caracteres.
            Dim indiceCaracter As Int16 = 0                                   'Indice para recorrer los caracteres de la cadena de entrada.
            Dim indiceDelimitador As Int16 = -1
            Dim Inicio As Int16
            Dim Fin As Int16
            Dim cfinal As String = ""   'Cadena final devuelta.
            Dim i As Int16

            'Para leer tendré que localizar.

            caracteres = cadenaEntrada.ToCharArray

            While indiceCaracter < caracteres.Length And indiceDelimitador < numCampo - 1
                If caracteres(indiceCaracter) = ";" Then
                    indiceDelimitador = indiceDelimitador + 1
                End If
                indiceCaracter = indiceCaracter + 1
            End While
            Inicio = indiceCaracter

            While indiceCaracter < caracteres.Length And caracteres(indiceCaracter) <> ";"
                indiceCaracter = indiceCaracter + 1
            End While

            Fin = indiceCaracter

            Dim cadCambiado As String = ""
            cadCambiado = Mid(cadenaEntrada, Inicio + 1, Fin - Inicio)
            i = 0

            ' The loop has no bound. An unknown value walks into rows 2 onward, which are Nothing,
            ' and ToUpper throws. A lowercase "m" matches here, and the Replace also ignores
            ' case, so it becomes the code.
            While cadCambiado.ToUpper <> ArraySexos(i, 0).ToUpper
                i = i + 1
            End While
            cadCambiado = Microsoft.VisualBasic.Replace(cadCambiado, ArraySexos(i, 0), ArraySexos(i, 1), 1, -1, CompareMethod.Text)
            cfinal = Microsoft.VisualBasic.Left(cadenaEntrada, Inicio) & cadCambiado & Mid(cadenaEntrada, Fin + 1)

            Return cfinal

        Catch
            Throw New Exception("Se ha producido un error")
        End Try
    End Function
    ''' <summary>
    ''' Swaps the identification type in field numCampo for its code: "Crotal" 01, "Bolo" 02,
    ''' "Inyec." 03 and "Cr.elect." 04. The field must equal one of these names apart from case.
    ''' </summary>
    Public Function ObtenerTipo(ByVal cadenaEntrada As String, ByVal numCampo As Int16)
        Dim ArrayTipos(4, 1) As String


        ArrayTipos(0, 0) = "Crotal"
        ArrayTipos(0, 1) = "01"

        ArrayTipos(1, 0) = "Bolo"
        ArrayTipos(1, 1) = "02"

        ArrayTipos(2, 0) = "Cr.elect."
        ArrayTipos(2, 1) = "04"

        '****añadido 
        ArrayTipos(3, 0) = "Inyec."
        ArrayTipos(3, 1) = "03"


        Try


            Dim caracteres() As Char = New Char(cadenaEntrada.Length) {}    'Array de caracteres.
            Dim indiceCaracter As Int16 = 0                                   'Indice para recorrer los caracteres de la cadena de entrada.
            Dim indiceDelimitador As Int16 = -1
            Dim Inicio As Int16
            Dim Fin As Int16
            Dim cfinal As String = ""   'Cadena final devuelta.
            Dim i As Int16

            'Para leer tendré que  localizar.

            caracteres = cadenaEntrada.ToCharArray

            While indiceCaracter < caracteres.Length And indiceDelimitador < numCampo - 1
                If caracteres(indiceCaracter) = ";" Then
                    indiceDelimitador = indiceDelimitador + 1
                End If
                indiceCaracter = indiceCaracter + 1
            End While
            Inicio = indiceCaracter

            While indiceCaracter < caracteres.Length And caracteres(indiceCaracter) <> ";"
                indiceCaracter = indiceCaracter + 1
            End While

            Fin = indiceCaracter

            Dim cadCambiado As String = ""
            cadCambiado = Mid(cadenaEntrada, Inicio + 1, Fin - Inicio)
            i = 0

            ' The loop has no bound, so only the four listed names are accepted and anything else
            ' throws. The match and the Replace both ignore case.
            While cadCambiado.ToUpper <> ArrayTipos(i, 0).ToUpper
                i = i + 1
            End While
            cadCambiado = Microsoft.VisualBasic.Replace(cadCambiado, ArrayTipos(i, 0), ArrayTipos(i, 1), 1, -1, CompareMethod.Text)
            cfinal = Microsoft.VisualBasic.Left(cadenaEntrada, Inicio) & cadCambiado & Mid(cadenaEntrada, Fin + 1)

            Return cfinal

        Catch
            Throw New Exception("Se ha producido un error")
        End Try
    End Function
    ''' <summary>
    ''' Removes the leading zero from a three-digit field in position numCampo. Fields of any other
    ''' length, or that do not start with "0", stay as they are.
    ''' </summary>
    Public Function FormatoUsuario(ByVal cadenaEntrada As String, ByVal numCampo As Int16)

        Try


            Dim caracteres() As Char = New Char(cadenaEntrada.Length) {}    'Array de caracteres.
            Dim indiceCaracter As Int16 = 0                                   'Indice para recorrer los caracteres de la cadena de entrada.
            Dim indiceDelimitador As Int16 = -1
            Dim Inicio As Int16
            Dim Fin As Int16
            Dim cfinal As String = ""   'Cadena final devuelta.

            'Para leer tendré que  localizar.

            caracteres = cadenaEntrada.ToCharArray


            While indiceCaracter < caracteres.Length And indiceDelimitador < numCampo - 1
                If caracteres(indiceCaracter) = ";" Then
                    indiceDelimitador = indiceDelimitador + 1
                End If
                indiceCaracter = indiceCaracter + 1
            End While
            Inicio = indiceCaracter

            While indiceCaracter < caracteres.Length And caracteres(indiceCaracter) <> ";"
                indiceCaracter = indiceCaracter + 1
            End While

            Fin = indiceCaracter

            Dim cadCambiado As String = ""
            cadCambiado = Mid(cadenaEntrada, Inicio + 1, Fin - Inicio)

            ' "045" becomes "45". "123" and "05" are left unchanged.
            If cadCambiado.Length = 3 And Microsoft.VisualBasic.Left(cadCambiado, 1) = "0" Then
                cadCambiado = Microsoft.VisualBasic.Right(cadCambiado, 2)
            End If

            cfinal = Microsoft.VisualBasic.Left(cadenaEntrada, Inicio) & cadCambiado & Mid(cadenaEntrada, Fin + 1)
            Return cfinal


        Catch
            Throw New Exception("Se ha producido un error")
        End Try
    End Function

    ''' <summary>
    ''' Builds the output name from "UN1_", the date as two-digit year, month and day, "_", the time
    ''' as 24-hour hours, minutes and seconds, and ".txt". Two calls within the same second give the
    ''' same name.
    ''' </summary>
    Public Function nombre_salida() As String
        Return "UN1_" & Format(Today, "yyMMdd") & "_" & Format(Now, "HHmmss") & ".txt"

    End Function
    ''' <summary>
    ''' Compares two files byte by byte. It returns "NA" when either file is missing, "SI" when the
    ''' contents match and "No" when they differ.
    ''' </summary>
    Public Function CompareFiles(filePathOne As String, filePathTwo As String) As String
        ' Both paths are checked before anything is opened, so a missing file never raises an
        ' exception here.
        If Not (File.Exists(filePathOne) And File.Exists(filePathTwo)) Then
            Return "NA"
        Else
            ' The same path counts as a match at once, without opening the file.
            If filePathOne = filePathTwo Then
                Return True
            Else
                Dim file1 As New FileStream(filePathOne, FileMode.Open)
                Dim file2 As FileStream = Nothing
                Try
                    ' If the second file cannot be opened, the first is closed before the
                    ' exception is rethrown, so no handle is left open.
                    file2 = New FileStream(filePathTwo, FileMode.Open)
                Catch
                    file1.Close()
                    Throw
                End Try
                Dim Buffer1 As Integer
                Dim Buffer2 As Integer
                ' Files of different lengths cannot match, so no byte is read.
                If file1.Length <> file2.Length Then
                    file1.Close()
                    file2.Close()
                    Return False
                Else
                    Dim identicalArray As Boolean = True
                    ' The lengths are equal, so both streams reach the end, shown by -1, on the
                    ' same pass. The loop ends either at the first byte that differs or at that
                    ' common end.
                    Do
                        Buffer1 = file1.ReadByte
                        Buffer2 = file2.ReadByte
                        If Buffer1 <> Buffer2 Then
                            identicalArray = False
                            Exit Do
                        End If
                    Loop Until Buffer1 = -1
                    file1.Close()
                    file2.Close()
                    If identicalArray = True Then
                        Return "SI"
                    Else
                        Return "No"
                    End If
                End If
            End If
        End If
    End Function

    ''' <summary>
    ''' Puts "ES" in front of field numCampo, so "123;x" with field 0 becomes "ES123;x".
    ''' </summary>
    Public Function FormatoExplotacion(ByVal cadenaEntrada As String, ByVal numCampo As Int16)

        Try


            Dim caracteres() As Char = New Char(cadenaEntrada.Length) {}    'Array de caracteres.
            Dim indiceCaracter As Int16 = 0                                   'Indice para recorrer los caracteres de la cadena de entrada.
            Dim indiceDelimitador As Int16 = -1
            Dim Inicio As Int16
            Dim Fin As Int16
            Dim cfinal As String = ""   'Cadena final devuelta.

            'Para leer tendré que  localizar.

            caracteres = cadenaEntrada.ToCharArray


            While indiceCaracter < caracteres.Length And indiceDelimitador < numCampo - 1
                If caracteres(indiceCaracter) = ";" Then
                    indiceDelimitador = indiceDelimitador + 1
                End If
                indiceCaracter = indiceCaracter + 1
            End While
            Inicio = indiceCaracter

            While indiceCaracter < caracteres.Length And caracteres(indiceCaracter) <> ";"
                indiceCaracter = indiceCaracter + 1
            End While

            Fin = indiceCaracter

            Dim cadCambiado As String = ""
            cadCambiado = "ES" & Mid(cadenaEntrada, Inicio + 1, Fin - Inicio)


            cfinal = Microsoft.VisualBasic.Left(cadenaEntrada, Inicio) & cadCambiado & Mid(cadenaEntrada, Fin + 1)
            Return cfinal


        Catch
            Throw New Exception("Se ha producido un error")
        End Try
    End Function

    ''' <summary>
    ''' Returns only the text of field numCampo. In the splitting routine this is the herd key read
    ''' from field 0.
    ''' </summary>
    Public Function LeoExplotacion(ByVal cadenaEntrada As String, ByVal numCampo As Int16)

        Try


            Dim caracteres() As Char = New Char(cadenaEntrada.Length) {}    'Array de caracteres.
            Dim indiceCaracter As Int16 = 0                                   'Indice para recorrer los caracteres de la cadena de entrada.
            Dim indiceDelimitador As Int16 = -1
            Dim Inicio As Int16
            Dim Fin As Int16
            Dim cfinal As String = ""   'Cadena final devuelta.

            'Para leer tendré que  localizar.

            caracteres = cadenaEntrada.ToCharArray


            While indiceCaracter < caracteres.Length And indiceDelimitador < numCampo - 1
                If caracteres(indiceCaracter) = ";" Then
                    indiceDelimitador = indiceDelimitador + 1
                End If
                indiceCaracter = indiceCaracter + 1
            End While
            Inicio = indiceCaracter

            While indiceCaracter < caracteres.Length And caracteres(indiceCaracter) <> ";"
                indiceCaracter = indiceCaracter + 1
            End While

            Fin = indiceCaracter

            Dim cadCambiado As String = ""
            cadCambiado = Mid(cadenaEntrada, Inicio + 1, Fin - Inicio)


            cfinal = Microsoft.VisualBasic.Left(cadenaEntrada, Inicio) & cadCambiado & Mid(cadenaEntrada, Fin + 1)
            ' The field alone is returned, without its delimiters and without the rest of the
            ' line.
            Return cadCambiado


        Catch
            Throw New Exception("Se ha producido un error")
        End Try
    End Function

End Module

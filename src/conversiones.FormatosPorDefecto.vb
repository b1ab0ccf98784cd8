' Reworks a semicolon-delimited text file named by origen according to a structure file, and
' routes the other conversions to helper classes. Separacion reads each structure line and has
' CorteHorizontal split the source into files, either by a column's values or by a matching value.
' CorteHorizontal passes each result to CorteVertical, which keeps only the listed columns and
' records the path in the shared FicherosSeparados list. Separacion then converts the newly listed
' files to a spreadsheet or to the r1 or r2 layout and opens every result. CorregirFechasCYL
' rewrites matching date fields in place and restarts the CYL process, while the regional methods
' show the helper's message and map failures to a tipoError code.
Imports System.IO

Partial Public Class conversiones
    Inherits System.Windows.Forms.Form


#Region "CYL"
    ''' <summary>
    ''' Rewrites origen through a temporary file named origen plus "_". Rows whose date column
    ''' equals _FechaIde and whose birth-year column equals the year of _FechaNac get NuevaFechaID
    ''' and the year of NuevaFechaNac instead, and other rows are copied unchanged.
    ''' </summary>
    Public Sub CorregirFechasCYL()

        Dim lector As New StreamReader(origen)
        Dim escritor As New StreamWriter(origen + "_")
        Dim conta As Integer = 0
        Dim linealeida As String
        Dim i As Integer = 0
        Dim ListaFinal As New ArrayList
        ListaFinal.Clear()
        Dim conta2 As Integer = 0

        NuevaFechaNac = dtpNac.Value
        ' _FechaNac is cut down to its four-digit year, so a value parsed as a day in 2010 becomes
        ' "2010" and is compared with the year column as text.
        _FechaNac = Format(DateTime.Parse(_FechaNac), "yyyy")
        Do While Not lector.EndOfStream

            ListaFinal.Clear()

            Try

                conta2 = 0
                linealeida = lector.ReadLine()
                Dim caracter() As Char
                caracter = linealeida.ToCharArray
                Dim largoLinea As Integer = linealeida.Length
                i = 0
                ' The loop runs one past the last character; that read fails and the inner catch
                ' ignores it. Only text followed by a semicolon becomes a field, so "a;b;c" yields
                ' "a" and "b".
                Do While i <= largoLinea
                    Try
                        If caracter(i) = ";" Then
                            ListaFinal.Add(linealeida.Substring(conta2, i - conta2))
                            conta2 = i + 1
                        End If
                    Catch ex As Exception

                    End Try
                    i += 1
                Loop

                Dim colFe As Integer
                Dim colNa As Integer
                ' Column positions are zero-based: for CyL the date is the seventh field and the
                ' birth year the fifth. Without "CyL" in tipoError both stay 0.
                If tipoError.Contains("CyL") Then
                    colFe = 6
                    colNa = 4
                End If

                ' A line with no semicolon gives no fields and is not written. Any line whose date
                ' fails to parse, or which lacks those columns, is dropped by the outer catch.
                If ListaFinal.Count > 0 Then
                    Dim linalin As String = ""
                    Dim z As Integer
                    If DateTime.Parse(ListaFinal(colFe).ToString) = DateTime.Parse(_FechaIde) And ListaFinal(colNa).ToString = _FechaNac Then
                        ' Rebuilt rows end every field with a semicolon, so text after the last
                        ' semicolon of the input row is not carried over.
                        For z = 0 To ListaFinal.Count - 1 Step 1
                            If z = colFe Then
                                linalin = linalin & NuevaFechaID.ToString("dd/MM/yyyy") & ";"
                            Else
                                If z = colNa Then
                                    linalin = linalin & NuevaFechaNac.ToString("yyyy") & ";"
                                Else
                                    linalin = linalin & ListaFinal(z).ToString & ";"
                                End If
                            End If
                        Next
                    Else
                        linalin = linealeida
                    End If
                    escritor.WriteLine(linalin)
                End If
            Catch ex As Exception

            End Try

        Loop
        ' Both streams must be closed before the original is deleted and the temporary file takes
        ' its name. Clearing tipoError and calling CYL then starts the process again on the
        ' corrected file.
        lector.Close()
        escritor.Close()
        Kill(origen)
        Rename(origen + "_", origen)
        escribe_mensaje("Se ha corregido el archivo. El proceso se va a reiniciar...", Color.Blue)
        tipoError = ""
        CYL()
    End Sub
#End Region

#Region "CENSO_MURCIA"

    ''' <summary>
    ''' Hands origen to convMurcia and shows the text it returns as the result.
    ''' </summary>
    Public Sub CensoMurcia()
        Dim Info As String
        Dim Murcia As New convMurcia(Me)
        Info = Murcia.generaFichero(origen)
        escribe_mensaje(Info, Color.Blue)
    End Sub

#End Region

#Region "FORMATOS POR DEFECTO"

    ''' <summary>
    ''' Each structure line is split on ';' and ':' into fields: 0 names the outputs, 1 lists
    ''' columns, 2 and 4 choose the horizontal cut, 5 is the value to match and 3 is the output
    ''' kind. HoraInicio marks the start of the run so CorteHorizontal can tell files made now from
    ''' older ones.
    ''' </summary>
    Public Sub Separacion(ByVal ficheroEstructura As String)
        HoraInicio = Now

        Dim lector As New StreamReader(ficheroEstructura)
        Dim fichero As String = AppDomain.CurrentDomain.BaseDirectory & "settings.ini"
        Dim Destino As String = INIRead(fichero, "General", "destino", "Unknown")
        cantFicheros = 0

        FicherosSeparados.Clear()
        Dim i As Integer
        Dim conta As Integer = 0
        Dim lineaCol As String = ""
        columnas.Clear()
        FicherosSeparados.Clear()

        Try
            Do While lector.EndOfStream = False
                Dim lineaDeEstructura As String = lector.ReadLine
                ' Lines starting with // are comments in the structure file.
                If lineaDeEstructura.StartsWith("//") Then Continue Do

                'Aquí cortamos verticalmente y horizontalmente
                CorteHorizontal(lineaDeEstructura, origen)
                Dim ListadoDeCampos As ArrayList = New ArrayList
                Dim caracter() As Char = Nothing
                caracter = lineaDeEstructura.ToCharArray
                Dim i4 As Int16 = 0
                ' A field is collected only when a ';' or ':' follows it. For "A:2,5;;txt;;;" the
                ' fields are "A", "2,5", "", "txt", "" and "", so no horizontal cut is made and
                ' columns 2 and 5 are kept.
                For i = 0 To lineaDeEstructura.Length - 1 Step 1
                    If caracter(i) = ";" Or caracter(i) = ":" Then
                        ListadoDeCampos.Add(lineaDeEstructura.Substring(i4, i - i4))
                        i4 = i + 1
                    End If
                Next

                ' conta is not reset between structure lines, so each conversion below treats only
                ' the files appended to FicherosSeparados by the current line. A kind other than
                ' xls, r1 or r2 leaves the text files as they are.
                If ListadoDeCampos(3).ToString = "xls" Then
                    Do While conta < FicherosSeparados.Count
                        Dim S2 As String = FicherosSeparados.Item(conta)
                        ' A failed export keeps the text file and stops the run with its message.
                        If Not ExportarXLS(S2) Then Throw New Exception(m.GetString("ExcelNoCompletada"))
                        Try
                            ' The text file is removed once the spreadsheet exists. A failed
                            ' delete is ignored, and the list still switches to the .xls name.
                            Kill(S2)
                        Catch ex As Exception

                        End Try

                        FicherosSeparados.Item(conta) = S2.Replace(".txt", ".xls")
                        conta += 1
                    Loop
                ElseIf ListadoDeCampos(3).ToString.ToLower = "r1" Then
                    Do While conta < FicherosSeparados.Count
                        Dim archivo As String = FicherosSeparados.Item(conta)
                        ' ExpR1 writes a separate _r1.txt file and leaves its source text file in
                        ' place; the list then names the new file.
                        ExpR1(archivo)
                        FicherosSeparados.Item(conta) = archivo.Replace(".txt", "_r1.txt")
                        conta += 1
                    Loop
                ElseIf ListadoDeCampos(3).ToString.ToLower = "r2" Then
                    Do While conta < FicherosSeparados.Count
                        Dim archivo As String = FicherosSeparados.Item(conta)
                        ExpR2(archivo)
                        FicherosSeparados.Item(conta) = archivo.Replace(".txt", "_r2.txt")
                        conta += 1
                    Loop

                End If
                Try
                    ' primeraRuta is removed after each structure line unless it is one of the
                    ' outputs. A failure to delete it is ignored.
                    If FicherosSeparados.Contains(primeraRuta) = False Then Kill(primeraRuta)
                Catch ex As Exception

                End Try
            Loop
            ' Each output is opened with the program associated with its extension.
            For i = 0 To FicherosSeparados.Count - 1 Step 1
                Process.Start(FicherosSeparados.Item(i).ToString)
            Next
            escribe_mensaje("El proceso ha finalizado con éxito. Se han creado " & FicherosSeparados.Count & " ficheros.", Color.Blue)
        Catch ex As Exception
            ' Messages beginning "Se produjo" come from the column check in CorteVertical and are
            ' shown as they are, as is a failed spreadsheet export. Every other failure is reported
            ' as an incompatible format, including a structure line with too few fields or an
            ' invalid chip in ExpR1 or ExpR2.
            If ex.Message.StartsWith("Se produjo") Or ex.Message = m.GetString("ExcelNoCompletada") Then
                escribe_mensaje(ex.Message, Color.Red)
            Else
                escribe_mensaje("El formato elegido no es compatible", Color.Red)
            End If

        End Try
        lector.Close()
        lector = Nothing

    End Sub

    ''' <summary>
    ''' Field 1 of the structure line holds comma-separated, one-based column numbers parsed with
    ''' Val, so "3,1" gives 3 and 1, and a blank entry gives 0.
    ''' </summary>
    Public Sub CorteVertical(ByVal formato As String, ByVal ruta As String)
        columnas.Clear()
        Dim formatoseperado As New ArrayList
        Dim caracter() As Char = formato.ToCharArray
        Dim comp As Integer = 0

        For i = 0 To formato.Length - 1 Step 1
            If caracter(i) = ";" Or caracter(i) = ":" Then
                formatoseperado.Add(formato.Substring(comp, i - comp))
                comp = i + 1
            End If
        Next

        caracter = Nothing
        caracter = formatoseperado(1).ToString.ToCharArray

        comp = 0

        For i = 0 To formatoseperado(1).ToString.Length - 1 Step 1
            If caracter(i) = "," Then

                columnas.Add(Val(formatoseperado(1).ToString.Substring(comp, i - comp)))
                comp = i + 1
            End If
        Next
        Try
            columnas.Add(Val(formatoseperado(1).ToString.Substring(comp)))
        Catch ex As Exception
            Exit Sub
        End Try


        ' A single column of 0, as from an empty list, means no column cut: the file is listed
        ' unchanged and cantFicheros is not increased.
        If columnas.Count = 1 And Val(columnas.Item(0).ToString) = 0 Then
            FicherosSeparados.Add(ruta)
        Else
            'AQUI HACEMOS EL CORTE
            Dim lector As New StreamReader(ruta)
            Dim arrayDatos As New ArrayList
            Dim fichero As String = AppDomain.CurrentDomain.BaseDirectory & "settings.ini"
            Dim Destino As String = INIRead(fichero, "General", "destino", "Unknown")
            Dim escritor As New StreamWriter(ruta & ".tmp")

            Do While Not lector.EndOfStream
                comp = 0
                Dim Fila As String = lector.ReadLine
                caracter = Nothing
                caracter = Fila.ToCharArray
                arrayDatos.Clear()
                Try
                    ' Only values followed by ';' are collected, so a row "a;b;c" has two values.
                    For i = 0 To Fila.Length - 1 Step 1
                        If caracter(i) = ";" Then
                            arrayDatos.Add(Fila.Substring(comp, i - comp))
                            comp = i + 1
                        End If
                    Next
                Catch ex As Exception

                End Try

                Dim filaEsc As String = ""
                Try

                    ' Columns are written in the listed order, each followed by ';'. With columns
                    ' 3,1 the row "a;b;c;" becomes "c;a;". A number above the row's field count,
                    ' or a 0 in a longer list, fails the index and ends the run with the message
                    ' Separacion shows as it is.
                    For i = 0 To columnas.Count - 1 Step 1
                        filaEsc = filaEsc & arrayDatos(Val(columnas(i).ToString) - 1) & ";"
                    Next
                Catch ex As Exception
                    lector.Close()
                    escritor.Close()
                    Throw New Exception("Se produjo un error en la exportación. El número de columnas seleccionadas es mayor al existente")
                End Try


                escritor.WriteLine(filaEsc)
            Loop
            FicherosSeparados.Add(ruta)
            cantFicheros += 1
            lector.Close()
            lector = Nothing
            escritor.Close()

            ' The cut rows replace the file cut (a split file or the source's copy) under the
            ' same path, which stays in FicherosSeparados.
            File.Delete(ruta)
            Rename(ruta & ".tmp", ruta)
        End If
    End Sub
    ''' <summary>
    ''' Produces the files that go on to the column cut. When field 2 or field 4 of the structure
    ''' line is set, rows of RutaOrigen are appended to files named after origen; otherwise one copy
    ''' of RutaOrigen is made. cantFicheros counts each new file.
    ''' </summary>
    Public Sub CorteHorizontal(ByVal formato As String, ByVal RutaOrigen As String)
        Dim formatoseperado As New ArrayList
        Dim caracter() As Char = formato.ToCharArray
        Dim Files As New ArrayList

        Dim comp As Integer = 0

        For i = 0 To formato.Length - 1 Step 1
            If caracter(i) = ";" Or caracter(i) = ":" Then
                formatoseperado.Add(formato.Substring(comp, i - comp))
                comp = i + 1
            End If
        Next

        caracter = Nothing

        If formatoseperado(2).ToString <> "" Or formatoseperado(4).ToString <> "" Then
            'AQUI HACEMOS EL CORTE 
            Dim arrayDatos As New ArrayList

            caracter = formatoseperado(1).ToString.ToCharArray

            'Cortes
            Dim posFecha As Integer = Val(formatoseperado(4).ToString)
            Dim Fecha As String = formatoseperado(5).ToString
            comp = 0

            Dim valoresFechasExistentes As New ArrayList
            Dim lector As New StreamReader(RutaOrigen)
            Dim lineaLe As String
            Dim fichero As String = AppDomain.CurrentDomain.BaseDirectory & "settings.ini"
            Dim Destino As String = INIRead(fichero, "General", "destino", "Unknown")

            Do While Not lector.EndOfStream
                comp = 0
                lineaLe = lector.ReadLine
                caracter = Nothing
                caracter = lineaLe.ToCharArray
                arrayDatos.Clear()
                For i = 0 To lineaLe.Length - 1 Step 1
                    If caracter(i) = ";" Then
                        arrayDatos.Add(lineaLe.Substring(comp, i - comp))
                        comp = i + 1
                    End If
                Next

                If posFecha > 0 Then
                    'Está configurado para separar por valores
                    If arrayDatos.Item(posFecha - 1).ToString.ToUpper.Trim = Fecha.ToUpper.Trim Then
                        Dim valorFecha As String = arrayDatos.Item(posFecha - 1).ToString
                        Dim valorFechaNoche As String = Replace(valorFecha, "/", "_")
                        Dim valorFechaNoche2 As String = Replace(valorFechaNoche, ":", "")
                        ' The name is origen without its extension, then "_", field 0, the value
                        ' with '/' turned into '_' and ':' removed, and origen's extension. For
                        ' example, origen "datos.txt", field 0 "Lote" and value "N/2:1" give
                        ' "datos_LoteN_21.txt".
                        Dim nombreAL As String = formatoseperado(0).ToString & valorFechaNoche2
                        Dim file As String
                        file = IO.Path.ChangeExtension(origen, Nothing) & "_" & nombreAL & IO.Path.GetExtension(origen)
                        If System.IO.File.Exists(file) Then
                            Dim i2 As Integer = 1
                            Dim file2 As String = file
                            ' A file with that name created before HoraInicio belongs to an
                            ' earlier run. Numbered names "(1)", "(2)" and so on are tried until
                            ' one is missing or was created in this run, and that file is appended
                            ' to.
                            Do While New FileInfo(file).CreationTime < HoraInicio And System.IO.File.Exists(file)

                                file = IO.Path.ChangeExtension(file2, Nothing) & "(" & i2 & ")" & IO.Path.GetExtension(file2)
                                i2 += 1
                            Loop
                        End If

                        ' Each row is appended by opening and closing the file, so rows with the
                        ' same value accumulate in it across the loop.
                        Dim escritor As New StreamWriter(file, True)
                        Dim TextoEscritura As String = ""

                        escritor.WriteLine(lineaLe)
                        escritor.Close()
                        If Files.Contains(file) = False Then
                            If Files.Contains(RutaOrigen) Then
                                Files.Item(Files.IndexOf(RutaOrigen)) = file
                            Else
                                Files.Add(file)
                                ' The new file's creation time is set to the current time, which
                                ' the name check above compares with HoraInicio for later rows.
                                System.IO.File.SetCreationTime(file, Now)
                            End If
                            cantFicheros += 1
                        End If
                    End If
                Else

                    ' Without a filter position, field 2 gives the one-based column whose value
                    ' names the file, so each distinct value gets its own file. Here an underscore
                    ' also separates field 0 from the value, as in "datos_Lote_N_21.txt".
                    Dim valorUnico As String = arrayDatos.Item(Val(formatoseperado(2).ToString) - 1)
                    Dim valorUnicoModificado As String = Replace(Replace(valorUnico, "/", "_"), ":", "")
                    Dim file As String
                    file = IO.Path.ChangeExtension(origen, Nothing) & "_" & formatoseperado(0).ToString & "_" & valorUnicoModificado & IO.Path.GetExtension(origen)
                    If System.IO.File.Exists(file) Then
                        Dim i2 As Integer = 1
                        Dim file2 As String = file
                        Do While New FileInfo(file).CreationTime < HoraInicio And System.IO.File.Exists(file)
                            file = IO.Path.ChangeExtension(file2, Nothing) & "(" & i2 & ")" & IO.Path.GetExtension(file2)
                            i2 += 1
                        Loop
                    End If

                    Dim escritor As New StreamWriter(file, True)
                    Dim TextoEscritura As String = ""

                    escritor.WriteLine(lineaLe)
                    escritor.Close()
                    If Files.Contains(file) = False Then
                        If Files.Contains(RutaOrigen) Then
                            Files.Item(Files.IndexOf(RutaOrigen)) = file
                        Else
                            Files.Add(file)
                            System.IO.File.SetCreationTime(file, Now)
                        End If
                        cantFicheros += +1
                    End If


                End If
            Loop

            lector.Close()
        Else
            ' With no horizontal cut the whole source is copied to a name with "_" and field 0
            ' inserted before ".txt", such as "datos_A.txt", and an existing copy is overwritten.
            Files.Add(RutaOrigen.Replace(".txt", "_" & formatoseperado(0).ToString & ".txt"))
            File.Copy(RutaOrigen, Files(0), True)
        End If

        ' Every file produced, or a copy of the source, goes through the column cut.
        For i = 0 To Files.Count - 1 Step 1
            CorteVertical(formato, Files.Item(i).ToString)
        Next

    End Sub

    ''' <summary>
    ''' Opens Excel through COM with late binding and writes each line of RutaOrigen into one row of
    ''' a new workbook, saved next to the text file with a .xls extension. On any exception it
    ''' writes the message to XLSerror.tmp in the application folder and returns False.
    ''' </summary>
    Private Function ExportarXLS(ByVal RutaOrigen As String) As Boolean
        Dim Linea As Integer = 0
        Dim conta As Integer = 0
        Try
            Dim lector As New StreamReader(RutaOrigen)
            Dim objexcel As Object
            objexcel = CreateObject("Excel.Application")

            Dim Culture As Globalization.CultureInfo
            Culture = System.Threading.Thread.CurrentThread.CurrentCulture
            ' The thread culture is en-US while cells are filled, so the date test below uses
            ' en-US formats. The saved culture is put back before the workbook is saved.
            System.Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("en-US")

            Dim libro As Object = objexcel.Workbooks.Add()
            Dim hoja As Object = libro.Worksheets(1)
            Dim fila As Integer = 1
            label1.ForeColor = Drawing.Color.Blue
            Do While Not lector.EndOfStream
                Linea += 1
                ' Every tenth line the UI processes pending messages and the label shows the line
                ' count.
                If Linea Mod 10 = 0 Then
                    Application.DoEvents()
                    label1.Text = m.GetString("ProcesandoLinea") & Linea
                End If
                Dim textoLinea As String = lector.ReadLine

                Dim caracter() As Char = textoLinea.ToCharArray
                Dim cont As Integer = 0
                Dim CantColum As Integer = 0
                ' The count of ';' sizes the array with one slot more than the separators, so the
                ' text after the last ';' has a slot too.
                Do While (cont < caracter.Length)
                    If caracter(cont) = ";" Then
                        CantColum += 1
                    End If
                    cont += 1
                Loop
                Dim Array(CantColum) As String
                CantColum = 0
                cont = 0


                Do While (cont < caracter.Length)
                    If caracter(cont) = ";" Then
                        CantColum += 1
                    Else
                        Array(CantColum) = Array(CantColum) & caracter(cont)
                    End If
                    cont += 1
                Loop
                cont = 0

                ' Only slots closed by a ';' are written, so the text after the last separator
                ' never reaches the sheet. An empty field leaves its cell blank.
                Do While cont < CantColum
                    Dim dato As Date
                    Dim longitud As Boolean

                    If Array(cont) Is Nothing Then
                    Else
                        longitud = Array(cont).Length = 23

                        ' Values of exactly 23 characters, or values that parse as a date, get a
                        ' leading apostrophe so Excel stores them as text. Other values are
                        ' written raw, formatted "#.##" when they contain a comma and "#"
                        ' otherwise.
                        If longitud = True Or Date.TryParse(Array(cont), dato) Then
                            hoja.Cells(fila, cont + 1) = "'" & Array(cont)

                        Else

                            hoja.Cells(fila, cont + 1) = Array(cont)
                            If Array(cont).Contains(",") Then
                                hoja.Cells(fila, cont + 1).numberformat = "#.##"
                            Else
                                hoja.Cells(fila, cont + 1).numberformat = "#"

                            End If
                        End If
                    End If
                    cont += 1
                Loop
                fila += 1
                conta = 1
            Loop

            System.Threading.Thread.CurrentThread.CurrentCulture = Culture

            libro.SaveAs(RutaOrigen.Replace(".txt", ".xls"), 56)

            hoja = Nothing
            libro.Close()
            libro = Nothing
            objexcel.Quit()
            objexcel = Nothing
            lector.Close()
            Return True
        Catch ex As Exception

            Dim escritura As New StreamWriter(My.Application.Info.DirectoryPath & "\XLSerror.tmp")
            escritura.WriteLine(ex.Message)
            escritura.Close()
            escribe_mensaje(m.GetString("ExcelNoCompletada"), Color.Red)
            Return False
        End Try

    End Function
    ''' <summary>
    ''' Every line must start with "1". That character becomes "A", a '|' is put in front and each
    ''' ';' becomes '|', so "1234;X;" becomes "|A234|X|". Output goes to the same path with
    ''' "_r1.txt" in place of ".txt".
    ''' </summary>
    Public Sub ExpR1(ByVal Ruta As String)
        Dim lector As New StreamReader(Ruta)
        Dim esc As New StreamWriter(Ruta.Replace(".txt", "_r1.txt"))
        Dim ContL As Integer = 0
        Do While Not lector.EndOfStream
            ContL = ContL + 1
            Dim lin As String = lector.ReadLine
            ' ContL gives the one-based number of the offending line in the message. An empty line
            ' fails Substring instead of reaching this check.
            If lin.Substring(0, 1) <> "1" Then
                lector.Close()
                esc.Close()
                File.Delete(Ruta & ".tmp")
                Throw New Exception("Hay un chip que no es válido para indicación animal. (Línea " & ContL & ")")
            End If
            ' Replace with start 1 and count 1 changes only the first "1", which the check above
            ' places at position 0.
            lin = Replace(lin, "1", "A", 1, 1)
            lin = "|" & lin
            lin = lin.Replace(";", "|")
            esc.WriteLine(lin)

        Loop
        lector.Close()
        esc.Close()

    End Sub
    ''' <summary>
    ''' Applies the same check and replacements as ExpR1, but wraps each line as "[|" … "]", so
    ''' "1234;X;" becomes "[|A234|X|]". The result is written under the "_r2.txt" name.
    ''' </summary>
    Public Sub ExpR2(ByVal Ruta As String)
        Dim lector As New StreamReader(Ruta)
        Dim esc As New StreamWriter(Ruta.Replace(".txt", "_r2.txt"))
        Dim ContL As Integer = 0
        Do While Not lector.EndOfStream
            ContL = ContL + 1
            Dim lin As String = lector.ReadLine
            If lin.Substring(0, 1) <> "1" Then
                lector.Close()
                esc.Close()
                File.Delete(Ruta & ".tmp")
                Throw New Exception("Hay un chip que no es válido para indicación animal. (Línea " & ContL & ")")
            End If
            lin = Replace(lin, "1", "A", 1, 1)
            lin = "[|" & lin & "]"
            lin = lin.Replace(";", "|")
            esc.WriteLine(lin)

        Loop
        lector.Close()
        esc.Close()
    End Sub
#End Region
#Region "CONVERSIONES COMUNIDAD"

    ''' <summary>
    ''' Passes origen to convAragon for the spreadsheet form and shows the returned text.
    ''' </summary>
    Public Sub ConversionAragonXls()
        Dim Aragon As New convAragon(Me)
        escribe_mensaje(Aragon.CrearFicheroAragonXls(origen), Color.Blue)
    End Sub

    ''' <summary>
    ''' A result starting with "El proceso" counts as success. Otherwise tipoError is set from the
    ''' first keyword found, in the order explotación, raza, especie, sexo, fecha, tubo, usuario, so
    ''' a message naming both raza and especie gets "Raza_Argn2". With no keyword, tipoError keeps
    ''' its earlier value, and genera_controles_andalucia(False) is called in either case.
    ''' </summary>
    Public Sub ConversionAragon()
        Dim Aragon As New convAragon(Me)
        Dim Informacion As String = Aragon.CrearFicheroAragon(origen, False)
        If Informacion.StartsWith("El proceso") Then
            escribe_mensaje(Informacion, Color.Blue)
        Else
            escribe_mensaje(Informacion, Color.Red)
            If Informacion.Contains("explotación") Then
                tipoError = "Explo_Argn"
            ElseIf Informacion.Contains("raza") Then
                tipoError = "Raza_Argn2"
            ElseIf Informacion.Contains("especie") Then
                tipoError = "Raza_Esp2"
            ElseIf Informacion.Contains("sexo") Then
                tipoError = "Sexo_Argn"
            ElseIf Informacion.Contains("fecha") Then
                tipoError = "Fechas_Argn"
            ElseIf Informacion.Contains("tubo") Then
                tipoError = "Tubo_Argn"
            ElseIf Informacion.Contains("usuario") Then
                tipoError = "Usr_Argn"
            End If
            genera_controles_andalucia(False)
        End If
    End Sub

    ''' <summary>
    ''' Works like ConversionAragon, but reads the path given by RutaDelLog(origen), passes
    ''' SoloNUevos through and uses the codes ending in 3.
    ''' </summary>
    Public Sub ConversionAragonLOG(Optional ByVal SoloNUevos As Boolean = False)
        Dim Aragon As New convAragon(Me)
        Dim Informacion As String = Aragon.CrearFicheroAragon(RutaDelLog(origen), SoloNUevos)
        If Informacion.StartsWith("El proceso") Then
            escribe_mensaje(Informacion, Color.Blue)
        Else
            escribe_mensaje(Informacion, Color.Red)
            If Informacion.Contains("explotación") Then
                tipoError = "Explo_Argn3"
            ElseIf Informacion.Contains("raza") Then
                tipoError = "Raza_Argn3"
            ElseIf Informacion.Contains("especie") Then
                tipoError = "Raza_Esp3"
            ElseIf Informacion.Contains("sexo") Then
                tipoError = "Sexo_Argn3"
            ElseIf Informacion.Contains("fecha") Then
                tipoError = "Fechas_Argn3"
            ElseIf Informacion.Contains("tubo") Then
                tipoError = "Tubo_Argn3"
            ElseIf Informacion.Contains("usuario") Then
                tipoError = "Usr_Argn3"
            End If
            genera_controles_andalucia(False)

        End If
    End Sub

#End Region

End Class

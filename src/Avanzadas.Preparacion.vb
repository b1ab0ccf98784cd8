' Turns the main input file and a secondary "LOG" file, each either a text file or a spreadsheet,
' into semicolon-separated temporary files under the application's Temp folder. The browse buttons
' load a file, show the panel for its type and redraw the preview. The radio buttons and option
' buttons then redraw the preview again. PrepararFichero and PrepararFicheroLOG read the
' comma-separated column numbers typed by the user and either keep those columns in their places
' or output only them, in the order typed. The field counts camposEnFichero and
' camposEnFicheroLog, the esClm flag and the radio states must be set before preparing, because
' both functions read them. Spreadsheets are first reshaped through the spreadsheet application's
' automation objects (xls_txt_completo, PrepararMeldedor) and then go through the same text
' processing.
Imports System.IO
Imports System.Text
Imports System.Text.RegularExpressions
Partial Public Class Avanzadas
    Inherits System.Windows.Forms.Form

#Region "FUNCIONES"

    ''' <summary>
    ''' Each line of "programas\global in.txt" is read as "result:key". The part before the first
    ''' colon is returned for the first line whose second part equals valor. If no line matches,
    ''' Nothing is returned. A line without a colon raises an index exception.
    ''' </summary>
    Friend Shared Function ConvierteColorMeldedor(ByVal valor As String) As String
        Dim textos() As String = System.IO.File.ReadAllLines(My.Application.Info.DirectoryPath & "\programas\global in.txt")
        For i As Integer = 0 To textos.Length - 1
            Dim valores() As String = textos(i).Split(":")

            If valores(1) = valor Then Return valores(0)
        Next
        Return Nothing

    End Function

    ''' <summary>
    ''' Opens the workbook through late-bound COM and reshapes its first sheet. It saves the sheet
    ''' to Temp\&lt;name&gt;.txt.tmp, then copies that file line by line to Temp\&lt;name&gt;.tmp
    ''' with the ES prefixes removed, and returns the second path. For example, C:\in\lote.xls gives
    ''' Temp\lote.tmp. On an adaptation error it returns Nothing.
    ''' </summary>
    Private Function xls_txt_completo(ByVal RutaDeFichero As String, ByVal filaInicio As Integer) As String
        Dim objExcel As Object
        Dim objWorkbook As Object
        Dim objWorksheet As Object
        'Creamos la referencia a la aplicación de Excel
        objExcel = CreateObject("Excel.Application")

        'Buscamos el libro con el que vamos a trabajar
        'El libro lo identificamos por su ruta completa

        objWorkbook = objExcel.Workbooks.Open(RutaDeFichero)

        'Asignamos la hoja con la que trabajaremos
        objWorksheet = objWorkbook.Worksheets(1)

        Dim regex As New reg_ex
        ' Deletes the rows above filaInicio so that the data starts on row 1. For example,
        ' filaInicio = 4 deletes rows "1:3". Values of 1 or less leave the sheet as it is.
        If filaInicio > 1 Then
            objWorksheet.Rows("1:" & filaInicio - 1).Delete

        End If
        Dim codigoA As String = objWorksheet.Cells(1, "A").Value
        ' The codes are rewritten only when cell A1 matches an A followed by 22 digits.
        If regex.MatchRegex(codigoA, "A[0-9]{22}") Then
            Dim fila As Integer = 1
            Try
                ' Walks down column A until the first empty cell. Replace changes every "A" in the
                ' value, so "A0123..." becomes "'10123...". The leading apostrophe is the
                ' spreadsheet's text prefix, which keeps the long digit string as text.
                While objWorksheet.Cells(fila, "a").Value IsNot Nothing
                    objWorksheet.Cells(fila, "a") = objWorksheet.Cells(fila, "a").value.tostring.Replace("A", "'1")

                    fila += 1
                End While
            Catch ex As Exception
                ' On any failure the workbook is closed without saving and the application is
                ' quit, so no spreadsheet process is left running.
                MsgBox(m.GetString("E_adaptacion"), MsgBoxStyle.Critical, "ERROR")
                objWorkbook.close(False)
                objExcel.Quit
                Return Nothing
            End Try
        End If

        'Guardramos el libro y cerramos la aplicación de Excel
        Dim nuevaRuta As String
        If RutaDeFichero.ToUpper.EndsWith(".XLS") Then
            nuevaRuta = ".xls"
        Else : nuevaRuta = ".xlsx"
        End If
        Dim tmpRuta As String = RutaDeFichero.Substring(0, RutaDeFichero.LastIndexOf(".")) & ".txt" & ".tmp"

        Dim rutaTmp As String = AppDomain.CurrentDomain.BaseDirectory & "Temp\"
        ' If the Temp folder beside the executable cannot be created, the system temporary folder
        ' is used instead.
        If Directory.Exists(rutaTmp) = False Then

            Try
                Directory.CreateDirectory(rutaTmp)
            Catch ex As Exception
                rutaTmp = Path.GetTempPath()
            End Try
        End If

        tmpRuta = rutaTmp & tmpRuta.Substring(tmpRuta.LastIndexOfAny("\/") + 1)
        ' Format code 24 is passed to SaveAs as it stands. The loop below reads the saved file as
        ' lines of fields separated by ";".
        objWorksheet.SaveAs(tmpRuta, 24)


        objWorkbook.close(False)
        objExcel.Quit

        Dim sr As New StreamReader(tmpRuta)
        ' Removing ".txt" turns Temp\lote.txt.tmp into Temp\lote.tmp. Replace acts on the whole
        ' path, so any other ".txt" in it is removed as well.
        tmpRuta = tmpRuta.Replace(".txt", "")
        Dim sw As New StreamWriter(tmpRuta)

        While Not sr.EndOfStream
            Dim arrayCampos() As String = sr.ReadLine().Split(";")
            Dim linea As String = ""
            For i As Integer = 0 To arrayCampos.Length - 1
                Dim reComprobar As New reg_ex
                ' Fields for which reg_ex.MatchRegex reports a match for ES followed by 12 digits
                ' lose their first two characters. For example, "es012345678901" becomes
                ' "012345678901". Every field gets a trailing ";", including the last one.
                If reComprobar.MatchRegex(arrayCampos(i).ToUpper, "ES\d{12}") Then arrayCampos(i) = arrayCampos(i).Substring(2)

                linea &= arrayCampos(i) & ";"

            Next
            sw.WriteLine(linea)

        End While
        sr.Close()
        sw.Close()
        Return tmpRuta
    End Function
#End Region

#Region "EVENTOS"
    Private Sub cmdCancelar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancelar.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub txtCampos_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtCampos.KeyPress
        ' Accepts only digits, commas and backspace. Other control characters, such as clipboard
        ' shortcuts, are not marked handled and still reach the box.
        If Char.IsDigit(e.KeyChar) = False And e.KeyChar <> "," And e.KeyChar <> vbBack Then
            If Not Char.IsControl(e.KeyChar) Then e.Handled = True
            Exit Sub
        Else
            Try
                ' A comma typed right after a comma is replaced with the null character, so "3,,"
                ' cannot be typed. Only the last character of the text is checked, not the caret
                ' position. On an empty box Substring throws, the empty Catch swallows the
                ' exception, and the comma is let through.
                If e.KeyChar = "," Then
                    If txtCampos.Text.Substring(txtCampos.Text.Length - 1) = "," Then
                        e.KeyChar = Nothing
                    End If
                End If
            Catch ex As Exception

            End Try
        End If
    End Sub


    Private Sub TxtCamposLog_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtCamposLOG.KeyPress
        ' Same filter as txtCampos_KeyPress, applied to the LOG column box.
        If Char.IsDigit(e.KeyChar) = False And e.KeyChar <> "," And e.KeyChar <> vbBack Then
            If Not Char.IsControl(e.KeyChar) Then e.Handled = True
            Exit Sub
        Else
            Try
                If e.KeyChar = "," Then
                    If txtCamposLOG.Text.Substring(txtCamposLOG.Text.Length - 1) = "," Then
                        e.KeyChar = Nothing
                    End If
                End If
            Catch ex As Exception

            End Try

        End If
    End Sub


#End Region
    ''' <summary>
    ''' Source of the localized messages used for dialogs and for the exceptions thrown by the
    ''' preparation functions.
    ''' </summary>
    Private m As New MultiLenguaje(idioma)

    Private PrimeraLineaExcel As New ArrayList
    ''' <summary>
    ''' When True, PrepararFichero runs the main file through CLM.InversoCLM before reading it.
    ''' </summary>
    Private esClm As Boolean = False
    Private esClmLOG As Boolean = False
    Private primeraLineaExcelLog As New ArrayList

    Private columnasMarcadas As String = ""

    Public Sub New()


        ' Llamada necesaria al diseñador.
        InitializeComponent()

        ' Agregue cualquier inicialización después de la llamada a InitializeComponent().

    End Sub
    ''' <summary>
    ''' Redraws the preview after every key, so the preview follows the column list as it is typed.
    ''' </summary>
    Private Sub txtCampos_KeyUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtCampos.KeyUp
        Previsualizacion()
    End Sub

    Private Sub txtCamposLog_KeyUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtCamposLOG.KeyUp
        PrevisualizacionLOG()
    End Sub

    Private Function PrepararFichero(Optional ByVal rutaArgumento As String = "") As String
        Dim newRuta As String
        If rutaArgumento = "" Then
            If esClm Then
                Dim Miclm As New CLM
                newRuta = Miclm.InversoCLM(txtRutaPrincipal.Text)
            Else
                newRuta = txtRutaPrincipal.Text

            End If
        Else
            newRuta = rutaArgumento

        End If


        Dim rutaTmp As String = AppDomain.CurrentDomain.BaseDirectory & "\Temp\"
        If Directory.Exists(rutaTmp) = False Then

            Try
                Directory.CreateDirectory(rutaTmp)
            Catch ex As Exception
                rutaTmp = Path.GetTempPath()
            End Try

        End If
        Dim ArchivoOriginal As String = newRuta
        Dim ArchivoTemporal As String = rutaTmp & ArchivoOriginal.Substring(ArchivoOriginal.LastIndexOfAny("\/") + 1) & ".tmp"

        'Chequeamos la columnas escogidas en la principal.
        'comprobamos si hay algún campo vacío
        Dim valores() As String = txtCampos.Text.Split(",")
        Dim MenosCampos As Integer
        ' A trailing comma leaves an empty last element, which is excluded from every loop. For
        ' example, "1,3," splits into 3 elements, MenosCampos is 2 and the loops run 0 to 1. For
        ' "1,3" MenosCampos is 1 and the loops also run 0 to 1.
        If valores(valores.Length - 1) = "" Then
            MenosCampos = 2
        Else
            MenosCampos = 1
        End If
        If txtCampos.Text = "" Then
            Throw New Exception(m.GetString("NoColumnasPrincipal"))

        End If
        ' Fails when no listed element is non-empty. An empty element elsewhere, as in ",2",
        ' passes this check but makes Integer.Parse below throw a FormatException.
        Dim ALGO As Boolean
        For i = 0 To valores.Length - MenosCampos
            If valores(i) <> "" Then ALGO = True : Exit For
        Next
        If Not ALGO Then Throw New Exception(m.GetString("NoColumnasPrincipal"))

        For i = 0 To valores.Length - MenosCampos

            ' A column number larger than the field count stores the offending text in
            ' ValorDelError before throwing.
            If Integer.Parse(valores(i)) > camposEnFichero Then

                ValorDelError = valores(i)
                Throw New Exception(m.GetString("ValorNoValido"))
            End If
        Next

        Dim sr As New StreamReader(ArchivoOriginal)
        ' A header line, when varios.TieneCabeceras reports one, is skipped and not copied.
        If varios.TieneCabeceras(ArchivoOriginal) Then sr.ReadLine()
        Dim sw As New StreamWriter(ArchivoTemporal)
        Try
        While Not sr.EndOfStream
            Dim Campos() As String = sr.ReadLine.Split(";")
            Dim linea As String = ""
            ' Starts at index 1, so the first field is not stripped here. The keep branch below
            ' handles it with its own check for an ES prefix on a 14-character value.
            For i = 1 To Campos.Length - 1

                'INICIO DEL TRATAMIENTO DE LAS LINEAS

                Dim reComprobar As New reg_ex

                If reComprobar.MatchRegex(Campos(i).ToUpper, "ES\d{12}") Then Campos(i) = Campos(i).Substring(2)
            Next
            ' Keep mode writes every position from 1 to camposEnFichero and leaves unselected ones
            ' empty, so column positions are preserved. With camposEnFichero = 4 and "2,4", the
            ' line "a;b;c;d" becomes ";b;;d;". A line with fewer fields than camposEnFichero
            ' raises an index exception, and the Finally block still closes both streams.
            If RadioMantener.Checked = True Then
                'Comprobamos que campos hay que poner o no en el archivo destino


                For y = 1 To camposEnFichero
                    Dim EsMantener As Boolean = False
                    For i = 0 To valores.Length - MenosCampos
                        If y = CDbl(valores(i)) Then
                            EsMantener = True
                            Exit For
                        End If
                    Next
                    If EsMantener Then
                        If Campos(y - 1).ToUpper.StartsWith("ES") And Campos(y - 1).Length = 14 Then
                            ' Replace removes every "ES" in the value, not only the prefix.
                            Campos(y - 1) = Campos(y - 1).Replace("ES", "")
                        End If
                        linea &= Campos(y - 1) & ";"
                    Else
                        linea &= ";"
                    End If
                Next

            ElseIf radioNuevo.Checked = True Then
                ' New mode writes only the listed columns, in the order typed. For example, "3,1"
                ' turns "a;b;c" into "c;a;". If neither radio button is checked, each line is
                ' written empty.
                For i = 0 To valores.Length - MenosCampos
                    linea &= Campos(CInt(CDbl(valores(i)) - 1)) & ";"
                Next
            End If
            sw.WriteLine(linea)

        End While
        Finally
        sr.Close()
        sw.Close()
        End Try
        sr.Dispose()
        sw.Dispose()
        Return ArchivoTemporal
        ''''''''''''''''''''''''''''''''''''FIN DE LA PREPARACION DEL FICHERO''''''''''''''''''''''''''''''''''''''''''
    End Function

    ''' <summary>
    ''' Same selection as PrepararFichero, applied to the file in txtRutaLog. Unlike
    ''' PrepararFichero, it skips no header line, strips no ES prefixes, and falls back to a folder
    ''' under My Documents when Temp cannot be created.
    ''' </summary>
    Private Function PrepararFicheroLOG() As String
        Dim rutaTmp As String = AppDomain.CurrentDomain.BaseDirectory & "Temp\"
        If Directory.Exists(rutaTmp) = False Then

            Try
                Directory.CreateDirectory(rutaTmp)
            Catch ex As Exception

                rutaTmp = My.Computer.FileSystem.SpecialDirectories.MyDocuments & "\Miveto\Unitransfer\"
            End Try

        End If


        Dim ArchivoOriginal As String = txtRutaLog.Text
        Dim ArchivoTemporal As String = rutaTmp & ArchivoOriginal.Substring(ArchivoOriginal.LastIndexOfAny("\/") + 1) & ".tmp"

        'Chequeamos la columnas escogidas en la principal.
        'comprobamos si hay algún campo vacío
        Dim valores() As String = txtCamposLOG.Text.Split(",")
        Dim MenosCampos As Integer
        If valores(valores.Length - 1) = "" Then
            MenosCampos = 2
        Else
            MenosCampos = 1
        End If
        If txtCamposLOG.Text = "" Then
            Throw New Exception(m.GetString("ErrorNoColumnasSecundaria"))

        End If
        Dim ALGO As Boolean
        For i = 0 To valores.Length - MenosCampos
            If valores(i) <> "" Then ALGO = True : Exit For
        Next
        If Not ALGO Then Throw New Exception(m.GetString("ErrorNoColumnasSecundaria"))

        For i = 0 To valores.Length - MenosCampos

            ' The limit camposEnFicheroLog is appended to the localized message, so the message
            ' shows the highest allowed column number.
            If Integer.Parse(valores(i)) > camposEnFicheroLog Then

                ValorDelError = valores(i)
                Throw New Exception(m.GetString("ErrorCampoMayorPermitido") & camposEnFicheroLog)
            End If
        Next

        Dim sr As New StreamReader(ArchivoOriginal)
        Dim sw As New StreamWriter(ArchivoTemporal)
        Try
        While Not sr.EndOfStream
            Dim Campos() As String = sr.ReadLine.Split(";")
            Dim linea As String = ""

            If RadioMantenerLOG.Checked = True Then
                'Comprobamos que campos hay que poner o no en el archivo destino
                Dim i As Integer

                ' Keeps column positions: selected fields are copied and the others are left
                ' empty, as in PrepararFichero.
                For i = 1 To camposEnFicheroLog
                    Dim mantener As Boolean = False
                    For j = 0 To valores.Length - MenosCampos

                        If i = CDbl(valores(j)) Then

                            mantener = True
                            Exit For

                        End If

                    Next
                    If mantener = True Then
                        linea &= Campos(i - 1) & ";"
                    Else
                        linea &= ";"
                    End If
                Next

            ElseIf RadioNoLog.Checked Then
                ' Writes only the listed columns, in the order they were typed.
                For j = 0 To valores.Length - MenosCampos
                    linea &= Campos(CInt(CDbl(valores(j)) - 1)) & ";"


                Next
            End If

            sw.WriteLine(linea)

        End While
        Finally
        sr.Close()
        sw.Close()
        End Try
        sr.Dispose()
        sw.Dispose()
        Return ArchivoTemporal
        ''''''''''''''''''''''''''''''''''''FIN DE LA PREPARACION DEL FICHERO''''''''''''''''''''''''''''''''''''''''''
    End Function
    ''' <summary>
    ''' Rewrites a pipe-delimited file in place. Each line loses "[|", is split on "|", and its last
    ''' element is dropped before the fields are joined with ";". The result goes to a hidden ".aux"
    ''' file, which replaces the original and is then made visible again.
    ''' </summary>
    Private Sub cambioAUniAragon(ByVal fichero As String)

        'Tratamos el fichero sql
        Dim sr As New StreamReader(fichero)
        Dim sw As New StreamWriter(fichero & ".aux")
        Dim [oF] As New IO.FileInfo(fichero & ".aux")
        [oF].Attributes = FileAttributes.Hidden

        Dim textoEscribir As String

        Do Until sr.EndOfStream


            ' The last element, after the final "|", is never processed or written, because both
            ' loops stop at Length - 2.
            Dim miArray() As String = sr.ReadLine().Replace("[|", "").Split("|")

            For i = 0 To miArray.Length - 2
                Select Case i

                    Case 0
                        miArray(0) = miArray(0).Replace("A", "1")

                    Case 2
                        Try
                            ' Inserts slashes after the 2nd and 4th characters, for example
                            ' "01022020" becomes "01/02/2020". A value shorter than 4 characters
                            ' makes Substring throw, and it is left as it is.
                            miArray(i) = miArray(i).Substring(0, 2) & "/" & miArray(i).Substring(2, 2) & "/" & miArray(i).Substring(4)
                        Catch ex As Exception

                        End Try

                    Case 4
                        miArray(i) = miArray(i).Replace("ES", "")


                    Case 5
                        ' "02" becomes Ovino and "03" becomes Caprino. Any other code becomes
                        ' empty.
                        If miArray(i) = "02" Then miArray(i) = "Ovino" Else If miArray(i) = "03" Then miArray(i) = "Caprino" Else miArray(i) = ""

                    Case 6 'raza
                        ' The lookup file is opened again for every line. A row whose second ";"
                        ' field equals the code replaces the code with the row's first field. A
                        ' code with no match is kept.
                        Dim sr6 As New StreamReader(AppDomain.CurrentDomain.BaseDirectory & "\data\rzargn.und")
                        Do Until sr6.EndOfStream
                            Dim paraMirar() As String = sr6.ReadLine.Split(";")
                            If paraMirar(1) = miArray(6) Then
                                miArray(6) = paraMirar(0)
                                Exit Do
                            End If
                        Loop
                        sr6.Close()
                    Case 7
                        Try
                            ' Splitting after the third character adds one extra column to the
                            ' output line, so later fields shift one position to the right.
                            miArray(i) = miArray(i).Substring(0, 3) & ";" & miArray(i).Substring(3)
                        Catch ex As Exception
                        End Try


                    Case 8
                        Try
                            ' Builds "01/MM/rest" and parses it with the current culture. The
                            ' resulting DateTime is converted back to text when it is assigned to
                            ' the string array. Values that fail to parse stay as they were.
                            miArray(i) = DateTime.Parse("01/" & miArray(i).Substring(0, 2) & "/" & miArray(i).Substring(2))
                        Catch ex As Exception

                        End Try


                    Case 9

                        ' "02" becomes Hembra and "01" becomes Macho. Any other code is kept
                        ' unchanged.
                        If miArray(9) = "02" Then miArray(9) = "Hembra" Else If miArray(9) = "01" Then miArray(9) = "Macho"

                End Select
            Next
            textoEscribir = ""
            For i = 0 To miArray.Length - 2
                textoEscribir &= miArray(i) & ";"
            Next
            sw.WriteLine(textoEscribir)

        Loop
        sr.Close()
        sw.Close()
        ' The original file is deleted only after both streams are closed. Rename then gives the
        ' auxiliary file the original name.
        File.Delete(fichero)
        Rename(fichero & ".aux", fichero)

        [oF] = New IO.FileInfo(fichero)
        [oF].Attributes = FileAttributes.Normal

    End Sub

    ''' <summary>
    ''' Flashes the column box red twice, waiting espera(0.2) after each color change.
    ''' </summary>
    Private Sub ResaltarTextBox()
        txtCampos.BackColor = Color.Red
        espera(0.2)
        txtCampos.BackColor = Color.White
        espera(0.2)
        txtCampos.BackColor = Color.Red
        espera(0.2)
        txtCampos.BackColor = Color.White
        espera(0.2)
    End Sub
    Private Sub txtPrevisualizacion_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtPrevisualizacion.KeyPress
        ' Cancels every typed character, so the preview box cannot be edited from the keyboard.
        e.KeyChar = Nothing
    End Sub

    Private Sub radioMantener_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)

        Previsualizacion()

    End Sub

    Private Sub cmdExPrincipal_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdExPrincipal.Click


        With dlgAbrir
            .FileName = ""
            ' Starts in the "destino" folder from settings.ini, section GENERAL, or in a folder
            ' under My Documents when that key is absent.
            .InitialDirectory = iniaccess.INIRead(AppDomain.CurrentDomain.BaseDirectory & "\settings.ini", "GENERAL", "destino", My.Computer.FileSystem.SpecialDirectories.MyDocuments _
                                        & "\Miveto\Unitransfer")

            .Filter = m.GetString("Filtro Archivos")
            .Title = m.GetString("DialogAbrirPrincipal")
            .RestoreDirectory = True
        End With

        If dlgAbrir.ShowDialog() = DialogResult.OK Then

            ' Lets the form repaint after the dialog closes, before the wait cursor is set and the
            ' file is analyzed.
            Windows.Forms.Application.DoEvents()
            Me.Cursor = Cursors.WaitCursor
            cmdNoPrincipal.Visible = True
            optCompleto.Enabled = True
            optColumnas.Enabled = True
            txtRutaPrincipal.Text = dlgAbrir.FileName

            ' Only one of the two panels is visible at a time, and both are placed at the same
            ' position. limpiaPanelXLS removes the checkboxes left from a previous spreadsheet.
            If txtRutaPrincipal.Text.EndsWith(".txt") Then
                With PanelTXT
                    .Visible = True
                    .Left = 14
                    .Width = 305
                End With

                panelXLS.Visible = False

            ElseIf txtRutaPrincipal.Text.EndsWith(".xls") Or txtRutaPrincipal.Text.EndsWith(".xlsx") Then
                limpiaPanelXLS()
                With panelXLS
                    .Visible = True
                    .Left = 14
                    .Width = 305
                End With

                PanelTXT.Visible = False
            End If

            ' AnalizarFichero runs before the preview, so the preview works from the newly loaded
            ' file.
            AnalizarFichero()

            If txtRutaPrincipal.Text.ToUpper.EndsWith(".TXT") Then
                Previsualizacion()
            Else : PrevisualizacionExcel()

            End If


            Me.Cursor = Cursors.Default

        End If
        ' Runs even when the dialog is cancelled. If the option changes, its CheckedChanged
        ' handler disables the column pickers and redraws the preview.
        optCompleto.Checked = True
    End Sub
    Private Sub cmdExaminarLog_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdExaminarLog.Click
        With dlgAbrir
            .FileName = ""
            .InitialDirectory = iniaccess.INIRead(AppDomain.CurrentDomain.BaseDirectory & "\settings.ini", "GENERAL", "destino", My.Computer.FileSystem.SpecialDirectories.MyDocuments _
                                        & "\Miveto\Unitransfer")
            .Filter = m.GetString("Filtro Archivos")
            .Title = m.GetString("DialogAbrirPrincipal")
            .RestoreDirectory = True
        End With

        ' Same flow as cmdExPrincipal_Click, for the LOG slot and its panels.
        If dlgAbrir.ShowDialog() = DialogResult.OK Then
            Windows.Forms.Application.DoEvents()
            Me.Cursor = Cursors.WaitCursor
            cmdNoLog.Visible = True
            optCompletoLog.Enabled = True
            optColumnasLog.Enabled = True
            txtRutaLog.Text = dlgAbrir.FileName

            If txtRutaLog.Text.EndsWith(".txt") Then
                With PanelTXTLOG
                    .Visible = True
                    .Left = 14
                    .Width = 305
                End With
                PanelXlsLOG.Visible = False
            ElseIf txtRutaLog.Text.EndsWith(".xls") Or txtRutaLog.Text.EndsWith(".xlsx") Then
                limpiaPanelXLSLog()
                With PanelXlsLOG
                    .Visible = True
                    .Left = 14
                    .Width = 305
                End With
                PanelTXTLOG.Visible = False
            End If

            AnalizarFicheroLOG()

            If txtRutaLog.Text.ToUpper.EndsWith(".TXT") Then
                PrevisualizacionLOG()
            Else : PrevisualizacionExcelLOG()
            End If
            Me.Cursor = Cursors.Default
        End If
        optCompletoLog.Checked = True
    End Sub
    ''' <summary>
    ''' Restores the fixed layout sizes of the panels, the preview and the form.
    ''' </summary>
    Private Sub DevolverTamañoOriginal()
        panelTablaPrincipal.Height = 247
        panelTablaLog.Height = 247
        PanelACeptar.Top = 245
        lblMuestra.Top = 158
        txtPrevisualizacion.Top = 174
        Me.Height = 342
    End Sub
    Private Sub limpiaPanelXLS()
        Dim i As Integer = 0
        ' Iterates backwards, because removing a control shifts the indexes of the controls after
        ' it. ChkA is kept, and every other control whose name starts with "Chk" is hidden,
        ' removed and disposed.
        For i = panelXLS.Controls.Count - 1 To 0 Step -1

            Dim c As Control = panelXLS.Controls.Item(i)

            If c.Name.StartsWith("Chk") And c.Name <> "ChkA" Then
                c.Visible = False
                panelXLS.Controls.Remove(c)
                c.Dispose()

            End If
        Next

    End Sub


    Private Sub limpiaPanelXLSLog()
        Dim i As Integer = 0
        ' Walks the LOG panel backwards. Every control named LogChk, except LogChkA, is hidden and
        ' disposed.
        For i = PanelXlsLOG.Controls.Count - 1 To 0 Step -1

            Dim c As Control = PanelXlsLOG.Controls.Item(i)

            If c.Name.StartsWith("LogChk") And c.Name <> "LogChkA" Then
                c.Visible = False
                panelXLS.Controls.Remove(c)
                c.Dispose()

            End If
        Next

    End Sub


    ''' <summary>
    ''' Clears the main slot: the path box is emptied, the panels are hidden, and the whole-file and
    ''' column options are disabled.
    ''' </summary>
    Private Sub cmdNoPrincipal_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdNoPrincipal.Click
        txtRutaPrincipal.Text = ""
        limpiaPanelXLS()
        PanelTXT.Visible = False
        panelXLS.Visible = False

        optCompleto.Enabled = False
        optColumnas.Enabled = False


    End Sub

    Private Sub cmdNoLog_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdNoLog.Click
        txtRutaLog.Text = ""
        limpiaPanelXLSLog()
        PanelTXTLOG.Visible = False
        PanelXlsLOG.Visible = False
        optCompletoLog.Enabled = False
        optColumnasLog.Enabled = False
    End Sub

    ''' <summary>
    ''' Fires on both check and uncheck of RadioMantener. The check is "TXT" without a dot, so the
    ''' text preview is used for any path ending in those letters and the spreadsheet preview for
    ''' everything else.
    ''' </summary>
    Private Sub RadioMantenerXLS_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RadioMantener.CheckedChanged
        If txtRutaPrincipal.Text.ToUpper.EndsWith("TXT") Then
            Previsualizacion()
        Else : PrevisualizacionExcel()

        End If
    End Sub

    Private Sub RadioMantenerLOG_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RadioMantenerLOG.CheckedChanged, RadioNoLog.CheckedChanged
        ' Both buttons change together; the preview is redrawn once, for the one that gets checked.
        If Not sender.Checked Then Exit Sub
        If txtRutaLog.Text.ToUpper.EndsWith("TXT") Then
            PrevisualizacionLOG()
        Else : PrevisualizacionExcelLOG()
        End If
    End Sub

    ''' <summary>
    ''' The column pickers and the format options are used only when columns are chosen; the
    ''' preview shows the whole line or the chosen columns.
    ''' </summary>
    Private Sub optCompleto_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles optCompleto.CheckedChanged
        PanelTXT.Enabled = Not optCompleto.Checked
        panelXLS.Enabled = Not optCompleto.Checked
        CajaOpciones.Enabled = Not optCompleto.Checked
        If txtRutaPrincipal.Text.ToUpper.EndsWith("TXT") Then
            Previsualizacion()
        Else : PrevisualizacionExcel()
        End If
    End Sub

    Private Sub optCompletoLog_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles optCompletoLog.CheckedChanged
        PanelTXTLOG.Enabled = Not optCompletoLog.Checked
        PanelXlsLOG.Enabled = Not optCompletoLog.Checked
        cajaOpcionesLog.Enabled = Not optCompletoLog.Checked
        If txtRutaLog.Text.ToUpper.EndsWith("TXT") Then
            PrevisualizacionLOG()
        Else : PrevisualizacionExcelLOG()
        End If
    End Sub

    ''' <summary>
    ''' Turns a Meldedor sheet into a reader table (IntermedioEnvio.InversoMeldedor2), written to
    ''' the Temp folder as the file's name with ".tmp", e.g. lote.xls gives Temp\lote.tmp.
    ''' </summary>
    Private Function InversoMeldedor(ByVal ruta As String) As String
        Using intermedio As New IntermedioEnvio
            ' When called from PrepararMeldedor with lote_.xls, the table file becomes
            ' Temp\lote_.tmp.
            intermedio.ficheroCreadoTabla = AppDomain.CurrentDomain.BaseDirectory & "Temp\" & IO.Path.ChangeExtension(ruta.Substring(ruta.LastIndexOfAny("\/") + 1), ".tmp")
            intermedio.InversoMeldedor2(ruta)
            ' The caller uses RutaFinal as the output path, not the value assigned to
            ' ficheroCreadoTabla.
            Return intermedio.RutaFinal
        End Using
    End Function


    ''' <summary>
    ''' Deletes column A and rows 1 to 3 from the first sheet, saves the result as a sibling copy,
    ''' converts it with InversoMeldedor, and then runs PrepararFichero on the converted path. The
    ''' explicit path bypasses esClm and the main path box, but the typed columns and radio choice
    ''' still apply.
    ''' </summary>
    Private Function PrepararMeldedor(ByVal ruta As String) As String

        Dim objExcel As Object = CreateObject("Excel.Application")
        Dim objWorkbook = objExcel.Workbooks.Open(ruta)
        Dim objWorksheet = objWorkbook.Worksheets(1)
        objWorksheet.Columns("A:A").Delete
        objWorksheet.Rows("1:3").Delete
        ' The trimmed sheet is saved under a new name, for example C:\IN\lote.xls becomes
        ' C:\IN\lote_.xls. Closing without saving leaves the source file unchanged.
        objWorkbook.SaveAs(ruta.Insert(ruta.LastIndexOf("."), "_"))
        objWorkbook.Close(False)
        objExcel.Quit()
        ' If RutaFinal is Temp\lote_.tmp, PrepararFichero returns Temp\lote_.tmp.tmp.
        Dim traducido As String = InversoMeldedor(ruta.Insert(ruta.LastIndexOf("."), "_"))
        Dim preparado As String = PrepararFichero(traducido)
        ' Only the trimmed spreadsheet copy is deleted. The converted table in Temp is kept.
        File.Delete(ruta.Insert(ruta.LastIndexOf("."), "_"))
        Return preparado
    End Function

End Class

' Reads the column headers of a source file and builds the preview text for the columns the user
' picks. The source is either a semicolon text file, which CLM_Saneamiento may convert first, or
' the first sheet of an Excel workbook opened through COM. AnalizarFicheroLOG fills
' primeraLineaLOG or primeraLineaExcelLog, and for a workbook it also adds one checkbox per column
' after A. The checkbox handlers keep a "letter;" list in columnasMarcadas or columnasMarcadasLog
' and redraw the Excel preview. Field-number previews read comma-separated 1-based numbers from
' txtCampos or txtCamposLOG instead.
Imports System.IO
Imports LybraVb.VB6
Imports universal.varios
Imports System.Text
Partial Public Class Avanzadas
    Inherits System.Windows.Forms.Form

#Region "Analizar"
    ''' <summary>
    ''' Sets up the log source from txtRutaLog: a path ending in ".txt" is read as semicolon text,
    ''' and anything else is opened as a workbook. Only the workbook branch sets UltimaColumnaLog
    ''' and builds checkboxes, so PrevisualizacionExcelLOG depends on that branch having run.
    ''' </summary>
    Private Sub AnalizarFicheroLOG()
        If txtRutaLog.Text.EndsWith(".txt") Then
            ' When DetectarCLM is true, the header is read from the path returned by
            ' OficialToSaneamientoLOG, not from the chosen file.
            esClmLOG = DetectarCLM(txtRutaLog.Text)
            Dim rutaLog As String
            If esClmLOG Then
                Dim sane As New CLM_Saneamiento
                rutaLog = sane.OficialToSaneamientoLOG(txtRutaLog.Text)
            Else
                rutaLog = txtRutaLog.Text
            End If

            Dim objReader As New StreamReader(rutaLog)
            ' Only the first line is read. An empty file yields a single empty item, so
            ' camposEnFicheroLog becomes 0 and every field number then fails the range check in
            ' PrevisualizacionLOG.
            primeraLineaLOG = (If(objReader.ReadLine(), "")).Split(";") 'cogemos los campos en vez de ; porque no se cuales son 
            ' Minus one assumes the line ends with ";". For example, "Id;Name;Date;" splits into
            ' four items, giving 3 fields.
            camposEnFicheroLog = primeraLineaLOG.Length - 1
            lblIndicarLog.Text = m.GetString("Columnas") & camposEnFicheroLog & ")"
            objReader.Close() : objReader.Dispose() : objReader = Nothing
        Else
            Dim Ws, Wb As Object
            Dim Obj1 As Object = New Object
            Obj1 = CreateObject("Excel.Application")

            With Obj1.Workbooks
                Wb = .Open(txtRutaLog.Text)
            End With
            With Wb
                Ws = .Worksheets(1) 'empieza en uno 
            End With
            ' SpecialCells(11) is xlCellTypeLastCell. Its column number becomes a character code,
            ' so column 3 gives "C" and column 27 gives Chr(91), which the loops below read as
            ' "AA". Asc(UltimaColumnaLog) - 64 recovers the column count.
            UltimaColumnaLog = Chr(64 + Ws.Range("A1").SpecialCells(11).column) 'ultima columna

            ' -4162 is xlUp, so this finds the last filled row of column A, searching upward from
            ' the bottom of the sheet.
            UltimaFilaLog = Ws.Cells(Ws.Rows.Count, 1).end(-4162).Row

            'cabeceras dinamicas la que mas conten de letras 
            filaInicioLog = DetectarCabeceras(Ws, Asc(UltimaColumnaLog) - 64)

            ' Cleared first so a second analysis does not append to the old header. Index 0 of the
            ' list holds column A.
            primeraLineaExcelLog.Clear()
            For indice As Integer = 1 To Asc(UltimaColumnaLog) - 64
                Dim linea As String = Ws.Cells(filaInicioLog, indice).Value
                primeraLineaExcelLog.Add(linea)
            Next
            ' The header values are already copied into the list, so the later previews need no
            ' open workbook.
            Obj1.Quit()
            Ws = Nothing : Wb = Nothing : Obj1 = Nothing
            ' topeD is the vertical offset of the current row, topeWidth the horizontal offset,
            ' and topeC counts the boxes placed in the current row.
            Dim topeWidth As Integer = 0 : Dim topeD As Integer = 0 : Dim topeC As Integer = 1
            ' Starts at 66 ("B") because the designer's LogChkA already stands for column A.
            For Indice As Integer = 66 To Asc(UltimaColumnaLog) 'Carácter
                ' Worked layout: B to G sit at offsets 0 to 195 beside LogChkA, making seven boxes
                ' with A. At H, topeC is 7, so H starts a row 20 px lower at offset -39. Each
                ' later row also holds seven boxes.
                If topeC Mod 7 = 0 Then topeD += 20 : topeWidth = -39 : topeC = 0
                Dim check As New CheckBox
                Dim letraA As String
                If Indice <= 90 Then
                    letraA = Chr(Indice)
                Else
                    ' Codes past 90 map to two letters: 91 - 26 = 65 gives "AA".
                    letraA = "A" + Chr(Indice - 26)
                End If
                ' The name must be "LogChk" plus the letter, because RecogerCheckLog strips that
                ' prefix to find the column.
                check.Name = "LogChk" & letraA
                check.Width = LogChkA.Width
                check.Height = LogChkA.Height
                check.Top = LogChkA.Top + topeD
                check.ForeColor = Color.Blue
                check.Left = LogChkA.Left + LogChkA.Width + topeWidth + 8
                check.BackColor = Color.Transparent
                topeWidth += 39
                check.Text = letraA
                ' LogChkA is wired through Handles, while the boxes created here need AddHandler
                ' to reach the same method.
                AddHandler check.CheckedChanged, AddressOf RecogerCheckLog
                PanelXlsLOG.Controls.Add(check)
                check.Visible = True : topeC += 1
            Next
        End If
    End Sub
#End Region

    ''' <summary>
    ''' Keeps columnasMarcadas as letters each followed by ";", in click order. Unchecking a box
    ''' removes that letter's entry, and the preview is rebuilt on every change.
    ''' </summary>
    Private Sub RecogerCheck(ByVal sender As Object, ByVal e As System.EventArgs) Handles ChkA.CheckedChanged
        Dim letra As String = sender.name.ToString.Replace("Chk", "")
        If sender.checked Then
            columnasMarcadas &= letra + ";"
        Else
            columnasMarcadas = columnasMarcadas.Replace(letra + ";", "")
        End If
        PrevisualizacionExcel()
    End Sub
    ''' <summary>
    ''' Works like RecogerCheck for the log panel, using the "LogChk" prefix and
    ''' columnasMarcadasLog.
    ''' </summary>
    Private Sub RecogerCheckLog(ByVal sender As Object, ByVal e As System.EventArgs) Handles LogChkA.CheckedChanged
        Dim letra As String = sender.name.ToString.Replace("LogChk", "")
        If sender.checked Then
            columnasMarcadasLog &= letra + ";"
        Else
            columnasMarcadasLog = columnasMarcadasLog.Replace(letra + ";", "")
        End If
        PrevisualizacionExcelLOG()
    End Sub
    ''' <summary>
    ''' Simplemente para indicar la cabecera de las columnas marcadas
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub PrevisualizacionExcel()
        ' Full mode ignores the checkboxes and shows every header, each followed by ";".
        If optCompleto.Checked Then
            txtPrevisualizacion.Text = ""
            For separadordelcombo As Integer = 0 To PrimeraLineaExcel.Count - 1
                txtPrevisualizacion.AppendText(PrimeraLineaExcel(separadordelcombo) & ";")
            Next
        Else 'no es lo completo 'campos='1,5,7'
            ' Any error, such as a header list shorter than UltimaColumna implies, is swallowed.
            ' The preview then stays as far as it was built.
            Try
                txtPrevisualizacion.Text = ""
                ' Output follows column order, not click order. For example, headers Id, Name,
                ' Date with columnasMarcadas "C;A;" give "Id;;Date;" here, and "Id;Date;" with
                ' radioNuevo.
                If RadioMantener.Checked Then
                    For i As Integer = 65 To Asc(UltimaColumna)
                        Dim letraA As String
                        If i <= 90 Then
                            letraA = Chr(i)
                        Else
                            letraA = "A" + Chr(i - 26)
                        End If
                        ' The trailing ";" leaves an empty last item, which the loop bound Length
                        ' - 2 skips.
                        Dim existeColumna() As String = columnasMarcadas.Split(";")
                        Dim existe As Boolean = False
                        For e = 0 To existeColumna.Length - 2
                            If existeColumna(e) = letraA Then existe = True : Exit For
                        Next
                        If existe Then
                            ' i - 65 turns the character code into the list index: A is 0, and
                            ' "AA" (91) is 26.
                            txtPrevisualizacion.Text += PrimeraLineaExcel(i - 65) & ";"
                        Else
                            txtPrevisualizacion.Text += ";"
                        End If
                    Next

                ElseIf radioNuevo.Checked Then
                    For i As Integer = 65 To Asc(UltimaColumna)
                        Dim letraA As String
                        If i <= 90 Then
                            letraA = Chr(i)
                        Else
                            letraA = "A" + Chr(i - 26)
                        End If
                        Dim existeColumna() As String = columnasMarcadas.Split(";")
                        Dim existe As Boolean = False
                        For e = 0 To existeColumna.Length - 2
                            If existeColumna(e) = letraA Then existe = True : Exit For
                        Next
                        If existe Then
                            txtPrevisualizacion.Text += PrimeraLineaExcel(i - 65) & ";"
                        End If
                    Next
                End If

            Catch ex As Exception
            End Try
        End If
    End Sub
    ''' <summary>
    ''' Indica la cabecera de las columnas marcadas para log
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub PrevisualizacionExcelLOG()
        ' Mirrors PrevisualizacionExcel using primeraLineaExcelLog, UltimaColumnaLog and
        ' columnasMarcadasLog, with RadioNoLog in the role of radioNuevo.
        If optCompletoLog.Checked Then
            txtPrevisualizacionLOG.Text = ""
            For separadordelcombo As Integer = 0 To primeraLineaExcelLog.Count - 1
                txtPrevisualizacionLOG.AppendText(primeraLineaExcelLog(separadordelcombo) & ";")
            Next
        Else 'no es lo completo 'campos='1,5,7'
            Try
                txtPrevisualizacionLOG.Text = ""
                If RadioMantenerLOG.Checked Then
                    For i As Integer = 65 To Asc(UltimaColumnaLog)
                        Dim letraA As String
                        If i <= 90 Then
                            letraA = Chr(i)
                        Else
                            letraA = "A" + Chr(i - 26)
                        End If
                        Dim existeColumna() As String = columnasMarcadasLog.Split(";")
                        Dim existe As Boolean = False
                        For e = 0 To existeColumna.Length - 2
                            If existeColumna(e) = letraA Then existe = True : Exit For
                        Next
                        If existe Then
                            txtPrevisualizacionLOG.Text += primeraLineaExcelLog(i - 65) & ";"
                        Else
                            txtPrevisualizacionLOG.Text += ";"
                        End If
                    Next

                ElseIf RadioNoLog.Checked Then
                    For i As Integer = 65 To Asc(UltimaColumnaLog)
                        Dim letraA As String
                        If i <= 90 Then
                            letraA = Chr(i)
                        Else
                            letraA = "A" + Chr(i - 26)
                        End If
                        Dim existeColumna() As String = columnasMarcadasLog.Split(";")
                        Dim existe As Boolean = False
                        For e = 0 To existeColumna.Length - 2
                            If existeColumna(e) = letraA Then existe = True : Exit For
                        Next
                        If existe Then
                            txtPrevisualizacionLOG.Text += primeraLineaExcelLog(i - 65) & ";"
                        End If
                    Next
                End If
            Catch ex As Exception
            End Try
        End If
    End Sub
    ''' <summary>
    ''' 1,5,7 Campos2 = 9,8,7 Un CSV
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub PrevisualizacionLOG()
        'no importa el orden yeah!!!
        'previsualizacion
        If optCompletoLog.Checked Then
            txtPrevisualizacionLOG.Text = ""
            For separadordelcombo As Integer = 0 To primeraLineaLOG.Length - 1
                txtPrevisualizacionLOG.AppendText(primeraLineaLOG(separadordelcombo) + ";")
            Next
        Else 'no es lo completo 'campos='1,5,7'
            ' Field numbers are 1-based positions in primeraLineaLOG. A trailing comma leaves an
            ' empty last item, and topedifdos 2 drops it from every loop.
            Dim campos() As String = Me.txtCamposLOG.Text.Split(",")
            Dim topedifdos As Integer
            ' Empty input gives one empty item and topedifdos 2, so no number is checked. Keeping
            ' positions then prints only ";" per field, and the other mode prints nothing.
            If campos(campos.Length - 1) = "" Then topedifdos = 2 Else topedifdos = 1
            For comprobacion As Integer = 0 To campos.Length - topedifdos
                Try
                    Dim num As Long = Long.Parse(campos(comprobacion))
                    ' A field number above the header count or below 1 stops the preview. The bad
                    ' entry is kept in ValorDelError, and the box flashes red and is then set back
                    ' to LightCyan.
                    If num > camposEnFicheroLog OrElse num < 1 Then
                        ValorDelError = campos(comprobacion)
                        txtPrevisualizacionLOG.Text = m.GetString("Error num campos")
                        txtPrevisualizacionLOG.BackColor = Color.Red
                        espera(0.5)
                        txtPrevisualizacionLOG.BackColor = Color.LightCyan
                        Exit Sub
                    End If
                Catch ex As Exception
                    ' Reached when an entry is not a whole number, e.g. "2,x". The preview stops
                    ' without the red flash and without setting ValorDelError.
                    txtPrevisualizacionLOG.Text = m.GetString("Error num campos")
                    espera(0.2) : espera(0.2)
                    Exit Sub
                End Try
            Next
            txtPrevisualizacionLOG.Text = ""
            If RadioMantenerLOG.Checked Then
                ' Example: header "a;b;c;" (3 fields) with input "3,1" gives "a;;c;".
                For i As Integer = 1 To camposEnFicheroLog
                    Dim enc As Boolean = False
                    For a As Integer = 0 To campos.Length - topedifdos
                        If ((i) = CDbl(campos(a))) Then
                            enc = True : Exit For
                        End If
                    Next
                    If enc Then
                        txtPrevisualizacionLOG.Text += primeraLineaLOG(i - 1) & ";"
                    Else
                        txtPrevisualizacionLOG.Text += ";"
                    End If
                Next
            ElseIf RadioNoLog.Checked Then
                ' Follows the typed order and repeats duplicates: "3,1,3" gives "c;a;c;".
                For i As Integer = 0 To campos.Length - topedifdos
                    txtPrevisualizacionLOG.Text += primeraLineaLOG(CInt(CDbl(campos(i)) - 1)) & ";"
                Next
            End If
        End If
    End Sub

    ''' <summary>
    '''1,5,7
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub Previsualizacion()
        'no importa el orden yeah!!!
        'previsualizacion
        If optCompleto.Checked Then
            txtPrevisualizacion.Text = ""
            For separadordelcombo As Integer = 0 To primeraLinea.Length - 1
                txtPrevisualizacion.AppendText(primeraLinea(separadordelcombo) + ";")
            Next
        Else 'no es lo completo 'campos='1,5,7'
            ' Same flow as PrevisualizacionLOG, using primeraLinea, camposEnFichero and txtCampos.
            Dim campos() As String = Me.txtCampos.Text.Split(",")
            Dim topedifdos As Integer
            If campos(campos.Length - 1) = "" Then topedifdos = 2 Else topedifdos = 1
            'comprobamos que no haya elegido mas del total...
            For comprobacion As Integer = 0 To campos.Length - topedifdos
                Try
                    Dim num As Long = Long.Parse(campos(comprobacion))
                    ' Numbers below 1 are rejected as well. The rejected entry is kept in
                    ' ValorDelError before the box flashes red.
                    If num > Me.camposEnFichero OrElse num < 1 Then
                        ValorDelError = campos(comprobacion)
                        txtPrevisualizacion.Text = m.GetString("Error num campos")
                        txtPrevisualizacion.BackColor = Color.Red
                        espera(0.3)
                        txtPrevisualizacion.BackColor = Color.LightCyan
                        Exit Sub 'salimos de la previsualizacion... hay que modificar los campos
                    End If
                Catch ex As Exception
                    txtPrevisualizacion.Text = m.GetString("Error num campos")
                    espera(0.2) : espera(0.2)
                    ' On a non-numeric entry, the selection in txtCampos is extended from its
                    ' current start by the text length, so the user can retype the list.
                    txtCampos.SelectionLength = txtCampos.Text.Length
                    Exit Sub 'salimos de la previsualizacion... hay que modificar los campos
                End Try
            Next

            txtPrevisualizacion.Text = ""
            If RadioMantener.Checked Then
                For i As Integer = 1 To Me.camposEnFichero
                    Dim enc As Boolean = False
                    For a As Integer = 0 To campos.Length - topedifdos
                        Try
                            If ((i) = CDbl(campos(a))) Then
                                enc = True : Exit For
                            End If
                        Catch ex As Exception
                        End Try
                    Next
                    If enc Then
                        Me.txtPrevisualizacion.Text += primeraLinea(i - 1) & ";"
                    Else
                        Me.txtPrevisualizacion.Text += ";"
                    End If
                Next
            ElseIf radioNuevo.Checked Then
                For i As Integer = 0 To campos.Length - topedifdos
                    ' Minus one turns the 1-based field number into the array index, so "2" reads
                    ' primeraLinea(1).
                    Me.txtPrevisualizacion.Text += primeraLinea(CInt(CDbl(campos(i)) - 1)) & ";"
                Next
            End If
        End If
    End Sub

End Class

' Send preparation: Avanzadas as the main window opens it, for a program selected in its list.
Imports System.Text.RegularExpressions
Imports NPOI.HSSF.UserModel

''' <summary>
''' Each test writes its input to a fresh folder and opens Avanzadas through Abrir. It picks files
''' through the real open-file dialog with Elegir, presses Aceptar, then compares the lines of
''' av.FicheroFinal with the expected send data. Using disposes each window at the end of its block.
''' </summary>
Public Class AvanzadasTests

    ' Writes the program (with or without a secondary table) beside the program, selects it in the
    ' main window's list and opens Avanzadas.
    Private Function Abrir(ByVal conLog As Boolean) As universal.Avanzadas
        Dim nombre As String = If(conLog, "prueba_con_log.prg", "prueba_sin_log.prg")
        ' CreateDirectory does nothing when the folder already exists, so repeated calls from
        ' several tests are harmless.
        Directory.CreateDirectory(Path.Combine(Carpeta, "programas"))
        ' WriteAllLines overwrites, so every call resets the program file to exactly these two
        ' lines.
        File.WriteAllLines(Path.Combine(Carpeta, "programas", nombre), {"NOMBRE_PRUEBA", If(conLog, "LOG_TRUE", "CAMPOS_3")})
        ' The My.Forms default instance is shared across tests, so it is shown only the first
        ' time. DoEvents lets the show complete before Lprogramas is read.
        Dim principal As universal.Form1 = universal.My.MyProject.Forms.Form1
        If Not principal.Visible Then principal.Show() : Application.DoEvents()
        Dim lista As ListView = principal.Lprogramas
        ' Reuses an item with the same text and adds one only when none exists, so repeated calls
        ' never duplicate entries in the list.
        Dim item As ListViewItem = lista.Items.Cast(Of ListViewItem)().FirstOrDefault(Function(i) i.Text = nombre)
        If item Is Nothing Then item = lista.Items.Add(nombre)
        lista.SelectedItems.Clear()
        item.Selected = True
        Dim av As New universal.Avanzadas()
        av.Show()
        ' DoEvents lets the window's load and first layout run before the caller reads its
        ' controls and width.
        Application.DoEvents()
        Return av
    End Function

    ' Picks ruta in the open-file dialog that boton opens: types it as the file name and opens it.
    Private Sub Elegir(ByVal boton As Control, ByVal ruta As String)
        ' The handler is registered before the click because the dialog opens during Pulsar and
        ' blocks until closed. It fills the first combo that is not a DropDownList (the file-name
        ' box, not the type filter) and presses the dialog's AcceptButton.
        AlAbrirse(Of Form)(Sub(f)
                               f.Controls.OfType(Of ComboBox)().First(Function(c) c.DropDownStyle <> ComboBoxStyle.DropDownList).Text = ruta
                               CType(f.AcceptButton, Button).PerformClick()
                           End Sub)
        Pulsar(boton)
    End Sub

    ' A file in a new folder, given to the program as the open-file dialog returns it.
    Private Function Fichero(ByVal nombre As String, ByVal ParamArray lineas() As String) As String
        ' NuevaCarpeta returns a unique folder, so tests that reuse a name such as d.txt never
        ' read each other's files.
        Dim ruta As String = Path.Combine(NuevaCarpeta(), nombre)
        File.WriteAllLines(ruta, lineas)
        Return ruta
    End Function

    ''' <summary>
    ''' Builds a one-sheet workbook with NPOI from a jagged array. Array row f becomes sheet row f,
    ''' and cell c becomes column c. Nothing entries are skipped and leave empty cells; an empty
    ''' inner array still creates an empty row. Returns the path of the file in a fresh folder.
    ''' </summary>
    Private Function Hoja(ByVal nombre As String, ByVal filas As Object()()) As String
        Dim libro As New HSSFWorkbook()
        Dim h = libro.CreateSheet("Hoja1")
        For f As Integer = 0 To filas.Length - 1
            Dim fila = h.CreateRow(f)
            For c As Integer = 0 To filas(f).Length - 1
                ' CStr stores every value as a text cell, so "31" or "2019" reach the program as
                ' strings rather than numbers.
                If filas(f)(c) IsNot Nothing Then fila.CreateCell(c).SetCellValue(CStr(filas(f)(c)))
            Next
        Next
        Dim ruta As String = Path.Combine(NuevaCarpeta(), nombre)
        ' FileMode.Create overwrites, and the Using block closes the stream before the path is
        ' returned, so the file is complete when the program opens it.
        Using fs As New FileStream(ruta, FileMode.Create)
            libro.Write(fs)
        End Using
        Return ruta
    End Function

    <Fact>
    Public Sub TablaPrincipalTxtCompletaYPorColumnas()
        ' The header line is skipped both for the whole file and by columns.
        Dim datos As String = Fichero("d.txt", "Crotal;Fecha;Explotacion;", "724000012345678;01/02/2020;ES000000000001;", "724000012345679;03/04/2021;ES000000000002;")
        Using av = Abrir(False)
            ' Without a secondary table the window is expected to be exactly as wide as the
            ' main-table panel.
            Assert.Equal(av.panelTablaPrincipal.Width, av.Width)
            Elegir(av.cmdExPrincipal, datos)
            Assert.True(av.PanelTXT.Visible)
            Assert.False(av.PanelTXT.Enabled)
            Pulsar(av.cmdAceptar)
            Assert.Equal(DialogResult.OK, av.DialogResult)
            ' Whole-file output: the holding field loses its "ES" prefix, so "ES000000000001"
            ' becomes "000000000001". Each line also gains an extra empty field, ending ";;".
            Assert.Equal({"724000012345678;01/02/2020;000000000001;;", "724000012345679;03/04/2021;000000000002;;"}, File.ReadAllLines(av.FicheroFinal))
        End Using
        Using av = Abrir(False)
            Elegir(av.cmdExPrincipal, datos)
            av.optColumnas.Checked = True
            Assert.True(av.PanelTXT.Enabled)
            av.radioNuevo.Checked = True
            ' With radioNuevo checked, "3,1" asks for field 3 and then field 1, in that order.
            av.txtCampos.Text = "3,1"
            Pulsar(av.cmdAceptar)
            Assert.Equal(DialogResult.OK, av.DialogResult)
            Assert.Equal({"000000000001;724000012345678;", "000000000002;724000012345679;"}, File.ReadAllLines(av.FicheroFinal))
        End Using
    End Sub

    <Fact>
    Public Sub TablaSecundariaSeEligeSeQuitaYSeEnviaPorColumnas()
        Dim log As String = Fichero("log.txt", "Crotal;Peso;", "724000012345678;31;")
        Using av = Abrir(True)
            ' With LOG_TRUE the window is expected at twice the main panel's width, leaving room
            ' for the secondary table beside it.
            Assert.Equal(av.panelTablaPrincipal.Width * 2, av.Width)
            Elegir(av.cmdExaminarLog, log)
            Assert.Equal(log, av.txtRutaLog.Text)
            Assert.True(av.PanelTXTLOG.Visible And av.cmdNoLog.Visible And av.optColumnasLog.Enabled)
            ' The preview shows the header line with an extra empty field appended.
            Assert.Equal("Crotal;Peso;;", av.txtPrevisualizacionLOG.Text)
            Pulsar(av.cmdNoLog)
            Assert.Equal("", av.txtRutaLog.Text)
            ' Or makes the assertion require both the panel to be hidden and the option to be
            ' disabled.
            Assert.False(av.PanelTXTLOG.Visible Or av.optColumnasLog.Enabled)

            Elegir(av.cmdExaminarLog, log)
            av.optColumnasLog.Checked = True
            Assert.True(av.PanelTXTLOG.Enabled And av.cajaOpcionesLog.Enabled)
            av.txtCamposLOG.Text = "2"
            av.RadioNoLog.Checked = True
            ' After field 2 is kept and RadioNoLog is checked, the preview holds only the second
            ' field of the header.
            Assert.Equal("Peso;", av.txtPrevisualizacionLOG.Text)
            Pulsar(av.cmdAceptar)
            Assert.Equal(DialogResult.OK, av.DialogResult)
            ' No main table: a placeholder goes first, then the secondary table.
            Dim rutas() As String = Regex.Split(av.FicheroFinal, " (?=" & Regex.Escape(AppDomain.CurrentDomain.BaseDirectory) & ")")
            Assert.Equal({";;;"}, File.ReadAllLines(rutas(0)))
            Assert.Equal({"Peso;", "31;"}, File.ReadAllLines(rutas(1)))
        End Using
    End Sub

    <Fact>
    Public Sub TablaXlsCompletaPorElSustitutoDeExcel()
        ' One header row plus two data rows. The first data row's third cell carries an "ES"
        ' holding value, and the second row's carries a plain number.
        Dim xls As String = Hoja("t.xls", {New Object() {"Crotal", "Fecha", "Peso"}, New Object() {"724000012345678", "01/02/2020", "ES000000000001"}, New Object() {"724000012345679", "03/04/2021", "31"}})
        Using av = Abrir(False)
            Elegir(av.cmdExPrincipal, xls)
            Assert.True(av.panelXLS.Visible)
            Assert.NotNull(av.panelXLS.Controls("ChkC"))
            ' The preview starts at the first data row, so the header row is not treated as data.
            Assert.Equal("724000012345678;01/02/2020;ES000000000001;", av.txtPrevisualizacion.Text)
            Pulsar(av.cmdAceptar)
            Assert.Equal(DialogResult.OK, av.DialogResult)
            Assert.Equal({"724000012345678;01/02/2020;000000000001;", "724000012345679;03/04/2021;31;"}, File.ReadAllLines(av.FicheroFinal))
        End Using
    End Sub

    <Fact>
    Public Sub HojaMeldedorPasaPorInversoMeldedor()
        ' A VB upper bound of 17 gives 18 slots. Slot 0 and every slot not assigned stay Nothing,
        ' so Hoja leaves those cells empty.
        Dim animal(17) As Object
        animal(1) = "724000012345678" : animal(2) = "01/02/2020" : animal(3) = "2019" : animal(4) = "H"
        animal(5) = "12" : animal(6) = "Azul/Amarillo" : animal(7) = "5" : animal(11) = "Azul" : animal(17) = "Q"
        ' Row 0 is empty, row 1 has a title in column 1, row 2 has headers from column 1, and row
        ' 3 holds the animal. Data and headers both start in the second column.
        Dim xls As String = Hoja("m.xls", {New Object() {}, New Object() {Nothing, "Alta de animales"},
                                  New Object() {Nothing, "Microchip", "Fecha", "Año nac.", "Sexo", "Número", "Crotal", "Nº. cabeza"}, animal})
        Using av = Abrir(False)
            Elegir(av.cmdExPrincipal, xls)
            Pulsar(av.cmdAceptar)
            Assert.Equal(DialogResult.OK, av.DialogResult)
            Dim lineas() As String = File.ReadAllLines(av.FicheroFinal)
            Assert.Single(lineas)
            ' Sheet order turned to the reader's: sex before birth year, short tag colour, sire colour code.
            Assert.StartsWith("724000012345678;01/02/20;H;2019;12;Azul/Am;;;3;;;5;", lineas(0))
            Assert.EndsWith(";;Q;", lineas(0))
        End Using
    End Sub

    <Fact>
    Public Sub SinFilaDeDatosClaraLaPideAlUsuario()
        ' Title, header, a units row whose first cell is empty, then the single data row: this
        ' layout is expected to make the program ask which row holds the data.
        Dim xls As String = Hoja("p.xls", {New Object() {"Listado"}, New Object() {"Crotal", "Peso"}, New Object() {"", "kg"}, New Object() {"724000012345678", "31"}})
        Dim pedida As Boolean = False
        ' The handler is registered before Elegir. numFila is 1-based, so 4 selects the fourth
        ' sheet row, which is array index 3, holding "724000012345678" and "31".
        AlAbrirse(Of universal.PedirFila)(Sub(p)
                                              pedida = True
                                              p.numFila.Value = 4
                                              Pulsar(p.cmdAceptar)
                                          End Sub)
        Using av = Abrir(False)
            Elegir(av.cmdExPrincipal, xls)
            Assert.True(pedida)
            Assert.Equal("724000012345678;31;", av.txtPrevisualizacion.Text)
        End Using
    End Sub

    <Fact>
    Public Sub TipoDeArchivoNoValidoMuestraSuError()
        Dim texto As String = Nothing
        Using av = Abrir(False)
            ' Setting the path box directly skips the open-file dialog, so the unsupported .csv
            ' type is only met at Aceptar.
            av.txtRutaPrincipal.Text = Fichero("d.csv", "1;2;")
            ' Closing with OK lets the pending Pulsar return once the message has been captured.
            AlAbrirse(Of universal.MsgBoxError)(Sub(f)
                                                    texto = f.lblMensaje.Text
                                                    f.DialogResult = DialogResult.OK
                                                    f.Close()
                                                End Sub)
            Pulsar(av.cmdAceptar)
            ' The expected text comes from the es-ES resource for the key, so the test follows any
            ' change to the message wording.
            Assert.Equal(New universal.MultiLenguaje("es-ES").GetString("E_archivo no valido"), texto)
            Assert.True(av.Visible)
        End Using
    End Sub

End Class

' The conversions window: each converter it joins, run as a user runs it (main window, detection,
' double-click on the label), on a data file in the layout the detection offers for that label.
Imports System.Drawing

''' <summary>
''' Each test builds a data file and reaches the converter as a user would: Convertir, or
''' AbrirConversiones then Ejecutar. It then checks label1 and what the converter left behind. A
''' Blue label is expected after success; Red with a message, and often a correction panel holding
''' Aceptar, after failure. Labels are matched by exact text, so trailing spaces tell labels apart.
''' </summary>
Public Class ConversionesTests

    ' A line in the Cárnicas Aries layout (11 fields).
    Private Shared Function LineaAries(ByVal explotacion As String, ByVal raza As String) As String
        ' Eleven fields, each ending in ";". The holding goes in the fifth field and the breed in
        ' the seventh; the other values are the same for every test that uses this layout.
        Return "10000000724000012345678;1234;02/03/2020;5;" & explotacion & ";02;" & raza & ";ABC;2019;01/01/2019;H;"
    End Function

    <Fact>
    Public Sub ExcelGuardaElFicheroComoLibro()
        Dim destino As String = Nothing
        ' The second line does not follow the layout, so this test also shows that the output
        ' takes lines of any shape.
        Convertir("excel.txt", {LineaAries("123456789012", "X"), "1;2,5;tres;"}, "Excel", destino)
        Dim libro As New NPOI.HSSF.UserModel.HSSFWorkbook(File.OpenRead(Path.Combine(destino, "excel.xls")))
        Dim hoja = libro.GetSheetAt(0)
        ' TrimStart accepts the first cell with or without a leading apostrophe before the long
        ' digit string.
        Assert.Equal("10000000724000012345678", hoja.GetRow(0).GetCell(0).ToString.TrimStart("'"c))
        ' Line two, "1;2,5;tres;", becomes sheet row 1, with "tres" in its third column (index 2).
        Assert.Equal("tres", hoja.GetRow(1).GetCell(2).ToString)
    End Sub

    <Fact>
    Public Sub WordEscribeLosCamposSeparadosPorTabuladores()
        Dim c = Convertir("word.txt", {LineaAries("123456789012", "X")}, "Word")
        Assert.Equal(Color.Blue, c.label1.ForeColor)
        ' The window is found by type name, and Last takes the most recently opened one when
        ' several exist.
        Dim ventana As Form = Application.OpenForms.Cast(Of Form)().Last(Function(f) f.GetType.Name = "VentanaDocumento")
        ' Worked example: fields 2 to 4 of LineaAries, "1234", "02/03/2020" and "5", are expected
        ' joined by tabs.
        Assert.Contains("1234" & vbTab & "02/03/2020" & vbTab & "5", ventana.Controls(0).Text)
    End Sub

    <Fact>
    Public Sub CenturionExportaLosRegistrosComoCsv()
        Dim destino As String = Nothing
        ' The blank middle line is expected to be dropped. The trailing ";" is removed from the
        ' first record, while "1;2;3" passes unchanged.
        Dim c = Convertir("centurion.txt", {LineaAries("123456789012", "X"), "", "1;2;3"}, "Exportar a HiD Centurion", destino)
        Assert.Equal(Color.Blue, c.label1.ForeColor)
        Assert.Equal({LineaAries("123456789012", "X").TrimEnd(";"c), "1;2;3"}, File.ReadAllLines(Path.Combine(destino, "Centurion", "centurion.csv")))
    End Sub

    <Fact>
    Public Sub AriesEscribeUnRegistroPorAnimal()
        ' Tabla reads the first non-blank line of the table. raza(0) goes into the input and
        ' raza(1) is expected in the output, so the test holds whatever codes the table contains.
        Dim raza = Tabla("rzaries.und")
        Dim destino As String = Nothing
        Dim c = Convertir("aries.txt", {LineaAries("123456789012", raza(0))}, "Aries", destino)
        ' Worked example: date 02/03/2020 becomes 02032020, count 5 becomes 005, and birth date
        ' 01/01/2019 becomes 0119. Sex H becomes 02, and code ABC with year 2019 becomes
        ' OV#ABC2019. The crotal's last twelve digits give ES000012345678.
        Assert.Equal({"[|A0000000724000012345678|ES000012345678|02032020|005|ES123456789012|02|" & raza(1) & "|OV#ABC2019|0119|02|]"},
                     File.ReadAllLines(Path.Combine(destino, "Aries", "aries_Aries.txt")))
    End Sub

    <Fact>
    Public Sub AriesConExplotacionMalaAbreSuCorreccion()
        Dim c = Convertir("aries.txt", {LineaAries("12345678901", "X")}, "Aries")
        Assert.Equal(Color.Red, c.label1.ForeColor)
        Assert.Contains("explotación", c.label1.Text)
        Assert.Contains(c.GradientPanelXP1.Controls.Cast(Of Control)(), Function(x) x.Text = "Aceptar")
    End Sub

    <Fact>
    Public Sub AriesAndaluciaConvierteSoloElOvino()
        Dim raza = Tabla("rzarand.und")
        Dim destino As String = Nothing
        Dim linea As String = "10000000724000012345678;ES0000012345678;02/03/2020;USR;123456789012;0;" & raza(0) & ";;;01/01/2019;H;AB;2019;"
        ' The second line differs only in its sixth field, 0 becoming 1. The expected output holds
        ' one record, the one with 0.
        Dim c = Convertir("and.txt", {linea, linea.Replace(";0;", ";1;")}, "Aries    ", destino)
        Assert.Equal({"[|A0000000724000012345678|ES0000012345678|02032020|158|ES123456789012|02|" & raza(1) & "|AB2019|0119|02]"},
                     File.ReadAllLines(Path.Combine(destino, "Aries", "and_Aries.txt")))
        ' A sex other than H or M ends the run with its message and leaves no output.
        c = Convertir("sexo.txt", {linea.Replace(";H;", ";X;")}, "Aries    ", destino)
        ' This Convertir call overwrites destino with a new folder, so the file checked next is
        ' looked for only in that new folder.
        Assert.StartsWith("Error en el sexo (X)", c.label1.Text)
        Assert.False(File.Exists(Path.Combine(destino, "Aries", "sexo_Aries.txt")))
    End Sub

    <Fact>
    Public Sub LaRiojaAltasYCensoDesdeLaTablaYSuLog()
        Dim raza = Tabla("rzrio.und")
        Dim destino As String = NuevaCarpeta()
        ' Worked example: holding 1234567890 is expected as ES261234567890, and the dates lose
        ' their slashes. raza(2) in the input maps to raza(0) in the output.
        File.WriteAllLines(Path.Combine(destino, "rioja.txt"), {"724000012345678;1234567890;OVINO;02/03/2020;01/01/2019;HEMBRA;" & raza(2) & ";"})
        ' The log line supplies the census animal, with date 05/03/2020 expected as 05032020.
        File.WriteAllLines(Path.Combine(destino, "rioja log.txt"), {"724000099999999;1234567890;05/03/2020;"})
        Dim c = AbrirConversiones(AbrirPrincipal(destino), "rioja.txt")
        ' Output names start with today's date as dd-MM-yyyy, so expected paths are built from Now
        ' at run time.
        Dim salida As String = Path.Combine(destino, "La Rioja", Now.ToString("dd-MM-yyyy"))
        Ejecutar(c, "La Rioja (Altas)")
        Assert.Equal({"[W99]", "[724000012345678|ES261234567890|03|02032020|01012019|02|" & raza(0) & "]", "[W20]"}, File.ReadAllLines(salida & " Altas.txt"))
        Ejecutar(c, "La Rioja (Censo)")
        Assert.Equal({"[W99]", "[724000099999999|05032020|ES261234567890]", "[W20]"}, File.ReadAllLines(salida & " Censo.txt"))
        Ejecutar(c, "La Rioja (Censo + Altas)")
        Assert.Equal({"[W99]", "[724000099999999|05032020|ES261234567890]", "[724000012345678|02032020|ES261234567890]", "[W20]"},
                     File.ReadAllLines(salida & " Censo(1).txt"))
    End Sub

    <Fact>
    Public Sub LaRiojaCensoDesdeElLogElegido()
        Dim destino As String = Nothing
        ' The second line's holding "123" is too short, so the whole run is expected to fail.
        Dim c = Convertir("censo.txt", {"724000012345678;1234567890;02/03/2020;", "724000012345679;123;02/03/2020;"}, "La Rioja (Censo) ", destino)
        Assert.Equal(Color.Red, c.label1.ForeColor)
        Assert.Equal("Error de explotación.", c.label1.Text)
        ' Rewriting the file with only the good line and rerunning in the same window shows the
        ' converter rereads the file on each run.
        File.WriteAllLines(Path.Combine(destino, "censo.txt"), {"724000012345678;1234567890;02/03/2020;"})
        Ejecutar(c, "La Rioja (Censo) ")
        Assert.Equal({"[W99]", "[724000012345678|02032020|ES261234567890]", "[W20]"},
                     File.ReadAllLines(Path.Combine(destino, "La Rioja", Now.ToString("dd-MM-yyyy") & " Censo.txt")))
    End Sub

    <Fact>
    Public Sub CitaIviaAnnadeElChipHexadecimal()
        Dim destino As String = Nothing
        Dim c = Convertir("cita.txt", {"A1;02/03/2020;10:11:12;5;724000012345678;;"}, "CITA IVIA", destino)
        Dim linea As String = File.ReadAllLines(Path.Combine(destino, "CITA IVIA", Now.ToString("yyyy-MM-dd") & ".txt"))(0)
        ' The chip field gains the prefix 1004000, and a 16-digit hexadecimal field plus two empty
        ' fields are appended.
        Assert.Matches("^A1;02/03/2020;10:11:12;5;10040000724000012345678;[0-9A-F]{16};;;$", linea)
    End Sub

    <Fact>
    Public Sub QuesosPajareteEscribeElFicheroDelOrdeno()
        ' Deleting any earlier output at the fixed path ensures the lines read below come from
        ' this run only.
        If File.Exists("C:\Alpro\setisoin.txt") Then File.Delete("C:\Alpro\setisoin.txt")
        Dim linea As String = "1234;AB123;H;01/02/2020;HEMBRA;02/03/2020;PRENADA;;;;;;;;;;;;;;;;;"
        Dim c = Convertir("quesos.txt", {linea}, "Quesos Pajarete")
        Dim salida = File.ReadAllLines("C:\Alpro\setisoin.txt")
        Assert.Equal(3, salida.Length)
        ' The value 1234 is expected right-aligned in a fixed-width field after "VN000000", on the
        ' second of the three lines.
        Assert.StartsWith("VN000000           1234", salida(1))
        Assert.Equal("ZN", salida(2))
    End Sub

    ' CLM log layout (18 fields): bolo, ..., holding (7), species (8), ..., date (17).
    <Fact>
    Public Sub RecensoClmAgrupaPorExplotacion()
        Dim destino As String = Nothing
        ' One output file per holding, named ES plus the holding's twelve digits.
        Dim c = Convertir("clm log.txt", {"724000012345678;1;12;1;AB;ABC;H;123456789012;O;;;;01/02/2020;10:00:00;;;;02/03/2020;"}, "Recenso", destino)
        Assert.Equal({"[1|A0040000724000012345678|ES123456789012|02032020]"},
                     File.ReadAllLines(Path.Combine(destino, "Recenso CLM", "ES123456789012.txt")))
    End Sub

    <Fact>
    Public Sub RecensoClmConExplotacionMalaAbreSuCorreccion()
        ' The twelve-digit holding is replaced by a ten-digit one.
        Dim c = Convertir("clm log.txt", {"724000012345678;1;12;1;AB;ABC;H;123456789012;O;;;;01/02/2020;10:00:00;;;;02/03/2020;".Replace(";123456789012;", ";1234567890;")}, "Recenso")
        Assert.Equal(Color.Red, c.label1.ForeColor)
        Assert.Equal("Explotación no válida", c.label1.Text)
        Assert.Contains(c.GradientPanelXP1.Controls.Cast(Of Control)(), Function(x) x.Text = "Aceptar")
    End Sub

    <Fact>
    Public Sub NombrePersonalizadoSoloParaGarsanorYNoVacio()
        Dim destino As String = NuevaCarpeta()
        File.WriteAllLines(Path.Combine(destino, "garsanor.txt"), {LineaAries("123456789012", "X")})
        Dim c = AbrirConversiones(AbrirPrincipal(destino), "garsanor.txt")
        Dim garsanor As ListViewItem = c.L_conversores.Items.Cast(Of ListViewItem)().First(Function(i) i.Text = "GARSANOR")
        garsanor.Selected = True
        ' Clicking the list with GARSANOR selected is expected to show the custom-name controls.
        Pulsar(c.L_conversores)
        Assert.True(c.radioCustom.Visible And c.txtNombre.Visible)
        c.radioCustom.Checked = True
        ' Custom naming with txtNombre left empty is expected to stop the run before any output
        ' folder is created.
        Ejecutar(c, "GARSANOR")
        Assert.Equal(Color.Red, c.label1.ForeColor)
        Assert.Equal("Escribir un nombre válido", c.label1.Text)
        Assert.False(Directory.Exists(Path.Combine(destino, "GARSANOR")))
        c.L_conversores.SelectedItems.Clear()
        ' Selecting another converter hides the controls again and returns the choice to
        ' radioAuto.
        c.L_conversores.Items.Cast(Of ListViewItem)().First(Function(i) i.Text = "Word").Selected = True
        Pulsar(c.L_conversores)
        Assert.False(c.radioCustom.Visible Or c.txtNombre.Visible)
        Assert.True(c.radioAuto.Checked)
    End Sub

    <Fact>
    Public Sub GalberexLlenaLaPlantillaDeGestion()
        ' Each case pairs the data lines with the label to run. Both labels write to the same
        ' folder, named by date.
        For Each caso In {({"123456789012345;CROTAL;NOMBRE;01/02/20;X;02/03/20;A;03/04/20;B;04/05/20;"}, "Galberex"),
                          ({"123456789012345;C;N;01/02/20;;;;;;;;;;;;;;;"}, "Galberex2")}
            Dim destino As String = Nothing
            Dim c = Convertir("gal.txt", caso.Item1, caso.Item2, destino)
            Assert.Equal(Color.Blue, c.label1.ForeColor)
            ' The folder name Gallebex is spelled as the converter is expected to write it.
            Dim libro As New NPOI.HSSF.UserModel.HSSFWorkbook(File.OpenRead(Path.Combine(destino, "Gallebex", Now.ToString("dd-MM-yyyy") & ".xls")))
            ' The data is expected from sheet row 2, below two leading rows, with its first and
            ' fourth fields in columns 0 and 3.
            Assert.Equal("123456789012345", libro.GetSheetAt(0).GetRow(2).GetCell(0).ToString)
            Assert.Equal("01/02/20", libro.GetSheetAt(0).GetRow(2).GetCell(3).ToString)
        Next
    End Sub

    ' The workbooks these converters only show: the first grid of the last window shown.
    Private Shared Function Rejilla() As DataGridView
        Dim ventana As Form = Application.OpenForms.Cast(Of Form)().Last(Function(f) f.GetType.Name = "VentanaLibro")
        ' Assumes the window's first control is a TabControl whose first page's first control is
        ' the grid.
        Return CType(ventana.Controls(0), TabControl).TabPages(0).Controls(0)
    End Function

    <Fact>
    Public Sub IsaganMuestraElLibroConSuCabecera()
        ' The "M" field is followed by 24 separators, filling the layout.
        Dim c = Convertir("isagan.txt", {"724000012345678;2;M" & New String(";"c, 24)}, "ISAGAN")
        Assert.Equal(Color.Blue, c.label1.ForeColor)
        ' Grid row 0 holds the header, so the record itself is on row 1.
        Assert.Equal("EID", Rejilla().Rows(0).Cells(0).Value)
        Assert.Equal("724000012345678", Rejilla().Rows(1).Cells(0).Value)
        Assert.Equal("M", Rejilla().Rows(1).Cells(2).Value)
    End Sub

    ' The lambs come from the companion "<name> log.txt", found beside the file in a destino with capitals.
    <Theory>
    <InlineData("partos.txt", "partos log.txt")>
    <InlineData("PARTOS.TXT", "PARTOS log.txt")>
    Public Sub CydaRenPartosLeeLosCorderosDeSuLog(ByVal fichero As String, ByVal log As String)
        Dim destino As String = NuevaCarpeta()
        File.WriteAllLines(Path.Combine(destino, fichero), {"724000012345678;ABC;01/03/2024;;1;"})
        File.WriteAllLines(Path.Combine(destino, log), {"724000012345678;S;ES0123;H;N;"})
        Dim c = AbrirConversiones(AbrirPrincipal(destino), fichero)
        Ejecutar(c, "CydaRen (Partos)")
        Assert.Equal(Color.Blue, c.label1.ForeColor)
        ' The lamb's ES0123 from the log's third field is expected in grid column 4 for both
        ' lowercase and uppercase names.
        Assert.Equal("ES0123", Rejilla().Rows(1).Cells(4).Value)
    End Sub

    <Fact>
    Public Sub ElvizoSeparaUnLibroPorTarea()
        Dim c = Convertir("elvizo.txt", {"724000012345678;1;01/02/2020;02/03/2020;;;;;;;"}, "Elvizo")
        Assert.Equal(Color.Blue, c.label1.ForeColor)
        ' One input line is expected to give two tasks, one per date.
        Assert.Equal("Proceso finalizado." & vbCrLf & "Líneas procesadas: 1" & vbCrLf & "Total tareas: 2", c.label1.Text)
        ' The second date of the line is expected in column 2 of row 1.
        Assert.Equal("02/03/2020", Rejilla().Rows(1).Cells(2).Value)
    End Sub

    ' Every cell text of a saved workbook.
    Private Shared Function Textos(ByVal fichero As String) As List(Of String)
        Dim libro As New NPOI.HSSF.UserModel.HSSFWorkbook(File.OpenRead(fichero))
        Dim lista As New List(Of String)
        For h As Integer = 0 To libro.NumberOfSheets - 1
            For Each fila As NPOI.SS.UserModel.IRow In libro.GetSheetAt(h)
                ' Every cell of every sheet is flattened into one list, so the Contains checks
                ' ignore cell positions.
                lista.AddRange(fila.Cells.Select(Function(x) x.ToString))
            Next
        Next
        Return lista
    End Function

    <Fact>
    Public Sub SaneamientoYPerdidasClmPorExplotacion()
        Dim destino As String = Nothing
        Dim c = Convertir("san log.txt", {"724000012345678;1;12;1;AB;ABC;H;123456789012;O;;;;01/02/2020;10:00:00;;;;02/03/2020;"}, "Saneamiento", destino)
        ' The listing is named by species and holding, O_ plus the ES holding.
        Dim listado = Textos(Path.Combine(destino, "Saneamiento CLM", "O_ES123456789012.xls"))
        Assert.Contains("ES123456789012", listado)
        Assert.Contains("ES000012345678", listado)
        ' The second label runs on the same log in the same window, and its file is named by
        ' holding and today's date.
        Ejecutar(c, "Informe pérdidas")
        Dim perdidas = Textos(Path.Combine(destino, "Pérdidas CLM", "ES123456789012 " & Now.ToString("dd-MM-yyyy") & ".xls"))
        Assert.Contains("724000012345678", perdidas)
        Assert.Contains("ABC", perdidas)
    End Sub

    ' Two holdings give two listings: their folder is shown and the converter's message ends the run.
    <Fact>
    Public Sub SaneamientoClmDeDosExplotacionesMuestraSuCarpeta()
        Dim destino As String = Nothing
        Dim c = AbrirClm("724000012345678;1;12;;;;H;450010000001;O;+;-;01/02/2020;;;;;;", destino)
        ' The added animal has a second holding and species C, giving one listing per holding.
        File.AppendAllLines(Path.Combine(destino, "sig log.txt"), {"724000012345679;1;;7;;;M;450020000002;C;-;-;01/02/2020;;;;;;"})
        Ejecutar(c, "Saneamiento CLM ")
        Assert.Equal("Proceso finalizado correctamente." & vbCrLf & "Listados generados = 2" & vbCrLf & "Total animales = 2", c.label1.Text)
        ' Each listing is named by holding and species, with O shown as Ovino and C as Caprino,
        ' and a VentanaRuta window lists both names.
        Assert.Contains(Application.OpenForms.OfType(Of SustitutoEscritorio.VentanaRuta)(), Function(v) v.Contenido.Lines.SequenceEqual({"ES450010000001 - Ovino.xls", "ES450020000002 - Caprino.xls"}))
    End Sub

    ' A SIGCA table and its log in no known log layout: the "CLM ..." labels read the log.
    Private Shared Function AbrirClm(ByVal log As String, ByRef destino As String) As universal.conversiones
        destino = NuevaCarpeta()
        ' sig.txt holds the table. Its companion log, sig log.txt, is the file the labels read
        ' once sig.txt is chosen.
        File.WriteAllLines(Path.Combine(destino, "sig.txt"), {"10000000724000012345678;O;H;NOMBRE;APELLIDO;ABC;123456789012;01/02/2020;02/03/2020;"})
        File.WriteAllLines(Path.Combine(destino, "sig log.txt"), {log})
        Return AbrirConversiones(AbrirPrincipal(destino), "sig.txt")
    End Function

    <Fact>
    Public Sub ClmRecensoDelLogPorExplotacion()
        Dim destino As String = Nothing
        ' The holding is the sixth field and the year the sixteenth; the year 2019 appears
        ' unchanged in the record.
        Dim c = AbrirClm("724000012345678;XX;;;;123456789012;O;;;;;;;;;2019;", destino)
        Ejecutar(c, "CLM Recenso ")
        Assert.Equal({"[1|A0040000724000012345678|ES123456789012|2019]"}, File.ReadAllLines(Path.Combine(destino, "Recenso CLM", "ES123456789012.txt")))
    End Sub

    ' Each holding gets its own listing from the one Excel; a short line stops the run with its error.
    <Fact>
    Public Sub ClmSaneamientoHaceUnListadoPorExplotacion()
        Dim destino As String = Nothing
        Dim c = AbrirClm("724000012345678;1;;;;123456789012;O;;;;;;;;;2019;", destino)
        File.AppendAllLines(Path.Combine(destino, "sig log.txt"), {"724000012345679;2;;;;210987654321;C;;;;;;;;;2019;"})
        Ejecutar(c, "CLM Saneamiento ")
        Assert.Equal(Color.Blue, c.label1.ForeColor)
        ' OrderBy makes the comparison independent of the order GetFiles returns.
        Assert.Equal({"ES123456789012.xls", "ES210987654321.xls"}, Directory.GetFiles(Path.Combine(destino, "Saneamiento CLM")).Select(Function(f) Path.GetFileName(f)).OrderBy(Function(f) f))
        ' A two-field line is expected to fail the whole run with a Red label and add no third
        ' listing.
        File.AppendAllLines(Path.Combine(destino, "sig log.txt"), {"724000012345680;3;"})
        Ejecutar(c, "CLM Saneamiento ")
        Assert.Equal(Color.Red, c.label1.ForeColor)
        Assert.Equal(2, Directory.GetFiles(Path.Combine(destino, "Saneamiento CLM")).Length)
    End Sub

    <Fact>
    Public Sub ClmSaneamientoConExplotacionMalaAbreSuCorreccion()
        Dim destino As String = Nothing
        ' The ten-digit holding is expected to open the holding correction.
        Dim c = AbrirClm("724000012345678;XX;;;;1234567890;O;;;;;;;;;2019;", destino)
        Ejecutar(c, "CLM Saneamiento ")
        Assert.Equal(Color.Red, c.label1.ForeColor)
        Assert.Equal("Explotación no válida", c.label1.Text)
        Assert.Contains(c.GradientPanelXP1.Controls.Cast(Of Control)(), Function(x) x.Text = "Aceptar")
    End Sub

    <Fact>
    Public Sub CalPrivarelCorrigeLaMarcaOficialYReconvierte()
        Dim destino As String = Nothing
        Dim c = Convertir("cal.txt", {"724000012345678;01/02/2020;ABC;OVINO;HEMBRA;7;1;"}, "Saneamiento Cal Privarel", destino)
        Assert.Equal("Error en código de MARCA OFICIAL. (Línea: 1)", c.label1.Text)
        Assert.Contains(c.GradientPanelXP1.Controls.Cast(Of Control)(), Function(x) x.Text = "Introduzca una marca oficial válida.")
        ' txtNombre is another TextBox in the same panel, so it is excluded when finding the
        ' correction box.
        c.GradientPanelXP1.Controls.OfType(Of TextBox)().First(Function(x) x IsNot c.txtNombre).Text = "ABCDEF"
        Pulsar(c.GradientPanelXP1.Controls.Cast(Of Control)().First(Function(x) x.Text = "Aceptar"))
        ' Aceptar alone is expected to write the mark back into cal.txt and rerun the conversion,
        ' with no second Ejecutar.
        Assert.Equal("724000012345678;01/02/2020;ABCDEF;OVINO;HEMBRA;7;1;", File.ReadAllLines(Path.Combine(destino, "cal.txt"))(0))
        ' Single requires exactly one output file. In the second line, date 01/02/2020 becomes
        ' 01022020, 7 becomes 0007 and HEMBRA becomes H.
        Assert.Equal("ABCDEF|01022020|8|0007|ES000012345678|H|OVINO|ES000012345678", File.ReadAllLines(Directory.GetFiles(Path.Combine(destino, "Saneamiento")).Single())(1))
    End Sub

End Class

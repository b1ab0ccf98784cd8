' Converters' outputs on good input, each run from
' the conversions window on a data file in the layout Form1 offers its label for.
Imports NPOI.HSSF.UserModel

Public Class ConversoresSalidasTests

    ''' <summary>
    ''' The two chips differ only in their last digit.
    ''' </summary>
    Private Const Chip As String = "10000000724000012345678"
    Private Const Chip2 As String = "10000000724000012345679"

    ' The only .xls file in destino's subfolder carpeta: cell (fila, columna), 0-based, of sheet hoja.
    Private Shared Function Celda(ByVal destino As String, ByVal carpeta As String, ByVal hoja As Integer, ByVal fila As Integer, ByVal columna As Integer) As String
        ' Single fails the test when the folder holds no workbook or holds more than one.
        Using fs As FileStream = File.OpenRead(Directory.GetFiles(Path.Combine(destino, carpeta), "*.xls").Single)
            ' The workbook is read with NPOI, which needs no Excel, and the cell is compared as
            ' text.
            Return New HSSFWorkbook(fs).GetSheetAt(hoja).GetRow(fila).GetCell(columna).ToString
        End Using
    End Function

    <Fact>
    Public Sub LosLibrosSeGuardanDentroDeDestino()
        Dim destino As String = Nothing
        ' C. Valenciana, first log layout: the book, then the reading.
        Dim c = Convertir("val.txt", {"724000012345678;A;X;OV;1;01/02/2020;H;RZ;123456789012;7;02/03/2020;R;03/03/2020;1;N;04/03/2020;123456789012;Cordero;"}, "Libro explotación (C. Valenciana)", destino)
        ' Ejecutar runs a second converter on the same window and data file, so the book and the
        ' reading end up side by side.
        Ejecutar(c, "Lectura (C. Valenciana)")
        ' Both workbooks sit in RIIAOC under the same destino.
        Assert.Equal(2, Directory.GetFiles(Path.Combine(destino, "RIIAOC"), "*.xls").Length)
        ' Second log layout: the new reading.
        Convertir("val.txt", {"724000012345678;A;1;OV;1;01/02/2020;H;RZ;123456789012;02/03/2020;obs;R;03/03/2020;1;N;04/03/2020;123456789012;Cordero;1;A;"}, "Lectura(C. Valenciana) ", destino)
        ' Row 1, column 1 of the new reading holds field 9 of the line, 02/03/2020.
        Assert.Equal("02/03/2020", Celda(destino, "RIIAOC", 0, 1, 1))
        Convertir("assaf.txt", {"P1;AB123;MACHO;01/02/2019;AB100;AB200;" & Chip & ";02/03/2020;NORMAL;"}, "Libro Assaf", destino)
        ' The Assaf converter writes the code AB123 with a space, as "AB 123".
        Assert.Equal("AB 123", Celda(destino, "Assaf", 0, 1, 1))
    End Sub

    ' C. Valenciana: a second caprine census of the day keeps the first; a book with no rows is not made.
    <Fact>
    Public Sub ValencianaCensoNoPisaYLibroSinFilasNoSeHace()
        Dim destino As String = Nothing
        Dim c = Convertir("val.txt", {"724000012345678;A;1;OV;1;01/02/2020;H;RZ;123456789012;02/03/2020;obs;R;03/03/2020;1;N;04/03/2020;123456789012;Cordero;1;A;"}, "Censo(C. Valenciana) ", destino)
        ' The same census is run a second time on the same day.
        Ejecutar(c, "Censo(C. Valenciana) ")
        ' Two files match the farm's pattern, so the second run took a new name rather than
        ' writing over the first.
        Assert.Equal(2, Directory.GetFiles(Path.Combine(destino, "Censo Valencia"), "CENS_C_ES123456789012_*.txt").Length)
        ' In the first log layout, field 12 is now empty, and the run puts no line in the book.
        c = Convertir("val.txt", {"724000012345678;A;X;OV;1;01/02/2020;H;RZ;123456789012;7;02/03/2020;R;;1;N;04/03/2020;123456789012;Cordero;"}, "Libro explotación (C. Valenciana)", destino)
        Assert.EndsWith("Líneas en el libro: 0", c.label1.Text)
        ' With no lines, not even the RIIAOC folder is made.
        Assert.False(Directory.Exists(Path.Combine(destino, "RIIAOC")))
    End Sub

    <Fact>
    Public Sub ExtremaduraEscribeLaRazaDeLasEspecies0Y1()
        Dim destino As String = Nothing
        ' Species 0 carries its breed in field 3 and species 1 in field 4. Each breed is the first
        ' value of the table row Tabla returns.
        Convertir("ext.txt", {Chip & ";123456789;0;" & Tabla("rzexto.und")(0) & ";;H;01/01/2019;02/03/2020;BOLO;",
                              Chip & ";123456789;1;;" & Tabla("rzextc.und")(0) & ";M;01/01/2019;02/03/2020;BOLO;"}, "Identificación Extremadura ", destino)
        ' Every expected line starts with "[A", then the chip without its first digit, then the
        ' farm.
        Dim a As String = "[A" & Chip.Substring(1) & "|123456789|"
        ' Species 0 and 1 are written as 2 and 3, and each breed as the second value of its table
        ' row. Dates are written as ddMMyyyy and BOLO as 02.
        Assert.Equal({a & "2|" & Tabla("rzexto.und")(1) & "||H|01012019|02032020|02]", a & "3||" & Tabla("rzextc.und")(1) & "|M|01012019|02032020|02]"},
                     File.ReadAllLines(Path.Combine(destino, "Extremadura", "ext.txt")))
    End Sub

    <Fact>
    Public Sub IsagriRGNombraAlCompradorYOfreceLosCorderos()
        Dim destino As String = Nothing
        Convertir("isagri.txt", {"724012345678901;1;A;01/01/2019;OVINO;VET;1;01/01/2019;;02/03/2020;CENTRAL;12345;;;"}, "ISAGRI(RG)", destino)
        ' The identifier 724012345678901 comes out as ES012345678901 and the buyer CENTRAL as
        ' CARNICERIA CENTRAL. Skip(1) leaves out the file's first line, and the file name carries
        ' today's date.
        Assert.Equal({"ES012345678901;;;;02/03/2020;Venta matadero;CARNICERIA CENTRAL;12345;;"},
                     File.ReadAllLines(Path.Combine(destino, "ISAGRI", "Salidas Ovino_" & Now.ToString("dd_MM_yy") & ".txt")).Skip(1))
        Dim c = Convertir("corderos.txt", {"724012345678901;A;1;01/01/2019;CAPRINO;VET;H;;;;;"}, "ISAGRI(RG-Corderos)")
        ' The lamb layout ends with this message.
        Assert.StartsWith("El proceso ha finalizado.", c.label1.Text)
    End Sub

    ' SAT Garbetix: the export's closing blank line is no record, and the book of entries is made.
    <Fact>
    Public Sub GarbetixHaceElLibroDeAltas()
        Dim destino As String = Nothing
        ' This makes 43 fields with only the identifier and field 6 set. The rest are Nothing and
        ' join as empty.
        Dim campos(42) As String
        campos(0) = "724000012345678"
        campos(6) = "02/03/2020"
        ' The empty second element stands for the blank line that closes the export.
        Convertir("garbetix.txt", {String.Join(";", campos), ""}, "SAT Garbetix", destino)
        ' Single passes only when exactly one workbook was made in today's dd_MM_yyyy folder.
        Assert.Single(Directory.GetFiles(Path.Combine(destino, "SAT Garbetix", Now.ToString("dd_MM_yyyy")), "*.xls"))
    End Sub

    ' DORRATOR CARNE: only the lists that have lines make a workbook.
    <Fact>
    Public Sub DorratorCarneSoloHaceLosLibrosConDatos()
        ' The data file and its " log" companion are written by hand in a fresh folder. The log
        ' here has no lines.
        Dim destino As String = NuevaCarpeta()
        File.WriteAllLines(Path.Combine(destino, "carne.txt"), {"724000012345678;ES1;;;;H;MUERTE;01/02/2020;;;S;;;;"})
        File.WriteAllLines(Path.Combine(destino, "carne log.txt"), {})
        ' AbrirPrincipal opens the main window on destino, and AbrirConversiones opens the
        ' conversions window on carne.txt.
        Dim c = AbrirConversiones(AbrirPrincipal(destino), "carne.txt")
        Ejecutar(c, "DORRATOR CARNE")
        ' The label counts the workbooks made, which is one.
        Assert.EndsWith("Total archivos: 1", c.label1.Text)
        ' The only file in today's folder is Bajas.xls, made from the single line.
        Assert.Equal({"Bajas.xls"}, Directory.GetFiles(Path.Combine(destino, "Carne", Now.ToString("dd-MM-yyyy"))).Select(Function(f) Path.GetFileName(f)))
    End Sub

    <Fact>
    Public Sub LosLibrosLlevanSuUltimaColumna()
        ' Meldedor NUEVO4: the 16th field, a date, in column Q.
        Dim destino As String = Nothing
        Convertir("meldedor.txt", {"724000012345678;2020;MEN;1;;;;;;;;;;;;02/03/2021;"}, "Meldedor NUEVO4", destino)
        ' NPOI indices count from 0, so row 4, column 16 is cell Q5 in Excel terms.
        Assert.Equal("02/03/2021", Celda(destino, "Meldedor", 0, 4, 16))
        ' Agrupación WELRATO 2: the log's sale date, its 23rd field, on the second sheet.
        destino = NuevaCarpeta()
        File.WriteAllLines(Path.Combine(destino, "welrato.txt"), {"724000012345678;obs;1;1;01/03/2024;3;;;;;;;"})
        ' Twenty-two semicolons after the identifier put the date in field 22, the 23rd field.
        File.WriteAllLines(Path.Combine(destino, "welrato log.txt"), {"724000012345679" & New String(";"c, 22) & "05/06/2024;"})
        Ejecutar(AbrirConversiones(AbrirPrincipal(destino), "welrato.txt"), "Agrupación WELRATO 2")
        ' Sheet 1 is the second sheet, and the date sits in column 22 of its first data row.
        Assert.Equal("05/06/2024", Celda(destino, "Agrupación WELRATO", 1, 1, 22))
    End Sub

    <Fact>
    Public Sub OrdenoGalnetiaSoloOrdenosEscribeLosOrdenosALaMismaHora()
        Dim destino As String = Nothing
        ' Two animals are milked at the same time on different lines, L1 and L2.
        Convertir("galnetia.txt", {Chip & ";L1;01/03/2024;07:30:00;4500;12;", Chip2 & ";L2;01/03/2024;07:30:00;3000;10;"}, "Ordeño GALNETIA(Solo ordeños)", destino)
        ' Both milkings are written. The second one at the same time is not dropped.
        Assert.Equal({"[|A|A" & Chip.Substring(1) & "|20240301|073000|L1|4,50|12|.|.|.|.|.|.|.|]",
                      "[|A|A" & Chip2.Substring(1) & "|20240301|073000|L2|3,00|10|.|.|.|.|.|.|.|]"},
                     File.ReadAllLines(Path.Combine(destino, "Ordeño", "galnetia_Ordeño.txt")))
    End Sub

    <Fact>
    Public Sub LaEtiquetaDiceElResultado()
        ' ARIES with a breed not in its table: the error, not an empty label.
        Dialogos.AlAbrirse(Of universal.ValoresAries6)(Sub(f)
                                                           ' Typing the farm and pressing Aceptar lets the run
                                                           ' reach the breed check.
                                                           f.txtExplotacion.Text = "123456789012"
                                                           Pulsar(f.cmdAceptar)
                                                       End Sub)
        Dim c = Convertir("aries6.txt", {Chip & ";1234;5;02;NOEXISTE;ABC;2019;01/01/2019;H;"}, "ARIES")
        ' The label must name the bad breed instead of being left empty.
        Assert.Contains("NOEXISTE", c.label1.Text)
        ' Cárnicas Welvalin: the file's lines, not the last farm's.
        c = Convertir("carnicas.txt", {"724000012345678;01/03/2024;Juan;ES1;", "724000012345679;01/03/2024;Juan;ES1;", "724000012345670;01/03/2024;Ana;ES2;"}, "Cárnicas Welvalin")
        ' Three lines cover two farms, and the count is 3, not the one line of the last farm, ES2.
        Assert.EndsWith("Líneas procesadas : 3", c.label1.Text)
    End Sub

    <Fact>
    Public Sub AndaluciaMestizoConservaLaColumnaCebo()
        Dim destino As String = Nothing
        ' The breed NOEXISTE stops the run on the breed correction screen.
        Dim c = Convertir("andalucia.txt", {Chip & ";ES0000012345678;02/03/2020;12345678Z;040130000001;0;NOEXISTE;;B;01/01/2019;H;AB;2019;"}, "Identificación Andalucia", destino)
        ' The breed's correction screen: a mixed breed, which opens the mixed-breed dialog.
        Dialogos.AlAbrirse(Of universal.F_AndaluciaMestizo)(Sub(f) Pulsar(f.cmdAceptar))
        ' Corregir returns the control the value went into, which for the breed is a ComboBox. The
        ' mixed-breed handler has to be registered before this call because the dialog opens
        ' during the correction.
        Assert.IsType(Of ComboBox)(Corregir(c, "CTO. MESTIZO"))
        ' The output's first line, its header, still ends with the Cebo column after Sexo.
        Assert.EndsWith(";Sexo;Cebo;", File.ReadLines(Directory.GetFiles(Path.Combine(destino, "Andalucia")).Single).First)
    End Sub

    <Fact>
    Public Sub ProgramaQueSoloCortaColumnasDejaLosDatos()
        ' The label passed to Convertir is the program file's name.
        Dim programa As String = Path.Combine(Carpeta, "programas", "corte.une")
        ' The program's line asks for fields 1 and 4, counted from 1, and a txt output.
        File.WriteAllLines(programa, {"cols;1,4;;txt;;;"})
        Try
            Dim destino As String = Nothing
            Convertir("carnicas.txt", {"724000012345678;01/03/2024;Juan;ES1;"}, "corte.une", destino)
            ' The data file is left as it was.
            Assert.Equal({"724000012345678;01/03/2024;Juan;ES1;"}, File.ReadAllLines(Path.Combine(destino, "carnicas.txt")))
            ' The cut copy, named with "_cols", keeps the identifier and the farm, fields 1 and 4.
            Assert.Equal({"724000012345678;ES1;"}, File.ReadAllLines(Path.Combine(destino, "carnicas_cols.txt")))
        Finally
            ' The program is deleted even when an assertion fails, so it is not offered to other
            ' tests.
            File.Delete(programa)
        End Try
    End Sub

    ' A spreadsheet that can't be saved (a folder holds its name) keeps the cut text file.
    <Fact>
    Public Sub ProgramaQueNoPuedeGuardarElLibroDejaElTexto()
        Dim programa As String = Path.Combine(Carpeta, "programas", "libro.une")
        ' This is the same cut, with xls output.
        File.WriteAllLines(programa, {"cols;1,4;;xls;;;"})
        Try
            Dim destino As String = NuevaCarpeta()
            ' A folder with the workbook's name makes the save fail.
            Directory.CreateDirectory(Path.Combine(destino, "carnicas_cols.xls"))
            File.WriteAllLines(Path.Combine(destino, "carnicas.txt"), {"724000012345678;01/03/2024;Juan;ES1;"})
            Dim c = AbrirConversiones(AbrirPrincipal(destino), "carnicas.txt")
            Ejecutar(c, "libro.une")
            ' The label reports only the failed export.
            Assert.Equal("No se ha podido completar la exportación a Excel.", c.label1.Text)
            ' The cut text written before the workbook is still there.
            Assert.Equal({"724000012345678;ES1;"}, File.ReadAllLines(Path.Combine(destino, "carnicas_cols.txt")))
        Finally
            File.Delete(programa)
        End Try
    End Sub

End Class

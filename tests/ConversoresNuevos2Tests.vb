' Farm tasks, ALNOZA, nurse ewes, Meldedor and Galnetia milking, each run from the conversions
' window on a data file in the layout Form1 offers its label for.
Public Class ConversoresNuevos2Tests

    ''' <summary>
    ''' The two chips differ only in their last digit, so each output line shows which input line it
    ''' came from.
    ''' </summary>
    Private Const Chip1 As String = "12345678901234567890123"
    Private Const Chip2 As String = "12345678901234567890124"

    ' SIGCA-CLM farm tasks: 18 fields (19 with the alarm digit after the microchip).
    Private Function LineasTareas(ByVal alarma As Boolean) As String()
        ' Fields 2 to 9 carry task 1, fields 10 and 11 task 2, field 12 task 3, and fields 16 and
        ' 17 task 7. Fields 13 to 15 are empty in both lines.
        Dim l1() As String = {Chip1, "ES001", "01/03/2024", "2", "000101", "M", "000102", "H", "", "", "15/10/2023", "000777", "", "", "", "", "20/05/2024", "LOTE1"}
        ' The second animal has only field 12 filled, so it shows up in task 3 alone.
        Dim l2() As String = {Chip2, "ES002", "", "", "", "", "", "", "", "", "", "", "05/06/2024", "", "", "", "", ""}
        Dim lineas As New List(Of String)
        For Each l() As String In {l1, l2}
            Dim campos As New List(Of String)(l)
            ' Is compares references, so the alarm "1" goes on the first animal only and the
            ' second gets an empty field. Either way every later field moves one place right.
            If alarma Then campos.Insert(1, If(l Is l1, "1", ""))
            lineas.Add(String.Join(";", campos) & ";")
        Next
        Return lineas.ToArray
    End Function

    Private Function Tareas(ByVal etiqueta As String, ByVal alarma As Boolean) As String
        Dim destino As String = Nothing
        Convertir("tareas.txt", LineasTareas(alarma), etiqueta, destino)
        ' The converter's files are expected in a folder named for today, as dd-MM-yyyy, inside
        ' destino.
        Return Path.Combine(destino, Today.ToString("dd-MM-yyyy"))
    End Function

    <Fact>
    Public Sub TareasDeGranjaSeparadoEscribeUnFicheroPorTarea()
        Dim carpeta As String = Tareas("Tareas de Granja(Separado)", False)
        ' Only tasks with data in some line get a file, which makes four here. The names are
        ' sorted because GetFiles gives no set order.
        Assert.Equal({"tareas_Tarea1_1.txt", "tareas_Tarea2_1.txt", "tareas_Tarea3_1.txt", "tareas_Tarea7_1.txt"},
                     Directory.GetFiles(carpeta).Select(Function(f) Path.GetFileName(f)).OrderBy(Function(f) f).ToArray)
        ' Task 1 keeps chip and farm followed by fields 2 to 9. The two empty fields end the line
        ' as ";;".
        Assert.Equal({Chip1 & ";ES001;01/03/2024;2;000101;M;000102;H;;"}, File.ReadAllLines(Path.Combine(carpeta, "tareas_Tarea1_1.txt")))
        Assert.Equal({Chip1 & ";ES001;15/10/2023;000777"}, File.ReadAllLines(Path.Combine(carpeta, "tareas_Tarea2_1.txt")))
        Assert.Equal({Chip2 & ";ES002;05/06/2024"}, File.ReadAllLines(Path.Combine(carpeta, "tareas_Tarea3_1.txt")))
        Assert.Equal({Chip1 & ";ES001;20/05/2024;LOTE1"}, File.ReadAllLines(Path.Combine(carpeta, "tareas_Tarea7_1.txt")))
    End Sub

    <Fact>
    Public Sub TareasDeGranjaEscribeTodasLasTareasEnUnFichero()
        Dim carpeta As String = Tareas("Tareas de Granja", False)
        ' The single file puts "Tarea N" after the farm and lists lines by task. That places the
        ' second animal's task 3 between the first animal's tasks 2 and 7.
        Assert.Equal({Chip1 & ";ES001;Tarea 1;01/03/2024;2;000101;M;000102;H;;",
                      Chip1 & ";ES001;Tarea 2;15/10/2023;000777",
                      Chip2 & ";ES002;Tarea 3;05/06/2024",
                      Chip1 & ";ES001;Tarea 7;20/05/2024;LOTE1"}, File.ReadAllLines(Path.Combine(carpeta, "tareas_Tareas_1.txt")))
    End Sub

    <Fact>
    Public Sub TareasDeGranjaConAlarmasLlevaLaAlarma()
        ' The trailing space in the label picks the layout with the alarm, which is written
        ' between the farm and the task name.
        Dim carpeta As String = Tareas("Tareas de Granja ", True)
        Dim lineas() As String = File.ReadAllLines(Path.Combine(carpeta, "tareas_Tareas_1.txt"))
        Assert.Equal(Chip1 & ";ES001;1;Tarea 1;01/03/2024;2;000101;M;000102;H;;", lineas(0))
        ' The second animal's empty alarm leaves two semicolons before "Tarea 3".
        Assert.Equal(Chip2 & ";ES002;;Tarea 3;05/06/2024", lineas(2))
    End Sub

    <Fact>
    Public Sub TareasDeGranjaSeparadoConAlarmasLlevaLaAlarma()
        Dim carpeta As String = Tareas("Tareas de Granja(Separado) ", True)
        Assert.Equal({Chip1 & ";ES001;1;20/05/2024;LOTE1"}, File.ReadAllLines(Path.Combine(carpeta, "tareas_Tarea7_1.txt")))
        ' The alarm adds a column but no file, so there are still four.
        Assert.Equal(4, Directory.GetFiles(carpeta).Length)
    End Sub

    ' ALNOZA: identifier; official mark; tube; sex; species; loss; date.
    Private ReadOnly lineasAlnoza() As String = {"724098765432101;ABC123;0012;H;OV;0;01/02/2024;", "724098765432102;ABC123;;M;OV;2;01/02/2024;"}

    <Fact>
    Public Sub AlnozaSangreEscribeLosAnimalesConTubo()
        Dim destino As String = Nothing
        Convertir("alnoza.txt", lineasAlnoza, "ALNOZA - Sangre", destino)
        ' The name has a suffix after "Sangre_", so the pattern plus Single finds the one file.
        Dim fichero As String = Directory.GetFiles(Path.Combine(destino, "ALNOZA"), "Sangre_*.txt").Single
        ' Only the first animal has a tube, 0012, so the second is left out. Sex, species and loss
        ' are not written, and "|" separates the fields.
        Assert.Equal({"IDENTIFICACION|MARCA OFICIAL|NUM TUBO|FECHA", "724098765432101|ABC123|0012|01/02/2024"}, File.ReadAllLines(fichero))
    End Sub

    <Fact>
    Public Sub AlnozaPerdidasSinPerdidasAvisaEnRojo()
        ' Only the first animal is given, and its loss field is 0.
        Dim c As universal.conversiones = Convertir("alnoza.txt", {lineasAlnoza(0)}, "ALNOZA - Pérdidas")
        Assert.Equal(Drawing.Color.Red, c.label1.ForeColor)
        Assert.StartsWith("No hay registros de pérdidas.", c.label1.Text)
    End Sub

    <Fact>
    Public Sub NodrizasListaLosCorderosDeCadaNodriza()
        ' One nurse, 1001, with two lambs, 501 and 502, each with its own date and time. Ten empty
        ' three-field lamb slots follow.
        Dim linea As String = "1001;501;01/03/2024;08:00:00;502;01/03/2024;08:05:00;" & String.Concat(Enumerable.Repeat(";;;", 10))
        Dim c As universal.conversiones = Convertir("nodrizas.txt", {linea}, "Nodrizas")
        ' The label text is the failure message, so a wrong colour shows what the run reported.
        Assert.True(c.label1.ForeColor = Drawing.Color.Blue, c.label1.Text)
        Assert.EndsWith("Corderos: 2", c.label1.Text)
        ' The workbook Excel shows: one sheet, one row per lamb under the headers.
        Dim ventana As Form = Application.OpenForms.Cast(Of Form)().Last(Function(f) f.GetType().Name = "VentanaLibro")
        Dim pagina As TabPage = ventana.Controls.OfType(Of TabControl)().Single().TabPages(0)
        Assert.Equal("Nodrizas", pagina.Text)
        ' The header row and the data rows are read the same way, as their first two cells joined
        ' with "|".
        Dim filas = pagina.Controls.OfType(Of DataGridView)().Single().Rows.Cast(Of DataGridViewRow)().Select(Function(r) r.Cells(0).Value & "|" & r.Cells(1).Value).ToArray
        Assert.Equal({"Nodriza|Cordero", "1001|501", "1001|502"}, filas)
    End Sub

    <Fact>
    Public Sub MeldedorRellenaLaPlantillaDeMeldedorII()
        ' Fields 0 to 43; field 15 (procedencia) and field 18 (transfer date) move in Meldedor II's order.
        Dim campos(43) As String
        For i As Integer = 0 To 43 : campos(i) = "" : Next
        campos(0) = "724000012345678" : campos(1) = "01/02/2020" : campos(2) = "MEN" : campos(3) = "1"
        ' "Azul/Am" is expected expanded to "Azul/Amarillo", and "sur" is expected in capitals.
        campos(5) = "Azul/Am" : campos(11) = "ES123456" : campos(15) = "sur" : campos(18) = "03/04/2021"
        Dim destino As String = Nothing
        Dim c As universal.conversiones = Convertir("meldedor.txt", {String.Join(";", campos) & ";"}, "Meldedor", destino)
        Assert.True(c.label1.ForeColor = Drawing.Color.Blue, c.label1.Text)
        ' The workbook is opened through Excel's automation object, late bound. Its rows and
        ' columns count from 1, and row 4 holds the animal.
        Dim libro As Object = CreateObject("Excel.Application").Workbooks.Open(Directory.GetFiles(Path.Combine(destino, "Meldedor"), "*.xls").Single)
        Dim hoja As Object = libro.Worksheets(1)
        Assert.Equal("724000012345678", CStr(hoja.Cells(4, 2).Value))
        Assert.Equal("Azul/Amarillo", CStr(hoja.Cells(4, 7).Value))
        Assert.Equal("SUR", CStr(hoja.Cells(4, 11).Value))
        Assert.Equal("03/04/2021", CStr(hoja.Cells(4, 30).Value))
        ' The workbook is closed without saving, so the file stays as the converter wrote it.
        libro.Close(False)
    End Sub

    ' Meldedor 3: an abortion date that doesn't parse is written as it stands, as the other dates are.
    <Fact>
    Public Sub Meldedor3EscribeComoVieneLaFechaQueNoSeLee()
        ' Elements left unset stay Nothing, which String.Join writes as empty fields.
        Dim campos(20) As String
        campos(0) = "724000012345678" : campos(16) = "31/02/20"
        Dim destino As String = Nothing
        Dim c As universal.conversiones = Convertir("meldedor3.txt", {String.Join(";", campos) & ";"}, "Meldedor 3", destino)
        Assert.True(c.label1.ForeColor = Drawing.Color.Blue, c.label1.Text)
        Dim libro As Object = CreateObject("Excel.Application").Workbooks.Open(Directory.GetFiles(Path.Combine(destino, "Meldedor"), "*.xls").Single)
        ' Field 16, "31/02/20", lands unchanged in column 21 of the first data row.
        Assert.Equal("31/02/20", CStr(libro.Worksheets(1).Cells(4, 21).Value))
        libro.Close(False)
    End Sub

    <Fact>
    Public Sub OrdenoGalnetiaEscribeTambienLasLineasSinOrdeno()
        Dim destino As String = Nothing
        ' The second animal has no date, time, litres or count.
        Convertir("galnetia.txt", {Chip1 & ";L1;01/03/2024;07:30:00;4500;12;", Chip2 & ";L1;;;;;"}, "Ordeño GALNETIA", destino)
        ' The chip's first character becomes A, 01/03/2024 becomes 20240301, 07:30:00 becomes
        ' 073000 and 4500 becomes 4,50. The line with no milking still appears, with empty date
        ' and time, 0,00 and 000.
        Assert.Equal({"[|A|A2345678901234567890123|20240301|073000|L1|4,50|12|.|.|.|.|.|.|.|]",
                      "[|A|A2345678901234567890124|||L1|0,00|000|.|.|.|.|.|.|.|]"},
                     File.ReadAllLines(Path.Combine(destino, "Ordeño", "galnetia_OrdeñoCompleto.txt")))
    End Sub

End Class

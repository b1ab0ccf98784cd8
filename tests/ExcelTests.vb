Imports NPOI.SS.UserModel

' Converters that drive Excel, run from the conversions window: one fills a template and saves an
' .xls (read back here), one builds a new workbook and shows it (the shown window is read).
Public Class ExcelTests

    ' Galberex fills data\pnrj.xls (title rows kept, one row per line from row 3, the field after the
    ' last ";" left out) and saves it as <destino>\Gallebex\<date>.xls.
    <Fact>
    Public Sub Galberex_rellena_la_plantilla_y_guarda_el_xls()
        Dim destino As String = Nothing
        Dim c = Convertir("galberex.txt", {"123;ES100;MERINA;01/02/20;H;02/03/20;ALTA;;;;", "124;ES200;MANCHEGA;05/06/21;M;;BAJA;;;;"}, "Galberex", destino)
        Assert.Equal(Drawing.Color.Blue, c.label1.ForeColor)
        Dim archivo As String = Directory.GetFiles(Path.Combine(destino, "Gallebex"), "*.xls").Single()
        Using fs As New FileStream(archivo, FileMode.Open, FileAccess.Read)
            Dim hoja As ISheet = WorkbookFactory.Create(fs).GetSheetAt(0)
            Dim fila = Function(n As Integer) String.Join("|", Enumerable.Range(0, 8).Select(Function(i) If(hoja.GetRow(n - 1).GetCell(i)?.StringCellValue, "")))
            Assert.Equal("GESTIÓN", hoja.GetRow(0).GetCell(0).StringCellValue)
            Assert.Equal("123|ES100|MERINA|01/02/20|H|02/03/20|ALTA|", fila(3))
            Assert.Equal("124|ES200|MANCHEGA|05/06/21|M||BAJA|", fila(4))
        End Using
        CerrarLibros()
    End Sub

    ' CydaRen (Lotes) writes the destination codes and one row per kept line (a closing blank line is
    ' none) into a new workbook and hands it over with Visible = True: the workbook's window shows them.
    <Fact>
    Public Sub CydaRenLotes_muestra_el_libro_nuevo()
        CerrarLibros()
        Dim c = Convertir("lotes.txt", {"1;ES100;01/01/2020;02/01/2020;7;", "2;ES200;01/01/2020;;8;", "3;ES300;01/01/2020;03/01/2020;9;", ""}, "CydaRen (Lotes)")
        Assert.Equal(Drawing.Color.Blue, c.label1.ForeColor)
        Dim ventana = Application.OpenForms.OfType(Of SustitutoExcel.VentanaLibro)().Single()
        Dim rejilla = ventana.Pestanas.TabPages(0).Controls.OfType(Of DataGridView)().Single()
        Dim filas = rejilla.Rows.Cast(Of DataGridViewRow)().Select(Function(r) r.Cells(0).Value & "|" & r.Cells(1).Value).ToArray()
        Assert.Equal({"900070|300003", "ES100|7", "ES300|9"}, filas)
        CerrarLibros()
    End Sub

    ' OSCA and Obmevio: a new workbook with their layout's headers in row 1 and one field per column.
    <Fact>
    Public Sub OSCA_y_Obmevio_muestran_un_campo_por_columna()
        For Each caso In {("10000000724000012345678;2;123;M;124;H;;;;;01/02/2020;03/02/2020;1;1234567890123;LOTE1;555;04/02/2020;MUERTE;;;;;;;BIEN;7;", "OSCA", "EID", "FECHA DE PARTO"),
                          ("123456789012345;01/02/2020;HEMBRA;12;OVI;ES123;ES1234567;MADRE1;NOMBRE;02/02/2020;;A;B;C;D;E1;F12;03/03/2020;G;04/04/2020;H;I;OBS;", "Obmevio", "IDENTIFICACIÓN", "FECHA DE ALTA")}
            CerrarLibros()
            Dim c = Convertir("exporta.txt", {caso.Item1}, caso.Item2)
            Assert.Equal(Drawing.Color.Blue, c.label1.ForeColor)
            Dim rejilla = Application.OpenForms.OfType(Of SustitutoExcel.VentanaLibro)().Single().Pestanas.TabPages(0).Controls.OfType(Of DataGridView)().Single()
            Dim campos = caso.Item1.Split(";"c)
            Dim columna = Array.IndexOf(campos, If(caso.Item2 = "OSCA", "01/02/2020", "02/02/2020"))
            Assert.Equal({caso.Item3, campos(0)}, {rejilla.Rows(0).Cells(0).Value, rejilla.Rows(1).Cells(0).Value})
            Assert.Equal({caso.Item4, campos(columna)}, {rejilla.Rows(0).Cells(columna).Value, rejilla.Rows(1).Cells(columna).Value})
            Assert.Equal(campos.Length - 1, rejilla.Rows(0).Cells.Cast(Of DataGridViewCell)().Count(Function(x) x.Value IsNot Nothing AndAlso x.Value.ToString <> ""))
        Next
        CerrarLibros()
    End Sub

    ' Elbroc (a tag and its shop): the shops ticked become one sheet each, holding their tags from
    ' the ninth digit on.
    <Fact>
    Public Sub Elbroc_crea_una_hoja_por_tienda_marcada()
        CerrarLibros()
        Dim c = Convertir("elbroc.txt", {"10000000724000012345678;1;", "10000000724000087654321;2;", "10000000724000011111111;1;"}, "Elbroc")
        Dim panel = c.GradientPanelXP1.Controls.OfType(Of FlowLayoutPanel)().Single()
        Assert.Equal({"All", "01", "02"}, panel.Controls.Cast(Of Control)().Select(Function(x) x.Text).ToArray())
        CType(panel.Controls(1), CheckBox).Checked = True
        Pulsar(c.GradientPanelXP1.Controls.Cast(Of Control)().Single(Function(x) x.Name = "fvCMD"))
        Assert.Equal("File created successfully.", c.label1.Text)
        Dim ventana = Application.OpenForms.OfType(Of SustitutoExcel.VentanaLibro)().Single()
        Assert.Equal({"Shop 01"}, ventana.Pestanas.TabPages.Cast(Of TabPage)().Select(Function(t) t.Text).ToArray())
        Dim rejilla = ventana.Pestanas.TabPages(0).Controls.OfType(Of DataGridView)().Single()
        Assert.Equal({"724000012345678", "724000011111111"}, rejilla.Rows.Cast(Of DataGridViewRow)().Select(Function(r) CStr(r.Cells(0).Value)).Where(Function(v) v <> "").ToArray())
        CerrarLibros()
    End Sub

    Private Sub CerrarLibros()
        For Each v In Application.OpenForms.OfType(Of SustitutoExcel.VentanaLibro)().ToList()
            v.Close()
        Next
    End Sub

End Class

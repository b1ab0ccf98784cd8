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

    ' CydaRen (Lotes) writes the destination codes and one row per kept line into a new workbook and
    ' hands it over with Visible = True: the workbook's window shows them.
    <Fact>
    Public Sub CydaRenLotes_muestra_el_libro_nuevo()
        CerrarLibros()
        Dim c = Convertir("lotes.txt", {"1;ES100;01/01/2020;02/01/2020;7;", "2;ES200;01/01/2020;;8;", "3;ES300;01/01/2020;03/01/2020;9;"}, "CydaRen (Lotes)")
        Assert.Equal(Drawing.Color.Blue, c.label1.ForeColor)
        Dim ventana = Application.OpenForms.OfType(Of SustitutoExcel.VentanaLibro)().Single()
        Dim rejilla = ventana.Pestanas.TabPages(0).Controls.OfType(Of DataGridView)().Single()
        Dim filas = rejilla.Rows.Cast(Of DataGridViewRow)().Select(Function(r) r.Cells(0).Value & "|" & r.Cells(1).Value).ToArray()
        Assert.Equal({"900070|300003", "ES100|7", "ES300|9"}, filas)
        CerrarLibros()
    End Sub

    Private Sub CerrarLibros()
        For Each v In Application.OpenForms.OfType(Of SustitutoExcel.VentanaLibro)().ToList()
            v.Close()
        Next
    End Sub

End Class

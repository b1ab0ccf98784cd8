' Stand-in for Microsoft Excel (a host program, not available here): CreateObject("Excel.Application")
' finds Aplicacion by its ProgId. Only the members the converters call, late-bound. Workbooks are
' read and written with NPOI (HSSF for .xls, XSSF for .xlsx); formatting members are accepted and
' draw nothing; Visible = True shows the open workbooks in a plain window, one grid per sheet.
Imports System.IO
Imports System.Runtime.InteropServices
Imports NPOI.SS.UserModel
Imports NPOI.HSSF.UserModel
Imports NPOI.XSSF.UserModel

Namespace SustitutoExcel

    <ProgId("Excel.Application")>
    Public Class Aplicacion
        Friend ReadOnly Libros As New Libros(Me)
        Friend Copiado As Rango
        Private _seleccion As Rango
        Private _visible As Boolean
        Public Property WindowState As Object
        ''' <summary>
        ''' WindowState and DisplayAlerts are only stored and change nothing in this stub, while in
        ''' Excel DisplayAlerts = False stops the prompts on saving, overwriting or closing.
        ''' </summary>
        Public Property DisplayAlerts As Object

        Private _cerrada As Boolean

        ' As with Excel, an application that has quit serves no more workbooks.
        Public ReadOnly Property Workbooks(Optional ByVal indice As Object = Nothing) As Object
            Get
                If _cerrada Then Throw New COMException("Excel ya se ha cerrado.")
                If indice Is Nothing Then Return Libros
                Return Libros(indice)
            End Get
        End Property

        ' The sheets of the active (last opened or added) workbook.
        Public ReadOnly Property Worksheets(Optional ByVal indice As Object = Nothing) As Object
            Get
                ' Excel returns the sheets of the workbook that is active at the time, whereas
                ' this stub always uses the last workbook in Lista and keeps no record of
                ' activation.
                Return Libros(Libros.Count).Worksheets(indice)
            End Get
        End Property

        Public Property Selection As Rango
            Get
                Return _seleccion
            End Get
            Friend Set(value As Rango)
                _seleccion = value
            End Set
        End Property

        Public Property Visible As Boolean
            Get
                Return _visible
            End Get
            Set(value As Boolean)
                _visible = value
                If value Then
                    For Each l As Libro In Libros.Lista
                        Dim v As New VentanaLibro(l)
                        v.Show()
                    Next
                End If
            End Set
        End Property

        Public Sub Quit(Optional ByVal guardar As Object = Nothing)
            _cerrada = True
            Libros.Lista.Clear()
        End Sub
    End Class

    Public Class Libros
        Private ReadOnly App As Aplicacion
        Friend ReadOnly Lista As New List(Of Libro)

        Friend Sub New(ByVal a As Aplicacion)
            App = a
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return Lista.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal indice As Object) As Libro
            Get
                If TypeOf indice Is String Then Return Lista.First(Function(l) String.Equals(l.Name, indice, StringComparison.OrdinalIgnoreCase))
                Return Lista(CInt(indice) - 1)
            End Get
        End Property

        ' A new workbook holds three sheets, Hoja1 to Hoja3.
        Public Function Add(ByVal plantilla As Object) As Libro
            ' The template argument is ignored, so the new workbook always has three sheets, while
            ' Excel's Workbooks.Add builds the workbook from the template or type it is given.
            Return Add()
        End Function

        Public Function Add() As Libro
            Dim wb As New HSSFWorkbook()
            For i As Integer = 1 To 3
                wb.CreateSheet("Hoja" & i)
            Next
            Dim l As New Libro(App, wb, Nothing)
            Lista.Add(l)
            Return l
        End Function

        Public Function Open(ByVal ruta As String, Optional ByVal a As Object = Nothing, Optional ByVal b As Object = Nothing) As Libro
            Dim wb As IWorkbook
            ruta = RutaReal(ruta)
            ' Open ignores every argument after the path and reads the file into memory, so unlike
            ' Excel it leaves the file unlocked while the workbook is open.
            Using fs As New FileStream(ruta, FileMode.Open, FileAccess.Read, FileShare.ReadWrite)
                wb = WorkbookFactory.Create(fs)
            End Using
            Dim l As New Libro(App, wb, ruta)
            Lista.Add(l)
            Return l
        End Function

        ' As on Windows, the case of the path's folders and name does not matter ("Data" finds data/).
        Private Shared Function RutaReal(ByVal ruta As String) As String
            If File.Exists(ruta) Then Return ruta
            Dim partes() As String = ruta.Replace("\"c, "/"c).Split("/"c)
            Dim actual As String = If(partes(0) = "", "/", partes(0))
            For Each p As String In partes.Skip(1).Where(Function(x) x <> "")
                Dim siguiente As String = Path.Combine(actual, p)
                If Not File.Exists(siguiente) AndAlso Not Directory.Exists(siguiente) AndAlso Directory.Exists(actual) Then
                    siguiente = If(Directory.GetFileSystemEntries(actual).FirstOrDefault(Function(e) String.Equals(Path.GetFileName(e), p, StringComparison.OrdinalIgnoreCase)), siguiente)
                End If
                actual = siguiente
            Next
            Return actual
        End Function
    End Class

    Public Class Libro
        Friend ReadOnly App As Aplicacion
        Friend Wb As IWorkbook
        Friend Ruta As String
        Friend ReadOnly Hojas As New List(Of Hoja)
        Friend HojaActiva As Hoja
        Private _estiloFecha As ICellStyle
        Friend Nuevas As Integer

        Friend Sub New(ByVal a As Aplicacion, ByVal w As IWorkbook, ByVal r As String)
            App = a : Wb = w : Ruta = r
            For i As Integer = 0 To w.NumberOfSheets - 1
                Hojas.Add(New Hoja(Me, w.GetSheetAt(i)))
            Next
            Nuevas = Hojas.Count
            ' An opened workbook always starts on its first sheet here, while Excel restores the
            ' sheet that was active when the file was saved.
            HojaActiva = Hojas(0)
        End Sub

        Public ReadOnly Property Name As String
            Get
                ' An unsaved workbook's name comes from its current position in the list, so
                ' closing an earlier workbook renames it, unlike Excel, whose Libro names never
                ' change once given.
                If Ruta Is Nothing Then Return "Libro" & App.Libros.Lista.IndexOf(Me) + 1
                Return Path.GetFileName(Ruta)
            End Get
        End Property

        Public ReadOnly Property Worksheets(Optional ByVal indice As Object = Nothing) As Object
            Get
                If indice Is Nothing Then Return New Hojas(Me)
                Return New Hojas(Me).Item(indice)
            End Get
        End Property

        Public ReadOnly Property Sheets(Optional ByVal indice As Object = Nothing) As Object
            Get
                Return Worksheets(indice)
            End Get
        End Property

        Public ReadOnly Property ActiveSheet As Hoja
            Get
                Return HojaActiva
            End Get
        End Property

        Friend ReadOnly Property EstiloFecha As ICellStyle
            Get
                If _estiloFecha Is Nothing Then
                    _estiloFecha = Wb.CreateCellStyle()
                    _estiloFecha.DataFormat = 14
                End If
                Return _estiloFecha
            End Get
        End Property

        ' Format 56 writes .xls and 24 a ";"-separated text of the active sheet; with no format
        ' the name's own type (.xlsx or .xls) is kept.
        Public Sub SaveAs(ByVal archivo As String, Optional ByVal formato As Object = Nothing, Optional ByVal a As Object = Nothing, Optional ByVal b As Object = Nothing)
            If formato IsNot Nothing AndAlso CInt(formato) = 24 Then
                ' Excel's SaveAs to format 24 uses commas unless it is called with Local set to
                ' True, while this stub always writes ";" and leaves Ruta unchanged.
                HojaActiva.EscribirCsv(archivo)
                Return
            End If
            ' Any format other than 24 or 51 writes .xls here, even Excel's other text formats
            ' such as 6, and the workbook's Ruta becomes the new file.
            Dim xlsx As Boolean = If(formato Is Nothing, archivo.ToLower.EndsWith(".xlsx"), CInt(formato) = 51)
            If xlsx <> (TypeOf Wb Is XSSFWorkbook) Then Convertir(xlsx)
            Ruta = archivo
            Save()
        End Sub

        Public Sub Save()
            Using fs As New FileStream(Ruta, FileMode.Create, FileAccess.Write)
                Wb.Write(fs)
            End Using
        End Sub

        Public Sub Close(Optional ByVal guardar As Object = Nothing, Optional ByVal archivo As Object = Nothing)
            ' The archivo argument is ignored, while Excel's Close saves an unsaved workbook under
            ' that file name, and without guardar the workbook is discarded with no prompt.
            If guardar IsNot Nothing AndAlso CBool(guardar) Then Save()
            App.Libros.Lista.Remove(Me)
        End Sub

        ' Moves the values into a workbook of the other type (formatting is not carried over).
        Private Sub Convertir(ByVal xlsx As Boolean)
            Dim nuevo As IWorkbook = If(xlsx, CType(New XSSFWorkbook(), IWorkbook), New HSSFWorkbook())
            Dim valores = Hojas.Select(Function(h) h.Valores()).ToList()
            Wb = nuevo : _estiloFecha = Nothing
            For i As Integer = 0 To Hojas.Count - 1
                Hojas(i).Tabla = nuevo.CreateSheet(Hojas(i).Name)
                For Each kv In valores(i)
                    Hojas(i).Escribir(kv.Key.Item1, kv.Key.Item2, kv.Value)
                Next
            Next
        End Sub
    End Class

    Public Class Hojas
        Private ReadOnly Libro As Libro

        Friend Sub New(ByVal l As Libro)
            Libro = l
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return Libro.Hojas.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal indice As Object) As Hoja
            Get
                If TypeOf indice Is String Then Return Libro.Hojas.First(Function(h) String.Equals(h.Name, indice, StringComparison.OrdinalIgnoreCase))
                Return Libro.Hojas(CInt(indice) - 1)
            End Get
        End Property

        ' Inserts a new sheet before the active one and makes it active.
        Public Function Add(Optional ByVal Before As Object = Nothing, Optional ByVal After As Object = Nothing, Optional ByVal Count As Object = Nothing, Optional ByVal Type As Object = Nothing) As Hoja
            ' The Count and Type arguments are ignored, so one worksheet is always added, while
            ' Excel adds Count sheets.
            Dim nombre As String
            Do
                Libro.Nuevas += 1
                nombre = "Hoja" & Libro.Nuevas
            Loop While Libro.Hojas.Any(Function(h) String.Equals(h.Name, nombre, StringComparison.OrdinalIgnoreCase))
            Dim hoja As New Hoja(Libro, Libro.Wb.CreateSheet(nombre))
            Libro.Hojas.Add(hoja)
            hoja.Colocar(If(After IsNot Nothing, Libro.Hojas.IndexOf(After) + 1, If(Before, Libro.HojaActiva)))
            Libro.HojaActiva = hoja
            Return hoja
        End Function
    End Class

    Public Class Hoja
        Friend ReadOnly Libro As Libro
        Friend Tabla As ISheet
        Friend Seleccion As Rango

        Friend Sub New(ByVal l As Libro, ByVal s As ISheet)
            Libro = l : Tabla = s
        End Sub

        Public Property Name As String
            Get
                Return Tabla.SheetName
            End Get
            Set(value As String)
                Libro.Wb.SetSheetName(Libro.Wb.GetSheetIndex(Tabla), value)
            End Set
        End Property

        Friend ReadOnly Property MaxFilas As Integer
            Get
                Return If(TypeOf Libro.Wb Is XSSFWorkbook, 1048576, 65536)
            End Get
        End Property

        Friend ReadOnly Property MaxColumnas As Integer
            Get
                Return If(TypeOf Libro.Wb Is XSSFWorkbook, 16384, 256)
            End Get
        End Property

        ' "B4:AS13", "E:E", "62:6550", "A" or a Rango; with a second corner, the block between both.
        Public ReadOnly Property Range(ByVal celda1 As Object, Optional ByVal celda2 As Object = Nothing) As Rango
            Get
                Dim a As Rango = If(TypeOf celda1 Is Rango, celda1, Direccion(celda1))
                If celda2 Is Nothing Then Return a
                Dim b As Rango = If(TypeOf celda2 Is Rango, celda2, Direccion(celda2))
                Return New Rango(Me, Math.Min(a.F1, b.F1), Math.Min(a.C1, b.C1), Math.Max(a.F2, b.F2), Math.Max(a.C2, b.C2))
            End Get
        End Property

        Public Property Cells(Optional ByVal fila As Object = Nothing, Optional ByVal columna As Object = Nothing) As Object
            Get
                ' Cells(n) with no column gives column 0 here, whereas Excel counts n cells across
                ' the rows, so that Cells(2) is B1.
                If fila Is Nothing Then Return New Rango(Me, 1, 1, MaxFilas, MaxColumnas)
                Dim c As Integer = If(TypeOf columna Is String, NumeroColumna(columna), CInt(columna))
                Return New Rango(Me, CInt(fila), c, CInt(fila), c)
            End Get
            Set(value As Object)
                Cells(fila, columna).Value = value
            End Set
        End Property

        Public ReadOnly Property Columns(Optional ByVal indice As Object = Nothing) As Rango
            Get
                Return Cells().Columns(indice)
            End Get
        End Property

        Public ReadOnly Property Rows(Optional ByVal indice As Object = Nothing) As Rango
            Get
                Return Cells().Rows(indice)
            End Get
        End Property

        Public Sub [Select](Optional ByVal reemplazar As Object = Nothing)
            Libro.HojaActiva = Me
        End Sub

        Public Sub Activate()
            Libro.HojaActiva = Me
        End Sub

        ' Pastes what was last copied at the given cell, or at this sheet's selection.
        Public Sub Paste(Optional ByVal Destination As Object = Nothing, Optional ByVal Link As Object = Nothing)
            Dim destino As Rango = If(Destination, If(Seleccion, Range("A1")))
            Dim origen As Rango = Libro.App.Copiado
            ' Only the values as Leer reads them are pasted, so formulas arrive as their last
            ' results, while Excel's Paste also brings formulas and formats.
            Dim valores = origen.Hoja.Valores()
            For Each kv In valores.Where(Function(v) v.Key.Item1 >= origen.F1 AndAlso v.Key.Item1 <= origen.F2 AndAlso v.Key.Item2 >= origen.C1 AndAlso v.Key.Item2 <= origen.C2)
                Escribir(destino.F1 + kv.Key.Item1 - origen.F1, destino.C1 + kv.Key.Item2 - origen.C1, kv.Value)
            Next
        End Sub

        Public Sub SaveAs(ByVal archivo As String, Optional ByVal formato As Object = Nothing, Optional ByVal a As Object = Nothing, Optional ByVal b As Object = Nothing)
            Libro.HojaActiva = Me
            Libro.SaveAs(archivo, formato)
        End Sub

        Public Sub Protect(Optional ByVal clave As Object = Nothing, Optional ByVal a As Object = Nothing, Optional ByVal b As Object = Nothing, Optional ByVal c As Object = Nothing)
            Tabla.ProtectSheet(If(clave Is Nothing, "", CStr(clave)))
        End Sub

        Public Sub Delete()
            Libro.Wb.RemoveSheetAt(Libro.Wb.GetSheetIndex(Tabla))
            Libro.Hojas.Remove(Me)
            If Libro.HojaActiva Is Me Then Libro.HojaActiva = Libro.Hojas(0)
        End Sub

        ' Copies the sheet ("Hoja2" becomes "Hoja2 (2)") before or after another.
        Public Sub Copy(Optional ByVal Before As Object = Nothing, Optional ByVal After As Object = Nothing)
            Dim copia As New Hoja(Libro, Libro.Wb.CloneSheet(Libro.Wb.GetSheetIndex(Tabla)))
            Dim n As Integer = 2
            Do While Libro.Hojas.Any(Function(h) h.Name = Name & " (" & n & ")") : n += 1 : Loop
            Libro.Hojas.Add(copia)
            copia.Name = Name & " (" & n & ")"
            ' With neither Before nor After the copy stays in the same workbook, at its end, while
            ' Excel puts such a copy into a new workbook.
            If Before IsNot Nothing Then copia.Colocar(Before) Else If After IsNot Nothing Then copia.Colocar(Libro.Hojas.IndexOf(After) + 1)
            Libro.HojaActiva = copia
        End Sub

        ' Moves this sheet before the given sheet, or to the given 0-based position.
        Friend Sub Colocar(ByVal lugar As Object)
            Dim pos As Integer = If(TypeOf lugar Is Hoja, Libro.Hojas.IndexOf(lugar), CInt(lugar))
            Libro.Hojas.Remove(Me)
            pos = Math.Min(pos, Libro.Hojas.Count)
            Libro.Hojas.Insert(pos, Me)
            Libro.Wb.SetSheetOrder(Name, pos)
        End Sub

        Friend Function Direccion(ByVal texto As String) As Rango
            Dim partes() As String = texto.Replace("$", "").ToUpper.Split(":"c)
            Dim f(1), c(1) As Integer
            For i As Integer = 0 To 1
                Dim p As String = partes(Math.Min(i, partes.Length - 1))
                Dim letras As String = New String(p.TakeWhile(Function(ch) Char.IsLetter(ch)).ToArray())
                Dim numero As String = p.Substring(letras.Length)
                c(i) = If(letras = "", If(i = 0, 1, MaxColumnas), NumeroColumna(letras))
                f(i) = If(numero = "", If(i = 0, 1, MaxFilas), CInt(numero))
            Next
            Return New Rango(Me, f(0), c(0), f(1), c(1))
        End Function

        Friend Shared Function NumeroColumna(ByVal letras As String) As Integer
            Dim n As Integer = 0
            For Each ch As Char In letras.ToUpper
                n = n * 26 + Asc(ch) - 64
            Next
            Return n
        End Function

        Friend Shared Function LetraColumna(ByVal n As Integer) As String
            Dim s As String = ""
            Do While n > 0
                s = Chr(65 + (n - 1) Mod 26) & s
                n = (n - 1) \ 26
            Loop
            Return s
        End Function

        Friend Function Celda(ByVal f As Integer, ByVal c As Integer) As ICell
            Dim r As IRow = Tabla.GetRow(f - 1)
            If r Is Nothing Then Return Nothing
            Return r.GetCell(c - 1)
        End Function

        ' The value as Excel's Value gives it: Nothing for an empty cell, Double, Date, String, Boolean.
        Friend Function Leer(ByVal f As Integer, ByVal c As Integer) As Object
            Dim cel As ICell = Celda(f, c)
            If cel Is Nothing Then Return Nothing
            Dim tipo As CellType = If(cel.CellType = CellType.Formula, cel.CachedFormulaResultType, cel.CellType)
            Select Case tipo
                Case CellType.Numeric
                    If DateUtil.IsCellDateFormatted(cel) Then Return cel.DateCellValue
                    Return cel.NumericCellValue
                Case CellType.String : Return If(cel.StringCellValue = "", Nothing, cel.StringCellValue)
                Case CellType.Boolean : Return cel.BooleanCellValue
                Case Else : Return Nothing
            End Select
        End Function

        Friend Function Texto(ByVal f As Integer, ByVal c As Integer) As String
            Dim cel As ICell = Celda(f, c)
            If cel Is Nothing Then Return ""
            Return New DataFormatter(Globalization.CultureInfo.CurrentCulture).FormatCellValue(cel)
        End Function

        ' A leading apostrophe keeps the rest as text, as in Excel.
        Friend Sub Escribir(ByVal f As Integer, ByVal c As Integer, ByVal v As Object)
            If v Is Nothing OrElse TypeOf v Is DBNull OrElse (TypeOf v Is String AndAlso v = "") Then
                Dim vieja As ICell = Celda(f, c)
                If vieja IsNot Nothing Then vieja.Row.RemoveCell(vieja)
                Return
            End If
            Dim r As IRow = If(Tabla.GetRow(f - 1), Tabla.CreateRow(f - 1))
            Dim cel As ICell = If(r.GetCell(c - 1), r.CreateCell(c - 1))
            ' A string is always stored as text here, while Excel turns a string that reads as a
            ' number or date into that number or date when it is assigned to Value.
            If TypeOf v Is String Then
                Dim s As String = v
                cel.SetCellValue(If(s.StartsWith("'"), s.Substring(1), s))
            ElseIf TypeOf v Is Date Then
                cel.SetCellValue(CDate(v))
                cel.CellStyle = Libro.EstiloFecha
            ElseIf TypeOf v Is Boolean Then
                cel.SetCellValue(CBool(v))
            ElseIf IsNumeric(v) AndAlso Not TypeOf v Is Char Then
                cel.SetCellValue(CDbl(v))
            Else
                cel.SetCellValue(v.ToString())
            End If
        End Sub

        ' Every non-empty cell, keyed by (row, column).
        Friend Function Valores() As Dictionary(Of Tuple(Of Integer, Integer), Object)
            Dim d As New Dictionary(Of Tuple(Of Integer, Integer), Object)
            For Each r As IRow In Tabla
                For Each cel As ICell In r
                    Dim v As Object = Leer(r.RowNum + 1, cel.ColumnIndex + 1)
                    If v IsNot Nothing Then d(Tuple.Create(r.RowNum + 1, cel.ColumnIndex + 1)) = v
                Next
            Next
            Return d
        End Function

        ' Last used row and column (SpecialCells(11)).
        Friend Function Ultima() As Point
            Dim u As New Point(1, 1)
            For Each k In Valores().Keys
                u = New Point(Math.Max(u.X, k.Item2), Math.Max(u.Y, k.Item1))
            Next
            Return u
        End Function

        ' Format 24: the used range, one line per row, fields as shown, separated by ";".
        Friend Sub EscribirCsv(ByVal archivo As String)
            Dim u As Point = Ultima()
            Dim lineas As New List(Of String)
            For f As Integer = 1 To u.Y
                Dim campos As New List(Of String)
                For c As Integer = 1 To u.X
                    Dim t As String = Texto(f, c)
                    If t.Contains(";") OrElse t.Contains("""") Then t = """" & t.Replace("""", """""") & """"
                    campos.Add(t)
                Next
                lineas.Add(String.Join(";", campos))
            Next
            File.WriteAllLines(archivo, lineas, System.Text.Encoding.Default)
        End Sub

        ' Rewrites the sheet's values through a function that maps each (row, column) to its new place
        ' (Nothing drops it): used to delete and insert rows and columns.
        Friend Sub Mover(ByVal destino As Func(Of Integer, Integer, Tuple(Of Integer, Integer)))
            Dim valores = Me.Valores()
            Dim nuevos As New Dictionary(Of Tuple(Of Integer, Integer), Object)
            For Each kv In valores
                Dim d = destino(kv.Key.Item1, kv.Key.Item2)
                If d IsNot Nothing Then nuevos(d) = kv.Value
            Next
            For Each k In valores.Keys
                If Not nuevos.ContainsKey(k) Then Escribir(k.Item1, k.Item2, Nothing)
            Next
            For Each kv In nuevos
                Escribir(kv.Key.Item1, kv.Key.Item2, kv.Value)
            Next
        End Sub
    End Class

    Public Class Rango
        Friend ReadOnly Hoja As Hoja
        Friend ReadOnly F1, C1, F2, C2 As Integer

        Friend Sub New(ByVal h As Hoja, ByVal fila1 As Integer, ByVal col1 As Integer, ByVal fila2 As Integer, ByVal col2 As Integer)
            Hoja = h : F1 = fila1 : C1 = col1 : F2 = fila2 : C2 = col2
        End Sub

        ' Formatting: accepted, nothing is drawn.
        Public Property HorizontalAlignment As Object
        Public Property VerticalAlignment As Object
        Public Property WrapText As Object
        Public Property Orientation As Object
        Public Property AddIndent As Object
        Public Property IndentLevel As Object
        Public Property ShrinkToFit As Object
        Public Property ReadingOrder As Object
        Public Property MergeCells As Object
        Public Property RowHeight As Object
        Public Property ColumnWidth As Object
        Public Property NumberFormat As Object
        Public ReadOnly Property Interior As New Formato
        Public ReadOnly Property Font As New Formato

        Public ReadOnly Property Borders(Optional ByVal indice As Object = Nothing) As Formato
            Get
                Return New Formato
            End Get
        End Property

        Public Sub Merge(Optional ByVal a As Object = Nothing)
        End Sub

        Public Sub AutoFit()
        End Sub

        Public ReadOnly Property Row As Integer
            Get
                Return F1
            End Get
        End Property

        Public ReadOnly Property Column As Integer
            Get
                Return C1
            End Get
        End Property

        Public ReadOnly Property Count As Integer
            Get
                Return (F2 - F1 + 1) * (C2 - C1 + 1)
            End Get
        End Property

        ' A single cell gives its value; a block gives a 1-based 2-D array. Setting an array writes its
        ' top-left part that fits the range; a single value fills every cell.
        Public Property Value As Object
            Get
                If F1 = F2 AndAlso C1 = C2 Then Return Hoja.Leer(F1, C1)
                Dim a As Array = Array.CreateInstance(GetType(Object), New Integer() {F2 - F1 + 1, C2 - C1 + 1}, New Integer() {1, 1})
                For f As Integer = F1 To F2
                    For c As Integer = C1 To C2
                        a.SetValue(Hoja.Leer(f, c), f - F1 + 1, c - C1 + 1)
                    Next
                Next
                Return a
            End Get
            Set(v As Object)
                If TypeOf v Is Array AndAlso CType(v, Array).Rank = 2 Then
                    Dim a As Array = v
                    ' The cells of the range that the array does not reach are left as they were,
                    ' while Excel fills them with #N/A.
                    For i As Integer = 0 To Math.Min(F2 - F1, a.GetLength(0) - 1)
                        For j As Integer = 0 To Math.Min(C2 - C1, a.GetLength(1) - 1)
                            Hoja.Escribir(F1 + i, C1 + j, a.GetValue(a.GetLowerBound(0) + i, a.GetLowerBound(1) + j))
                        Next
                    Next
                ElseIf TypeOf v Is Array Then
                    Dim a As Array = v
                    For f As Integer = F1 To F2
                        For j As Integer = 0 To Math.Min(C2 - C1, a.Length - 1)
                            Hoja.Escribir(f, C1 + j, a.GetValue(a.GetLowerBound(0) + j))
                        Next
                    Next
                Else
                    For f As Integer = F1 To F2
                        For c As Integer = C1 To C2
                            Hoja.Escribir(f, c, v)
                        Next
                    Next
                End If
            End Set
        End Property

        Public ReadOnly Property Text As String
            Get
                Return Hoja.Texto(F1, C1)
            End Get
        End Property

        Public Overrides Function ToString() As String
            Return Text
        End Function

        ' Columns("A:C"), Columns("A"), Columns(2): whole columns within this range; no argument: the range.
        Public ReadOnly Property Columns(Optional ByVal indice As Object = Nothing) As Rango
            Get
                If indice Is Nothing Then Return New Rango(Hoja, F1, C1, F2, C2) With {.PorColumnas = True}
                Dim d As Rango = If(TypeOf indice Is String, Hoja.Direccion(indice), New Rango(Hoja, 1, CInt(indice), 1, CInt(indice)))
                Return New Rango(Hoja, F1, C1 + d.C1 - 1, F2, C1 + d.C2 - 1) With {.PorColumnas = True}
            End Get
        End Property

        ' Rows("62:6550"), Rows(5): whole rows within this range; no argument: the range.
        Public ReadOnly Property Rows(Optional ByVal indice As Object = Nothing) As Rango
            Get
                If indice Is Nothing Then Return New Rango(Hoja, F1, C1, F2, C2) With {.PorFilas = True}
                Dim p() As String = indice.ToString.Split(":"c)
                Return New Rango(Hoja, F1 + CInt(p(0)) - 1, C1, F1 + CInt(p(p.Length - 1)) - 1, C2) With {.PorFilas = True}
            End Get
        End Property

        Friend PorColumnas, PorFilas As Boolean

        Public ReadOnly Property EntireColumn As Rango
            Get
                Return New Rango(Hoja, 1, C1, Hoja.MaxFilas, C2) With {.PorColumnas = True}
            End Get
        End Property

        Public ReadOnly Property EntireRow As Rango
            Get
                Return New Rango(Hoja, F1, 1, F2, Hoja.MaxColumnas) With {.PorFilas = True}
            End Get
        End Property

        ' Count of rows or columns when taken from Rows or Columns.
        Friend ReadOnly Property Numero As Integer
            Get
                Return If(PorFilas, F2 - F1 + 1, C2 - C1 + 1)
            End Get
        End Property

        ' Only xlUp (-4162): the last non-empty cell above, or row 1.
        Public ReadOnly Property [End](ByVal direccion As Object) As Rango
            Get
                ' The direction is ignored, and the search stops at the first non-empty cell
                ' above. Excel's End(xlUp) runs on to the top of a block of filled cells when the
                ' cell above the start is filled.
                Dim f As Integer = F1 - 1
                Do While f > 1 AndAlso Hoja.Leer(f, C1) Is Nothing : f -= 1 : Loop
                Return New Rango(Hoja, Math.Max(f, 1), C1, Math.Max(f, 1), C1)
            End Get
        End Property

        ' Only xlCellTypeLastCell (11): the last used row and column of the sheet.
        Public Function SpecialCells(ByVal tipo As Object, Optional ByVal valor As Object = Nothing) As Rango
            ' Only cells holding values count here, while Excel's last cell also counts formatted
            ' cells, and the tipo argument is ignored.
            Dim u As Point = Hoja.Ultima()
            Return New Rango(Hoja, u.Y, u.X, u.Y, u.X)
        End Function

        Public Sub [Select]()
            Hoja.Seleccion = Me
            Hoja.Libro.HojaActiva = Hoja
            Hoja.Libro.App.Selection = Me
        End Sub

        Public Sub Copy(Optional ByVal Destination As Object = Nothing)
            Hoja.Libro.App.Copiado = Me
            If Destination IsNot Nothing Then CType(Destination, Rango).Hoja.Paste(Destination)
        End Sub

        Public Sub Clear()
            Value = Nothing
        End Sub

        Public Sub ClearContents()
            Value = Nothing
        End Sub

        ' Whole rows move up, whole columns move left.
        Public Sub Delete(Optional ByVal desplazar As Object = Nothing)
            ' For a range taken neither from Columns nor from EntireColumn, whole rows move up
            ' here and desplazar is ignored, while Excel shifts only the range's own cells.
            If PorColumnas Then
                Dim n As Integer = C2 - C1 + 1
                Hoja.Mover(Function(f, c) If(c < C1, Tuple.Create(f, c), If(c > C2, Tuple.Create(f, c - n), Nothing)))
            Else
                Dim n As Integer = F2 - F1 + 1
                Hoja.Mover(Function(f, c) If(f < F1, Tuple.Create(f, c), If(f > F2, Tuple.Create(f + 0 - n, c), Nothing)))
            End If
        End Sub

        ' Whole columns move right, whole rows move down.
        Public Sub Insert(Optional ByVal desplazar As Object = Nothing, Optional ByVal formato As Object = Nothing)
            ' A range not taken from Rows or EntireRow moves whole columns right here, whatever
            ' its shape or desplazar, while Excel shifts only the range's cells.
            If PorFilas Then
                Dim n As Integer = F2 - F1 + 1
                Hoja.Mover(Function(f, c) If(f < F1, Tuple.Create(f, c), Tuple.Create(f + n, c)))
            Else
                Dim n As Integer = C2 - C1 + 1
                Hoja.Mover(Function(f, c) If(c < C1, Tuple.Create(f, c), Tuple.Create(f, c + n)))
            End If
        End Sub

        ' Sorts the rows of the used part of the range on Key1's column (Order1 2 = descending;
        ' Header 1 = first row stays). Dates and numbers written as text compare as such.
        Public Sub Sort(Optional ByVal Key1 As Object = Nothing, Optional ByVal Order1 As Object = Nothing, Optional ByVal Key2 As Object = Nothing, Optional ByVal Type As Object = Nothing, Optional ByVal Order2 As Object = Nothing, Optional ByVal Key3 As Object = Nothing, Optional ByVal Order3 As Object = Nothing, Optional ByVal Header As Object = Nothing, Optional ByVal OrderCustom As Object = Nothing, Optional ByVal MatchCase As Object = Nothing, Optional ByVal Orientation As Object = Nothing, Optional ByVal SortMethod As Object = Nothing, Optional ByVal DataOption1 As Object = Nothing)
            Dim u As Point = Hoja.Ultima()
            ' Header 0 is treated as no header row here, while Excel's xlGuess (0) lets Excel
            ' decide whether the first row is a header.
            Dim primera As Integer = F1 + If(Header IsNot Nothing AndAlso Not TypeOf Header Is Reflection.Missing AndAlso CInt(Header) = 1, 1, 0)
            Dim ultCol As Integer = Math.Min(C2, u.X)
            Dim filas As New List(Of Object())
            For f As Integer = primera To Math.Min(F2, u.Y)
                Dim fila(ultCol - C1) As Object
                For c As Integer = C1 To ultCol
                    fila(c - C1) = Hoja.Leer(f, c)
                Next
                filas.Add(fila)
            Next
            ' Only Key1 is used, so Key2, Key3, Order2 and Order3 do not break ties, which keep
            ' the order they had before the sort.
            Dim k As Integer = CType(Key1, Rango).C1 - C1
            Dim signo As Integer = If(Order1 IsNot Nothing AndAlso Not TypeOf Order1 Is Reflection.Missing AndAlso CInt(Order1) = 2, -1, 1)
            Dim ordenadas = filas.OrderBy(Function(x) x(k), Comparer(Of Object).Create(Function(a, b) signo * Comparar(a, b))).ToList()
            For i As Integer = 0 To ordenadas.Count - 1
                For c As Integer = C1 To ultCol
                    Hoja.Escribir(primera + i, c, ordenadas(i)(c - C1))
                Next
            Next
        End Sub

        Private Shared Function Comparar(ByVal a As Object, ByVal b As Object) As Integer
            ' Empty cells sort last when ascending but, after the sign flip, first when
            ' descending, while Excel puts blanks last in both orders.
            If a Is Nothing OrElse b Is Nothing Then Return If(a Is Nothing, If(b Is Nothing, 0, 1), -1)
            If IsDate(a) AndAlso IsDate(b) AndAlso Not IsNumeric(a) Then Return CDate(a).CompareTo(CDate(b))
            If IsNumeric(a) AndAlso IsNumeric(b) Then Return CDbl(a).CompareTo(CDbl(b))
            ' A number and a text are compared as two strings here, while Excel always puts
            ' numbers before text.
            Return String.Compare(a.ToString, b.ToString, StringComparison.CurrentCultureIgnoreCase)
        End Function
    End Class

    ' Borders(i), Interior and Font: their members are accepted, nothing is drawn.
    Public Class Formato
        Public Property LineStyle As Object
        Public Property ColorIndex As Object
        Public Property TintAndShade As Object
        Public Property Weight As Object
        Public Property Color As Object
        Public Property Pattern As Object
        Public Property PatternColorIndex As Object
        Public Property ThemeColor As Object
        Public Property PatternTintAndShade As Object
        Public Property Bold As Object
        Public Property Size As Object
    End Class

    ' The window Visible = True shows: the workbook's name and one grid per sheet, as the cells read.
    Public Class VentanaLibro
        Inherits Form

        Public ReadOnly Pestanas As New TabControl With {.Dock = DockStyle.Fill}

        Friend Sub New(ByVal libro As Libro)
            Text = libro.Name
            Size = New Size(800, 500)
            Controls.Add(Pestanas)
            For Each h As Hoja In libro.Hojas
                Dim rejilla As New DataGridView With {.Dock = DockStyle.Fill, .ReadOnly = True, .AllowUserToAddRows = False}
                Dim u As Point = h.Ultima()
                For c As Integer = 1 To u.X
                    rejilla.Columns.Add(Hoja.LetraColumna(c), Hoja.LetraColumna(c))
                Next
                For f As Integer = 1 To u.Y
                    Dim fila(u.X - 1) As Object
                    For c As Integer = 1 To u.X
                        fila(c - 1) = h.Texto(f, c)
                    Next
                    rejilla.Rows(rejilla.Rows.Add(fila)).HeaderCell.Value = f.ToString
                Next
                Dim p As New TabPage(h.Name)
                p.Controls.Add(rejilla)
                Pestanas.TabPages.Add(p)
            Next
        End Sub
    End Class

End Namespace

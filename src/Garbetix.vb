''' <summary>
''' Turns one semicolon-separated export file into up to twelve Excel workbooks, one for each event
''' list held in the class. Generar must run first: it sets the output folder ruta, sorts each input
''' line into the class-level ArrayLists by which trigger fields are filled, and then calls each
''' archivo builder with its list. Each builder drives Excel through late-bound COM. It fills a
''' string grid whose top rows are merged headers, writes the grid to the sheet in one assignment,
''' hides its unused columns through AjustarHoja, and saves under a name not yet taken in ruta.
''' Builders report progress through padre.label1 and return the saved path, or Nothing for an empty
''' list; Generar collects the paths and opens them.
''' </summary>
Public Class Garbetix
    ''' <summary>
    ''' Owner whose label1 receives the progress text set by each builder and the final summary
    ''' written by Generar.
    ''' </summary>
    Private padre As universal.conversiones
    ''' <summary>
    ''' One list per output workbook. Each holds whole raw input lines, not split fields, and
    ''' Generar may put the same line into several lists. The lists are filled only by Generar and
    ''' not emptied anywhere here, so their entries last for the life of the instance.
    ''' </summary>
    Private arAltas, arVacunacion, arBajas, arCinta, arPartos, arCubricion, arSecado, _
            arLechero, arEcografia, arLista, arPuesta, arCualificacion As New ArrayList
    ''' <summary>
    ''' Output folder for the day's run. It is set only by Generar, so every archivo builder depends
    ''' on Generar having assigned it first.
    ''' </summary>
    Private ruta As String

    Public miError As String

    ''' <summary>
    ''' Only keeps the owner reference; the folder and the lists are prepared later, in Generar.
    ''' </summary>
    Public Sub New(ByVal _padre As universal.conversiones)
        padre = _padre
    End Sub

    Private Function archivoCualificacion(ByVal ar As ArrayList) As String
        ' An empty list yields Nothing, which Generar treats as "no workbook", so no Excel process
        ' is started for it.
        If ar.Count = 0 Then Return Nothing
        Dim ObjExcel As Object
        Dim ObjLibro As Object
        Dim objHoja As Object
        Dim indice As Integer
        Dim vDatos(,) As String
        Dim archivo As String
        Dim i As Integer


        ' Starts a separate Excel process through late-bound COM. Every call on these Object
        ' variables resolves at run time, so a misspelt member fails only when that line is
        ' reached.
        ObjExcel = CreateObject("Excel.Application")
        ObjLibro = ObjExcel.Workbooks.Add
        ' The first sheet of the new workbook receives all headers and data.
        objHoja = ObjExcel.Worksheets(1)
        padre.label1.Text = "Preparando fichero de Altas"
        ' Array rows 0 to 3 form the header block and data start at array row 4, which is Excel
        ' row 5. The 61 columns, A through BI, match the written range exactly; only the row count
        ' runs one past it.
        ReDim vDatos(ar.Count + 4, 60)
        vDatos(0, 0) = "Nº IDENTIFICACIÓN" ' A'
        vDatos(0, 59) = "CUALIFICACIÓN" ' BH'
        vDatos(0, 60) = "FECHA" ' BI'

        For indice = 0 To ar.Count - 1
            ' Field 2 of the record goes under CUALIFICACIÓN and field 41 under FECHA. Field 41 is
            ' also the trigger Generar used, and Generar's 42-field check ensures s(41) exists.
            Dim s() As String = ar(indice).ToString.Split(";")
            vDatos(indice + 4, 0) = s(0)
            vDatos(indice + 4, 59) = s(2)
            vDatos(indice + 4, 60) = s(41)
        Next

        ' Each header is merged over the four header rows. Its text sits at array row 0, so it
        ' shows in the top-left cell of the merge.
        objHoja.Range("A1:A4").Merge()
        objHoja.Range("BH1:BH4").Merge()
        objHoja.Range("BI1:BI4").Merge()
        Dim oRng As Object
        ' With 3 records the address is "A1:BI7": header rows 1 to 4 and data rows 5 to 7.
        oRng = objHoja.Range("A" & 1 & ":BI" & ar.Count + 4)
        ' One assignment sends the whole grid to Excel instead of writing cell by cell. Excel
        ' writes only the part of the array that fits the range, so the spare last array row is
        ' dropped.
        oRng.Value = vDatos
        oRng.columns.autofit()

        ' Columns C to BG get no data in this layout, so AjustarHoja sets their width to 0; column
        ' B is outside that range.
        AjustarHoja(objHoja, "A" & 1 & ":BI" & ar.Count + 4, "C:BG")

        archivo = ruta & "\Cualificacion.xls"
        i = 1

        ' Takes the first free name. If Cualificacion.xls and Cualificacion(1).xls both exist, the
        ' loop ends at Cualificacion(2).xls. The folder is per day, so repeated runs on the same
        ' day come through here.
        While System.IO.File.Exists(archivo)
            archivo = ruta & "\Cualificacion(" & i & ").xls"
            i += 1
        End While
        Try
            ' 56 is Excel's 97-2003 workbook format, which matches the .xls extension. Closing
            ' with False discards any unsaved changes, and Quit ends the Excel process started
            ' above.
            objHoja.SaveAs(archivo, 56)
            ObjLibro.close(False)
            ObjExcel.Quit()
        Catch ex As Exception
            ' If the save with an explicit format throws, it is tried once more in Excel's default
            ' format under the same name. The Finally closes the workbook and quits Excel whether
            ' the retry works or not, and a failing retry still propagates to Generar.
            Try
                objHoja.SaveAs(archivo)
            Finally
                ObjLibro.close(False)
                ObjExcel.Quit()
            End Try
        End Try
        ' Reached only after one of the two saves has succeeded.
        Return archivo
    End Function


    Private Function archivoAltas(ByVal ar As ArrayList) As String
        If ar.Count = 0 Then Return Nothing
        Dim ObjExcel As Object
        Dim ObjLibro As Object
        Dim objHoja As Object
        Dim indice As Integer
        Dim vDatos(,) As String
        Dim archivo As String
        Dim i As Integer


        ObjExcel = CreateObject("Excel.Application")
        ObjLibro = ObjExcel.Workbooks.Add
        objHoja = ObjExcel.Worksheets(1)
        ' The status text is shown while the grid is being built, before the slower COM calls that
        ' write and save it.
        padre.label1.Text = "Preparando fichero de Altas"

        ' 53 columns are allocated, but only A to AP (42 columns) fall inside the written range;
        ' the rest is dropped when the values are assigned.
        ReDim vDatos(ar.Count + 4, 52)

        vDatos(0, 0) = "Nº IDENTIFICACIÓN" ' A'
        vDatos(0, 1) = "CINTA" ' B'
        vDatos(0, 2) = "CROTAL" ' C'
        vDatos(0, 3) = "Nº ALEATORIO" ' D'
        vDatos(0, 4) = "CUENTA" ' E'
        ' CUENTA at array row 0 and AMORTIZACIÓN at row 2 become the tops of the merges E1:E2 and
        ' E3:E4, which gives column E a two-part header.
        vDatos(2, 4) = "AMORTIZACIÓN" ' E'
        vDatos(0, 5) = "FECHA" ' F'
        vDatos(0, 24) = "ESPECIE" ' Y'
        vDatos(0, 25) = "RAZA" ' Z'
        vDatos(0, 26) = "SEXO" ' AA'
        vDatos(0, 27) = "FECHA NACIMIENTO" ' AB'
        vDatos(0, 28) = "SITUACIÓN" ' AC'
        vDatos(0, 29) = "ID. MADRE" ' AD'
        vDatos(0, 30) = "LACTANCIA MEDIA MADRE" ' AE'
        vDatos(0, 31) = "ID. ABUELA MATERNA" ' AF'
        vDatos(0, 32) = "LACTANCIA MEDIA" ' AG'
        ' Same two-part layout as column E: LACTANCIA MEDIA over AG1:AG2 and ABUELA MATERNA over
        ' AG3:AG4.
        vDatos(2, 32) = "ABUELA MATERNA" ' AG'
        vDatos(0, 33) = "ID. ABUELO MATERNO" ' AH'
        vDatos(0, 34) = "ID. PADRE" ' AI'
        vDatos(0, 35) = "ID. ABUELA PATERNA" ' AJ'
        vDatos(0, 36) = "ID. ABUELO PATERNO" ' AK'
        vDatos(0, 37) = "CALIFICACIÓN" ' AL'
        vDatos(0, 38) = "ALELO" ' AM'
        vDatos(0, 39) = "ISOL MADRE" ' AN'
        vDatos(0, 40) = "ISOL PADRE" ' AO'
        vDatos(0, 41) = "ALMACÉN POR DEFECTO" ' AP'

        For indice = 0 To ar.Count - 1
            Dim s() As String = ar(indice).ToString.Split(";")
            ' Columns B to F take fields 2 to 6 and columns Y to AB take fields 25 to 28, so here
            ' each column index is one less than its field number. Field 6, shown under FECHA, is
            ' the trigger Generar used for this list.
            vDatos(indice + 4, 0) = s(0)
            vDatos(indice + 4, 1) = s(2)
            vDatos(indice + 4, 2) = s(3)
            vDatos(indice + 4, 3) = s(4)
            vDatos(indice + 4, 4) = s(5)
            vDatos(indice + 4, 5) = s(6)
            vDatos(indice + 4, 24) = s(25)
            vDatos(indice + 4, 25) = s(26)
            vDatos(indice + 4, 26) = s(27)
            vDatos(indice + 4, 27) = s(28)
            ' Columns AC to AP are written as empty strings, so they carry only their headers.
            vDatos(indice + 4, 28) = ""
            vDatos(indice + 4, 29) = ""
            vDatos(indice + 4, 30) = ""
            vDatos(indice + 4, 31) = ""
            vDatos(indice + 4, 32) = ""
            vDatos(indice + 4, 33) = ""
            vDatos(indice + 4, 34) = ""
            vDatos(indice + 4, 35) = ""
            vDatos(indice + 4, 36) = ""
            vDatos(indice + 4, 37) = ""
            vDatos(indice + 4, 38) = ""
            vDatos(indice + 4, 39) = ""
            vDatos(indice + 4, 40) = ""
            vDatos(indice + 4, 41) = ""

        Next

        objHoja.Range("A1:A4").Merge()
        objHoja.Range("B1:B4").Merge()
        objHoja.Range("C1:C4").Merge()
        objHoja.Range("D1:D4").Merge()
        ' Column E is split into two merges instead of one, so that each header line keeps its own
        ' cell.
        objHoja.Range("E1:E2").Merge()
        objHoja.Range("E3:E4").Merge()
        objHoja.Range("F1:F4").Merge()
        objHoja.Range("Y1:Y4").Merge()
        objHoja.Range("Z1:Z4").Merge()
        objHoja.Range("AA1:AA4").Merge()
        objHoja.Range("AB1:AB4").Merge()
        objHoja.Range("AC1:AC4").Merge()
        objHoja.Range("AD1:AD4").Merge()
        objHoja.Range("AE1:AE4").Merge()
        objHoja.Range("AF1:AF4").Merge()
        objHoja.Range("AG1:AG2").Merge()
        objHoja.Range("AG3:AG4").Merge()
        objHoja.Range("AH1:AH4").Merge()
        objHoja.Range("AI1:AI4").Merge()
        objHoja.Range("AJ1:AJ4").Merge()
        objHoja.Range("AK1:AK4").Merge()
        objHoja.Range("AL1:AL4").Merge()
        objHoja.Range("AM1:AM4").Merge()
        objHoja.Range("AN1:AN4").Merge()
        objHoja.Range("AO1:AO4").Merge()
        objHoja.Range("AP1:AP4").Merge()

        Dim oRng As Object
        ' With 2 records this is "A1:AP6", covering the four header rows and two data rows.
        oRng = objHoja.Range("A" & 1 & ":AP" & ar.Count + 4)
        oRng.Value = vDatos
        oRng.columns.autofit()
        ' G to X have no header and no data here, so they are hidden.
        AjustarHoja(objHoja, "A" & 1 & ":AP" & ar.Count + 4, "G:X")
        archivo = ruta & "\Altas.xls"
        i = 1

        ' Same free-name search as the other builders, using the Altas base name.
        While System.IO.File.Exists(archivo)
            archivo = ruta & "\Altas(" & i & ").xls"
            i += 1
        End While
        Try
            objHoja.SaveAs(archivo, 56)
            ObjLibro.close(False)
            ObjExcel.Quit()
        Catch ex As Exception
            Try
                objHoja.SaveAs(archivo)
            Finally
                ObjLibro.close(False)
                ObjExcel.Quit()
            End Try
        End Try
        Return archivo
    End Function

    Private Function archivoVacunacion(ByVal ar As ArrayList) As String
        If ar.Count = 0 Then Return Nothing
        Dim ObjExcel As Object
        Dim ObjLibro As Object
        Dim objHoja As Object
        Dim indice As Integer
        Dim vDatos(,) As String
        Dim archivo As String
        Dim i As Integer


        ObjExcel = CreateObject("Excel.Application")
        ObjLibro = ObjExcel.Workbooks.Add
        objHoja = ObjExcel.Worksheets(1)
        padre.label1.Text = "Preparando fichero de Vacunación"

        ' 53 columns are allocated, but only A to X are written.
        ReDim vDatos(ar.Count + 4, 52)

        vDatos(0, 0) = "Nº IDENTIFICACIÓN" ' A'
        ' Column B gets neither header nor data here and is hidden after formatting.
        vDatos(0, 2) = "CROTAL" ' C'
        vDatos(0, 3) = "Nº ALEATORIO" ' D'

        vDatos(0, 19) = "TIPO" ' T'
        vDatos(0, 20) = "MEDICAMENTO" ' U'
        vDatos(0, 21) = "LOTE" ' V'
        ' V, W and X each pair a top header with MEDICAMENTO at array row 2, which later becomes
        ' the top of the lower merge.
        vDatos(2, 21) = "MEDICAMENTO" ' V'

        vDatos(0, 22) = "DOSIS" ' W'
        vDatos(2, 22) = "MEDICAMENTO" ' W'

        vDatos(0, 23) = "FECHA" ' X'
        vDatos(2, 23) = "MEDICAMENTO" ' X'

        For indice = 0 To ar.Count - 1
            Dim s() As String = ar(indice).ToString.Split(";")
            vDatos(indice + 4, 0) = s(0)
            ' Fields 3 and 4 go to C and D, and fields 20 to 24 go to T to X. Field 24, under
            ' FECHA, is the trigger for this list.
            vDatos(indice + 4, 2) = s(3)
            vDatos(indice + 4, 3) = s(4)
            vDatos(indice + 4, 19) = s(20)
            vDatos(indice + 4, 20) = s(21)
            vDatos(indice + 4, 21) = s(22)
            vDatos(indice + 4, 22) = s(23)
            vDatos(indice + 4, 23) = s(24)
        Next

        objHoja.Range("A1:A4").Merge()
        objHoja.Range("C1:C4").Merge()
        objHoja.Range("D1:D4").Merge()
        objHoja.Range("T1:T4").Merge()
        objHoja.Range("U1:U4").Merge()
        ' The two-part columns V, W and X are merged in halves, rows 1-2 and 3-4, while the single
        ' headers span all four rows.
        objHoja.Range("V1:V2").Merge()
        objHoja.Range("W1:W2").Merge()
        objHoja.Range("X1:X2").Merge()
        objHoja.Range("V3:V4").Merge()
        objHoja.Range("W3:W4").Merge()
        objHoja.Range("X3:X4").Merge()

        Dim oRng As Object
        oRng = objHoja.Range("A" & 1 & ":X" & ar.Count + 4)
        oRng.Value = vDatos
        oRng.Columns.Autofit()

        ' E to S are hidden through AjustarHoja.
        AjustarHoja(objHoja, "A" & 1 & ":X" & ar.Count + 4, "E:S")
        ' B lies outside AjustarHoja's hidden range, so it is hidden separately.
        objHoja.range(("B:B")).ColumnWidth = 0


        ' The accented base name is used both for the first try and for the numbered variants.
        archivo = ruta & "\Vacunación.xls"
        i = 1

        While System.IO.File.Exists(archivo)
            archivo = ruta & "\Vacunación(" & i & ").xls"
            i += 1
        End While
        Try
            objHoja.SaveAs(archivo, 56)
            ObjLibro.close(False)
            ObjExcel.Quit()
        Catch ex As Exception
            Try
                objHoja.SaveAs(archivo)
            Finally
                ObjLibro.close(False)
                ObjExcel.Quit()
            End Try
        End Try
        Return archivo
    End Function

    Private Function archivoBajas(ByVal ar As ArrayList) As String
        If ar.Count = 0 Then Return Nothing
        Dim ObjExcel As Object
        Dim ObjLibro As Object
        Dim objHoja As Object
        Dim indice As Integer
        Dim vDatos(,) As String
        Dim archivo As String
        Dim i As Integer


        ObjExcel = CreateObject("Excel.Application")
        ObjLibro = ObjExcel.Workbooks.Add
        objHoja = ObjExcel.Worksheets(1)
        padre.label1.Text = "Preparando fichero de Bajas"

        ' 53 columns are allocated; the written range stops at L.
        ReDim vDatos(ar.Count + 4, 52)

        vDatos(0, 0) = "Nº IDENTIFICACIÓN" ' A'
        vDatos(0, 2) = "CROTAL" ' C'
        vDatos(0, 3) = "Nº ALEATORIO" ' D'
        vDatos(0, 4) = "OBSERVACIONES" ' E'

        vDatos(0, 5) = "FECHA" ' F'

        vDatos(0, 10) = "DESTINO" ' K'

        vDatos(0, 11) = "FECHA" ' L'
        ' Column L pairs FECHA with BAJA, merged as L1:L2 and L3:L4.
        vDatos(2, 11) = "BAJA" ' L'

        For indice = 0 To ar.Count - 1
            Dim s() As String = ar(indice).ToString.Split(";")
            ' Fields 3, 4, 5 and 6 go to C, D, E and F, field 12 goes to DESTINO and field 13 goes
            ' to L. Field 13 is the trigger Generar used for this list.
            vDatos(indice + 4, 0) = s(0)
            vDatos(indice + 4, 2) = s(3)
            vDatos(indice + 4, 3) = s(4)
            vDatos(indice + 4, 4) = s(5)

            vDatos(indice + 4, 5) = s(6)

            vDatos(indice + 4, 10) = s(12)

            vDatos(indice + 4, 11) = s(13)
        Next

        objHoja.Range("A1:A4").Merge()
        objHoja.Range("C1:C4").Merge()
        objHoja.Range("D1:D4").Merge()
        objHoja.Range("E1:E4").Merge()
        objHoja.Range("F1:F4").Merge()
        objHoja.Range("K1:K4").Merge()
        objHoja.Range("L1:L2").Merge()
        objHoja.Range("L3:L4").Merge()


        Dim oRng As Object
        oRng = objHoja.Range("A" & 1 & ":L" & ar.Count + 4)
        oRng.Value = vDatos
        oRng.columns.autofit()

        ' G to J are hidden through AjustarHoja, and B is hidden right after.
        AjustarHoja(objHoja, "A" & 1 & ":L" & ar.Count + 4, "G:J")
        objHoja.Range("B:B").ColumnWidth = 0

        archivo = ruta & "\Bajas.xls"
        i = 1

        While System.IO.File.Exists(archivo)
            archivo = ruta & "\Bajas(" & i & ").xls"
            i += 1
        End While
        Try
            objHoja.SaveAs(archivo, 56)
            ObjLibro.close(False)
            ObjExcel.Quit()
        Catch ex As Exception
            Try
                objHoja.SaveAs(archivo)
            Finally
                ObjLibro.close(False)
                ObjExcel.Quit()
            End Try
        End Try
        Return archivo
    End Function

    Private Function archivoCinta(ByVal ar As ArrayList) As String
        If ar.Count = 0 Then Return Nothing
        Dim ObjExcel As Object
        Dim ObjLibro As Object
        Dim objHoja As Object
        Dim indice As Integer
        Dim vDatos(,) As String
        Dim archivo As String
        Dim i As Integer


        ObjExcel = CreateObject("Excel.Application")
        ObjLibro = ObjExcel.Workbooks.Add
        objHoja = ObjExcel.Worksheets(1)
        padre.label1.Text = "Preparando fichero de Cinta"

        ' This layout has only two header rows. Data start at array row 2 (Excel row 3), so every
        ' range below ends at Count+2.
        ReDim vDatos(ar.Count + 4, 52)

        vDatos(0, 0) = "Nº IDENTIFICACIÓN" ' A'
        vDatos(0, 1) = "ALMACÉN DE DESTINO" ' B'
        vDatos(0, 2) = "CROTAL" ' C'
        vDatos(0, 3) = "Nº ALEATORIO" ' D'
        vDatos(0, 6) = "FECHA CAMBIO DE ALMACÉN" ' G'

        For indice = 0 To ar.Count - 1
            Dim s() As String = ar(indice).ToString.Split(";")
            ' Fields 2, 3 and 4 go to B, C and D. Field 7 goes to G and is the trigger for this
            ' list.
            vDatos(indice + 2, 0) = s(0)
            vDatos(indice + 2, 1) = s(2)
            vDatos(indice + 2, 2) = s(3)
            vDatos(indice + 2, 3) = s(4)
            vDatos(indice + 2, 6) = s(7)
        Next

        ' Headers are merged over two rows only, to match the shorter header block.
        objHoja.Range("A1:A2").Merge()
        objHoja.Range("B1:B2").Merge()
        objHoja.Range("C1:C2").Merge()
        objHoja.Range("D1:D2").Merge()
        objHoja.Range("G1:G2").Merge()

        Dim oRng As Object
        ' With 3 records this is "A1:G5", with data in Excel rows 3 to 5.
        oRng = objHoja.Range("A" & 1 & ":G" & ar.Count + 2)
        oRng.Value = vDatos
        oRng.columns.autofit()

        ' Only E and F are hidden; every other column up to G carries data.
        AjustarHoja(objHoja, "A" & 1 & ":G" & ar.Count + 2, "E:F")

        archivo = ruta & "\Cinta.xls"
        i = 1

        While System.IO.File.Exists(archivo)
            archivo = ruta & "\Cinta(" & i & ").xls"
            i += 1
        End While
        Try
            objHoja.SaveAs(archivo, 56)
            ObjLibro.close(False)
            ObjExcel.Quit()
        Catch ex As Exception
            Try
                objHoja.SaveAs(archivo)
            Finally
                ObjLibro.close(False)
                ObjExcel.Quit()
            End Try
        End Try
        Return archivo
    End Function

    Private Function archivoPartos(ByVal ar As ArrayList) As String
        If ar.Count = 0 Then Return Nothing
        Dim ObjExcel As Object
        Dim ObjLibro As Object
        Dim objHoja As Object
        Dim indice As Integer
        Dim vDatos(,) As String
        Dim archivo As String
        Dim i As Integer


        ObjExcel = CreateObject("Excel.Application")
        ObjLibro = ObjExcel.Workbooks.Add
        objHoja = ObjExcel.Worksheets(1)
        padre.label1.Text = "Preparando fichero de Partos"

        ' 53 columns are allocated, and the last one, BA at index 52, is the last column written.
        ReDim vDatos(ar.Count + 4, 52)

        vDatos(0, 0) = "Nº IDENTIFICACIÓN" ' A'
        vDatos(0, 2) = "CROTAL" ' C'

        vDatos(0, 42) = "TIPO PARTO" ' AQ'
        vDatos(0, 43) = "FECHA PARTO" ' AR'
        vDatos(0, 44) = "Nº CROTAL CRÍA 1" ' AS'
        vDatos(0, 45) = "SEXO CRÍA 1" ' AT'
        vDatos(0, 46) = "Nº ALEATORIO CRÍA 1" ' AU'
        vDatos(0, 47) = "Nº CROTAL CRÍA 2" ' AV'
        vDatos(0, 48) = "SEXO CRÍA 2" ' AW'
        vDatos(0, 49) = "Nº ALEATORIO CRÍA 2" ' AX'
        vDatos(0, 50) = "Nº CROTAL CRÍA 3" ' AY'
        vDatos(0, 51) = "SEXO CRÍA 3" ' AZ'
        vDatos(0, 52) = "Nº ALEATORIO CRÍA 3" ' BA'
        For indice = 0 To ar.Count - 1
            Dim s() As String = ar(indice).ToString.Split(";")
            vDatos(indice + 4, 0) = s(0)
            vDatos(indice + 4, 2) = s(3)

            ' Fields do not follow column order here. TIPO PARTO comes from field 31 and FECHA
            ' PARTO from field 38, the trigger. The three calves come from fields 32 to 37 as
            ' crotal and sex pairs, and the random-number column for each calf is written empty.
            vDatos(indice + 4, 42) = s(31)
            vDatos(indice + 4, 43) = s(38)
            vDatos(indice + 4, 44) = s(32)
            vDatos(indice + 4, 45) = s(33)
            vDatos(indice + 4, 46) = ""
            vDatos(indice + 4, 47) = s(34)
            vDatos(indice + 4, 48) = s(35)
            vDatos(indice + 4, 49) = ""
            vDatos(indice + 4, 50) = s(36)
            vDatos(indice + 4, 51) = s(37)
            vDatos(indice + 4, 52) = ""
        Next

        objHoja.Range("A1:A4").Merge()
        objHoja.Range("C1:C4").Merge()
        objHoja.Range("AQ1:AQ4").Merge()
        objHoja.Range("AR1:AR4").Merge()
        objHoja.Range("AS1:AS4").Merge()
        objHoja.Range("AT1:AT4").Merge()
        objHoja.Range("AU1:AU4").Merge()
        objHoja.Range("AV1:AV4").Merge()
        objHoja.Range("AW1:AW4").Merge()
        objHoja.Range("AX1:AX4").Merge()
        objHoja.Range("AY1:AY4").Merge()
        objHoja.Range("AZ1:AZ4").Merge()
        objHoja.Range("BA1:BA4").Merge()

        Dim oRng As Object
        oRng = objHoja.Range("A" & 1 & ":BA" & ar.Count + 4)
        oRng.Value = vDatos
        oRng.columns.autofit()
        ' B is hidden directly, and D to AP through AjustarHoja.
        objHoja.range(("B:B")).ColumnWidth = 0

        AjustarHoja(objHoja, "A" & 1 & ":BA" & ar.Count + 4, "D:AP")

        archivo = ruta & "\Partos.xls"
        i = 1

        While System.IO.File.Exists(archivo)
            archivo = ruta & "\Partos(" & i & ").xls"
            i += 1
        End While
        Try
            objHoja.SaveAs(archivo, 56)
            ObjLibro.close(False)
            ObjExcel.Quit()
        Catch ex As Exception
            Try
                objHoja.SaveAs(archivo)
            Finally
                ObjLibro.close(False)
                ObjExcel.Quit()
            End Try
        End Try
        Return archivo
    End Function

    Private Function archivoCubricion(ByVal ar As ArrayList) As String
        If ar.Count = 0 Then Return Nothing
        Dim ObjExcel As Object
        Dim ObjLibro As Object
        Dim objHoja As Object
        Dim indice As Integer
        Dim vDatos(,) As String
        Dim archivo As String
        Dim i As Integer


        ObjExcel = CreateObject("Excel.Application")
        ObjLibro = ObjExcel.Workbooks.Add
        objHoja = ObjExcel.Worksheets(1)
        padre.label1.Text = "Preparando fichero de Cubrición"

        ' 53 columns are allocated; the written range stops at S.
        ReDim vDatos(ar.Count + 4, 52)

        vDatos(0, 0) = "Nº IDENTIFICACIÓN" ' A'

        vDatos(0, 16) = "TIPO CUBRICIÓN" ' Q'
        vDatos(0, 17) = "MEDICAMENTO CUB." ' R'
        vDatos(0, 18) = "FECHA CUBRICIÓN" ' S'

        For indice = 0 To ar.Count - 1
            Dim s() As String = ar(indice).ToString.Split(";")
            vDatos(indice + 4, 0) = s(0)
            ' Q, R and S take fields 17, 18 and 19. Field 19 is the trigger for this list.
            vDatos(indice + 4, 16) = s(17)
            vDatos(indice + 4, 17) = s(18)
            vDatos(indice + 4, 18) = s(19)
        Next

        objHoja.Range("A1:A4").Merge()
        objHoja.Range("Q1:Q4").Merge()
        objHoja.Range("R1:R4").Merge()
        objHoja.Range("S1:S4").Merge()

        Dim oRng As Object
        oRng = objHoja.Range("A" & 1 & ":S" & ar.Count + 4)
        oRng.Value = vDatos
        oRng.columns.autofit()

        ' Everything between A and Q, that is B to P, is hidden.
        AjustarHoja(objHoja, "A" & 1 & ":S" & ar.Count + 4, "B:P")

        archivo = ruta & "\Cubricion.xls"
        i = 1

        While System.IO.File.Exists(archivo)
            archivo = ruta & "\Cubricion(" & i & ").xls"
            i += 1
        End While
        Try
            objHoja.SaveAs(archivo, 56)
            ObjLibro.close(False)
            ObjExcel.Quit()
        Catch ex As Exception
            Try
                objHoja.SaveAs(archivo)
            Finally
                ObjLibro.close(False)
                ObjExcel.Quit()
            End Try
        End Try
        Return archivo
    End Function

    Private Function archivoSecado(ByVal ar As ArrayList) As String
        If ar.Count = 0 Then Return Nothing
        Dim ObjExcel As Object
        Dim ObjLibro As Object
        Dim objHoja As Object
        Dim indice As Integer
        Dim vDatos(,) As String
        Dim archivo As String
        Dim i As Integer


        ObjExcel = CreateObject("Excel.Application")
        ObjLibro = ObjExcel.Workbooks.Add
        objHoja = ObjExcel.Worksheets(1)
        padre.label1.Text = "Preparando fichero de Secado"

        ReDim vDatos(ar.Count + 4, 52)

        vDatos(0, 0) = "Nº IDENTIFICACIÓN" ' A'

        vDatos(0, 13) = "FECHA SECADO" ' N'

        For indice = 0 To ar.Count - 1
            Dim s() As String = ar(indice).ToString.Split(";")
            ' Two header rows, with data from array row 2. Field 14 goes to N and is the trigger
            ' for this list.
            vDatos(indice + 2, 0) = s(0)
            vDatos(indice + 2, 13) = s(14)
        Next

        objHoja.Range("A1:A2").Merge()
        objHoja.Range("N1:N2").Merge()

        Dim oRng As Object
        oRng = objHoja.Range("A" & 1 & ":N" & ar.Count + 2)
        oRng.Value = vDatos
        oRng.columns.autofit()

        ' B to M are hidden, leaving only A and N visible.
        AjustarHoja(objHoja, "A" & 1 & ":N" & ar.Count + 2, "B:M")

        archivo = ruta & "\Secado.xls"
        i = 1

        While System.IO.File.Exists(archivo)
            archivo = ruta & "\Secado(" & i & ").xls"
            i += 1
        End While
        Try
            objHoja.SaveAs(archivo, 56)
            ObjLibro.close(False)
            ObjExcel.Quit()
        Catch ex As Exception
            Try
                objHoja.SaveAs(archivo)
            Finally
                ObjLibro.close(False)
                ObjExcel.Quit()
            End Try
        End Try
        Return archivo
    End Function

    Private Function archivoLechero(ByVal ar As ArrayList) As String
        If ar.Count = 0 Then Return Nothing
        Dim ObjExcel As Object
        Dim ObjLibro As Object
        Dim objHoja As Object
        Dim indice As Integer
        Dim vDatos(,) As String
        Dim archivo As String
        Dim i As Integer, f As Integer


        ObjExcel = CreateObject("Excel.Application")
        ObjLibro = ObjExcel.Workbooks.Add
        objHoja = ObjExcel.Worksheets(1)
        padre.label1.Text = "Preparando fichero de Control Lechero"

        ' One record can take two rows, so the row bound is doubled. With 3 records the array has
        ' rows 0 to 10, enough for the 4 header rows plus 6 data rows.
        ReDim vDatos(ar.Count * 2 + 4, 52)

        vDatos(0, 0) = "Nº IDENTIFICACIÓN" ' A'
        vDatos(0, 7) = "PRODUCCIÓN"
        vDatos(2, 7) = "MAÑANA"
        vDatos(0, 8) = "PRODUCCIÓN"
        vDatos(2, 8) = "TARDE"
        vDatos(0, 9) = "FECHA" ' J'
        ' f is the next free array row, starting below the four header rows.
        f = 4
        For indice = 0 To ar.Count - 1
            Dim s() As String = ar(indice).ToString.Split(";")
            ' Field 8 goes to the morning column and field 10 to FECHA. A record can reach this
            ' list through field 11 alone, and then J may be empty on its first row.
            vDatos(f, 0) = s(0)
            vDatos(f, 7) = s(8)
            vDatos(f, 9) = s(10)
            ' When field 9 equals field 10, the record stays on one row and the morning figure
            ' s(8) is copied into the afternoon column. Otherwise, if field 11 is filled, a second
            ' row for the same animal carries field 9 as afternoon production and field 11 as its
            ' date.
            If s(9) = s(10) Then
                vDatos(f, 8) = s(8)
            Else
                If s(11) <> "" Then
                    f += 1
                    vDatos(f, 0) = s(0)
                    vDatos(f, 8) = s(9)
                    vDatos(f, 9) = s(11)
                End If
            End If
            ' When the loop ends, f is one past the last written array row. That equals the Excel
            ' number of that row, because Excel counts rows from 1.
            f += 1
        Next

        objHoja.Range("A1:A4").Merge()
        objHoja.Range("H1:H2").Merge()
        objHoja.Range("H3:H4").Merge()
        objHoja.Range("I1:I2").Merge()
        objHoja.Range("I3:I4").Merge()
        objHoja.Range("J1:J4").Merge()

        Dim oRng As Object
        ' Example: with two records, the first has fields 9 and 10 equal (array row 4). The second
        ' has them different and field 11 filled (array rows 5 and 6). f ends at 7, so the range
        ' is A1:J7 with data in Excel rows 5 to 7.
        oRng = objHoja.Range("A" & 1 & ":J" & f)
        oRng.Value = vDatos
        oRng.columns.autofit()

        ' B to G are hidden through AjustarHoja, over the same rows f covers.
        AjustarHoja(objHoja, "A" & 1 & ":J" & f, "B:G")

        archivo = ruta & "\Lechero.xls"
        i = 1

        While System.IO.File.Exists(archivo)
            archivo = ruta & "\Lechero(" & i & ").xls"
            i += 1
        End While
        Try
            objHoja.SaveAs(archivo, 56)
            ObjLibro.close(False)
            ObjExcel.Quit()
        Catch ex As Exception
            Try
                objHoja.SaveAs(archivo)
            Finally
                ObjLibro.close(False)
                ObjExcel.Quit()
            End Try
        End Try
        Return archivo
    End Function


    Private Function archivoEcografia(ByVal ar As ArrayList) As String
        If ar.Count = 0 Then Return Nothing
        Dim ObjExcel As Object
        Dim ObjLibro As Object
        Dim objHoja As Object
        Dim indice As Integer
        Dim vDatos(,) As String
        Dim archivo As String
        Dim i As Integer


        ObjExcel = CreateObject("Excel.Application")
        ObjLibro = ObjExcel.Workbooks.Add
        objHoja = ObjExcel.Worksheets(1)
        padre.label1.Text = "Preparando fichero de Ecografías"

        ' 53 columns are allocated; the written range stops at P.
        ReDim vDatos(ar.Count + 4, 52)

        vDatos(0, 0) = "Nº IDENTIFICACIÓN" ' A'

        vDatos(0, 14) = "RESULTADO" ' O'
        vDatos(0, 15) = "F. ECOGRAFÍA" ' P'

        For indice = 0 To ar.Count - 1
            Dim s() As String = ar(indice).ToString.Split(";")
            ' Two header rows, with data from array row 2. Field 15 goes under RESULTADO and field
            ' 16, the trigger, under F. ECOGRAFÍA.
            vDatos(indice + 2, 0) = s(0)
            vDatos(indice + 2, 14) = s(15)
            vDatos(indice + 2, 15) = s(16)
        Next

        objHoja.Range("A1:A2").Merge()
        objHoja.Range("O1:O2").Merge()
        objHoja.Range("P1:P2").Merge()

        Dim oRng As Object
        ' The value range reaches Count+4, two rows past the last record. Those rows receive empty
        ' array entries, while the formatting below stops at Count+2.
        oRng = objHoja.Range("A" & 1 & ":P" & ar.Count + 4)
        oRng.Value = vDatos
        oRng.columns.autofit()

        ' B to N are hidden, leaving A, O and P visible.
        AjustarHoja(objHoja, "A" & 1 & ":P" & ar.Count + 2, "B:N")

        archivo = ruta & "\Ecografia.xls"
        i = 1

        While System.IO.File.Exists(archivo)
            archivo = ruta & "\Ecografia(" & i & ").xls"
            i += 1
        End While
        Try
            objHoja.SaveAs(archivo, 56)
            ObjLibro.close(False)
            ObjExcel.Quit()
        Catch ex As Exception
            Try
                objHoja.SaveAs(archivo)
            Finally
                ObjLibro.close(False)
                ObjExcel.Quit()
            End Try
        End Try
        Return archivo
    End Function

    Private Function archivoLista(ByVal ar As ArrayList) As String
        If ar.Count = 0 Then Return Nothing
        Dim ObjExcel As Object
        Dim ObjLibro As Object
        Dim objHoja As Object
        Dim indice As Integer
        Dim vDatos(,) As String
        Dim archivo As String
        Dim i As Integer


        ObjExcel = CreateObject("Excel.Application")
        ObjLibro = ObjExcel.Workbooks.Add
        objHoja = ObjExcel.Worksheets(1)
        padre.label1.Text = "Preparando fichero de Lista"

        ' 59 columns, A through BG, are allocated to match the written range.
        ReDim vDatos(ar.Count * 2 + 4, 58)

        vDatos(0, 0) = "Nº IDENTIFICACIÓN" ' A'
        vDatos(0, 55) = "F1" ' BD'
        vDatos(0, 56) = "F2" ' BE'
        vDatos(0, 57) = "F3" ' BF'
        vDatos(0, 58) = "FECHA" ' BG'
        For indice = 0 To ar.Count - 1
            Dim s() As String = ar(indice).ToString.Split(";")
            vDatos(indice + 2, 0) = s(0)
            ' Field 29 is compared in upper case, but its original text is stored. A value of "f2"
            ' lands in BE as "f2". Any other value leaves BD to BF blank for that row.
            Select Case s(29).ToUpper
                Case "F1"
                    vDatos(indice + 2, 55) = s(29)
                Case "F2"
                    vDatos(indice + 2, 56) = s(29)
                Case "F3"
                    vDatos(indice + 2, 57) = s(29)
            End Select
            ' Field 30 is the trigger for this list and is always written to FECHA, whatever field
            ' 29 held.
            vDatos(indice + 2, 58) = s(30)
        Next

        objHoja.Range("A1:A2").Merge()
        objHoja.Range("BD1:BD2").Merge()
        objHoja.Range("BE1:BE2").Merge()
        objHoja.Range("BF1:BF2").Merge()
        objHoja.Range("BG1:BG2").Merge()

        Dim oRng As Object
        oRng = objHoja.Range("A" & 1 & ":BG" & ar.Count + 2)
        oRng.Value = vDatos
        oRng.columns.autofit()

        ' B to BC are hidden, leaving A and the four BD to BG columns.
        AjustarHoja(objHoja, "A" & 1 & ":BG" & ar.Count + 2, "B:BC")

        archivo = ruta & "\Lista.xls"
        i = 1

        While System.IO.File.Exists(archivo)
            archivo = ruta & "\Lista(" & i & ").xls"
            i += 1
        End While
        Try
            objHoja.SaveAs(archivo, 56)
            ObjLibro.close(False)
            ObjExcel.Quit()
        Catch ex As Exception
            Try
                objHoja.SaveAs(archivo)
            Finally
                ObjLibro.close(False)
                ObjExcel.Quit()
            End Try
        End Try
        Return archivo
    End Function

    Private Function archivoPuesta(ByVal ar As ArrayList) As String
        If ar.Count = 0 Then Return Nothing
        Dim ObjExcel As Object
        Dim ObjLibro As Object
        Dim objHoja As Object
        Dim indice As Integer
        Dim vDatos(,) As String
        Dim archivo As String
        Dim i As Integer


        ObjExcel = CreateObject("Excel.Application")
        ObjLibro = ObjExcel.Workbooks.Add
        objHoja = ObjExcel.Worksheets(1)
        padre.label1.Text = "Preparando fichero de Puesta de Bolos"

        ' 53 columns are allocated; the written range stops at F.
        ReDim vDatos(ar.Count + 4, 52)

        vDatos(0, 0) = "Nº IDENTIFICACIÓN" ' A'
        vDatos(0, 2) = "CROTAL" ' C'
        vDatos(0, 3) = "Nº ALEATORIO" ' D'
        vDatos(0, 5) = "FECHA" ' f'

        For indice = 0 To ar.Count - 1
            Dim s() As String = ar(indice).ToString.Split(";")
            vDatos(indice + 4, 0) = s(0)
            vDatos(indice + 4, 2) = s(3)
            vDatos(indice + 4, 3) = s(4)
            ' Field 39 is the trigger for this list and goes under FECHA in column F.
            vDatos(indice + 4, 5) = s(39) 'f
        Next

        objHoja.Range("A1:A4").Merge()
        objHoja.Range("C1:C4").Merge()
        objHoja.Range("D1:D4").Merge()
        objHoja.Range("F1:F4").Merge()
        Dim oRng As Object
        oRng = objHoja.Range("A" & 1 & ":F" & ar.Count + 4)
        oRng.Value = vDatos
        oRng.columns.autofit()
        ' B and E are hidden here directly. AjustarHoja is called without an empty range, so it
        ' hides nothing itself.
        objHoja.Range("B:B").ColumnWidth = 0
        objHoja.Range("E:E").ColumnWidth = 0
        AjustarHoja(objHoja, "A" & 1 & ":F" & ar.Count + 4)

        ' The base name contains spaces, and the numbered variant inserts "(n)" before the
        ' extension.
        archivo = ruta & "\Puesta de bolos.xls"
        i = 1

        While System.IO.File.Exists(archivo)
            archivo = ruta & "\Puesta de bolos(" & i & ").xls"
            i += 1
        End While
        Try
            objHoja.SaveAs(archivo, 56)
            ObjLibro.close(False)
            ObjExcel.Quit()
        Catch ex As Exception
            Try
                objHoja.SaveAs(archivo)
            Finally
                ObjLibro.close(False)
                ObjExcel.Quit()
            End Try
        End Try
        Return archivo
    End Function

    Public Function Generar(ByVal origen As String) As Boolean
        ' Reads key destino of section General from settings.ini next to the executable, through
        ' iniaccess.INIRead. A folder under My Documents is passed as the third argument.
        ruta = iniaccess.INIRead(My.Application.Info.DirectoryPath & "\settings.ini", "General", "destino", My.Computer.FileSystem.SpecialDirectories.MyDocuments & "\Miveto\Unitransfer\")
        ' Either way exactly one backslash separates the setting from "SAT Garbetix". A subfolder
        ' named after the current day, in dd_MM_yyyy format, follows it.
        If ruta.EndsWith("\") Then
            ruta += "SAT Garbetix\" & Now.ToString("dd_MM_yyyy")
        Else
            ruta += "\SAT Garbetix\" & Now.ToString("dd_MM_yyyy")
        End If

        ' CreateDirectory also builds any missing parent folders of the path.
        If Not System.IO.Directory.Exists(ruta) Then System.IO.Directory.CreateDirectory(ruta)

        ' The whole file is read at once.
        Dim vtr() As String = System.IO.File.ReadAllLines(origen)
        For Each s As String In vtr
            ' Every record needs at least 42 fields, since field 41 is read below. A shorter line,
            ' a blank one included, is skipped.
            Dim x() As String = s.Split(";")
            ' Split keeps empty fields, so a line with 41 semicolons already yields 42 fields and
            ' passes this check.
            If x.Length < 42 Then Continue For
            '' extraer proceso
            If x(6) <> "" Then arAltas.Add(s)
            ' The tests are independent of one another, so a line with several trigger fields
            ' filled feeds several workbooks.
            If x(13) <> "" Then arBajas.Add(s)
            If x(7) <> "" Then arCinta.Add(s)
            If x(38) <> "" Then arPartos.Add(s)
            If x(19) <> "" Then arCubricion.Add(s)
            If x(14) <> "" Then arSecado.Add(s)
            If x(10) <> "" Then arLechero.Add(s)
            ' The Lechero list takes records with field 10 or field 11 filled, and the Contains
            ' check keeps a record with both from entering twice. Contains compares string
            ' content, so an identical later line that qualifies only through field 11 is also
            ' left out.
            If x(11) <> "" Then If Not arLechero.Contains(s) Then arLechero.Add(s)
            If x(16) <> "" Then arEcografia.Add(s)
            If x(30) <> "" Then arLista.Add(s)
            If x(39) <> "" Then arPuesta.Add(s)
            If x(24) <> "" Then arVacunacion.Add(s)
            If x(41) <> "" Then arCualificacion.Add(s)
        Next

        ' archivos gathers the paths of saved workbooks. The builders run one after another in
        ' this fixed order, and each starts and quits its own Excel process.
        Dim archivos As New ArrayList, nombre As String

        ' Each builder returns Nothing for an empty list, so only workbooks that were actually
        ' written are counted and opened.
        nombre = archivoAltas(arAltas)
        If Not nombre Is Nothing Then archivos.Add(nombre)

        nombre = archivoBajas(arBajas)
        If Not nombre Is Nothing Then archivos.Add(nombre)

        nombre = archivoVacunacion(arVacunacion)
        If Not nombre Is Nothing Then archivos.Add(nombre)

        nombre = archivoCinta(arCinta)
        If Not nombre Is Nothing Then archivos.Add(nombre)

        nombre = archivoPartos(arPartos)
        If Not nombre Is Nothing Then archivos.Add(nombre)

        nombre = archivoCubricion(arCubricion)
        If Not nombre Is Nothing Then archivos.Add(nombre)

        nombre = archivoSecado(arSecado)
        If Not nombre Is Nothing Then archivos.Add(nombre)

        nombre = archivoLechero(arLechero)
        If Not nombre Is Nothing Then archivos.Add(nombre)

        nombre = archivoEcografia(arEcografia)
        If Not nombre Is Nothing Then archivos.Add(nombre)

        nombre = archivoLista(arLista)
        If Not nombre Is Nothing Then archivos.Add(nombre)

        nombre = archivoPuesta(arPuesta)
        If Not nombre Is Nothing Then archivos.Add(nombre)


        nombre = archivoCualificacion(arCualificacion)
        If Not nombre Is Nothing Then archivos.Add(nombre)

        ' Tareas totales is the number of workbooks saved, not the number of input lines.
        padre.label1.Text = "Proceso finalizado con éxito." & vbCrLf & "Tareas totales: " & archivos.Count

        ' Each saved path is handed to Process.Start to be opened, only after every workbook has
        ' been written and its Excel process has quit.
        For Each archivo As Object In archivos
            Process.Start(archivo)
        Next

        ' True is the only value returned. Any exception from reading the file, from Excel or from
        ' saving propagates to the caller instead of producing False.
        Return True
    End Function

    ''' <summary>
    ''' Formats the written block and can hide a column range first. Passing RangoVacio as Nothing
    ''' skips the hiding.
    ''' </summary>
    Private Sub AjustarHoja(ByRef Hoja As Object, ByVal RangoValores As String, Optional ByVal RangoVacio As String = Nothing)
        Dim rango As Object

        If Not RangoVacio Is Nothing Then
            ' A column width of 0 hides the columns while keeping their cells in place.
            Hoja.Range(RangoVacio).ColumnWidth = 0
        End If
        rango = Hoja.Range(RangoValores)
        With rango
            ' -4108 is Excel's centre alignment, applied both horizontally and vertically.
            .HorizontalAlignment = -4108
            .VerticalAlignment = -4108
            .WrapText = False
            .Orientation = 0
            .AddIndent = False
            .IndentLevel = 0
            .ShrinkToFit = False
            ' -5002 is Excel's context reading order.
            .ReadingOrder = -5002
        End With
        ' Borders 5 and 6 are the two diagonals, set to line style 0. Borders 7 to 10 are the
        ' left, top, bottom and right edges, and 11 and 12 are the inside vertical and horizontal
        ' lines.
        rango.Borders(5).LineStyle = 0
        rango.Borders(6).LineStyle = 0
        With rango.Borders(7)
            ' LineStyle 1 is a continuous line and Weight 2 a thin one, so together the six
            ' borders below draw a thin grid around every cell of the block.
            .LineStyle = 1
            .ColorIndex = 0
            .TintAndShade = 0
            .Weight = 2
        End With
        With rango.Borders(8)
            .LineStyle = 1
            .ColorIndex = 0
            .TintAndShade = 0
            .Weight = 2
        End With
        With rango.Borders(9)
            .LineStyle = 1
            .ColorIndex = 0
            .TintAndShade = 0
            .Weight = 2
        End With
        With rango.Borders(10)
            .LineStyle = 1
            .ColorIndex = 0
            .TintAndShade = 0
            .Weight = 2
        End With
        With rango.Borders(11)
            .LineStyle = 1
            .ColorIndex = 0
            .TintAndShade = 0
            .Weight = 2
        End With
        ' Inside horizontal lines need at least two rows. Every layout has a header block above
        ' its data, so the block always has at least three rows.
        With rango.Borders(12)
            .LineStyle = 1
            .ColorIndex = 0
            .TintAndShade = 0
            .Weight = 2
        End With
    End Sub

End Class

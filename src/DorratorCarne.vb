' Reads a semicolon-separated source file and sorts its rows into three tables (births, deaths and
' lists), using the S flags in fields 10 to 12. Birth rows gain up to four offspring taken from
' the log file that RutaDelLog gives for the same source path. That log also supplies two more
' tables directly. Each table keeps its header in row 0, is turned into a 2D array, written into a
' new Excel workbook over late-bound COM, saved under a dated folder and then opened. Convertir
' fills resultado, which getResultado only returns once Convertir has finished.
Imports System.IO
Public Class DorratorCarne

    Private padre As conversiones
    ''' <summary>
    ''' origen is the source file path; resultado stays Nothing until Convertir reaches its end.
    ''' </summary>
    Private origen, resultado As String

    Public Sub New(ByVal _padre As conversiones, ByVal _origen As String)

        padre = _padre
        origen = _origen

    End Sub

    ''' <summary>
    ''' Every source row needs at least 13 fields or campos(12) throws; nothing here catches
    ''' exceptions, so a failure leaves resultado unset and no True is returned.
    ''' </summary>
    Public Function Convertir() As Boolean

        'Ficheros generados
        Dim ficheros(0) As String
        'Ficheros trabajo
        Dim lineasOrigen() As String = File.ReadAllLines(origen)
        ' Each table starts with its header at index 0, so ArrayBidimensional takes the column
        ' count from the header and CreaExcel sees a one-row table as empty.
        Dim lineasBajas(0) As String
        lineasBajas(0) = "EID;CROTAL;SEXO;CAUSA;FECHA"
        Dim lineasPartos(0) As String
        lineasPartos(0) = "EID;CROTAL;TIPO;OBSERVACIONES;FECHA PARTO;TIPO NAC.1;CROTAL 1;SEXO 1;TIPO NAC.2;CROTAL 2;SEXO 2;TIPO NAC.3;CROTAL 3;SEXO 3;TIPO NAC.4;CROTAL 4;SEXO 4"
        Dim lineasListas(0) As String
        lineasListas(0) = "EID;CROTAL;LISTA;FECHA"
        Dim numPartos, numBajas, numListas, contadorLineas As Integer
        contadorLineas = 0
        numBajas = 0 : numPartos = 0 : numListas = 0

        'Lineas log
        Dim lineasBajaCorderos() As String
        Dim lineasManejoCorderos() As String

        For Each linea In lineasOrigen

            contadorLineas += 1

            ' The label is refreshed every tenth row, and DoEvents lets the form repaint during
            ' the loop.
            If (contadorLineas Mod 10 = 0) Then

                padre.label1.Text = "Procesando línea " & contadorLineas & " de " & lineasOrigen.Length
                Application.DoEvents()

            End If

            Dim campos() As String = linea.Split(";")
            ' The ID is prefixed for output only; buscaPartos below still matches on the raw
            ' campos(0).
            Dim codigoBolo As String = Bolo(campos(0))

            ' The three flag checks are independent, so one row can land in any mix of births,
            ' deaths and lists.
            If campos(11) = "S" Then

                'Partos 
                numPartos += 1
                Array.Resize(lineasPartos, lineasPartos.Length + 1)
                ' campos(4) plus the twelve fields from buscaPartos make 17 fields, matching the
                ' birth header.
                Dim lineaSalidaPartos As String = codigoBolo & ";" & campos(1) & ";" & campos(2) & ";" & campos(3) & ";" & campos(4) & buscaPartos(campos(0))
                lineasPartos(lineasPartos.Length - 1) = lineaSalidaPartos

            End If

            If campos(10) = "S" Then

                'Bajas 
                numBajas += 1
                Array.Resize(lineasBajas, lineasBajas.Length + 1)
                Dim lineaSalidaBajas As String = codigoBolo & ";" & campos(1) & ";" & campos(5) & ";" & campos(6) & ";" & campos(7)
                lineasBajas(lineasBajas.Length - 1) = lineaSalidaBajas

            End If

            If campos(12) = "S" Then

                'Listas 
                numListas += 1
                Array.Resize(lineasListas, lineasListas.Length + 1)
                Dim lineaSalidaListas As String = codigoBolo & ";" & campos(1) & ";" & campos(8) & ";" & campos(9)
                lineasListas(lineasListas.Length - 1) = lineaSalidaListas

            End If

        Next

        'Logs
        lineasBajaCorderos = BuscaBajasCorderos()
        lineasManejoCorderos = BuscaManejoCorderos()

        padre.label1.Text = "Preparando ficheros Excel"
        Application.DoEvents()

        Dim arrEXCELpartos(lineasPartos.Length, 17) As String
        Dim arrEXCELbajas(lineasBajas.Length, 5) As String
        Dim arrEXCELlistas(lineasListas.Length, 4) As String
        Dim arrEXCELbajasCorderos(lineasBajaCorderos.Length, 4) As String
        Dim arrEXCELmanejoCorderos(lineasManejoCorderos.Length, 4) As String

        ' ArrayBidimensional builds and returns its own array, sized from each list.
        arrEXCELpartos = ArrayBidimensional(lineasPartos)
        arrEXCELbajas = ArrayBidimensional(lineasBajas)
        arrEXCELlistas = ArrayBidimensional(lineasListas)
        arrEXCELbajasCorderos = ArrayBidimensional(lineasBajaCorderos)
        arrEXCELmanejoCorderos = ArrayBidimensional(lineasManejoCorderos)

        padre.label1.Text = "Preparando ficheros Excel" & vbCrLf & "PARTOS"
        Application.DoEvents()

        ' CreaExcel returns Nothing for a header-only table, and then no path is recorded.
        Dim fich_partos As String = CreaExcel("Parideras", arrEXCELpartos) 'NombreFichero

        If Not fich_partos Is Nothing Then

            ' ficheros always keeps one spare slot at the end; after two files it holds three
            ' entries with the last one Nothing.
            ficheros(ficheros.Length - 1) = fich_partos
            Array.Resize(ficheros, ficheros.Length + 1)

        End If

        padre.label1.Text = "Preparando ficheros Excel" & vbCrLf & "BAJAS"
        Application.DoEvents()

        Dim fich_bajas As String = CreaExcel("Bajas", arrEXCELbajas) 'NombreFichero

        If Not fich_bajas Is Nothing Then

            ficheros(ficheros.Length - 1) = fich_bajas
            Array.Resize(ficheros, ficheros.Length + 1)

        End If

        padre.label1.Text = "Preparando ficheros Excel" & vbCrLf & "LISTAS"
        Application.DoEvents()

        Dim fich_listas As String = CreaExcel("Listas", arrEXCELlistas) 'NombreFichero

        If Not fich_listas Is Nothing Then

            ficheros(ficheros.Length - 1) = fich_listas
            Array.Resize(ficheros, ficheros.Length + 1)

        End If

        padre.label1.Text = "Preparando ficheros Excel" & vbCrLf & "BAJAS CORDEROS"
        Application.DoEvents()

        Dim fich_bajasCorderos As String = CreaExcel("Bajas Corderos", arrEXCELbajasCorderos) 'NombreFichero

        If Not fich_bajasCorderos Is Nothing Then

            ficheros(ficheros.Length - 1) = fich_bajasCorderos
            Array.Resize(ficheros, ficheros.Length + 1)

        End If

        padre.label1.Text = "Preparando ficheros Excel" & vbCrLf & "MANEJO CORDEROS"
        Application.DoEvents()

        Dim fich_manejoCorderos As String = CreaExcel("Manejo Corderos", arrEXCELmanejoCorderos) 'NombreFichero

        If Not fich_manejoCorderos Is Nothing Then

            ' The last file fills the spare slot without growing the array, so no empty slot is
            ' left to trim.
            ficheros(ficheros.Length - 1) = fich_manejoCorderos

        End If
        ' A free slot that no file took is dropped.
        If ficheros(ficheros.Length - 1) Is Nothing Then Array.Resize(ficheros, ficheros.Length - 1)

        For Each fichero As String In ficheros

            ' Each saved workbook is opened with whatever program the shell associates with .xls.
            Process.Start(fichero)

        Next

        ' The line count covers every source row, including rows that went into no table.
        resultado = "Proceso finalizado con éxito." & vbCrLf & _
        "Líneas procesadas: " & lineasOrigen.Length & vbCrLf & _
        "Total archivos: " & ficheros.Length

        Return True

    End Function

    ''' <summary>
    ''' Column count comes from row 0, and shorter rows leave trailing cells Nothing; for example,
    ''' ["A;B;C","1;2"] gives a 2x3 array whose cell (1,2) is Nothing.
    ''' </summary>
    Private Function ArrayBidimensional(ByVal arr() As String) As String(,)

        Dim numLineas As Integer = arr.Length
        Dim numCampos As Integer = arr(0).Split(";").Length
        Dim arrCastBide(numLineas - 1, numCampos - 1) As String
        For i As Integer = 0 To numLineas - 1

            Dim lc() As String = arr(i).Split(";")
            For j As Integer = 0 To lc.Length - 1

                arrCastBide(i, j) = lc(j)

            Next

        Next

        Return arrCastBide

    End Function

    ''' <summary>
    ''' Reads the log again, and each row with a non-empty field 6 yields fields 2, 3, 5 and 6; log
    ''' rows need at least 7 fields.
    ''' </summary>
    Private Function BuscaBajasCorderos()

        Dim lineas() As String = File.ReadAllLines(RutaDelLog(origen))
        Dim lineasBajasCorderos(0) As String
        lineasBajasCorderos(0) = "CROTAL;SEXO;CAUSA;FECHA"

        For Each linea In lineas

            Dim lc() As String = linea.Split(";")

            If lc(6) <> "" Then

                Array.Resize(lineasBajasCorderos, lineasBajasCorderos.Length + 1)
                lineasBajasCorderos(lineasBajasCorderos.Length - 1) = lc(2) & ";" & lc(3) & ";" & lc(5) & ";" & lc(6)

            End If

        Next

        Return lineasBajasCorderos

    End Function

    ''' <summary>
    ''' Same pattern as BuscaBajasCorderos, but keyed on field 9, yielding fields 2, 7, 8 and 9; log
    ''' rows need at least 10 fields.
    ''' </summary>
    Private Function BuscaManejoCorderos()

        Dim lineas() As String = File.ReadAllLines(RutaDelLog(origen))
        Dim lineasManejo(0) As String
        lineasManejo(0) = "CROTAL;MOTIVO;OBSERVACIONES;FECHA"

        For Each linea In lineas

            Dim lc() As String = linea.Split(";")

            If lc(9) <> "" Then

                Array.Resize(lineasManejo, lineasManejo.Length + 1)
                lineasManejo(lineasManejo.Length - 1) = lc(2) & ";" & lc(7) & ";" & lc(8) & ";" & lc(9)

            End If

        Next

        Return lineasManejo

    End Function

    ''' <summary>
    ''' Rereads the whole log on each call, so it runs once per birth row. Each log row whose field
    ''' 0 equals the mother adds ";f1;f2;f3".
    ''' </summary>
    Private Function buscaPartos(ByVal madre As String) As String

        Dim lineas() As String = File.ReadAllLines(RutaDelLog(origen))
        Dim hijos As String = ""
        Dim contador As Integer = 0

        For Each linea In lineas

            Dim lc() As String = linea.Split(";")
            If lc(0) = madre Then

                hijos = hijos & ";" & lc(1) & ";" & lc(2) & ";" & lc(3)
                contador += 1

            End If

        Next

        ' Pads up to four offspring with ";;;" each; one match gives ";a;b;c" plus nine more
        ' semicolons, twelve fields in all.
        While contador < 4

            hijos = hijos & ";;;"
            contador += 1

        End While

        Return hijos

    End Function

    ''' <summary>
    ''' For example, "724123" becomes "A0040000724123", and any other ID gets "A0000000" in front.
    ''' </summary>
    Private Function Bolo(ByVal _bolo As String) As String

        If _bolo.StartsWith("724") Then

            Return "A0040000" & _bolo

        End If

        Return "A0000000" & _bolo

    End Function

    ''' <summary>
    ''' Returns the saved path, or Nothing when the table holds only its header.
    ''' </summary>
    Private Function CreaExcel(ByVal tarea As String, ByVal lineas(,) As String) As String

        'ENTRADA Array lineas con cabecera
        '       tarea (Bajas, Listas, Parideras, Bajas Corderos, Manejo Corderos)
        'SALIDA Fichero spread preparado

        If lineas.GetLength(0) <= 1 Then

            Return Nothing

        End If

        Const xlsWorksheet = 56
        Dim contador As Integer = 0

        Dim excelApp As Object, excelLibro, excelHoja As Object
        excelApp = CreateObject("Excel.Application")  'abre la aplicacion Excel 
        excelLibro = excelApp.Workbooks.Add  'crea un nuevo libro dentro de la aplicacion 
        excelHoja = excelLibro.Worksheets(1)    'primera hoja del libro 

        ' Bounds are zero-based, so a 12x5 array yields 12 rows and 5 fields.
        Dim numFilas As Integer = lineas.GetUpperBound(0) + 1
        Dim numCampos As Integer = lineas.GetUpperBound(1) + 1

        Dim rango As String

        ' numFilas holds the row count and numCampos the field count, so 12 rows of 5 fields give the
        ' range A1:E12. The range must match the array size exactly for the assignment below.
        Dim ultimaColumna As String = calculoLetraXLS(numCampos).ToUpper

        rango = "A1:" & ultimaColumna & numFilas

        excelHoja.Range(rango).Value = lineas 'Inserta el bideciminal

        ' The base folder comes from the Destino key of the General section in settings.ini beside
        ' the executable, or defaults to Miveto under My Documents.
        Dim directorioCarne As String = iniaccess.INIRead(My.Application.Info.DirectoryPath & "\settings.ini", "General", "Destino", My.Computer.FileSystem.SpecialDirectories.MyDocuments & "\Miveto")

        ' Checking for a trailing backslash avoids doubling it before "Carne\dd-MM-yyyy\".
        If directorioCarne.EndsWith("\") Then

            directorioCarne = directorioCarne & "Carne\" & Now.ToString("dd-MM-yyyy") & "\"

        Else

            directorioCarne = directorioCarne & "\Carne\" & Now.ToString("dd-MM-yyyy") & "\"

        End If

        If Not Directory.Exists(directorioCarne) Then
            Directory.CreateDirectory(directorioCarne)
        End If

        excelHoja.Columns("A:" & ultimaColumna).EntireColumn.AutoFit()

        ' The date column is the fifth in the deaths and births headers and the fourth in the
        ' others; the name test ignores case.
        If tarea.ToUpper = "BAJAS" Or tarea.ToUpper = "PARIDERAS" Then

            excelHoja.Columns.Sort(excelHoja.Range("E:E"), 1, , , , , , 1, , , 1, 1, 0) 'ordena el rango de fechas

        Else

            excelHoja.Columns.Sort(excelHoja.Range("D:D"), 1, , , , , , 1, , , 1, 1, 0) 'ordena el rango de fechas

        End If

        Dim nombreFichero As String = directorioCarne & tarea & ".xls"

        ' An existing name is never overwritten: Bajas.xls leads to Bajas(1).xls, then
        ' Bajas(2).xls.
        While File.Exists(nombreFichero)

            contador += 1
            nombreFichero = directorioCarne & tarea & "(" & contador & ").xls"

        End While

        Try

            ' The constant is passed as the SaveAs format argument; if that call throws, the catch
            ' saves again with no format given.
            excelHoja.SaveAs(nombreFichero, xlsWorksheet) 'nombrefichero seria el nombre del libreo a guardar Excel 
            excelLibro.close(False)

        Catch ex As Exception

            excelHoja.SaveAs(nombreFichero)
            excelLibro.close(False)

        End Try

        ' The workbook is already closed without prompting, so Quit ends this Excel instance.
        excelApp.Quit()

        Return nombreFichero

    End Function

    ''' <summary>
    ''' Maps 1 to 26 to A to Z through Chr(valor+64), so 17 gives "Q". Above 26 it returns "A" plus
    ''' Chr(valor+38), so 27 gives "AA"; this covers up to 52 ("AZ").
    ''' </summary>
    Private Function calculoLetraXLS(ByVal valor As Integer) As String

        If valor <= 26 Then

            Return Chr(valor + 64)

        End If

        Return "A" & Chr(valor + 38)

    End Function

    ''' <summary>
    ''' Returns Nothing until Convertir has completed.
    ''' </summary>
    Public Function getResultado() As String

        Return resultado

    End Function

End Class

Imports System.IO
Imports System.Data.OleDb
Imports System.Management
Partial Public Class Avanzadas
    Inherits System.Windows.Forms.Form

    '	FUNCION CONVERSION DE EXCEL A TXT
    Function xls_txt(ByVal RutaDeFichero As String) As String
        Dim xlApp As Object = CreateObject("Excel.Application")
        Try
        Dim xlBook As Object = xlApp.Workbooks.Open(RutaDeFichero)
        Dim xlHoja As Object = xlBook.Worksheets(1)

        Dim xlbookNew As Object = xlApp.Workbooks.Add
        Dim xlHojaNew As Object = xlbookNew.Worksheets(1)
        If FilaInicioTabla > 1 Then
            ' Rows above the table start are deleted from the source sheet so copied columns begin
            ' at the header, e.g. FilaInicioTabla 3 deletes rows 1:2. The source is closed without
            ' saving, so its file is left unchanged.
            xlHoja.Rows("1:" & CStr(FilaInicioTabla - 1)).Delete()
        End If
        Dim posiciones As String() = columnasMarcadas.Split(New Char() {";"c})
        If posiciones.Length = 0 Or posiciones.Length = 1 And posiciones(0) = "" Then
            Throw New Exception(m.GetString("ErrorNoColumnasPrincipal"))
        End If
        Dim c As String
        Dim columEncontrada As Boolean = False

        'PASO LAS COLUMNAS NECESARIAS AL OTRO LIBRO NUEVO
        If RadioMantener.Checked = True Then
            For letra As Integer = 65 To Asc(UltimaColumna)
                'copio y pego cada columna
                If letra <= 90 Then
                    'PRIMERAS COLUMNAS (A à Z)
                    c = Chr(letra)

                Else
                    'A PARTIR DE LA AA EN ADELANTE
                    c = "A" & Chr(letra - 26)
                End If

                Dim c2 As String
                Dim aColumnas As String() = columnasMarcadas.Split(New Char() {";"c})
                Dim columnaencontrada2 As Boolean = False
                ' Stops before the last split element, so only the entries before a trailing
                ' semicolon are compared.
                For indice As Integer = 0 To aColumnas.Length - 2
                    If aColumnas(indice) = c Then
                        columnaencontrada2 = True
                        Exit For
                    End If
                Next

                ' A marked column keeps its original letter in the new sheet, and an unmarked one
                ' keeps its place with "##" in row 1.
                If columnaencontrada2 Then
                    'SI ESTA LA COLUMNA MARCADA, SE COPIA. SI NO, SE ESCRIBE ##

                    xlHoja.Columns(c & ":" & c).EntireColumn.Copy()

                    c2 = c & ":" & c
                    xlHojaNew.Columns(c2).Select()
                    xlHojaNew.Paste()
                    ' Copy goes through the system clipboard, which is cleared after each paste so
                    ' the next column starts from an empty one.
                    System.Windows.Forms.Clipboard.Clear()

                Else
                    'PONGO UN ## en la primera fila de la nueva columna
                    xlHojaNew.Cells(1, c).value = "##"

                End If
            Next

        Else
            'Numero de columnas (Pasadas como parametros) necesarias
            For letra As Integer = 0 To posiciones.Length - 2
                ' An empty header cell gets "##" so the mark travels with the copied column and is
                ' stripped later from the text output.
                Dim v As String = xlHoja.Cells(1, posiciones(letra)).Value()
                If v = "" Then
                    xlHoja.cells(1, posiciones(letra)).value = "##"
                End If

                'copio y pego cada columna
                xlHoja.Columns(posiciones(letra) & ":" & posiciones(letra)).EntireColumn.Copy()

                ' Selected columns are packed from A in list order, e.g. index 0 goes to A and
                ' index 2 to C.
                Dim c2 As String = Chr(letra + 65) + ":" & Chr(letra + 65)
                xlHojaNew.Columns(c2).Select()
                xlHojaNew.Paste()
                System.Windows.Forms.Clipboard.Clear()

            Next

        End If


        ' Closing without saving discards the row deletions and "##" marks written into the source
        ' sheet.
        xlBook.Close(False)

        Dim regex As New reg_ex()
        Dim i As Integer = 1

        ' For "datos.xlsx" this builds "datos.txt.tmp". Only the file name is kept and moved into
        ' the Temp folder.
        Dim RutaDeFicheroTemporal As String = RutaDeFichero.Substring(0, RutaDeFichero.LastIndexOf(".")) & ".txt" & ".tmp"
        Dim rutaTemp As String = System.AppDomain.CurrentDomain.BaseDirectory & "Temp\"
        If Not Directory.Exists(rutaTemp) Then
            Try
                Directory.CreateDirectory(rutaTemp)
            Catch ex As Exception
                rutaTemp = Path.GetTempPath()
            End Try
        End If
        ' The fallback folder text is prefixed as it is, so it has to end with a separator.
        RutaDeFicheroTemporal = rutaTemp + RutaDeFicheroTemporal.Substring(RutaDeFicheroTemporal.LastIndexOfAny("\/") + 1)
        '	GUARDAR COMO FICHERO DE TEXTO
        xlbookNew.SaveAs(RutaDeFicheroTemporal, 24)
        xlbookNew.close(False)
        ' Excel is closed before the saved text file is opened for reading.
        xlApp.Quit()
        xlApp = Nothing

        Dim srom As New StreamReader(RutaDeFicheroTemporal)
        '	QUITAR EL '.TXT' DEL NOMBRE PARA EL FICHERO DEFINITIVO
        RutaDeFicheroTemporal = RutaDeFicheroTemporal.Replace(".txt", "")
        Dim swfinaux As New StreamWriter(RutaDeFicheroTemporal)
        While Not srom.EndOfStream
            ' Removing "##" turns unselected or headerless columns into empty fields while keeping
            ' their positions in the line.
            Dim res As String() = srom.ReadLine().Replace("##", "").Split(";")
            Dim saux As String = ""
            For k As Integer = 0 To res.Length - 1

                Dim regAux As New reg_ex()
                ' A field matching ES followed by 12 digits, checked after ToUpper so "es" also
                ' counts, loses its first two characters, e.g. "ES123456789012" becomes
                ' "123456789012".
                If regAux.MatchRegex(res(k).ToUpper(), "ES\d{12}") Then
                    res(k) = res(k).Substring(2)

                End If

                ' Every field, including the last, is followed by ";", so each output line ends
                ' with a semicolon.
                saux = saux & res(k) & ";"
            Next

            swfinaux.WriteLine(saux)
        End While
        srom.Close()
        swfinaux.Close()

        Return RutaDeFicheroTemporal
        Catch ex As Exception When xlApp IsNot Nothing
            xlApp.DisplayAlerts = False
            xlApp.Quit()
            Throw
        End Try
    End Function

    '	FUNCION CONVERSION DE EXCEL A TXT
    Function xls_txtLOG(ByVal RutaDeFichero As String) As String
        Dim xlApp As Object = CreateObject("Excel.Application")
        Try
        Dim xlBook As Object = xlApp.Workbooks.Open(RutaDeFichero)
        Dim xlHoja As Object = xlBook.Worksheets(1)

        Dim xlbookNew As Object = xlApp.Workbooks.Add
        Dim xlHojaNew As Object = xlbookNew.Worksheets(1)
        Dim posiciones As String() = columnasMarcadasLog.Split(New Char() {";"c})
        If posiciones.Length = 0 Or posiciones.Length = 1 And posiciones(0) = "" Then
            Throw New Exception("No ha seleccionado ninguna columna en la tabla secundaria.")
        End If
        If filaInicioLog > 1 Then
            xlHoja.Rows("1:" & CStr(filaInicioLog - 1)).Delete()
        End If

        Dim c As String

        '   PASO LAS COLUMNAS NECESARIAS AL OTRO LIBRO NUEVO
        If RadioMantenerLOG.Checked = True Then
            For letra As Integer = 65 To Asc(UltimaColumnaLog)
                'copio y pego cada columna
                If letra <= 90 Then
                    'PRIMERAS COLUMNAS (A à Z)
                    c = Chr(letra)

                Else
                    'A PARTIR DE LA AA EN ADELANTE
                    c = "A" & Chr(letra - 26)
                End If

                Dim c2 As String
                Dim aColumnas As String() = columnasMarcadasLog.Split(New Char() {";"c})
                Dim columnaencontrada2 As Boolean = False
                For indice As Integer = 0 To aColumnas.Length - 2
                    If aColumnas(indice) = c Then
                        columnaencontrada2 = True
                        Exit For
                    End If
                Next

                If columnaencontrada2 Then
                    'SI ESTA LA COLUMNA MARCADA, SE COPIA. SI NO, SE ESCRIBE ##

                    xlHoja.Columns(c & ":" & c).EntireColumn.Copy()

                    c2 = c & ":" & c
                    xlHojaNew.Columns(c2).Select()
                    xlHojaNew.Paste()
                    System.Windows.Forms.Clipboard.Clear()

                Else
                    'PONGO UN ## en la primera fila de la nueva columna
                    xlHojaNew.Cells(1, c).value = "##"

                End If
            Next

        Else
            'Numero de columnas (Pasadas como parametros) necesarias
            For letra As Integer = 0 To posiciones.Length - 2
                Dim v As String = xlHoja.Cells(1, posiciones(letra)).Value()
                If v = "" Then
                    xlHoja.cells(1, posiciones(letra)).value = "##"
                End If

                'copio y pego cada columna
                xlHoja.Columns(posiciones(letra) & ":" & posiciones(letra)).EntireColumn.Copy()

                Dim c2 As String = Chr(letra + 65) + ":" & Chr(letra + 65)
                xlHojaNew.Columns(c2).Select()
                xlHojaNew.Paste()
                System.Windows.Forms.Clipboard.Clear()

            Next

        End If


        xlBook.Close(False)

        Dim regex As New reg_ex()

        Dim RutaDeFicheroTemporal As String = RutaDeFichero.Substring(0, txtRutaLog.Text.LastIndexOf(".")) & ".txt" & ".tmp"
        Dim rutaTemp As String = System.AppDomain.CurrentDomain.BaseDirectory & "Temp\"
        If Not Directory.Exists(rutaTemp) Then
            Try
                Directory.CreateDirectory(rutaTemp)
            Catch ex As Exception
                rutaTemp = Path.GetTempPath()
            End Try
        End If
        RutaDeFicheroTemporal = rutaTemp + RutaDeFicheroTemporal.Substring(RutaDeFicheroTemporal.LastIndexOfAny("\/") + 1)
        '	GUARDAR COMO FICHERO DE TEXTO
        xlbookNew.SaveAs(RutaDeFicheroTemporal, 24)
        xlbookNew.close(False)
        xlApp.Quit()
        xlApp = Nothing

        Dim srom As New StreamReader(RutaDeFicheroTemporal)
        '	QUITAR EL '.TXT' DEL NOMBRE PARA EL FICHERO DEFINITIVO
        RutaDeFicheroTemporal = RutaDeFicheroTemporal.Replace(".txt", "")
        Dim swfinaux As New StreamWriter(RutaDeFicheroTemporal)
        While Not srom.EndOfStream
            ' Unlike the main table, no ES prefix is stripped here; each line only loses "##" and
            ' gains a trailing ";".
            swfinaux.WriteLine(srom.ReadLine().Replace("##", "") & ";")
        End While
        srom.Close()
        swfinaux.Close()

        Return RutaDeFicheroTemporal
        Catch ex As Exception When xlApp IsNot Nothing
            xlApp.DisplayAlerts = False
            xlApp.Quit()
            Throw
        End Try

    End Function

    ''' <summary>
    ''' Returns 2 and deletes row 1 only when A1 does not match any of the code patterns and A2
    ''' does. In every other case, including when neither matches, it returns 1 with nothing
    ''' deleted.
    ''' </summary>
    Private Function BuscaCabecerasExcel(ByVal Hoja As Object) As Integer
        Dim fila As Integer = 1
        Dim regex As New reg_ex()
        Dim v As String = Hoja.Cells(1, "A").Value
        If regex.MatchRegex(v, "[0-9]{23}") Or regex.MatchRegex(v, "[0-9]{15}") Or regex.MatchRegex(v, "A[0-9]{22}") Then
        Else
            v = Hoja.Cells(2, "A").Value
            If regex.MatchRegex(v, "[0-9]{23}") Or regex.MatchRegex(v, "[0-9]{15}") Or regex.MatchRegex(v, "A[0-9]{22}") Then
                fila = 2
                Hoja.Rows("1:" & fila - 1).Delete()

            End If
        End If

        Return fila
    End Function

    ''' <summary>
    ''' The first data row of the sheet, looked for in its first ten rows: the first row with a
    ''' figure in any of its columns is data. Above it, the row with the most cells of letters is
    ''' the header, and the data must start right after it (with no header, on the first row with
    ''' figures). Otherwise, or with no figures at all, the user gives the row (PedirFila).
    ''' </summary>
    Private Function DetectarCabeceras(ByVal Hoja As Object, ByVal totalColumnas As Integer) As Integer
        Dim filaCabecera As Integer = 0
        Dim maxLetras As Integer = 0
        For fila As Integer = 1 To 10
            Dim letras As Integer = 0
            Dim cifras As Boolean = False
            For columna As Integer = 1 To totalColumnas
                Dim v As String = Hoja.Cells(fila, columna).Value
                If v Like "*#*" Then
                    cifras = True
                ElseIf v Like "*[A-Za-z]*" Then
                    letras += 1
                End If
            Next
            If cifras Then
                If filaCabecera = 0 Or filaCabecera = fila - 1 Then Return fila
                Exit For
            End If
            If letras > maxLetras Then maxLetras = letras : filaCabecera = fila
        Next
        Using pedir As New PedirFila
            pedir.ShowDialog()
            Return pedir.getValorFila()
        End Using
    End Function

End Class

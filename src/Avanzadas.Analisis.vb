' Reads the file named in txtRutaPrincipal and records its column layout on the form. Text files
' are undone with CLM.InversoCLM first when DetectarCLM says so, then read as semicolon-separated
' lines to set primeraLinea, camposEnFichero and lblIndicar. Any other file is opened through
' late-bound Excel automation. esMeldedor picks the sheet layout, the header row found by
' DetectarCabeceras is copied into PrimeraLineaExcel, and panelXLS gets one checkbox per column
' from B onwards, each wired to RecogerCheck.
Imports LybraVb
Partial Public Class Avanzadas
    Inherits System.Windows.Forms.Form

    'El programa anterior, detecta el fin de columnas. Pero si utilizas CLM, las columnas estan fijadas en arrays.

    Private Sub AnalizarFichero()

        ' The extension test is case-sensitive, so a name ending in ".TXT" takes the Excel branch.
        If txtRutaPrincipal.Text.EndsWith(".txt") = True Then

            esClm = DetectarCLM(txtRutaPrincipal.Text)

            Dim strControl As String
            If esClm = True Then
                Dim objControl As New CLM(Nothing)
                strControl = objControl.InversoCLM(txtRutaPrincipal.Text)
            Else
                strControl = txtRutaPrincipal.Text
            End If

            Dim Cabeceras As Boolean = varios.TieneCabeceras(strControl)

            Dim objStreamReader As New IO.StreamReader(strControl)


            ' When TieneCabeceras reports a header, it is skipped so that primeraLinea comes from
            ' the first data line.
            If Cabeceras = True Then objStreamReader.ReadLine()
            Dim lineaLeida As String = objStreamReader.ReadLine()
            ' An empty file gives "", which Split turns into one empty element, so camposEnFichero
            ' ends up 0.
            If lineaLeida Is Nothing Then lineaLeida = ""
            primeraLinea = lineaLeida.Split(";"c)


            ' The count is the element count minus one: "a;b;c" splits into 3 elements and stores
            ' 2.
            camposEnFichero = primeraLinea.Length - 1


            Dim Columnas As String = m.GetString("Columnas")

            lblIndicar.Text = (Columnas & camposEnFichero & ")")


            objStreamReader.Close()
            objStreamReader.Dispose()
            objStreamReader = Nothing

        Else


            limpiaPanelXLS()

            Dim i As Integer
            Dim n, c As Integer

            If esMeldedor(txtRutaPrincipal.Text) = True Then
                UltimaColumna = "AO"

                Dim obj_aux As New Object

                Dim xlBook, xlSheet As Object

                Dim xlApp As Object = CreateObject("Excel.Application")
                xlBook = xlApp.Workbooks.Open((txtRutaPrincipal.Text))
                xlSheet = xlBook.Worksheets(1)


                ' Deleting column A and rows 1 to 3 only changes the open copy, because the
                ' workbook is later closed with Close(False) and nothing is saved.
                xlSheet.Columns("A:A").Delete()

                xlSheet.Rows("1:3").Delete() 'elimino primeras tres filas


                ' SpecialCells(11) is Excel's last-used-cell type, and its column number is turned
                ' into a letter: column 5 gives Chr(69), "E".
                UltimaColumna = Chr(64 + xlSheet.Range("A1").SpecialCells(11).column)

                ' End(-4162) is Excel's xlUp, so this climbs from the sheet's bottom row in column
                ' A to the last filled cell.
                ultimaFilatabla = xlSheet.Cells(xlSheet.Rows.Count, 1).end(-4162).Row

                ' Asc(UltimaColumna) - 64 turns the letter back into a column count, so "E" gives
                ' 5.
                FilaInicioTabla = DetectarCabeceras(xlSheet, Asc(UltimaColumna) - 64)

                Dim totalColumnas As Integer = Asc(UltimaColumna) - 64

                PrimeraLineaExcel.Clear()

                For i = 1 To totalColumnas

                    Dim ValorCelda As String = xlSheet.Cells(FilaInicioTabla, i).Value
                    PrimeraLineaExcel.Add(ValorCelda)

                Next


                xlBook.Close(False)
                xlApp.Quit()

                xlSheet = Nothing
                xlBook = Nothing
                xlApp = Nothing


            Else

                Dim obj_aux As New Object

                Dim xlBook, xlSheet As Object

                Dim xlApp As Object = CreateObject("Excel.Application")
                xlBook = xlApp.Workbooks.Open((txtRutaPrincipal.Text))
                xlSheet = xlBook.Worksheets(1)


                UltimaColumna = Chr(64 + xlSheet.Range("A1").SpecialCells(11).column)

                ultimaFilatabla = xlSheet.Cells(xlSheet.Rows.Count, 1).end(-4162).Row

                FilaInicioTabla = DetectarCabeceras(xlSheet, Asc(UltimaColumna) - 64)

                Dim totalColumnas As Integer = Asc(UltimaColumna) - 64
                PrimeraLineaExcel.Clear()


                For i = 1 To totalColumnas

                    Dim ValorCelda As String = xlSheet.Cells(FilaInicioTabla, i).Value
                    PrimeraLineaExcel.Add(ValorCelda)


                Next

                xlApp.Quit()
                xlSheet = Nothing
                xlBook = Nothing
                xlApp = Nothing
            End If

            n = 0
            Dim cuentaCol As Integer = 0
            Dim cuentaFila As Integer = 1
            ' The loop starts at 66 ("B") because column A already has ChkA. The first row gets 6
            ' boxes (B to G) at 39 px steps beside ChkA. Each later row is 20 px lower, starts
            ' with n = -39 and, after cuentaFila is reset, holds 7 boxes.
            For c = 66 To Asc(UltimaColumna)

                If (cuentaFila Mod 7) = 0 Then
                    cuentaCol += 20
                    n = -39
                    cuentaFila = 0
                End If

                Dim chk As New CheckBox
                Dim letra As String

                If c <= 90 Then
                    letra = Chr(c)
                Else

                    Dim antes As Integer = c - 26
                    letra = "A" & Chr(antes)

                End If

                With chk
                    .Name = "Chk" & letra
                    .Width = ChkA.Width
                    .Height = ChkA.Height
                    .Top = ChkA.Top + cuentaCol
                    .Left = ChkA.Left + ChkA.Width + n + 8
                    .ForeColor = Color.Blue
                    .BackColor = Color.Transparent
                    n += 39
                    .Text = letra
                End With

                ' All generated checkboxes share the single RecogerCheck handler.
                AddHandler chk.CheckedChanged, AddressOf RecogerCheck


                panelXLS.Controls.Add(chk)
                chk.Visible = True

                cuentaFila += 1

            Next
        End If

    End Sub

    ''' <summary>
    ''' Opens the workbook in its own Excel instance. It returns True only when B2 and B3 to H3 hold
    ''' the listed captions, compared in upper case.
    ''' </summary>
    Private Function esMeldedor(ByVal xls As String) As Boolean

        Dim xlApp As Object
        Dim book As Object
        Dim sheet As Object

        xlApp = CreateObject("Excel.Application")
        book = xlApp.Workbooks.Open(xls)
        sheet = book.Worksheets(1)

        Try

            ' "And" does not short-circuit, so every cell is read. An empty cell makes Value
            ' Nothing, ToString then throws, and the Catch returns False.
            If sheet.Cells(2, "B").Value.ToString.ToUpper = "ALTA DE ANIMALES" And _
            sheet.Cells(3, "B").Value.ToString.ToUpper = "MICROCHIP" And _
            sheet.Cells(3, "C").Value.ToString.ToUpper = "FECHA" And _
            sheet.Cells(3, "D").Value.ToString.ToUpper = "AÑO NAC." And _
            sheet.Cells(3, "E").Value.ToString.ToUpper = "SEXO" And _
            sheet.Cells(3, "F").Value.ToString.ToUpper = "NÚMERO" And _
            sheet.Cells(3, "G").Value.ToString.ToUpper = "CROTAL" And _
            sheet.Cells(3, "H").Value.ToString.ToUpper = "Nº. CABEZA" Then

                Call xlApp.QUit()
                Return True

            Else
                book.Close(False)
                xlApp.QUit(False)
                Return False

            End If
        Catch ex As Exception
            book.Close(False)
            xlApp.QUit()
            Return False
        End Try


    End Function
End Class

''' <summary>
''' Exports a semicolon-separated text file to a new Excel workbook through late-bound COM
''' automation. Row 1 gets 26 fixed Spanish headers in columns A to Z. Each input line fills the
''' next row, field by field, and the owning conversiones form gets progress text in label1. At the
''' end Excel is made visible for the user. Generar only ever returns True, because every failure
''' ends in a thrown exception.
''' </summary>
Public Class ISAGAN
    Private padre As conversiones
    Public Sub New(ByVal _padre As conversiones)
        padre = _padre
    End Sub
    Public Function Generar(ByVal origen As String) As Boolean

        Dim idioma As Integer
        Dim contadorLineas As Integer
        idioma = 0
        contadorLineas = 0
        Dim sr As System.IO.StreamReader = Nothing
        Try
            Dim wb As Object
            Dim sh As Object
            Dim xl As Object
            Dim lin As String
            sr = New System.IO.StreamReader(origen)
            Dim fila As Integer
            xl = CreateObject("Excel.Application")
            Dim wbs = xl.Workbooks()
            Dim culturaEnUS As System.Globalization.CultureInfo = New System.Globalization.CultureInfo("en-US")
            ' Workbooks.Add is called through reflection, with en-US given as the culture for the
            ' late-bound call.
            wbs.GetType.InvokeMember("Add", System.Reflection.BindingFlags.InvokeMethod, Nothing, wbs, Nothing, culturaEnUS)
            ' All cells are written to the first worksheet of the first workbook.
            sh = wbs(1).Worksheets(1)
            fila = 1
            sh.cells(fila, "A") = "EID"
            sh.cells(fila, "B") = "CRÍA 1"
            sh.cells(fila, "C") = "SEXO CRÍA 1"
            sh.cells(fila, "D") = "CRÍA 2"
            sh.cells(fila, "E") = "SEXO CRÍA 2"
            sh.cells(fila, "F") = "CRÍA 3"
            sh.cells(fila, "G") = "SEXO CRÍA 3"
            sh.cells(fila, "H") = "CRÍA 4"
            sh.cells(fila, "I") = "SEXO CRÍA 4"
            sh.cells(fila, "J") = "FECHA DE PARTO"
            sh.cells(fila, "K") = "NÚMERO"
            sh.cells(fila, "L") = "FECHA DE ALTA"
            sh.cells(fila, "M") = "RESULTADO GESTACIÓN"
            sh.cells(fila, "N") = "DÍAS GESTACIÓN"
            sh.cells(fila, "O") = "FECHA GESTACIÓN"
            sh.cells(fila, "P") = "FECHA SECADO"
            sh.cells(fila, "Q") = "LITROS"
            sh.cells(fila, "R") = "FECHA CONTROL LECHERO"
            sh.cells(fila, "S") = "GUIA"
            sh.cells(fila, "T") = "FECHA VENTA"
            sh.cells(fila, "U") = "FECHA MUERTE"
            sh.cells(fila, "V") = "CROTAL BAJA CORDERO"
            sh.cells(fila, "W") = "FECHA BAJA CORDERO"
            sh.cells(fila, "X") = "LOTE ANTIGUO"
            sh.cells(fila, "Y") = "LOTE NUEVO"
            sh.cells(fila, "Z") = "FECHA DESVIEJE"
            fila = fila + 1


            While Not sr.EndOfStream()
                contadorLineas = contadorLineas + 1
                ' Every tenth line, pending window messages are processed and the line count is
                ' shown on the parent form.
                If contadorLineas Mod 10 = 0 Then
                    Application.DoEvents()
                    padre.label1.Text = "Procesando línea : " & contadorLineas
                End If
                lin = sr.ReadLine()
                Dim caracteres As Char()
                Dim minindice As Integer
                Dim listar() As String
                caracteres = lin.ToCharArray()
                minindice = 0
                Dim m2 As Integer
                m2 = 0
                ' The first pass counts semicolons, so that listar can hold m2+1 fields, indexed 0
                ' to m2.
                For Each al In caracteres
                    If al = ";" Then
                        m2 = m2 + 1
                    End If
                Next
                ReDim listar(m2)
                m2 = 0
                minindice = 0
                ' The second pass appends characters to the current field. A field with no
                ' characters stays Nothing. For "A;;B;", listar becomes ("A", Nothing, "B",
                ' Nothing).
                For Each al In caracteres
                    If al = ";" Then
                        m2 = m2 + 1
                    Else
                        listar(m2) = listar(m2) & al
                    End If
                Next
                minindice = 0
                ' Only fields 0 to m2-1 are written, so the text after the last semicolon is
                ' dropped. For "A;;B;" that is "A", a blank and "B" in columns A to C, while "A;B"
                ' writes only "A".
                For minindice = 0 To m2 - 1
                    If listar(minindice) Is Nothing Then
                    ElseIf listar(minindice).Length = 23 Or Date.TryParse(listar(minindice), Nothing) Or listar(minindice) = "0" Then
                        sh.Cells(fila, minindice + 1) = "'" & listar(minindice)
                    Else

                        ' Any other field is written raw, so Excel may convert it. A comma in the
                        ' field selects a "#.##" format and no comma selects "#".
                        sh.Cells(fila, minindice + 1) = listar(minindice)
                        If listar(minindice).Contains(",") Then
                            sh.Cells(fila, minindice + 1).numberformat = "#.##"
                        Else
                            sh.Cells(fila, minindice + 1).numberformat = "#"
                        End If
                    End If
                Next
                fila = fila + 1
                idioma = 1
            End While

            ' Hacer visible la ventana del libro activo 
            xl.Visible = True

            'Liberar las variables
            wb = Nothing
            xl = Nothing
            sr.Close()
            padre.label1.Text = "Proceso finalizado con éxito." & "Líneas procesadas: " & contadorLineas
            Return True
        Catch er As Exception
            If sr IsNot Nothing Then sr.Close()
            ' The error text overwrites XLSerror.txt in the application folder. The caller
            ' receives only the fixed message.
            Dim sw As New System.IO.StreamWriter(My.Application.Info.DirectoryPath & "\XLSerror.txt")
            sw.WriteLine(er.Message)
            sw.Close()
            Throw New Exception("Exportación no completada.")
        End Try
    End Function
End Class

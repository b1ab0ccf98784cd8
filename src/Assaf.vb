Public Class Assaf
    Private padre As conversiones


    Public Sub New(ByVal _Padre As conversiones)
        Me.padre = _Padre
    End Sub

    Public Function LibroAssaf(ByVal origen As String) As String
        'Leer todas las líneas a un array, crear un array y una vez procesados, pasarlos a un libro Excel
        Dim Destino = iniaccess.INIRead(My.Application.Info.DirectoryPath & "\settings.ini", "General", "Destino", My.Computer.FileSystem.SpecialDirectories.MyDocuments & "\Miveto\Unitransfer") & "\Assaf\"
        If Not (IO.Directory.Exists(Destino)) Then IO.Directory.CreateDirectory(Destino)
        ' Name pattern "Libro <day-month-year>.xls"; clashes become "Libro <date>(1).xls", "(2)"
        ' and so on.
        Dim Fichero = Destino & "Libro " & Now.ToString("dd-MM-yyyy") & ".xls"
        Dim ContFicheros = 0
        While (IO.File.Exists(Fichero))
            ContFicheros += 1
            Fichero = Destino & "Libro " & Now.ToString("dd-MM-yyyy") & "(" & ContFicheros & ").xls"
        End While

        Dim misReg() = System.IO.File.ReadAllLines(origen)
        Dim MIarray(0 To misReg.Length, 0 To 9) As String
        'PROPIETARIO|C. GENEALOGICO|SEXO|FECHA NAC.|MADRE|PADRE|BOLO|FECHA CALIFICACION|VALORACION

        'Rellenar cabecera del Array
        MIarray(0, 0) = "PROPIETARIO"
        MIarray(0, 1) = "C. GENEALOGICO"
        MIarray(0, 2) = "SEXO"
        MIarray(0, 3) = "FECHA NAC."
        MIarray(0, 4) = "MADRE"
        MIarray(0, 5) = "PADRE"
        MIarray(0, 6) = "BOLO"
        MIarray(0, 7) = "FECHA CALIFICACION"
        MIarray(0, 8) = "VALORACION GRAL"

        'Rellenar el Array
        For nCont = 0 To misReg.Length - 1
            ' Every tenth line shows a 1-based count, for example "Procesando línea 11 de 40", and
            ' DoEvents keeps the form responsive.
            If (nCont Mod 10 = 0) Then
                padre.label1.Text = "Procesando línea " & nCont + 1 & " de " & misReg.Length
                System.Windows.Forms.Application.DoEvents()
            End If
            Dim miLinea = misReg(nCont).Split(";")
            MIarray(nCont + 1, 0) = miLinea(0)
            'C.Genealogico
            Try
                ' Inserts a space after the first two characters, so "ES12345" becomes "ES 12345".
                ' A value shorter than two characters makes Substring throw, and the raw value is
                ' kept instead.
                MIarray(nCont + 1, 1) = miLinea(1).Substring(0, 2) & " " & miLinea(1).Substring(2)
            Catch ex As Exception
                MIarray(nCont + 1, 1) = miLinea(1)
            End Try
            MIarray(nCont + 1, 2) = ValorSexo(miLinea(2))
            MIarray(nCont + 1, 3) = miLinea(3)
            'Madre
            Try
                MIarray(nCont + 1, 4) = miLinea(4).Substring(0, 2) & " " & miLinea(4).Substring(2)
            Catch ex As Exception
                MIarray(nCont + 1, 4) = miLinea(4)
            End Try
            'Padre
            Try
                MIarray(nCont + 1, 5) = miLinea(5).Substring(0, 2) & " " & miLinea(5).Substring(2)
            Catch ex As Exception
                MIarray(nCont + 1, 5) = miLinea(5)
            End Try

            ' Replaces the first character with "A", so "0004000724..." becomes "A004000724...".
            MIarray(nCont + 1, 6) = "A" & miLinea(6).Substring(1)
            MIarray(nCont + 1, 7) = miLinea(7)
            'Calificacion Valor Gral.
            MIarray(nCont + 1, 8) = ValorCalificacion(miLinea(8))
        Next

        padre.label1.Text = "Preparando fichero Excel"
        System.Windows.Forms.Application.DoEvents()
        Dim oApp, oBook, oSheet, oRange As Object
        'Volcar el Array al Libro Excel
        oApp = CreateObject("Excel.Application")
        oBook = oApp.Workbooks.Add

        oSheet = oBook.Worksheets(1)
        ' The rows run from 1 to Length + 1, matching the header plus the data rows of MIarray.
        oRange = oSheet.Range("A" & 1 & ":I" & misReg.Length + 1)
        oRange.Value = MIarray

        'Formatear las columnas
        oSheet.Columns("A:I").EntireColumn.AutoFit()
        With oRange
            .HorizontalAlignment = -4108
            .VerticalAlignment = -4107
            .WrapText = False
            .Orientation = 0
            .AddIndent = False
            .IndentLevel = 0
            .ShrinkToFit = False
            .ReadingOrder = -5002
        End With

        'Salvar el Libro y cerrarlo
        Try
            ' If saving with the explicit format argument fails, the workbook is saved again with
            ' just the file name.
            oBook.SaveAs(Fichero, 56)
        Catch ex As Exception
            oBook.SaveAs(Fichero)
        End Try
        oApp.visible = True
        ' Dropping the references leaves the visible Excel instance under the user's control.
        oSheet = Nothing
        oBook = Nothing
        oApp = Nothing
        Return "El proceso ha finalizado con éxito." & vbCrLf & "Líneas procesadas: " & misReg.Length
    End Function

    ''' <summary>
    ''' Each known word maps to a five-part code whose 1s mark the affected part. Words are matched
    ''' case-insensitively, and anything else yields an empty string.
    ''' </summary>
    Private Function ValorCalificacion(ByVal valor As String) As String
        Select Case valor.ToUpper()
            Case "NORMAL"
                Return "7-7-7-7-7"
            Case "BELFO"
                Return "1-7-7-7-7"
            Case "REPRODUCTO"
                Return "7-7-7-1-7"
            Case "BELFO REPR"
                Return "1-7-7-1-7"
            Case "CUERPO"
                Return "7-1-7-7-7"
            Case "PATAS"
                Return "7-7-1-7-7"
        End Select
        Return ""
    End Function

    ''' <summary>
    ''' The match is case-insensitive, and any value other than macho or hembra yields an empty
    ''' cell.
    ''' </summary>
    Private Function ValorSexo(ByVal Sexo As String) As String
        If Sexo.ToUpper = "MACHO" Then
            Return "01"
        ElseIf Sexo.ToUpper = "HEMBRA" Then
            Return "02"
        End If
        Return ""

    End Function
End Class

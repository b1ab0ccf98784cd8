' Turns the first worksheet of an Excel workbook into a semicolon-separated text table through
' late-bound COM automation. InversoMeldedor2 opens the workbook, drops its first column and top
' three rows, and builds one line per remaining row from a fixed, reordered set of columns,
' recoding two colour columns. Lines are kept in memory until Excel has been closed in a Finally
' block. Only then is the file at ficheroCreadoTabla written and RutaFinal set, so
' ficheroCreadoTabla must be assigned before the call.
Imports LybraVb
Imports vb = Microsoft.VisualBasic
Imports System.Data.SqlClient
Imports System.IO
Imports System.Management


Partial Public Class IntermedioEnvio
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Typed as Object so every Excel call is resolved at run time. Only InversoMeldedor2 assigns
    ''' and uses them.
    ''' </summary>
    Dim oExcel, oBook, Hoja As Object
    ''' <summary>
    ''' Where InversoMeldedor2 writes the text table (its caller sets it), and the table it leaves there.
    ''' </summary>
    Friend ficheroCreadoTabla, RutaFinal As String

    ''' <summary>
    ''' ruta is the workbook to read. If anything in the Try block throws, Excel is still closed but
    ''' the exception propagates, so no file is written and RutaFinal keeps its previous value.
    ''' </summary>
    Friend Sub InversoMeldedor2(ByVal ruta As String)
        oExcel = CreateObject("Excel.Application")
        oBook = Nothing
        Dim coleccion As New ArrayList
        Try
        oBook = oExcel.Workbooks.Open(ruta)
        Hoja = oBook.Worksheets(1)


        'para borrar la primer fila columna, formatos etc
        Hoja.Columns("A:A").Delete()
        ' After column A is deleted every column shifts one place left, so all Cells(I, n) indices
        ' below refer to the shifted layout, and row 1 is the old row 4.
        Hoja.Rows("1:3").Delete()
        '-----------------------
        Dim ultimafila As Integer = Hoja.Cells(Hoja.Rows.Count, 1).[End](-4162).Row
        ' Every row from 1 to the last filled row becomes one line, including blank rows in
        ' between.
        For I As Integer = 1 To ultimafila
            Dim arch As String = ""
            ' Each line gets 45 fields, each followed by a semicolon, so a line always ends with
            ' ";".
            arch = Hoja.Cells(I, 1).value & ";"
            Try
                ' Date.Parse uses the current culture. A cell that parses is rewritten as
                ' two-digit day, month and year, e.g. 5 March 2024 gives "05/03/24". An empty or
                ' non-date cell throws, and the catch copies the raw value instead, so an empty
                ' cell yields an empty field.
                arch = arch & (Date.Parse(Hoja.Cells(I, 2).value)).ToString("dd/MM/yy") & ";"
            Catch ex As Exception
                arch = arch & Hoja.Cells(I, 2).value & ";"
            End Try

            ' The output order differs from the sheet order. Here column 4 comes before column 3,
            ' and later fields jump between columns 7 and 44, so consumers depend on this exact
            ' sequence.
            arch = arch & Hoja.Cells(I, 4).value & ";"
            arch = arch & Hoja.Cells(I, 3).value & ";"
            arch = arch & Hoja.Cells(I, 5).value & ";"
            ' Column 6 is mapped back to the reader's short tag-colour names before being written.
            arch = arch & MeldedorColorCrotal(Hoja.Cells(I, 6).value) & ";"
            arch = arch & Hoja.Cells(I, 8).value & ";"
            arch = arch & Hoja.Cells(I, 9).value & ";"
            arch = arch & Avanzadas.ConvierteColorMeldedor(Hoja.Cells(I, 11).value) & ";"
            arch = arch & Hoja.Cells(I, 12).value & ";"
            arch = arch & Hoja.Cells(I, 13).value & ";"
            arch = arch & Hoja.Cells(I, 7).value & ";"
            Try
                arch = arch & (Date.Parse(Hoja.Cells(I, 19).value)).ToString("dd/MM/yy") & ";"
            Catch ex As Exception
                arch = arch & Hoja.Cells(I, 19).value & ";"
            End Try

            Try
                arch = arch & (Date.Parse(Hoja.Cells(I, 20).value)).ToString("dd/MM/yy") & ";"
            Catch ex As Exception
                arch = arch & Hoja.Cells(I, 20).value & ";"
            End Try
            Try
                arch = arch & (Date.Parse(Hoja.Cells(I, 21).value)).ToString("dd/MM/yy") & ";"
            Catch ex As Exception
                arch = arch & Hoja.Cells(I, 21).value & ";"
            End Try

            Try
                arch = arch & (Date.Parse(Hoja.Cells(I, 27).value)).ToString("dd/MM/yy") & ";"
            Catch ex As Exception
                arch = arch & Hoja.Cells(I, 27).value & ";"
            End Try
            arch = arch & Hoja.Cells(I, 28).value & ";"
            Try
                arch = arch & (Date.Parse(Hoja.Cells(I, 29).value)).ToString("dd/MM/yy") & ";"
            Catch ex As Exception
                arch = arch & Hoja.Cells(I, 29).value & ";"
            End Try

            arch = arch & Hoja.Cells(I, 30).value & ";"
            arch = arch & Hoja.Cells(I, 31).value & ";"
            arch = arch & Hoja.Cells(I, 32).value & ";"
            arch = arch & Hoja.Cells(I, 33).value & ";"
            arch = arch & Hoja.Cells(I, 34).value & ";"
            arch = arch & Hoja.Cells(I, 40).value & ";"
            arch = arch & Hoja.Cells(I, 10).value & ";"
            Try
                arch = arch & (Date.Parse(Hoja.Cells(I, 35).value)).ToString("dd/MM/yy") & ";"
            Catch ex As Exception
                arch = arch & Hoja.Cells(I, 35).value & ";"
            End Try

            arch = arch & Hoja.Cells(I, 38).value & ";"
            arch = arch & Hoja.Cells(I, 36).value & ";"
            arch = arch & Hoja.Cells(I, 37).value & ";"
            arch = arch & Hoja.Cells(I, 39).value & ";"

            Try 'fecha alta granja
                arch = arch & (Date.Parse(Hoja.Cells(I, 22).value)).ToString("dd/MM/yy") & ";"
            Catch ex As Exception
                arch = arch & Hoja.Cells(I, 22).value & ";"
            End Try

            arch = arch & Hoja.Cells(I, 23).value & ";"
            Try 'fecha recepcion
                arch = arch & (Date.Parse(Hoja.Cells(I, 24).value)).ToString("dd/MM/yy") & ";"
            Catch ex As Exception
                arch = arch & Hoja.Cells(I, 24).value & ";"
            End Try
            Try 'fecha cubricion
                arch = arch & (Date.Parse(Hoja.Cells(I, 25).value)).ToString("dd/MM/yy") & ";"
            Catch ex As Exception
                arch = arch & Hoja.Cells(I, 25).value & ";"
            End Try
            Try 'fecha baja
                arch = arch & (Date.Parse(Hoja.Cells(I, 26).value)).ToString("dd/MM/yy") & ";"
            Catch ex As Exception
                arch = arch & Hoja.Cells(I, 26).value & ";"
            End Try

            Try 'fecha falso celo
                arch = arch & (Date.Parse(Hoja.Cells(I, 14).value)).ToString("dd/MM/yy") & ";"
            Catch ex As Exception
                arch = arch & Hoja.Cells(I, 14).value & ";"
            End Try
            arch = arch & Hoja.Cells(I, 15).value & ";"
            arch = arch & Hoja.Cells(I, 16).value & ";"
            Try 'fecha semental
                arch = arch & (Date.Parse(Hoja.Cells(I, 41).value)).ToString("dd/MM/yy") & ";"
            Catch ex As Exception
                arch = arch & Hoja.Cells(I, 41).value & ";"
            End Try
            Try 'fecha abortable
                arch = arch & (Date.Parse(Hoja.Cells(I, 43).value)).ToString("dd/MM/yy") & ";"
            Catch ex As Exception
                arch = arch & Hoja.Cells(I, 43).value & ";"
            End Try
            arch = arch & Hoja.Cells(I, 42).value & ";"
            arch = arch & Hoja.Cells(I, 44).value & ";"
            Try 'fecha transferencia 
                arch = arch & (Date.Parse(Hoja.Cells(I, 18).value)).ToString("dd/MM/yy") & ";"
            Catch ex As Exception
                arch = arch & Hoja.Cells(I, 18).value & ";"
            End Try
            ' Adds a field that is always empty between the transfer date and column 17.
            arch = arch & ";"
            arch = arch & Hoja.Cells(I, 17).value & ";"
            coleccion.Add(arch)
        Next

        Finally
        ' Closing with False discards the column and row deletions, so the workbook on disk is
        ' left unchanged.
        If oBook IsNot Nothing Then oBook.Close(False)
        ' Quitting ends the Excel instance started by CreateObject, even when reading failed.
        oExcel.Quit()
        End Try

        If coleccion.Count > 0 Then
            ' StreamWriter replaces any existing file at this path.
            Dim sSalida2 As IO.StreamWriter = New IO.StreamWriter(ficheroCreadoTabla)
            For I As Integer = 0 To coleccion.Count - 1
                sSalida2.WriteLine(coleccion(I))
            Next
            sSalida2.Close()
        Else
            ' With no rows the file is still created, or truncated, as an empty file, so the
            ' caller always finds a file at RutaFinal.
            Dim sSalida2 As IO.StreamWriter = New IO.StreamWriter(ficheroCreadoTabla)
            sSalida2.Close()
        End If

        ' RutaFinal is set only after the file has been closed.
        RutaFinal = ficheroCreadoTabla

    End Sub

    ''' <summary>
    ''' The reverse of the Meldedor converters' colorCrotal: a tag colour as the sheet writes it
    ''' goes back to the reader's short name, e.g. "Azul/Amarillo" gives "Azul/Am". Others are
    ''' returned unchanged.
    ''' </summary>
    Private Function MeldedorColorCrotal(ByVal miColor As String) As String
        ' UCase on both sides makes the match case-insensitive: "azul/amarillo" also gives
        ' "Azul/Am". Any value without a match, such as "Rojo", is returned exactly as it came in.
        Select Case UCase(miColor)
            Case "Azul/Amarillo".ToUpper : Return "Azul/Am"
            Case "Amarillo/Azul".ToUpper : Return "Amarill/Az"
            Case "Blanco x 2".ToUpper : Return "Blancox2"
            Case "Verde x 2".ToUpper : Return "Verdex2"
            Case "Rojo/Amarillo".ToUpper : Return "Rojo/Ama"
            Case "Butano/Amarillo".ToUpper : Return "Butano/Am"
            Case "Blanco/Butano".ToUpper : Return "Blanc/But"
            Case "Verde/Rojo".ToUpper : Return "Verd/Roj"
            Case Else : Return miColor
        End Select
    End Function

End Class

' Loads a semicolon-separated file into a string grid and writes it, through late-bound Excel
' automation, into worksheet 1 of a bundled template from row 3; a companion log, when present,
' fills worksheet 2 from row 2. Convertir uses a 10-column template and Convertir2 an 18-column
' one; otherwise both follow the same path and save under a unique date-based name in a folder
' read from settings.ini. The constructor supplies the input path and the form whose label shows
' progress, and ToString returns the summary set by the last completed call.
Imports System.IO
Imports universal.conversiones
Imports LybraVb


Public Class Gallebex
    Private padre As universal.conversiones
    ''' <summary>
    ''' Main input path; the companion log path is derived from it.
    ''' </summary>
    Private ruta As String
    ''' <summary>
    ''' Summary of the last completed call, returned by ToString; Nothing until one finishes.
    ''' </summary>
    Private mensaje As String

    Public Sub New(ByVal _padre As conversiones, ByVal _ruta As String)
        padre = _padre
        ruta = _ruta
    End Sub

    Overrides Function ToString() As String
        Return mensaje
    End Function
    Public Function Convertir() As Boolean

        Dim log As String() = System.IO.File.ReadAllLines(ruta)
        Dim l As Integer = 0
        Dim lsan As Integer = 0

        'Cargar BBDD
        Dim tablaGestion(log.Length, 9) As String

        ' Bounds are upper indexes, so the grid holds log.Length+1 rows by 10 columns; array row i
        ' lands on sheet row i+3.
        For i As Integer = 0 To log.Length - 1
            l = l + 1
            Dim row As String() = log(i).Split(";")

            ' The last field is dropped: "a;b;c;" splits into four parts and stores a, b, c; an
            ' empty line stores nothing, and more than 11 fields index past column 9 and throw.
            For j As Integer = 0 To row.Length - 2
                tablaGestion(i, j) = row(j)
            Next
            ' Every tenth line (10, 20, ...) updates the label and pumps UI messages so the form
            ' repaints.
            If l Mod 10 = 0 Then
                padre.label1.Text = "Proceso en curso." & ControlChars.NewLine & _
                                    "Líneas de gestión : " & l & ControlChars.NewLine & _
                                    "Líneas de saneamiento : " & lsan
                Application.DoEvents()
            End If
        Next

        Dim oExcel, dato, workb, sheet, rango As Object
        'Abrir el Excel
        oExcel = CreateObject("Excel.Application")
        ' Saving under a new name below leaves this template file unchanged.
        workb = oExcel.Workbooks.Open(My.Application.Info.DirectoryPath & "\data\pnrj.xls")
        sheet = workb.Worksheets(1)
        ' For 5 lines this is A3:J7, ten columns by five rows; the grid's spare last row falls
        ' outside it.
        rango = sheet.range("A3:J" & log.Length + 2)
        rango.Value = tablaGestion
        rango = sheet.range("A1:J" & log.Length + 2)
        rango.COlumns.Autofit()


        log = Nothing

        ' Example: "C:\in\data.txt" becomes "C:\in\data log.txt".
        Dim logsanea As String = RutaDelLog(ruta)
        ' Without the companion log, worksheet 2 is left as in the template and lsan stays 0.
        If System.IO.File.Exists(logsanea) Then
            log = System.IO.File.ReadAllLines(logsanea)
            ' Six columns for A to F; a line with more than 7 fields throws.
            Dim logsaneatabla(log.Length, 5) As String
            For i As Integer = 0 To log.Length - 1
                lsan = lsan + 1
                Dim row As String() = log(i).Split(";")
                For j As Integer = 0 To row.Length - 2
                    logsaneatabla(i, j) = row(j)
                Next
                If lsan Mod 10 = 0 Then
                    padre.label1.Text = "Proceso en curso." & ControlChars.NewLine & _
                                        "Líneas de gestión : " & l & ControlChars.NewLine & _
                                        "Líneas de saneamiento : " & lsan
                    Application.DoEvents()
                End If
            Next

            sheet = workb.Worksheets(2)
            rango = sheet.range("A2:F" & log.Length + 1)
            rango.Value = logsaneatabla
            rango = sheet.range("A1:F" & log.Length + 1)
            rango.COlumns.Autofit()
        End If

        ' Destination base comes from the General/Destino key of settings.ini next to the
        ' executable; a My Documents path is passed as the last argument.
        Dim ruex As String = iniaccess.INIRead(My.Application.Info.DirectoryPath & "\settings.ini", _
                                         "General", "Destino", My.Computer.FileSystem.SpecialDirectories _
                                         .MyDocuments & "\Miveto\Unitransfer")

        ' Both "X" and "X\" become "X\Gallebex\".
        If ruex.EndsWith("\") Then
            ruex = ruex & "Gallebex\"
        Else
            ruex = ruex & "\Gallebex\"
        End If

        If Not System.IO.Directory.Exists(ruex) Then
            System.IO.Directory.CreateDirectory(ruex)
        End If

        Dim nombre As String = ruex & Now.ToString("dd-MM-yyyy") & ".xls"

        Dim c As Integer = 0
        ' If dd-MM-yyyy.xls exists, tries dd-MM-yyyy(1).xls, then (2), until a name is free.
        While System.IO.File.Exists(nombre)
            c = c + 1
            nombre = ruex & Now.ToString("dd-MM-yyyy") & "(" & c & ").xls"
        End While

        Try
            ' 56 is Excel's xlExcel8 (97-2003 .xls) format; if that fails the same name is saved
            ' in Excel's default format.
            workb.SaveAs(nombre, 56)
        Catch ex As Exception
            workb.SaveAs(nombre)
        End Try

        ' Excel stays open and visible on the saved workbook.
        oExcel.Visible = True

        mensaje = "Proceso finalizado correctamente." & ControlChars.NewLine & _
                                    "Líneas de gestión : " & l & ControlChars.NewLine & _
                                    "Líneas de saneamiento : " & lsan


        ' Only reached on success; errors propagate as exceptions.
        Return True
    End Function


    ''' <summary>
    ''' Same steps as Convertir with the pnrj_2.xls template and 18 columns, A to R; here a line may
    ''' carry up to 19 fields before the write throws.
    ''' </summary>
    Public Function Convertir2() As Boolean

        Dim log As String() = System.IO.File.ReadAllLines(ruta)
        Dim l As Integer = 0
        Dim lsan As Integer = 0

        'Cargar BBDD
        Dim tablaGestion(log.Length, 17) As String

        For i As Integer = 0 To log.Length - 1
            l = l + 1
            Dim row As String() = log(i).Split(";")

            For j As Integer = 0 To row.Length - 2
                tablaGestion(i, j) = row(j)
            Next
            If l Mod 10 = 0 Then
                padre.label1.Text = "Proceso en curso." & ControlChars.NewLine & _
                                    "Líneas de gestión : " & l & ControlChars.NewLine & _
                                    "Líneas de saneamiento : " & lsan
                Application.DoEvents()
            End If
        Next

        Dim oExcel, dato, workb, sheet, rango As Object
        'Abrir el Excel
        oExcel = CreateObject("Excel.Application")
        workb = oExcel.Workbooks.Open(My.Application.Info.DirectoryPath & "\data\pnrj_2.xls")
        sheet = workb.Worksheets(1)
        rango = sheet.range("A3:R" & log.Length + 2)
        rango.Value = tablaGestion
        rango = sheet.range("A1:R" & log.Length + 2)
        rango.COlumns.Autofit()


        log = Nothing

        Dim logsanea As String = RutaDelLog(ruta)
        If System.IO.File.Exists(logsanea) Then
            log = System.IO.File.ReadAllLines(logsanea)
            Dim logsaneatabla(log.Length, 5) As String
            For i As Integer = 0 To log.Length - 1
                lsan = lsan + 1
                Dim row As String() = log(i).Split(";")
                For j As Integer = 0 To row.Length - 2
                    logsaneatabla(i, j) = row(j)
                Next
                If lsan Mod 10 = 0 Then
                    padre.label1.Text = "Proceso en curso." & ControlChars.NewLine & _
                                        "Líneas de gestión : " & l & ControlChars.NewLine & _
                                        "Líneas de saneamiento : " & lsan
                    Application.DoEvents()
                End If
            Next

            sheet = workb.Worksheets(2)
            rango = sheet.range("A2:F" & log.Length + 1)
            rango.Value = logsaneatabla
            rango = sheet.range("A1:F" & log.Length + 1)
            rango.COlumns.Autofit()
        End If

        Dim ruex As String = iniaccess.INIRead(My.Application.Info.DirectoryPath & "\settings.ini", _
                                         "General", "Destino", My.Computer.FileSystem.SpecialDirectories _
                                         .MyDocuments & "\Miveto\Unitransfer")

        If ruex.EndsWith("\") Then
            ruex = ruex & "Gallebex\"
        Else
            ruex = ruex & "\Gallebex\"
        End If

        If Not System.IO.Directory.Exists(ruex) Then
            System.IO.Directory.CreateDirectory(ruex)
        End If

        Dim nombre As String = ruex & Now.ToString("dd-MM-yyyy") & ".xls"

        Dim c As Integer = 0
        While System.IO.File.Exists(nombre)
            c = c + 1
            nombre = ruex & Now.ToString("dd-MM-yyyy") & "(" & c & ").xls"
        End While

        Try
            workb.SaveAs(nombre, 56)
        Catch ex As Exception
            workb.SaveAs(nombre)
        End Try

        oExcel.Visible = True

        mensaje = "Proceso finalizado correctamente." & ControlChars.NewLine & _
                                    "Líneas de gestión : " & l & ControlChars.NewLine & _
                                    "Líneas de saneamiento : " & lsan


        Return True
    End Function


End Class

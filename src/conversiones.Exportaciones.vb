Imports System.IO

' Exports whose format the sources give only as a detection layout (OSCA, Obmevio) or as a label
' (HiD Centurion): the plainest output their sibling exports imply.
Partial Public Class conversiones
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Like ISAGAN: a new workbook with the headers in row 1 and one field per column below, shown
    ''' with Visible = True. IDs and dates keep their text through the leading apostrophe.
    ''' </summary>
    Private Sub ExportarColumnas(ByVal cabeceras As String)
        Try
            Dim xl As Object = CreateObject("Excel.Application")
            Dim hoja As Object = xl.Workbooks.Add().Worksheets(1)
            Dim campos() As String = cabeceras.Split(";")
            For i As Integer = 0 To campos.Length - 1
                hoja.Cells(1, i + 1) = campos(i)
            Next
            Dim fila As Integer = 1
            For Each linea As String In File.ReadAllLines(origen)
                If linea = "" Then Continue For
                fila += 1
                campos = linea.Split(";")
                ' The field after the last ";" is not part of the record.
                For i As Integer = 0 To campos.Length - 2
                    hoja.Cells(fila, i + 1) = "'" & campos(i)
                Next
            Next
            xl.Visible = True
            escribe_mensaje("Proceso finalizado con éxito. Líneas procesadas: " & fila - 1, Color.Blue)
        Catch ex As Exception
            escribe_mensaje(ex.Message, Color.Red)
        End Try
    End Sub

    Private Sub OSCA()
        ExportarColumnas("EID;Nº CRÍAS;CRÍA 1;SEXO CRÍA 1;CRÍA 2;SEXO CRÍA 2;CRÍA 3;SEXO CRÍA 3;CRÍA 4;SEXO CRÍA 4;FECHA DE PARTO;FECHA DE ALTA;NÚMERO DE PARTO;GUÍA;DESTINO;" &
                         "CROTAL BAJA 1;FECHA BAJA 1;CAUSA BAJA 1;CROTAL BAJA 2;FECHA BAJA 2;CAUSA BAJA 2;CROTAL BAJA 3;FECHA BAJA 3;CAUSA BAJA 3;RESULTADO;LOTE")
    End Sub

    Private Sub Obmevio()
        ExportarColumnas("IDENTIFICACIÓN;FECHA DE NACIMIENTO;SEXO;RAZA;ESPECIE;CROTAL;EXPLOTACIÓN;MADRE;NOMBRE;FECHA DE ALTA;FECHA DE BAJA;" &
                         "CÓDIGO 1;CÓDIGO 2;CÓDIGO 3;CÓDIGO 4;CÓDIGO 5;CÓDIGO 6;FECHA 1;CÓDIGO 7;FECHA 2;CÓDIGO 8;CÓDIGO 9;OBSERVACIONES")
    End Sub

    ''' <summary>
    ''' The records as a ";" CSV file (the field after the last ";" left out) in destino\Centurion,
    ''' named after the data file, for HiD Centurion to import.
    ''' </summary>
    Private Sub IniciarCenturion()
        Try
            rutaCenturion = iniaccess.INIRead(My.Application.Info.DirectoryPath & "\settings.ini", "General", "destino", My.Computer.FileSystem.SpecialDirectories.MyDocuments & "\Miveto\Unitransfer") & "\Centurion"
            If Not Directory.Exists(rutaCenturion) Then Directory.CreateDirectory(rutaCenturion)
            Dim fichero As String = rutaCenturion & "\" & Path.GetFileNameWithoutExtension(origen) & ".csv"
            Dim lineas As New List(Of String)
            For Each linea As String In File.ReadAllLines(origen)
                If linea <> "" Then lineas.Add(If(linea.EndsWith(";"), linea.Substring(0, linea.Length - 1), linea))
            Next
            File.WriteAllLines(fichero, lineas, System.Text.Encoding.Default)
            escribe_mensaje("Proceso finalizado con éxito. Fichero: " & fichero, Color.Blue)
        Catch ex As Exception
            escribe_mensaje(ex.Message, Color.Red)
        End Try
    End Sub
End Class

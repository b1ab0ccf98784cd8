''' <summary>
''' Turns a nurse-ewe export, named by Origen, into an Excel workbook: each line holds the nurse
''' ewe's code and up to twelve lambs as code, date and time triples. The sheet has one row per
''' lamb. ToString returns the last status message.
''' </summary>
Public Class NodrizasCampoOvino
    Private Padre As conversiones
    Private Origen As String
    Private Mensaje As String

    Public Sub New(ByVal _padre As conversiones, ByVal _Origen As String)
        Padre = _padre
        Origen = _Origen
    End Sub

    Public Overrides Function ToString() As String
        Return Mensaje
    End Function

    ''' <summary>
    ''' True when the workbook has been written and Excel shown. Any error reading the file or
    ''' driving Excel gives False, with its text in the message.
    ''' </summary>
    Public Function Convertir() As Boolean
        Try
            Dim lineas() As String = System.IO.File.ReadAllLines(Origen)
            Dim Corderos As New List(Of String())
            Padre.label1.Text = "Analizando archivo(s)"
            Application.DoEvents()
            For Each s As String In lineas
                Dim elementos() As String = s.Split(";")
                ' Triples start at field 1; a triple with no code, date or time is an empty slot.
                For i As Integer = 1 To elementos.Length - 3 Step 3
                    If elementos(i) <> "" Or elementos(i + 1) <> "" Or elementos(i + 2) <> "" Then
                        Corderos.Add({elementos(0), elementos(i), elementos(i + 1), elementos(i + 2)})
                    End If
                Next
            Next

            Dim Historico(Corderos.Count, 3) As String
            Historico(0, 0) = "Nodriza"
            Historico(0, 1) = "Cordero"
            Historico(0, 2) = "Fecha"
            Historico(0, 3) = "Hora"
            For i As Integer = 0 To Corderos.Count - 1
                For j As Integer = 0 To 3
                    Historico(i + 1, j) = Corderos(i)(j)
                Next
            Next

            Padre.label1.Text = "Procesando nodrizas"
            Dim Aplicacion, libro, oHoja As Object
            Aplicacion = CreateObject("Excel.Application")
            libro = Aplicacion.Workbooks.Add()
            oHoja = libro.Worksheets(1)
            With oHoja.Range("A1:D" & Corderos.Count + 1)
                .Value = Historico
            End With
            oHoja.Columns("A:D").Autofit()
            oHoja.Name = "Nodrizas"
            ' Left open and unsaved in a visible Excel, as CampoOvino does, for the farmer to save.
            Aplicacion.visible = True
            Mensaje = "Proceso finalizado con éxito" & vbCrLf & "Líneas procesadas: " & lineas.Length & vbCrLf & "Corderos: " & Corderos.Count
            Return True
        Catch ex As Exception
            Mensaje = "Error en la conversión: " & ex.Message
            Return False
        End Try
    End Function

End Class

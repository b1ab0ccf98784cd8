' Builds an unsaved Excel workbook through COM automation, with one sheet per shop index, listing
' in column A the identifiers from the semicolon-separated file given to the constructor.
' CrearArchivo reads the whole file once, then for each index it filters the lines, writes the
' matches as text into a new sheet and names it. On the first pass it also removes every other
' sheet. On success Excel is made visible for the user. On any exception Excel is quit, the method
' returns False, and ToString then reports the outcome message.
Imports LybraVb.Fichero.Ini
Imports System.Runtime.InteropServices.Marshal

Public Class FiveStars

    Private padre As conversiones
    Private archivo As String
    Private Mensaje As String

    Public Sub New(ByVal _padre As conversiones, ByVal _archivo As String)
        padre = _padre
        archivo = _archivo
    End Sub

    Public Function CrearArchivo(ByVal indices As List(Of String)) As Boolean
        Dim Exc As Object = Nothing
        Try
            Dim origen() As String = IO.File.ReadAllLines(archivo)
            Exc = CreateObject("Excel.Application")
            Dim oWB As Object = Exc.Workbooks.add()
            Dim oWSNew As Object
            Dim varrayIdentificaciones As Object
            Dim primeraPasada As Boolean = True
            For i As Integer = indices.Count - 1 To 0 Step -1
                ' i runs backwards, so Count - i counts upward: with 3 indices, i = 2 shows "Shop
                ' 1 of 3".
                padre.label1.Text = "Shop " & indices.Count - i & " of " & indices.Count
                Application.DoEvents()
                Dim indiceActual = indices(i)

                'Rellenamos la primera columna.
                Dim RegistrosDeIndice As New List(Of String)

                For Each linea In origen
                    If linea = "" Then Continue For
                    ' Fields are split on ";", and the identifier is field 0 with its first 8
                    ' characters dropped.
                    Dim Crotal = linea.Split(";")(0).Substring(8)
                    Dim indice = linea.Split(";")(1)

                    ' The second field is padded to two digits before comparing, so "7" matches
                    ' the index "07". A non-numeric field throws, which ends the run through the
                    ' Catch.
                    If Integer.Parse(indice).ToString("00") = indiceActual Then
                        RegistrosDeIndice.Add(Crotal)
                    End If
                Next

                'Creamos una nueva hoja.
                oWSNew = oWB.Worksheets.Add

                varrayIdentificaciones = oWSNew.Range("A1:A" & RegistrosDeIndice.Count)

                'Declaramos el array de valores.
                Dim varrayValores(RegistrosDeIndice.Count - 1, 0) As String
                For k As Integer = 0 To RegistrosDeIndice.Count - 1
                    ' The leading apostrophe makes Excel store the value as text rather than as a
                    ' number.
                    varrayValores(k, 0) = "'" & RegistrosDeIndice(k)
                Next
                varrayIdentificaciones.value = varrayValores

                oWSNew.Name = "Shop " & indiceActual
                If primeraPasada Then
                    primeraPasada = False
                    ' Deleting from the highest position down keeps the positions still to be
                    ' visited valid.
                    For j As Integer = oWB.worksheets.COunt To 1 Step -1
                        If Not oWB.Worksheets(j).Name = oWSNew.name Then
                            oWB.Worksheets(j).Delete
                        End If
                    Next
                End If

                oWSNew = Nothing
            Next
            Exc.visible = True
            oWB = Nothing
            Exc = Nothing

            Mensaje = "File created successfully."
            Return True
        Catch ex As Exception
            If Exc IsNot Nothing Then
                Try
                    Exc.DisplayAlerts = False
                    Exc.Quit()
                    ReleaseComObject(Exc)
                Catch
                End Try
            End If
            Mensaje = "An error occurred while creating the file."
        End Try
    End Function

    Public Overrides Function ToString() As String
        Return Mensaje
    End Function

End Class

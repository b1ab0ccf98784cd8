' Converts a semicolon-separated text file of animal records into an Excel workbook of bracketed
' rows. Convertir reads every line, maps each one's fields into an eleven-column row using the
' private helpers, and stops at the first line that fails. It then writes the rows to a new
' date-stamped .xls file under the configured destination and shows Excel. The outcome message is
' kept in resultado, so getResultado should be read after Convertir returns.
Imports System.IO
Public Class Canarias
    Dim padre As conversiones
    Dim resultado As String
    Public Sub New(ByVal _padre As conversiones)
        padre = _padre
    End Sub
    Public Function Convertir(ByVal origen As String) As Boolean
        ' Uses the INI "Destino" value, or a Miveto\Unitrasfer folder under My Documents when the
        ' INI value is missing.
        Dim destino As String = iniaccess.INIRead(My.Application.Info.DirectoryPath + "\" + "settings.ini", "GENERAL", "Destino", My.Computer.FileSystem.SpecialDirectories.MyDocuments + "\Miveto\Unitrasfer")
        Dim datos() As String = File.ReadAllLines(origen)
        Dim salida(datos.Length, 10) As String
        Dim Fila As Integer = 0
        For Each dato As String In datos
            Try
                ' Expected fields are 0 tag, 1 holding, 2 a code whose first letter is kept, 3
                ' species letter, 4 or 5 the species-specific identifier, 6 sex, 7 birth date and
                ' 8 identification date.
                Dim linea() As String = dato.Split(";")
                salida(Fila, 0) = "["
                salida(Fila, 1) = Explotacion(linea(1))
                salida(Fila, 2) = Bolo(linea(0))
                salida(Fila, 3) = linea(2).Substring(0, 1).ToUpper
                salida(Fila, 4) = ""
                ' Capitalises the species field, so a single letter "o" becomes "O". A species
                ' other than O or C leaves column 6 empty.
                salida(Fila, 5) = linea(3).Substring(0, 1).ToUpper & linea(3).Substring(1).ToLower
                If linea(3).ToUpper = "O" Then
                    salida(Fila, 6) = linea(4).ToUpper
                ElseIf linea(3).ToUpper = "C" Then
                    salida(Fila, 6) = linea(5).ToUpper
                End If
                salida(Fila, 7) = Sexo(linea(6))
                ' When the identification date is earlier than the birth date, the whole
                ' conversion stops and no file is written.
                If CompruebaFechas(linea(7), linea(8)) Then
                    salida(Fila, 8) = FechaNacimiento(linea(7))
                Else : resultado = "Error de fechas" & vbCrLf & "La fecha de identificación no puede ser anterior a la de nacimiento."
                    Return False
                End If
                salida(Fila, 9) = FechaID(linea(8))
                salida(Fila, 10) = "]"
                Fila += 1
                ' Refreshes the progress label every ten rows and pumps the message loop so the
                ' form stays responsive.
                If Fila Mod 10 = 0 Then
                    padre.label1.Text = "Líneas procesadas " & Fila & "/" & datos.Length
                    Application.DoEvents()
                End If
            Catch ex As Exception
                resultado = ex.Message
                Return False
            End Try
        Next
        If destino.EndsWith("\") Then
            destino += "Canarias\"
        Else
            destino += "\Canarias\"
        End If
        If Not Directory.Exists(destino) Then Directory.CreateDirectory(destino)
        Dim archivo As String = destino & Now.ToString("dd-MM-yyyy") & ".xls"
        Dim contador As Integer = 0
        ' Avoids overwriting a file. If 05-03-2024.xls exists it tries 05-03-2024(1).xls, then
        ' (2), and so on.
        While File.Exists(archivo)
            contador += 1
            archivo = destino & Now.ToString("dd-MM-yyyy") & "(" & contador & ")" & ".xls"
        End While
        Dim Excel As Object = CreateObject("Excel.Application")
        Dim libro, hoja, rango As Object
        libro = Excel.Workbooks.Add
        hoja = libro.Worksheets(1)
        rango = hoja.Range("A" & 1 & ":K" & datos.Length)
        rango.value = salida
        rango.Columns.Autofit()
        Try
            ' Saves with an explicit file-format code first. If that call throws, it saves again
            ' with Excel's default format.
            hoja.SaveAs(archivo, 56)
        Catch ex As Exception
            hoja.SaveAs(archivo)
        End Try

        hoja = Nothing
        libro = Nothing
        ' Releases the sheet and workbook references, then leaves Excel open and visible for the
        ' user.
        Excel.WindowState = -4137
        Excel.Visible = True
        Excel = Nothing
        resultado = "Proceso finalizado con éxito." & vbCrLf & "Líneas procesadas: " & datos.Length
        Return True
    End Function
    Private Function Bolo(ByVal _bolo As String) As String
        ' Replaces the tag's first character with "A", so "X123" becomes "A123". An empty tag
        ' throws.
        Return "A" + _bolo.Substring(1)
    End Function
    Private Function Explotacion(ByVal _explo As String) As String
        ' Accepts only holding codes starting with 35 or 38, so "35abc" becomes "ES35ABC". Any
        ' other code is recorded in varios._Explotacion and throws.
        If _explo.ToUpper.StartsWith("35") Or _explo.ToUpper.StartsWith("38") Then
            Return "ES" + _explo.ToUpper
        Else
            varios._Explotacion = _explo
            Throw New Exception("Error en la explotación" & vbCrLf & _explo & " no es una explotación canaria.")
        End If
    End Function

    Private Function FechaNacimiento(ByVal _fecha As String) As String
        Try
            ' Parses with the current culture and outputs a two-digit year, so 5 March 2020
            ' becomes "050320".
            Return Date.Parse(_fecha).ToString("ddMMyy")
        Catch ex As Exception
            Throw New Exception("Error en la fecha de nacimiento")
        End Try

    End Function
    Private Function FechaID(ByVal _fecha As String) As String
        Try
            ' Gives a four-digit year, so the same date becomes "05032020".
            Return Date.Parse(_fecha).ToString("ddMMyyyy")
        Catch ex As Exception
            Throw New Exception("Error en la fecha de identificación")
        End Try

    End Function
    Private Function Especie(ByVal _especie As String) As String
        If _especie.ToUpper = "C" Then
            Return "Caprino"
        ElseIf _especie.ToUpper = "O" Then
            Return "Ovino"
        Else
            Throw New Exception("Error en la especie")
        End If
    End Function
    Private Function Sexo(ByVal _sexo As String) As String
        If _sexo.ToUpper = "M" Then
            Return "Macho"
        ElseIf _sexo.ToUpper = "H" Then
            Return "Hembra"
        Else
            Throw New Exception("Error en el sexo")
        End If
    End Function
    Private Function CompruebaFechas(ByVal FechaN As String, ByVal FechaID As String) As Boolean
        ' An empty birth date passes this check, and FechaNacimiento then parses that same empty
        ' value.
        If FechaN = "" Then Return True
        Dim _FechaN As Date = Date.Parse(FechaN)
        Dim _FechaID As Date = Date.Parse(FechaID)
        If _FechaID < _FechaN Then
            ' Stores the offending pair in varios so they remain available after Convertir returns
            ' False.
            varios._FechaIde = FechaID
            varios._FechaNac = FechaN
            Return False
        Else : Return True
        End If
    End Function
    Public Function getResultado() As Object
        Return resultado
    End Function

End Class

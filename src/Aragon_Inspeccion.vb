''' <summary>
''' Converts a semicolon-separated text file of readings into either a CSV file on disk or an
''' unsaved Excel sheet shown to the user. The constructor stores the parent form, whose label1
''' shows progress, and the source path. Convertir uses that stored path, while Convertir_CSV takes
''' its own path argument. Both read every line up front and skip blank ones. Both take field 0 from
''' its ninth character on and field 1 as is, and turn field 2 = "0" into "SI". getResultado returns
''' the summary set by Convertir_CSV and stays Nothing until that runs.
''' </summary>
Public Class Aragon_Inspeccion
    Private padre As conversiones
    Private origen As String
    Private mensaje As String
    Private resultado As String

    Public Sub New(ByVal _padre As conversiones, ByVal ruta As String)
        Me.padre = _padre
        origen = ruta
    End Sub

    Public Function Convertir_CSV(ByVal origen As String) As Boolean
        ' The destination root comes from the "destino" key in the "general" section of
        ' settings.ini next to the executable, defaulting to Documents\Miveto\UniTransfer, with
        ' Aragón\Inspección appended.
        Dim Destino = iniaccess.INIRead(AppDomain.CurrentDomain.BaseDirectory & "\settings.ini", "general", "destino", My.Computer.FileSystem.SpecialDirectories.MyDocuments & "\Miveto\UniTransfer") & "\Aragón\Inspección"
        If Not (IO.Directory.Exists(Destino)) Then IO.Directory.CreateDirectory(Destino)
        ' Keeps the source name with its leading backslash and swaps .txt for .csv, so
        ' "C:\in\lote.txt" becomes Destino & "\lote.csv".
        Dim Fichero = Destino & origen.Substring(origen.LastIndexOf("\")).Replace(".txt", ".csv")
        Dim ContFicheros = 0
        While IO.File.Exists(Fichero)
            ContFicheros += 1
            ' Each clash inserts the counter before ".csv" in the current name, so "lote.csv"
            ' becomes "lote(1).csv" and then "lote(1)(2).csv".
            Fichero = If(Fichero.Contains(".csv"), Fichero.Replace(".csv", "(" & ContFicheros & ").csv"), Fichero & "(" & ContFicheros & ")")
        End While
        Dim lineas() As String = IO.File.ReadAllLines(origen)
        Dim NumLineas As Integer = 0
        Using Salida As New IO.StreamWriter(Fichero)
        Salida.WriteLine("BOLO;EXPLOTACION;CARGADO;LEIDO")
        For f = 0 To lineas.Length - 1
            ' Every tenth line refreshes the label, and DoEvents lets the form repaint during the
            ' loop.
            If (f Mod 10 = 0) Then
                padre.label1.Text = "Procesando línea " & f
                System.Windows.Forms.Application.DoEvents()
            End If
            If lineas(f) = "" Then Continue For
            Dim miLinea() As String = lineas(f).Split(";")
            ' A non-empty field 4 gives LEIDO = SI, and field 2 = "0" gives CARGADO = SI, which
            ' yields four possible output combinations.
            If miLinea(4) <> "" Then
                If miLinea(2) = "0" Then
                    Salida.WriteLine(miLinea(0).Substring(8) & ";" & miLinea(1) & ";" & "SI" & ";" & "SI")
                Else
                    Salida.WriteLine(miLinea(0).Substring(8) & ";" & miLinea(1) & ";" & "NO" & ";" & "SI")
                End If

                NumLineas += 1
            Else
                If miLinea(2) = "0" Then
                    Salida.WriteLine(miLinea(0).Substring(8) & ";" & miLinea(1) & ";" & "SI" & ";" & "NO")
                Else
                    Salida.WriteLine(miLinea(0).Substring(8) & ";" & miLinea(1) & ";" & "NO" & ";" & "NO")
                End If
                NumLineas += 1
            End If
        Next
        resultado = "Proceso finalizado con éxito." & vbNewLine & "Líneas procesadas = " & lineas.Length
        Salida.Flush()
        Salida.Close()
        End Using
        Return True
    End Function

    Public Function Convertir() As Boolean
        Dim lineas() As String = IO.File.ReadAllLines(origen)
        ' Row 0 holds the header and columns 1 to 3 hold the data, giving Length + 2 rows.
        Dim array(0 To lineas.Length + 1, 0 To 3) As String
        'Rellenar cabecera del Array
        array(0, 1) = "BOLO"
        array(0, 2) = "EXPLOTACIÓN"
        array(0, 3) = "CARGADO"
        'y ahora el resto de líneas
        Dim contLineas As Integer = 1
        For f = 0 To lineas.Length - 1
            If (f Mod 10 = 0) Then
                padre.label1.Text = "Procesando línea " & f
                System.Windows.Forms.Application.DoEvents()
            End If
            If lineas(f) = "" Then Continue For
            Dim miLinea() As String = lineas(f).Split(";")
            ' Only lines with a non-empty field 4 are copied, so the rows after contLineas stay
            ' empty.
            If miLinea(4) <> "" Then
                array(contLineas, 1) = miLinea(0).Substring(8)
                array(contLineas, 2) = miLinea(1)
                If miLinea(2) = "0" Then
                    array(contLineas, 3) = "SI"
                Else
                    array(contLineas, 3) = "NO"
                End If
                contLineas += 1
            End If

        Next
        'Crear Fichero Excel y pasarle el Array
        Dim oExcel As Object
        Dim oBook As Object
        Dim oSheet As Object
        Dim upperBound As Integer
        Dim sRango As Object
        'Start Excel and get Application object.
        oExcel = CreateObject("excel.Application")
        'Get a new WorkBook.
        oBook = oExcel.WorkBooks.Add
        oSheet = oBook.WorkSheets(1)
        upperBound = array.GetUpperBound(0)
        'inserta el array completo en el rango especificado
        sRango = oSheet.Range("A" & "1" & ":D" & (upperBound + 1))
        sRango.value = array
        oSheet.Columns("A").Autofit()
        ' The workbook is shown but never saved.
        oExcel.Visible = True
        mensaje = "Proceso finalizado con éxito." & vbNewLine & "Líneas procesadas = " & lineas.Length
        Return True
    End Function

    Public Function getResultado() As String
        Return resultado
    End Function
End Class

''' <summary>
''' Converts a semicolon-separated text file into pipe-separated lines and writes them to a dated
''' file in a Sanejament folder under a configured destination. The constructor stores the caller
''' form, whose label1 shows progress, and the source path. CrearArchivo or NuevoSanejament then
''' reads that file and keeps only rows whose date column is filled. Each kept row is rebuilt with
''' Bolo normalizing the first column, and the written file is then opened. Each run stores a
''' summary of line counts that toString returns, so toString gives Nothing before any run.
''' </summary>
Public Class DaltaDex
    Dim padre As conversiones
    Dim origen As String
    Dim resultado As String
    Public Sub New(ByVal _padre As conversiones, ByVal _origen As String)
        padre = _padre
        origen = _origen
    End Sub

    Public Function CrearArchivo() As Boolean
        Dim entrada() As String = System.IO.File.ReadAllLines(origen)
        Dim salida() As String
        Dim ind As Integer = 0
        For Each actual In entrada
            ind += 1
            ' Every 50 lines the label shows progress and DoEvents lets the form repaint while a
            ' long file is processed.
            If ind Mod 50 = 0 Then
                padre.label1.Text = "Procesando línea " & ind & " de " & entrada.Length
                Application.DoEvents()
            End If

            Dim lineas As String() = actual.Split(";")
            ' Rows need at least 10 columns and a non-empty column 9; all other rows are dropped,
            ' so short lines never reach the output.
            If lineas.Length > 9 AndAlso lineas(9) <> "" Then
                Dim linea As String = lineas(4) & "|"
                Try
                    ' Date.Parse follows the current culture; an unparsable date leaves that field
                    ' empty, but the row is still kept.
                    linea &= Date.Parse(lineas(9)).ToString("ddMMyyyy") & "|"
                Catch ex As Exception
                    linea &= "|"
                End Try
                linea &= lineas(1) & "|"
                linea &= lineas(3) & "|"
                linea &= Bolo(lineas(0)) & "|"
                linea &= lineas(2) & "|"
                linea &= lineas(6) & "|"


                ' While salida is still Nothing, reading its Length throws, so the catch creates
                ' the first slot; each later row grows the array by one.
                Try
                    Array.Resize(salida, salida.Length + 1)
                Catch ex As Exception
                    Array.Resize(salida, 1)
                End Try
                salida(salida.Length - 1) = linea
            End If
        Next

        Dim ruta As String = INIRead(My.Application.Info.DirectoryPath & "\settings.ini", "General", "Destino", My.Computer.FileSystem.SpecialDirectories.MyDocuments & "\Miveto\Unitransfer\")
        ' Appends the subfolder with exactly one separator, whether or not the configured path
        ' ends in a backslash.
        If ruta.EndsWith("\") Then ruta &= "Sanejament\" Else ruta &= "\Sanejament\"
        If Not System.IO.Directory.Exists(ruta) Then _
                System.IO.Directory.CreateDirectory(ruta)
        Dim archivo As String = ruta & Now.ToString("dd-MM-yyyy") & ".txt"
        Dim ind2 As Integer = 0
        ' If the file named after today's date exists, numbered suffixes are tried in turn; with
        ' "dd-MM-yyyy.txt" and "dd-MM-yyyy (1).txt" taken, "dd-MM-yyyy (2).txt" is used.
        Do While System.IO.File.Exists(archivo)
            ind2 += 1
            archivo = ruta & Now.ToString("dd-MM-yyyy") & " (" & ind2 & ").txt"
        Loop

        ' With no matching rows salida is still Nothing; an empty array makes the count 0 and
        ' writes an empty file.
        If salida Is Nothing Then salida = New String() {}
        resultado = "Proceso finalizado con éxito" & vbCrLf & "Líneas procesadas: " & entrada.Length & vbCrLf & "Líneas saneamiento: " & salida.Length
        System.IO.File.WriteAllLines(archivo, salida)
        Process.Start(archivo)
        Return True
    End Function
    ''' <summary>
    ''' A 15-character value gains an 8-character prefix chosen by a leading "724", so
    ''' "724123456789012" becomes "A0040000724123456789012". A 23-character value has its first
    ''' character replaced by "A", and any other length is returned unchanged.
    ''' </summary>
    Private Function Bolo(ByVal b As String) As String
        If b.Length = 15 Then
            If b.StartsWith("724") Then
                Return "A0040000" & b
            Else
                Return "A0000000" & b
            End If
        ElseIf b.Length = 23 Then
            Return "A" & b.Substring(1)
        Else
            Return b
        End If
    End Function
    ''' <summary>
    ''' Same conversion as CrearArchivo, but the date comes from column 8, so rows need at least 9
    ''' columns, and column 6 is not written.
    ''' </summary>
    Public Function NuevoSanejament() As Boolean
        Dim entrada() As String = System.IO.File.ReadAllLines(origen)
        Dim salida() As String
        Dim ind As Integer = 0
        For Each actual In entrada
            ind += 1
            If ind Mod 50 = 0 Then
                padre.label1.Text = "Procesando línea " & ind & " de " & entrada.Length
                Application.DoEvents()
            End If

            Dim lineas As String() = actual.Split(";")
            If lineas.Length > 8 AndAlso lineas(8) <> "" Then
                Dim linea As String = lineas(4) & "|"
                Try
                    linea &= Date.Parse(lineas(8)).ToString("ddMMyyyy") & "|"
                Catch ex As Exception
                    linea &= "|"
                End Try
                linea &= lineas(1) & "|"
                linea &= lineas(3) & "|"
                linea &= Bolo(lineas(0)) & "|"
                linea &= lineas(2) & "|"

                Try
                    Array.Resize(salida, salida.Length + 1)
                Catch ex As Exception
                    Array.Resize(salida, 1)
                End Try
                salida(salida.Length - 1) = linea
            End If
        Next

        Dim ruta As String = INIRead(My.Application.Info.DirectoryPath & "\settings.ini", "General", "Destino", My.Computer.FileSystem.SpecialDirectories.MyDocuments & "\Miveto\Unitransfer\")
        If ruta.EndsWith("\") Then ruta &= "Sanejament\" Else ruta &= "\Sanejament\"
        If Not System.IO.Directory.Exists(ruta) Then _
                System.IO.Directory.CreateDirectory(ruta)
        Dim archivo As String = ruta & Now.ToString("dd-MM-yyyy") & ".txt"
        Dim ind2 As Integer = 0
        Do While System.IO.File.Exists(archivo)
            ind2 += 1
            archivo = ruta & Now.ToString("dd-MM-yyyy") & " (" & ind2 & ").txt"
        Loop

        ' Here the count is taken before salida is replaced when empty, so the catch reports 0
        ' matched lines.
        Try
            resultado = "Proceso finalizado con éxito" & vbCrLf & "Líneas procesadas: " & entrada.Length & vbCrLf & "Líneas saneamiento: " & salida.Length
        Catch ex As Exception
            resultado = "Proceso finalizado con éxito" & vbCrLf & "Líneas procesadas: " & entrada.Length & vbCrLf & "Líneas saneamiento: 0"
        End Try

        If salida Is Nothing Then salida = New String() {}
        System.IO.File.WriteAllLines(archivo, salida)
        Process.Start(archivo)
        Return True
    End Function
    ''' <summary>
    ''' Returns the summary text from the last run.
    ''' </summary>
    Public Function toString()
        Return resultado
    End Function
End Class

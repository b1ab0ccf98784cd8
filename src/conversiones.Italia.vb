Imports System.IO

Partial Public Class conversiones
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Italy (Prionics): the reader's sampling list becomes a ";" text file under the "Italia" folder
    ''' of destino. Layout: chip;sample;sex;breed;species;age;farm;date;code;team;time;reader;number;
    ''' A line with no farm, sampling team or reader serial, or an age that is not a whole number,
    ''' stops the run and opens its correction screen (English texts), which runs this again.
    ''' </summary>
    Private Sub ItaliaPrionics()
        Dim lineas() As String = File.ReadAllLines(origen)
        Dim salida As New List(Of String)
        salida.Add("EID;Sample;Sex;Breed;Species;Age;Farm;Date;Code;Team;Time;Reader;Number")
        For j As Integer = 0 To lineas.Length - 1
            If lineas(j).Trim = "" Then Continue For
            Dim c() As String = lineas(j).Split(";")
            Dim errorItalia As String = ""
            Dim edad As Integer
            If c(6).Trim = "" Then
                _Explotacion = c(6)
                tipoError = "Explo_Italia"
                errorItalia = "Invalid farm code"
            ElseIf c(9).Trim = "" Then
                _Muestras = c(9)
                tipoError = "Equipo_Italia"
                errorItalia = "Invalid sampling team"
            ElseIf c(11).Trim = "" Then
                _nslector = c(11)
                tipoError = "Lector_Italia"
                errorItalia = "Invalid reader serial number"
            ElseIf Not Integer.TryParse(c(5), edad) Then
                _Edad = c(5)
                tipoError = "Edad_Italia"
                errorItalia = "Invalid age"
            End If
            If errorItalia <> "" Then
                escribe_mensaje(errorItalia & " (Line: " & j + 1 & ")", Color.Red)
                genera_controles_andalucia(False)
                Exit Sub
            End If
            Dim linea As String = c(0)
            For i As Integer = 1 To 12
                linea &= ";" & c(i)
            Next
            salida.Add(linea)
        Next

        Dim carpeta As String = iniaccess.INIRead(AppDomain.CurrentDomain.BaseDirectory & "\settings.ini", "general", "destino", My.Computer.FileSystem.SpecialDirectories.MyDocuments & "\Miveto\UniTransfer") & "\Italia"
        If Not Directory.Exists(carpeta) Then Directory.CreateDirectory(carpeta)
        Dim destino As String = NombreLibre(carpeta & "\Prionics " & Now.ToString("yyyyMMdd_HHmm"), ".txt")
        File.WriteAllLines(destino, salida.ToArray)
        Process.Start(destino)
        escribe_mensaje("The process has finished successfully." & vbNewLine & "Samples: " & salida.Count - 1, Color.Blue)
    End Sub

End Class

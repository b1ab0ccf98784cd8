Imports LybraVb.Fichero.Ini
''' <summary>
''' Writes an .xls import list of ear tags for a fattening farm, in a folder chosen by community.
''' </summary>
Public Class Guia_Cebadero

    Private padre As conversiones
    Private comunidad As String
    Private mensaje As String

    ''' <summary>
    ''' Inicia una nueva instancia de la clase Guia_Cebadero
    ''' </summary>
    ''' <param name="_comunidad">Identificador de la comunidad donde se realiza la guia.</param>
    Public Sub New(ByVal _comunidad As String, Optional ByVal oMain As conversiones = Nothing)
        padre = oMain
        comunidad = _comunidad
    End Sub

    ''' <summary>
    ''' Función que convierte un fichero texto en un fichero de excel para importar en los ordenadores del cebadero en vez de importarlo a mano.
    ''' </summary>
    ''' <param name="origen">Fichero origen y base para generar la importación.</param>
    Public Function GenerarFichero(ByVal origen As String) As String
        Dim lineas() As String = IO.File.ReadAllLines(origen)
        ' Holds a header row, one row per input line and one spare row. Empty lines leave blank
        ' rows at the end. Example: 3 lines give 5 rows, written as A1:B5.
        Dim filas(lineas.Length + 1, 1) As String
        Dim destino As String

        'Fijamos el tipo de fichero de destino que va a ser el mismo que la  comunidad.
        Select Case comunidad
            Case "AND"
                ' The base folder is "destino" in the general section of settings.ini, defaulting
                ' to Documents\Miveto\UniTransfer.
                destino = iniaccess.INIRead(AppDomain.CurrentDomain.BaseDirectory & "\settings.ini", "general", "destino", My.Computer.FileSystem.SpecialDirectories.MyDocuments & "\Miveto\UniTransfer") & "\Andalucia\Cebadero"
            Case "CLM"
                destino = iniaccess.INIRead(AppDomain.CurrentDomain.BaseDirectory & "\settings.ini", "general", "destino", My.Computer.FileSystem.SpecialDirectories.MyDocuments & "\Miveto\UniTransfer") & "\Castilla-La Mancha\Cebadero"
            Case "ARA"
                destino = iniaccess.INIRead(AppDomain.CurrentDomain.BaseDirectory & "\settings.ini", "general", "destino", My.Computer.FileSystem.SpecialDirectories.MyDocuments & "\Miveto\UniTransfer") & "\Aragón\Cebadero"
            Case "EXT"
                destino = iniaccess.INIRead(AppDomain.CurrentDomain.BaseDirectory & "\settings.ini", "general", "destino", My.Computer.FileSystem.SpecialDirectories.MyDocuments & "\Miveto\UniTransfer") & "\Extremadura\Cebadero"
            Case "CYL"
                destino = iniaccess.INIRead(AppDomain.CurrentDomain.BaseDirectory & "\settings.ini", "general", "destino", My.Computer.FileSystem.SpecialDirectories.MyDocuments & "\Miveto\UniTransfer") & "\Castilla y Leon\Cebadero"
            Case Else
                destino = iniaccess.INIRead(AppDomain.CurrentDomain.BaseDirectory & "\settings.ini", "general", "destino", My.Computer.FileSystem.SpecialDirectories.MyDocuments & "\Miveto\UniTransfer") & "\Cebadero"
        End Select

        If Not IO.Directory.Exists(destino) Then IO.Directory.CreateDirectory(destino)

        Dim numeroVersion As Integer = 0
        ' The substring keeps the leading backslash that joins the name to destino, so origen must
        ' contain a backslash.
        Dim FicheroDestino As String = destino & origen.Substring(origen.LastIndexOf("\")).Replace(".txt", ".xls")
        Dim FicheroBase As String = FicheroDestino

        ' Existing files are kept: name.xls becomes name(1).xls, then name(2).xls and so on.
        Do While IO.File.Exists(FicheroDestino)
            numeroVersion += 1
            FicheroDestino = IO.Path.Combine(IO.Path.GetDirectoryName(FicheroBase), IO.Path.GetFileNameWithoutExtension(FicheroBase) & "(" & numeroVersion & ")" & IO.Path.GetExtension(FicheroBase))
        Loop


        'Ponemos el encabezado.
        filas(0, 0) = "CROTAL"
        Dim i As Integer = 1
        For j As Integer = 0 To lineas.Length - 1
            If j Mod 10 = 0 AndAlso padre IsNot Nothing Then
                padre.label1.Text = "Procesando línea " & j
                Application.DoEvents()
            End If

            If lineas(j) = "" Then Continue For
            Dim registro() As String = lineas(j).Split(";")
            If comunidad = "CYL" Then
                ' For CYL the tag is in the second field, otherwise the first. The first 11
                ' characters are replaced by "ES".
                filas(i, 0) = "ES" & registro(1).Substring(11)
            Else
                filas(i, 0) = "ES" & registro(0).Substring(11)
            End If
            i += 1
        Next
        Dim Exc As Object = CreateObject("excel.Application")
        Try
            Dim oWb As Object = Exc.WorkBooks.Add()
            Dim oWs As Object = oWb.WorkSheets(1)

            Dim longitud As Integer = filas.GetUpperBound(0)
            Dim _range As Object = oWs.Range("A1:B" & longitud + 1)
            _range.value = filas
            oWs.Columns("A").Autofit()
            ' 56 is the Excel 97-2003 format, matching the .xls extension.
            oWb.saveas(FicheroDestino, 56)
            oWb.close()
        Finally
            Exc.DisplayAlerts = False
            Exc.quit()
        End Try

        ' This count includes the empty lines that were skipped.
        mensaje = "Proceso finalizado con éxito." & vbNewLine & "Líneas procesadas = " & lineas.Length
        Return mensaje
    End Function

End Class

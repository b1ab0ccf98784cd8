''' <summary>
''' Records one flagged value in a ';'-separated file: its path, zero-based row and column, error
''' category, offending text and whether the file is a table or a log. The constructor sets every
''' field, and the getters only read them back. Corregir reads the whole file, replaces either the
''' single cell at fila/columna or every cell in columna equal to valorError, rebuilds the rows and
''' writes the whole file back.
''' </summary>
Public Class ErrorCLM
    Public Enum TipoErrorCLM
        Explotacion = 0
        Sexo = 1
        Especie = 2
        Fechas = 3
    End Enum
    Public Enum TipoArchivoCLM
        Table = 0
        Log = 1
    End Enum

#Region "Propiles"
    Private archivo As String
    Private fila As Integer
    Private columna As Integer
    Private tipo As TipoErrorCLM
    Private valorError As String
    Private tipoArchivo As TipoArchivoCLM
#End Region
#Region "Ambassadors"
    'Constructores
    Public Sub New(ByVal _archivo As String, ByVal _fila As Integer, ByVal _columna As Integer, ByVal _tipo As TipoErrorCLM, ByVal _valorError As String, ByVal _tipoArchivo As TipoArchivoCLM)
        archivo = _archivo
        fila = _fila
        columna = _columna
        tipo = _tipo
        valorError = _valorError
        tipoArchivo = _tipoArchivo
    End Sub

    'getters
    Public Function getarchivo() As String
        Return archivo
    End Function
    Public Function getfila() As Integer
        Return fila
    End Function
    Public Function getcolumna() As Integer
        Return columna
    End Function
    Public Function gettipo() As TipoErrorCLM
        Return tipo
    End Function
    Public Function getvalorError() As String
        Return valorError
    End Function
    Public Function getTipoArchivo() As TipoArchivoCLM
        Return tipoArchivo
    End Function

#End Region
#Region "Functions"
    Public Function Corregir(ByVal valorCorrecto As String, ByVal todos As Boolean) As Boolean
        Dim RaizCSV As String()
        ' Each line becomes one array element, so fila indexes lines directly, counting from zero.
        RaizCSV = System.IO.File.ReadAllLines(archivo) 'Leemos TODO el archivo CSV

        If todos = False Then
            'Rectificamos el valor en el índice especifico
            Dim nFila As String() = RaizCSV(fila).Split(";"c)
            ' A fila or columna beyond the row or field count throws IndexOutOfRangeException
            ' before anything is written.
            nFila(columna) = valorCorrecto
            Dim rFila As String = ""
            ' The last split piece is dropped, so "a;b;" splits into 3 pieces ("a", "b", "") and
            ' rebuilds as "a;b;".
            For i As Integer = 0 To nFila.Length - 2
                rFila = rFila & nFila(i) & ";"
            Next
            RaizCSV(fila) = rFila
        Else
            For fila_i As Integer = 0 To RaizCSV.Length - 1
                ' Empty lines are left as they are and are not split or rebuilt.
                If RaizCSV(fila_i) = "" Then : Continue For : End If 'Es el fin del archivo
                Dim nFila As String() = RaizCSV(fila_i).Split(";"c)
                ' Only exact matches change, but every non-empty row is rebuilt either way.
                If nFila(columna) = valorError Then
                    nFila(columna) = valorCorrecto
                End If
                Dim rFila As String = ""
                For i As Integer = 0 To nFila.Length - 2
                    rFila = rFila & nFila(i) & ";"
                Next
                RaizCSV(fila_i) = rFila
            Next fila_i
        End If
        System.IO.File.WriteAllLines(archivo, RaizCSV) 'Escribimos TODO el archivo CSV

        ' Reaching this line always returns True; read or write failures surface as exceptions,
        ' not False.
        Return True
    End Function

#End Region

End Class

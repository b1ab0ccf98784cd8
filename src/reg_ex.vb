Imports System.IO
Imports System.Text.RegularExpressions

''' <summary>
''' Regular-expression helpers used to recognise the layout of a data file.
''' </summary>
Public Class reg_ex

    ' True when the pattern is found in the text.
    Public Function MatchRegex(ByVal texto As String, ByVal patron As String) As Boolean
        If texto Is Nothing Then Return False
        Return Regex.IsMatch(texto, patron)
    End Function

    ' First line of records of the file: the second line when the first one holds headers.
    Public Function PrimeraLineaTexto(ByVal ruta As String, ByVal conCabeceras As Boolean) As String
        Using sr As New StreamReader(ruta, System.Text.Encoding.Default)
            Dim linea As String = sr.ReadLine()
            If conCabeceras Then linea = sr.ReadLine()
            If linea Is Nothing Then Return ""
            Return linea
        End Using
    End Function

End Class

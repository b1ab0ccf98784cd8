''' <summary>
''' Holds a two-letter code and a number; getNombre returns the code uppercased and getNumerico the
''' number zero-padded to three digits, e.g. 4 becomes "004".
''' </summary>
Public Class objISO
    Private Cod2Letras As String
    Private CodNumerico As Integer
    Public Sub New(ByVal _cod2Letras As String, ByVal _codNumerico As Integer)
        Cod2Letras = _cod2Letras
        CodNumerico = _codNumerico
    End Sub
    Public Function getNombre() As String
        Return Cod2Letras.ToUpper()
    End Function
    Public Function getNumerico() As String
        Return CodNumerico.ToString("000")
    End Function
End Class

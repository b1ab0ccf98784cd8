' Stores the given form and returns a fixed Portuguese success message without reading origen.
Imports universal.conversiones

Public Class Portugal
    Private padre As universal.conversiones

    Public Sub New(ByRef oMain As Form)
        padre = oMain
    End Sub

    Public Function Convertir(ByVal origen As String) As String

        Return "O arquivo foi bem-sucedido"

    End Function
End Class

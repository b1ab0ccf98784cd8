' Stand-in for the Bin.Conversion helper library (not available here).
Namespace Bin

    Public Class Conversion

        ' The value in binary, zero-padded to exactly ancho digits (the lowest ones kept).
        Public Shared Function IntToBin(ByVal valor As Long, ByVal ancho As Integer) As String
            Dim s As String = Convert.ToString(valor, 2)
            If s.Length > ancho Then Return s.Substring(s.Length - ancho)
            Return s.PadLeft(ancho, "0"c)
        End Function

    End Class

End Namespace

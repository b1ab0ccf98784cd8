''' <summary>
''' The first Meldedor layout (44 fields). Meldedor II's layout is the same record with field 15
''' moved to 24 (procedencia) and the transport type added as field 44, so each line is rewritten
''' in that order and Meldedor II fills its PlanLgns2.xls template from it.
''' </summary>
Public Class Meldedor
    Dim padre As conversiones
    Sub New(ByVal _padre As conversiones)
        padre = _padre
    End Sub
    Public Function Convertir(ByVal origen As String) As String
        Dim fichero As String() = IO.File.ReadAllLines(origen)
        Dim traducido(fichero.Length - 1) As String
        For linea As Integer = 0 To fichero.Length - 1
            ' Every line needs the 44 fields of its layout.
            Dim partes As New List(Of String)(fichero(linea).Split(";"c))
            Dim procedencia As String = partes(15)
            partes.RemoveAt(15)
            partes.Insert(24, procedencia)
            partes.Insert(44, "")
            traducido(linea) = String.Join(";", partes)
        Next
        ' Written beside origen and deleted once Meldedor II has read it, as OrdenoGalnetiaSoloOrd
        ' does with its sorted copy.
        Dim temporal As String = origen & ".tmp"
        IO.File.WriteAllLines(temporal, traducido)
        Try
            Return New Meldedor2(padre).Convertir(temporal)
        Finally
            IO.File.Delete(temporal)
        End Try
    End Function
End Class

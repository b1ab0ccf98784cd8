Public Class PedirFila
    Private Sub cmdAceptar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdAceptar.Click
        ' OK tells the ShowDialog caller that the row was confirmed.
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub
    Public Sub New()

        ' Llamada necesaria para el diseñador.
        InitializeComponent()
        ' Agregue cualquier inicialización después de la llamada a InitializeComponent().

    End Sub
    Dim valorFila As Integer
    Public Function getValorFila() As Integer
        Return valorFila
    End Function
    Private Sub numFila_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles numFila.ValueChanged
        ' Minimum is 1, so the stored row number starts at 1.
        valorFila = Convert.ToInt32(numFila.Value)
    End Sub
End Class

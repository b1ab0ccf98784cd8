Public Class LetraCorderosIsagriRG
    ' The letter put before the crotal of every lamb born in the log file. IsagriMelnoZo asks
    ' again while it is empty.
    Private Sub cmdAceptar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdAceptar.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub
    Public Sub New()

        ' Llamada necesaria para el diseñador.
        InitializeComponent()

    End Sub
    Public Function getLetra() As String
        Return txtLetra.Text.Trim
    End Function
End Class

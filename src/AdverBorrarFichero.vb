''' <summary>
''' A modal warning dialog that asks the user to confirm a deletion. When the form loads, its
''' caption, message and button labels are filled from MultiLenguaje in the language set in
''' varios.idioma. The caller shows the form and reads DialogResult: Aceptar sets OK, Cancelar sets
''' Cancel, and both close the form.
''' </summary>
Public Class AdverBorrarFichero
    Inherits System.Windows.Forms.Form
    Private m As New MultiLenguaje(varios.idioma)
    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
    End Sub


    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
    End Sub

    Private Sub Adver_Load(sender As System.Object, e As EventArgs) Handles MyBase.Load
        Me.Text = m.GetString("Advertencia")
        ' The translated message holds literal backslash-n pairs, and each pair becomes CR LF so
        ' the label shows several lines.
        lblMensaje.Text = m.GetString("AvanInfoBorrado").Replace("\n", vbCrLf)
        cmdAceptar.Text = m.GetString("Aceptar")
        cmdCancelar.Text = m.GetString("Cancelar")

    End Sub

    Private Sub cmdAceptar_Click(sender As System.Object, e As EventArgs) Handles cmdAceptar.Click
        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub cmdCancelar_Click(sender As System.Object, e As EventArgs) Handles cmdCancelar.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub GradientPanelXP1_Click(sender As System.Object, e As EventArgs) Handles GradientPanelXP1.Click

    End Sub
End Class

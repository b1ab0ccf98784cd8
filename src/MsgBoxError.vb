''' <summary>
''' Modal message dialog that shows the text given to its constructor in lblMensaje and closes with
''' OK when cmdAceptar is clicked.
''' </summary>
Public Class MsgBoxError
    Private mensaje As String

    Public Sub New(ByVal _mensaje As String)
        ' The text is stored first and applied in the Load handler, once the designer controls
        ' exist.
        mensaje = _mensaje
        InitializeComponent()
    End Sub

    Private Sub cmdAceptar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdAceptar.Click
        DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub cmdCancelar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub MsgBoxError_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        lblMensaje.Text = mensaje
    End Sub

    Private Sub GradientPanelXP1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles GradientPanelXP1.Click

    End Sub
End Class

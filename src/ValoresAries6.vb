Public Class ValoresAries6
    ' Asks for the two values that the ARIES layout lacks: the date written as each line's
    ' identification date and the holding the file is named after.
    Public Sub New(ByVal fechaCreacion As Date, ByVal hoy As Date)

        ' Llamada necesaria para el diseñador.
        InitializeComponent()
        ' The date can't be later than today; it starts at the day the data file was made.
        dtpFecha.MaxDate = hoy.Date
        If fechaCreacion.Date < hoy.Date Then
            dtpFecha.Value = fechaCreacion.Date
        Else
            dtpFecha.Value = hoy.Date
        End If

    End Sub
    Public ReadOnly Property fecha() As String
        Get
            Return dtpFecha.Value.ToString("dd/MM/yyyy")
        End Get
    End Property
    Public ReadOnly Property Explotacion() As String
        Get
            Return txtExplotacion.Text.Trim
        End Get
    End Property
    Private Sub cmdAceptar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdAceptar.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub
    Private Sub cmdCancelar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancelar.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub
End Class

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Choosing a data file with "Detectar posibles conversiones" checked lists the converters that
    ''' fit it and opens the conversions window over this form.
    ''' </summary>
    Private Sub LDatos_ItemActivate(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LDatos.ItemActivate
        If permitir_conversiones.Checked Then
            DetectarConversiones()
            Dim c As New conversiones(Me)
            c.ClmConBusquedas = clmConBusquedas
            c.Show()
        End If
    End Sub

End Class

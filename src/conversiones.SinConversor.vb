' Dispatcher labels whose converter class is not in the project's sources (no class, method or
' file of theirs exists): the label answers that the converter is missing instead of running.
Partial Public Class conversiones
    Inherits System.Windows.Forms.Form

    Private Sub SinConversor()
        escribe_mensaje("El conversor """ & L_conversores.SelectedItems(0).Text & """ no está disponible.", Color.Red)
    End Sub

    Private Sub Obmevio()
        SinConversor()
    End Sub

    Private Sub OSCA()
        SinConversor()
    End Sub

    Private Sub IniciarCenturion()
        SinConversor()
    End Sub
End Class

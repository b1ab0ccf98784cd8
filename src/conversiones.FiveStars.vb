' Lets the user pick shops from a checkbox panel named "FlwFiveStar" and build a file from them.
' When the sender is "Create file", FiveStarClick gathers the text of each checked shop box,
' skipping "All". It hands that list to FiveStars.CrearArchivo and shows the result text in blue
' on success or red on failure. Whatever the sender, it then narrows the form and disposes the
' panel and the "fvCancelar" and "fvCMD" buttons. chkAllin_CheckedChanged keeps the "All" box in
' step with the others, and the shared cambioAuto flag stops its own checkbox changes from being
' handled again.
Partial Public Class conversiones
    Inherits System.Windows.Forms.Form

    Private Sub FiveStarClick(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim flwRaiz As FlowLayoutPanel
        If sender.text = "Create file" Then
            For Each ctl1 As System.Windows.Forms.Control In GradientPanelXP1.Controls
                If ctl1.Name = "FlwFiveStar" Then
                    flwRaiz = ctl1
                    Exit For
                End If
            Next

            Dim listado As New List(Of String)
            Dim _chk As CheckBox
            For Each ctl1 As System.Windows.Forms.Control In flwRaiz.Controls
                If TypeOf ctl1 Is CheckBox Then
                    _chk = ctl1
                    ' The "All" box only toggles the others, so its text is never sent as a shop
                    ' name.
                    If ctl1.Text = "All" Then Continue For
                    If _chk.Checked Then listado.Add(ctl1.Text)
                End If
            Next
            ' With no shop selected the method returns here, before the cleanup below, so the
            ' panel and buttons stay on screen for another try.
            If listado.Count = 0 Then
                escribe_mensaje("Please, select at least one shop.", Color.Red)
                Exit Sub
            End If

            Dim miFiveStars As New FiveStars(Me, origen)
            ' The same ToString text is shown in both cases; only the colour tells success (blue)
            ' from failure (red).
            If miFiveStars.CrearArchivo(listado) Then
                escribe_mensaje(miFiveStars.ToString, Color.Blue)
            Else
                escribe_mensaje(miFiveStars.ToString, Color.Red)
            End If

        End If
        ' The cleanup below runs for any other sender as well, so it also works as cancel.
        Me.Width = 236
        For Each ctl1 As System.Windows.Forms.Control In GradientPanelXP1.Controls
            If ctl1.Name = "FlwFiveStar" Then
                Dim flx As FlowLayoutPanel = ctl1
                For Each ctl2 As System.Windows.Forms.Control In flx.Controls
                    flx.Controls.Remove(ctl2)
                    ctl2.Dispose()
                Next
                GradientPanelXP1.Controls.Remove(ctl1)
                ctl1.Dispose()
            End If
        Next
        Dim btCancel As Lybra.Forms.Controls.HoverGradientButton = BuscarControl("fvCancelar")
        If Not btCancel Is Nothing Then GradientPanelXP1.Controls.Remove(btCancel) : btCancel.Dispose()
        btCancel = BuscarControl("fvCMD")
        If Not btCancel Is Nothing Then GradientPanelXP1.Controls.Remove(btCancel) : btCancel.Dispose()
    End Sub

    Public Enum TipoCLM
        Saneamiento = 0
        Recenso = 1
        Perdidas = 2
        RecensoSaneamiento = 3
        RecensoSaneamientoID = 4
        RecensoID = 5
    End Enum

    ''' <summary>
    ''' Searches only the direct children of GradientPanelXP1 and returns the first one whose name
    ''' matches exactly, or Nothing if none does.
    ''' </summary>
    Public Function BuscarControl(ByVal Nombre As String) As System.Windows.Forms.Control
        For Each ctl1 As System.Windows.Forms.Control In GradientPanelXP1.Controls
            If ctl1.Name = Nombre Then Return ctl1

        Next
        Return Nothing
    End Function

    Private Sub chkAllin_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        ' cambioAuto is True only while this method is setting a box itself, so changes it makes
        ' are not handled a second time.
        If cambioAuto Then Exit Sub
        Dim flw As FlowLayoutPanel = sender.Parent
        If sender.Text = "All" Then
            For Each ctl1 As System.Windows.Forms.Control In flw.Controls
                If TypeOf ctl1 Is CheckBox Then
                    Dim chk1 As CheckBox = CType(ctl1, CheckBox)
                    chk1.Checked = sender.checked
                End If
            Next
        Else

            ' Checking a single shop never changes "All"; only unchecking one does, since "All"
            ' can no longer hold.
            If sender.checked = True Then Exit Sub
            ' With this flag set, the handler exits at once if it runs for the "All" box, so
            ' unchecking "All" here does not clear every other box.
            cambioAuto = True
            For Each ctl1 As System.Windows.Forms.Control In flw.Controls
                If TypeOf ctl1 Is CheckBox Then
                    Dim chk1 As CheckBox = CType(ctl1, CheckBox)
                    For Each ctl2 As System.Windows.Forms.Control In flw.Controls
                        If TypeOf ctl2 Is CheckBox And ctl2.Text = "All" Then
                            Dim chkall As CheckBox = CType(ctl2, CheckBox)
                            chkall.Checked = False
                        End If
                    Next
                End If
            Next
            cambioAuto = False
        End If
    End Sub


End Class

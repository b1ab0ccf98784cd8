<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class LetraCorderosIsagriRG
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.GradientPanelXP1 = New Lybra.Forms.Controls.GradientPanelXP
        Me.Label1 = New System.Windows.Forms.Label
        Me.lblLetra = New System.Windows.Forms.Label
        Me.txtLetra = New System.Windows.Forms.TextBox
        Me.cmdAceptar = New Lybra.Forms.Controls.HoverGradientButton
        Me.GradientPanelXP1.SuspendLayout()
        Me.SuspendLayout()
        '
        'GradientPanelXP1
        '
        Me.GradientPanelXP1.BackColor1 = System.Drawing.Color.FromArgb(CType(CType(221, Byte), Integer), CType(CType(236, Byte), Integer), CType(CType(254, Byte), Integer))
        Me.GradientPanelXP1.BackColor2 = System.Drawing.Color.FromArgb(CType(CType(129, Byte), Integer), CType(CType(169, Byte), Integer), CType(CType(226, Byte), Integer))
        Me.GradientPanelXP1.Controls.Add(Me.Label1)
        Me.GradientPanelXP1.Controls.Add(Me.lblLetra)
        Me.GradientPanelXP1.Controls.Add(Me.txtLetra)
        Me.GradientPanelXP1.Controls.Add(Me.cmdAceptar)
        Me.GradientPanelXP1.Gradient = System.Drawing.Drawing2D.LinearGradientMode.Vertical
        Me.GradientPanelXP1.Location = New System.Drawing.Point(0, -1)
        Me.GradientPanelXP1.Name = "GradientPanelXP1"
        Me.GradientPanelXP1.Size = New System.Drawing.Size(300, 115)
        Me.GradientPanelXP1.TabIndex = 0
        '
        'Label1
        '
        Me.Label1.BackColor = System.Drawing.Color.Transparent
        Me.Label1.ForeColor = System.Drawing.Color.Blue
        Me.Label1.Location = New System.Drawing.Point(10, 10)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(280, 26)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Indique la letra que precede al crotal de los corderos nacidos."
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'lblLetra
        '
        Me.lblLetra.AutoSize = True
        Me.lblLetra.BackColor = System.Drawing.Color.Transparent
        Me.lblLetra.ForeColor = System.Drawing.Color.Blue
        Me.lblLetra.Location = New System.Drawing.Point(30, 46)
        Me.lblLetra.Name = "lblLetra"
        Me.lblLetra.TabIndex = 1
        Me.lblLetra.Text = "Letra"
        '
        'txtLetra
        '
        Me.txtLetra.MaxLength = 1
        Me.txtLetra.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.txtLetra.Location = New System.Drawing.Point(130, 42)
        Me.txtLetra.Name = "txtLetra"
        Me.txtLetra.Size = New System.Drawing.Size(100, 20)
        Me.txtLetra.TabIndex = 2
        '
        'cmdAceptar
        '
        Me.cmdAceptar.BackColor2 = System.Drawing.Color.FromArgb(CType(CType(129, Byte), Integer), CType(CType(169, Byte), Integer), CType(CType(226, Byte), Integer))
        Me.cmdAceptar.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.cmdAceptar.ForeColor = System.Drawing.Color.Blue
        Me.cmdAceptar.Location = New System.Drawing.Point(98, 78)
        Me.cmdAceptar.Name = "cmdAceptar"
        Me.cmdAceptar.Size = New System.Drawing.Size(104, 30)
        Me.cmdAceptar.TabIndex = 3
        Me.cmdAceptar.Text = "Aceptar"
        '
        'LetraCorderosIsagriRG
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(296, 123)
        Me.ControlBox = False
        Me.Controls.Add(Me.GradientPanelXP1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Name = "LetraCorderosIsagriRG"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "ATENCIÓN"
        Me.GradientPanelXP1.ResumeLayout(False)
        Me.GradientPanelXP1.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents GradientPanelXP1 As Lybra.Forms.Controls.GradientPanelXP
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents lblLetra As System.Windows.Forms.Label
    Friend WithEvents txtLetra As System.Windows.Forms.TextBox
    Friend WithEvents cmdAceptar As Lybra.Forms.Controls.HoverGradientButton
End Class

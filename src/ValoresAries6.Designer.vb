<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ValoresAries6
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
        Me.lblFecha = New System.Windows.Forms.Label
        Me.dtpFecha = New System.Windows.Forms.DateTimePicker
        Me.lblExplotacion = New System.Windows.Forms.Label
        Me.txtExplotacion = New System.Windows.Forms.TextBox
        Me.cmdAceptar = New Lybra.Forms.Controls.HoverGradientButton
        Me.cmdCancelar = New Lybra.Forms.Controls.HoverGradientButton
        Me.GradientPanelXP1.SuspendLayout()
        Me.SuspendLayout()
        '
        'GradientPanelXP1
        '
        Me.GradientPanelXP1.BackColor1 = System.Drawing.Color.FromArgb(CType(CType(221, Byte), Integer), CType(CType(236, Byte), Integer), CType(CType(254, Byte), Integer))
        Me.GradientPanelXP1.BackColor2 = System.Drawing.Color.FromArgb(CType(CType(129, Byte), Integer), CType(CType(169, Byte), Integer), CType(CType(226, Byte), Integer))
        Me.GradientPanelXP1.Controls.Add(Me.Label1)
        Me.GradientPanelXP1.Controls.Add(Me.lblFecha)
        Me.GradientPanelXP1.Controls.Add(Me.dtpFecha)
        Me.GradientPanelXP1.Controls.Add(Me.lblExplotacion)
        Me.GradientPanelXP1.Controls.Add(Me.txtExplotacion)
        Me.GradientPanelXP1.Controls.Add(Me.cmdAceptar)
        Me.GradientPanelXP1.Controls.Add(Me.cmdCancelar)
        Me.GradientPanelXP1.Gradient = System.Drawing.Drawing2D.LinearGradientMode.Vertical
        Me.GradientPanelXP1.Location = New System.Drawing.Point(0, -1)
        Me.GradientPanelXP1.Name = "GradientPanelXP1"
        Me.GradientPanelXP1.Size = New System.Drawing.Size(300, 160)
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
        Me.Label1.Text = "Indique la fecha de los partos y la explotación."
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'lblFecha
        '
        Me.lblFecha.AutoSize = True
        Me.lblFecha.BackColor = System.Drawing.Color.Transparent
        Me.lblFecha.ForeColor = System.Drawing.Color.Blue
        Me.lblFecha.Location = New System.Drawing.Point(30, 46)
        Me.lblFecha.Name = "lblFecha"
        Me.lblFecha.TabIndex = 1
        Me.lblFecha.Text = "Fecha"
        '
        'dtpFecha
        '
        Me.dtpFecha.Format = System.Windows.Forms.DateTimePickerFormat.Short
        Me.dtpFecha.Location = New System.Drawing.Point(130, 42)
        Me.dtpFecha.Name = "dtpFecha"
        Me.dtpFecha.Size = New System.Drawing.Size(100, 20)
        Me.dtpFecha.TabIndex = 2
        '
        'lblExplotacion
        '
        Me.lblExplotacion.AutoSize = True
        Me.lblExplotacion.BackColor = System.Drawing.Color.Transparent
        Me.lblExplotacion.ForeColor = System.Drawing.Color.Blue
        Me.lblExplotacion.Location = New System.Drawing.Point(30, 78)
        Me.lblExplotacion.Name = "lblExplotacion"
        Me.lblExplotacion.TabIndex = 3
        Me.lblExplotacion.Text = "Explotación"
        '
        'txtExplotacion
        '
        Me.txtExplotacion.Location = New System.Drawing.Point(130, 74)
        Me.txtExplotacion.MaxLength = 12
        Me.txtExplotacion.Name = "txtExplotacion"
        Me.txtExplotacion.Size = New System.Drawing.Size(100, 20)
        Me.txtExplotacion.TabIndex = 4
        Me.txtExplotacion.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'cmdAceptar
        '
        Me.cmdAceptar.BackColor2 = System.Drawing.Color.FromArgb(CType(CType(129, Byte), Integer), CType(CType(169, Byte), Integer), CType(CType(226, Byte), Integer))
        Me.cmdAceptar.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.cmdAceptar.ForeColor = System.Drawing.Color.Blue
        Me.cmdAceptar.Location = New System.Drawing.Point(40, 110)
        Me.cmdAceptar.Name = "cmdAceptar"
        Me.cmdAceptar.Size = New System.Drawing.Size(104, 30)
        Me.cmdAceptar.TabIndex = 5
        Me.cmdAceptar.Text = "Aceptar"
        '
        'cmdCancelar
        '
        Me.cmdCancelar.BackColor2 = System.Drawing.Color.FromArgb(CType(CType(129, Byte), Integer), CType(CType(169, Byte), Integer), CType(CType(226, Byte), Integer))
        Me.cmdCancelar.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.cmdCancelar.ForeColor = System.Drawing.Color.Blue
        Me.cmdCancelar.Location = New System.Drawing.Point(156, 110)
        Me.cmdCancelar.Name = "cmdCancelar"
        Me.cmdCancelar.Size = New System.Drawing.Size(104, 30)
        Me.cmdCancelar.TabIndex = 6
        Me.cmdCancelar.Text = "Cancelar"
        '
        'ValoresAries6
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(296, 155)
        Me.ControlBox = False
        Me.Controls.Add(Me.GradientPanelXP1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Name = "ValoresAries6"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "ARIES"
        Me.GradientPanelXP1.ResumeLayout(False)
        Me.GradientPanelXP1.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents GradientPanelXP1 As Lybra.Forms.Controls.GradientPanelXP
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents lblFecha As System.Windows.Forms.Label
    Friend WithEvents dtpFecha As System.Windows.Forms.DateTimePicker
    Friend WithEvents lblExplotacion As System.Windows.Forms.Label
    Friend WithEvents txtExplotacion As System.Windows.Forms.TextBox
    Friend WithEvents cmdAceptar As Lybra.Forms.Controls.HoverGradientButton
    Friend WithEvents cmdCancelar As Lybra.Forms.Controls.HoverGradientButton
End Class

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ValoresContAragon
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
        Me.lblExplotacion = New System.Windows.Forms.Label
        Me.txtExplotacion = New System.Windows.Forms.TextBox
        Me.lblSexo = New System.Windows.Forms.Label
        Me.cmbSexo = New System.Windows.Forms.ComboBox
        Me.lblNac = New System.Windows.Forms.Label
        Me.dtpNac = New System.Windows.Forms.DateTimePicker
        Me.lblEspecie = New System.Windows.Forms.Label
        Me.cmbEspecie = New System.Windows.Forms.ComboBox
        Me.lblRaza = New System.Windows.Forms.Label
        Me.cmbRaza = New System.Windows.Forms.ComboBox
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
        Me.GradientPanelXP1.Controls.Add(Me.lblExplotacion)
        Me.GradientPanelXP1.Controls.Add(Me.txtExplotacion)
        Me.GradientPanelXP1.Controls.Add(Me.lblSexo)
        Me.GradientPanelXP1.Controls.Add(Me.cmbSexo)
        Me.GradientPanelXP1.Controls.Add(Me.lblNac)
        Me.GradientPanelXP1.Controls.Add(Me.dtpNac)
        Me.GradientPanelXP1.Controls.Add(Me.lblEspecie)
        Me.GradientPanelXP1.Controls.Add(Me.cmbEspecie)
        Me.GradientPanelXP1.Controls.Add(Me.lblRaza)
        Me.GradientPanelXP1.Controls.Add(Me.cmbRaza)
        Me.GradientPanelXP1.Controls.Add(Me.cmdAceptar)
        Me.GradientPanelXP1.Controls.Add(Me.cmdCancelar)
        Me.GradientPanelXP1.Gradient = System.Drawing.Drawing2D.LinearGradientMode.Vertical
        Me.GradientPanelXP1.Location = New System.Drawing.Point(0, -1)
        Me.GradientPanelXP1.Name = "GradientPanelXP1"
        Me.GradientPanelXP1.Size = New System.Drawing.Size(300, 245)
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
        Me.Label1.Text = "Indique los datos comunes a todos los animales leídos."
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'lblExplotacion
        '
        Me.lblExplotacion.AutoSize = True
        Me.lblExplotacion.BackColor = System.Drawing.Color.Transparent
        Me.lblExplotacion.ForeColor = System.Drawing.Color.Blue
        Me.lblExplotacion.Location = New System.Drawing.Point(30, 46)
        Me.lblExplotacion.Name = "lblExplotacion"
        Me.lblExplotacion.TabIndex = 1
        Me.lblExplotacion.Text = "Explotación"
        '
        'txtExplotacion
        '
        Me.txtExplotacion.MaxLength = 12
        Me.txtExplotacion.Location = New System.Drawing.Point(130, 42)
        Me.txtExplotacion.Name = "txtExplotacion"
        Me.txtExplotacion.Size = New System.Drawing.Size(100, 20)
        Me.txtExplotacion.TabIndex = 2
        '
        'lblSexo
        '
        Me.lblSexo.AutoSize = True
        Me.lblSexo.BackColor = System.Drawing.Color.Transparent
        Me.lblSexo.ForeColor = System.Drawing.Color.Blue
        Me.lblSexo.Location = New System.Drawing.Point(30, 78)
        Me.lblSexo.Name = "lblSexo"
        Me.lblSexo.TabIndex = 3
        Me.lblSexo.Text = "Sexo"
        '
        'cmbSexo
        '
        Me.cmbSexo.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbSexo.Location = New System.Drawing.Point(130, 74)
        Me.cmbSexo.Name = "cmbSexo"
        Me.cmbSexo.Size = New System.Drawing.Size(100, 20)
        Me.cmbSexo.TabIndex = 4
        '
        'lblNac
        '
        Me.lblNac.AutoSize = True
        Me.lblNac.BackColor = System.Drawing.Color.Transparent
        Me.lblNac.ForeColor = System.Drawing.Color.Blue
        Me.lblNac.Location = New System.Drawing.Point(30, 110)
        Me.lblNac.Name = "lblNac"
        Me.lblNac.TabIndex = 5
        Me.lblNac.Text = "Fecha de nacimiento"
        '
        'dtpNac
        '
        Me.dtpNac.Format = System.Windows.Forms.DateTimePickerFormat.Short
        Me.dtpNac.Location = New System.Drawing.Point(130, 106)
        Me.dtpNac.Name = "dtpNac"
        Me.dtpNac.Size = New System.Drawing.Size(100, 20)
        Me.dtpNac.TabIndex = 6
        '
        'lblEspecie
        '
        Me.lblEspecie.AutoSize = True
        Me.lblEspecie.BackColor = System.Drawing.Color.Transparent
        Me.lblEspecie.ForeColor = System.Drawing.Color.Blue
        Me.lblEspecie.Location = New System.Drawing.Point(30, 142)
        Me.lblEspecie.Name = "lblEspecie"
        Me.lblEspecie.TabIndex = 7
        Me.lblEspecie.Text = "Especie"
        '
        'cmbEspecie
        '
        Me.cmbEspecie.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbEspecie.Location = New System.Drawing.Point(130, 138)
        Me.cmbEspecie.Name = "cmbEspecie"
        Me.cmbEspecie.Size = New System.Drawing.Size(100, 20)
        Me.cmbEspecie.TabIndex = 8
        '
        'lblRaza
        '
        Me.lblRaza.AutoSize = True
        Me.lblRaza.BackColor = System.Drawing.Color.Transparent
        Me.lblRaza.ForeColor = System.Drawing.Color.Blue
        Me.lblRaza.Location = New System.Drawing.Point(30, 174)
        Me.lblRaza.Name = "lblRaza"
        Me.lblRaza.TabIndex = 9
        Me.lblRaza.Text = "Raza"
        '
        'cmbRaza
        '
        Me.cmbRaza.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbRaza.Location = New System.Drawing.Point(130, 170)
        Me.cmbRaza.Name = "cmbRaza"
        Me.cmbRaza.Size = New System.Drawing.Size(100, 20)
        Me.cmbRaza.TabIndex = 10
        '
        'cmdAceptar
        '
        Me.cmdAceptar.BackColor2 = System.Drawing.Color.FromArgb(CType(CType(129, Byte), Integer), CType(CType(169, Byte), Integer), CType(CType(226, Byte), Integer))
        Me.cmdAceptar.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.cmdAceptar.ForeColor = System.Drawing.Color.Blue
        Me.cmdAceptar.Location = New System.Drawing.Point(40, 206)
        Me.cmdAceptar.Name = "cmdAceptar"
        Me.cmdAceptar.Size = New System.Drawing.Size(104, 30)
        Me.cmdAceptar.TabIndex = 11
        Me.cmdAceptar.Text = "Aceptar"
        '
        'cmdCancelar
        '
        Me.cmdCancelar.BackColor2 = System.Drawing.Color.FromArgb(CType(CType(129, Byte), Integer), CType(CType(169, Byte), Integer), CType(CType(226, Byte), Integer))
        Me.cmdCancelar.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.cmdCancelar.ForeColor = System.Drawing.Color.Blue
        Me.cmdCancelar.Location = New System.Drawing.Point(156, 206)
        Me.cmdCancelar.Name = "cmdCancelar"
        Me.cmdCancelar.Size = New System.Drawing.Size(104, 30)
        Me.cmdCancelar.TabIndex = 12
        Me.cmdCancelar.Text = "Cancelar"
        '
        'ValoresContAragon
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(296, 251)
        Me.ControlBox = False
        Me.Controls.Add(Me.GradientPanelXP1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Name = "ValoresContAragon"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "ARAGÓN"
        Me.GradientPanelXP1.ResumeLayout(False)
        Me.GradientPanelXP1.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents GradientPanelXP1 As Lybra.Forms.Controls.GradientPanelXP
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents lblExplotacion As System.Windows.Forms.Label
    Friend WithEvents txtExplotacion As System.Windows.Forms.TextBox
    Friend WithEvents lblSexo As System.Windows.Forms.Label
    Friend WithEvents cmbSexo As System.Windows.Forms.ComboBox
    Friend WithEvents lblNac As System.Windows.Forms.Label
    Friend WithEvents dtpNac As System.Windows.Forms.DateTimePicker
    Friend WithEvents lblEspecie As System.Windows.Forms.Label
    Friend WithEvents cmbEspecie As System.Windows.Forms.ComboBox
    Friend WithEvents lblRaza As System.Windows.Forms.Label
    Friend WithEvents cmbRaza As System.Windows.Forms.ComboBox
    Friend WithEvents cmdAceptar As Lybra.Forms.Controls.HoverGradientButton
    Friend WithEvents cmdCancelar As Lybra.Forms.Controls.HoverGradientButton
End Class

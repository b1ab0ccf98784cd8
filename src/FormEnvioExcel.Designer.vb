<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormEnvioExcel
    Inherits System.Windows.Forms.Form

    'Form reemplaza a Dispose para limpiar la lista de componentes.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Requerido por el Diseñador de Windows Forms
    Private components As System.ComponentModel.IContainer

    'NOTA: el Diseñador de Windows Forms necesita el siguiente procedimiento
    'Se puede modificar usando el Diseñador de Windows Forms.  
    'No lo modifique con el editor de código.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.GradientPanelXP1 = New Lybra.Forms.Controls.GradientPanelXP
        Me.CajaOpciones = New System.Windows.Forms.GroupBox
        Me.radioMantener = New System.Windows.Forms.RadioButton
        Me.radioNo = New System.Windows.Forms.RadioButton
        Me.Label2 = New System.Windows.Forms.Label
        Me.txtPrevisualizacion = New System.Windows.Forms.TextBox
        Me.ChkA = New System.Windows.Forms.CheckBox
        Me.cmdAceptar = New Lybra.Forms.Controls.HoverGradientButton
        Me.cmdCancelar = New Lybra.Forms.Controls.HoverGradientButton
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.optAuto = New System.Windows.Forms.RadioButton
        Me.numFilaInicio = New System.Windows.Forms.NumericUpDown
        Me.OptCabeSi = New System.Windows.Forms.RadioButton
        Me.OptCabeNo = New System.Windows.Forms.RadioButton
        Me.optCompleto = New System.Windows.Forms.RadioButton
        Me.Label1 = New System.Windows.Forms.Label
        Me.lblMensaje = New System.Windows.Forms.Label
        Me.optColumnas = New System.Windows.Forms.RadioButton
        Me.GradientPanelXP1.SuspendLayout()
        Me.CajaOpciones.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        CType(Me.numFilaInicio, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'GradientPanelXP1
        '
        Me.GradientPanelXP1.BackColor1 = System.Drawing.Color.FromArgb(CType(CType(221, Byte), Integer), CType(CType(236, Byte), Integer), CType(CType(254, Byte), Integer))
        Me.GradientPanelXP1.BackColor2 = System.Drawing.Color.FromArgb(CType(CType(129, Byte), Integer), CType(CType(169, Byte), Integer), CType(CType(226, Byte), Integer))
        Me.GradientPanelXP1.Controls.Add(Me.CajaOpciones)
        Me.GradientPanelXP1.Controls.Add(Me.Label2)
        Me.GradientPanelXP1.Controls.Add(Me.txtPrevisualizacion)
        Me.GradientPanelXP1.Controls.Add(Me.ChkA)
        Me.GradientPanelXP1.Controls.Add(Me.cmdAceptar)
        Me.GradientPanelXP1.Controls.Add(Me.cmdCancelar)
        Me.GradientPanelXP1.Controls.Add(Me.GroupBox1)
        Me.GradientPanelXP1.Controls.Add(Me.optCompleto)
        Me.GradientPanelXP1.Controls.Add(Me.Label1)
        Me.GradientPanelXP1.Controls.Add(Me.lblMensaje)
        Me.GradientPanelXP1.Controls.Add(Me.optColumnas)
        Me.GradientPanelXP1.Gradient = System.Drawing.Drawing2D.LinearGradientMode.Vertical
        Me.GradientPanelXP1.Location = New System.Drawing.Point(-2, -1)
        Me.GradientPanelXP1.Name = "GradientPanelXP1"
        Me.GradientPanelXP1.Size = New System.Drawing.Size(446, 325)
        Me.GradientPanelXP1.TabIndex = 1
        '
        'CajaOpciones
        '
        Me.CajaOpciones.BackColor = System.Drawing.Color.Transparent
        Me.CajaOpciones.Controls.Add(Me.radioMantener)
        Me.CajaOpciones.Controls.Add(Me.radioNo)
        Me.CajaOpciones.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CajaOpciones.ForeColor = System.Drawing.Color.Blue
        Me.CajaOpciones.Location = New System.Drawing.Point(271, 27)
        Me.CajaOpciones.Name = "CajaOpciones"
        Me.CajaOpciones.Size = New System.Drawing.Size(159, 56)
        Me.CajaOpciones.TabIndex = 17
        Me.CajaOpciones.TabStop = False
        Me.CajaOpciones.Text = "Opciones"
        '
        'radioMantener
        '
        Me.radioMantener.AutoSize = True
        Me.radioMantener.Checked = True
        Me.radioMantener.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.radioMantener.Location = New System.Drawing.Point(12, 17)
        Me.radioMantener.Name = "radioMantener"
        Me.radioMantener.Size = New System.Drawing.Size(144, 17)
        Me.radioMantener.TabIndex = 15
        Me.radioMantener.TabStop = True
        Me.radioMantener.Text = "Mantener formato original"
        Me.radioMantener.UseVisualStyleBackColor = True
        '
        'radioNo
        '
        Me.radioNo.AutoSize = True
        Me.radioNo.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.radioNo.Location = New System.Drawing.Point(12, 35)
        Me.radioNo.Name = "radioNo"
        Me.radioNo.Size = New System.Drawing.Size(83, 17)
        Me.radioNo.TabIndex = 16
        Me.radioNo.TabStop = True
        Me.radioNo.Text = "Crear nuevo"
        Me.radioNo.UseVisualStyleBackColor = True
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.BackColor = System.Drawing.Color.Transparent
        Me.Label2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.ForeColor = System.Drawing.Color.Blue
        Me.Label2.Location = New System.Drawing.Point(14, 110)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(204, 13)
        Me.Label2.TabIndex = 14
        Me.Label2.Text = "Estructura del archivo que se va a enviar."
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtPrevisualizacion
        '
        Me.txtPrevisualizacion.Location = New System.Drawing.Point(13, 126)
        Me.txtPrevisualizacion.Name = "txtPrevisualizacion"
        Me.txtPrevisualizacion.Size = New System.Drawing.Size(418, 20)
        Me.txtPrevisualizacion.TabIndex = 13
        '
        'ChkA
        '
        Me.ChkA.BackColor = System.Drawing.Color.Transparent
        Me.ChkA.Location = New System.Drawing.Point(26, 88)
        Me.ChkA.Name = "ChkA"
        Me.ChkA.Size = New System.Drawing.Size(45, 19)
        Me.ChkA.TabIndex = 0
        Me.ChkA.Text = "A"
        Me.ChkA.UseVisualStyleBackColor = False
        '
        'cmdAceptar
        '
        Me.cmdAceptar.BackColor2 = System.Drawing.Color.FromArgb(CType(CType(129, Byte), Integer), CType(CType(169, Byte), Integer), CType(CType(226, Byte), Integer))
        Me.cmdAceptar.BorderHover = True
        Me.cmdAceptar.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.cmdAceptar.ForeColor = System.Drawing.Color.Blue
        Me.cmdAceptar.Location = New System.Drawing.Point(89, 268)
        Me.cmdAceptar.Name = "cmdAceptar"
        Me.cmdAceptar.Size = New System.Drawing.Size(85, 28)
        Me.cmdAceptar.TabIndex = 2
        Me.cmdAceptar.Text = "Aceptar"
        '
        'cmdCancelar
        '
        Me.cmdCancelar.BackColor2 = System.Drawing.Color.FromArgb(CType(CType(129, Byte), Integer), CType(CType(169, Byte), Integer), CType(CType(226, Byte), Integer))
        Me.cmdCancelar.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.cmdCancelar.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.cmdCancelar.ForeColor = System.Drawing.Color.Blue
        Me.cmdCancelar.Location = New System.Drawing.Point(249, 268)
        Me.cmdCancelar.Name = "cmdCancelar"
        Me.cmdCancelar.Size = New System.Drawing.Size(85, 28)
        Me.cmdCancelar.TabIndex = 3
        Me.cmdCancelar.Text = "Cancelar"
        '
        'GroupBox1
        '
        Me.GroupBox1.BackColor = System.Drawing.Color.Transparent
        Me.GroupBox1.Controls.Add(Me.optAuto)
        Me.GroupBox1.Controls.Add(Me.numFilaInicio)
        Me.GroupBox1.Controls.Add(Me.OptCabeSi)
        Me.GroupBox1.Controls.Add(Me.OptCabeNo)
        Me.GroupBox1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GroupBox1.Location = New System.Drawing.Point(53, 148)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(320, 86)
        Me.GroupBox1.TabIndex = 12
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Contiene cabeceras"
        '
        'optAuto
        '
        Me.optAuto.AutoSize = True
        Me.optAuto.Checked = True
        Me.optAuto.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.optAuto.ForeColor = System.Drawing.Color.Blue
        Me.optAuto.Location = New System.Drawing.Point(9, 20)
        Me.optAuto.Name = "optAuto"
        Me.optAuto.Size = New System.Drawing.Size(150, 17)
        Me.optAuto.TabIndex = 3
        Me.optAuto.TabStop = True
        Me.optAuto.Text = "Detectar automáticamente"
        Me.optAuto.UseVisualStyleBackColor = True
        '
        'numFilaInicio
        '
        Me.numFilaInicio.Enabled = False
        Me.numFilaInicio.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.numFilaInicio.Location = New System.Drawing.Point(218, 62)
        Me.numFilaInicio.Name = "numFilaInicio"
        Me.numFilaInicio.Size = New System.Drawing.Size(43, 20)
        Me.numFilaInicio.TabIndex = 2
        Me.numFilaInicio.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.numFilaInicio.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'OptCabeSi
        '
        Me.OptCabeSi.AutoSize = True
        Me.OptCabeSi.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.OptCabeSi.ForeColor = System.Drawing.Color.Blue
        Me.OptCabeSi.Location = New System.Drawing.Point(9, 65)
        Me.OptCabeSi.Name = "OptCabeSi"
        Me.OptCabeSi.Size = New System.Drawing.Size(211, 17)
        Me.OptCabeSi.TabIndex = 1
        Me.OptCabeSi.Text = "Si. Indica la primera fila con información"
        Me.OptCabeSi.UseVisualStyleBackColor = True
        '
        'OptCabeNo
        '
        Me.OptCabeNo.AutoSize = True
        Me.OptCabeNo.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.OptCabeNo.ForeColor = System.Drawing.Color.Blue
        Me.OptCabeNo.Location = New System.Drawing.Point(9, 42)
        Me.OptCabeNo.Name = "OptCabeNo"
        Me.OptCabeNo.Size = New System.Drawing.Size(39, 17)
        Me.OptCabeNo.TabIndex = 0
        Me.OptCabeNo.Text = "No"
        Me.OptCabeNo.UseVisualStyleBackColor = True
        '
        'optCompleto
        '
        Me.optCompleto.AutoSize = True
        Me.optCompleto.BackColor = System.Drawing.Color.Transparent
        Me.optCompleto.Checked = True
        Me.optCompleto.ForeColor = System.Drawing.Color.Blue
        Me.optCompleto.Location = New System.Drawing.Point(13, 33)
        Me.optCompleto.Name = "optCompleto"
        Me.optCompleto.Size = New System.Drawing.Size(109, 17)
        Me.optCompleto.TabIndex = 10
        Me.optCompleto.TabStop = True
        Me.optCompleto.Text = "Fichero completo."
        Me.optCompleto.UseVisualStyleBackColor = False
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.BackColor = System.Drawing.Color.Transparent
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.ForeColor = System.Drawing.Color.Blue
        Me.Label1.Location = New System.Drawing.Point(96, 5)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(228, 17)
        Me.Label1.TabIndex = 8
        Me.Label1.Text = "ENVIAR DATOS AL LECTOR..."
        '
        'lblMensaje
        '
        Me.lblMensaje.BackColor = System.Drawing.Color.Transparent
        Me.lblMensaje.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblMensaje.ForeColor = System.Drawing.Color.Black
        Me.lblMensaje.Location = New System.Drawing.Point(62, 238)
        Me.lblMensaje.Name = "lblMensaje"
        Me.lblMensaje.Size = New System.Drawing.Size(302, 26)
        Me.lblMensaje.TabIndex = 4
        Me.lblMensaje.Text = "Se va a borrar toda la información del lector. ¿Desea continuar?"
        Me.lblMensaje.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'optColumnas
        '
        Me.optColumnas.BackColor = System.Drawing.Color.Transparent
        Me.optColumnas.ForeColor = System.Drawing.Color.Blue
        Me.optColumnas.Location = New System.Drawing.Point(13, 56)
        Me.optColumnas.Name = "optColumnas"
        Me.optColumnas.Size = New System.Drawing.Size(260, 19)
        Me.optColumnas.TabIndex = 11
        Me.optColumnas.Text = "Marque las columnas que desea enviar al lector."
        Me.optColumnas.UseVisualStyleBackColor = False
        '
        'FormEnvioExcel
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(441, 298)
        Me.ControlBox = False
        Me.Controls.Add(Me.GradientPanelXP1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Name = "FormEnvioExcel"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "UniTransfer"
        Me.GradientPanelXP1.ResumeLayout(False)
        Me.GradientPanelXP1.PerformLayout()
        Me.CajaOpciones.ResumeLayout(False)
        Me.CajaOpciones.PerformLayout()
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        CType(Me.numFilaInicio, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents GradientPanelXP1 As Lybra.Forms.Controls.GradientPanelXP
    Friend WithEvents lblMensaje As System.Windows.Forms.Label
    Friend WithEvents cmdCancelar As Lybra.Forms.Controls.HoverGradientButton
    Friend WithEvents cmdAceptar As Lybra.Forms.Controls.HoverGradientButton
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents optColumnas As System.Windows.Forms.RadioButton
    Friend WithEvents optCompleto As System.Windows.Forms.RadioButton
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents numFilaInicio As System.Windows.Forms.NumericUpDown
    Friend WithEvents OptCabeSi As System.Windows.Forms.RadioButton
    Friend WithEvents OptCabeNo As System.Windows.Forms.RadioButton
    Friend WithEvents optAuto As System.Windows.Forms.RadioButton
    Friend WithEvents ChkA As System.Windows.Forms.CheckBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents txtPrevisualizacion As System.Windows.Forms.TextBox
    Friend WithEvents CajaOpciones As System.Windows.Forms.GroupBox
    Friend WithEvents radioMantener As System.Windows.Forms.RadioButton
    Friend WithEvents radioNo As System.Windows.Forms.RadioButton
End Class

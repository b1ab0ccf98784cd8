Partial Class Avanzadas
    Inherits System.Windows.Forms.Form

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Avanzadas))
        Me.panelTablaPrincipal = New Lybra.Forms.Controls.GradientPanelXP()
        Me.optColumnas = New System.Windows.Forms.RadioButton()
        Me.CajaOpciones = New System.Windows.Forms.GroupBox()
        Me.lblOpciones = New System.Windows.Forms.Label()
        Me.RadioMantener = New System.Windows.Forms.RadioButton()
        Me.radioNuevo = New System.Windows.Forms.RadioButton()
        Me.optCompleto = New System.Windows.Forms.RadioButton()
        Me.cmdNoPrincipal = New Lybra.Forms.Controls.HoverGradientButton()
        Me.panelXLS = New System.Windows.Forms.Panel()
        Me.ChkA = New System.Windows.Forms.CheckBox()
        Me.lblOrigenP = New System.Windows.Forms.Label()
        Me.cmdExPrincipal = New Lybra.Forms.Controls.HoverGradientButton()
        Me.PanelTXT = New System.Windows.Forms.Panel()
        Me.lblIndicar = New System.Windows.Forms.Label()
        Me.txtCampos = New System.Windows.Forms.TextBox()
        Me.txtRutaPrincipal = New System.Windows.Forms.TextBox()
        Me.lblMuestra = New System.Windows.Forms.Label()
        Me.txtPrevisualizacion = New System.Windows.Forms.TextBox()
        Me.lblTPrincipal = New System.Windows.Forms.Label()
        Me.lblMensaje = New System.Windows.Forms.Label()
        Me.cmdCancelar = New Lybra.Forms.Controls.HoverGradientButton()
        Me.cmdAceptar = New Lybra.Forms.Controls.HoverGradientButton()
        Me.dlgAbrir = New System.Windows.Forms.OpenFileDialog()
        Me.panelTablaLog = New Lybra.Forms.Controls.GradientPanelXP()
        Me.optCompletoLog = New System.Windows.Forms.RadioButton()
        Me.cajaOpcionesLog = New System.Windows.Forms.GroupBox()
        Me.lblOpcionesLog = New System.Windows.Forms.Label()
        Me.RadioMantenerLOG = New System.Windows.Forms.RadioButton()
        Me.RadioNoLog = New System.Windows.Forms.RadioButton()
        Me.optColumnasLog = New System.Windows.Forms.RadioButton()
        Me.lblMuestraLog = New System.Windows.Forms.Label()
        Me.txtPrevisualizacionLOG = New System.Windows.Forms.TextBox()
        Me.PanelXlsLOG = New System.Windows.Forms.Panel()
        Me.LogChkA = New System.Windows.Forms.CheckBox()
        Me.PanelTXTLOG = New System.Windows.Forms.Panel()
        Me.lblIndicarLog = New System.Windows.Forms.Label()
        Me.txtCamposLOG = New System.Windows.Forms.TextBox()
        Me.cmdNoLog = New Lybra.Forms.Controls.HoverGradientButton()
        Me.lblOrigenLog = New System.Windows.Forms.Label()
        Me.cmdExaminarLog = New Lybra.Forms.Controls.HoverGradientButton()
        Me.txtRutaLog = New System.Windows.Forms.TextBox()
        Me.lblLOG = New System.Windows.Forms.Label()
        Me.PanelACeptar = New Lybra.Forms.Controls.GradientPanelXP()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.panelTablaPrincipal.SuspendLayout()
        Me.CajaOpciones.SuspendLayout()
        Me.panelXLS.SuspendLayout()
        Me.PanelTXT.SuspendLayout()
        Me.panelTablaLog.SuspendLayout()
        Me.cajaOpcionesLog.SuspendLayout()
        Me.PanelXlsLOG.SuspendLayout()
        Me.PanelTXTLOG.SuspendLayout()
        Me.PanelACeptar.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'panelTablaPrincipal
        '
        Me.panelTablaPrincipal.BackColor1 = System.Drawing.Color.FromArgb(CType(CType(221, Byte), Integer), CType(CType(236, Byte), Integer), CType(CType(254, Byte), Integer))
        Me.panelTablaPrincipal.BackColor2 = System.Drawing.Color.FromArgb(CType(CType(129, Byte), Integer), CType(CType(169, Byte), Integer), CType(CType(226, Byte), Integer))
        Me.panelTablaPrincipal.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.panelTablaPrincipal.Controls.Add(Me.optColumnas)
        Me.panelTablaPrincipal.Controls.Add(Me.CajaOpciones)
        Me.panelTablaPrincipal.Controls.Add(Me.optCompleto)
        Me.panelTablaPrincipal.Controls.Add(Me.cmdNoPrincipal)
        Me.panelTablaPrincipal.Controls.Add(Me.panelXLS)
        Me.panelTablaPrincipal.Controls.Add(Me.lblOrigenP)
        Me.panelTablaPrincipal.Controls.Add(Me.cmdExPrincipal)
        Me.panelTablaPrincipal.Controls.Add(Me.PanelTXT)
        Me.panelTablaPrincipal.Controls.Add(Me.txtRutaPrincipal)
        Me.panelTablaPrincipal.Controls.Add(Me.lblMuestra)
        Me.panelTablaPrincipal.Controls.Add(Me.txtPrevisualizacion)
        Me.panelTablaPrincipal.Controls.Add(Me.lblTPrincipal)
        Me.panelTablaPrincipal.Gradient = System.Drawing.Drawing2D.LinearGradientMode.Vertical
        Me.panelTablaPrincipal.Location = New System.Drawing.Point(-2, -1)
        Me.panelTablaPrincipal.Name = "panelTablaPrincipal"
        Me.panelTablaPrincipal.Size = New System.Drawing.Size(333, 290)
        Me.panelTablaPrincipal.TabIndex = 1
        '
        'optColumnas
        '
        Me.optColumnas.AutoSize = True
        Me.optColumnas.BackColor = System.Drawing.Color.Transparent
        Me.optColumnas.Enabled = False
        Me.optColumnas.ForeColor = System.Drawing.Color.Blue
        Me.optColumnas.Location = New System.Drawing.Point(132, 99)
        Me.optColumnas.Name = "optColumnas"
        Me.optColumnas.Size = New System.Drawing.Size(185, 17)
        Me.optColumnas.TabIndex = 20
        Me.optColumnas.Text = "Seleccionar columnas para enviar"
        Me.optColumnas.UseVisualStyleBackColor = False
        '
        'CajaOpciones
        '
        Me.CajaOpciones.BackColor = System.Drawing.Color.Transparent
        Me.CajaOpciones.Controls.Add(Me.lblOpciones)
        Me.CajaOpciones.Controls.Add(Me.RadioMantener)
        Me.CajaOpciones.Controls.Add(Me.radioNuevo)
        Me.CajaOpciones.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CajaOpciones.ForeColor = System.Drawing.Color.Blue
        Me.CajaOpciones.Location = New System.Drawing.Point(11, 115)
        Me.CajaOpciones.Name = "CajaOpciones"
        Me.CajaOpciones.Size = New System.Drawing.Size(306, 46)
        Me.CajaOpciones.TabIndex = 18
        Me.CajaOpciones.TabStop = False
        '
        'lblOpciones
        '
        Me.lblOpciones.Location = New System.Drawing.Point(6, 11)
        Me.lblOpciones.Name = "lblOpciones"
        Me.lblOpciones.Size = New System.Drawing.Size(77, 32)
        Me.lblOpciones.TabIndex = 21
        Me.lblOpciones.Text = "Opciones de formato"
        '
        'RadioMantener
        '
        Me.RadioMantener.AutoSize = True
        Me.RadioMantener.Checked = True
        Me.RadioMantener.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.RadioMantener.Location = New System.Drawing.Point(89, 17)
        Me.RadioMantener.Name = "RadioMantener"
        Me.RadioMantener.Size = New System.Drawing.Size(108, 17)
        Me.RadioMantener.TabIndex = 15
        Me.RadioMantener.TabStop = True
        Me.RadioMantener.Text = "Mantener formato"
        Me.RadioMantener.UseVisualStyleBackColor = True
        '
        'radioNuevo
        '
        Me.radioNuevo.AutoSize = True
        Me.radioNuevo.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.radioNuevo.Location = New System.Drawing.Point(204, 17)
        Me.radioNuevo.Name = "radioNuevo"
        Me.radioNuevo.Size = New System.Drawing.Size(96, 17)
        Me.radioNuevo.TabIndex = 16
        Me.radioNuevo.TabStop = True
        Me.radioNuevo.Text = "Formato nuevo"
        Me.radioNuevo.UseVisualStyleBackColor = True
        '
        'optCompleto
        '
        Me.optCompleto.AutoSize = True
        Me.optCompleto.BackColor = System.Drawing.Color.Transparent
        Me.optCompleto.Checked = True
        Me.optCompleto.Enabled = False
        Me.optCompleto.ForeColor = System.Drawing.Color.Blue
        Me.optCompleto.Location = New System.Drawing.Point(23, 99)
        Me.optCompleto.Name = "optCompleto"
        Me.optCompleto.Size = New System.Drawing.Size(101, 17)
        Me.optCompleto.TabIndex = 19
        Me.optCompleto.TabStop = True
        Me.optCompleto.Text = "Enviar completo"
        Me.optCompleto.UseVisualStyleBackColor = False
        '
        'cmdNoPrincipal
        '
        Me.cmdNoPrincipal.BackColor2 = System.Drawing.Color.FromArgb(CType(CType(129, Byte), Integer), CType(CType(169, Byte), Integer), CType(CType(226, Byte), Integer))
        Me.cmdNoPrincipal.BorderHover = True
        Me.cmdNoPrincipal.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.cmdNoPrincipal.ForeColor = System.Drawing.Color.Blue
        Me.cmdNoPrincipal.Location = New System.Drawing.Point(46, 73)
        Me.cmdNoPrincipal.Name = "cmdNoPrincipal"
        Me.cmdNoPrincipal.Size = New System.Drawing.Size(191, 20)
        Me.cmdNoPrincipal.TabIndex = 18
        Me.cmdNoPrincipal.Text = "No enviar tabla principal"
        Me.cmdNoPrincipal.Visible = False
        '
        'panelXLS
        '
        Me.panelXLS.AutoScroll = True
        Me.panelXLS.BackColor = System.Drawing.Color.Transparent
        Me.panelXLS.Controls.Add(Me.ChkA)
        Me.panelXLS.Enabled = False
        Me.panelXLS.Location = New System.Drawing.Point(75, 167)
        Me.panelXLS.Name = "panelXLS"
        Me.panelXLS.Size = New System.Drawing.Size(55, 46)
        Me.panelXLS.TabIndex = 17
        Me.panelXLS.Visible = False
        '
        'ChkA
        '
        Me.ChkA.BackColor = System.Drawing.Color.Transparent
        Me.ChkA.ForeColor = System.Drawing.Color.Blue
        Me.ChkA.Location = New System.Drawing.Point(18, 6)
        Me.ChkA.Margin = New System.Windows.Forms.Padding(1)
        Me.ChkA.Name = "ChkA"
        Me.ChkA.Size = New System.Drawing.Size(31, 19)
        Me.ChkA.TabIndex = 19
        Me.ChkA.Text = "A"
        Me.ChkA.UseVisualStyleBackColor = False
        '
        'lblOrigenP
        '
        Me.lblOrigenP.AutoSize = True
        Me.lblOrigenP.BackColor = System.Drawing.Color.Transparent
        Me.lblOrigenP.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblOrigenP.ForeColor = System.Drawing.Color.Blue
        Me.lblOrigenP.Location = New System.Drawing.Point(11, 30)
        Me.lblOrigenP.Name = "lblOrigenP"
        Me.lblOrigenP.Size = New System.Drawing.Size(38, 13)
        Me.lblOrigenP.TabIndex = 15
        Me.lblOrigenP.Text = "Origen"
        '
        'cmdExPrincipal
        '
        Me.cmdExPrincipal.BackColor2 = System.Drawing.Color.FromArgb(CType(CType(129, Byte), Integer), CType(CType(169, Byte), Integer), CType(CType(226, Byte), Integer))
        Me.cmdExPrincipal.BorderHover = True
        Me.cmdExPrincipal.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.cmdExPrincipal.ForeColor = System.Drawing.Color.Blue
        Me.cmdExPrincipal.Location = New System.Drawing.Point(243, 73)
        Me.cmdExPrincipal.Name = "cmdExPrincipal"
        Me.cmdExPrincipal.Size = New System.Drawing.Size(74, 20)
        Me.cmdExPrincipal.TabIndex = 5
        Me.cmdExPrincipal.Text = "Examinar"
        '
        'PanelTXT
        '
        Me.PanelTXT.BackColor = System.Drawing.Color.Transparent
        Me.PanelTXT.Controls.Add(Me.lblIndicar)
        Me.PanelTXT.Controls.Add(Me.txtCampos)
        Me.PanelTXT.Enabled = False
        Me.PanelTXT.Location = New System.Drawing.Point(11, 167)
        Me.PanelTXT.Name = "PanelTXT"
        Me.PanelTXT.Size = New System.Drawing.Size(51, 46)
        Me.PanelTXT.TabIndex = 14
        Me.PanelTXT.Visible = False
        '
        'lblIndicar
        '
        Me.lblIndicar.BackColor = System.Drawing.Color.Transparent
        Me.lblIndicar.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblIndicar.ForeColor = System.Drawing.Color.Blue
        Me.lblIndicar.Location = New System.Drawing.Point(10, 6)
        Me.lblIndicar.Name = "lblIndicar"
        Me.lblIndicar.Size = New System.Drawing.Size(288, 13)
        Me.lblIndicar.TabIndex = 16
        Me.lblIndicar.Text = "Indique las columnas que desea enviar"
        '
        'txtCampos
        '
        Me.txtCampos.Location = New System.Drawing.Point(8, 23)
        Me.txtCampos.Name = "txtCampos"
        Me.txtCampos.Size = New System.Drawing.Size(280, 20)
        Me.txtCampos.TabIndex = 9
        '
        'txtRutaPrincipal
        '
        Me.txtRutaPrincipal.BackColor = System.Drawing.Color.LightCyan
        Me.txtRutaPrincipal.Location = New System.Drawing.Point(11, 47)
        Me.txtRutaPrincipal.Name = "txtRutaPrincipal"
        Me.txtRutaPrincipal.ReadOnly = True
        Me.txtRutaPrincipal.Size = New System.Drawing.Size(306, 20)
        Me.txtRutaPrincipal.TabIndex = 13
        '
        'lblMuestra
        '
        Me.lblMuestra.BackColor = System.Drawing.Color.Transparent
        Me.lblMuestra.ForeColor = System.Drawing.Color.Blue
        Me.lblMuestra.Location = New System.Drawing.Point(14, 216)
        Me.lblMuestra.Name = "lblMuestra"
        Me.lblMuestra.Size = New System.Drawing.Size(303, 13)
        Me.lblMuestra.TabIndex = 12
        Me.lblMuestra.Text = "Muestra de la primera línea que se va a enviar"
        Me.lblMuestra.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'txtPrevisualizacion
        '
        Me.txtPrevisualizacion.BackColor = System.Drawing.Color.LightCyan
        Me.txtPrevisualizacion.Location = New System.Drawing.Point(11, 232)
        Me.txtPrevisualizacion.Multiline = True
        Me.txtPrevisualizacion.Name = "txtPrevisualizacion"
        Me.txtPrevisualizacion.ReadOnly = True
        Me.txtPrevisualizacion.Size = New System.Drawing.Size(306, 49)
        Me.txtPrevisualizacion.TabIndex = 11
        '
        'lblTPrincipal
        '
        Me.lblTPrincipal.AutoSize = True
        Me.lblTPrincipal.BackColor = System.Drawing.Color.Transparent
        Me.lblTPrincipal.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTPrincipal.ForeColor = System.Drawing.Color.Blue
        Me.lblTPrincipal.Location = New System.Drawing.Point(97, 8)
        Me.lblTPrincipal.Name = "lblTPrincipal"
        Me.lblTPrincipal.Size = New System.Drawing.Size(141, 17)
        Me.lblTPrincipal.TabIndex = 8
        Me.lblTPrincipal.Text = "TABLA PRINCIPAL"
        '
        'lblMensaje
        '
        Me.lblMensaje.BackColor = System.Drawing.Color.Transparent
        Me.lblMensaje.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblMensaje.ForeColor = System.Drawing.Color.Blue
        Me.lblMensaje.Location = New System.Drawing.Point(22, -1)
        Me.lblMensaje.Name = "lblMensaje"
        Me.lblMensaje.Size = New System.Drawing.Size(284, 26)
        Me.lblMensaje.TabIndex = 4
        Me.lblMensaje.Text = "Se va a borrar toda la información del lector. ¿Desea continuar?"
        Me.lblMensaje.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.lblMensaje.Visible = False
        '
        'cmdCancelar
        '
        Me.cmdCancelar.BackColor2 = System.Drawing.Color.FromArgb(CType(CType(129, Byte), Integer), CType(CType(169, Byte), Integer), CType(CType(226, Byte), Integer))
        Me.cmdCancelar.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.cmdCancelar.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.cmdCancelar.ForeColor = System.Drawing.Color.Blue
        Me.cmdCancelar.Location = New System.Drawing.Point(175, 12)
        Me.cmdCancelar.Name = "cmdCancelar"
        Me.cmdCancelar.Size = New System.Drawing.Size(121, 28)
        Me.cmdCancelar.TabIndex = 3
        Me.cmdCancelar.Text = "Cancelar"
        '
        'cmdAceptar
        '
        Me.cmdAceptar.BackColor2 = System.Drawing.Color.FromArgb(CType(CType(129, Byte), Integer), CType(CType(169, Byte), Integer), CType(CType(226, Byte), Integer))
        Me.cmdAceptar.BorderHover = True
        Me.cmdAceptar.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.cmdAceptar.ForeColor = System.Drawing.Color.Blue
        Me.cmdAceptar.Location = New System.Drawing.Point(25, 12)
        Me.cmdAceptar.Name = "cmdAceptar"
        Me.cmdAceptar.Size = New System.Drawing.Size(121, 28)
        Me.cmdAceptar.TabIndex = 2
        Me.cmdAceptar.Text = "ENVIAR"
        '
        'panelTablaLog
        '
        Me.panelTablaLog.BackColor1 = System.Drawing.Color.FromArgb(CType(CType(221, Byte), Integer), CType(CType(236, Byte), Integer), CType(CType(254, Byte), Integer))
        Me.panelTablaLog.BackColor2 = System.Drawing.Color.FromArgb(CType(CType(129, Byte), Integer), CType(CType(169, Byte), Integer), CType(CType(226, Byte), Integer))
        Me.panelTablaLog.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.panelTablaLog.Controls.Add(Me.optCompletoLog)
        Me.panelTablaLog.Controls.Add(Me.cajaOpcionesLog)
        Me.panelTablaLog.Controls.Add(Me.optColumnasLog)
        Me.panelTablaLog.Controls.Add(Me.lblMuestraLog)
        Me.panelTablaLog.Controls.Add(Me.txtPrevisualizacionLOG)
        Me.panelTablaLog.Controls.Add(Me.PanelXlsLOG)
        Me.panelTablaLog.Controls.Add(Me.PanelTXTLOG)
        Me.panelTablaLog.Controls.Add(Me.cmdNoLog)
        Me.panelTablaLog.Controls.Add(Me.lblOrigenLog)
        Me.panelTablaLog.Controls.Add(Me.cmdExaminarLog)
        Me.panelTablaLog.Controls.Add(Me.txtRutaLog)
        Me.panelTablaLog.Controls.Add(Me.lblLOG)
        Me.panelTablaLog.Gradient = System.Drawing.Drawing2D.LinearGradientMode.Vertical
        Me.panelTablaLog.Location = New System.Drawing.Point(331, -1)
        Me.panelTablaLog.Name = "panelTablaLog"
        Me.panelTablaLog.Size = New System.Drawing.Size(333, 290)
        Me.panelTablaLog.TabIndex = 2
        '
        'optCompletoLog
        '
        Me.optCompletoLog.AutoSize = True
        Me.optCompletoLog.BackColor = System.Drawing.Color.Transparent
        Me.optCompletoLog.Checked = True
        Me.optCompletoLog.Enabled = False
        Me.optCompletoLog.ForeColor = System.Drawing.Color.Blue
        Me.optCompletoLog.Location = New System.Drawing.Point(26, 99)
        Me.optCompletoLog.Name = "optCompletoLog"
        Me.optCompletoLog.Size = New System.Drawing.Size(101, 17)
        Me.optCompletoLog.TabIndex = 25
        Me.optCompletoLog.TabStop = True
        Me.optCompletoLog.Text = "Enviar completo"
        Me.optCompletoLog.UseVisualStyleBackColor = False
        '
        'cajaOpcionesLog
        '
        Me.cajaOpcionesLog.BackColor = System.Drawing.Color.Transparent
        Me.cajaOpcionesLog.Controls.Add(Me.lblOpcionesLog)
        Me.cajaOpcionesLog.Controls.Add(Me.RadioMantenerLOG)
        Me.cajaOpcionesLog.Controls.Add(Me.RadioNoLog)
        Me.cajaOpcionesLog.Enabled = False
        Me.cajaOpcionesLog.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cajaOpcionesLog.ForeColor = System.Drawing.Color.Blue
        Me.cajaOpcionesLog.Location = New System.Drawing.Point(16, 115)
        Me.cajaOpcionesLog.Name = "cajaOpcionesLog"
        Me.cajaOpcionesLog.Size = New System.Drawing.Size(302, 46)
        Me.cajaOpcionesLog.TabIndex = 18
        Me.cajaOpcionesLog.TabStop = False
        '
        'lblOpcionesLog
        '
        Me.lblOpcionesLog.Location = New System.Drawing.Point(7, 11)
        Me.lblOpcionesLog.Name = "lblOpcionesLog"
        Me.lblOpcionesLog.Size = New System.Drawing.Size(77, 32)
        Me.lblOpcionesLog.TabIndex = 22
        Me.lblOpcionesLog.Text = "Opciones de formato"
        '
        'RadioMantenerLOG
        '
        Me.RadioMantenerLOG.AutoSize = True
        Me.RadioMantenerLOG.Checked = True
        Me.RadioMantenerLOG.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.RadioMantenerLOG.Location = New System.Drawing.Point(86, 17)
        Me.RadioMantenerLOG.Name = "RadioMantenerLOG"
        Me.RadioMantenerLOG.Size = New System.Drawing.Size(108, 17)
        Me.RadioMantenerLOG.TabIndex = 15
        Me.RadioMantenerLOG.TabStop = True
        Me.RadioMantenerLOG.Text = "Mantener formato"
        Me.RadioMantenerLOG.UseVisualStyleBackColor = True
        '
        'RadioNoLog
        '
        Me.RadioNoLog.AutoSize = True
        Me.RadioNoLog.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.RadioNoLog.Location = New System.Drawing.Point(200, 17)
        Me.RadioNoLog.Name = "RadioNoLog"
        Me.RadioNoLog.Size = New System.Drawing.Size(96, 17)
        Me.RadioNoLog.TabIndex = 16
        Me.RadioNoLog.TabStop = True
        Me.RadioNoLog.Text = "Formato nuevo"
        Me.RadioNoLog.UseVisualStyleBackColor = True
        '
        'optColumnasLog
        '
        Me.optColumnasLog.AutoSize = True
        Me.optColumnasLog.BackColor = System.Drawing.Color.Transparent
        Me.optColumnasLog.Enabled = False
        Me.optColumnasLog.ForeColor = System.Drawing.Color.Blue
        Me.optColumnasLog.Location = New System.Drawing.Point(133, 99)
        Me.optColumnasLog.Name = "optColumnasLog"
        Me.optColumnasLog.Size = New System.Drawing.Size(185, 17)
        Me.optColumnasLog.TabIndex = 24
        Me.optColumnasLog.Text = "Seleccionar columnas para enviar"
        Me.optColumnasLog.UseVisualStyleBackColor = False
        '
        'lblMuestraLog
        '
        Me.lblMuestraLog.BackColor = System.Drawing.Color.Transparent
        Me.lblMuestraLog.ForeColor = System.Drawing.Color.Blue
        Me.lblMuestraLog.Location = New System.Drawing.Point(14, 216)
        Me.lblMuestraLog.Name = "lblMuestraLog"
        Me.lblMuestraLog.Size = New System.Drawing.Size(303, 13)
        Me.lblMuestraLog.TabIndex = 23
        Me.lblMuestraLog.Text = "Muestra de la primera línea que se va a enviar"
        Me.lblMuestraLog.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'txtPrevisualizacionLOG
        '
        Me.txtPrevisualizacionLOG.BackColor = System.Drawing.Color.LightCyan
        Me.txtPrevisualizacionLOG.Location = New System.Drawing.Point(12, 232)
        Me.txtPrevisualizacionLOG.Multiline = True
        Me.txtPrevisualizacionLOG.Name = "txtPrevisualizacionLOG"
        Me.txtPrevisualizacionLOG.ReadOnly = True
        Me.txtPrevisualizacionLOG.Size = New System.Drawing.Size(306, 49)
        Me.txtPrevisualizacionLOG.TabIndex = 22
        '
        'PanelXlsLOG
        '
        Me.PanelXlsLOG.AutoScroll = True
        Me.PanelXlsLOG.BackColor = System.Drawing.Color.Transparent
        Me.PanelXlsLOG.Controls.Add(Me.LogChkA)
        Me.PanelXlsLOG.Enabled = False
        Me.PanelXlsLOG.Location = New System.Drawing.Point(73, 167)
        Me.PanelXlsLOG.Name = "PanelXlsLOG"
        Me.PanelXlsLOG.Size = New System.Drawing.Size(85, 46)
        Me.PanelXlsLOG.TabIndex = 21
        Me.PanelXlsLOG.Visible = False
        '
        'LogChkA
        '
        Me.LogChkA.BackColor = System.Drawing.Color.Transparent
        Me.LogChkA.ForeColor = System.Drawing.Color.Blue
        Me.LogChkA.Location = New System.Drawing.Point(18, 6)
        Me.LogChkA.Name = "LogChkA"
        Me.LogChkA.Size = New System.Drawing.Size(31, 19)
        Me.LogChkA.TabIndex = 19
        Me.LogChkA.Text = "A"
        Me.LogChkA.UseVisualStyleBackColor = False
        '
        'PanelTXTLOG
        '
        Me.PanelTXTLOG.BackColor = System.Drawing.Color.Transparent
        Me.PanelTXTLOG.Controls.Add(Me.lblIndicarLog)
        Me.PanelTXTLOG.Controls.Add(Me.txtCamposLOG)
        Me.PanelTXTLOG.Enabled = False
        Me.PanelTXTLOG.Location = New System.Drawing.Point(17, 167)
        Me.PanelTXTLOG.Name = "PanelTXTLOG"
        Me.PanelTXTLOG.Size = New System.Drawing.Size(50, 46)
        Me.PanelTXTLOG.TabIndex = 20
        Me.PanelTXTLOG.Visible = False
        '
        'lblIndicarLog
        '
        Me.lblIndicarLog.AutoSize = True
        Me.lblIndicarLog.BackColor = System.Drawing.Color.Transparent
        Me.lblIndicarLog.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblIndicarLog.ForeColor = System.Drawing.Color.Blue
        Me.lblIndicarLog.Location = New System.Drawing.Point(9, 6)
        Me.lblIndicarLog.Name = "lblIndicarLog"
        Me.lblIndicarLog.Size = New System.Drawing.Size(191, 13)
        Me.lblIndicarLog.TabIndex = 16
        Me.lblIndicarLog.Text = "Indique las columnas que desea enviar"
        '
        'txtCamposLOG
        '
        Me.txtCamposLOG.Location = New System.Drawing.Point(9, 20)
        Me.txtCamposLOG.Name = "txtCamposLOG"
        Me.txtCamposLOG.Size = New System.Drawing.Size(280, 20)
        Me.txtCamposLOG.TabIndex = 9
        '
        'cmdNoLog
        '
        Me.cmdNoLog.BackColor2 = System.Drawing.Color.FromArgb(CType(CType(129, Byte), Integer), CType(CType(169, Byte), Integer), CType(CType(226, Byte), Integer))
        Me.cmdNoLog.BorderHover = True
        Me.cmdNoLog.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.cmdNoLog.ForeColor = System.Drawing.Color.Blue
        Me.cmdNoLog.Location = New System.Drawing.Point(47, 73)
        Me.cmdNoLog.Name = "cmdNoLog"
        Me.cmdNoLog.Size = New System.Drawing.Size(191, 20)
        Me.cmdNoLog.TabIndex = 19
        Me.cmdNoLog.Text = "No enviar tabla secundaria"
        Me.cmdNoLog.Visible = False
        '
        'lblOrigenLog
        '
        Me.lblOrigenLog.AutoSize = True
        Me.lblOrigenLog.BackColor = System.Drawing.Color.Transparent
        Me.lblOrigenLog.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblOrigenLog.ForeColor = System.Drawing.Color.Blue
        Me.lblOrigenLog.Location = New System.Drawing.Point(14, 30)
        Me.lblOrigenLog.Name = "lblOrigenLog"
        Me.lblOrigenLog.Size = New System.Drawing.Size(38, 13)
        Me.lblOrigenLog.TabIndex = 18
        Me.lblOrigenLog.Text = "Origen"
        '
        'cmdExaminarLog
        '
        Me.cmdExaminarLog.BackColor2 = System.Drawing.Color.FromArgb(CType(CType(129, Byte), Integer), CType(CType(169, Byte), Integer), CType(CType(226, Byte), Integer))
        Me.cmdExaminarLog.BorderHover = True
        Me.cmdExaminarLog.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.cmdExaminarLog.ForeColor = System.Drawing.Color.Blue
        Me.cmdExaminarLog.Location = New System.Drawing.Point(244, 73)
        Me.cmdExaminarLog.Name = "cmdExaminarLog"
        Me.cmdExaminarLog.Size = New System.Drawing.Size(74, 20)
        Me.cmdExaminarLog.TabIndex = 16
        Me.cmdExaminarLog.Text = "Examinar"
        '
        'txtRutaLog
        '
        Me.txtRutaLog.BackColor = System.Drawing.Color.LightCyan
        Me.txtRutaLog.Location = New System.Drawing.Point(12, 47)
        Me.txtRutaLog.Name = "txtRutaLog"
        Me.txtRutaLog.ReadOnly = True
        Me.txtRutaLog.Size = New System.Drawing.Size(306, 20)
        Me.txtRutaLog.TabIndex = 17
        '
        'lblLOG
        '
        Me.lblLOG.BackColor = System.Drawing.Color.Transparent
        Me.lblLOG.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblLOG.ForeColor = System.Drawing.Color.Blue
        Me.lblLOG.Location = New System.Drawing.Point(3, 8)
        Me.lblLOG.Name = "lblLOG"
        Me.lblLOG.Size = New System.Drawing.Size(325, 19)
        Me.lblLOG.TabIndex = 9
        Me.lblLOG.Text = "TABLA SECUNDARIA"
        Me.lblLOG.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'PanelACeptar
        '
        Me.PanelACeptar.BackColor1 = System.Drawing.Color.FromArgb(CType(CType(129, Byte), Integer), CType(CType(169, Byte), Integer), CType(CType(226, Byte), Integer))
        Me.PanelACeptar.BackColor2 = System.Drawing.Color.FromArgb(CType(CType(221, Byte), Integer), CType(CType(236, Byte), Integer), CType(CType(254, Byte), Integer))
        Me.PanelACeptar.Controls.Add(Me.Panel1)
        Me.PanelACeptar.Gradient = System.Drawing.Drawing2D.LinearGradientMode.Vertical
        Me.PanelACeptar.Location = New System.Drawing.Point(0, 287)
        Me.PanelACeptar.Name = "PanelACeptar"
        Me.PanelACeptar.Size = New System.Drawing.Size(664, 72)
        Me.PanelACeptar.TabIndex = 14
        '
        'Panel1
        '
        Me.Panel1.BackColor = System.Drawing.Color.Transparent
        Me.Panel1.Controls.Add(Me.cmdCancelar)
        Me.Panel1.Controls.Add(Me.cmdAceptar)
        Me.Panel1.Controls.Add(Me.lblMensaje)
        Me.Panel1.Location = New System.Drawing.Point(2, 7)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(329, 43)
        Me.Panel1.TabIndex = 5
        '
        'Avanzadas
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(662, 338)
        Me.Controls.Add(Me.PanelACeptar)
        Me.Controls.Add(Me.panelTablaLog)
        Me.Controls.Add(Me.panelTablaPrincipal)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Fixed3D
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "Avanzadas"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "UniTransfer"
        Me.panelTablaPrincipal.ResumeLayout(False)
        Me.panelTablaPrincipal.PerformLayout()
        Me.CajaOpciones.ResumeLayout(False)
        Me.CajaOpciones.PerformLayout()
        Me.panelXLS.ResumeLayout(False)
        Me.PanelTXT.ResumeLayout(False)
        Me.PanelTXT.PerformLayout()
        Me.panelTablaLog.ResumeLayout(False)
        Me.panelTablaLog.PerformLayout()
        Me.cajaOpcionesLog.ResumeLayout(False)
        Me.cajaOpcionesLog.PerformLayout()
        Me.PanelXlsLOG.ResumeLayout(False)
        Me.PanelTXTLOG.ResumeLayout(False)
        Me.PanelTXTLOG.PerformLayout()
        Me.PanelACeptar.ResumeLayout(False)
        Me.Panel1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
End Class

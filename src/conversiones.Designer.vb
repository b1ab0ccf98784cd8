<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class conversiones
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
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(conversiones))
        Me.GradientPanelXP1 = New Lybra.Forms.Controls.GradientPanelXP()
        Me.radioAuto = New System.Windows.Forms.RadioButton()
        Me.radioCustom = New System.Windows.Forms.RadioButton()
        Me.txtNombre = New System.Windows.Forms.TextBox()
        Me.label1 = New System.Windows.Forms.Label()
        Me.L_conversores = New System.Windows.Forms.ListView()
        Me.ImageList1 = New System.Windows.Forms.ImageList(Me.components)
        Me.DlgAbrirFichero = New System.Windows.Forms.OpenFileDialog()
        Me.GradientPanelXP1.SuspendLayout()
        Me.SuspendLayout()
        '
        'GradientPanelXP1
        '
        Me.GradientPanelXP1.BackColor1 = System.Drawing.Color.FromArgb(CType(CType(221, Byte), Integer), CType(CType(236, Byte), Integer), CType(CType(254, Byte), Integer))
        Me.GradientPanelXP1.BackColor2 = System.Drawing.Color.FromArgb(CType(CType(129, Byte), Integer), CType(CType(169, Byte), Integer), CType(CType(226, Byte), Integer))
        Me.GradientPanelXP1.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center
        Me.GradientPanelXP1.Controls.Add(Me.radioAuto)
        Me.GradientPanelXP1.Controls.Add(Me.radioCustom)
        Me.GradientPanelXP1.Controls.Add(Me.txtNombre)
        Me.GradientPanelXP1.Controls.Add(Me.label1)
        Me.GradientPanelXP1.Controls.Add(Me.L_conversores)
        Me.GradientPanelXP1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GradientPanelXP1.Gradient = System.Drawing.Drawing2D.LinearGradientMode.Vertical
        Me.GradientPanelXP1.Location = New System.Drawing.Point(0, 0)
        Me.GradientPanelXP1.Name = "GradientPanelXP1"
        Me.GradientPanelXP1.Size = New System.Drawing.Size(220, 267)
        Me.GradientPanelXP1.TabIndex = 4
        '
        'radioAuto
        '
        Me.radioAuto.AutoSize = True
        Me.radioAuto.BackColor = System.Drawing.Color.Transparent
        Me.radioAuto.Checked = True
        Me.radioAuto.Location = New System.Drawing.Point(13, 3)
        Me.radioAuto.Name = "radioAuto"
        Me.radioAuto.Size = New System.Drawing.Size(170, 17)
        Me.radioAuto.TabIndex = 5
        Me.radioAuto.TabStop = True
        Me.radioAuto.Text = "Nombre de archivo automático"
        Me.radioAuto.UseVisualStyleBackColor = False
        Me.radioAuto.Visible = False
        '
        'radioCustom
        '
        Me.radioCustom.AutoSize = True
        Me.radioCustom.BackColor = System.Drawing.Color.Transparent
        Me.radioCustom.Location = New System.Drawing.Point(13, 23)
        Me.radioCustom.Name = "radioCustom"
        Me.radioCustom.Size = New System.Drawing.Size(130, 17)
        Me.radioCustom.TabIndex = 6
        Me.radioCustom.Text = "Nombre personalizado"
        Me.radioCustom.UseVisualStyleBackColor = False
        Me.radioCustom.Visible = False
        '
        'txtNombre
        '
        Me.txtNombre.Enabled = False
        Me.txtNombre.Location = New System.Drawing.Point(13, 43)
        Me.txtNombre.Name = "txtNombre"
        Me.txtNombre.Size = New System.Drawing.Size(189, 20)
        Me.txtNombre.TabIndex = 7
        Me.txtNombre.Visible = False
        '
        'label1
        '
        Me.label1.BackColor = System.Drawing.Color.Transparent
        Me.label1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.label1.ForeColor = System.Drawing.Color.Blue
        Me.label1.Image = CType(resources.GetObject("label1.Image"), System.Drawing.Image)
        Me.label1.ImageAlign = System.Drawing.ContentAlignment.TopLeft
        Me.label1.Location = New System.Drawing.Point(13, 201)
        Me.label1.Name = "label1"
        Me.label1.Size = New System.Drawing.Size(189, 59)
        Me.label1.TabIndex = 18
        Me.label1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'L_conversores
        '
        Me.L_conversores.AllowDrop = True
        Me.L_conversores.BackColor = System.Drawing.Color.White
        Me.L_conversores.BackgroundImage = CType(resources.GetObject("L_conversores.BackgroundImage"), System.Drawing.Image)
        Me.L_conversores.BackgroundImageTiled = True
        Me.L_conversores.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.L_conversores.ForeColor = System.Drawing.Color.Blue
        Me.L_conversores.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.None
        Me.L_conversores.Location = New System.Drawing.Point(13, 11)
        Me.L_conversores.MultiSelect = False
        Me.L_conversores.Name = "L_conversores"
        Me.L_conversores.Size = New System.Drawing.Size(189, 184)
        Me.L_conversores.SmallImageList = Me.ImageList1
        Me.L_conversores.TabIndex = 17
        Me.L_conversores.TileSize = New System.Drawing.Size(10, 10)
        Me.L_conversores.UseCompatibleStateImageBehavior = False
        Me.L_conversores.View = System.Windows.Forms.View.List
        '
        'ImageList1
        '
        Me.ImageList1.ImageStream = CType(resources.GetObject("ImageList1.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImageList1.TransparentColor = System.Drawing.Color.Transparent
        Me.ImageList1.Images.SetKeyName(0, "")
        Me.ImageList1.Images.SetKeyName(1, "")
        Me.ImageList1.Images.SetKeyName(2, "Castillaleon.png")
        Me.ImageList1.Images.SetKeyName(3, "andalucia.png")
        Me.ImageList1.Images.SetKeyName(4, "murcia1.jpg")
        Me.ImageList1.Images.SetKeyName(5, "icoExpo.ico")
        Me.ImageList1.Images.SetKeyName(6, "bandera-aragon.gif")
        Me.ImageList1.Images.SetKeyName(7, "icoCaballo.ico")
        Me.ImageList1.Images.SetKeyName(8, "Ovejo.gif")
        Me.ImageList1.Images.SetKeyName(9, "icono.gif")
        Me.ImageList1.Images.SetKeyName(10, "NoiceGoatIcon16.gif")
        Me.ImageList1.Images.SetKeyName(11, "clm_.gif")
        Me.ImageList1.Images.SetKeyName(12, "ojo_a1.ico")
        Me.ImageList1.Images.SetKeyName(13, "Sheep.ico")
        Me.ImageList1.Images.SetKeyName(14, "Extremadura.gif")
        Me.ImageList1.Images.SetKeyName(15, "bandera_madrid.gif")
        Me.ImageList1.Images.SetKeyName(16, "italia.gif")
        Me.ImageList1.Images.SetKeyName(17, "deLaval.jpg")
        Me.ImageList1.Images.SetKeyName(18, "assafe.gif")
        Me.ImageList1.Images.SetKeyName(19, "Valencia.gif")
        Me.ImageList1.Images.SetKeyName(20, "Canarias.gif")
        Me.ImageList1.Images.SetKeyName(21, "rioja.jpg")
        Me.ImageList1.Images.SetKeyName(22, "oveja.png")
        '
        'DlgAbrirFichero
        '
        Me.DlgAbrirFichero.FileName = "Seleccionar archivo"
        '
        'conversiones
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(220, 267)
        Me.Controls.Add(Me.GradientPanelXP1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "conversiones"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Utransfer > Conversiones"
        Me.GradientPanelXP1.ResumeLayout(False)
        Me.GradientPanelXP1.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents GradientPanelXP1 As Lybra.Forms.Controls.GradientPanelXP
    Friend WithEvents L_conversores As System.Windows.Forms.ListView
    Friend WithEvents label1 As System.Windows.Forms.Label
    Friend WithEvents ImageList1 As System.Windows.Forms.ImageList
    Friend WithEvents DlgAbrirFichero As System.Windows.Forms.OpenFileDialog
    Friend WithEvents radioAuto As System.Windows.Forms.RadioButton
    Friend WithEvents radioCustom As System.Windows.Forms.RadioButton
    Friend WithEvents txtNombre As System.Windows.Forms.TextBox
End Class

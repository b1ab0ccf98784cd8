Imports System.Management
Imports System.IO
Imports System.Diagnostics
Imports system
Imports Microsoft.Win32
Imports System.ComponentModel
Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' WithEvents lets the Handles clauses on the Click handlers attach to these controls;
    ''' InitializeComponent creates them and adds them to GradientPanelXP1, which is why the
    ''' handlers only fire once the form is constructed.
    ''' </summary>
    Friend WithEvents GradientPanelXP1 As Lybra.Forms.Controls.GradientPanelXP
    Friend WithEvents b_recibir_datos As Lybra.Forms.Controls.HoverGradientButton
    Friend WithEvents abrir_txt_al_terminar As Lybra.Forms.Controls.HoverGradientButton
    Friend WithEvents b_carpeta_defecto As Lybra.Forms.Controls.HoverGradientButton
    Friend WithEvents Label1 As System.Windows.Forms.Label

    ''' <summary>
    ''' A missing path returns False, the same result as a file with content, so callers cannot tell
    ''' those two cases apart from the return value.
    ''' </summary>
    Private Function FicheroVacio(ByVal ruta As String) As Boolean
        Dim fichero As New FileInfo(ruta)
        ' Length throws FileNotFoundException when the path does not exist, so check existence
        ' first; only a zero-byte file counts as empty.
        If fichero.Exists AndAlso fichero.Length = 0 Then
            Return True
        Else
            Return False
        End If
    End Function

    Private Sub LDatos_ItemDrag(ByVal sender As Object, ByVal e As System.Windows.Forms.ItemDragEventArgs) Handles LDatos.ItemDrag

    End Sub

    ''' <summary>
    ''' Maps Environment.OSVersion to a display name by platform, then by major and minor version;
    ''' it also overwrites the So_Info field as a side effect.
    ''' </summary>
    Public Function GetVersion() As String
        So_Info = Environment.OSVersion

        Dim versionOS As String

        With So_Info
            Select Case .Platform
                Case System.PlatformID.Win32Windows
                    ' A Win32Windows minor other than 0, 10 or 90 also returns Nothing.
                    Select Case .Version.Minor
                        Case 0
                            versionOS = "Windows 95"
                        Case 10
                            ' Within minor 10, build 2222 alone selects Second Edition: version
                            ' 4.10.2222 gives "Windows 98 Second Edition", while any other 4.10
                            ' build gives "Windows 98".
                            If .Version.Build = 2222 Then
                                versionOS = "Windows 98 Second Edition"
                            Else
                                versionOS = "Windows 98"
                            End If
                        Case 90
                            versionOS = "Windows Me"
                    End Select
                Case System.PlatformID.Win32NT
                    ' Major version 6 and above is named by its version number, e.g. "Windows NT 10.0".
                    Select Case .Version.Major
                        Case 3
                            versionOS = "Windows NT 3.51"
                        Case 4
                            versionOS = "Windows NT 4.0"
                        Case 5
                            ' Any minor other than 0 counts as XP, so both 5.1 and 5.2 yield
                            ' "Windows XP".
                            If .Version.Minor = 0 Then
                                versionOS = "Windows 2000"
                            Else
                                versionOS = "Windows XP"
                            End If
                        Case Else
                            versionOS = "Windows NT " & .Version.Major & "." & .Version.Minor
                    End Select
                ' Every platform other than Win32Windows and Win32NT, such as Unix or Win32S, gets
                ' the same fixed text.
                Case Else
                    versionOS = "S.O no conocido"
            End Select
        End With
        Return versionOS
    End Function

#Region "Código generado por el Diseñador de Windows Forms "

    ''' <summary>
    ''' DebuggerNonUserCode makes the debugger step over this designer-generated method.
    ''' </summary>
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Managed components are released only when disposing is True, never from the finalizer
        ' path.
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        ' The base call runs on both the disposing and finalizer paths, so the form's own
        ' resources are released even when components is Nothing.
        MyBase.Dispose(disposing)
    End Sub

    'NOTA: el Diseñador de Windows Forms requiere el siguiente procedimiento
    'Puede modificarse utilizando el Diseñador de Windows Forms.  
    'No lo modifique con el editor de código.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Form1))
        Me.ImageList1 = New System.Windows.Forms.ImageList(Me.components)
        Me.FolderBrowserDialog1 = New System.Windows.Forms.FolderBrowserDialog
        Me.OpenFileDialog1 = New System.Windows.Forms.OpenFileDialog
        Me.GradientPanelXP1 = New Lybra.Forms.Controls.GradientPanelXP
        Me.lblActualizaDatos = New System.Windows.Forms.LinkLabel
        Me.permitir_conversiones = New Lybra.Forms.Controls.HoverGradientButton
        Me.PictureBox2 = New System.Windows.Forms.PictureBox
        Me.LFechaDatos = New System.Windows.Forms.Label
        Me.Lcomentarioprograma = New System.Windows.Forms.Label
        Me.Label4 = New System.Windows.Forms.Label
        Me.Label3 = New System.Windows.Forms.Label
        Me.LinkLabel1 = New System.Windows.Forms.LinkLabel
        Me.LDatos = New System.Windows.Forms.ListView
        Me.m_datos_borrar = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.b_eliminar_datos = New System.Windows.Forms.ToolStripMenuItem
        Me.Lprogramas = New System.Windows.Forms.ListView
        Me.m_programas_borrar = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.EliminarToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.b_enviar_datos = New Lybra.Forms.Controls.HoverGradientButton
        Me.lblOpciones = New System.Windows.Forms.Label
        Me.b_borrar = New Lybra.Forms.Controls.HoverGradientButton
        Me.b_abrir_carpeta_destino = New Lybra.Forms.Controls.HoverGradientButton
        Me.Label1 = New System.Windows.Forms.Label
        Me.b_carpeta_defecto = New Lybra.Forms.Controls.HoverGradientButton
        Me.abrir_txt_al_terminar = New Lybra.Forms.Controls.HoverGradientButton
        Me.b_recibir_datos = New Lybra.Forms.Controls.HoverGradientButton
        Me.GradientPanelXP1.SuspendLayout()
        CType(Me.PictureBox2, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.m_datos_borrar.SuspendLayout()
        Me.m_programas_borrar.SuspendLayout()
        Me.SuspendLayout()
        '
        'ImageList1
        '
        Me.ImageList1.ImageStream = CType(resources.GetObject("ImageList1.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImageList1.TransparentColor = System.Drawing.Color.Transparent
        Me.ImageList1.Images.SetKeyName(0, "")
        Me.ImageList1.Images.SetKeyName(1, "5291.gif")
        Me.ImageList1.Images.SetKeyName(2, "tijeras.gif")
        Me.ImageList1.Images.SetKeyName(3, "PlainYellowFolderBlau.png")
        '
        'OpenFileDialog1
        '
        Me.OpenFileDialog1.FileName = "OpenFileDialog1"
        '
        'GradientPanelXP1
        '
        Me.GradientPanelXP1.BackColor1 = System.Drawing.Color.FromArgb(CType(CType(221, Byte), Integer), CType(CType(236, Byte), Integer), CType(CType(254, Byte), Integer))
        Me.GradientPanelXP1.BackColor2 = System.Drawing.Color.FromArgb(CType(CType(129, Byte), Integer), CType(CType(169, Byte), Integer), CType(CType(226, Byte), Integer))
        Me.GradientPanelXP1.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.GradientPanelXP1.Controls.Add(Me.lblActualizaDatos)
        Me.GradientPanelXP1.Controls.Add(Me.permitir_conversiones)
        Me.GradientPanelXP1.Controls.Add(Me.PictureBox2)
        Me.GradientPanelXP1.Controls.Add(Me.LFechaDatos)
        Me.GradientPanelXP1.Controls.Add(Me.Lcomentarioprograma)
        Me.GradientPanelXP1.Controls.Add(Me.Label4)
        Me.GradientPanelXP1.Controls.Add(Me.Label3)
        Me.GradientPanelXP1.Controls.Add(Me.LinkLabel1)
        Me.GradientPanelXP1.Controls.Add(Me.LDatos)
        Me.GradientPanelXP1.Controls.Add(Me.Lprogramas)
        Me.GradientPanelXP1.Controls.Add(Me.b_enviar_datos)
        Me.GradientPanelXP1.Controls.Add(Me.lblOpciones)
        Me.GradientPanelXP1.Controls.Add(Me.b_borrar)
        Me.GradientPanelXP1.Controls.Add(Me.b_abrir_carpeta_destino)
        Me.GradientPanelXP1.Controls.Add(Me.Label1)
        Me.GradientPanelXP1.Controls.Add(Me.b_carpeta_defecto)
        Me.GradientPanelXP1.Controls.Add(Me.abrir_txt_al_terminar)
        Me.GradientPanelXP1.Controls.Add(Me.b_recibir_datos)
        Me.GradientPanelXP1.Gradient = System.Drawing.Drawing2D.LinearGradientMode.Vertical
        Me.GradientPanelXP1.Location = New System.Drawing.Point(-5, 0)
        Me.GradientPanelXP1.Name = "GradientPanelXP1"
        Me.GradientPanelXP1.Size = New System.Drawing.Size(597, 560)
        Me.GradientPanelXP1.TabIndex = 2
        '
        'lblActualizaDatos
        '
        Me.lblActualizaDatos.BackColor = System.Drawing.Color.Transparent
        Me.lblActualizaDatos.Location = New System.Drawing.Point(408, 234)
        Me.lblActualizaDatos.Name = "lblActualizaDatos"
        Me.lblActualizaDatos.Size = New System.Drawing.Size(157, 14)
        Me.lblActualizaDatos.TabIndex = 25
        Me.lblActualizaDatos.TabStop = True
        Me.lblActualizaDatos.Text = "Actualizar lista de datos"
        Me.lblActualizaDatos.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'permitir_conversiones
        '
        Me.permitir_conversiones.BackColor2 = System.Drawing.Color.FromArgb(CType(CType(129, Byte), Integer), CType(CType(169, Byte), Integer), CType(CType(226, Byte), Integer))
        Me.permitir_conversiones.BorderNormal = True
        Me.permitir_conversiones.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.permitir_conversiones.ButtonType = Lybra.Forms.Controls.HoverGradientButton.HoverButtonType.CheckBox
        Me.permitir_conversiones.Cursor = System.Windows.Forms.Cursors.Hand
        Me.permitir_conversiones.ForeColor = System.Drawing.Color.Blue
        Me.permitir_conversiones.Image = CType(resources.GetObject("permitir_conversiones.Image"), System.Drawing.Image)
        Me.permitir_conversiones.ImageSelected = CType(resources.GetObject("permitir_conversiones.ImageSelected"), System.Drawing.Image)
        Me.permitir_conversiones.Location = New System.Drawing.Point(17, 348)
        Me.permitir_conversiones.Name = "permitir_conversiones"
        Me.permitir_conversiones.Size = New System.Drawing.Size(309, 30)
        Me.permitir_conversiones.TabIndex = 24
        Me.permitir_conversiones.Text = "        Detectar posilbles conversiones"
        Me.permitir_conversiones.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'PictureBox2
        '
        Me.PictureBox2.BackColor = System.Drawing.Color.Transparent
        Me.PictureBox2.Cursor = System.Windows.Forms.Cursors.Hand
        Me.PictureBox2.Image = CType(resources.GetObject("PictureBox2.Image"), System.Drawing.Image)
        Me.PictureBox2.Location = New System.Drawing.Point(549, 463)
        Me.PictureBox2.Name = "PictureBox2"
        Me.PictureBox2.Size = New System.Drawing.Size(16, 16)
        Me.PictureBox2.TabIndex = 23
        Me.PictureBox2.TabStop = False
        '
        'LFechaDatos
        '
        Me.LFechaDatos.BackColor = System.Drawing.Color.Transparent
        Me.LFechaDatos.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.LFechaDatos.ForeColor = System.Drawing.Color.Blue
        Me.LFechaDatos.Image = CType(resources.GetObject("LFechaDatos.Image"), System.Drawing.Image)
        Me.LFechaDatos.ImageAlign = System.Drawing.ContentAlignment.TopLeft
        Me.LFechaDatos.Location = New System.Drawing.Point(343, 438)
        Me.LFechaDatos.Name = "LFechaDatos"
        Me.LFechaDatos.Size = New System.Drawing.Size(223, 22)
        Me.LFechaDatos.TabIndex = 22
        Me.LFechaDatos.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Lcomentarioprograma
        '
        Me.Lcomentarioprograma.BackColor = System.Drawing.Color.Transparent
        Me.Lcomentarioprograma.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Lcomentarioprograma.ForeColor = System.Drawing.Color.Blue
        Me.Lcomentarioprograma.Image = CType(resources.GetObject("Lcomentarioprograma.Image"), System.Drawing.Image)
        Me.Lcomentarioprograma.ImageAlign = System.Drawing.ContentAlignment.TopLeft
        Me.Lcomentarioprograma.Location = New System.Drawing.Point(342, 188)
        Me.Lcomentarioprograma.Name = "Lcomentarioprograma"
        Me.Lcomentarioprograma.Size = New System.Drawing.Size(223, 22)
        Me.Lcomentarioprograma.TabIndex = 21
        Me.Lcomentarioprograma.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.BackColor = System.Drawing.Color.Transparent
        Me.Label4.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.ForeColor = System.Drawing.Color.Black
        Me.Label4.Location = New System.Drawing.Point(340, 232)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(49, 16)
        Me.Label4.TabIndex = 20
        Me.Label4.Text = "Datos"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.BackColor = System.Drawing.Color.Transparent
        Me.Label3.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.ForeColor = System.Drawing.Color.Black
        Me.Label3.Location = New System.Drawing.Point(340, 11)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(84, 16)
        Me.Label3.TabIndex = 19
        Me.Label3.Text = "Programas"
        '
        'LinkLabel1
        '
        Me.LinkLabel1.BackColor = System.Drawing.Color.Transparent
        Me.LinkLabel1.Location = New System.Drawing.Point(426, 13)
        Me.LinkLabel1.Name = "LinkLabel1"
        Me.LinkLabel1.Size = New System.Drawing.Size(140, 13)
        Me.LinkLabel1.TabIndex = 18
        Me.LinkLabel1.TabStop = True
        Me.LinkLabel1.Text = "Ir a generador de programas"
        Me.LinkLabel1.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'LDatos
        '
        Me.LDatos.Activation = System.Windows.Forms.ItemActivation.OneClick
        Me.LDatos.AllowDrop = True
        Me.LDatos.BackColor = System.Drawing.Color.White
        Me.LDatos.BackgroundImage = CType(resources.GetObject("LDatos.BackgroundImage"), System.Drawing.Image)
        Me.LDatos.BackgroundImageTiled = True
        Me.LDatos.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.LDatos.ContextMenuStrip = Me.m_datos_borrar
        Me.LDatos.ForeColor = System.Drawing.Color.Blue
        Me.LDatos.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.None
        Me.LDatos.Location = New System.Drawing.Point(342, 251)
        Me.LDatos.MultiSelect = False
        Me.LDatos.Name = "LDatos"
        Me.LDatos.Size = New System.Drawing.Size(223, 182)
        Me.LDatos.SmallImageList = Me.ImageList1
        Me.LDatos.TabIndex = 16
        Me.LDatos.TileSize = New System.Drawing.Size(10, 10)
        Me.LDatos.UseCompatibleStateImageBehavior = False
        Me.LDatos.View = System.Windows.Forms.View.List
        '
        'm_datos_borrar
        '
        Me.m_datos_borrar.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.b_eliminar_datos})
        Me.m_datos_borrar.Name = "m_datos_borrar"
        Me.m_datos_borrar.Size = New System.Drawing.Size(118, 26)
        Me.m_datos_borrar.Text = "Eliminar"
        '
        'b_eliminar_datos
        '
        Me.b_eliminar_datos.Name = "b_eliminar_datos"
        Me.b_eliminar_datos.Size = New System.Drawing.Size(117, 22)
        Me.b_eliminar_datos.Text = "Eliminar"
        '
        'Lprogramas
        '
        Me.Lprogramas.AllowColumnReorder = True
        Me.Lprogramas.AllowDrop = True
        Me.Lprogramas.BackColor = System.Drawing.Color.White
        Me.Lprogramas.BackgroundImage = CType(resources.GetObject("Lprogramas.BackgroundImage"), System.Drawing.Image)
        Me.Lprogramas.BackgroundImageTiled = True
        Me.Lprogramas.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Lprogramas.ContextMenuStrip = Me.m_programas_borrar
        Me.Lprogramas.ForeColor = System.Drawing.Color.Blue
        Me.Lprogramas.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.None
        Me.Lprogramas.LargeImageList = Me.ImageList1
        Me.Lprogramas.Location = New System.Drawing.Point(342, 28)
        Me.Lprogramas.MultiSelect = False
        Me.Lprogramas.Name = "Lprogramas"
        Me.Lprogramas.Size = New System.Drawing.Size(223, 154)
        Me.Lprogramas.SmallImageList = Me.ImageList1
        Me.Lprogramas.TabIndex = 12
        Me.Lprogramas.TileSize = New System.Drawing.Size(10, 10)
        Me.Lprogramas.UseCompatibleStateImageBehavior = False
        Me.Lprogramas.View = System.Windows.Forms.View.List
        '
        'm_programas_borrar
        '
        Me.m_programas_borrar.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.EliminarToolStripMenuItem})
        Me.m_programas_borrar.Name = "m_programas_borrar"
        Me.m_programas_borrar.Size = New System.Drawing.Size(118, 26)
        '
        'EliminarToolStripMenuItem
        '
        Me.EliminarToolStripMenuItem.Name = "EliminarToolStripMenuItem"
        Me.EliminarToolStripMenuItem.Size = New System.Drawing.Size(117, 22)
        Me.EliminarToolStripMenuItem.Text = "Eliminar"
        '
        'b_enviar_datos
        '
        Me.b_enviar_datos.BackColor2 = System.Drawing.Color.FromArgb(CType(CType(129, Byte), Integer), CType(CType(169, Byte), Integer), CType(CType(226, Byte), Integer))
        Me.b_enviar_datos.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.b_enviar_datos.Cursor = System.Windows.Forms.Cursors.Hand
        Me.b_enviar_datos.ForeColor = System.Drawing.Color.Blue
        Me.b_enviar_datos.Image = CType(resources.GetObject("b_enviar_datos.Image"), System.Drawing.Image)
        Me.b_enviar_datos.Location = New System.Drawing.Point(17, 251)
        Me.b_enviar_datos.Name = "b_enviar_datos"
        Me.b_enviar_datos.Size = New System.Drawing.Size(309, 30)
        Me.b_enviar_datos.TabIndex = 11
        Me.b_enviar_datos.Text = "          Enviar programa y datos / Borrar datos del lector"
        Me.b_enviar_datos.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblOpciones
        '
        Me.lblOpciones.AutoSize = True
        Me.lblOpciones.BackColor = System.Drawing.Color.Transparent
        Me.lblOpciones.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblOpciones.ForeColor = System.Drawing.Color.Black
        Me.lblOpciones.Location = New System.Drawing.Point(17, 293)
        Me.lblOpciones.Name = "lblOpciones"
        Me.lblOpciones.Size = New System.Drawing.Size(74, 16)
        Me.lblOpciones.TabIndex = 10
        Me.lblOpciones.Text = "Opciones"
        '
        'b_borrar
        '
        Me.b_borrar.BackColor2 = System.Drawing.Color.FromArgb(CType(CType(129, Byte), Integer), CType(CType(169, Byte), Integer), CType(CType(226, Byte), Integer))
        Me.b_borrar.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.b_borrar.Cursor = System.Windows.Forms.Cursors.Hand
        Me.b_borrar.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.b_borrar.ForeColor = System.Drawing.Color.Blue
        Me.b_borrar.Image = CType(resources.GetObject("b_borrar.Image"), System.Drawing.Image)
        Me.b_borrar.Location = New System.Drawing.Point(17, 143)
        Me.b_borrar.Name = "b_borrar"
        Me.b_borrar.Size = New System.Drawing.Size(309, 30)
        Me.b_borrar.TabIndex = 9
        Me.b_borrar.Text = "          Enviar programa / Borrar datos del lector"
        Me.b_borrar.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.b_borrar.ToolTipActive = True
        '
        'b_abrir_carpeta_destino
        '
        Me.b_abrir_carpeta_destino.BackColor2 = System.Drawing.Color.FromArgb(CType(CType(129, Byte), Integer), CType(CType(169, Byte), Integer), CType(CType(226, Byte), Integer))
        Me.b_abrir_carpeta_destino.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.b_abrir_carpeta_destino.Cursor = System.Windows.Forms.Cursors.Hand
        Me.b_abrir_carpeta_destino.ForeColor = System.Drawing.Color.Blue
        Me.b_abrir_carpeta_destino.Image = CType(resources.GetObject("b_abrir_carpeta_destino.Image"), System.Drawing.Image)
        Me.b_abrir_carpeta_destino.Location = New System.Drawing.Point(17, 179)
        Me.b_abrir_carpeta_destino.Name = "b_abrir_carpeta_destino"
        Me.b_abrir_carpeta_destino.Size = New System.Drawing.Size(309, 30)
        Me.b_abrir_carpeta_destino.TabIndex = 5
        Me.b_abrir_carpeta_destino.Text = "          Abrir carpeta de datos"
        Me.b_abrir_carpeta_destino.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.b_abrir_carpeta_destino.ToolTipActive = True
        '
        'Label1
        '
        Me.Label1.BackColor = System.Drawing.Color.Transparent
        Me.Label1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label1.ForeColor = System.Drawing.Color.Blue
        Me.Label1.Image = CType(resources.GetObject("Label1.Image"), System.Drawing.Image)
        Me.Label1.ImageAlign = System.Drawing.ContentAlignment.TopLeft
        Me.Label1.Location = New System.Drawing.Point(17, 393)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(309, 67)
        Me.Label1.TabIndex = 3
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'b_carpeta_defecto
        '
        Me.b_carpeta_defecto.BackColor2 = System.Drawing.Color.FromArgb(CType(CType(129, Byte), Integer), CType(CType(169, Byte), Integer), CType(CType(226, Byte), Integer))
        Me.b_carpeta_defecto.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.b_carpeta_defecto.Cursor = System.Windows.Forms.Cursors.Hand
        Me.b_carpeta_defecto.ForeColor = System.Drawing.Color.Blue
        Me.b_carpeta_defecto.Image = CType(resources.GetObject("b_carpeta_defecto.Image"), System.Drawing.Image)
        Me.b_carpeta_defecto.Location = New System.Drawing.Point(17, 215)
        Me.b_carpeta_defecto.Name = "b_carpeta_defecto"
        Me.b_carpeta_defecto.Size = New System.Drawing.Size(309, 30)
        Me.b_carpeta_defecto.TabIndex = 2
        Me.b_carpeta_defecto.Text = "          Seleccionar carpeta de datos"
        Me.b_carpeta_defecto.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.b_carpeta_defecto.ToolTipActive = True
        '
        'abrir_txt_al_terminar
        '
        Me.abrir_txt_al_terminar.BackColor2 = System.Drawing.Color.FromArgb(CType(CType(129, Byte), Integer), CType(CType(169, Byte), Integer), CType(CType(226, Byte), Integer))
        Me.abrir_txt_al_terminar.BorderNormal = True
        Me.abrir_txt_al_terminar.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.abrir_txt_al_terminar.ButtonType = Lybra.Forms.Controls.HoverGradientButton.HoverButtonType.CheckBox
        Me.abrir_txt_al_terminar.Cursor = System.Windows.Forms.Cursors.Hand
        Me.abrir_txt_al_terminar.ForeColor = System.Drawing.Color.Blue
        Me.abrir_txt_al_terminar.Image = CType(resources.GetObject("abrir_txt_al_terminar.Image"), System.Drawing.Image)
        Me.abrir_txt_al_terminar.ImageSelected = CType(resources.GetObject("abrir_txt_al_terminar.ImageSelected"), System.Drawing.Image)
        Me.abrir_txt_al_terminar.Location = New System.Drawing.Point(17, 312)
        Me.abrir_txt_al_terminar.Name = "abrir_txt_al_terminar"
        Me.abrir_txt_al_terminar.Size = New System.Drawing.Size(309, 30)
        Me.abrir_txt_al_terminar.TabIndex = 1
        Me.abrir_txt_al_terminar.Text = "         Abrir fichero de datos al terminar"
        Me.abrir_txt_al_terminar.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'b_recibir_datos
        '
        Me.b_recibir_datos.BackColor2 = System.Drawing.Color.FromArgb(CType(CType(129, Byte), Integer), CType(CType(169, Byte), Integer), CType(CType(226, Byte), Integer))
        Me.b_recibir_datos.BorderNormal = True
        Me.b_recibir_datos.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.b_recibir_datos.Cursor = System.Windows.Forms.Cursors.Hand
        Me.b_recibir_datos.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.b_recibir_datos.ForeColor = System.Drawing.Color.Blue
        Me.b_recibir_datos.Image = CType(resources.GetObject("b_recibir_datos.Image"), System.Drawing.Image)
        Me.b_recibir_datos.Location = New System.Drawing.Point(17, 12)
        Me.b_recibir_datos.Name = "b_recibir_datos"
        Me.b_recibir_datos.Size = New System.Drawing.Size(309, 126)
        Me.b_recibir_datos.TabIndex = 0
        Me.b_recibir_datos.Text = "                  Recibir datos"
        Me.b_recibir_datos.ToolTipActive = True
        '
        'Form1
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(578, 482)
        Me.Controls.Add(Me.GradientPanelXP1)
        Me.DoubleBuffered = True
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.Name = "Form1"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Unitransfer"
        Me.GradientPanelXP1.ResumeLayout(False)
        Me.GradientPanelXP1.PerformLayout()
        CType(Me.PictureBox2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.m_datos_borrar.ResumeLayout(False)
        Me.m_programas_borrar.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

#End Region

End Class

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Form1
    Inherits System.Windows.Forms.Form

    Private components As System.ComponentModel.IContainer
    Friend WithEvents ImageList1 As System.Windows.Forms.ImageList
    Friend WithEvents FolderBrowserDialog1 As System.Windows.Forms.FolderBrowserDialog
    Friend WithEvents OpenFileDialog1 As System.Windows.Forms.OpenFileDialog
    Friend WithEvents lblActualizaDatos As System.Windows.Forms.LinkLabel
    Friend WithEvents permitir_conversiones As Lybra.Forms.Controls.HoverGradientButton
    Friend WithEvents PictureBox2 As System.Windows.Forms.PictureBox
    Friend WithEvents LFechaDatos As System.Windows.Forms.Label
    Friend WithEvents Lcomentarioprograma As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents LinkLabel1 As System.Windows.Forms.LinkLabel
    Friend WithEvents LDatos As System.Windows.Forms.ListView
    Friend WithEvents m_datos_borrar As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents b_eliminar_datos As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Lprogramas As System.Windows.Forms.ListView
    Friend WithEvents m_programas_borrar As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents EliminarToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents b_enviar_datos As Lybra.Forms.Controls.HoverGradientButton
    Friend WithEvents lblOpciones As System.Windows.Forms.Label
    Friend WithEvents b_borrar As Lybra.Forms.Controls.HoverGradientButton
    Friend WithEvents b_abrir_carpeta_destino As Lybra.Forms.Controls.HoverGradientButton

    ' Names of the converters that fit the selected data file (DetectarConversiones).
    Public lista_conversores As New List(Of String)
    Public clmConBusquedas As Integer
    Public So_Info As OperatingSystem

End Class

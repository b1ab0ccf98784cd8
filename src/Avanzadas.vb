' Designer-generated half of a Windows Forms dialog that declares its controls and disposes the
' component container. Most controls come in pairs, one for the principal source and one for the
' log source: a path text box with browse and clear buttons, a text panel with field and preview
' boxes, and a spreadsheet panel with option radios. Below the controls, private fields hold
' per-source parsing state, and one public string exposes a file name to callers.
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class Avanzadas
    Inherits System.Windows.Forms.Form

    'Form reemplaza a Dispose para limpiar la lista de componentes.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Runs only on an explicit Dispose call (disposing True), not on the finalizer path, and
        ' only if the container was created; components stays Nothing when the form holds no
        ' component that needs one.
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        ' Called on every path, after the container, so the base form still releases its child
        ' controls and window handle.
        MyBase.Dispose(disposing)
    End Sub

    'Requerido por el Diseñador de Windows Forms
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' WithEvents lets Handles clauses in the partial class's other code bind to these controls,
    ''' and assigning a new instance moves those handlers to it.
    ''' </summary>
    Friend WithEvents panelTablaPrincipal As Lybra.Forms.Controls.GradientPanelXP
    Friend WithEvents lblMensaje As System.Windows.Forms.Label
    Friend WithEvents cmdCancelar As Lybra.Forms.Controls.HoverGradientButton
    Friend WithEvents cmdAceptar As Lybra.Forms.Controls.HoverGradientButton
    Friend WithEvents lblTPrincipal As System.Windows.Forms.Label
    Friend WithEvents txtCampos As System.Windows.Forms.TextBox
    Friend WithEvents lblMuestra As System.Windows.Forms.Label
    Friend WithEvents txtPrevisualizacion As System.Windows.Forms.TextBox
    Friend WithEvents dlgAbrir As System.Windows.Forms.OpenFileDialog
    Friend WithEvents PanelTXT As System.Windows.Forms.Panel
    Friend WithEvents panelTablaLog As Lybra.Forms.Controls.GradientPanelXP
    Friend WithEvents lblLOG As System.Windows.Forms.Label
    Friend WithEvents PanelACeptar As Lybra.Forms.Controls.GradientPanelXP
    Friend WithEvents lblOrigenP As System.Windows.Forms.Label
    Friend WithEvents cmdExPrincipal As Lybra.Forms.Controls.HoverGradientButton
    Friend WithEvents txtRutaPrincipal As System.Windows.Forms.TextBox
    Friend WithEvents lblOrigenLog As System.Windows.Forms.Label
    Friend WithEvents cmdExaminarLog As Lybra.Forms.Controls.HoverGradientButton
    Friend WithEvents txtRutaLog As System.Windows.Forms.TextBox
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents lblIndicar As System.Windows.Forms.Label
    Friend WithEvents panelXLS As System.Windows.Forms.Panel
    Friend WithEvents CajaOpciones As System.Windows.Forms.GroupBox
    Friend WithEvents RadioMantener As System.Windows.Forms.RadioButton
    Friend WithEvents radioNuevo As System.Windows.Forms.RadioButton
    Friend WithEvents ChkA As System.Windows.Forms.CheckBox
    Friend WithEvents cmdNoPrincipal As Lybra.Forms.Controls.HoverGradientButton
    Friend WithEvents cmdNoLog As Lybra.Forms.Controls.HoverGradientButton
    Friend WithEvents PanelTXTLOG As System.Windows.Forms.Panel
    Friend WithEvents lblIndicarLog As System.Windows.Forms.Label
    Friend WithEvents txtCamposLOG As System.Windows.Forms.TextBox
    Friend WithEvents lblMuestraLog As System.Windows.Forms.Label
    Friend WithEvents txtPrevisualizacionLOG As System.Windows.Forms.TextBox
    Friend WithEvents PanelXlsLOG As System.Windows.Forms.Panel
    Friend WithEvents LogChkA As System.Windows.Forms.CheckBox
    Friend WithEvents cajaOpcionesLog As System.Windows.Forms.GroupBox
    Friend WithEvents RadioMantenerLOG As System.Windows.Forms.RadioButton
    Friend WithEvents RadioNoLog As System.Windows.Forms.RadioButton
    Friend WithEvents optCompleto As System.Windows.Forms.RadioButton
    Friend WithEvents optColumnas As System.Windows.Forms.RadioButton
    Friend WithEvents optCompletoLog As System.Windows.Forms.RadioButton
    Friend WithEvents optColumnasLog As System.Windows.Forms.RadioButton
    Friend WithEvents lblOpciones As System.Windows.Forms.Label
    Friend WithEvents lblOpcionesLog As System.Windows.Forms.Label

    ''' <summary>
    ''' fichero and FicheroCreado are private; FicheroFinal is the only Public field here, so code
    ''' outside the form can read it after the dialog closes.
    ''' </summary>
    Private fichero, FicheroCreado As String
    Public FicheroFinal As String
    ''' <summary>
    ''' Dim at class level makes these fields Private; the Integers start at 0 and the Strings and
    ''' arrays at Nothing until assigned.
    ''' </summary>
    Dim camposEnFichero As Integer 'Para guardar el numero de campos que tiene el fichero
    Dim ValorDelError As String
    Dim primeraLinea() As String
    Dim UltimaFila As Integer
    Dim UltimaColumna As String
    Dim ultimaFilatabla As Integer
    ''' <summary>
    ''' These Log-suffixed fields repeat primeraLinea, camposEnFichero, UltimaColumna and UltimaFila
    ''' for the log side, so each source keeps its own values.
    ''' </summary>
    Dim primeraLineaLOG() As String
    Dim camposEnFicheroLog As Integer
    Dim UltimaColumnaLog As String
    Dim UltimaFilaLog As Integer
    Dim columnasMarcadasLog As String
    Dim filaInicioLog As Integer
    Dim FilaInicioTabla As Integer

End Class

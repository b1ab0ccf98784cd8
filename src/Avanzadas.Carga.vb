' Sets up the advanced options form. On load it widens the form to hold a second table panel when
' the selected program's file turns the log on, centers the button panel and fills the labels and
' options with text from m.GetString. DetectarLOG reads that program file from the programas
' folder under the application directory. DetectarCLM judges a data file's layout from its first
' pipe-delimited line. getFicheroCreado gives the temporary file name built from fichero.
Imports System.IO
Partial Public Class Avanzadas
    Inherits System.Windows.Forms.Form

    Private Sub Avanzadas_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' The form is sized before PanelACeptar because the panel copies the form's width; with a
        ' log the form is twice the main panel's width, so both table panels fit side by side.
        If(DetectarLOG()) Then
            Me.Width = (panelTablaPrincipal.Width * 2)
        Else
            Me.Width = panelTablaPrincipal.Width
        End If

        PanelACeptar.Width = Me.Width
        Panel1.Left = (PanelACeptar.Width - Panel1.Width) / 2
        lblTPrincipal.Text = m.GetString("Tabla principal")
        lblLOG.Text = m.GetString("Tabla secundaria")
        lblOrigenP.Text = m.GetString("Origen")
        lblOrigenLog.Text = m.GetString("Origen")
        cmdExPrincipal.Text = m.GetString("Examinar")
        cmdExaminarLog.Text = m.GetString("Examinar")
        cmdAceptar.Text = m.GetString("Enviar")
        cmdCancelar.Text = m.GetString("Cancelar")
        ' The resource text holds literal \n sequences, which are turned here into real line
        ' breaks for the label.
        lblMensaje.Text = m.GetString("AvanInfoBorrado").Replace("\n", vbCrLf)
        optCompleto.Text = m.GetString("Enviar completo")
        optColumnas.Text = m.GetString("seleccionar columnas")
        lblOpciones.Text = m.GetString("Opciones formato")
        optCompletoLog.Text = m.GetString("Enviar completo")
        optColumnasLog.Text = m.GetString("seleccionar columnas")
        lblOpcionesLog.Text = m.GetString("Opciones formato")
        RadioMantener.Text = m.GetString("mantener formato")
        RadioMantenerLOG.Text = m.GetString("mantener formato")
        radioNuevo.Text = m.GetString("Formato nuevo")
        RadioNoLog.Text = m.GetString("Formato nuevo")
        lblMuestra.Text = m.GetString("Muestra primera linea")
        lblMuestraLog.Text = m.GetString("Muestra primera linea")
        cmdNoPrincipal.Text = m.GetString("NoTablaPrincipal")
        cmdNoLog.Text = m.GetString("NoTablaLog")

    End Sub
    ''' <summary>
    '''  esta funcion devuelve la variable fichero con un .tmp concatenado que es el fichero creado para procesar
    ''' </summary>
    Public Function getFicheroCreado() As String
        Return fichero & ".tmp"
    End Function
    Private Function DetectarLOG() As Boolean

        Dim SR As StreamReader
        ' The file name is the first selected item in Form1.Lprogramas, so an item must be
        ' selected before this form loads.
        SR = New StreamReader(AppDomain.CurrentDomain.BaseDirectory & "\programas\" & Form1.Lprogramas.SelectedItems(0).Text)
        ' If no line mentions LOG, the result stays unset, and a Boolean function then returns
        ' False.
        DetectarLOG = Nothing
        While Not SR.EndOfStream

            Dim l As String = SR.ReadLine

            If l.ToUpper.Contains("LOG") Then
                ' Only the first line containing LOG, in any case, decides. The flag is the text
                ' after the last underscore, so "Log_true" gives True and "LOG_1" gives False.
                Dim logg As String = l.Substring(l.LastIndexOf("_") + 1)

                If logg.ToUpper = "TRUE" Then

                    DetectarLOG = True
                    l = SR.ReadLine

                Else
                    DetectarLOG = False

                End If
                Exit While
            End If

        End While

        SR.Close()
        SR.Dispose()

    End Function
    Private Function DetectarCLM(ByVal fich As String) As Boolean

        Using SR As New StreamReader(fich)

            While Not SR.EndOfStream

                Dim linea As String = SR.ReadLine
                'SE DIVIDE LA LINEA EN UN ARRAY POR EL | Y SI EL LENGTH ES MENOR DE 2 NO TIENE MUCHO SENTIDO
                Dim supuestaCabecera() As String = linea.Replace("[", "").Replace("]", "").Split("|"c)
                ' Lines without a pipe are skipped, and the first line with one decides. A
                ' nine-field line whose second field fails both patterns lets the search go on. If
                ' the file runs out, the result is False.
                If supuestaCabecera.Length > 1 Then
                    If supuestaCabecera.Length = 9 Then
                        Dim prueba As New reg_ex

                        If prueba.MatchRegex(supuestaCabecera(1), "A(\d{22})") Or prueba.MatchRegex(supuestaCabecera(1), "\d{16}") Then
                            Return True
                        End If

                    Else

                        ' For example, "[x|y]" splits into two fields and returns False at once.
                        Return False
                    End If
                End If

            End While

        End Using

    End Function
End Class

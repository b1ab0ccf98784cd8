Imports System.IO

Partial Public Class conversiones
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' The window lists the converters that Form1 detected for the file selected in its LDatos.
    ''' </summary>
    Public Sub New(ByVal _padre As Form1)
        InitializeComponent()
        padre = _padre
        m = New MultiLenguaje(varios.idioma)
    End Sub

    ''' <summary>
    ''' Shows a result or progress message under the list, in the colour given (blue for success,
    ''' red for an error).
    ''' </summary>
    Public Sub escribe_mensaje(ByVal texto As String, ByVal color As Color)
        label1.ForeColor = color
        label1.Text = texto
        label1.Refresh()
    End Sub

    ''' <summary>
    ''' Converters that take any data file, or that no layout check offers, go first in the list.
    ''' </summary>
    Private Sub annade_conversores_genericos()
        L_conversores.Items.Add("Excel")
        L_conversores.Items.Add("Word")
        L_conversores.Items.Add("GARSANOR")
        L_conversores.Items.Add("GARSANOR (Bajas Corderos)")
        L_conversores.Items.Add("Dranolor")
        L_conversores.Items.Add("Exportar a HiD Centurion")
    End Sub

    ''' <summary>
    ''' The output name choice only applies to GARSANOR, so it is shown for that converter alone and
    ''' reset to the automatic name for the others.
    ''' </summary>
    Private Sub L_conversores_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles L_conversores.Click
        Dim conNombre As Boolean = L_conversores.SelectedItems.Count > 0 AndAlso L_conversores.SelectedItems(0).Text = "GARSANOR"
        If Not conNombre Then radioAuto.Checked = True
        radioAuto.Visible = conNombre
        radioCustom.Visible = conNombre
        txtNombre.Visible = conNombre
        ' The list moves under the name controls while they show, keeping its bottom edge.
        L_conversores.Height = L_conversores.Bottom - If(conNombre, txtNombre.Bottom + 6, 11)
        L_conversores.Top = If(conNombre, txtNombre.Bottom + 6, 11)
    End Sub

    Private Sub CorregirExploMelteNex()
        CorregirExploCalSerrat()
    End Sub

    ' CorregirRazaAragon reruns the plain or the log conversion by the key's ending.
    Private Sub correccionRazaAragon()
        CorregirRazaAragon()
    End Sub

    Private Sub ExportarWord(ByVal separador As String)
        Try
            Dim objWord As Object = CreateObject("Word.Application")
            objWord.Documents.Add()
            For Each linea As String In File.ReadAllLines(origen)
                objWord.Selection.TypeText(linea.Replace(";", separador) & vbCr)
            Next
            objWord.Visible = True
            escribe_mensaje("Proceso finalizado con éxito", Color.Blue)
        Catch ex As Exception
            escribe_mensaje(ex.Message, Color.Red)
        End Try
    End Sub

    Private Sub QuesosAllevel()
        Dim miQuesos As New QuesosQuadavel(Me, origen)
        If miQuesos.Convertir Then
            escribe_mensaje(miQuesos.ToString, Color.Blue)
        Else
            escribe_mensaje(miQuesos.ToString, Color.Red)
        End If
    End Sub

    Private Sub XlsISAGAN()
        Dim miIsagan As New ISAGAN(Me)
        ' Generar writes its own summary in label1; only the colour is set here.
        Try
            If miIsagan.Generar(origen) Then escribe_mensaje(label1.Text, Color.Blue)
        Catch ex As Exception
            escribe_mensaje(ex.Message, Color.Red)
        End Try
    End Sub

    Private Sub Elvizo()
        Dim miElvizo As New Elvizo(Me)
        Try
            Dim resultado As String = miElvizo.SepararTareas(origen)
            If resultado.StartsWith("OK:") Then
                escribe_mensaje(resultado.Substring(3), Color.Blue)
            Else
                escribe_mensaje(resultado, Color.Red)
            End If
        Catch ex As Exception
            escribe_mensaje(ex.Message, Color.Red)
        End Try
    End Sub

    Private Sub CITA_IVIA()
        Dim miCita As New CITA_IVIA(Me)
        If miCita.CrearArchivo(origen) Then
            escribe_mensaje(miCita.getMensaje, Color.Blue)
        Else
            escribe_mensaje(miCita.getMensaje, Color.Red)
        End If
    End Sub

    ''' <summary>
    ''' 0 Altas from the table, 1 Censo from the log beside it, 2 Censo from the log (if any) plus
    ''' the table, 3 Censo from the selected log itself.
    ''' </summary>
    Private Sub LaRioja(ByVal tipo As Integer)
        Dim log As String = RutaDelLog(origen)
        Dim miRioja As LaRioja
        Dim bRes As Boolean
        Try
            If tipo = 3 Then
                miRioja = New LaRioja(Me, "", origen)
            Else
                miRioja = New LaRioja(Me, origen, log)
            End If
            If tipo = 0 Then
                bRes = miRioja.generarAltas()
            Else
                bRes = miRioja.generarCensos(tipo = 2)
            End If
            If bRes Then escribe_mensaje(miRioja.toString, Color.Blue)
        Catch ex As Exception
            miErrorLaRioja = miRioja.getError
            escribe_mensaje(ex.Message, Color.Red)
            If miErrorLaRioja IsNot Nothing Then genera_controles_LaRioja(tipo)
        End Try
    End Sub

    ''' <summary>
    ''' The correction screen of genera_controles_SELBERIX for the value ErrorLaRioja points at;
    ''' Aceptar corrects the file and runs variant tipo again.
    ''' </summary>
    Private Sub genera_controles_LaRioja(ByVal tipo As Integer)
        Dim lbl As New Label With {.AutoSize = False, .BackColor = Color.Transparent, .ForeColor = Color.Blue, .TextAlign = ContentAlignment.TopCenter, .Text = "Introduce el valor correcto.", .Location = New Point(225, 70), .Width = 150, .Height = 40}
        Dim txt As New TextBox With {.Name = "txtLaRioja", .Location = New Point(255, 110), .Width = 80}
        Dim chkTodos As New CheckBox With {.Name = "chkLaRioja", .Text = "Aplicar a todos los registros con el mismo error.", .Checked = True, .BackColor = Color.Transparent, .ForeColor = Color.Blue, .AutoSize = False, .Width = 160, .Height = 30, .Location = New Point(225, 135)}
        Dim OK As New Lybra.Forms.Controls.HoverGradientButton With {.Name = "cmdAceptarLaRioja", .Text = "Aceptar", .Height = 30, .Width = 100, .ForeColor = Color.Blue, .BorderStyle = BorderStyle.FixedSingle, .Location = New Point(245, 165)}
        AddHandler OK.Click, Sub() aceptar_LaRioja_click(tipo, txt.Text, chkTodos.Checked)
        Me.GradientPanelXP1.Controls.AddRange({lbl, txt, chkTodos, OK})
        Me.Width = 400
    End Sub

    ' Clears the controls right of x 220, as aceptar_SELBERIX_click does, then corrects and reruns.
    Private Sub aceptar_LaRioja_click(ByVal tipo As Integer, ByVal nuevoValor As String, ByVal todos As Boolean)
        For i As Integer = Me.GradientPanelXP1.Controls.Count - 1 To 0 Step -1
            If Me.GradientPanelXP1.Controls.Item(i).Location.X > 220 Then Me.GradientPanelXP1.Controls.RemoveAt(i)
        Next
        Me.Width = 236
        If miErrorLaRioja.Corregir(nuevoValor, todos) Then LaRioja(tipo)
    End Sub

#Region "Aries"
    Private Sub galnetia()
        Dim miAries As New Aries(Me)
        Dim alerta As String = miAries.CrearFicheroRmtg(origen)
        If alerta.StartsWith("El proceso") Then
            escribe_mensaje(alerta, Color.Blue)
        Else
            escribe_mensaje(alerta, Color.Red)
            If alerta.Contains("fecha") Then
                tipoError = "Fechas_Aries"
            ElseIf alerta.Contains("usuario") Then
                tipoError = "Usuario_Aries"
            ElseIf alerta.Contains("explotación") Then
                tipoError = "Explo_Aries"
            ElseIf alerta.Contains("raza") Then
                tipoError = "Raza_Aries"
            End If
            Me.genera_controles_andalucia(False)
        End If
    End Sub

    Private Sub ariesTubo()
        Dim miAries As New AriesAND(Me)
        Dim alerta As String = miAries.CrearFicheroAries(origen)
        If alerta.StartsWith("El proceso") Then
            escribe_mensaje(alerta, Color.Blue)
        Else
            escribe_mensaje(alerta, Color.Red)
            If alerta.Contains("fecha") Then
                tipoError = "Fechas_Aries_AND"
            ElseIf alerta.Contains("explotación") Then
                tipoError = "Explo_Aries_AND"
            ElseIf alerta.Contains("raza") Then
                tipoError = "Raza_Aries_AND"
            End If
            Me.genera_controles_andalucia(False)
        End If
    End Sub
#End Region

#Region "CLM"
    ' The selected file, or with esLog the " log.txt" file beside it.
    Private Function OrigenCLM(ByVal esLog As Boolean) As String
        Return If(esLog, RutaDelLog(origen), origen)
    End Function

    ''' <summary>
    ''' esLog reads the " log.txt" file beside the selected one. An invalid holding opens its
    ''' correction; other errors are only shown.
    ''' </summary>
    Private Sub SaneamientoCLM(Optional ByVal esLog As Boolean = False)
        Dim miCLM As New CLM_Saneamiento(Me)
        Try
            escribe_mensaje(miCLM.generar(OrigenCLM(esLog), ClmConBusquedas), Color.Blue)
        Catch ex As Exception
            ErrorCLMS(ex.Message, esLog)
        End Try
    End Sub

    Private Sub SaneamientoCLMLOG()
        SaneamientoCLM(True)
    End Sub

    Private Sub PerdidasCLM(Optional ByVal esLog As Boolean = False)
        Dim miCLM As New CLM_Saneamiento(Me)
        Try
            escribe_mensaje(miCLM.InformePerdidas(OrigenCLM(esLog)), Color.Blue)
        Catch ex As Exception
            escribe_mensaje(ex.Message, Color.Red)
        End Try
    End Sub

    Private Sub PerdidasCLMLog()
        PerdidasCLM(True)
    End Sub

    Private Sub RecensoCLM(ByVal esLog As Boolean, ByVal conSaneamiento As Boolean, ByVal conID As Boolean)
        Dim miCLM As New CLM_Saneamiento(Me)
        Try
            escribe_mensaje(miCLM.Recenso(OrigenCLM(esLog), ClmConBusquedas, conSaneamiento, conID), Color.Blue)
        Catch ex As Exception
            ErrorCLMS(ex.Message, esLog)
        End Try
    End Sub

    Private Sub ErrorCLMS(ByVal mensaje As String, ByVal esLog As Boolean)
        escribe_mensaje(mensaje, Color.Red)
        If mensaje = "Explotación no válida" Then
            tipoError = If(esLog, "Explo_CLMSL", "Explo_CLMS")
        ElseIf mensaje = "Especie no válida" Then
            tipoError = "Especie_CLMR"
            miErrorCLM = New ErrorCLM(OrigenCLM(esLog), lineaError - 1, 6 + ClmConBusquedas, ErrorCLM.TipoErrorCLM.Especie, _Especie, If(esLog, ErrorCLM.TipoArchivoCLM.Log, ErrorCLM.TipoArchivoCLM.Table))
        Else
            Exit Sub
        End If
        genera_controles_andalucia(True)
    End Sub

    Private Sub SaneamientoCLM2(ByVal esLog As Boolean)
        Dim miCLM As New CLM_Saneamiento2(Me)
        Try
            escribe_mensaje(miCLM.generar(OrigenCLM(esLog)), Color.Blue)
        Catch ex As Exception
            ErrorCLMS2(miCLM, ex.Message)
        End Try
    End Sub

    Private Sub RecensoCLM2(ByVal esLog As Boolean, ByVal conSaneamiento As Boolean, ByVal conID As Boolean)
        Dim miCLM As New CLM_Saneamiento2(Me)
        Try
            escribe_mensaje(miCLM.Recenso(OrigenCLM(esLog), conSaneamiento, conID), Color.Blue)
        Catch ex As Exception
            ErrorCLMS2(miCLM, ex.Message)
        End Try
    End Sub

    Private Sub PerdidasCLM2(Optional ByVal esLog As Boolean = False)
        Dim miCLM As New CLM_Saneamiento2(Me)
        Try
            escribe_mensaje(miCLM.InformePerdidas(OrigenCLM(esLog)), Color.Blue)
        Catch ex As Exception
            escribe_mensaje(ex.Message, Color.Red)
        End Try
    End Sub

    Private Sub PerdidasCLM2Log()
        PerdidasCLM2(True)
    End Sub

    ''' <summary>
    ''' The converter keeps the located error; its kind picks the correction screen.
    ''' </summary>
    Private Sub ErrorCLMS2(ByVal miCLM As Object, ByVal mensaje As String)
        escribe_mensaje(mensaje, Color.Red)
        miErrorCLM = miCLM.getError
        If miErrorCLM Is Nothing Then Exit Sub
        Select Case miErrorCLM.gettipo
            Case ErrorCLM.TipoErrorCLM.Explotacion
                tipoError = "Explo_CLMS2"
            Case ErrorCLM.TipoErrorCLM.Especie
                tipoError = "Especie_CLMS2"
            Case ErrorCLM.TipoErrorCLM.Sexo
                tipoError = "Sexo_CLMS2"
            Case Else
                Exit Sub
        End Select
        genera_controles_andalucia(True)
    End Sub
#End Region

End Class

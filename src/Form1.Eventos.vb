Imports System.IO
Imports System.Text.RegularExpressions

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Data folder: settings.ini's [General] destino beside the exe, created when missing.
    ''' </summary>
    Private Function CarpetaDestino() As String
        Dim destino As String = iniaccess.INIRead(System.AppDomain.CurrentDomain.BaseDirectory() & "settings.ini", "General", "destino", My.Computer.FileSystem.SpecialDirectories.MyDocuments & "\Miveto\Unitransfer")
        If Not Directory.Exists(destino) Then Directory.CreateDirectory(destino)
        Return destino
    End Function

    Private Function CarpetaProgramas() As String
        Return System.AppDomain.CurrentDomain.BaseDirectory() & "programas"
    End Function

    ' Items carry the file name alone; callers rebuild the path as folder & "\" & item text.
    Private Sub LlenarLista(ByVal lista As ListView, ByVal carpeta As String)
        lista.Items.Clear()
        If Not Directory.Exists(carpeta) Then Exit Sub
        Dim ficheros() As String = Directory.GetFiles(carpeta)
        Array.Sort(ficheros)
        For Each fichero As String In ficheros
            lista.Items.Add(Path.GetFileName(fichero))
        Next
    End Sub

    Private Sub LlenarDatos()
        LlenarLista(LDatos, CarpetaDestino())
        LFechaDatos.Text = ""
    End Sub

    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        LlenarLista(Lprogramas, CarpetaProgramas())
        LlenarDatos()
    End Sub

    Private Sub lblActualizaDatos_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lblActualizaDatos.LinkClicked
        LlenarDatos()
    End Sub

    ' LFechaDatos shows the date of the selected data file.
    Private Sub LDatos_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LDatos.SelectedIndexChanged
        If LDatos.SelectedItems.Count > 0 Then
            LFechaDatos.Text = File.GetLastWriteTime(CarpetaDestino() & "\" & LDatos.SelectedItems(0).Text).ToString()
        Else
            LFechaDatos.Text = ""
        End If
    End Sub

    ''' <summary>
    ''' The reader's records go into one new file of the data folder, named after the date and time.
    ''' </summary>
    Private Sub b_recibir_datos_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles b_recibir_datos.Click
        Dim fichero As String = CarpetaDestino() & "\" & Now.ToString("yyyyMMdd_HHmmss") & ".txt"
        Dim lector As New Lector
        If lector.Recibir(fichero) Then
            LlenarDatos()
            If abrir_txt_al_terminar.Checked Then Process.Start(fichero)
        Else
            MsgBox("No hay datos en el lector.", MsgBoxStyle.Information, "Unitransfer")
        End If
    End Sub

    ''' <summary>
    ''' With a program selected, Avanzadas prepares the tables and the reader gets the program and
    ''' them (Avanzadas has already warned that the reader is erased). With no program but an Excel
    ''' data file selected, FormEnvioExcel turns it into text, which goes to the reader alone.
    ''' </summary>
    Private Sub b_enviar_datos_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles b_enviar_datos.Click
        Dim lector As New Lector
        If Lprogramas.SelectedItems.Count > 0 Then
            Dim avanzadas As New Avanzadas
            If avanzadas.ShowDialog() = Windows.Forms.DialogResult.OK Then
                ' FicheroFinal is the main table's path, then a space and the secondary table's path;
                ' it is split only before a space that starts a new full path.
                lector.Borrar()
                lector.Enviar(CarpetaProgramas() & "\" & Lprogramas.SelectedItems(0).Text, Regex.Split(avanzadas.FicheroFinal, " (?=[A-Za-z]:\\|\\\\|/)"))
            End If
        ElseIf LDatos.SelectedItems.Count > 0 AndAlso LDatos.SelectedItems(0).Text.ToUpper.Contains(".XLS") Then
            varios.RutaXls = CarpetaDestino() & "\" & LDatos.SelectedItems(0).Text
            Dim envio As New FormEnvioExcel(varios.RutaXls)
            If envio.ShowDialog() = Windows.Forms.DialogResult.OK Then
                lector.Borrar()
                lector.Enviar(Nothing, New String() {varios.RutaXls})
            End If
        End If
    End Sub

    ''' <summary>
    ''' After the warning, the reader is erased and gets the selected program, if any.
    ''' </summary>
    Private Sub b_borrar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles b_borrar.Click
        Dim adver As New AdverBorrarFichero
        If adver.ShowDialog() = Windows.Forms.DialogResult.OK Then
            Dim lector As New Lector
            lector.Borrar()
            If Lprogramas.SelectedItems.Count > 0 Then lector.Enviar(CarpetaProgramas() & "\" & Lprogramas.SelectedItems(0).Text, New String() {})
        End If
    End Sub

    Private Sub b_carpeta_defecto_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles b_carpeta_defecto.Click
        If FolderBrowserDialog1.ShowDialog() = Windows.Forms.DialogResult.OK Then
            iniaccess.INIWrite(System.AppDomain.CurrentDomain.BaseDirectory() & "settings.ini", "General", "destino", FolderBrowserDialog1.SelectedPath)
            LlenarDatos()
        End If
    End Sub

    Private Sub b_abrir_carpeta_destino_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles b_abrir_carpeta_destino.Click
        Process.Start(CarpetaDestino())
    End Sub

    Private Sub b_eliminar_datos_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles b_eliminar_datos.Click
        If LDatos.SelectedItems.Count = 0 Then Exit Sub
        Dim adver As New AdverBorrarFichero
        If adver.ShowDialog() = Windows.Forms.DialogResult.OK Then
            File.Delete(CarpetaDestino() & "\" & LDatos.SelectedItems(0).Text)
            LlenarDatos()
        End If
    End Sub

    Private Sub EliminarToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles EliminarToolStripMenuItem.Click
        If Lprogramas.SelectedItems.Count = 0 Then Exit Sub
        Dim adver As New AdverBorrarFichero
        If adver.ShowDialog() = Windows.Forms.DialogResult.OK Then
            File.Delete(CarpetaProgramas() & "\" & Lprogramas.SelectedItems(0).Text)
            LlenarLista(Lprogramas, CarpetaProgramas())
        End If
    End Sub

    Private Sub GradientPanelXP1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles GradientPanelXP1.Click

    End Sub

    Private Sub Label1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Label1.Click

    End Sub

End Class

' These routines fix one field of a semicolon-separated data file after a validation error, taking
' the new value the user typed or picked on this form. Each one first strips its input controls
' from the form and from GradientPanelXP1 and narrows the window to 226 pixels. The species and
' sex fixes read the whole file from miErrorCLM.getarchivo into memory, change field 8 or field 6,
' rewrite the file and ask the user to start again. The farm-code fixes stream origen line by line
' into a ".tmp" file beside it, swap that file in, clear tipoError and rerun Extremadura,
' MadridRIIA or MadridGenotipado. They rely on shared form state: tipoError, miErrorCLM, the
' 1-based lineaError, _Especie, _Explotacion and origen.
Imports System.IO

Partial Public Class conversiones
    Inherits System.Windows.Forms.Form

    Private Sub CorregirEspecieCLMS2()

        ' Only the first character of this upper-cased text is written to the file (for example
        ' "oveja" gives "O"), so Chars(0) needs at least one character in the combo box.
        Dim especie As String = cmbRazas.Text.ToUpper

        Me.Controls.Remove(cmbRazas)
        Me.Controls.Remove(Etiqueta)
        Me.Controls.Remove(aceptar)
        GradientPanelXP1.Controls.Remove(chkTodos)
        GradientPanelXP1.Controls.Remove(txtDNI)
        GradientPanelXP1.Controls.Remove(Etiqueta)
        GradientPanelXP1.Controls.Remove(aceptar)
        Me.Width = 226
        Me.Update()

        Dim archivo As String

        ' The path is set only for the Especie_CLMS2 error type, so this method relies on being
        ' called in that state.
        If tipoError = "Especie_CLMS2" Then archivo = miErrorCLM.getarchivo

        Dim strLista As String() = File.ReadAllLines(archivo)
        ' When chkTodos was never created, only the line that raised the error is changed.
        If Not chkTodos Is Nothing Then
            If chkTodos.Checked = True Then
                ' All-lines mode replaces field 8 on every line where it equals _Especie, and
                ' every line is rebuilt even if nothing changed.
                For i As Integer = 0 To strLista.Length - 1
                    Dim strs() As String
                    strs = strLista(i).Split(";")
                    If strs(8) = _Especie Then strs(8) = especie.Chars(0)
                    strLista(i) = ""
                    ' The last split element is skipped and each field gets a trailing ";". For
                    ' example, "a;b;" splits into "a", "b", "" and comes back as "a;b;".
                    For j As Integer = 0 To strs.Length - 2
                        strLista(i) &= strs(j) & ";"
                    Next
                Next
            Else
                Dim strs() As String
                ' lineaError counts from 1, so 1 is subtracted to get the array index.
                strs = strLista(lineaError - 1).Split(";")
                strs(8) = especie.Chars(0)
                Dim linea As String = ""
                For Each elemento In strs
                    linea &= elemento & ";"
                Next
                ' Every element is joined here and only the final ";" is removed. For example,
                ' "a;b;" becomes "a;b;;" and then "a;b;" again, so both branches keep the same
                ' line layout.
                strLista(lineaError - 1) = linea.Remove(linea.Length - 1)
            End If
        Else
            Dim strs() As String
            strs = strLista(lineaError - 1).Split(";")
            strs(8) = especie.Chars(0)
            Dim linea As String = ""
            For Each elemento In strs
                linea &= elemento & ";"
            Next
            strLista(lineaError - 1) = linea.Remove(linea.Length - 1)
        End If

        ' The whole file is already held in strLista, so it can be deleted and written again from
        ' memory.
        File.Delete(archivo)
        File.WriteAllLines(archivo, strLista)
        escribe_mensaje("Se ha corregido el archivo. Inicie de nuevo el proceso...", Color.Blue)

    End Sub
    ''' <summary>
    ''' This works like the species fix but writes field 6 and removes controls only from
    ''' GradientPanelXP1.
    ''' </summary>
    Private Sub CorregirSexoCLMS2()

        Dim sexo As String = cmbRazas.Text.ToUpper
        GradientPanelXP1.Controls.Remove(cmbRazas)
        GradientPanelXP1.Controls.Remove(chkTodos)
        GradientPanelXP1.Controls.Remove(txtDNI)
        GradientPanelXP1.Controls.Remove(Etiqueta)
        GradientPanelXP1.Controls.Remove(aceptar)
        Me.Width = 226
        Me.Update()

        ' The sex fix edits the file that holds the error.
        Dim archivo As String = miErrorCLM.getarchivo
        Dim strLista As String() = File.ReadAllLines(archivo)
        If Not chkTodos Is Nothing Then
            If chkTodos.Checked = True Then
                For i As Integer = 0 To strLista.Length - 1
                    Dim strs() As String
                    strs = strLista(i).Split(";")
                    ' All-lines mode replaces field 6 wherever it equals _Especie.
                    If strs(6) = _Especie Then strs(6) = sexo.Chars(0)
                    strLista(i) = ""
                    For j As Integer = 0 To strs.Length - 2
                        strLista(i) &= strs(j) & ";"
                    Next
                Next
            Else
                Dim strs() As String
                strs = strLista(lineaError - 1).Split(";")
                strs(6) = sexo.Chars(0)
                Dim linea As String = ""
                For Each elemento In strs
                    linea &= elemento & ";"
                Next
                strLista(lineaError - 1) = linea.Remove(linea.Length - 1)
            End If
        Else
            Dim strs() As String
            strs = strLista(lineaError - 1).Split(";")
            strs(6) = sexo.Chars(0)
            Dim linea As String = ""
            For Each elemento In strs
                linea &= elemento & ";"
            Next
            strLista(lineaError - 1) = linea.Remove(linea.Length - 1)
        End If

        File.Delete(archivo)
        File.WriteAllLines(archivo, strLista)
        escribe_mensaje("Se ha corregido el archivo. Inicie de nuevo el proceso...", Color.Blue)

    End Sub

    Private Sub CorregirExplotacionEXT()
        Dim explotacion As String = txtDNI.Text.Trim.ToUpper()

        ' The controls are removed from both containers so they disappear whichever one holds
        ' them. The objects still exist, so txtDNI.Text can still be read below.
        Me.Controls.Remove(txtDNI)
        Me.Controls.Remove(Etiqueta)
        Me.Controls.Remove(aceptar)
        GradientPanelXP1.Controls.Remove(txtDNI)
        GradientPanelXP1.Controls.Remove(Etiqueta)
        GradientPanelXP1.Controls.Remove(aceptar)
        Me.Width = 226
        Me.Update()

        ' The trimmed code must be exactly 9 characters. If it is not, the file is left untouched
        ' and the method stops early.
        If txtDNI.Text.Trim.Length <> 9 Then
            escribe_mensaje("La explotación introducida no es válida", Color.Red)
            genera_controles_andalucia(False)
            Exit Sub
        End If

        ' The corrected copy goes to origen & ".tmp", so origen is only replaced once the whole
        ' file has been read.
        Dim SR As New StreamReader(origen)
        Dim SW As New StreamWriter(origen & ".tmp")

        Try
            Do While Not SR.EndOfStream
                Dim strs() As String
                strs = SR.ReadLine.Split(";")
                Dim linea As String = ""
                ' Field 1 is replaced on every line where it equals _Explotacion. The rebuild
                ' below drops the last split element, as in the in-memory fixes.
                If strs(1) = _Explotacion Then strs(1) = explotacion
                For i As Integer = 0 To strs.Length - 2
                    linea &= strs(i) & ";"
                Next
                SW.WriteLine(linea)
            Loop

        Finally
            ' Both streams are closed in Finally so the file handles are released before the
            ' Delete and Rename below.
            SR.Close()
            SW.Close()
        End Try

        File.Delete(origen)
        ' Rename fails if the target path already exists, which is why origen is deleted first.
        Rename(origen & ".tmp", origen)
        ' tipoError is cleared so the rerun below starts without the old error.
        tipoError = ""
        escribe_mensaje("Se ha corregido el archivo. Se va a iniciar de nuevo el proceso...", Color.Blue)

        Extremadura()

    End Sub

#Region "Corrige error en Madrid"

    ''' <summary>
    ''' This is the RIIA variant: the code must be 12 characters, field 2 is replaced, and
    ''' MadridRIIA runs afterwards.
    ''' </summary>
    Private Sub CorregirExplotacionRIIA()
        Dim explotacion As String = txtDNI.Text.Trim.ToUpper()

        Me.Controls.Remove(txtDNI)
        Me.Controls.Remove(Etiqueta)
        Me.Controls.Remove(aceptar)
        GradientPanelXP1.Controls.Remove(txtDNI)
        GradientPanelXP1.Controls.Remove(Etiqueta)
        GradientPanelXP1.Controls.Remove(aceptar)
        Me.Width = 226
        Me.Update()

        If txtDNI.Text.Trim.Length <> 12 Then
            escribe_mensaje("La explotación introducida no es válida.", Color.Red)
            genera_controles_andalucia(False)
            Exit Sub
        End If

        Dim SR As New StreamReader(origen)
        Dim SW As New StreamWriter(origen & ".tmp")

        Try
            Do While Not SR.EndOfStream
                Dim strs() As String
                strs = SR.ReadLine.Split(";")
                Dim linea As String = ""
                ' Field 2 is replaced wherever it equals _Explotacion.
                If strs(2) = _Explotacion Then strs(2) = explotacion
                For i As Integer = 0 To strs.Length - 2
                    linea &= strs(i) & ";"
                Next
                SW.WriteLine(linea)
            Loop
        Finally
            SR.Close()
            SW.Close()
        End Try

        File.Delete(origen)
        Rename(origen & ".tmp", origen)
        tipoError = ""
        escribe_mensaje("Se ha corregido el archivo. Se va a iniciar de nuevo el proceso...", Color.Blue)

        MadridRIIA()

    End Sub
    ''' <summary>
    ''' This is the genotyping variant: the code must be 12 characters, field 4 is replaced, and
    ''' MadridGenotipado runs afterwards.
    ''' </summary>
    Private Sub CorregirExplotaciongenotiapdo()
        Dim explotacion As String = txtDNI.Text.Trim.ToUpper()

        Me.Controls.Remove(txtDNI)
        Me.Controls.Remove(Etiqueta)
        Me.Controls.Remove(aceptar)
        GradientPanelXP1.Controls.Remove(txtDNI)
        GradientPanelXP1.Controls.Remove(Etiqueta)
        GradientPanelXP1.Controls.Remove(aceptar)
        Me.Width = 226
        Me.Update()

        If txtDNI.Text.Trim.Length <> 12 Then
            escribe_mensaje("La explotación introducida no es válida.", Color.Red)
            genera_controles_andalucia(False)
            Exit Sub
        End If

        Dim SR As New StreamReader(origen)
        Dim SW As New StreamWriter(origen & ".tmp")

        Try
            Do While Not SR.EndOfStream
                Dim strs() As String
                strs = SR.ReadLine.Split(";")
                Dim linea As String = ""
                ' Field 4 is replaced wherever it equals _Explotacion.
                If strs(4) = _Explotacion Then strs(4) = explotacion
                For i As Integer = 0 To strs.Length - 2
                    linea &= strs(i) & ";"
                Next
                SW.WriteLine(linea)
            Loop
        Finally
            SR.Close()
            SW.Close()
        End Try

        ' The temporary copy is swapped in only after both streams are closed.
        File.Delete(origen)
        Rename(origen & ".tmp", origen)
        tipoError = ""
        escribe_mensaje("Se ha corregido el archivo. Se va a iniciar de nuevo el proceso...", Color.Blue)

        MadridGenotipado()

    End Sub

#End Region

End Class

' Runs the form's conversions, one routine per converter. Most routines build a converter object,
' passing it the form and either the selected input path in origen or its companion log from
' RutaDelLog. Each then calls one operation and reports the converter's own text through
' escribe_mensaje, in blue when the call returns True and red otherwise. FiveStars and the
' Selberix error path add controls to GradientPanelXP1 at run time. The field miErrorSELBERIX
' links a failed Selberix run, genera_controles_SELBERIX and aceptar_SELBERIX_click, so the
' correction controls must be built before their Aceptar button can apply a fix. Aries6 and
' CabecerasGenGestion rewrite files themselves before handing them on or saving them.
Imports System.IO
Imports Lybra.Forms.Controls

Partial Public Class conversiones
    Inherits Form

    Public Sub ScrapieCLM()
    ' The converter gets the form and the input path at construction, so Convertir takes no
    ' arguments and ToString carries its result text for either colour.
    Dim miScrapie As New ScrapieCLM(Me, origen)

        If miScrapie.Convertir Then
            escribe_mensaje(miScrapie.ToString, Color.Blue)
        Else
            escribe_mensaje(miScrapie.ToString, Color.Red)
        End If
    End Sub

    ''' <summary>
    ''' tipo picks the CLM_Saneamiento4 operation and esLog picks between the input file and its
    ''' log; for the Recenso variants the two Boolean arguments are the only difference between
    ''' cases.
    ''' </summary>
    Private Sub CLMSaneamiento4(ByVal tipo As TipoCLM, ByVal esLog As Boolean)
    Dim miCLM As CLM_Saneamiento4
    Dim bRes As Boolean
    ' Kept separate from origen so that the form's selected path is never changed by the log
    ' substitution.
    Dim origenCLM As String = origen

        If esLog Then
            ' "a.txt" (or "a.TXT") becomes "a log.txt".
            origenCLM = RutaDelLog(origen)
        End If

        miCLM = New CLM_Saneamiento4(Me, origenCLM)

        ' When the operation throws, bRes is still False, so ErrorCLMS2 is the only report and the
        ' blue message below is skipped.
        Try
        Select Case tipo
        Case TipoCLM.Saneamiento
            bRes = miCLM.Saneamiento()
        Case TipoCLM.Recenso
            ' Recenso's second and third arguments are set by the tipo name: Saneamiento in the
            ' name sets the first flag and ID sets the second, e.g. RecensoSaneamientoID passes
            ' True, True.
            bRes = miCLM.Recenso(origenCLM, False, False)
        Case TipoCLM.RecensoSaneamiento
                bRes = miCLM.Recenso(origenCLM, True, False)
            Case TipoCLM.RecensoSaneamientoID
                bRes = miCLM.Recenso(origenCLM, True, True)
            Case TipoCLM.RecensoID
                bRes = miCLM.Recenso(origenCLM, False, True)
            Case TipoCLM.Perdidas
                bRes = miCLM.InformePerdidas(origenCLM)
        End Select
        Catch ex As Exception
            ErrorCLMS2(miCLM, ex.Message)
        End Try

        ' Only success is shown here; a False return without an exception, or a tipo matching no
        ' case, ends with no message at all.
        If bRes Then
            escribe_mensaje(miCLM.ToString, Color.Blue)
        End If
    End Sub

    ''' <summary>
    ''' log chooses whether LecturaContinua reads the selected file or the log derived from it; the
    ''' result text comes from getMensaje in both outcomes.
    ''' </summary>
    Private Sub ExtremaduraContinua(ByVal log As Boolean)
    Dim miExtremadura As Extremadura
    Dim Ruta As String = origen

        If log Then
            Ruta = RutaDelLog(origen)
        End If

        miExtremadura = New Extremadura(Me)

        If miExtremadura.LecturaContinua(Ruta) Then
            escribe_mensaje(miExtremadura.getMensaje, Color.Blue)
        Else
            escribe_mensaje(miExtremadura.getMensaje, Color.Red)
        End If
    End Sub

    ''' <summary>
    ''' Reads the input lines and gathers the distinct second-field numbers, then shows a scrolling
    ''' panel of checkboxes and two buttons beside L_conversores for the user to pick from.
    ''' </summary>
    Public Sub FiveStars()
    Dim contenidoFichero() As String = File.ReadAllLines(origen)
    Dim listaCuadrillas As New List(Of Integer)
    Dim flwPanel As FlowLayoutPanel
    Dim Cuadrilla As CheckBox
    Dim btnOK As HoverGradientButton
    Dim btnCancel As HoverGradientButton

        For Each linea As String In contenidoFichero
            If linea = "" Then
            Else
                ' Only lines with exactly three fields count, so "a;5;b" qualifies while "a;5;b;"
                ' splits into four and is skipped.
                If linea.Split(";").Length = 3 Then
                    ' The second field is turned into an Integer by implicit conversion for both
                    ' the check and the add, so it has to hold a number; "5" and "05" become the
                    ' same entry.
                    If Not listaCuadrillas.Contains(linea.Split(";")(1)) Then
                        listaCuadrillas.Add(linea.Split(";")(1))
                    End If
                End If
            End If
        Next

        flwPanel = New FlowLayoutPanel
        With flwPanel
            .Height = L_conversores.Height
            .Top = L_conversores.Top
            ' The panel sits 5 pixels right of L_conversores with the same size; with Left 10 and
            ' Width 200 it starts at 215.
            .Left = L_conversores.Left + L_conversores.Width + 5
            .Width = L_conversores.Width
            .BorderStyle = BorderStyle.FixedSingle
            .BackColor = Color.Transparent
            .FlowDirection = FlowDirection.TopDown
            .AutoScroll = True
            .Name = "FlwFiveStar"
            ' The form is widened to fit the panel plus 30 pixels of margin: with the numbers
            ' above, 10 + 200 + 200 + 30 gives a width of 440.
            Me.Width = L_conversores.Left + L_conversores.Width + .Width + 30
            .Visible = True
            Me.GradientPanelXP1.Controls.Add(flwPanel)
        End With

        ' Sorting happens after collection, so the checkboxes come out in ascending numeric order
        ' whatever the file order was.
        listaCuadrillas.Sort()
        Cuadrilla = New CheckBox With {
            .Text = "All",
            .Visible = True,
            .AutoSize = True
        }
        flwPanel.Controls.Add(Cuadrilla)

        ' The "All" box uses the same CheckedChanged handler as the numbered boxes.
        AddHandler Cuadrilla.CheckedChanged, AddressOf chkAllin_CheckedChanged
        For Each numCuadrilla As Integer In listaCuadrillas
            Dim chkCuadrilla As New CheckBox With {
                                                .Text = numCuadrilla.ToString("00"),
                                                .Visible = True,
                                                .AutoSize = True
                                         }
            AddHandler chkCuadrilla.CheckedChanged, AddressOf chkAllin_CheckedChanged
            flwPanel.Controls.Add(chkCuadrilla)
        Next

        btnOK = New HoverGradientButton
        With btnOK
            .Text = "Create file"
            .Name = "fvCMD"
            .Top = Me.label1.Top
            .Left = flwPanel.Left
            .Width = flwPanel.Width
            .Height = 26
            .BackColor1 = GradientPanelXP1.BackColor1
            .BackColor2 = GradientPanelXP1.BackColor2
            .ForeColor = Color.Blue
            .BorderStyle = BorderStyle.FixedSingle

            ' Both buttons are sent to FiveStarClick; only their Names, "fvCMD" here and
            ' "fvCancelar" below, set them apart.
            AddHandler btnOK.Click, AddressOf FiveStarClick
            Me.GradientPanelXP1.Controls.Add(btnOK)
        End With

        btnCancel = New HoverGradientButton
        With btnCancel
            .Text = "Cancel"
            .Name = "fvCancelar"
            ' 33 pixels is the 26-pixel button height plus a 7-pixel gap, so Cancel stacks just
            ' under "Create file".
            .Top = Me.label1.Top + 33
            .Left = flwPanel.Left
            .Width = flwPanel.Width
            .Height = 26
            .BackColor1 = GradientPanelXP1.BackColor1
            .BackColor2 = GradientPanelXP1.BackColor2
            .ForeColor = Color.Blue
            .BorderStyle = BorderStyle.FixedSingle

            AddHandler btnCancel.Click, AddressOf FiveStarClick
            Me.GradientPanelXP1.Controls.Add(btnCancel)
        End With

    End Sub

#Region "Selberix"
    ''' <summary>
    ''' Builds the Partos output from the log file, accepting either the log itself or the main file
    ''' as the selection.
    ''' </summary>
    Private Sub SelberixGanaderosPartos()
    Dim archivoLog As String

        ' The test ignores case, so "x log.txt" or "X LOG.TXT" is used as is, while "x.txt" is
        ' mapped to its log through RutaDelLog.
        If origen.ToUpper.EndsWith(" LOG.TXT") Then
            archivoLog = origen
        Else
            archivoLog = RutaDelLog(origen)
        End If

        Try
            Dim miSelberix As New SELBERIX(Me)

            If miSelberix.Partos(archivoLog) Then
                escribe_mensaje(miSelberix.getMensaje(), Color.Blue)
            Else
                escribe_mensaje(miSelberix.getMensaje(), Color.Red)
            End If
        Catch ex As Exception
            ' Unlike the Tecnicos routines, an exception here is only shown as text; no correction
            ' controls are offered.
            escribe_mensaje(ex.Message, Color.Red)
        End Try
    End Sub

    ''' <summary>
    ''' Creates the Aries file from the selection; on an exception it may hand off to the correction
    ''' panel.
    ''' </summary>
    Private Sub SelberixTecnicosAries()
    Dim miSelberix As New SELBERIX(Me)

        Try
            If miSelberix.CrearArchivoAries(origen) Then
                escribe_mensaje(miSelberix.getMensaje(), Color.Blue)
            Else
                escribe_mensaje(miSelberix.getMensaje(), Color.Red)
            End If
        Catch ex As Exception
            ' getError is read only after a failure. The correction controls are built only when
            ' the converter recorded an error it can fix. The field keeps it for
            ' aceptar_SELBERIX_click.
            miErrorSELBERIX = miSelberix.getError
            escribe_mensaje(ex.Message, Color.Red)
            If miErrorSELBERIX IsNot Nothing Then genera_controles_SELBERIX()
        End Try
    End Sub

    ''' <summary>
    ''' Click handler for the Aceptar button of the correction panel: it reads the corrected value
    ''' and the "apply to all" choice, removes the panel, and asks the stored error to correct the
    ''' file.
    ''' </summary>
    Private Sub aceptar_SELBERIX_click(ByVal sender As Object, ByVal e As EventArgs)
    Dim nuevoValor As String
    Dim todos As Boolean = False

        Select Case miErrorSELBERIX.getTipo
            Case ErrorSELBERIX.tipoError.DNI
                ' The loop runs backwards because controls are removed while it goes; counting
                ' down keeps the indexes of the controls still to be visited valid.
                For i As Integer = Me.GradientPanelXP1.Controls.Count - 1 To 0 Step -1
                    Dim Ctrl As Control = Me.GradientPanelXP1.Controls.Item(i)
                    If Ctrl.Name = "txtSELBERIX" Then
                        nuevoValor = Ctrl.Text
                    ElseIf Ctrl.Name = "chkSELBERIX" Then
                        Dim chk As CheckBox = DirectCast(Ctrl, CheckBox)
                        todos = chk.Checked
                    End If
                    ' All correction controls from genera_controles_SELBERIX sit at x 225 or more,
                    ' so this test clears them, including the label that has no name, and leaves
                    ' the original layout alone.
                    If Ctrl.Location.X > 220 Then
                        Me.GradientPanelXP1.Controls.Remove(Ctrl)
                    End If
                Next

            ' Same steps as the DNI case, since both read their value from the txtSELBERIX text
            ' box.
            Case ErrorSELBERIX.tipoError.Explotacion
                For i As Integer = Me.GradientPanelXP1.Controls.Count - 1 To 0 Step -1
                    Dim Ctrl As Control = Me.GradientPanelXP1.Controls.Item(i)
                    If Ctrl.Name = "txtSELBERIX" Then
                        nuevoValor = Ctrl.Text
                    ElseIf Ctrl.Name = "chkSELBERIX" Then
                        Dim chk As CheckBox = DirectCast(Ctrl, CheckBox)
                        todos = chk.Checked
                    End If
                    If Ctrl.Location.X > 220 Then
                        Me.GradientPanelXP1.Controls.Remove(Ctrl)
                    End If
                Next

            Case ErrorSELBERIX.tipoError.FechaNacimiento
                For i As Integer = Me.GradientPanelXP1.Controls.Count - 1 To 0 Step -1
                    Dim Ctrl As Control = Me.GradientPanelXP1.Controls.Item(i)
                    If Ctrl.Name = "dtSELBERIX" Then
                        Dim dt As DateTimePicker = DirectCast(Ctrl, DateTimePicker)
                        ' The chosen date is passed to Corregir as text in day/month/year form,
                        ' e.g. "07/03/…" for the seventh of March.
                        nuevoValor = dt.Value.ToString("dd/MM/yyyy")
                    ElseIf Ctrl.Name = "chkSELBERIX" Then
                        Dim chk As CheckBox = DirectCast(Ctrl, CheckBox)
                        todos = chk.Checked
                    End If
                    If Ctrl.Location.X > 220 Then
                        Me.GradientPanelXP1.Controls.Remove(Ctrl)
                    End If
                Next
        End Select

        ' Shrinks the form back after genera_controles_SELBERIX widened it to 400 to show the
        ' correction panel.
        Me.Width = 236

        ' A fixed file is not reprocessed here; the message asks the user to start the conversion
        ' again.
        If miErrorSELBERIX.Corregir(nuevoValor, todos) Then
            escribe_mensaje("Archivo corregido." & vbCrLf & "Por favor, reinicie el proceso.", Color.Blue)
        End If

    End Sub

    ''' <summary>
    ''' Builds a prompt, an input control, an "apply to all" checkbox (checked by default) and an
    ''' Aceptar button, chosen by the type of the stored SELBERIX error, then widens the form to
    ''' show them.
    ''' </summary>
    Private Sub genera_controles_SELBERIX()
    Dim mensaje As String = ""
    Dim lbl As New Label With {.Name = "lblSELBERIX"}
        ' The Label built on the line above is replaced here, so the label added to the panel has
        ' no Name.
        lbl = New Label With {.AutoSize = False, .BackColor = Color.Transparent, .ForeColor = Color.Blue, .TextAlign = ContentAlignment.TopCenter}
    Dim OK As New HoverGradientButton
    Dim chkTodos As New CheckBox

        With OK
            .Name = "cmdAceptarSELBERIX"
            .Text = "Aceptar"
            .Height = 30
            .Width = 100
            .ForeColor = Color.Blue
            .BorderStyle = BorderStyle.FixedSingle

            ' aceptar_SELBERIX_click finds the controls again by the names set here and in the
            ' cases below, so those names have to stay the same in both places.
            AddHandler .Click, AddressOf aceptar_SELBERIX_click
        End With

        With chkTodos
            .Name = "chkSELBERIX"
            .Text = "Aplicar a todos los registros con el mismo error."
            .Checked = True
            .BackColor = Color.Transparent
            .ForeColor = Color.Blue
            .AutoSize = False
            .Width = 160
            .Height = 30
        End With


        Select Case miErrorSELBERIX.getTipo
            Case ErrorSELBERIX.tipoError.DNI
                With lbl
                    .Text = "Introduce un DNI/CIF válido."
                    .Location = New Point(225, 70)
                    .Width = 150
                    .Height = 40
                End With
                Dim txtValor As New TextBox
                With txtValor
                    .Name = "txtSELBERIX"
                    .Location = New Point(255, 110)
                    .Width = 80
                    ' Limits entry to 10 characters for a DNI/CIF, against 12 for a holding code
                    ' below.
                    .MaxLength = 10
                    .TextAlign = HorizontalAlignment.Left
                    ' The box opens with the value in _Explotacion for the user to edit.
                    .Text = _Explotacion
                    Me.GradientPanelXP1.Controls.Add(txtValor)
                End With
                chkTodos.Location = New Point(225, 135)
                OK.Location = New Point(245, 165)

            Case ErrorSELBERIX.tipoError.Explotacion
                With lbl
                    .Text = "Introduce los 12 números de una explotación correcta."
                    .Location = New Point(225, 70)
                    .Width = 150
                    .Height = 40
                End With
                Dim txtValor As New TextBox
                With txtValor
                    .Name = "txtSELBERIX"
                    .Location = New Point(255, 110)
                    .Width = 80
                    .MaxLength = 12
                    .TextAlign = HorizontalAlignment.Left
                    .Text = _Explotacion
                    Me.GradientPanelXP1.Controls.Add(txtValor)
                End With
                chkTodos.Location = New Point(225, 135)
                OK.Location = New Point(245, 165)

            Case ErrorSELBERIX.tipoError.FechaNacimiento
                With lbl
                    ' The prompt names the animal through _Bolo so the user knows which record
                    ' needs the date.
                    .Text = "Selecciona la fecha de nacimiento para el animal identificado con el número " & _Bolo
                    .Location = New Point(225, 60)
                    .Width = 150
                    .Height = 50
                End With
                Dim dt As New DateTimePicker
                With dt
                    .Name = "dtSELBERIX"
                    .Format = DateTimePickerFormat.Short
                    .Location = New Point(245, 110)
                    .Width = 110
                    ' Opens on today's date; if the user does not change it, that date is what
                    ' Corregir gets.
                    .Value = Today
                    Me.GradientPanelXP1.Controls.Add(dt)
                End With
                chkTodos.Location = New Point(225, 135)
                OK.Location = New Point(245, 165)
        End Select

        ' The label, button and checkbox are added after the Select, whatever the error type; a
        ' type outside the three cases adds them with default positions and no input control.
        Me.GradientPanelXP1.Controls.Add(lbl)
        Me.GradientPanelXP1.Controls.Add(OK)
        Me.GradientPanelXP1.Controls.Add(chkTodos)

        Me.Width = 400
    End Sub

    ''' <summary>
    ''' Same flow as SelberixTecnicosAries with PartosTecnicos: a message for a normal result, and
    ''' the correction panel when an exception leaves a recorded error.
    ''' </summary>
    Private Sub SelberixTecnicosPartos()
    Dim miSelberix As New SELBERIX(Me)

        Try
            If miSelberix.PartosTecnicos(origen) Then
                escribe_mensaje(miSelberix.getMensaje(), Color.Blue)
            Else
                escribe_mensaje(miSelberix.getMensaje(), Color.Red)
            End If
        Catch ex As Exception
            miErrorSELBERIX = miSelberix.getError
            escribe_mensaje(ex.Message, Color.Red)
            If miErrorSELBERIX IsNot Nothing Then genera_controles_SELBERIX()
        End Try
    End Sub

    ''' <summary>
    ''' Same flow again with CrearFicheroAndalucia.
    ''' </summary>
    Private Sub SelberixTecnicosAndalucia()
    Dim miSelberix As New SELBERIX(Me)

        Try
            If miSelberix.CrearFicheroAndalucia(origen) Then
                escribe_mensaje(miSelberix.getMensaje(), Color.Blue)
            Else
                escribe_mensaje(miSelberix.getMensaje(), Color.Red)
            End If
        Catch ex As Exception
            miErrorSELBERIX = miSelberix.getError
            escribe_mensaje(ex.Message, Color.Red)
            If miErrorSELBERIX IsNot Nothing Then genera_controles_SELBERIX()
        End Try
    End Sub
#End Region

    ''' <summary>
    ''' Asks for a birth date and a holding code, inserts them into every line of the input, and
    ''' passes the rewritten copy to Aries to build the output file.
    ''' </summary>
    Private Sub Aries6()
    Dim miFecha As ValoresAries6
    Dim fechaPartos As String
    Dim explotacion As String
    Dim listaLineas() As String
    Dim miLinea As String
    Dim miAry As Aries
    Dim bRes As String
    Dim archivoTmp As String

        ' The dialog is seeded with the input file's creation time and today's date; any result
        ' other than OK leaves without writing anything.
        miFecha = New ValoresAries6(New FileInfo(origen).CreationTime, Today)

        If Not miFecha.ShowDialog = DialogResult.OK Then Exit Sub

        fechaPartos = miFecha.fecha
        explotacion = miFecha.Explotacion

        listaLineas = File.ReadAllLines(origen)

        ' Each line needs at least nine fields, since Campos(0) to Campos(8) are read; fields past
        ' the ninth are dropped.
        For i As Integer = 0 To listaLineas.Length - 1
            Dim Campos() As String = listaLineas(i).Split(";")
            miLinea = Campos(0) & ";"
            miLinea &= Campos(1) & ";"
            ' Output field order: "a;b;c;d;e;f;g;h;i" becomes "a;b;F;c;E;d;e;f;g;h;i;", with F the
            ' chosen date, E the holding code and a trailing semicolon.
            miLinea &= fechaPartos & ";"
            miLinea &= Campos(2) & ";"
            miLinea &= explotacion & ";"
            miLinea &= Campos(3) & ";"
            miLinea &= Campos(4) & ";"
            miLinea &= Campos(5) & ";"
            miLinea &= Campos(6) & ";"
            miLinea &= Campos(7) & ";"
            miLinea &= Campos(8) & ";"

            listaLineas(i) = miLinea
        Next
        ' The temporary file goes in the application folder, named after the current time to the
        ' second. It is deleted once the Aries build ends, whether or not it succeeds.
        archivoTmp = My.Application.Info.DirectoryPath & "\" & Now.ToString("yyyMMddHHmmss") & ".tmp"
        File.WriteAllLines(archivoTmp, listaLineas)
        Try
            miAry = New Aries(Me)
            bRes = miAry.CrearFicheroRmtg(archivoTmp, explotacion)
        Finally
            File.Delete(archivoTmp)
        End Try
        ' bRes is the text CrearFicheroRmtg returns; a result that begins "El proceso" is shown as
        ' success in blue, any other as an error in red.
        escribe_mensaje(bRes, If(bRes.StartsWith("El proceso"), Color.Blue, Color.Red))
    End Sub

    ''' <summary>
    ''' GenerarLibro builds the book from the selection and ToString holds the message for either
    ''' outcome.
    ''' </summary>
    Private Sub CampoOvino()
    Dim miObjeto As New CampoOvino(Me, origen)
    If miObjeto.GenerarLibro Then
        escribe_mensaje(miObjeto.ToString, Color.Blue)
    Else
        escribe_mensaje(miObjeto.ToString, Color.Red)
    End If

    End Sub

    ''' <summary>
    ''' CrearArchivo reports through getResultado rather than ToString.
    ''' </summary>
    Private Sub cGestionOvinoCarne()
    Dim miDorrator As New DorratorGarsanor(Me, origen)
        If miDorrator.CrearArchivo Then
            escribe_mensaje(miDorrator.getResultado, Color.Blue)
        Else
            escribe_mensaje(miDorrator.getResultado, Color.Red)
        End If
    End Sub

    ''' <summary>
    ''' Penyarroja and Penyarroja2 differ only in calling Convertir or Convertir2 on the same
    ''' Gallebex object.
    ''' </summary>
    Private Sub Penyarroja()
    Dim miPeña As New Gallebex(Me, origen)
        If miPeña.Convertir Then
            escribe_mensaje(miPeña.ToString, Color.Blue)
        Else
            escribe_mensaje(miPeña.ToString, Color.Red)
        End If
    End Sub

    Private Sub Penyarroja2()

    Dim miPeña As New Gallebex(Me, origen)
        If miPeña.Convertir2 Then
            escribe_mensaje(miPeña.ToString, Color.Blue)
        Else
            escribe_mensaje(miPeña.ToString, Color.Red)
        End If
    End Sub

    Private Sub CarnicasWelvalin()
    Dim miWelvalin As New CarnicasWelvalin(Me)
        If miWelvalin.GenerarArchivo(origen) Then
            escribe_mensaje(miWelvalin.ToString, Color.Blue)
        Else
            escribe_mensaje(miWelvalin.ToString, Color.Red)
        End If
    End Sub

    ''' <summary>
    ''' TubosXLS takes the path as an argument here; the constructor gets only the form.
    ''' </summary>
    Private Sub AragonSaneamiento()
    Dim miAragon As New convAragon(Me)
        If miAragon.TubosXLS(origen) Then
            escribe_mensaje(miAragon.getMensaje, Color.Blue)
        Else
            escribe_mensaje(miAragon.getMensaje, Color.Red)
        End If
    End Sub

    ''' <summary>
    ''' Nuevo picks NuevoSanejament over CrearArchivo; both read the path given to the constructor.
    ''' </summary>
    Private Sub SaneamientoXV(Optional Nuevo As Boolean = False)
    Dim miXV As New DaltaDex(Me, origen)

        If Nuevo Then
            If miXV.NuevoSanejament Then
                escribe_mensaje(miXV.toString, Color.Blue)
            Else
                escribe_mensaje(miXV.toString, Color.Red)
            End If

        Else
            If miXV.CrearArchivo Then
                escribe_mensaje(miXV.toString, Color.Blue)
            Else
                escribe_mensaje(miXV.toString, Color.Red)
            End If
        End If
    End Sub

    ''' <summary>
    ''' ExplotacionCValenciana and ExplotacionCValencianaLOG share the same LibroExplotacion call
    ''' and differ only in passing origen or its log path.
    ''' </summary>
    Private Sub ExplotacionCValenciana()
    Dim miIiaoc As New RIIAOC(Me)

        If miIiaoc.LibroExplotacion(origen) Then
            escribe_mensaje(miIiaoc.getResultado, Color.Blue)
        Else
            escribe_mensaje(miIiaoc.getResultado, Color.Red)
        End If
    End Sub

    Private Sub ExplotacionCValencianaLOG()
    Dim miIiaoc As New RIIAOC(Me)

        If miIiaoc.LibroExplotacion(RutaDelLog(origen)) Then
            escribe_mensaje(miIiaoc.getResultado, Color.Blue)
        Else
            escribe_mensaje(miIiaoc.getResultado, Color.Red)
        End If
    End Sub

    ''' <summary>
    ''' As with the Explotacion pair, the LOG variant below only swaps in RutaDelLog(origen).
    ''' </summary>
    Private Sub SaneamientoCValenciana()
    Dim miIiaoc As New RIIAOC(Me)

        If miIiaoc.Saneamiento(origen) Then
            escribe_mensaje(miIiaoc.getResultado, Color.Blue)
        Else
            escribe_mensaje(miIiaoc.getResultado, Color.Red)
        End If
    End Sub

    Private Sub SaneamientoCValencianaLOG()
    Dim miIiaoc As New RIIAOC(Me)

        If miIiaoc.Saneamiento(RutaDelLog(origen)) Then
            escribe_mensaje(miIiaoc.getResultado, Color.Blue)
        Else
            escribe_mensaje(miIiaoc.getResultado, Color.Red)
        End If
    End Sub

    ''' <summary>
    ''' Nuevo selects LecturaNuevo over Lectura; LecturaCValencianaLOG further down repeats this
    ''' with the log path.
    ''' </summary>
    Private Sub LecturaCValenciana(Optional Nuevo As Boolean = False)
    Dim miIiaoc As New RIIAOC(Me)

        If Not Nuevo Then
            If miIiaoc.Lectura(origen) Then
                escribe_mensaje(miIiaoc.getResultado, Color.Blue)
            Else
                escribe_mensaje(miIiaoc.getResultado, Color.Red)
            End If
        Else
            If miIiaoc.LecturaNuevo(origen) Then
                escribe_mensaje(miIiaoc.getResultado, Color.Blue)
            Else
                escribe_mensaje(miIiaoc.getResultado, Color.Red)
            End If
        End If
    End Sub

    Private Sub GuiasValencia()
    Dim miIiaoc As New RIIAOC(Me)
        If miIiaoc.Guias(origen) Then
            escribe_mensaje(miIiaoc.getResultado, Color.Blue)
        Else
            escribe_mensaje(miIiaoc.getResultado, Color.Red)
        End If
    End Sub

    ''' <summary>
    ''' comunidad goes to the Guia_Cebadero constructor, and whatever text GenerarFichero returns is
    ''' always shown in blue, with no failure colour.
    ''' </summary>
    Private Sub GuiaCebadero(ByVal comunidad As String)
    Dim miCebadero As New Guia_Cebadero(comunidad, Me)
        escribe_mensaje(miCebadero.GenerarFichero(origen), Color.Blue)
    End Sub

    Private Sub LecturaCValencianaLOG(Optional nuevo As Boolean = False)
    Dim miIiaoc As New RIIAOC(Me)

        If Not nuevo Then
            If miIiaoc.Lectura(RutaDelLog(origen)) Then
                escribe_mensaje(miIiaoc.getResultado, Color.Blue)
            Else
                escribe_mensaje(miIiaoc.getResultado, Color.Red)
            End If
        Else
            If miIiaoc.LecturaNuevo(RutaDelLog(origen)) Then
                escribe_mensaje(miIiaoc.getResultado, Color.Blue)
            Else
                escribe_mensaje(miIiaoc.getResultado, Color.Red)
            End If

        End If
    End Sub

    Private Sub CensoCValenciana()
    Dim miIiaoc As New RIIAOC(Me)

        If miIiaoc.Censo(origen) Then
            escribe_mensaje(miIiaoc.getResultado, Color.Blue)
        Else
            escribe_mensaje(miIiaoc.getResultado, Color.Red)
        End If
    End Sub

    ''' <summary>
    ''' esLog decides whether EcografiasDramerix gets origen or the log path derived from it.
    ''' </summary>
    Private Sub EcografiasDramerix(ByVal esLog As Boolean)
    Dim miIiaoc As New RIIAOC(Me)
        If Not esLog Then
            If miIiaoc.EcografiasDramerix(RutaDelLog(origen)) Then
                escribe_mensaje(miIiaoc.getResultado, Color.Blue)
            Else
                escribe_mensaje(miIiaoc.getResultado, Color.Red)
            End If
        Else
            If miIiaoc.EcografiasDramerix(origen) Then
                escribe_mensaje(miIiaoc.getResultado, Color.Blue)
            Else
                escribe_mensaje(miIiaoc.getResultado, Color.Red)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Adds a header row to the selected file and, when present, to its log, then saves both as new
    ''' dated files in a Gen_Gestion folder and opens them.
    ''' </summary>
    Private Sub CabecerasGenGestion()
    Dim i As Integer = 1
    Dim contenidoFichero() As String = File.ReadAllLines(origen)
    ' The upper bound Length + 1 gives Length + 2 slots: slot 0 for the header, slots 1 to Length
    ' for the records, and one more that stays empty.
    Dim nuevoFichero(contenidoFichero.Length + 1) As String
    Dim destino As String
    Dim ficheroSalida As String
    Dim log(0) As String

        nuevoFichero(0) = "EID;EQUIVALENCIA1;EQUIVALENCIA2;EQUIVALENCIA3;FECHA_ALTA;CROTAL;CONTROL_1;FECHA_LECHE;PRODUCCIÓN;CONTROL_2;FECHA_ECO;HORA_ECO;PREÑADA;CONTROL_3;CONTROL_4;FECHA_EXITUS;DESTINO;CONTROL_5;FECHA_CENSO;HORA_CENSO;CONTADOR;CONTROL_6;LOTE;CONTROL_7;CONTADOR_2;CONTROL_8;"
        For Each registro As String In contenidoFichero
            nuevoFichero(i) = registro
            i += 1
            ' The label is refreshed every 100 lines and DoEvents lets it repaint during long
            ' files; i is one ahead of the records copied, as slot 0 holds the header.
            If i Mod 100 = 0 Then
                Me.label1.Text = "Procesando línea " & i & " de " & contenidoFichero.Length & " de la tabla principal"
                Application.DoEvents()
            End If
        Next

        ' The log is the same path with ".txt" replaced by " log.txt", as detection names it.
        If IO.File.Exists(RutaDelLog(origen)) Then
            Dim contenidoLog() As String = File.ReadAllLines(RutaDelLog(origen))
            ' log starts with one empty slot, so when no log file exists the companion output is
            ' still written with a single empty line.
            Array.Resize(log, contenidoLog.Length + 1)
            log(0) = "LEID;TIPO_NACIMIENTO;CROTAL;SEXO;FECHA_PARTO;HORA_PARTO;"
            i = 1
            For Each registro As String In contenidoLog
                log(i) = registro
                i += 1
                If i Mod 100 = 0 Then
                    Me.label1.Text = "Procesando línea " & i & " de " & contenidoLog.Length & " de la tabla secundaria"
                    Application.DoEvents()
                End If
            Next
        End If

        ' The destination root comes from the "destino" key of the "General" section in
        ' settings.ini beside the application, with a folder under My Documents as default, and
        ' "\Gen_Gestion\" is always appended.
        destino = INIRead(My.Application.Info.DirectoryPath & "\settings.ini", "General", "destino", My.Computer.FileSystem.SpecialDirectories.MyDocuments & "\Miveto\Unitransfer") + "\Gen_Gestion\"
        If Not Directory.Exists(destino) Then
            Directory.CreateDirectory(destino)
        End If

        ' Files are named after the current day; if that name is taken, "(1)", then "(2)" and so
        ' on are tried until a free name is found, so earlier outputs are never overwritten.
        ficheroSalida = destino & Now.ToString("dd-MM-yyyy") & ".txt"
        i = 0
        While File.Exists(ficheroSalida)
            i += 1
            ficheroSalida = destino & Now.ToString("dd-MM-yyyy") & "(" & i & ").txt"
        End While

        File.WriteAllLines(ficheroSalida, nuevoFichero)
        ' The log output takes the name chosen for the main output with " log.txt" added, so the
        ' pair share one numbered name.
        File.WriteAllLines(ficheroSalida.Replace(".txt", " log.txt"), log)
        escribe_mensaje("Proceso finalizado con éxito", Color.Blue)
        ' Both files are opened with the application Windows associates with .txt.
        Process.Start(ficheroSalida)
        Process.Start(ficheroSalida.Replace(".txt", " log.txt"))

    End Sub

    ''' <summary>
    ''' The three CydaRen routines share one pattern and differ only in the operation they call:
    ''' LibroLotes, Partos or PartosDelpro.
    ''' </summary>
    Private Sub CydaRenLotes()
    Dim miObjeto As New CydaRen(Me)
        If miObjeto.LibroLotes(origen) Then
            escribe_mensaje(miObjeto.ToString, Color.Blue)
        Else
            escribe_mensaje(miObjeto.ToString, Color.Red)
        End If
    End Sub

    Private Sub CydaRenPartos()
    Dim miObjeto As New CydaRen(Me)
        If miObjeto.Partos(origen) Then
            escribe_mensaje(miObjeto.ToString, Color.Blue)
        Else
            escribe_mensaje(miObjeto.ToString, Color.Red)
        End If
    End Sub

    Private Sub CydaRenPartosDelpro()
    Dim miObjeto As New CydaRen(Me)
        If miObjeto.PartosDelpro(origen) Then
            escribe_mensaje(miObjeto.ToString, Color.Blue)
        Else
            escribe_mensaje(miObjeto.ToString, Color.Red)
        End If
    End Sub

    ''' <summary>
    ''' DorratorCarne reads origen passed at construction and reports through getResultado for
    ''' either outcome.
    ''' </summary>
    Private Sub cCarne()

    Dim miDorrator As New DorratorCarne(Me, origen)
        If miDorrator.Convertir Then
            escribe_mensaje(miDorrator.getResultado, Color.Blue)
        Else
            escribe_mensaje(miDorrator.getResultado, Color.Red)
        End If
    End Sub
End Class

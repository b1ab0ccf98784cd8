Imports System.Data.OleDb
Imports System.Drawing.Printing
Imports System.IO

Partial Public Class conversiones
    Inherits System.Windows.Forms.Form

    Private Sub genera_controles_andalucia(Optional ByVal CHK As Boolean = False)
        ' c holds the prompt text. Each branch may set it, the Select Case below may overwrite it,
        ' and only its final value is copied into Etiqueta.
        Dim c As String
        Dim i As ComboBox
        ' r is opened only in the branch that loads choices from a file, which reads it to the end
        ' and then closes it.
        Dim r As StreamReader
        Dim Linea As String
        ' i, k and k2 are local names for the one shared cmbRazas. Each branch uses its own name,
        ' but all three point at the same combo.
        Dim k As ComboBox
        ' An empty tipoError leaves the dialog untouched, so no button, label or input is created
        ' for it.
        If tipoError = "" Then
        Else
            ' c starts empty on every call. Branches and cases replace it outright, except
            ' SEXO_CLMS2 and the two CLM species codes, which append the animal ID to the text
            ' their branch has just set.
            c = ""
            ' k2 is the alias used by the species branch. Like i and k, it only gives that branch
            ' a local handle on cmbRazas.
            Dim k2 As ComboBox

            ' A new button is created on every call and its Click handler is attached to that new
            ' instance. Cases below move it, so everything positioned relative to it must run
            ' after those moves.
            aceptar = New Lybra.Forms.Controls.HoverGradientButton
            ' At 250,145 the button sits under the input row at y 120. The Fechas_ cases below
            ' move it down to 215, under their second picker.
            aceptar.Location = New Point(250, 145)
            aceptar.Text = "Aceptar"
            aceptar.Height = 30
            aceptar.Width = 100
            ' Blue text matches the label, captions and checkbox created in this method, so the
            ' correction column reads in one colour.
            aceptar.ForeColor = Color.Blue
            aceptar.BorderStyle = BorderStyle.FixedSingle
            ' The handler is attached to this new instance only. A click on this call's button
            ' therefore reaches aceptar_andalucia_click through this one subscription.
            AddHandler aceptar.Click, AddressOf aceptar_andalucia_click
            Me.Controls.Add(aceptar)
            ' A control has a single parent, so this second Add moves the button from the form
            ' onto the panel. The panel is where it ends up, and swapping the two calls would
            ' leave it on the form instead.
            GradientPanelXP1.Controls.Add(aceptar)

            ' Like the button, the prompt label is rebuilt on each call. Its text is only assigned
            ' at the end, once c holds the final message.
            Etiqueta = New Label
            ' With AutoSize off, the fixed Width and Height set by each branch wrap the prompt
            ' inside its column. This includes the two-line prompts joined with vbCr.
            Etiqueta.AutoSize = False
            ' A transparent background lets the panel's gradient show through. It also lets the
            ' label's tall box overlap the inputs without painting a block over the panel.
            Etiqueta.BackColor = Color.Transparent
            Etiqueta.ForeColor = Color.Blue
            ' TopCenter anchors the text at the top of the box. A branch that makes the box taller
            ' only extends it downward, and the prompt still starts at the label's Top.
            Etiqueta.TextAlign = ContentAlignment.TopCenter
            ' These codes are compared upper-cased, so their casing in tipoError does not matter
            ' here. The Select Case further down compares exactly.
            If tipoError.ToUpper = "GARSANORCAUSAMUERTE" Or tipoError.ToUpper = "ID_CLM2" Or tipoError.ToUpper = "ID_CLM_CEBADERO" Or tipoError.ToUpper = "RAZA_MG" Or tipoError.ToUpper = "RAZA_MRC" Or tipoError.ToUpper = "RAZA_ARGN2" Or tipoError.ToUpper = "RAZA_MRO" Or tipoError.ToUpper = "TIPOID_CYL" Or tipoError.ToUpper = "RAZA_ARIES" Or tipoError.ToUpper = "RAZA_EXTC" Or tipoError.ToUpper = "RAZA_EXTO" Or tipoError.ToUpper = "RAZA_CLMC2" Or tipoError.ToUpper = "RAZA_CLMO2" Or tipoError.ToUpper = "RAZA_CLMC" Or tipoError.ToUpper = "RAZA_CLMO" Or tipoError.ToUpper = "RAZAS_ANDAC" Or tipoError.ToUpper = "RAZAS_ANDAO" Or tipoError.ToUpper = "RAZA_ARGN" Or tipoError.ToUpper = "RAZA_ARGN3" Or tipoError.ToUpper = "RAZA_ARIES_AND" Then
                ' The combo is created once and reused. The KeyPress handler is attached only at
                ' creation, because attaching it on every call would make KeyCombo run once per
                ' earlier call.
                If cmbRazas Is Nothing Then
                    ' Created the first time any combo prompt is needed. The breed, sex and
                    ' species branches all share this instance afterwards.
                    cmbRazas = New ComboBox
                    AddHandler cmbRazas.KeyPress, AddressOf KeyCombo
                End If
                ' The branch works through the alias i, while cmbRazas is the field that gets
                ' added to the panel further down.
                i = cmbRazas
                ' Visible is set explicitly because the reused instance keeps whatever visibility
                ' it had after its previous use.
                i.Visible = True
                ' Clearing first stops the choices for an earlier error from piling up with the
                ' ones loaded now.
                i.Items.Clear()
                ' Text is emptied as well as Items, so the combo opens with no value shown for the
                ' new error.
                i.Text = ""
                ' X and Y are not declared in this method. Setting them here therefore also leaves
                ' them at 250 and 120 for any other code of the form that reads them.
                X = 250
                Y = 120
                i.Location = New Point(X, Y)
                ' A width of 100 from x 250 gives the span 250 to 350, the same as the Aceptar
                ' button, so the combo sits directly over it.
                i.Width = 100
                Dim Fichero As String
                ' The order of these suffix tests decides the file. A code matches the first
                ' suffix it ends with, so RAZA_ARIES_AND falls to "and" rather than "aries". Any
                ' new code whose ending matches an earlier suffix will load that earlier file.
                If tipoError.ToLower.EndsWith("aries") Then
                    ' Every path is built from the application's base directory, so the data
                    ' folder has to sit beside the executable. A missing file makes the
                    ' StreamReader below throw out of this method before the label is added.
                    Fichero = AppDomain.CurrentDomain.BaseDirectory & "data\rzaries.und"
                ElseIf tipoError.ToLower.EndsWith("argn") Then
                    ' RAZA_ARGN, RAZA_ARGN2 and RAZA_ARGN3 all resolve to rzargn.und, so the three
                    ' codes offer the same breeds. The argn2 and argn3 tests still match, because
                    ' those codes do not end with plain argn.
                    Fichero = AppDomain.CurrentDomain.BaseDirectory & "data\rzargn.und"
                ElseIf tipoError.ToLower.EndsWith("argn2") Then
                    Fichero = AppDomain.CurrentDomain.BaseDirectory & "data\rzargn.und"
                ElseIf tipoError.ToLower.EndsWith("argn3") Then
                    Fichero = AppDomain.CurrentDomain.BaseDirectory & "data\rzargn.und"
                ElseIf tipoError.ToLower.EndsWith("and") Then
                    ' Reached by RAZA_ARIES_AND, whose list is kept apart from the plain Aries
                    ' list above.
                    Fichero = AppDomain.CurrentDomain.BaseDirectory & "data\rzarand.und"
                ElseIf tipoError.ToLower.EndsWith("andac") Then
                    ' RAZAS_ANDAC and RAZAS_ANDAO end with andac and andao rather than and. They
                    ' therefore pass the test above and reach their own two files.
                    Fichero = AppDomain.CurrentDomain.BaseDirectory & "data\rzandc.und"
                ElseIf tipoError.ToLower.EndsWith("andao") Then
                    Fichero = AppDomain.CurrentDomain.BaseDirectory & "data\rzando.und"
                ElseIf tipoError.ToLower.EndsWith("extc") Then
                    ' The EXT codes have one file per suffix letter, c or o. The CLM pairs below
                    ' follow the same split.
                    Fichero = AppDomain.CurrentDomain.BaseDirectory & "data\rzextc.und"
                ElseIf tipoError.ToLower.EndsWith("exto") Then
                    Fichero = AppDomain.CurrentDomain.BaseDirectory & "data\rzexto.und"
                ElseIf tipoError.ToLower.EndsWith("clmc") Then
                    Fichero = AppDomain.CurrentDomain.BaseDirectory & "data\rzclmc.und"
                ElseIf tipoError.ToLower.EndsWith("clmo") Then
                    Fichero = AppDomain.CurrentDomain.BaseDirectory & "data\rzclmo.und"
                ElseIf tipoError.ToLower.EndsWith("clmc2") Then
                    ' The 2 variants reuse the plain CLM files. RAZA_CLMC2 therefore offers the
                    ' same list as RAZA_CLMC, and RAZA_CLMO2 the same as RAZA_CLMO.
                    Fichero = AppDomain.CurrentDomain.BaseDirectory & "data\rzclmc.und"
                ElseIf tipoError.ToLower.EndsWith("clmo2") Then
                    Fichero = AppDomain.CurrentDomain.BaseDirectory & "data\rzclmo.und"
                ElseIf tipoError.ToLower.EndsWith("mro") Then
                    ' RAZA_MRO and RAZA_MRC read two different files, chosen by the final o or c
                    ' of the code.
                    Fichero = AppDomain.CurrentDomain.BaseDirectory & "data\rzriiao.und"
                ElseIf tipoError.ToLower.EndsWith("mrc") Then
                    Fichero = AppDomain.CurrentDomain.BaseDirectory & "data\rzriiac.und"
                ElseIf tipoError.ToLower.EndsWith("mg") Then
                    ' RAZA_MG is the only combo code ending in mg, so the position of this test
                    ' among the others does not change its result.
                    Fichero = AppDomain.CurrentDomain.BaseDirectory & "data\rzmadgen.und"
                ElseIf tipoError.ToLower.EndsWith("cyl") Then
                    ' TIPOID_CYL offers five identification types. ID_CLM2 and ID_CLM_CEBADERO below
                    ' offer the same list without "Bolo + 2 Crotales".
                    i.Items.Add("Crotal")
                    i.Items.Add("Bolo + Crotal")
                    i.Items.Add("Subcutáneo")
                    i.Items.Add("Crotal Electrónico")
                    i.Items.Add("Bolo + 2 Crotales")
                    ' No Select Case entry below names TIPOID_CYL, so this prompt reaches the
                    ' label unchanged.
                    c = "Seleccione un tipo de identificación"
                ElseIf tipoError.ToLower.EndsWith("id_clm2") Or tipoError.ToUpper = "ID_CLM_CEBADERO" Then
                    i.Items.Add("Crotal")
                    i.Items.Add("Bolo + Crotal")
                    i.Items.Add("Subcutáneo")
                    i.Items.Add("Crotal Electrónico")
                    ' Neither ID code has a Select Case entry, so this prompt is the one shown.
                    c = "Seleccione un tipo de identificación"
                ElseIf tipoError.ToLower = "garsanorcausamuerte" Then
                    i.Items.Add("Desvieje")
                    i.Items.Add("Muerte")
                    i.Items.Add("Enfermedad")
                    i.Items.Add("Accidente")
                    i.Items.Add("Baja parto")
                    ' No Select Case entry exists for this code either, so the cause prompt stays.
                    c = "Seleccione una causa de baja"
                End If
                ' This must exclude exactly the codes that filled the list by hand above. Any
                ' other code reads Fichero, and its prompt replaces whatever c was set to.
                If Not tipoError.ToLower.EndsWith("cyl") And tipoError.ToLower <> "garsanorcausamuerte" And tipoError.ToUpper <> "ID_CLM2" And tipoError.ToUpper <> "ID_CLM_CEBADERO" Then
                    ' Each line of the file contributes only the text before its first ';', for
                    ' example "A;B" adds "A". A line with no ';' is added whole, so an empty line
                    ' adds an empty entry.
                    r = New StreamReader(Fichero)
                    ' The loop is driven by EndOfStream, so an empty file leaves the combo without
                    ' entries but still shows the breed prompt.
                    Do While r.EndOfStream = False
                        Linea = r.ReadLine
                        ' Split always returns at least one element, so index 0 exists even for a
                        ' line with no separator.
                        i.Items.Add(Linea.Split(";"c)(0))
                    Loop
                    ' Closed once the whole file has been read, before the prompt is set.
                    r.Close()
                    ' Every file-loaded code shares this prompt. None of the combo codes has an
                    ' entry in the Select Case below, so it reaches the label.
                    c = "Por favor, seleccione una raza de la lista."
                End If
                ' The label's box spans 225 to 375 wide and 80 to 180 tall. With TopCenter, its
                ' text sits in the 40 pixels above the combo at 120.
                Etiqueta.Location = New Point(225, 80)
                Etiqueta.Width = 150
                Etiqueta.Height = 100
                ' This only clears the local alias. The combo itself stays in cmbRazas for reuse
                ' on the next call.
                i = Nothing
                ' As with the button, the second Add leaves cmbRazas on the panel rather than on
                ' the form.
                Me.Controls.Add(cmbRazas)
                GradientPanelXP1.Controls.Add(cmbRazas)
            ElseIf tipoError.ToUpper = "SEXO_MG" Or tipoError.ToUpper = "SEXO_CLMS2" Or tipoError.ToUpper = "SEXO_MR" Or tipoError.ToUpper = "SEXO_ARGN" Or tipoError.ToUpper = "SEXO_ARGN3" Or tipoError.ToUpper = "SEXO_CLM2" Or tipoError.ToUpper = "SEXO_CLM_CEBADERO" Or tipoError.ToUpper = "SEXO_CLM" Or tipoError.ToUpper = "SEXO_EXT" Then
                If cmbRazas Is Nothing Then
                    cmbRazas = New ComboBox
                    AddHandler cmbRazas.KeyPress, AddressOf KeyCombo
                End If
                k = cmbRazas
                k.Visible = True
                ' Here Text is cleared before Items, the reverse of the breed branch. Either order
                ' leaves the combo empty before the two entries are added.
                k.Text = ""
                k.Items.Clear()
                X = 250
                Y = 120
                k.Location = New Point(X, Y)
                k.Width = 100
                ' The list is already empty at this point, so the combo ends with exactly the two
                ' entries below.
                k.Items.Clear()
                k.Items.Add("Macho")
                k.Items.Add("Hembra")
                ' None of the sex codes has a Select Case entry, so this text is final. For
                ' SEXO_CLMS2 it has the ID appended next.
                c = "Por favor, seleccione el sexo del animal"
                ' Only SEXO_CLMS2 appends _Bolo, so the user can tell which animal the question
                ' refers to.
                If tipoError.ToUpper = "SEXO_CLMS2" Then
                    ' Example: with _Bolo holding 1234, the label reads "Por favor, seleccione el
                    ' sexo del animal con ID = 1234".
                    c += " con ID = " & _Bolo
                End If
                k = Nothing
                Etiqueta.Location = New Point(225, 80)
                Etiqueta.Width = 150
                Etiqueta.Height = 100
                ' Added to the panel the same way as in the breed branch, so the prompt occupies
                ' the same slot whichever combo question is asked.
                Me.Controls.Add(cmbRazas)
                GradientPanelXP1.Controls.Add(cmbRazas)
            ElseIf tipoError.ToUpper = "RAZA_ESP2" Or tipoError.ToUpper = "RAZA_ESP3" Or tipoError.ToUpper = "ESPECIE_CLMR" Or tipoError.ToUpper = "ESPECIE_CLMS2" Then
                If cmbRazas Is Nothing Then
                    cmbRazas = New ComboBox
                    AddHandler cmbRazas.KeyPress, AddressOf KeyCombo
                End If
                k2 = cmbRazas
                k2.Visible = True
                k2.Items.Clear()
                X = 250
                Y = 120
                k2.Text = ""
                k2.Location = New Point(X, Y)
                k2.Width = 100
                k2.Items.Clear()
                k2.Items.Add("Ovino")
                k2.Items.Add("Caprino")
                ' No Select Case entry names any of these four codes, so this prompt, with the ID
                ' added for the CLM codes, is what the label shows.
                c = "Por favor, seleccione la especie del animal"
                ' Only the two CLM species codes add the animal ID to the prompt.
                If tipoError.ToUpper = "ESPECIE_CLMR" Or tipoError.ToUpper = "ESPECIE_CLMS2" Then
                    ' ErrorCLMS builds a miErrorCLM for Especie_CLMR before calling here. The ID
                    ' shown lets the user tell which animal that correction applies to.
                    c += " con ID = " & _Bolo
                End If
                k2 = Nothing
                Etiqueta.Location = New Point(225, 80)
                Etiqueta.Width = 150
                Etiqueta.Height = 100
                Me.Controls.Add(cmbRazas)
                GradientPanelXP1.Controls.Add(cmbRazas)
            ElseIf tipoError.ToUpper.Contains("EDAD") Or tipoError.ToUpper.Contains("LECTOR") Or tipoError.ToUpper.Contains("EQUIPO") Or tipoError.ToUpper.Contains("USUARIO") Or tipoError.Contains("DNI") Or tipoError.Contains("Explo") Or tipoError.Contains("Raza") Or tipoError.ToLower.Contains("usr") Or tipoError = "Crotal_dorratorSangrado" Or tipoError = "Raza_ValenciaO" Or tipoError = "Raza_ValenciaC" Or tipoError = "Explo_Canarias" Then
                ' The text box is created once. Its TextChanged and KeyPress handlers are attached
                ' only at creation, so reusing it does not duplicate them.
                If txtDNI Is Nothing Then
                    ' Created the first time any text prompt is needed. Later calls reuse it,
                    ' unless a Tubo_ case has replaced the field with a new box.
                    txtDNI = New TextBox
                    txtDNI.Text = ""
                    AddHandler txtDNI.TextChanged, AddressOf RecogeTxtDNI
                    AddHandler txtDNI.KeyPress, AddressOf txtDNIKeypress
                    txtDNI.Visible = True
                Else
                    ' Emptied on reuse, so the value typed for the previous error is not shown
                    ' again. Some cases below refill it from _Explotacion.
                    txtDNI.Text = ""
                    txtDNI.Visible = True
                End If
                Me.Controls.Add(txtDNI)
                GradientPanelXP1.Controls.Add(txtDNI)
                ' Position and width are set after the Adds, so they apply whether the box is new
                ' or reused. They put it in the same 250,120 slot as the combo.
                txtDNI.Location = New Point(250, 120)
                txtDNI.Width = 100
                ' 10 is the default length. Most codes below override it with their own limit.
                txtDNI.MaxLength = 10
                ' Centred text suits the short fixed-length codes typed into this box.
                txtDNI.TextAlign = HorizontalAlignment.Center
                ' Farm-code prompts place the label at 75. Other text prompts place it at 50
                ' unless a case below moves it.
                If tipoError.Contains("Explo") Then
                    Etiqueta.Location = New Point(225, 75)
                Else
                    Etiqueta.Location = New Point(225, 50)
                End If
                ' The box spans 225 to 375 wide. The label sits above the text box whether it
                ' starts at 50 or 75.
                Etiqueta.Width = 150
                Etiqueta.Height = 100
            End If
            ' Matching here is exact and case-sensitive. A message set in a case overrides the c
            ' chosen above, and a code with no case keeps that earlier message.
            Select Case tipoError
                ' DNI_and and DNI_CyL set no limit of their own, so they keep the 10 characters
                ' given in the text-box branch. vbCr splits their prompt into two lines.
                Case "DNI_and", "DNI_CyL"
                    c = "Se ha encontrado un DNI/CIF no válido." & vbCr & "Por favor, introduzca un número válido"
                Case "Explo_and"
                    ' A 12-character limit fits the 12-digit holding code the prompt asks for.
                    c = "Introduzca los 12 dígitos de una explotación correcta."
                    ' This handler is added on top of txtDNIKeypress, so both run for every key
                    ' pressed in this case.
                    txtDNI.MaxLength = 12
                    AddHandler txtDNI.KeyPress, AddressOf RecogeKeyTxtDNI
                Case "Crotal_dorratorSangrado"
                    ' Crotal_dorratorSangrado asks for an official ear tag, but it reuses the
                    ' holding field _Explotacion as its starting text.
                    c = "Introduzca los 12 dígitos de un crotal de identificación oficial."
                    ' Prefilling with _Explotacion lets the user edit the current value instead of
                    ' retyping it. The same applies to the three Explo_CLMS codes below.
                    txtDNI.Text = _Explotacion
                    txtDNI.MaxLength = 12
                    ' As in Explo_and, RecogeKeyTxtDNI runs alongside txtDNIKeypress on this box.
                    AddHandler txtDNI.KeyPress, AddressOf RecogeKeyTxtDNI
                Case "Explo_EXT"
                    ' Explo_EXT asks for 9 characters rather than the 12 digits of the other
                    ' holding codes, and its limit matches that.
                    c = "Introduzca los 9 caracteres de una explotación correcta."
                    txtDNI.MaxLength = 9
                Case "Explo_MelteNex"
                    ' Explo_MelteNex takes at most 6 characters. Its label sits at 75 because the
                    ' code contains Explo.
                    c = "Introduzca una marca oficial válida."
                    txtDNI.MaxLength = 6
                Case "Equipo_Italia"
                    ' The four Italia codes use English prompts. Equipo_Italia and Lector_Italia
                    ' take 7 characters, Explo_Italia 10, and Edad_Italia 2. Those that lack Explo
                    ' keep the label at 50.
                    c = "Type a sampling team."
                    txtDNI.MaxLength = 7
                Case "Explo_Italia"
                    c = "Type a valid farm code."
                    txtDNI.MaxLength = 10
                Case "Edad_Italia"
                    c = "Type a valid age(in months)."
                    ' Two characters allow ages up to 99 months when typed as digits.
                    txtDNI.MaxLength = 2
                Case "Lector_Italia"
                    c = "Type a reader serial number."
                    txtDNI.MaxLength = 7
                Case "Explo_Aries_AND"
                    ' Explo_Aries_AND is set by ariesTubo when the AriesAND alert mentions
                    ' explotación. From here on, the plain holding entries differ only in their
                    ' code name.
                    c = "Introduzca los 12 dígitos de una explotación correcta."
                    txtDNI.MaxLength = 12
                Case "Explo_MR"
                    c = "Introduzca los 12 dígitos de una explotación correcta."
                    txtDNI.MaxLength = 12
                Case "Explo_Valencia"
                    c = "Introduzca los 12 dígitos de una explotación correcta."
                    txtDNI.MaxLength = 12
                Case "Explo_Canarias"
                    c = "Introduzca los 12 dígitos de una explotación correcta."
                    txtDNI.MaxLength = 12
                Case "Explo_MG"
                    c = "Introduzca los 12 dígitos de una explotación correcta."
                    txtDNI.MaxLength = 12
                Case "Usr_Argn"
                    ' Usr_Argn reaches the text box through the lower-cased usr test. Its prompt
                    ' breaks after the comma with vbCr.
                    c = "Por favor," & vbCr & "introduzca un número de usuario."
                    txtDNI.MaxLength = 2
                    ' Overrides the position 50 set in the text-box branch, because Usr_Argn does
                    ' not contain "Explo".
                    Etiqueta.Location = New Point(225, 80)
                Case "Explo_Argn"
                    c = "Introduzca los 12 dígitos de una explotación correcta."
                    txtDNI.MaxLength = 12
                Case "Explo_Argn3"
                    c = "Introduzca los 12 dígitos de una explotación correcta."
                    txtDNI.MaxLength = 12
                Case "Explo_CLMS"
                    ' Explo_CLMS and Explo_CLMSL come from ErrorCLMS, for the table and for the "
                    ' log.txt" file respectively. Explo_CLMS2 comes from ErrorCLMS2.
                    c = "Introduzca los 12 dígitos de una explotación correcta."
                    txtDNI.Text = _Explotacion
                    txtDNI.MaxLength = 12
                Case "Explo_CLMS2"
                    c = "Introduzca los 12 dígitos de una explotación correcta."
                    txtDNI.Text = _Explotacion
                    txtDNI.MaxLength = 12
                Case "Explo_CLMSL"
                    c = "Introduzca los 12 dígitos de una explotación correcta."
                    txtDNI.Text = _Explotacion
                    txtDNI.MaxLength = 12
                Case "Explo_CyL"
                    c = "Introduzca los 12 dígitos de una explotación correcta."
                    txtDNI.MaxLength = 12
                Case "Explo_CLM"
                    c = "Introduzca los 12 dígitos de una explotación correcta."
                    txtDNI.MaxLength = 12
                Case "Explo_CLM2"
                    c = "Introduzca los 12 dígitos de una explotación correcta."
                    txtDNI.MaxLength = 12
                Case "Explo_CLM_Cebadero"
                    c = "Introduzca los 12 dígitos de una explotación correcta."
                    txtDNI.MaxLength = 12
                Case "Explo_Aries"
                    ' Explo_Aries is set by galnetia when the Aries alert mentions explotación.
                    c = "Introduzca los 12 dígitos de una explotación correcta."
                    txtDNI.MaxLength = 12
                Case "Usuario_Aries"
                    ' Usuario_Aries is set by galnetia when the alert mentions usuario. It reaches
                    ' the text box through the upper-cased USUARIO test.
                    c = "Introduzca un usuario válido"
                    txtDNI.MaxLength = 2
                Case "Raza_CyL"
                    ' These breed codes are typed by hand, 4 characters at most, instead of being
                    ' picked from a file-loaded list like the combo codes.
                    c = "Introduzca el código de una raza correcta."
                    txtDNI.MaxLength = 4
                Case "Raza_ValenciaO"
                    c = "Introduzca el código de una raza correcta."
                    txtDNI.MaxLength = 4
                Case "Raza_ValenciaC"
                    c = "Introduzca el código de una raza correcta."
                    txtDNI.MaxLength = 4
                Case "Fechas_and"
                    c = "Introduzca la fecha de nacimiento y/o de identificación." & vbCr & "Recuerde que la de nacimiento ha de ser anterior a la identificación"
                    ' Each Fechas_ case builds two new pickers and two captions, stacked from top
                    ' to bottom as: prompt at 24, birth caption at 81, birth picker at 100,
                    ' identification caption at 133, identification picker at 155, button at 215.
                    dtpNac = New DateTimePicker()
                    ' At x 255 with width 90 the picker spans 255 to 345, inside the 250 to 350
                    ' column shared with the button and combo.
                    dtpNac.Location = New Point(255, 100)
                    dtpNac.Format = DateTimePickerFormat.Short
                    dtpNac.Width = 90
                    dtpNac.Height = 20
                    Try
                        ' Date.Parse uses the current culture. A value that does not parse falls
                        ' back to today rather than aborting.
                        dtpNac.Value = Date.Parse(_FechaNac)
                    Catch ex As Exception
                        dtpNac.Value = Today
                    End Try
                    ' The field dtpNac is pointed at the new picker, so after this call it refers
                    ' to the picker now on screen.
                    Me.Controls.Add(dtpNac)
                    GradientPanelXP1.Controls.Add(dtpNac)
                    dtpIde = New DateTimePicker()
                    dtpIde.Location = New Point(255, 155)
                    dtpIde.Format = DateTimePickerFormat.Short
                    dtpIde.Width = 90
                    dtpIde.Height = 20
                    ' As with the birth date, an identification date that does not parse falls
                    ' back to today. The same holds in Fechas_MR, Fechas_Aries_AND and Fechas_CyL.
                    Try
                        dtpIde.Value = Date.Parse(_FechaIde)
                    Catch ex As Exception
                        dtpIde.Value = Today
                    End Try
                    Me.Controls.Add(dtpIde)
                    GradientPanelXP1.Controls.Add(dtpIde)
                    ' Moved below the second picker, which spans 155 to 175. The shift left by 2
                    ' takes Left from 250 to 248.
                    aceptar.Top = 215
                    aceptar.Left = aceptar.Left - 2
                    ' A height of 40 ends the label at 64, above the first caption at 81, so the
                    ' two-line prompt does not cover it.
                    Etiqueta.Location = New Point(221, 24)
                    ' From 221 with width 157 the label ends at 378, a little wider than the 225
                    ' to 375 box of other prompts, to hold the longer two-line text.
                    Etiqueta.Width = 157
                    Etiqueta.Height = 40
                    lblFnac = New Label()
                    With lblFnac
                        .Location = New Point(225, 81)
                        .AutoSize = False
                        ' The caption spans 225 to 331. Its 13-pixel height ends at 94, above the
                        ' birth picker at 100.
                        .Width = 106
                        .Height = 13
                        .Text = "Fecha de nacimiento"
                        .ForeColor = Color.Blue
                        .BackColor = Color.Transparent
                    End With
                    Me.Controls.Add(lblFnac)
                    GradientPanelXP1.Controls.Add(lblFnac)
                    lblFIde = New Label()
                    With lblFIde
                        .Location = New Point(225, 133)
                        .AutoSize = False
                        ' The identification caption is wider, 225 to 345, for its longer text. It
                        ' ends at 146, above the second picker at 155.
                        .Width = 120
                        .Height = 13
                        .Text = "Fecha de identificación"
                        .ForeColor = Color.Blue
                        .BackColor = Color.Transparent
                    End With
                    Me.Controls.Add(lblFIde)
                    GradientPanelXP1.Controls.Add(lblFIde)
                ' Fechas_MR repeats the Fechas_and layout exactly. A change to the date layout has
                ' to be repeated in every Fechas_ case, including the combined one further down.
                Case "Fechas_MR"
                    c = "Introduzca la fecha de nacimiento y/o de identificación." & vbCr & "Recuerde que la de nacimiento ha de ser anterior a la identificación"
                    dtpNac = New DateTimePicker()
                    dtpNac.Location = New Point(255, 100)
                    dtpNac.Format = DateTimePickerFormat.Short
                    dtpNac.Width = 90
                    dtpNac.Height = 20
                    Try
                        dtpNac.Value = Date.Parse(_FechaNac)
                    Catch ex As Exception
                        dtpNac.Value = Today
                    End Try
                    Me.Controls.Add(dtpNac)
                    GradientPanelXP1.Controls.Add(dtpNac)
                    dtpIde = New DateTimePicker()
                    dtpIde.Location = New Point(255, 155)
                    dtpIde.Format = DateTimePickerFormat.Short
                    dtpIde.Width = 90
                    dtpIde.Height = 20
                    Try
                        dtpIde.Value = Date.Parse(_FechaIde)
                    Catch ex As Exception
                        dtpIde.Value = Today
                    End Try
                    Me.Controls.Add(dtpIde)
                    GradientPanelXP1.Controls.Add(dtpIde)
                    aceptar.Top = 215
                    aceptar.Left = aceptar.Left - 2
                    Etiqueta.Location = New Point(221, 24)
                    Etiqueta.Width = 157
                    Etiqueta.Height = 40
                    lblFnac = New Label()
                    With lblFnac
                        .Location = New Point(225, 81)
                        .AutoSize = False
                        .Width = 106
                        .Height = 13
                        .Text = "Fecha de nacimiento"
                        .ForeColor = Color.Blue
                        .BackColor = Color.Transparent
                    End With
                    Me.Controls.Add(lblFnac)
                    GradientPanelXP1.Controls.Add(lblFnac)
                    lblFIde = New Label()
                    With lblFIde
                        .Location = New Point(225, 133)
                        .AutoSize = False
                        .Width = 120
                        .Height = 13
                        .Text = "Fecha de identificación"
                        .ForeColor = Color.Blue
                        .BackColor = Color.Transparent
                    End With
                    Me.Controls.Add(lblFIde)
                    GradientPanelXP1.Controls.Add(lblFIde)
                ' Fechas_CLM builds the same pickers at 100 and 155 and the same captions at 81
                ' and 133. Only the code that selects it differs.
                Case "Fechas_CLM"
                    c = "Introduzca la fecha de nacimiento y/o de identificación." & vbCr & "Recuerde que la de nacimiento ha de ser anterior a la identificación"
                    dtpNac = New DateTimePicker()
                    dtpNac.Location = New Point(255, 100)
                    dtpNac.Format = DateTimePickerFormat.Short
                    dtpNac.Width = 90
                    dtpNac.Height = 20
                    Try
                        dtpNac.Value = Date.Parse(_FechaNac)
                    Catch ex As Exception
                        dtpNac.Value = Today
                    End Try
                    Me.Controls.Add(dtpNac)
                    GradientPanelXP1.Controls.Add(dtpNac)
                    dtpIde = New DateTimePicker()
                    dtpIde.Location = New Point(255, 155)
                    dtpIde.Format = DateTimePickerFormat.Short
                    dtpIde.Width = 90
                    dtpIde.Height = 20
                    ' Here both dates fall back to today on a parse failure, so this case never
                    ' throws on a bad date.
                    Try
                        dtpIde.Value = Date.Parse(_FechaIde)
                    Catch ex As Exception
                        dtpIde.Value = Today
                    End Try
                    Me.Controls.Add(dtpIde)
                    GradientPanelXP1.Controls.Add(dtpIde)
                    aceptar.Top = 215
                    aceptar.Left = aceptar.Left - 2
                    Etiqueta.Location = New Point(221, 24)
                    Etiqueta.Width = 157
                    Etiqueta.Height = 40
                    lblFnac = New Label()
                    With lblFnac
                        .Location = New Point(225, 81)
                        .AutoSize = False
                        .Width = 106
                        .Height = 13
                        .Text = "Fecha de nacimiento"
                        .ForeColor = Color.Blue
                        .BackColor = Color.Transparent
                    End With
                    Me.Controls.Add(lblFnac)
                    GradientPanelXP1.Controls.Add(lblFnac)
                    lblFIde = New Label()
                    With lblFIde
                        .Location = New Point(225, 133)
                        .AutoSize = False
                        .Width = 120
                        .Height = 13
                        .Text = "Fecha de identificación"
                        .ForeColor = Color.Blue
                        .BackColor = Color.Transparent
                    End With
                    Me.Controls.Add(lblFIde)
                    GradientPanelXP1.Controls.Add(lblFIde)
                Case "Fechas_CLM2"
                    ' Fechas_CLM2 uses the identical prompt and layout.
                    c = "Introduzca la fecha de nacimiento y/o de identificación." & vbCr & "Recuerde que la de nacimiento ha de ser anterior a la identificación"
                    dtpNac = New DateTimePicker()
                    dtpNac.Location = New Point(255, 100)
                    dtpNac.Format = DateTimePickerFormat.Short
                    dtpNac.Width = 90
                    dtpNac.Height = 20
                    Try
                        dtpNac.Value = Date.Parse(_FechaNac)
                    Catch ex As Exception
                        dtpNac.Value = Today
                    End Try
                    Me.Controls.Add(dtpNac)
                    GradientPanelXP1.Controls.Add(dtpNac)
                    dtpIde = New DateTimePicker()
                    dtpIde.Location = New Point(255, 155)
                    dtpIde.Format = DateTimePickerFormat.Short
                    dtpIde.Width = 90
                    dtpIde.Height = 20
                    Try
                        dtpIde.Value = Date.Parse(_FechaIde)
                    Catch ex As Exception
                        dtpIde.Value = Today
                    End Try
                    Me.Controls.Add(dtpIde)
                    GradientPanelXP1.Controls.Add(dtpIde)
                    aceptar.Top = 215
                    aceptar.Left = aceptar.Left - 2
                    Etiqueta.Location = New Point(221, 24)
                    Etiqueta.Width = 157
                    Etiqueta.Height = 40
                    lblFnac = New Label()
                    With lblFnac
                        .Location = New Point(225, 81)
                        .AutoSize = False
                        .Width = 106
                        .Height = 13
                        .Text = "Fecha de nacimiento"
                        .ForeColor = Color.Blue
                        .BackColor = Color.Transparent
                    End With
                    Me.Controls.Add(lblFnac)
                    GradientPanelXP1.Controls.Add(lblFnac)
                    lblFIde = New Label()
                    With lblFIde
                        .Location = New Point(225, 133)
                        .AutoSize = False
                        .Width = 120
                        .Height = 13
                        .Text = "Fecha de identificación"
                        .ForeColor = Color.Blue
                        .BackColor = Color.Transparent
                    End With
                    Me.Controls.Add(lblFIde)
                    GradientPanelXP1.Controls.Add(lblFIde)
                Case "Fechas_CLM_Cebadero"
                    ' Fechas_CLM_Cebadero uses the identical prompt and layout as well.
                    c = "Introduzca la fecha de nacimiento y/o de identificación." & vbCr & "Recuerde que la de nacimiento ha de ser anterior a la identificación"
                    dtpNac = New DateTimePicker()
                    dtpNac.Location = New Point(255, 100)
                    dtpNac.Format = DateTimePickerFormat.Short
                    dtpNac.Width = 90
                    dtpNac.Height = 20
                    Try
                        dtpNac.Value = Date.Parse(_FechaNac)
                    Catch ex As Exception
                        dtpNac.Value = Today
                    End Try
                    Me.Controls.Add(dtpNac)
                    GradientPanelXP1.Controls.Add(dtpNac)
                    dtpIde = New DateTimePicker()
                    dtpIde.Location = New Point(255, 155)
                    dtpIde.Format = DateTimePickerFormat.Short
                    dtpIde.Width = 90
                    dtpIde.Height = 20
                    Try
                        dtpIde.Value = Date.Parse(_FechaIde)
                    Catch ex As Exception
                        dtpIde.Value = Today
                    End Try
                    Me.Controls.Add(dtpIde)
                    GradientPanelXP1.Controls.Add(dtpIde)
                    aceptar.Top = 215
                    aceptar.Left = aceptar.Left - 2
                    Etiqueta.Location = New Point(221, 24)
                    Etiqueta.Width = 157
                    Etiqueta.Height = 40
                    lblFnac = New Label()
                    With lblFnac
                        .Location = New Point(225, 81)
                        .AutoSize = False
                        .Width = 106
                        .Height = 13
                        .Text = "Fecha de nacimiento"
                        .ForeColor = Color.Blue
                        .BackColor = Color.Transparent
                    End With
                    Me.Controls.Add(lblFnac)
                    GradientPanelXP1.Controls.Add(lblFnac)
                    lblFIde = New Label()
                    With lblFIde
                        .Location = New Point(225, 133)
                        .AutoSize = False
                        .Width = 120
                        .Height = 13
                        .Text = "Fecha de identificación"
                        .ForeColor = Color.Blue
                        .BackColor = Color.Transparent
                    End With
                    Me.Controls.Add(lblFIde)
                    GradientPanelXP1.Controls.Add(lblFIde)
                Case "Fechas_Aries_AND"
                    ' Fechas_Aries_AND is set by ariesTubo when the AriesAND alert mentions fecha.
                    ' The layout matches the other date cases.
                    c = "Introduzca la fecha de nacimiento y/o de identificación." & vbCr & "Recuerde que la de nacimiento ha de ser anterior a la identificación"
                    dtpNac = New DateTimePicker()
                    dtpNac.Location = New Point(255, 100)
                    dtpNac.Format = DateTimePickerFormat.Short
                    dtpNac.Width = 90
                    dtpNac.Height = 20
                    Try
                        dtpNac.Value = Date.Parse(_FechaNac)
                    Catch ex As Exception
                        dtpNac.Value = Today
                    End Try
                    Me.Controls.Add(dtpNac)
                    GradientPanelXP1.Controls.Add(dtpNac)
                    dtpIde = New DateTimePicker()
                    dtpIde.Location = New Point(255, 155)
                    dtpIde.Format = DateTimePickerFormat.Short
                    dtpIde.Width = 90
                    dtpIde.Height = 20
                    Try
                        dtpIde.Value = Date.Parse(_FechaIde)
                    Catch ex As Exception
                        dtpIde.Value = Today
                    End Try
                    Me.Controls.Add(dtpIde)
                    GradientPanelXP1.Controls.Add(dtpIde)
                    aceptar.Top = 215
                    aceptar.Left = aceptar.Left - 2
                    Etiqueta.Location = New Point(221, 24)
                    Etiqueta.Width = 157
                    Etiqueta.Height = 40
                    lblFnac = New Label()
                    With lblFnac
                        .Location = New Point(225, 81)
                        .AutoSize = False
                        .Width = 106
                        .Height = 13
                        .Text = "Fecha de nacimiento"
                        .ForeColor = Color.Blue
                        .BackColor = Color.Transparent
                    End With
                    Me.Controls.Add(lblFnac)
                    GradientPanelXP1.Controls.Add(lblFnac)
                    lblFIde = New Label()
                    With lblFIde
                        .Location = New Point(225, 133)
                        .AutoSize = False
                        .Width = 120
                        .Height = 13
                        .Text = "Fecha de identificación"
                        .ForeColor = Color.Blue
                        .BackColor = Color.Transparent
                    End With
                    Me.Controls.Add(lblFIde)
                    GradientPanelXP1.Controls.Add(lblFIde)
                Case "Fechas_CyL"
                    ' Fechas_CyL uses the same two pickers, captions and button position as the
                    ' other date codes.
                    c = "Introduzca la fecha de nacimiento y/o de identificación." & vbCr & "Recuerde que la de nacimiento ha de ser anterior a la identificación"
                    dtpNac = New DateTimePicker()
                    dtpNac.Location = New Point(255, 100)
                    dtpNac.Format = DateTimePickerFormat.Short
                    dtpNac.Width = 90
                    dtpNac.Height = 20
                    Try
                        dtpNac.Value = Date.Parse(_FechaNac)
                    Catch ex As Exception
                        dtpNac.Value = Today
                    End Try
                    Me.Controls.Add(dtpNac)
                    GradientPanelXP1.Controls.Add(dtpNac)
                    dtpIde = New DateTimePicker()
                    dtpIde.Location = New Point(255, 155)
                    dtpIde.Format = DateTimePickerFormat.Short
                    dtpIde.Width = 90
                    dtpIde.Height = 20
                    Try
                        dtpIde.Value = Date.Parse(_FechaIde)
                    Catch ex As Exception
                        dtpIde.Value = Today
                    End Try
                    Me.Controls.Add(dtpIde)
                    GradientPanelXP1.Controls.Add(dtpIde)
                    aceptar.Top = 215
                    aceptar.Left = aceptar.Left - 2
                    Etiqueta.Location = New Point(221, 24)
                    Etiqueta.Width = 157
                    Etiqueta.Height = 40
                    lblFnac = New Label()
                    With lblFnac
                        .Location = New Point(225, 81)
                        .AutoSize = False
                        .Width = 106
                        .Height = 13
                        .Text = "Fecha de nacimiento"
                        .ForeColor = Color.Blue
                        .BackColor = Color.Transparent
                    End With
                    Me.Controls.Add(lblFnac)
                    GradientPanelXP1.Controls.Add(lblFnac)
                    lblFIde = New Label()
                    With lblFIde
                        .Location = New Point(225, 133)
                        .AutoSize = False
                        .Width = 120
                        .Height = 13
                        .Text = "Fecha de identificación"
                        .ForeColor = Color.Blue
                        .BackColor = Color.Transparent
                    End With
                    Me.Controls.Add(lblFIde)
                    GradientPanelXP1.Controls.Add(lblFIde)
                Case "Fechas_Argn"
                    ' Fechas_Argn uses the same date layout. Its pickers replace whatever dtpNac
                    ' and dtpIde held before.
                    c = "Introduzca la fecha de nacimiento y/o de identificación." & vbCr & "Recuerde que la de nacimiento ha de ser anterior a la identificación"
                    dtpNac = New DateTimePicker()
                    dtpNac.Location = New Point(255, 100)
                    dtpNac.Format = DateTimePickerFormat.Short
                    dtpNac.Width = 90
                    dtpNac.Height = 20
                    Try
                        dtpNac.Value = Date.Parse(_FechaNac)
                    Catch ex As Exception
                        dtpNac.Value = Today
                    End Try
                    Me.Controls.Add(dtpNac)
                    GradientPanelXP1.Controls.Add(dtpNac)
                    dtpIde = New DateTimePicker()
                    dtpIde.Location = New Point(255, 155)
                    dtpIde.Format = DateTimePickerFormat.Short
                    dtpIde.Width = 90
                    dtpIde.Height = 20
                    Try
                        dtpIde.Value = Date.Parse(_FechaIde)
                    Catch ex As Exception
                        dtpIde.Value = Today
                    End Try
                    Me.Controls.Add(dtpIde)
                    GradientPanelXP1.Controls.Add(dtpIde)
                    aceptar.Top = 215
                    aceptar.Left = aceptar.Left - 2
                    Etiqueta.Location = New Point(221, 24)
                    Etiqueta.Width = 157
                    Etiqueta.Height = 40
                    lblFnac = New Label()
                    With lblFnac
                        .Location = New Point(225, 81)
                        .AutoSize = False
                        .Width = 106
                        .Height = 13
                        .Text = "Fecha de nacimiento"
                        .ForeColor = Color.Blue
                        .BackColor = Color.Transparent
                    End With
                    Me.Controls.Add(lblFnac)
                    GradientPanelXP1.Controls.Add(lblFnac)
                    lblFIde = New Label()
                    With lblFIde
                        .Location = New Point(225, 133)
                        .AutoSize = False
                        .Width = 120
                        .Height = 13
                        .Text = "Fecha de identificación"
                        .ForeColor = Color.Blue
                        .BackColor = Color.Transparent
                    End With
                    Me.Controls.Add(lblFIde)
                    GradientPanelXP1.Controls.Add(lblFIde)
                Case "Fechas_Argn3"
                    ' Fechas_Argn3 repeats the Fechas_Argn layout unchanged.
                    c = "Introduzca la fecha de nacimiento y/o de identificación." & vbCr & "Recuerde que la de nacimiento ha de ser anterior a la identificación"
                    dtpNac = New DateTimePicker()
                    dtpNac.Location = New Point(255, 100)
                    dtpNac.Format = DateTimePickerFormat.Short
                    dtpNac.Width = 90
                    dtpNac.Height = 20
                    Try
                        dtpNac.Value = Date.Parse(_FechaNac)
                    Catch ex As Exception
                        dtpNac.Value = Today
                    End Try
                    Me.Controls.Add(dtpNac)
                    GradientPanelXP1.Controls.Add(dtpNac)
                    dtpIde = New DateTimePicker()
                    dtpIde.Location = New Point(255, 155)
                    dtpIde.Format = DateTimePickerFormat.Short
                    dtpIde.Width = 90
                    dtpIde.Height = 20
                    Try
                        dtpIde.Value = Date.Parse(_FechaIde)
                    Catch ex As Exception
                        dtpIde.Value = Today
                    End Try
                    Me.Controls.Add(dtpIde)
                    GradientPanelXP1.Controls.Add(dtpIde)
                    aceptar.Top = 215
                    aceptar.Left = aceptar.Left - 2
                    Etiqueta.Location = New Point(221, 24)
                    Etiqueta.Width = 157
                    Etiqueta.Height = 40
                    lblFnac = New Label()
                    With lblFnac
                        .Location = New Point(225, 81)
                        .AutoSize = False
                        .Width = 106
                        .Height = 13
                        .Text = "Fecha de nacimiento"
                        .ForeColor = Color.Blue
                        .BackColor = Color.Transparent
                    End With
                    Me.Controls.Add(lblFnac)
                    GradientPanelXP1.Controls.Add(lblFnac)
                    lblFIde = New Label()
                    With lblFIde
                        .Location = New Point(225, 133)
                        .AutoSize = False
                        .Width = 120
                        .Height = 13
                        .Text = "Fecha de identificación"
                        .ForeColor = Color.Blue
                        .BackColor = Color.Transparent
                    End With
                    Me.Controls.Add(lblFIde)
                    GradientPanelXP1.Controls.Add(lblFIde)
                Case "Tubo_Argn"
                    ' Tubo_Argn matches no branch above, so this case builds its whole input here
                    ' rather than reusing the text box.
                    c = "Introduce el identificador de tubo"
                    ' This replaces the txtDNI field with a new box. It gets RecogeTxtDNI, so a later
                    ' text prompt that reuses the box still collects its value, and RecogeKeyTxtDNI,
                    ' whose Enter accepts as txtDNIKeypress does.
                    txtDNI = New TextBox
                    txtDNI.Text = ""
                    ' The code box spans 270 to 300 and the number box 302 to 332, so the pair is
                    ' centred near x 300 like the rest of the column.
                    txtDNI.Location = New Point(270, 120)
                    txtDNI.Width = 30
                    txtDNI.MaxLength = 3
                    txtDNI.TextAlign = HorizontalAlignment.Center
                    Me.Controls.Add(txtDNI)
                    GradientPanelXP1.Controls.Add(txtDNI)
                    AddHandler txtDNI.TextChanged, AddressOf RecogeTxtDNI
                    AddHandler txtDNI.KeyPress, AddressOf RecogeKeyTxtDNI
                    ' txtNumTubo is a fresh box each time. It gets only RecogeTxtNumTubo on
                    ' KeyPress and no TextChanged handler, unlike the code box.
                    txtNumTubo = New TextBox
                    With txtNumTubo
                        .Text = ""
                        ' The code box spans 270 to 300, so this number box starts 2 pixels later
                        ' at 302 and ends at 332.
                        .Location = New Point(302, 120)
                        .Width = 30
                        .MaxLength = 4
                        .TextAlign = HorizontalAlignment.Center
                    End With
                    Me.Controls.Add(txtNumTubo)
                    GradientPanelXP1.Controls.Add(txtNumTubo)
                    AddHandler txtNumTubo.KeyPress, AddressOf RecogeTxtNumTubo
                    ' The label returns to 80 with a height of 100, as for the combo prompts.
                    ' TopCenter keeps its text above the boxes at 120.
                    Etiqueta.Location = New Point(225, 80)
                    Etiqueta.Width = 150
                    Etiqueta.Height = 100
                    ' Prefilled after the handlers are attached. Setting Text does not raise
                    ' KeyPress, so the order does not matter for these handlers.
                    txtDNI.Text = CodTubo
                    txtNumTubo.Text = NumTubo
                Case "Fechas_Aries"
                    ' Fechas_Aries is set by galnetia when the Aries alert mentions fecha. The
                    ' layout matches the other date cases.
                    c = "Introduzca la fecha de nacimiento y/o de identificación." & vbCr & "Recuerde que la de nacimiento ha de ser anterior a la identificación"
                    dtpNac = New DateTimePicker()
                    dtpNac.Location = New Point(255, 100)
                    dtpNac.Format = DateTimePickerFormat.Short
                    dtpNac.Width = 90
                    dtpNac.Height = 20
                    Try
                        dtpNac.Value = Date.Parse(_FechaNac)
                    Catch ex As Exception
                        dtpNac.Value = Today
                    End Try
                    Me.Controls.Add(dtpNac)
                    GradientPanelXP1.Controls.Add(dtpNac)
                    dtpIde = New DateTimePicker()
                    dtpIde.Location = New Point(255, 155)
                    dtpIde.Format = DateTimePickerFormat.Short
                    dtpIde.Width = 90
                    dtpIde.Height = 20
                    Try
                        dtpIde.Value = Date.Parse(_FechaIde)
                    Catch ex As Exception
                        dtpIde.Value = Today
                    End Try
                    Me.Controls.Add(dtpIde)
                    GradientPanelXP1.Controls.Add(dtpIde)
                    aceptar.Top = 215
                    aceptar.Left = aceptar.Left - 2
                    Etiqueta.Location = New Point(221, 24)
                    Etiqueta.Width = 157
                    Etiqueta.Height = 40
                    lblFnac = New Label()
                    With lblFnac
                        .Location = New Point(225, 81)
                        .AutoSize = False
                        .Width = 106
                        .Height = 13
                        .Text = "Fecha de nacimiento"
                        .ForeColor = Color.Blue
                        .BackColor = Color.Transparent
                    End With
                    Me.Controls.Add(lblFnac)
                    GradientPanelXP1.Controls.Add(lblFnac)
                    lblFIde = New Label()
                    With lblFIde
                        .Location = New Point(225, 133)
                        .AutoSize = False
                        .Width = 120
                        .Height = 13
                        .Text = "Fecha de identificación"
                        .ForeColor = Color.Blue
                        .BackColor = Color.Transparent
                    End With
                    Me.Controls.Add(lblFIde)
                    GradientPanelXP1.Controls.Add(lblFIde)
                ' These five codes share one layout, and both date parses fall back to today.
                Case "Fechas_EXT", "Fechas_EXT_Cebadero", "Fechas_MG", "Fechas_Valencia", "Fechas_Canarias"
                    c = "Introduzca la fecha de nacimiento y/o de identificación." & vbCr & "Recuerde que la de nacimiento ha de ser anterior a la identificación"
                    dtpNac = New DateTimePicker()
                    dtpNac.Location = New Point(255, 100)
                    dtpNac.Format = DateTimePickerFormat.Short
                    dtpNac.Width = 90
                    dtpNac.Height = 20
                    Try
                        dtpNac.Value = Date.Parse(_FechaNac)
                    Catch ex As Exception
                        dtpNac.Value = Today
                    End Try
                    Me.Controls.Add(dtpNac)
                    GradientPanelXP1.Controls.Add(dtpNac)
                    dtpIde = New DateTimePicker()
                    dtpIde.Location = New Point(255, 155)
                    dtpIde.Format = DateTimePickerFormat.Short
                    dtpIde.Width = 90
                    dtpIde.Height = 20
                    Try
                        dtpIde.Value = Date.Parse(_FechaIde)
                    Catch ex As Exception
                        dtpIde.Value = Today
                    End Try
                    Me.Controls.Add(dtpIde)
                    GradientPanelXP1.Controls.Add(dtpIde)
                    aceptar.Top = 215
                    aceptar.Left = aceptar.Left - 2
                    Etiqueta.Location = New Point(221, 24)
                    Etiqueta.Width = 157
                    Etiqueta.Height = 40
                    lblFnac = New Label()
                    With lblFnac
                        .Location = New Point(225, 81)
                        .AutoSize = False
                        .Width = 106
                        .Height = 13
                        .Text = "Fecha de nacimiento"
                        .ForeColor = Color.Blue
                        .BackColor = Color.Transparent
                    End With
                    Me.Controls.Add(lblFnac)
                    GradientPanelXP1.Controls.Add(lblFnac)
                    lblFIde = New Label()
                    With lblFIde
                        .Location = New Point(225, 133)
                        .AutoSize = False
                        .Width = 120
                        .Height = 13
                        .Text = "Fecha de identificación"
                        .ForeColor = Color.Blue
                        .BackColor = Color.Transparent
                    End With
                    Me.Controls.Add(lblFIde)
                    GradientPanelXP1.Controls.Add(lblFIde)
                Case "Tubo_Aries"
                    ' Tubo_Aries builds the same two-box input as Tubo_Argn and replaces txtDNI in
                    ' the same way.
                    c = "Introduce el identificador de tubo"
                    ' Same two-box layout as Tubo_Argn: code box 270 to 300 with at most 3
                    ' characters, number box 302 to 332 with at most 4.
                    txtDNI = New TextBox
                    txtDNI.Text = ""
                    txtDNI.Location = New Point(270, 120)
                    txtDNI.Width = 30
                    txtDNI.MaxLength = 3
                    txtDNI.TextAlign = HorizontalAlignment.Center
                    Me.Controls.Add(txtDNI)
                    GradientPanelXP1.Controls.Add(txtDNI)
                    AddHandler txtDNI.TextChanged, AddressOf RecogeTxtDNI
                    AddHandler txtDNI.KeyPress, AddressOf RecogeKeyTxtDNI
                    txtNumTubo = New TextBox
                    With txtNumTubo
                        .Text = ""
                        .Location = New Point(302, 120)
                        .Width = 30
                        .MaxLength = 4
                        .TextAlign = HorizontalAlignment.Center
                    End With
                    Me.Controls.Add(txtNumTubo)
                    GradientPanelXP1.Controls.Add(txtNumTubo)
                    AddHandler txtNumTubo.KeyPress, AddressOf RecogeTxtNumTubo
                    Etiqueta.Location = New Point(225, 80)
                    Etiqueta.Width = 150
                    Etiqueta.Height = 100
                    ' CodTubo and NumTubo fill the two boxes, so the user corrects the current
                    ' tube values rather than typing them from scratch.
                    txtDNI.Text = CodTubo
                    txtNumTubo.Text = NumTubo

            End Select
            ' If a code matched none of the branches or cases, c is still "" and the label shows
            ' nothing.
            Etiqueta.Text = c
            ' The label is added after the inputs, so it comes last in the panel's collection and
            ' is drawn behind them. That is why its tall transparent box can overlap the combo,
            ' text box and button without hiding them.
            Me.Controls.Add(Etiqueta)
            GradientPanelXP1.Controls.Add(Etiqueta)
            ' Repaints the newly added controls before the form is resized.
            Me.Update()
            ' A width of 400 uncovers the column right of x 220 where these controls sit.
            ' aceptar_LaRioja_click shrinks the form back to 236 after clearing that column, and
            ' genera_controles_LaRioja opens the same width.
            Me.Width = 400
            ' When CHK is True, chkTodos is made the first time. It goes 3 pixels under the button,
            ' e.g. 145 + 30 + 3 = 178, or 215 + 30 + 3 = 248 after a Fechas_ case moved the
            ' button.
            If CHK = True Then
                If chkTodos Is Nothing Then chkTodos = New CheckBox
                chkTodos.Text = "Aplicar a todos"
                chkTodos.Top = aceptar.Top + aceptar.Height + 3
                ' Left follows the button: 250 normally, or 248 after a Fechas_ case has shifted
                ' it.
                chkTodos.Left = aceptar.Left
                ' Transparent like the label, so the panel's gradient shows behind the checkbox
                ' text.
                chkTodos.BackColor = Color.Transparent
                ' Matching the label's colour and width keeps the checkbox text in the same style
                ' and lets it wrap in the same column.
                chkTodos.ForeColor = Etiqueta.ForeColor
                chkTodos.Width = Etiqueta.Width
                AddHandler chkTodos.CheckedChanged, AddressOf CheckBox1_CheckedChanged
                ' The checkbox is added to the panel only, unlike the other controls, which also
                ' go through Me.Controls first.
                GradientPanelXP1.Controls.Add(chkTodos)
            Else
                ' With CHK False, an existing chkTodos from an earlier call is left as it is.
                ' Nothing here hides or removes it.
                If chkTodos Is Nothing Then
                Else
                End If
            End If
        End If
    End Sub
End Class

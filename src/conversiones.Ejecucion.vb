' Handles a double-click on the L_conversores list by first checking the custom-name option and
' then running the conversion routine whose item text matches. The visible text of each list entry
' is the only key linking it to code. When radioCustom is checked and txtNombre is blank, the
' handler flashes a warning on label1 and txtNombre and returns without converting. Otherwise one
' Select Case on the first selected item's text calls a single routine, often with flags or
' indices that pick a variant. Several texts differ only by trailing spaces or by a space before a
' parenthesis, and those spaces choose different calls; unmatched texts ending in ".une" are
' passed to Separacion as file names under a programas folder beside the executable.
Partial Public Class conversiones
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Runs on every double-click of the list, including one that leaves nothing selected, which is
    ''' why the selection count is checked first. The arguments passed below are constants, apart
    ''' from origen for the spreadsheet export and the built path for .une entries.
    ''' </summary>
    Private Sub L_conversores_DoubleClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles L_conversores.DoubleClick

        ' Guards SelectedItems.Item(0) below, since with no selection that index would throw. When
        ' several items are selected, only the first one drives the dispatch.
        If Me.L_conversores.SelectedIndices.Count > 0 Then

            ' Trim makes a name of only spaces count as empty, so "   " is rejected like "". The
            ' check runs before any item text is looked at, so it blocks every entry in the list,
            ' not only particular conversions.
            If Me.radioCustom.Checked = True And Me.txtNombre.Text.Trim = "" Then

                ' Warning blink: the message and red background are shown and cleared three times,
                ' with a pause of espera(0.2) after each change, six pauses in all.
                Me.label1.ForeColor = Color.Red
                Me.label1.Text = "Escribir un nombre válido"
                Me.txtNombre.BackColor = Color.Red
                espera(0.2)
                Me.label1.Text = ""
                Me.txtNombre.BackColor = Color.White
                espera(0.2)
                Me.label1.Text = "Escribir un nombre válido"
                Me.txtNombre.BackColor = Color.Red
                espera(0.2)
                Me.label1.Text = ""
                Me.txtNombre.BackColor = Color.White
                espera(0.2)
                Me.label1.Text = "Escribir un nombre válido"
                Me.txtNombre.BackColor = Color.Red
                espera(0.2)
                Me.label1.Text = ""
                Me.txtNombre.BackColor = Color.White
                espera(0.2)
                ' Ends with the message visible and txtNombre back to white, so only the label
                ' keeps showing the error once the blink is over.
                Me.label1.Text = "Escribir un nombre válido"
                Me.label1.Focus()

                ' Leaves before the Select Case, so nothing converts until a non-blank name is
                ' typed or the custom option is cleared.
                Exit Sub

            End If

            '        Aquí viene selección
            Select Case Me.L_conversores.SelectedItems.Item(0).Text

                ' Matching uses the exact item text. Under VB's default binary comparison, case
                ' and whitespace both matter. Only the first matching Case runs, so a duplicate
                ' text added lower down would never be reached, and renaming or trimming a list
                ' entry silently moves it to another branch or to Case Else.
                Case "La Rioja (Altas)"
                    LaRioja(0)

                Case "La Rioja (Censo)"
                    LaRioja(1)

                Case "La Rioja (Censo + Altas)"
                    LaRioja(2)

                ' Differs from "La Rioja (Censo)" only by a trailing space, which selects index 3
                ' instead of 1. The four La Rioja entries pass 0 to 3.
                Case "La Rioja (Censo) "
                    LaRioja(3)

                Case "Excel"
                    ExportarXLS(origen)

                Case "SCRAPIE CLM"
                    ScrapieCLM()

                Case "Word"
                    ' The argument "" & vbTab & "" evaluates to a one-character string holding a
                    ' single tab.
                    ExportarWord("" & vbTab & "")
                Case "CITA IVIA"
                    CITA_IVIA()

                Case "Nodrizas"

                    Nodrizas()

                Case "Quesos Pajarete"
                    QuesosAllevel()

                Case "Identificación Castilla y León"

                    CYL()


                Case "Cebadero CYL"

                    ' The text without a trailing space passes True; the same text with a trailing
                    ' space, below, passes False.
                    CYL_Cebaderos(True)

                Case "Cebadero CYL "
                    CYL_Cebaderos(False)

                Case "Identificación Andalucia"
                    Andalucia()

                Case "Recenso Murcia"
                    CensoMurcia()

                Case "Aragón (Id. Oficial)"
                    ConversionAragon()

                Case "Aragón Cebadero"
                    Aragon_Cebadero()

                Case "Aragón [Excel]"
                    ConversionAragonXls()

                Case "Dorrator"
                    Dorrator()
                Case "Aries"
                    galnetia()
                Case "ALNOZA - Sangre"
                    TareasAlnoza(0)
                Case "ALNOZA - Censo"
                    TareasAlnoza(1)
                Case "ALNOZA - Pérdidas"
                    TareasAlnoza(2)
                Case "OSCA"
                    OSCA()
                ' Four trailing spaces separate this entry from "Aries" above, which calls
                ' galnetia. "ARIES" further down is a third, distinct key under binary comparison.
                Case "Aries    "
                    ariesTubo()

                Case "Asoc. Murciano-Granadina"
                    AscMurGra()
                Case "Ordeño GALNETIA"
                    OrdeñoGalnetia()

                Case "Ordeño GALNETIA(Solo ordeños)"
                    OrdeñoGalnetiaSoloOrdeños()
                Case "Castilla-La Mancha (SIGCA)"
                    CastillaLaMancha()
                Case "Castilla-La Mancha(SIGCA)"
                    CastillaLaMancha2()

                Case "CLM Cebadero"
                    Cebadero_CLM()

                Case "Exportar a HiD Centurion"
                    IniciarCenturion()
                Case "Tareas de Granja(Separado)"
                    TareasDeGranjaSeparado()
                Case "Tareas de Granja"
                    TareasDeGranja()
                ' A trailing space on either Tareas de Granja text switches to the Alarmas variant
                ' of the matching routine.
                Case "Tareas de Granja(Separado) "
                    TareasDeGranjaSeparadoAlarmas()
                Case "Tareas de Granja "
                    TareasDeGranjaAlarmas()
                Case "Identificación Extremadura"
                    Extremadura()
                Case "Identificación Extremadura "
                    Extremadura2()
                Case "Extremadura Cebadero"
                    Extremadura_Cebadero()
                Case "Comunidad de Madrid(RIIA)"
                    MadridRIIA()
                Case "Comunidad de Madrid(Genotipado)"
                    MadridGenotipado()

                Case "Lectura continua(Sin duplicados)"
                    continuaSinDuplicados()
                Case "Italia (Prionics)"
                    ItaliaPrionics()
                Case "Saneamiento Cal Privarel"
                    SaneamientoCalPrivarel()
                Case "Lectura continua(Formato Aragón)"
                    ContinuaAragon()

                Case "Lect. continua(Aragón - Recenso)"
                    Aragon_Recenso()

                Case "L.Continua (Clasificados)"

                    ContinuaADSMitaVia()

                Case "GARSANOR"
                    Garsanor()
                Case "GARSANOR (Bajas Corderos)"
                    GarsanorBajaCorderos()
                Case "Fomento agrícola"
                    FomentoAgricola()

                    ' Delaval
                Case "DeLaval (Parideras)"
                    PariderasDeLaval()
                Case "DeLaval (Nuevos registros)"
                    NuevosDeLaval()
                Case "DeLaval(Nuevos registros/partos)"
                    DeLavalNuevosYParideras()
                Case "DeLaval(Bajas)"

                    DeLaval_Bajas()


#Region "CLM (evitar plantillas)"


                ' The surrounding #Region only folds this block in the editor and has no effect on
                ' which Case matches.
                Case "CLM Saneamiento"
                    SaneamientoCLM()

                Case "CLM Saneamiento "
                    SaneamientoCLMLOG()

                Case "CLM Informe pérdidas"

                    PerdidasCLM()

                Case "CLM Informe pérdidas "
                    PerdidasCLMLog()

                Case "CLM Recenso "
                    ' RecensoCLM flags follow the text. The first is True when the text ends in a
                    ' space, the second when it contains "+Saneamiento", and the third when it
                    ' mentions Identificación or ID. For example, "CLM Recenso (+Saneamiento + ID)
                    ' " gives (True, True, True) and "CLM Recenso" gives (False, False, False).
                    RecensoCLM(True, False, False)


                Case "CLM Recenso (+Saneamiento) "
                    RecensoCLM(True, True, False)
                Case "CLM Recenso (+ Identificación) "
                    RecensoCLM(True, False, True)
                Case "CLM Recenso (+ Identificación)"
                    RecensoCLM(False, False, True)

                Case "CLM Recenso (+Saneamiento + ID) "
                    RecensoCLM(True, True, True)
                Case "CLM Recenso"
                    RecensoCLM(False, False, False)
                Case "CLM Recenso (+Saneamiento)"
                    RecensoCLM(False, True, False)
                Case "CLM Recenso (+Saneamiento + ID)"
                    RecensoCLM(False, True, True)

                Case "Saneamiento CLM"


                    ' CLMSaneamiento4 takes the TipoCLM value named by the text, plus a flag that
                    ' is True exactly for the variants ending in a space. For example, "Recenso
                    ' CLM (+Saneamiento) " passes RecensoSaneamiento and True.
                    CLMSaneamiento4(TipoCLM.Saneamiento, False)

                Case "Saneamiento CLM "
                    CLMSaneamiento4(TipoCLM.Saneamiento, True)


                Case "Recenso CLM "
                    CLMSaneamiento4(TipoCLM.Recenso, True)
                Case "Recenso CLM"
                    CLMSaneamiento4(TipoCLM.Recenso, False)

                Case "Recenso CLM (+Saneamiento) "
                    CLMSaneamiento4(TipoCLM.RecensoSaneamiento, True)
                Case "Recenso CLM (+Saneamiento)"
                    CLMSaneamiento4(TipoCLM.RecensoSaneamiento, False)

                Case "Informe pérdidas CLM"

                    ' This entry and the plain "Informe pérdidas" entry below both reach
                    ' PerdidasCLM2. Their trailing-space forms both go to PerdidasCLM2Log.
                    PerdidasCLM2()
                Case "Informe pérdidas CLM "

                    PerdidasCLM2Log()

                Case "Recenso CLM (+ Identificación) "
                    CLMSaneamiento4(TipoCLM.RecensoID, True)
                Case "Recenso CLM (+ Identificación)"
                    CLMSaneamiento4(TipoCLM.RecensoID, False)

                Case "Recenso CLM (+Saneamiento + ID) "


                    CLMSaneamiento4(TipoCLM.RecensoSaneamientoID, True)
                Case "Recenso CLM (+Saneamiento + ID)"
                    CLMSaneamiento4(TipoCLM.RecensoSaneamientoID, False)
#End Region
                ' Unprefixed entries use RecensoCLM2 with the same flag pattern as RecensoCLM:
                ' trailing space sets the first flag, Saneamiento the second, and Identificación
                ' or ID the third. The Call keyword used on some lines changes nothing.
                Case "Recenso"
                    RecensoCLM2(False, False, False)
                Case "Saneamiento"
                    Call SaneamientoCLM2(False)
                Case "Recenso (+Saneamiento)"
                    Call RecensoCLM2(False, True, False)

                Case "Recenso (+ Identificación)"
                    Call RecensoCLM2(False, False, True)

                Case "Recenso (+Saneamiento + ID)"

                    RecensoCLM2(False, True, True)

                Case "Informe pérdidas"

                    PerdidasCLM2()

                Case "Recenso "
                    Call RecensoCLM2(True, False, False)

                Case "Saneamiento "
                    Call SaneamientoCLM2(True)


                Case "Recenso (+Saneamiento) "

                    Call RecensoCLM2(True, True, False)

                Case "Recenso (+ Identificación) "
                    Call RecensoCLM2(True, False, True)

                Case "Recenso (+Saneamiento + ID) "
                    Call RecensoCLM2(True, True, True)

                Case "Informe pérdidas "
                    PerdidasCLM2Log()

                Case "DORRATOR Sangrado"
                    DorratorSangrado()

                Case "Elvizo"

                    Elvizo()

                Case "ISAGRI(RG)"

                    ISAGRIRG()


                Case "ISAGRI(RG-Corderos)"

                    ISAGRIRG_Corderos()

                Case "Aragón (Animales presentes)"

                    AragonPresentes()
                Case "Aragón (Pérdidas)"
                    AragonPerdidas()


                ' The trailing space routes to AragonPresentes2 instead of AragonPresentes.
                Case "Aragón (Animales presentes) "
                    AragonPresentes2()

                Case "Sangrado/Recenso"
                    DorratorADS()


                Case "Reposición"
                    dorratorADSReposicion()


                Case "Aragón (LOG)"
                    ' Two unrelated-looking texts share ConversionAragonLOG. "Aragón (LOG)" passes
                    ' False and "Nuevos Animales" passes True.
                    ConversionAragonLOG(False)

                Case "Nuevos Animales"
                    ConversionAragonLOG(True)

                Case "ISAGRI Partos"

                    ' The plain Partos text passes False and its parenthesised variant passes
                    ' True.
                    IsagriPartos(False)
                Case "ISAGRI Partos (Ixvonor)"
                    IsagriPartos(True)
                Case "Agrupación WELRATO"

                    AgrWelrato()
                Case "Meldedor"

                    ConvMeldedor()
                Case "Meldedor II"

                    ConvMeldedor2()
                Case "Meldedor 3"

                    ConvMeldedor3()
                Case "Meldedor NUEVO"

                    ConvMeldedorNUEVO()
                Case "Meldedor NUEVO2"

                    ConvMeldedorNUEVO2()
                Case "Meldedor NUEVO4"

                    ConvMeldedorNUEVO4()

                Case "VALVILIA"

                    ConvVALVILIA()

                Case "VALVILIA II"

                    ConvVALVILIA2()

                Case "BRILATOR"

                    ConvBrilator()
                Case "Agrupación WELRATO 2"

                    AgrWelrato2()
                Case "Libro Assaf"

                    LAssaf()
                Case "SAT Garbetix"

                    SATGarbetix()
                Case "ISAGAN"

                    XlsISAGAN()

                Case "RIIAOC (Comunidad Valenciana)"

                    RIIAOC()
                Case "RIIAOC (C. Valenciana)"

                    RIIAOC2()
                Case "Islas Canarias (Identificación oficial)"

                    IslasCanarias()

                Case "Ovino Gardenix"
                    OvGardenix()

                Case "Ovino Gardenix - Faltas"
                    OvGardenixFaltas()

                Case "Ovino Gardenix - Partos"
                    OvGardenixPartos()
                Case "JALDEVIO"

                    cJaldevio()

                Case "JALDEVIO "

                    cJaldevio3()
                Case "DORRATOR CARNE"
                    cCarne()

                Case "CydaRen (Lotes)"

                    CydaRenLotes()
                Case "CydaRen (Partos)"
                    CydaRenPartos()


                Case "CydaRen (PartosDelpro)"
                    CydaRenPartosDelpro()
                Case "Gestión (Cabeceras)"

                    CabecerasGenGestion()


                Case "Libro explotación (C. Valenciana)"

                    ExplotacionCValenciana()
                Case "Libro explotación (C. Valenciana) "

                    ExplotacionCValencianaLOG()
                Case "Saneamiento (C. Valenciana)"

                    SaneamientoCValenciana()
                Case "Saneamiento (C. Valenciana) "

                    SaneamientoCValencianaLOG()

                ' Four Lectura texts are told apart by two spacing details. With a space before
                ' the parenthesis the flag is False, and without it the flag is True. Which
                ' routine runs depends on both details: "Lectura (C. Valenciana)" calls
                ' LecturaCValenciana(False), but "Lectura(C. Valenciana) " calls
                ' LecturaCValenciana(True), and the other two call LecturaCValencianaLOG.
                Case "Lectura (C. Valenciana)"

                    LecturaCValenciana(False)

                Case "Lectura (C. Valenciana) "

                    LecturaCValencianaLOG(False)

                Case "Lectura(C. Valenciana) "

                    LecturaCValenciana(True)

                Case "Lectura(C. Valenciana)"

                    LecturaCValencianaLOG(True)

                Case "Censo(C. Valenciana) "

                    CensoCValenciana()
                ' For Ecografías and Sanejament, the trailing-space text passes True and the plain
                ' text passes False.
                Case "Ecografías "
                    EcografiasDramerix(True)

                Case "Ecografías"
                    EcografiasDramerix(False)

                Case "Sanejament"
                    SaneamientoXV(False)

                Case "Sanejament "
                    SaneamientoXV(True)

                Case "Aragón - Plantilla saneamiento"

                    AragonSaneamiento()
                Case "Cárnicas Welvalin"
                    CarnicasWelvalin()
                Case "Jalrorex (Lotes)"

                    Jalrorex()

                Case "Galberex"

                    Penyarroja()

                Case "Galberex2"

                    Penyarroja2()


                Case "Campo Ovino"
                    CampoOvino()

                Case "Valtatix"

                    Valtatix()


                Case "Gestión Ovino Carne"

                    cGestionOvinoCarne()

                Case "ARIES"

                    Aries6()

                Case "SELBERIX Ganaderos - Partos"

                    SelberixGanaderosPartos()

                Case "SELBERIX Técnicos - Andalucia"

                    SelberixTecnicosAndalucia()

                Case "SELBERIX Técnicos - Aries"

                    SelberixTecnicosAries()

                Case "SELBERIX Técnicos - Partos"

                    SelberixTecnicosPartos()

                ' Two item texts share this one Case and reach the same routine.
                Case "Dranolor", "Elbroc"

                    FiveStars()

                ' Here the plain text passes True and the trailing-space text passes False, the
                ' reverse of the Ecografías and Sanejament pairs. The spacing pattern therefore
                ' has to be checked entry by entry when adding new items.
                Case "Extremadura (Lectura rápida)"

                    ExtremaduraContinua(True)

                Case "Extremadura (Lectura rápida) "

                    ExtremaduraContinua(False)

                Case "Tuberculosis (C. Valenciana)"

                    TuberculosisCV()

                Case "Aragon Inspeccion"

                    AragonInspeccion()
                Case "Obmevio"

                    Obmevio()

                Case "Guias Valencia"
                    GuiasValencia()

                ' Each Guia Cebadero text passes its three-letter suffix as a string, so "Guia
                ' Cebadero CLM" calls GuiaCebadero("CLM").
                Case "Guia Cebadero AND"
                    GuiaCebadero("AND")
                Case "Guia Cebadero CLM"
                    GuiaCebadero("CLM")
                Case "Guia Cebadero EXT"
                    GuiaCebadero("EXT")
                Case "Guia Cebadero ARA"
                    GuiaCebadero("ARA")
                Case "Guia Cebadero CYL"
                    GuiaCebadero("CYL")
                Case "Guia Cebadero "
                    GuiaCebadero("")


                ' Any text not matched above ends up here. Texts that also lack the .une suffix do
                ' nothing at all and show no message.
                Case Else
                    If Me.L_conversores.SelectedItems.Item(0).Text.EndsWith(".une") Then
                        Dim ficheroSettings As String = System.AppDomain.CurrentDomain.BaseDirectory & "settings.ini"
                        Dim txtIni As String = INIRead(ficheroSettings, "General", "destino", "Unknown")
                        ' The path joins BaseDirectory, "\programas\" and the item text unchanged,
                        ' so the list text must be the exact file name including its extension.
                        ' For example, an item "x.une" is looked up as programas\x.une under the
                        ' application folder.
                        Call Separacion(System.AppDomain.CurrentDomain.BaseDirectory & "\programas\" & Me.L_conversores.SelectedItems.Item(0).Text)

                    End If
            End Select
        End If


    End Sub

End Class

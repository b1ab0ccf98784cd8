' Fills the converter picker when the form opens and titles the window. The Load handler first
' calls annade_conversores_genericos, then copies every name in padre.lista_conversores into the
' L_conversores list view, choosing an icon and sometimes a tooltip by exact name. Next it reads
' the destination folder from settings.ini beside the executable, creates that folder if needed
' and sets the shared field origen from the item selected in padre.LDatos. Last, it appends the
' .une entries from padre.Lprogramas under their own icon. The form fields HoraInicio and origen
' are written here, and padre must already hold its lists and a selection when the form loads.
Imports System.IO
Imports System.Data.OleDb
Partial Public Class conversiones
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Runs once as the form loads, in a fixed order: converters from padre.lista_conversores
    ''' first, then the destination folder and origen, then .une programs. Because of that order,
    ''' .une programs always appear after every converter name. Any .une entries are skipped if the
    ''' folder or selection step throws, but the window title is still set because that line sits
    ''' outside the Try.
    ''' </summary>
    Private Sub conversiones_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Any exception jumps to the Catch, which shows its message and skips the remaining steps.
        ' Items already added to L_conversores stay in the list.
        Try

            ' Set before any other step, so HoraInicio holds the load time even if a later step
            ' throws.
            HoraInicio = Now
            ' Shared by both loops; each For resets it, so the value left by the first loop does
            ' not affect the second.
            Dim i As Integer = 0
            ' Destination folder read from settings.ini; it becomes the base of origen.
            Dim sDestino As String
            ' Full path of settings.ini, built from the application base directory so it does not
            ' depend on the current working directory.
            Dim INIpath As String
            'Comrpobamos los conversores especiales
            annade_conversores_genericos()

            'Annadimos todos los conversores que hemos encontrado
            For i = 0 To padre.lista_conversores.Count - 1
                ' Add appends a new item holding the converter name. Each Case below then reaches
                ' it as the item at Items.Count - 1, which is the one just added as long as the
                ' list is not sorted.
                L_conversores.Items.Add(padre.lista_conversores(i))

                ' Matching is exact, so a name that differs only by a trailing space or by spacing
                ' before a parenthesis needs its own Case. That is why pairs such as "Recenso CLM"
                ' and "Recenso CLM " both appear. Under VB's default Option Compare Binary, letter
                ' case must match too. A name with no Case keeps the default ImageIndex of a new
                ' ListViewItem (-1, no icon) and gets no tooltip.
                Select Case padre.lista_conversores(i)
                    Case "Identificación Castilla y León"
                        ' ImageIndex is an index into the image list attached to L_conversores.
                        ' Several converters share an icon, such as 6 for all Aragón formats, 8
                        ' for both DORRATOR spellings and 19 for C. Valenciana.
                        L_conversores.Items(L_conversores.Items.Count - 1).ImageIndex = 2
                    ' Each regional group below has its own icon index. Only some cases also set a
                    ' tooltip.
                    Case "Identificación Andalucia"
                        L_conversores.Items(L_conversores.Items.Count - 1).ImageIndex = 3
                    ' "Recenso Murcia" has its own icon, apart from the Castilla-La Mancha recenso
                    ' entries that share index 11.
                    Case "Recenso Murcia"
                        L_conversores.Items(L_conversores.Items.Count - 1).ImageIndex = 4
                    ' The two Aragón entries here use index 6, as do the later Aragón and
                    ' continuous-reading cases.
                    Case "Aragón (Id. Oficial)"
                        L_conversores.Items(L_conversores.Items.Count - 1).ImageIndex = 6
                    Case "Aragón [Excel]"
                        L_conversores.Items(L_conversores.Items.Count - 1).ImageIndex = 6
                    ' "Dorrator" and "DORRATOR Sangrado" are separate names that share index 8. A
                    ' plain "DORRATOR" in upper case would match neither Case under binary
                    ' comparison.
                    Case "Dorrator"
                        L_conversores.Items(L_conversores.Items.Count - 1).ImageIndex = 8
                    Case "DORRATOR Sangrado"
                        L_conversores.Items(L_conversores.Items.Count - 1).ImageIndex = 8

                    ' Index 10 belongs only to this name in this method.
                    Case "Asoc. Murciano-Granadina"
                        L_conversores.Items(L_conversores.Items.Count - 1).ImageIndex = 10
                    ' SCRAPIE CLM gets icon 11 but, unlike the Castilla-La Mancha cases that
                    ' follow, no tooltip.
                    Case "SCRAPIE CLM"
                        L_conversores.Items(L_conversores.Items.Count - 1).ImageIndex = 11
                        'Nuevos conversores
                    Case "Castilla-La Mancha (SIGCA)"
                        ' From here on, most icon-11 cases also set ToolTipText. A ListView shows
                        ' an item tooltip only when its ShowItemToolTips property is enabled.
                        L_conversores.Items(L_conversores.Items.Count - 1).ImageIndex = 11
                        L_conversores.Items(L_conversores.Items.Count - 1).ToolTipText = "Crea un archivo para el registro de animales en SIGCA"
                    Case "CLM Cebadero"
                        L_conversores.Items(L_conversores.Items.Count - 1).ImageIndex = 11
                        L_conversores.Items(L_conversores.Items.Count - 1).ToolTipText = "Crea un archivo para el alta de animales de cebadero en SIGCA"
                    ' Same icon and tooltip as "Castilla-La Mancha (SIGCA)"; it differs only by
                    ' the missing space before the parenthesis.
                    Case "Castilla-La Mancha(SIGCA)"
                        L_conversores.Items(L_conversores.Items.Count - 1).ImageIndex = 11
                        L_conversores.Items(L_conversores.Items.Count - 1).ToolTipText = "Crea un archivo para el registro de animales en SIGCA"
                    ' Trailing-space variant; its twin without the space comes later and carries
                    ' the same icon and tooltip.
                    Case "Saneamiento CLM "
                        L_conversores.Items(L_conversores.Items.Count - 1).ImageIndex = 11
                        L_conversores.Items(L_conversores.Items.Count - 1).ToolTipText = "Crea un archivo con el formato de Saneamiento de la JCCM"
                    Case "Informe pérdidas CLM "
                        L_conversores.Items(L_conversores.Items.Count - 1).ImageIndex = 11
                        L_conversores.Items(L_conversores.Items.Count - 1).ToolTipText = "Crea un archivo con la relación de animales que han perdido un identificador y el tipo."
                    Case "Recenso CLM "
                        L_conversores.Items(L_conversores.Items.Count - 1).ImageIndex = 11
                        L_conversores.Items(L_conversores.Items.Count - 1).ToolTipText = "Crea un archivo con el censo de animales de una explotación."
                    Case "Recenso CLM (+Saneamiento) "
                        L_conversores.Items(L_conversores.Items.Count - 1).ImageIndex = 11
                        L_conversores.Items(L_conversores.Items.Count - 1).ToolTipText = "Crea un archivo con el censo de animales de una explotación uniendo los datos recogidos en recenso con los datos recogidos en saneamiento."
                    Case "Recenso CLM (+Saneamiento + ID) "
                        L_conversores.Items(L_conversores.Items.Count - 1).ImageIndex = 11
                        L_conversores.Items(L_conversores.Items.Count - 1).ToolTipText = "Crea un archivo de censo de una explotación uniendo los datos recogidos en recenso, saneamiento e identificación."
                    ' Space-free counterparts of the trailing-space cases above, with identical
                    ' icon and tooltip values. Keep each pair in step when editing either one.
                    Case "Saneamiento CLM"
                        L_conversores.Items(L_conversores.Items.Count - 1).ImageIndex = 11
                        L_conversores.Items(L_conversores.Items.Count - 1).ToolTipText = "Crea un archivo con el formato de Saneamiento de la JCCM"
                    Case "Informe pérdidas CLM"
                        L_conversores.Items(L_conversores.Items.Count - 1).ImageIndex = 11
                        L_conversores.Items(L_conversores.Items.Count - 1).ToolTipText = "Crea un archivo con la relación de animales que han perdido un identificador y el tipo."
                    Case "Recenso CLM"
                        L_conversores.Items(L_conversores.Items.Count - 1).ImageIndex = 11
                        L_conversores.Items(L_conversores.Items.Count - 1).ToolTipText = "Crea un archivo con el censo de animales de una explotación."
                    Case "Recenso CLM (+Saneamiento)"
                        L_conversores.Items(L_conversores.Items.Count - 1).ImageIndex = 11
                        L_conversores.Items(L_conversores.Items.Count - 1).ToolTipText = "Crea un archivo con el censo de animales de una explotación uniendo los datos recogidos en recenso con los datos recogidos en saneamiento."
                    Case "Recenso CLM (+Saneamiento + ID)"
                        L_conversores.Items(L_conversores.Items.Count - 1).ImageIndex = 11
                        L_conversores.Items(L_conversores.Items.Count - 1).ToolTipText = "Crea un archivo de censo de una explotación uniendo los datos recogidos en recenso, saneamiento e identificación."
                    ' Only the trailing-space spelling of this "Recenso CLM (+ Identificación)"
                    ' name is listed here. The spelling without the space is handled further down.
                    Case "Recenso CLM (+ Identificación) "
                        L_conversores.Items(L_conversores.Items.Count - 1).ImageIndex = 11
                        L_conversores.Items(L_conversores.Items.Count - 1).ToolTipText = "Crea un archivo de censo de una explotación uniendo los datos recogidos en recenso y en identificación."

                        'Nuevos conversores Extremadura
                    Case "Tareas de Granja"
                        ' All four "Tareas de Granja" spellings, with or without "(Separado)" and
                        ' a trailing space, share index 13.
                        L_conversores.Items(L_conversores.Items.Count - 1).ImageIndex = 13
                    Case "Tareas de Granja(Separado)"
                        L_conversores.Items(L_conversores.Items.Count - 1).ImageIndex = 13
                    Case "Tareas de Granja "
                        L_conversores.Items(L_conversores.Items.Count - 1).ImageIndex = 13
                    Case "Tareas de Granja(Separado) "
                        L_conversores.Items(L_conversores.Items.Count - 1).ImageIndex = 13

                    ' Extremadura identification, cebadero and quick-read entries use index 14,
                    ' separate from the farm-task entries on 13.
                    Case "Identificación Extremadura"
                        L_conversores.Items(L_conversores.Items.Count - 1).ImageIndex = 14
                    Case "Identificación Extremadura "
                        L_conversores.Items(L_conversores.Items.Count - 1).ImageIndex = 14
                    Case "Extremadura Cebadero"
                        L_conversores.Items(L_conversores.Items.Count - 1).ImageIndex = 14
                    Case "Extremadura (Lectura rápida)"
                        L_conversores.Items(L_conversores.Items.Count - 1).ImageIndex = 14
                    Case "Extremadura (Lectura rápida) "
                        L_conversores.Items(L_conversores.Items.Count - 1).ImageIndex = 14
                    ' Both Madrid entries share index 15.
                    Case "Comunidad de Madrid(RIIA)"
                        L_conversores.Items(L_conversores.Items.Count - 1).ImageIndex = 15
                    Case "Comunidad de Madrid(Genotipado)"
                        L_conversores.Items(L_conversores.Items.Count - 1).ImageIndex = 15

                    ' Index 16 is used only by this name in this method.
                    Case "Italia (Prionics)"
                        L_conversores.Items(L_conversores.Items.Count - 1).ImageIndex = 16

                        'DeLaval
                    Case "DeLaval (Parideras)"
                        ' All four DeLaval spellings, with or without a space before the
                        ' parenthesis, share index 17.
                        L_conversores.Items(L_conversores.Items.Count - 1).ImageIndex = 17
                    Case "DeLaval (Nuevos registros)"
                        L_conversores.Items(L_conversores.Items.Count - 1).ImageIndex = 17
                    Case "DeLaval(Nuevos registros/partos)"
                        L_conversores.Items(L_conversores.Items.Count - 1).ImageIndex = 17
                    Case "DeLaval(Bajas)"
                        L_conversores.Items(L_conversores.Items.Count - 1).ImageIndex = 17

                        'Nuevos
                    Case "Lectura continua(Formato Aragón)"
                        ' These later Aragón-related names reuse index 6 from the first Aragón
                        ' cases.
                        L_conversores.Items(L_conversores.Items.Count - 1).ImageIndex = 6
                    Case "Aragón (Pérdidas)"
                        L_conversores.Items(L_conversores.Items.Count - 1).ImageIndex = 6
                    Case "Aragón Cebadero"
                        L_conversores.Items(L_conversores.Items.Count - 1).ImageIndex = 6
                    Case "Lect. continua(Aragón - Recenso)"
                        L_conversores.Items(L_conversores.Items.Count - 1).ImageIndex = 6
                    Case "Aragón (Animales presentes)"
                        L_conversores.Items(L_conversores.Items.Count - 1).ImageIndex = 6
                    Case "Aragón (Animales presentes) "
                        L_conversores.Items(L_conversores.Items.Count - 1).ImageIndex = 6
                    ' Written without accents, unlike "Aragón" above. Only this exact unaccented
                    ' spelling matches this Case.
                    Case "Aragon Inspeccion"
                        L_conversores.Items(L_conversores.Items.Count - 1).ImageIndex = 6
                    ' Generic "Saneamiento", "Recenso" and "Informe pérdidas" names, with or
                    ' without a "CLM" prefix and a trailing space, get the same index 11 and
                    ' tooltips as the "... CLM" forms earlier.
                    Case "Saneamiento"
                        L_conversores.Items(L_conversores.Items.Count - 1).ImageIndex = 11
                        L_conversores.Items(L_conversores.Items.Count - 1).ToolTipText = "Crea un archivo con el formato de Saneamiento de la JCCM"
                    Case "Saneamiento "
                        L_conversores.Items(L_conversores.Items.Count - 1).ImageIndex = 11
                        L_conversores.Items(L_conversores.Items.Count - 1).ToolTipText = "Crea un archivo con el formato de Saneamiento de la JCCM"
                    Case "CLM Saneamiento"
                        L_conversores.Items(L_conversores.Items.Count - 1).ImageIndex = 11
                        L_conversores.Items(L_conversores.Items.Count - 1).ToolTipText = "Crea un archivo con el formato de Saneamiento de la JCCM"
                    Case "CLM Saneamiento "
                        L_conversores.Items(L_conversores.Items.Count - 1).ImageIndex = 11
                        L_conversores.Items(L_conversores.Items.Count - 1).ToolTipText = "Crea un archivo con el formato de Saneamiento de la JCCM"
                    ' "CLM Recenso" with a trailing space comes before its space-free twin here.
                    ' Order among Cases only matters when two Case strings are identical, which
                    ' none of these are.
                    Case "CLM Recenso "
                        L_conversores.Items(L_conversores.Items.Count - 1).ImageIndex = 11
                        L_conversores.Items(L_conversores.Items.Count - 1).ToolTipText = "Crea un archivo con el censo de animales de una explotación."
                    Case "CLM Recenso"
                        L_conversores.Items(L_conversores.Items.Count - 1).ImageIndex = 11
                        L_conversores.Items(L_conversores.Items.Count - 1).ToolTipText = "Crea un archivo con el censo de animales de una explotación."
                    ' Plain "Recenso" and "Recenso " are distinct Case strings with identical
                    ' outcomes.
                    Case "Recenso"
                        L_conversores.Items(L_conversores.Items.Count - 1).ImageIndex = 11
                        L_conversores.Items(L_conversores.Items.Count - 1).ToolTipText = "Crea un archivo con el censo de animales de una explotación."
                    Case "Recenso (+Saneamiento)"
                        L_conversores.Items(L_conversores.Items.Count - 1).ImageIndex = 11
                        L_conversores.Items(L_conversores.Items.Count - 1).ToolTipText = "Crea un archivo de censo de una explotación uniendo los datos recogidos en recenso con los datos recogidos en saneamiento."
                    Case "Recenso "
                        L_conversores.Items(L_conversores.Items.Count - 1).ImageIndex = 11
                        L_conversores.Items(L_conversores.Items.Count - 1).ToolTipText = "Crea un archivo con el censo de animales de una explotación."
                    Case "Recenso (+Saneamiento) "
                        L_conversores.Items(L_conversores.Items.Count - 1).ImageIndex = 11
                        L_conversores.Items(L_conversores.Items.Count - 1).ToolTipText = "Crea un archivo de censo de una explotación uniendo los datos recogidos en recenso con los datos recogidos en saneamiento."
                    Case "CLM Recenso (+Saneamiento)"
                        L_conversores.Items(L_conversores.Items.Count - 1).ImageIndex = 11
                        L_conversores.Items(L_conversores.Items.Count - 1).ToolTipText = "Crea un archivo de censo de una explotación uniendo los datos recogidos en recenso con los datos recogidos en saneamiento."
                    Case "CLM Recenso (+Saneamiento) "
                        L_conversores.Items(L_conversores.Items.Count - 1).ImageIndex = 11
                        L_conversores.Items(L_conversores.Items.Count - 1).ToolTipText = "Crea un archivo de censo de una explotación uniendo los datos recogidos en recenso con los datos recogidos en saneamiento."
                    Case "Recenso (+Saneamiento + ID)"
                        L_conversores.Items(L_conversores.Items.Count - 1).ImageIndex = 11
                        L_conversores.Items(L_conversores.Items.Count - 1).ToolTipText = "Crea un archivo de censo de una explotación uniendo los datos recogidos en recenso, saneamiento e identificación."
                    Case "Recenso (+Saneamiento + ID) "
                        L_conversores.Items(L_conversores.Items.Count - 1).ImageIndex = 11
                        L_conversores.Items(L_conversores.Items.Count - 1).ToolTipText = "Crea un archivo de censo de una explotación uniendo los datos recogidos en recenso, saneamiento e identificación."
                    Case "CLM Recenso (+Saneamiento + ID) "
                        L_conversores.Items(L_conversores.Items.Count - 1).ImageIndex = 11
                        L_conversores.Items(L_conversores.Items.Count - 1).ToolTipText = "Crea un archivo de censo de una explotación uniendo los datos recogidos en recenso, saneamiento e identificación."
                    Case "CLM Recenso (+Saneamiento + ID)"
                        L_conversores.Items(L_conversores.Items.Count - 1).ImageIndex = 11
                        L_conversores.Items(L_conversores.Items.Count - 1).ToolTipText = "Crea un archivo de censo de una explotación uniendo los datos recogidos en recenso, saneamiento e identificación."
                    ' Four spellings of the recenso-plus-identification converter follow: with or
                    ' without "CLM" and with or without a trailing space, all giving the same
                    ' tooltip.
                    Case "Recenso (+ Identificación) "
                        L_conversores.Items(L_conversores.Items.Count - 1).ImageIndex = 11
                        L_conversores.Items(L_conversores.Items.Count - 1).ToolTipText = "Crea un archivo de censo de una explotación uniendo los datos recogidos en recenso y en identificación."
                    Case "CLM Recenso (+ Identificación) "
                        L_conversores.Items(L_conversores.Items.Count - 1).ImageIndex = 11
                        L_conversores.Items(L_conversores.Items.Count - 1).ToolTipText = "Crea un archivo de censo de una explotación uniendo los datos recogidos en recenso y en identificación."
                    Case "CLM Recenso (+ Identificación)"
                        L_conversores.Items(L_conversores.Items.Count - 1).ImageIndex = 11
                        L_conversores.Items(L_conversores.Items.Count - 1).ToolTipText = "Crea un archivo de censo de una explotación uniendo los datos recogidos en recenso y en identificación."
                    Case "Recenso (+ Identificación)"
                        L_conversores.Items(L_conversores.Items.Count - 1).ImageIndex = 11
                        L_conversores.Items(L_conversores.Items.Count - 1).ToolTipText = "Crea un archivo de censo de una explotación uniendo los datos recogidos en recenso y en identificación."
                    ' The loss-report names come in four spellings, with or without a "CLM" prefix
                    ' and a trailing space, all on index 11.
                    Case "Informe pérdidas"
                        L_conversores.Items(L_conversores.Items.Count - 1).ImageIndex = 11
                        L_conversores.Items(L_conversores.Items.Count - 1).ToolTipText = "Crea un archivo con la relación de animales que han perdido un identificador y el tipo."
                    Case "Informe pérdidas "
                        L_conversores.Items(L_conversores.Items.Count - 1).ImageIndex = 11
                        L_conversores.Items(L_conversores.Items.Count - 1).ToolTipText = "Crea un archivo con la relación de animales que han perdido un identificador y el tipo."
                    Case "CLM Informe pérdidas"
                        L_conversores.Items(L_conversores.Items.Count - 1).ImageIndex = 11
                        L_conversores.Items(L_conversores.Items.Count - 1).ToolTipText = "Crea un archivo con la relación de animales que han perdido un identificador y el tipo."
                    Case "CLM Informe pérdidas "
                        L_conversores.Items(L_conversores.Items.Count - 1).ImageIndex = 11
                        L_conversores.Items(L_conversores.Items.Count - 1).ToolTipText = "Crea un archivo con la relación de animales que han perdido un identificador y el tipo."
                    ' Index 18 is used only by this name in this method.
                    Case "Libro Assaf"
                        L_conversores.Items(L_conversores.Items.Count - 1).ImageIndex = 18

                    ' The Valencian names all map to index 19, whatever their wording or spacing.
                    Case "RIIAOC (Comunidad Valenciana)"
                        L_conversores.Items(L_conversores.Items.Count - 1).ImageIndex = 19

                    Case "RIIAOC (C. Valenciana)"
                        L_conversores.Items(L_conversores.Items.Count - 1).ImageIndex = 19

                    ' Four spacing variants of the same name, each needing its own Case because
                    ' matching is exact.
                    Case "Libro explotación (C. Valenciana)"
                        L_conversores.Items(L_conversores.Items.Count - 1).ImageIndex = 19
                    Case "Libro explotación (C. Valenciana) "
                        L_conversores.Items(L_conversores.Items.Count - 1).ImageIndex = 19
                    Case "Libro explotación(C. Valenciana) "
                        L_conversores.Items(L_conversores.Items.Count - 1).ImageIndex = 19
                    Case "Libro explotación(C. Valenciana)"
                        L_conversores.Items(L_conversores.Items.Count - 1).ImageIndex = 19
                    ' "Saneamiento" and "Lectura" for C. Valenciana each appear in four spellings,
                    ' with or without a space before the parenthesis and a trailing space.
                    Case "Saneamiento (C. Valenciana) "
                        L_conversores.Items(L_conversores.Items.Count - 1).ImageIndex = 19
                    Case "Lectura (C. Valenciana) "
                        L_conversores.Items(L_conversores.Items.Count - 1).ImageIndex = 19
                    Case "Saneamiento(C. Valenciana) "
                        L_conversores.Items(L_conversores.Items.Count - 1).ImageIndex = 19
                    Case "Lectura(C. Valenciana) "
                        L_conversores.Items(L_conversores.Items.Count - 1).ImageIndex = 19
                    Case "Saneamiento(C. Valenciana)"
                        L_conversores.Items(L_conversores.Items.Count - 1).ImageIndex = 19
                    Case "Lectura(C. Valenciana)"
                        L_conversores.Items(L_conversores.Items.Count - 1).ImageIndex = 19
                    Case "Saneamiento (C. Valenciana)"
                        L_conversores.Items(L_conversores.Items.Count - 1).ImageIndex = 19
                    Case "Lectura (C. Valenciana)"
                        L_conversores.Items(L_conversores.Items.Count - 1).ImageIndex = 19
                    ' Only the trailing-space spelling is listed. "Censo(C. Valenciana)" without
                    ' the trailing space falls through with no icon.
                    Case "Censo(C. Valenciana) "
                        L_conversores.Items(L_conversores.Items.Count - 1).ImageIndex = 19
                    ' Index 20 is used only by this name in this method.
                    Case "Islas Canarias (Identificación oficial)"
                        L_conversores.Items(L_conversores.Items.Count - 1).ImageIndex = 20
                    ' La Rioja entries share index 21, and each carries a tooltip describing its
                    ' output.
                    Case "La Rioja (Altas)"
                        L_conversores.Items(L_conversores.Items.Count - 1).ImageIndex = 21
                        L_conversores.Items(L_conversores.Items.Count - 1).ToolTipText = "Crea un archivo para dar de alta nuevos animales."
                    Case "La Rioja (Censo)"
                        L_conversores.Items(L_conversores.Items.Count - 1).ImageIndex = 21
                        L_conversores.Items(L_conversores.Items.Count - 1).ToolTipText = "Crea un archivo con el censo de animales de una explotación."
                    ' Trailing-space twin of "La Rioja (Censo)", with the same icon and tooltip.
                    Case "La Rioja (Censo) "
                        L_conversores.Items(L_conversores.Items.Count - 1).ImageIndex = 21
                        L_conversores.Items(L_conversores.Items.Count - 1).ToolTipText = "Crea un archivo con el censo de animales de una explotación."
                    Case "La Rioja (Censo + Altas)"
                        L_conversores.Items(L_conversores.Items.Count - 1).ImageIndex = 21
                        L_conversores.Items(L_conversores.Items.Count - 1).ToolTipText = "Crea un archivo con el censo de animales de una explotación (incluyendo los animales leídos en la tarea de Altas)."
                    ' The "Guia Cebadero" entries, one per region code, share index 22 and one
                    ' tooltip.
                    Case "Guia Cebadero AND"
                        L_conversores.Items(L_conversores.Items.Count - 1).ImageIndex = 22
                        L_conversores.Items(L_conversores.Items.Count - 1).ToolTipText = "Crea un archivo Excel con el listado de animales"
                    Case "Guia Cebadero EXT"
                        L_conversores.Items(L_conversores.Items.Count - 1).ImageIndex = 22
                        L_conversores.Items(L_conversores.Items.Count - 1).ToolTipText = "Crea un archivo Excel con el listado de animales"
                    Case "Guia Cebadero CLM"
                        L_conversores.Items(L_conversores.Items.Count - 1).ImageIndex = 22
                        L_conversores.Items(L_conversores.Items.Count - 1).ToolTipText = "Crea un archivo Excel con el listado de animales"
                    Case "Guia Cebadero ARA"
                        L_conversores.Items(L_conversores.Items.Count - 1).ImageIndex = 22
                        L_conversores.Items(L_conversores.Items.Count - 1).ToolTipText = "Crea un archivo Excel con el listado de animales"
                    Case "Guia Cebadero CYL"
                        L_conversores.Items(L_conversores.Items.Count - 1).ImageIndex = 22
                        L_conversores.Items(L_conversores.Items.Count - 1).ToolTipText = "Crea un archivo Excel con el listado de animales"
                    ' Unlike the "Guia Cebadero" names on 22, "Cebadero CYL" takes index 2, the
                    ' same icon as "Identificación Castilla y León".
                    Case "Cebadero CYL"
                        L_conversores.Items(L_conversores.Items.Count - 1).ImageIndex = 2
                        L_conversores.Items(L_conversores.Items.Count - 1).ToolTipText = "Nuevo formato para el registro de animales en cebadero"
                    Case "Cebadero CYL "
                        L_conversores.Items(L_conversores.Items.Count - 1).ImageIndex = 2
                        L_conversores.Items(L_conversores.Items.Count - 1).ToolTipText = "Nuevo formato para el registro de animales en cebadero"
                    ' Bare "Guia Cebadero " with a trailing space and no region code. Without the
                    ' space it would match no Case.
                    Case "Guia Cebadero "
                        L_conversores.Items(L_conversores.Items.Count - 1).ImageIndex = 22
                        L_conversores.Items(L_conversores.Items.Count - 1).ToolTipText = "Crea un archivo Excel con el listado de animales"
                End Select
            Next

            ' Creamos el directorio de destino
            INIpath = System.AppDomain.CurrentDomain.BaseDirectory + "settings.ini"
            ' Reads key "destino" from section "General" of settings.ini. The third argument
            ' passes a folder under the user's Documents directory as the default value.
            sDestino = iniaccess.INIRead(INIpath, "General", "destino", My.Computer.FileSystem.SpecialDirectories.MyDocuments + "\Miveto\UniTransfer")
            ' Directory.CreateDirectory also creates any missing parent folders, so a nested
            ' destination path set in settings.ini is built in one call.
            If Not Directory.Exists(sDestino) Then Directory.CreateDirectory(sDestino)
            ' Throws when nothing is selected in padre.LDatos. The Catch then shows the message,
            ' so origen stays unset and no .une programs are listed. Example: destination C:\Out
            ' and selected item Finca1 give C:\Out\Finca1. Only the destination folder is created
            ' here, not this subfolder.
            origen = sDestino + "\" + padre.LDatos.SelectedItems(0).Text

            'Annadimos los programas de la carpeta de programas
            With padre.Lprogramas

                ' Runs only if the origen step above did not throw; otherwise the Catch is reached
                ' first and no programs are listed.
                For i = 0 To .Items.Count - 1
                    ' String.EndsWith(String) is case-sensitive, so a name ending in ".UNE" is not
                    ' listed. Non-.une entries are skipped without notice.
                    If .Items(i).Text.EndsWith(".une") Then
                        ' The full text of the entry, extension included, becomes the item text.
                        ' Unlike converter names, these entries get no tooltip.
                        L_conversores.Items.Add(.Items(i).Text)
                        ' Index 5 is not assigned to any converter name in the Select Case above,
                        ' so it sets .une programs apart from converters.
                        L_conversores.Items(L_conversores.Items.Count - 1).ImageIndex = 5
                    End If
                Next
            End With
        Catch er As Exception
            ' Only the exception message is shown; the form stays open with whatever was listed
            ' before the failure.
            System.Windows.Forms.MessageBox.Show(er.Message)
        End Try
        ' Outside the Try, so the caption is set even after a failure above. An exception thrown
        ' here is not caught by this handler.
        Me.Text = "UTransfer >> " + m.GetString("cabecera conversiones")
    End Sub

End Class

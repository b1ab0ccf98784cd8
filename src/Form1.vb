' Works out which converters can read the data file selected in LDatos. It reads that file's first
' line and tests it against a long series of semicolon-separated layouts. For each layout, a line
' is accepted only when ebuscar.MatchRegex accepts the pattern and the line has exactly as many
' semicolons as the pattern. Each accepted layout appends one or more converter names to
' lista_conversores, in the order the blocks run. Some layouts also read a companion log file
' beside the data file, and clmConBusquedas records whether a full log layout was found. The
' idioma setting decides which group of layouts runs; the final single-field layout runs for every
' language.
Imports System.Data.OleDb
Imports System.IO
Imports System.Xml.Serialization
Imports System.Management


Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Reads the first line of the file selected in LDatos and tests it against every known record
    ''' layout in turn. It fills lista_conversores with the names of the converters whose layout
    ''' fits. Entries are appended in the order the blocks run. Only the Andalucía-Aries and SELBERIX
    ''' blocks check Contains before adding a name.
    ''' </summary>
    Private Sub DetectarConversiones()
        ' contador starts at 1 and the blocks raise it as they add names. It is a separate tally
        ' from lista_conversores.Count, because some blocks add two names for one increment and
        ' some add names without touching it.
        Dim contador As New Integer
        contador = 1
        Dim primeralinea As String
        ' ebuscar does both kinds of reading here: PrimeraLineaTexto returns the line to classify,
        ' and MatchRegex tests a pattern against a line. The semicolon count that each block also
        ' requires is worked out in this method, not by ebuscar.
        Dim ebuscar As New reg_ex
        Dim carpetaDatos As String
        ' The data folder comes from the destino key in the General section of settings.ini, which
        ' sits in the application's base directory. A folder under the user's Documents is the
        ' fallback. Every path below, including each companion log, is this folder joined with the
        ' selected item's text.
        carpetaDatos = iniaccess.INIRead(System.AppDomain.CurrentDomain.BaseDirectory() & "settings.ini", "General", "destino", My.Computer.FileSystem.SpecialDirectories.MyDocuments & "\Miveto\Unitransfer")
        ' The same full path is given to PrimeraLineaTexto and to TieneCabeceras, and the latter's
        ' result is the second argument. SelectedItems(0) is read here and again in many blocks
        ' below, so an item must already be selected when this method runs.
        primeralinea = ebuscar.PrimeraLineaTexto(carpetaDatos & "\" & LDatos.SelectedItems(0).Text, TieneCabeceras(carpetaDatos & "\" & LDatos.SelectedItems(0).Text))
        ' The list is emptied first so that detecting another file does not keep the converters
        ' found for the previous one, nor its column shift.
        lista_conversores.Clear()
        ' clmConBusquedas goes back to 0 on every run. It becomes 1 only in three cases: a
        ' companion log whose first line fits the full anchored layout with its exact field count,
        ' or a selected file that has that layout itself.
        clmConBusquedas = 0
        ' cabecera is reused for every test. Nested log checks overwrite it too, so each later
        ' block assigns its own pattern before it runs MatchRegex.
        Dim cabecera As String = ""

        'CONVERSOR: CASTILLA Y LEON
        If idioma.ToUpper = "ES-ES" Then
            ' Ten semicolons here: an optional C or O, 23 digits, up to four digits, an optional M
            ' or H, up to four digits, up to twelve digits, an optional dd/mm/yyyy date and three
            ' short fields.
            cabecera = "[C,O]{0,1};[0-9]{23};[0-9]{0,4};[M,H]{0,1};[0-9]{0,4};[0-9]{0,12};([0-9]{2}/[0-9]{2}/[0-9]{4}){0,1};[A-Z,a-z,0,1,.]{0,4};[A-Z,a-z,0-9]{0,10};[0-9]{0,1};"
            If ebuscar.MatchRegex(primeralinea, cabecera) Then
                ' String.Split on ";" returns one piece more than the number of semicolons. This
                ' pattern gives 11 pieces, so the line must also have exactly 10 semicolons. A
                ' line that lacks the final ";" splits into 10 pieces and is rejected here even if
                ' MatchRegex accepted it. Every block that compares Split lengths applies the same
                ' rule.
                If cabecera.Split(";").Length = primeralinea.Split(";").Length Then
                    lista_conversores.Add("Identificación Castilla y León")
                    contador += 1
                End If
            End If

            ' This one-field layout needs a line with exactly one semicolon. For example, 23
            ' digits followed by ";" gives two pieces on each side. Whether text after that
            ' semicolon is allowed is left to MatchRegex.
            cabecera = "[0-9]{23};"
            If ebuscar.MatchRegex(primeralinea, cabecera) Then
                If cabecera.Split(";").Length = primeralinea.Split(";").Length Then
                    lista_conversores.Add("Guia Cebadero ")
                    contador += 1
                End If
            End If

            ' This differs from the first layout only in field five, which is an optional date
            ' here and up to four digits there. Both have ten semicolons, so a line with an empty
            ' fifth field can pass both, and the identification name is then listed twice.
            cabecera = "[C,O]{0,1};[0-9]{23};[0-9]{0,4};[M,H]{0,1};([0-9]{2}/[0-9]{2}/[0-9]{4}){0,1};[0-9]{0,12};([0-9]{2}/[0-9]{2}/[0-9]{4}){0,1};[A-Z,a-z,0,1,.]{0,4};[A-Z,a-z,0-9]{0,10};[0-9]{0,1};"
            If ebuscar.MatchRegex(primeralinea, cabecera) Then
                If cabecera.Split(";").Length = primeralinea.Split(";").Length Then
                    lista_conversores.Add("Identificación Castilla y León")
                    contador += 1
                    lista_conversores.Add("Guia Cebadero CYL")
                    contador += 1
                    ' The companion log has the same name with " log" inserted before the
                    ' extension, e.g. "lote1.txt" becomes "lote1 log.txt" (RutaDelLog, which
                    ' ignores the case of ".txt").
                    Dim fichero_correspondiente As String = carpetaDatos & "\" & RutaDelLog(LDatos.SelectedItems(0).Text)
                    ' The companion log is looked at only after the main line has passed. If there
                    ' is no log, the third name is simply not added, and nothing fails.
                    If System.IO.File.Exists(fichero_correspondiente) Then
                        ' This is the eleven-semicolon variant, with a second twelve-digit field
                        ' after the first, tested against the log's first line rather than against
                        ' the selected file.
                        cabecera = "[C,O]{0,1};[0-9]{23};[0-9]{0,4};[M,H]{0,1};([0-9]{2}/[0-9]{2}/[0-9]{4}){0,1};[0-9]{0,12};[0-9]{0,12};([0-9]{2}/[0-9]{2}/[0-9]{4}){0,1};[A-Z,a-z,0,1,.]{0,4};[A-Z,a-z,0-9]{0,10};[0-9]{0,1};"
                        Dim cabeceralog As String
                        ' Only the log's first line is compared. An empty log file is read as an
                        ' empty line.
                        Dim lineascyl() As String = System.IO.File.ReadAllLines(fichero_correspondiente)
                        cabeceralog = If(lineascyl.Length > 0, lineascyl(0), "")
                        ' And evaluates both sides. That causes no trouble here, because
                        ' cabeceralog is never Nothing after the If above, so Split on it always
                        ' runs.
                        If ebuscar.MatchRegex(cabeceralog, cabecera) And cabecera.Split(";").Length = cabeceralog.Split(";").Length Then
                            lista_conversores.Add("Cebadero CYL")
                            contador += 1
                        End If
                    End If
                End If
            End If

            ' This is the same eleven-semicolon pattern applied to the selected file itself. The
            ' added name ends in a space, so in lista_conversores it stays a different string from
            ' the name the log route adds.
            cabecera = "[C,O]{0,1};[0-9]{23};[0-9]{0,4};[M,H]{0,1};([0-9]{2}/[0-9]{2}/[0-9]{4}){0,1};[0-9]{0,12};[0-9]{0,12};([0-9]{2}/[0-9]{2}/[0-9]{4}){0,1};[A-Z,a-z,0,1,.]{0,4};[A-Z,a-z,0-9]{0,10};[0-9]{0,1};"
            If ebuscar.MatchRegex(primeralinea, cabecera) Then
                If cabecera.Split(";").Length = primeralinea.Split(";").Length Then
                    lista_conversores.Add("Cebadero CYL ")
                    contador += 1
                End If
            End If

            'CONVERSOR: ANDALUCIA
            cabecera = "[0-9]{23};[0-9,a-z,A-Z]{0,15};[0-9]{2}/[0-9]{2}/[0-9]{4};[\d\D]{0,10};[\d\D]{0,12};[0,1]{0,1};[0-9,A-Z,a-z, ]{0,9};[0-9,A-Z,a-z, ]{0,9};[0,9,a-z,A-Z]{0,10};([0-9]{2}/[0-9]{2}/[0-9]{4}){0,1};[0-9,a-z,A-Z]{0,10};"
            ' Eleven semicolons. The dd/mm/yyyy date in field three is required here, because
            ' unlike most dates in this method it has no {0,1}.
            If ebuscar.MatchRegex(primeralinea, cabecera) Then
                If cabecera.Split(";").Length = primeralinea.Split(";").Length Then
                    lista_conversores.Add("Identificación Andalucia")
                    contador += 1
                End If
            End If

            ' This is the previous layout plus a trailing field of up to two capital letters,
            ' twelve semicolons in all. One line can therefore pass the count test of at most one
            ' of the two Andalucía layouts.
            cabecera = "[0-9]{23};[0-9,a-z,A-Z]{0,15};[0-9]{2}/[0-9]{2}/[0-9]{4};[\d\D]{0,10};[\d\D]{0,12};[0,1]{0,1};[0-9,A-Z,a-z, ]{0,9};[0-9,A-Z,a-z, ]{0,9};[0,9,a-z,A-Z]{0,10};([0-9]{2}/[0-9]{2}/[0-9]{4}){0,1};[0-9,a-z,A-Z]{0,10};[A-Z]{0,2};"
            If ebuscar.MatchRegex(primeralinea, cabecera) Then
                If cabecera.Split(";").Length = primeralinea.Split(";").Length Then
                    lista_conversores.Add("Identificación Andalucia")
                    contador += 1
                    lista_conversores.Add("Guia Cebadero AND")
                    contador += 1
                End If
            End If

            ' CONVERSOR: SCRAPIE CLM
            cabecera = "\d{0,23};"
            ' The SCRAPIE layout is built piece by piece. Its first field, up to 23 digits, may be
            ' empty. The finished pattern has ten semicolons.
            cabecera = cabecera + "\w{0,3};"
            cabecera = cabecera + "\d{0,4};"
            cabecera = cabecera + "\w{0,3};"
            cabecera = cabecera + "\d{0,4};"
            cabecera = cabecera + "[H|M]{0,23};"
            cabecera = cabecera + "\d{0,4};"
            cabecera = cabecera + "\d{0,12};"
            cabecera = cabecera + "([0-9]{2}/[0-9]{2}/[0-9]{4}){0,1};"
            cabecera = cabecera + "\d{0,5};"

            If ebuscar.MatchRegex(primeralinea, cabecera) Then

                If cabecera.Split(";").Length = primeralinea.Split(";").Length Then
                    lista_conversores.Add("SCRAPIE CLM")
                    contador += 1
                End If
            End If

            'RECENSO MURCIA
            cabecera = "[0-9]{23};[0-9]{2}/[0-9]{2}/[0-9]{2};[0-9]{2}:[0-9]{2};"
            If ebuscar.MatchRegex(primeralinea, cabecera) Then
                If cabecera.Split(";").Length = primeralinea.Split(";").Length Then
                    lista_conversores.Add("Recenso Murcia")
                    contador += 1
                End If
            End If

            'ARAGON
            cabecera = "[0-9]{23};\d{0,12};([0-9]{2}/[0-9]{2}/[0-9]{4}){0,1};\d{0,12};([0-9]{2}/[0-9]{2}/[0-9]{4}){0,1};\w{0,6};\w.{0,10};\w{0,6};"
            If ebuscar.MatchRegex(primeralinea, cabecera) Then
                If cabecera.Split(";").Length = primeralinea.Split(";").Length Then
                    lista_conversores.Add("Aragón Cebadero")
                    contador += 1
                    lista_conversores.Add("Guia Cebadero ARA")
                    contador += 1
                End If
            End If

            ' Aragón official-identification layout with eleven semicolons, ending in a date and a
            ' field of up to six letters.
            cabecera = "[0-9]{23};[\w]{0,8};([0-9]{2}/[0-9]{2}/[0-9]{4}){0,1};[0-9]{0,2};[0-9]{0,12};[a-z,A-Z]{0,7};[a-z,A-Z, ,.]{0,6};\w{0,3};[0-9]{0,5};([0-9]{2}/[0-9]{2}/[0-9]{4}){0,1};[A-Z,a-z]{0,6};"
            If ebuscar.MatchRegex(primeralinea, cabecera) Then
                If cabecera.Split(";").Length = primeralinea.Split(";").Length Then
                    lista_conversores.Add("Aragón (Id. Oficial)")
                    lista_conversores.Add("Aragón - Plantilla saneamiento")
                    contador += 1
                End If
                ' This log check sits inside the MatchRegex test but outside the count test. The
                ' two log-based names are therefore added whenever the pattern matches and the log
                ' exists, even when the field count differs.
                Dim fichero_correspondiente As String = carpetaDatos & "\" & RutaDelLog(LDatos.SelectedItems(0).Text)
                If System.IO.File.Exists(fichero_correspondiente) Then
                    lista_conversores.Add("Aragón (Animales presentes)")
                    contador += 1
                    lista_conversores.Add("Aragón (Pérdidas)")
                    contador += 1
                End If
            End If

            'CLM (Animales presentes)- ARAGON(Leer idof del log asociado)
            cabecera = "[0-9]{15};([0-9]{2}/[0-9]{2}/[0-9]{4}){0,1};(\d{1,2}:\d{1,2}:\d{1,2}){0,1};\w{0,6};\d{0,4};\d{0,4};"
            ' There is no field-count test in this block, so the pattern alone adds both names.
            ' The first field must be exactly 15 digits. The names are the same ones the Aragón
            ' log route adds, so both can appear twice.
            If ebuscar.MatchRegex(primeralinea, cabecera) Then
                lista_conversores.Add("Aragón (Animales presentes)")
                contador += 1
                lista_conversores.Add("Aragón (Pérdidas)")
                contador += 1
            End If

            'Dorrator 
            cabecera = "[0-9]{0,15};[0-9]{0,7};[0-9]{0,7};[0-9,\D]{0,1};[0-9]{0,5};[H,M]{0,1};[0-9]{0,5};"
            ' This continues the Dorrator pattern. "[0-9,\D]" in its first piece accepts any
            ' character, since \D covers every non-digit.
            cabecera = cabecera + "[H,M]{0,1};[0-9]{0,5};[H,M]{0,1};[0-9]{0,7};"
            ' This adds dated fields and a field of up to two capital letters followed by up to
            ' twelve digits. The [\d,\D] class accepts any character.
            cabecera = cabecera + "([0-9]{2}/[0-9]{2}/[0-9]{4}){0,1};[A-Z]{0,2}[0-9]{0,12};([0-9]{2}/[0-9]{2}/[0-9]{4}){0,1};\D{0,9};([0-9]{2}/[0-9]{2}/[0-9]{4}){0,1};[\d,\D]{0,8};"
            cabecera = cabecera + "([0-9]{2}/[0-9]{2}/[0-9]{4}){0,1};[0-9]{0,23};([0-9]{2}/[0-9]{2}/[0-9]{4}){0,1};"
            ' The layout ends with five fields, each either empty or the single letter S.
            cabecera = cabecera + "S{0,1};S{0,1};S{0,1};S{0,1};S{0,1};"

            If ebuscar.MatchRegex(primeralinea, cabecera) Then
                If cabecera.Split(";").Length = primeralinea.Split(";").Length Then
                    lista_conversores.Add("Dorrator")
                    contador += 1
                End If
            End If

            ' Asociación Murciano-Granadina
            cabecera = "[\d]{23};[\w]{0,8};[\d]{0,1};[\d.]{0,3};([\d]{2}:[\d]{2}){0,1};"
            ' Five semicolons: 23 digits, up to eight word characters, one optional digit, up to
            ' three digits or dots, and an optional hh:mm time.
            If ebuscar.MatchRegex(primeralinea, cabecera) Then
                If cabecera.Split(";").Length = primeralinea.Split(";").Length Then
                    lista_conversores.Add("Asoc. Murciano-Granadina")
                    contador += 1
                End If
            End If

            ' Cárnicas Aries
            cabecera = "[0-9]{23};\w{0,8};([0-9]{2}/[0-9]{2}/[0-9]{4}){0,1};[0-9]{0,3};[0-9]{0,12};02;[\D,\d]{0,10};\w{0,3};[0-9]{0,5};([0-9]{2}/[0-9]{2}/[0-9]{4}){0,1};[A-Z,a-z]{0,6};"

            If ebuscar.MatchRegex(primeralinea, cabecera) Then
                If cabecera.Split(";").Length = primeralinea.Split(";").Length Then
                    lista_conversores.Add("Aries")
                    contador += 1
                End If
            End If

            ' ANDALUCIA - ARIES
            cabecera = "[0-9]{23};[0-9,a-z,A-Z]{0,15};[0-9]{2}/[0-9]{2}/[0-9]{4};[0-9,a-z,A-Z]{0,10};[\d\D]{0,12};[0,1]{0,1};[0-9,A-Z,a-z, ]{0,9};[0-9,A-Z,a-z, ]{0,9};[0,9,a-z,A-Z]{0,10};([0-9]{2}/[0-9]{2}/[0-9]{4}){0,1};[0-9,a-z,A-Z]{0,10};\w{0,3};[0-9]{0,5};"
            ' Thirteen semicolons: the Andalucía layout extended with a short code and up to five
            ' digits.
            If ebuscar.MatchRegex(primeralinea, cabecera) Then
                If cabecera.Split(";").Length = primeralinea.Split(";").Length Then
                    If Not lista_conversores.Contains("Identificación Andalucia") Then
                        lista_conversores.Add("Identificación Andalucia")
                    End If
                    ' The name with four trailing spaces is a different string from the plain name
                    ' that another block adds. Contains compares whole strings, so it treats the
                    ' two as separate entries.
                    If Not lista_conversores.Contains("Aries    ") Then
                        lista_conversores.Add("Aries    ")
                    End If
                    ' contador goes up once here, whether one, two or none of the names were new.
                    contador += 1
                End If
            End If

            'SELBERIX - ANDALUCIA - ARIES
            cabecera = "[0-9]{23};[0-9,a-z,A-Z]{0,15};\w{0,2};\d{0,5};([0-9]{2}/[0-9]{2}/[0-9]{4}){0,1};[0-9,a-z,A-Z]{0,10};[\d\D]{0,12};[0,1]{0,1};[0-9,A-Z,a-z, ]{0,9};[0-9,A-Z,a-z, ]{0,9};[0,9,a-z,A-Z]{0,10};([0-9]{2}/[0-9]{2}/[0-9]{4}){0,1};[0-9,a-z,A-Z]{0,10};\w{0,3};[0-9]{0,5};\w{0,12};([0-9]{2}/[0-9]{2}/[0-9]{2,4}){0,1};"
            ' The extra one-digit field brings this pattern to eighteen semicolons.
            cabecera = cabecera & "\d{0,1};"

            If ebuscar.MatchRegex(primeralinea, cabecera) Then
                If cabecera.Split(";").Length = primeralinea.Split(";").Length Then
                    ' Each of the three SELBERIX names is added at most once. contador counts only
                    ' the names actually added.
                    If Not lista_conversores.Contains("SELBERIX Técnicos - Andalucia") Then
                        lista_conversores.Add("SELBERIX Técnicos - Andalucia")
                        contador += 1
                    End If
                    If Not lista_conversores.Contains("SELBERIX Técnicos - Aries") Then
                        lista_conversores.Add("SELBERIX Técnicos - Aries")
                        contador += 1
                    End If
                    If Not lista_conversores.Contains("SELBERIX Técnicos - Partos") Then
                        lista_conversores.Add("SELBERIX Técnicos - Partos")
                        contador += 1
                    End If
                End If
            End If

            ' Ordeño GALNETIA-SUCRA
            cabecera = "[0-9]{23};\w{0,4};([0-9]{2}/[0-9]{2}/[0-9]{4}){0,1};([0-9]{2}:[0-9]{2}:[0-9]{2}){0,1};[0-9,.]{0,4};\w{0,4};"
            ' Milking layout with six semicolons: an optional date, an optional hh:mm:ss time and
            ' a number of up to four digits or dots. It adds two names for one increment.
            If ebuscar.MatchRegex(primeralinea, cabecera) Then
                If cabecera.Split(";").Length = primeralinea.Split(";").Length Then
                    lista_conversores.Add("Ordeño GALNETIA")
                    lista_conversores.Add("Ordeño GALNETIA(Solo ordeños)")
                    contador += 1
                End If
            End If

            ' CASTILLA(sigca)
            cabecera = "[0-9]{23};\w{0,5};\w{0,1};\w{0,1};[\w, ,.]{0,15};[\w,ñ,Ñ, ,.]{0,15};\w{0,3};\d{0,12};([0-9]{2}/[0-9]{2}/[0-9]{4}){0,1};([0-9]{2}/[0-9]{2}/[0-9]{4}){0,1};\w{0,3};\d{0,4};([0-9]{2}/[0-9]{2}/[0-9]{4}){0,1};"
            ' Thirteen semicolons, with three optional dates and two name-like fields that may
            ' hold spaces and dots.
            If ebuscar.MatchRegex(primeralinea, cabecera) Then
                If cabecera.Split(";").Length = primeralinea.Split(";").Length Then
                    lista_conversores.Add("Castilla-La Mancha (SIGCA)")
                    contador += 1
                End If
            End If

            ' CASTILLA(sigca)-CLM
            cabecera = "[0-9]{23};\w{0,1};\w{0,1};[\w, ,.]{0,15};[\w,ñ,Ñ, ,.]{0,15};\w{0,3};\d{0,12};([0-9]{2}/[0-9]{2}/[0-9]{4}){0,1};([0-9]{2}/[0-9]{2}/[0-9]{4}){0,1};"
            ' This is the SIGCA layout without its second field and its last four fields, nine
            ' semicolons in all. When a companion log exists, it also decides which set of five
            ' names is added.
            If ebuscar.MatchRegex(primeralinea, cabecera) Then
                If cabecera.Split(";").Length = primeralinea.Split(";").Length Then
                    lista_conversores.Add("Castilla-La Mancha(SIGCA)")
                    contador += 1

                    lista_conversores.Add("Recenso CLM (+ Identificación) ")
                    contador += 1

                    ' Three outcomes are possible when the log exists. If its first line fits the
                    ' full anchored layout with the exact count, the unprefixed names are added
                    ' and the flag is set. If it fits only the shorter layout, the names with a
                    ' CLM suffix are added. Otherwise the names with a CLM prefix are added. In
                    ' all three cases exactly five names follow.
                    Dim fichero_correspondiente As String = carpetaDatos & "\" & RutaDelLog(LDatos.SelectedItems(0).Text)
                    If System.IO.File.Exists(fichero_correspondiente) Then
                        ' This layout is anchored at both ends with ^ and $ and has eighteen
                        ' semicolons. Its fields include a twelve-digit field, a date and an
                        ' hh:mm:ss time.
                        cabecera = "^\w{0,15};\d{0,1};\d{1,4};\d{1,4};\w{2};\w{2,6};\w{0,1};\d{12};\w{0,1};\w{0,10};\w{0,10};(\w\W){0,3};([0-9]{2}/[0-9]{2}/[0-9]{4}){0,1};([0-9]{2}:[0-9]{2}:[0-9]{2}){0,1};\d|\.{0,3};\d|\.{0,3};\w{0,10};([0-9]{2}:[0-9]{2}:[0-9]{2}){0,1};$"
                        Dim cabeceralog As String
                        Dim lineaslog() As String = System.IO.File.ReadAllLines(fichero_correspondiente)
                        cabeceralog = If(lineaslog.Length > 0, lineaslog(0), "")
                        ' Both the pattern and the eighteen-semicolon count must hold. Only this
                        ' outcome sets clmConBusquedas to 1.
                        If ebuscar.MatchRegex(cabeceralog, cabecera) And cabecera.Split(";").Length = cabeceralog.Split(";").Length Then
                            lista_conversores.Add("Saneamiento ")
                            contador += 1
                            lista_conversores.Add("Informe pérdidas ")
                            contador += 1
                            lista_conversores.Add("Recenso ")
                            contador += 1
                            lista_conversores.Add("Recenso (+Saneamiento) ")
                            contador += 1
                            lista_conversores.Add("Recenso (+Saneamiento + ID) ")
                            contador += 1
                            clmConBusquedas = 1
                        Else
                            ' This fallback layout for the log has seventeen semicolons. It
                            ' includes two fields that may hold a + or a -, and it ends in four
                            ' small numbers and a date.
                            cabecera = "^\w{1,15};"
                            cabecera = cabecera + "\w{0,1};"
                            cabecera = cabecera + "\d{0,4};"
                            cabecera = cabecera + "\d{0,4};"
                            cabecera = cabecera + "\w{0,2};"
                            cabecera = cabecera + "[\w\.\s]{0,10};"
                            cabecera = cabecera + "\w{0,2};"
                            cabecera = cabecera + "\d{0,12};"
                            cabecera = cabecera + "\w{0,1};"
                            cabecera = cabecera + "[\+\-]{0,1};"
                            cabecera = cabecera + "[\+\-]{0,1};"

                            cabecera = cabecera + "([0-9]{2}/[0-9]{2}/[0-9]{4}){0,1};"

                            cabecera = cabecera + "\d{0,3};"
                            cabecera = cabecera + "\d{0,3};"
                            cabecera = cabecera + "\d{0,3};"
                            cabecera = cabecera + "\d{0,3};"
                            cabecera = cabecera + "([0-9]{2}/[0-9]{2}/[0-9]{4}){0,1};"
                            ' Unlike the first log test, this one checks the pattern only, without
                            ' comparing field counts.
                            If ebuscar.MatchRegex(cabeceralog, cabecera) Then
                                lista_conversores.Add("Saneamiento CLM ")
                                contador += 1
                                lista_conversores.Add("Informe pérdidas CLM ")
                                contador += 1
                                lista_conversores.Add("Recenso CLM ")
                                contador += 1
                                lista_conversores.Add("Recenso CLM (+Saneamiento) ")
                                contador += 1
                                lista_conversores.Add("Recenso CLM (+Saneamiento + ID) ")
                                contador += 1
                            Else
                                ' The log exists but fits neither layout. This set of five names
                                ' uses the CLM prefix instead of the suffix.
                                lista_conversores.Add("CLM Saneamiento ")
                                contador += 1
                                lista_conversores.Add("CLM Informe pérdidas ")
                                contador += 1
                                lista_conversores.Add("CLM Recenso ")
                                contador += 1
                                lista_conversores.Add("CLM Recenso (+Saneamiento) ")
                                contador += 1
                                lista_conversores.Add("CLM Recenso (+Saneamiento + ID) ")
                                contador += 1
                            End If

                        End If


                    End If


                End If
            End If


            'CASTILLA(SIGCA)- CLM CEBADEROS
            cabecera = "[0-9]{23};\w{0,1};\w{0,1};[\w, ,.]{0,15};[\w,ñ,Ñ, ,.]{0,15};\w{0,3};\d{0,12};([0-9]{2}/[0-9]{2}/[0-9]{4}){0,1};([0-9]{2}/[0-9]{2}/[0-9]{4}){0,1};\d{0,12};"
            ' This is the previous layout with an extra trailing field of up to twelve digits, ten
            ' semicolons against nine. A line can pass the count test of only one of the two.
            If ebuscar.MatchRegex(primeralinea, cabecera) Then
                If cabecera.Split(";").Length = primeralinea.Split(";").Length Then
                    lista_conversores.Add("CLM Cebadero")
                    contador += 1
                    lista_conversores.Add("Guia Cebadero CLM")
                    contador += 1

                    Dim fichero_correspondiente As String = carpetaDatos & "\" & RutaDelLog(LDatos.SelectedItems(0).Text)
                    ' The companion log is handled as in the identification block above: the same
                    ' two patterns, the same three name sets, and the flag set only on a full
                    ' match.
                    If System.IO.File.Exists(fichero_correspondiente) Then
                        cabecera = "^\w{0,15};\d{0,1};\d{1,4};\d{1,4};\w{2};\w{2,6};\w{0,1};\d{12};\w{0,1};\w{0,10};\w{0,10};(\w\W){0,3};([0-9]{2}/[0-9]{2}/[0-9]{4}){0,1};([0-9]{2}:[0-9]{2}:[0-9]{2}){0,1};\d|\.{0,3};\d|\.{0,3};\w{0,10};([0-9]{2}:[0-9]{2}:[0-9]{2}){0,1};$"
                        Dim cabeceralog As String
                        Dim lineaslog() As String = System.IO.File.ReadAllLines(fichero_correspondiente)
                        cabeceralog = If(lineaslog.Length > 0, lineaslog(0), "")
                        If ebuscar.MatchRegex(cabeceralog, cabecera) And cabecera.Split(";").Length = cabeceralog.Split(";").Length Then
                            lista_conversores.Add("Saneamiento ")
                            contador += 1
                            lista_conversores.Add("Informe pérdidas ")
                            contador += 1
                            lista_conversores.Add("Recenso ")
                            contador += 1
                            lista_conversores.Add("Recenso (+Saneamiento) ")
                            contador += 1
                            lista_conversores.Add("Recenso (+Saneamiento + ID) ")
                            contador += 1
                            clmConBusquedas = 1
                        Else
                            cabecera = "^\w{1,15};"
                            cabecera = cabecera + "\w{0,1};"
                            cabecera = cabecera + "\d{0,4};"
                            cabecera = cabecera + "\d{0,4};"
                            cabecera = cabecera + "\w{0,2};"
                            cabecera = cabecera + "[\w\.\s]{0,10};"
                            cabecera = cabecera + "\w{0,2};"
                            cabecera = cabecera + "\d{0,12};"
                            cabecera = cabecera + "\w{0,1};"
                            cabecera = cabecera + "[\+\-]{0,1};"
                            cabecera = cabecera + "[\+\-]{0,1};"

                            cabecera = cabecera + "([0-9]{2}/[0-9]{2}/[0-9]{4}){0,1};"

                            cabecera = cabecera + "\d{0,3};"
                            cabecera = cabecera + "\d{0,3};"
                            cabecera = cabecera + "\d{0,3};"
                            cabecera = cabecera + "\d{0,3};"
                            cabecera = cabecera + "([0-9]{2}/[0-9]{2}/[0-9]{4}){0,1};"
                            If ebuscar.MatchRegex(cabeceralog, cabecera) Then
                                lista_conversores.Add("Saneamiento CLM ")
                                contador += 1
                                lista_conversores.Add("Informe pérdidas CLM ")
                                contador += 1
                                lista_conversores.Add("Recenso CLM ")
                                contador += 1
                                lista_conversores.Add("Recenso CLM (+Saneamiento) ")
                                contador += 1
                                lista_conversores.Add("Recenso CLM (+Saneamiento + ID) ")
                                contador += 1
                            Else
                                lista_conversores.Add("CLM Saneamiento ")
                                contador += 1
                                lista_conversores.Add("CLM Informe pérdidas ")
                                contador += 1
                                lista_conversores.Add("CLM Recenso ")
                                contador += 1
                                lista_conversores.Add("CLM Recenso (+Saneamiento) ")
                                contador += 1
                                lista_conversores.Add("CLM Recenso (+Saneamiento + ID) ")
                                contador += 1
                            End If

                        End If

                    End If
                End If
            End If


            'CASTILLA SANEAMIENTO
            cabecera = "\w{1,15};"
            cabecera = cabecera + "\w{0,1};"
            cabecera = cabecera + "\d{0,4};"
            cabecera = cabecera + "\d{0,4};"
            cabecera = cabecera + "\w{0,2};"
            cabecera = cabecera + "[\w\.\s]{0,10};"
            cabecera = cabecera + "\w{0,2};"
            cabecera = cabecera + "\d{0,12};"
            cabecera = cabecera + "\w{0,1};"
            cabecera = cabecera + "[\+\-]{0,1};"
            cabecera = cabecera + "[\+\-]{0,1};"

            cabecera = cabecera + "([0-9]{2}/[0-9]{2}/[0-9]{4}){0,1};"

            cabecera = cabecera + "\d{0,3};"
            cabecera = cabecera + "\d{0,3};"
            cabecera = cabecera + "\d{0,3};"
            cabecera = cabecera + "\d{0,3};"
            cabecera = cabecera + "([0-9]{2}/[0-9]{2}/[0-9]{4}){0,1};"
            ' There is no field-count test here, so the pattern alone decides.
            If ebuscar.MatchRegex(primeralinea, cabecera) Then
                lista_conversores.Add("Saneamiento CLM")
                contador += 1
                lista_conversores.Add("Informe pérdidas CLM")
                contador += 1
                lista_conversores.Add("Recenso CLM")
                contador += 1
                lista_conversores.Add("Recenso CLM (+Saneamiento)")
                contador += 1
                lista_conversores.Add("Recenso CLM (+Saneamiento + ID)")
                contador += 1
            End If

            ' SIGCA-CLM TAREAS DE GRANJA
            cabecera = "[0-9]{23};[A-Z,a-z,0-9]{0,10};([0-9]{2}/[0-9]{2}/[0-9]{4}){0,1};\d{0,1};\d{0,6};[A-Z]{0,1};\d{0,6};[A-Z]{0,1};\d{0,6};[A-Z]{0,1};([0-9]{2}/[0-9]{2}/[0-9]{4}){0,1};\d{0,6};([0-9]{2}/[0-9]{2}/[0-9]{4}){0,1};([0-9]{2}/[0-9]{2}/[0-9]{4}){0,1};([0-9]{2}/[0-9]{2}/[0-9]{4}){0,1};([0-9]{2}/[0-9]{2}/[0-9]{4}){0,1};([0-9]{2}/[0-9]{2}/[0-9]{4}){0,1};\w{0,10};"
            ' Eighteen semicolons, combining optional dates with three pairs of a number and an
            ' optional capital letter.
            If ebuscar.MatchRegex(primeralinea, cabecera) Then
                If cabecera.Split(";").Length = primeralinea.Split(";").Length Then
                    lista_conversores.Add("Tareas de Granja")
                    lista_conversores.Add("Tareas de Granja(Separado)")
                    contador += 1
                End If
            End If

            ' This adds a one-digit second field to the previous layout, nineteen semicolons
            ' against eighteen. Its names end in a space and so stay distinct.
            cabecera = "[0-9]{23};\d{0,1};[A-Z,a-z,0-9]{0,10};([0-9]{2}/[0-9]{2}/[0-9]{4}){0,1};\d{0,1};\d{0,6};[A-Z]{0,1};\d{0,6};[A-Z]{0,1};\d{0,6};[A-Z]{0,1};([0-9]{2}/[0-9]{2}/[0-9]{4}){0,1};\d{0,6};([0-9]{2}/[0-9]{2}/[0-9]{4}){0,1};([0-9]{2}/[0-9]{2}/[0-9]{4}){0,1};([0-9]{2}/[0-9]{2}/[0-9]{4}){0,1};([0-9]{2}/[0-9]{2}/[0-9]{4}){0,1};([0-9]{2}/[0-9]{2}/[0-9]{4}){0,1};\w{0,10};"
            If ebuscar.MatchRegex(primeralinea, cabecera) Then
                If cabecera.Split(";").Length = primeralinea.Split(";").Length Then
                    lista_conversores.Add("Tareas de Granja ")
                    lista_conversores.Add("Tareas de Granja(Separado) ")
                    contador += 1
                End If
            End If

            ' IDENTIFICACION EXTREMADURA(EXT)
            cabecera = "[0-9]{23};\w{0,9};\d{0,1};\D{0,10};\D{0,10};\w{0,1};([0-9]{2}/[0-9]{2}/[0-9]{4}){0,1};([0-9]{2}/[0-9]{2}/[0-9]{4}){0,1};"
            ' Eight semicolons. Two text fields reject digits (\D), and the layout ends in two
            ' optional dates.
            If ebuscar.MatchRegex(primeralinea, cabecera) Then
                If cabecera.Split(";").Length = primeralinea.Split(";").Length Then
                    lista_conversores.Add("Identificación Extremadura")
                    contador += 1

                    ' If a companion log exists, the fast-read name is also offered.
                    Dim fichero_correspondiente As String = carpetaDatos & "\" & RutaDelLog(LDatos.SelectedItems(0).Text)
                    If System.IO.File.Exists(fichero_correspondiente) Then
                        lista_conversores.Add("Extremadura (Lectura rápida)")
                        contador += 1

                    End If

                End If

            End If

            ' This layout adds a trailing field, nine semicolons in all. The layout below adds
            ' two, ten in all. A given line can pass the count test of only one of the three
            ' Extremadura layouts.
            cabecera = "[0-9]{23};\w{0,9};\d{0,1};\D{0,10};\D{0,10};\w{0,1};([0-9]{2}/[0-9]{2}/[0-9]{4}){0,1};([0-9]{2}/[0-9]{2}/[0-9]{4}){0,1};\w{0,10};"

            If ebuscar.MatchRegex(primeralinea, cabecera) Then
                If cabecera.Split(";").Length = primeralinea.Split(";").Length Then
                    lista_conversores.Add("Identificación Extremadura ")
                    contador += 1

                    Dim fichero_correspondiente As String = carpetaDatos & "\" & RutaDelLog(LDatos.SelectedItems(0).Text)
                    If System.IO.File.Exists(fichero_correspondiente) Then
                        lista_conversores.Add("Extremadura (Lectura rápida)")
                        contador += 1
                    End If
                End If
            End If

            ' CEBADEROS EXTREMADURA(EXT)
            cabecera = "[0-9]{23};\w{0,9};\d{0,1};\D{0,10};\D{0,10};\w{0,1};([0-9]{2}/[0-9]{2}/[0-9]{4}){0,1};([0-9]{2}/[0-9]{2}/[0-9]{4}){0,1};\w{0,6};\w{0,9};"
            ' Ten semicolons. It adds the feedlot name and its shipping-guide name.
            If ebuscar.MatchRegex(primeralinea, cabecera) Then
                If cabecera.Split(";").Length = primeralinea.Split(";").Length Then
                    lista_conversores.Add("Extremadura Cebadero")
                    contador += 1
                    lista_conversores.Add("Guia Cebadero EXT")
                    contador += 1
                End If
            End If
            ' CONVERSOR: COMUNIDAD DE MADRID

            ' RIIA (Registro Informático de Identificación Animal)
            cabecera = "[0-9]{23};([0-9]{2}/[0-9]{2}/[0-9]{4}){0,1};[\d,\D]{0,12};\d{0,2};\D{0,10};\D{0,10};([0-9]{2}/[0-9]{2}/[0-9]{4}){0,1};\w{0,1};"

            If ebuscar.MatchRegex(primeralinea, cabecera) Then
                If cabecera.Split(";").Length = primeralinea.Split(";").Length Then
                    lista_conversores.Add("Comunidad de Madrid(RIIA)")
                    contador += 1
                End If
            End If


            ' Madrid-Genotipado
            cabecera = "[0-9]{23};[\D,\d]{0,6};([0-9]{2}/[0-9]{2}/[0-9]{4}){0,1};\d{0,2};[\d,\D]{0,12};\d{0,2};[\d\D]{0,10};[\D\d]{0,3};[\d]{0,4};([0-9]{2}/[0-9]{2}/[0-9]{4}){0,1};\w{0,1};"

            If ebuscar.MatchRegex(primeralinea, cabecera) Then
                If cabecera.Split(";").Length = primeralinea.Split(";").Length Then
                    lista_conversores.Add("Comunidad de Madrid(Genotipado)")
                    contador += 1
                End If
            End If

            ' Lectura continua
            cabecera = "[0-9]{23};([0-9]{2}/[0-9]{2}/[0-9]{4}){0,1};([0-9]{0,2}:[0-9]{0,2}:[0-9]{0,2});"

            If ebuscar.MatchRegex(primeralinea, cabecera) Then
                If cabecera.Split(";").Length = primeralinea.Split(";").Length Then
                    lista_conversores.Add("Lectura continua(Sin duplicados)")
                    contador += 1
                    lista_conversores.Add("Aragón (Animales presentes) ")
                    contador += 1
                    lista_conversores.Add("Extremadura (Lectura rápida) ")
                    contador += 1
                End If
            End If


            ' Four semicolons. The fourth field is up to fourteen word characters.
            cabecera = "[0-9]{23};([0-9]{2}/[0-9]{2}/[0-9]{4}){0,1};([0-9]{0,2}:[0-9]{0,2}:[0-9]{0,2});\w{0,14};"
            If ebuscar.MatchRegex(primeralinea, cabecera) Then
                If cabecera.Split(";").Length = primeralinea.Split(";").Length Then
                    lista_conversores.Add("Extremadura (Lectura rápida) ")
                    contador += 1
                End If
            End If


            ' This layout also has four semicolons, with a numeric fourth field. A line whose
            ' fourth field holds only digits can satisfy both this layout and the previous one,
            ' and then gets both names.
            cabecera = "[0-9]{23};([0-9]{2}/[0-9]{2}/[0-9]{4}){0,1};([0-9]{0,2}:[0-9]{0,2}:[0-9]{0,2}){0,1};\d{0,12};"
            If ebuscar.MatchRegex(primeralinea, cabecera) Then
                If cabecera.Split(";").Length = primeralinea.Split(";").Length Then
                    lista_conversores.Add("Aragón (Animales presentes) ")
                    contador += 1
                End If
            End If

            ' Here the date is required ({1}), and the line must end with three empty fields, six
            ' semicolons in all.
            cabecera = "[0-9]{23};([0-9]{2}/[0-9]{2}/[0-9]{4}){1};([0-9]{0,2}:[0-9]{0,2}:[0-9]{0,2});;;;"
            If ebuscar.MatchRegex(primeralinea, cabecera) Then
                If cabecera.Split(";").Length = primeralinea.Split(";").Length Then
                    lista_conversores.Add("Lectura continua(Formato Aragón)")
                    lista_conversores.Add("Lect. continua(Aragón - Recenso)")
                    contador += 1

                End If
            End If

            ' Seven semicolons. The last field must be exactly one digit.
            cabecera = "[0-9]{0,15};([0-9]{2}/[0-9]{2}/[0-9]{4}){0,1};\w{0,6};\w{0,6};\w{0,7};\d{0,4};\d{1};"
            If ebuscar.MatchRegex(primeralinea, cabecera) Then
                If cabecera.Split(";").Length = primeralinea.Split(";").Length Then
                    lista_conversores.Add("Saneamiento Cal Privarel")
                    contador += 1
                End If
            End If


            ' Seven semicolons, ending in an optional date.
            cabecera = "[0-9]{0,15};\w{0,6};\d{0,4};\w{0,1};\w{0,2};\d{0,1};([0-9]{2}/[0-9]{2}/[0-9]{4}){0,1};"

            If ebuscar.MatchRegex(primeralinea, cabecera) Then
                If cabecera.Split(";").Length = primeralinea.Split(";").Length Then
                    lista_conversores.Add("ALNOZA - Sangre")
                    contador += 1
                    lista_conversores.Add("ALNOZA - Censo")
                    contador += 1
                    lista_conversores.Add("ALNOZA - Pérdidas")
                    contador += 1
                End If
            End If



            '' Lectura continua
            cabecera = "^[0-9]{0,23};([0-9]{2}/[0-9]{2}/[0-9]{4}){0,1};([0-9]{2}:[0-9]{2}:[0-9]{2}){0,1};(MACHO|HEMBRA);\d{12};"
            ' The upper-cased copy is used only for matching, so MACHO or HEMBRA is accepted in
            ' any case. The count compares the original line, which has the same semicolons.
            If ebuscar.MatchRegex(primeralinea.ToUpper, cabecera) Then
                If cabecera.Split(";").Length = primeralinea.Split(";").Length Then
                    lista_conversores.Add("L.Continua (Clasificados)")
                    contador += 1
                End If
            End If

            '' Controles lecheros
            cabecera = "^[0-9]{0,23};([0-9]{2}/[0-9]{2}/[0-9]{4}){0,1};\d{0,1};([0-9]{2}/[0-9]{2}/[0-9]{4}){0,1};\w{0,6};\d{0,1};([0-9]{2}/[0-9]{2}/[0-9]{4}){0,1};\d\D{0,8};\d{0,1};([0-9]{2}/[0-9]{2}/[0-9]{4}){0,1};\d{0,1};([0-9]{2}/[0-9]{2}/[0-9]{4}){0,1};\d{0,1};"

            ' Thirteen semicolons. Several dates alternate with single-digit fields.
            If ebuscar.MatchRegex(primeralinea, cabecera) Then
                If cabecera.Split(";").Length = primeralinea.Split(";").Length Then
                    lista_conversores.Add("Fomento agrícola")
                    contador += 1
                End If
            End If
            'PARIDERAS( DELAVAL, ETC. )
            'DELAVAL RAMSEY
            cabecera = "^[0-9]{0,15};\d{0,6};([0-9]{2}/[0-9]{2}/[0-9]{4}){0,1};\d{0,6};\w{0,1};\d{0,6};\w{0,1};"
            ' Seven semicolons: two pairs of a number of up to six digits and a single word
            ' character follow a date.
            If ebuscar.MatchRegex(primeralinea, cabecera) Then
                If cabecera.Split(";").Length = primeralinea.Split(";").Length Then
                    lista_conversores.Add("DeLaval (Parideras)")
                    contador += 1
                End If
            End If
            'DELAVAL RAMSEY
            cabecera = "^[0-9]{0,15};([0-9]{2}/[0-9]{2}/[0-9]{4}){0,1};([0-9]{2}/[0-9]{2}/[0-9]{4}){0,1};([0-9]{2}/[0-9]{2}/[0-9]{4}){0,1};\w{0,1};"
            ' Five semicolons: three optional dates and a one-character field. It adds two names
            ' for one increment.
            If ebuscar.MatchRegex(primeralinea, cabecera) Then
                If cabecera.Split(";").Length = primeralinea.Split(";").Length Then
                    lista_conversores.Add("DeLaval(Nuevos registros/partos)")
                    lista_conversores.Add("DeLaval(Bajas)")
                    contador += 1
                End If
            End If

            ' This is the full log layout without the trailing $, applied to the selected file
            ' itself. It covers the case where the user selected the log rather than the main
            ' file.
            cabecera = "^\w{0,15};\d{0,1};\d{1,4};\d{1,4};\w{2};\w{2,6};\w{0,1};\d{12};\w{0,1};\w{0,10};\w{0,10};(\w\W){0,3};([0-9]{2}/[0-9]{2}/[0-9]{4}){0,1};([0-9]{2}:[0-9]{2}:[0-9]{2}){0,1};\d|\.{0,3};\d|\.{0,3};\w{0,10};([0-9]{2}:[0-9]{2}:[0-9]{2}){0,1};"

            If ebuscar.MatchRegex(primeralinea, cabecera) Then
                If cabecera.Split(";").Length = primeralinea.Split(";").Length Then
                    lista_conversores.Add("Saneamiento")
                    lista_conversores.Add("Informe pérdidas")
                    lista_conversores.Add("Recenso")
                    lista_conversores.Add("Recenso (+Saneamiento)")
                    Dim fichero_correspondiente As String = carpetaDatos & "\" & LDatos.SelectedItems(0).Text.Replace(" log.txt", ".txt")
                    ' When the name has no " log.txt", Replace leaves it unchanged and File.Exists
                    ' would find the selected file itself. Requiring "LOG" in the upper-cased path
                    ' rules that case out. The test covers only the file name, not the folder names.
                    If System.IO.File.Exists(fichero_correspondiente) And LDatos.SelectedItems(0).Text.ToUpper.Contains("LOG") Then
                        lista_conversores.Add("Recenso (+ Identificación)")
                        contador += 1
                        lista_conversores.Add("Recenso (+Saneamiento + ID)")
                        contador += 1
                    End If
                    ' This increment and the flag below apply whenever this layout passes its
                    ' count test, whether or not the main file was found.
                    contador += 1
                    clmConBusquedas = 1
                End If
            End If

            ' Extremadura(Galrito)
            cabecera = "^\d{23};\w{0,12};\d{0,5};\d{0,4};\d{0,12};\w{0,6};\w{0,6};([0-9]{2}/[0-9]{2}/[0-9]{4}){0,1};([0-9]{2}:[0-9]{2}:[0-9]{2}){0,1};"
            ' Nine semicolons: 23 digits, a short text field, three numeric fields, two short
            ' codes, a date and an hh:mm:ss time.
            If ebuscar.MatchRegex(primeralinea, cabecera) Then
                If cabecera.Split(";").Length = primeralinea.Split(";").Length Then
                    lista_conversores.Add("DORRATOR Sangrado")
                    contador += 1
                End If
            End If
            '' Elvizo
            cabecera = "^\d{15};\d{0,6};([0-9]{2}/[0-9]{2}/[0-9]{4}){0,1};([0-9]{2}/[0-9]{2}/[0-9]{4}){0,1};\w{0,7};([0-9]{2}/[0-9]{2}/[0-9]{4}){0,1};([0-9]{2}/[0-9]{2}/[0-9]{4}){0,1};([0-9]{2}/[0-9]{2}/[0-9]{4}){0,1};([0-9]{2}/[0-9]{2}/[0-9]{4}){0,1};\d{0,1};"
            ' The first field must be exactly 15 digits. Ten semicolons, mostly optional dates.
            If ebuscar.MatchRegex(primeralinea, cabecera) Then
                If cabecera.Split(";").Length = primeralinea.Split(";").Length Then
                    lista_conversores.Add("Elvizo")
                    contador += 1
                End If
            End If
            '' Obmevio
            cabecera = "^\d{15};([0-9]{2}/[0-9]{2}/[0-9]{4}){0,1};\w{0,7};\d{0,4};\w{0,3};\w{0,8};\w{0,10};\w{0,8};\w{0,15};([0-9]{2}/[0-9]{2}/[0-9]{4}){0,1};([0-9]{2}/[0-9]{2}/[0-9]{4}){0,1};\w{0,4};\w{0,4};\w{0,4};\w{0,4};\w{0,2};\w{0,3};([0-9]{2}/[0-9]{2}/[0-9]{4}){0,1};\w{0,4};([0-9]{2}/[0-9]{2}/[0-9]{4}){0,1};\w{0,2};\w{0,2};\w{0,10};"
            ' Twenty-three semicolons, starting with exactly 15 digits and an optional date.
            If ebuscar.MatchRegex(primeralinea, cabecera) Then
                If cabecera.Split(";").Length = primeralinea.Split(";").Length Then
                    lista_conversores.Add("Obmevio")
                    contador += 1
                End If
            End If

            '' ISAGRI(RG)
            cabecera = "^\w{0,15};\d{0,1};\w{0,1};([0-9]{2}/[0-9]{2}/[0-9]{4}){0,1};\w{0,7};[\w\W]{0,12};\d{0,10};([0-9]{2}/[0-9]{2}/[0-9]{4}){0,1};[\w\W]{0,10};([0-9]{2}/[0-9]{2}/[0-9]{4}){0,1};[\w\W]{0,9};\d{0,10};([0-9]{2}/[0-9]{2}/[0-9]{4}){0,1};([0-9]{2}/[0-9]{2}/[0-9]{4}){0,1};"

            ' Fourteen semicolons. The first field is up to 15 word characters rather than only
            ' digits.
            If ebuscar.MatchRegex(primeralinea, cabecera) Then
                If cabecera.Split(";").Length = primeralinea.Split(";").Length Then
                    lista_conversores.Add("ISAGRI(RG)")
                    contador += 1
                End If
            End If
            '' ISAGRI(RG-Corderos)
            cabecera = "^\w{0,15};\w{0,1};\d{0,3};([0-9]{2}/[0-9]{2}/[0-9]{4}){0,1};\w{0,7};\w{0,7};\w{0,1};[\w|\W]{0,9};([0-9]{2}/[0-9]{2}/[0-9]{4}){0,1};\w{0,9};\d{0,10};"
            ' Eleven semicolons. The class [\w|\W] accepts any character.
            If ebuscar.MatchRegex(primeralinea, cabecera) Then
                If cabecera.Split(";").Length = primeralinea.Split(";").Length Then
                    lista_conversores.Add("ISAGRI(RG-Corderos)")
                    contador += 1
                End If
            End If

            '' Sangre/Recenso
            cabecera = "^\d{0,23};\d{0,1};\w{0,12};"
            ' The layout is assembled in several pieces, with numeric, time and date fields
            ' interleaved.
            cabecera = cabecera + "\d{0,12};\d{0,4};\d{0,12};\w{0,6};\w{0,6};\w{0,8};([0-9]{2}/[0-9]{2}/[0-9]{4}){0,1};([0-9]{2}:[0-9]{2}:[0-9]{2}){0,1};\d{0,1};"
            cabecera = cabecera + "([0-9]{2}/[0-9]{2}/[0-9]{4}){0,1};([0-9]{2}:[0-9]{2}:[0-9]{2}){0,1};"
            cabecera = cabecera + "\d{0,4};\d{0,3};\d{0,2};([0-9]{2}/[0-9]{2}/[0-9]{4}){0,1};\w{0,6};\w{0,3};\d{0,5};\w{0,7};[\W\w]{0,10};\w{0,12};([0-9]{2}/[0-9]{2}/[0-9]{4}){0,1};"
            cabecera = cabecera + "([0-9]{2}/[0-9]{2}/[0-9]{4}){0,1};\w{0,12};\w{0,10};\w{0,15};\d{0,5};"
            ' All the assembled pieces must match together, and the count must agree with every
            ' semicolon they hold.
            If ebuscar.MatchRegex(primeralinea, cabecera) Then
                If cabecera.Split(";").Length = primeralinea.Split(";").Length Then
                    lista_conversores.Add("Sangrado/Recenso")
                    contador += 1
                    lista_conversores.Add("Reposición")
                    contador += 1

                    ' If a companion log exists, two more names are offered alongside the two from
                    ' the main file.
                    Dim fichero_correspondiente As String = carpetaDatos & "\" & RutaDelLog(LDatos.SelectedItems(0).Text)
                    If System.IO.File.Exists(fichero_correspondiente) Then
                        lista_conversores.Add("Aragón (LOG)")
                        contador += 1
                        lista_conversores.Add("Nuevos Animales")
                        contador += 1
                    End If

                End If
            End If
            '' ARAGON'
            cabecera = "[0-9]{23};[\w]{0,8};([0-9]{2}/[0-9]{2}/[0-9]{4}){0,1};[0-9]{0,2};[0-9]{0,12};[a-z,A-Z]{0,7};[a-z,A-Z, ,.]{0,6};\w{0,3};[0-9]{0,5};([0-9]{2}/[0-9]{2}/[0-9]{4}){0,1};[A-Z,a-z]{0,6};\w{2};"
            ' This is the Aragón official layout with an extra field of exactly two word
            ' characters, twelve semicolons against eleven. A line can pass only one of the two
            ' count tests.
            If ebuscar.MatchRegex(primeralinea, cabecera) Then
                If cabecera.Split(";").Length = primeralinea.Split(";").Length Then
                    lista_conversores.Add("Aragón (Id. Oficial)")
                    lista_conversores.Add("Nuevos Animales")
                    contador += 1
                End If
            End If
            'CITA IVIA
            cabecera = "[\W|\w]{0,5};([0-9]{2}/[0-9]{2}/[0-9]{4}){0,1};(\d{2}:\d{2}:\d{2}){0,1};\d{0,5};[\W\w]{0,15};"
            cabecera = cabecera + "[\W\w]{0,15};"
            ' Six semicolons. The first field is up to five characters of any kind.
            If ebuscar.MatchRegex(primeralinea, cabecera) Then
                If cabecera.Split(";").Length = primeralinea.Split(";").Length Then
                    lista_conversores.Add("CITA IVIA")
                    contador += 1
                End If
            End If
            'OSCA
            cabecera = "^\d{0,23};\d{0,1};\d{0,5};\w{0,1};\d{0,5};\w{0,1};\d{0,5};\w{0,1};\d{0,5};\w{0,1};([0-9]{2}/[0-9]{2}/[0-9]{4}){0,1};([0-9]{2}/[0-9]{2}/[0-9]{4}){0,1};\d{0,2};\d{0,13};\w{0,10};\d{0,5};([0-9]{2}/[0-9]{2}/[0-9]{4}){0,1};[\w\W]{0,10};\d{0,5};([0-9]{2}/[0-9]{2}/[0-9]{4}){0,1};[\w\W]{0,10};\d{0,5};([0-9]{2}/[0-9]{2}/[0-9]{4}){0,1};[\w\W]{0,10};\w{0,7};\d{0,5};"

            ' Twenty-six semicolons, built from four number-and-letter pairs and three
            ' date-and-text triples.
            If ebuscar.MatchRegex(primeralinea, cabecera) Then
                If cabecera.Split(";").Length = primeralinea.Split(";").Length Then
                    lista_conversores.Add("OSCA")
                    contador += 1
                End If
            End If
            ' Agrupación WELRATO
            cabecera = "^\d{0,15};[\w\W]{0,12};"
            cabecera = cabecera + "\d{0,1};\d{0,1};([0-9]{2}/[0-9]{2}/[0-9]{4}){0,1};"
            cabecera = cabecera + "\d{0,1};\d{0,1};([0-9]{2}/[0-9]{2}/[0-9]{4}){0,1};"
            cabecera = cabecera & "\d{0,2};[\w\W]{0,10};([0-9]{2}/[0-9]{2}/[0-9]{4}){0,1};"
            cabecera = cabecera & "\w{0,10};([0-9]{2}/[0-9]{2}/[0-9]{4}){0,1};"
            cabecera = cabecera & "[\d\.]{0,5};([0-9]{2}/[0-9]{2}/[0-9]{4}){0,1};"
            ' Fifteen semicolons, alternating short digit fields with optional dates.
            If ebuscar.MatchRegex(primeralinea, cabecera) Then
                If cabecera.Split(";").Length = primeralinea.Split(";").Length Then
                    lista_conversores.Add("Agrupación WELRATO")
                    contador += 1
                End If
            End If
            ' Twenty-four semicolons. Several later layouts add the same name with 27, 26, 33, 32,
            ' 7 and 8 semicolons, so a given line passes the count test of at most one of them.
            cabecera = "^\d{0,15};\d{0,1};"
            cabecera += "\w{0,1};"
            cabecera += "([0-9]{2}/[0-9]{2}/[0-9]{4}){0,1};\w{0,10};([0-9]{2}/[0-9]{2}/[0-9]{4}){0,1};[\w\W]{0,10};"
            cabecera += "([0-9]{2}/[0-9]{2}/[0-9]{4}){0,1};\d{0,4};"
            cabecera += "([0-9]{2}/[0-9]{2}/[0-9]{4}){0,1};\w{0,10};"
            cabecera += "[\w\W]{0,6};([0-9]{2}/[0-9]{2}/[0-9]{4}){0,1};\w{0,1};\w{0,1};[\w\W]{0,10};([0-9]{2}/[0-9]{2}/[0-9]{4}){0,1};([0-9]{2}/[0-9]{2}/[0-9]{4}){0,1};\w{0,3};"
            cabecera += "\w{0,3};"
            cabecera += "[\w\W]{0,10};[\w\W]{0,10};\d{0,10};([0-9]{2}/[0-9]{2}/[0-9]{4}){0,1};"
            If ebuscar.MatchRegex(primeralinea, cabecera) Then
                If cabecera.Split(";").Length = primeralinea.Split(";").Length Then
                    lista_conversores.Add("ISAGRI Partos")
                    contador += 1
                End If
            End If

            ' This adds two optional dates and a text field to the layout above, twenty-seven
            ' semicolons in all.
            cabecera = "^\d{0,15};\d{0,1};"
            cabecera += "\w{0,1};"
            cabecera += "([0-9]{2}/[0-9]{2}/[0-9]{4}){0,1};\w{0,10};([0-9]{2}/[0-9]{2}/[0-9]{4}){0,1};[\w\W]{0,10};"
            cabecera += "([0-9]{2}/[0-9]{2}/[0-9]{4}){0,1};\d{0,4};"
            cabecera += "([0-9]{2}/[0-9]{2}/[0-9]{4}){0,1};\w{0,10};"
            cabecera += "[\w\W]{0,6};([0-9]{2}/[0-9]{2}/[0-9]{4}){0,1};\w{0,1};\w{0,1};[\w\W]{0,10};([0-9]{2}/[0-9]{2}/[0-9]{4}){0,1};([0-9]{2}/[0-9]{2}/[0-9]{4}){0,1};\w{0,3};"
            cabecera += "\w{0,3};"
            cabecera += "[\w\W]{0,10};[\w\W]{0,10};\d{0,10};([0-9]{2}/[0-9]{2}/[0-9]{4}){0,1};"
            cabecera += "([0-9]{2}/[0-9]{2}/[0-9]{4}){0,1};"
            cabecera += "([0-9]{2}/[0-9]{2}/[0-9]{4}){0,1};[\w\W]{0,10};"
            If ebuscar.MatchRegex(primeralinea, cabecera) Then
                If cabecera.Split(";").Length = primeralinea.Split(";").Length Then
                    lista_conversores.Add("ISAGRI Partos")
                    contador += 1
                End If
            End If
            ' This is the ISAGRI layout with two extra text fields after the second one, 26
            ' semicolons in all. It adds the Ixvonor variant name.
            cabecera = "^\d{0,15};\d{0,1};"
            cabecera += "[\w\s]{0,10};[\w\s]{0,10};\w{0,1};"
            cabecera += "([0-9]{2}/[0-9]{2}/[0-9]{4}){0,1};\w{0,10};([0-9]{2}/[0-9]{2}/[0-9]{4}){0,1};[\w\W]{0,10};"
            cabecera += "([0-9]{2}/[0-9]{2}/[0-9]{4}){0,1};\d{0,4};"
            cabecera += "([0-9]{2}/[0-9]{2}/[0-9]{4}){0,1};\w{0,10};"
            cabecera += "[\w\W]{0,6};([0-9]{2}/[0-9]{2}/[0-9]{4}){0,1};\w{0,1};\w{0,1};[\w\W]{0,10};([0-9]{2}/[0-9]{2}/[0-9]{4}){0,1};([0-9]{2}/[0-9]{2}/[0-9]{4}){0,1};\w{0,3};"
            cabecera += "\w{0,3};"
            cabecera += "[\w\W]{0,10};[\w\W]{0,10};\d{0,10};([0-9]{2}/[0-9]{2}/[0-9]{4}){0,1};"
            If ebuscar.MatchRegex(primeralinea, cabecera) Then
                If cabecera.Split(";").Length = primeralinea.Split(";").Length Then
                    lista_conversores.Add("ISAGRI Partos (Ixvonor)")
                    contador += 1
                End If
            End If
            ' This adds a date, three numeric fields and five short codes to the base layout,
            ' thirty-three semicolons in all.
            cabecera = "^\d{0,15};\d{0,1};"
            cabecera += "\w{0,1};"
            cabecera += "([0-9]{2}/[0-9]{2}/[0-9]{4}){0,1};\w{0,10};([0-9]{2}/[0-9]{2}/[0-9]{4}){0,1};[\w\W]{0,10};"
            cabecera += "([0-9]{2}/[0-9]{2}/[0-9]{4}){0,1};\d{0,4};"
            cabecera += "([0-9]{2}/[0-9]{2}/[0-9]{4}){0,1};\w{0,10};"
            cabecera += "[\w\W]{0,6};([0-9]{2}/[0-9]{2}/[0-9]{4}){0,1};\w{0,1};\w{0,1};[\w\W]{0,10};([0-9]{2}/[0-9]{2}/[0-9]{4}){0,1};([0-9]{2}/[0-9]{2}/[0-9]{4}){0,1};\w{0,3};"
            cabecera += "\w{0,3};"
            cabecera += "[\w\W]{0,10};[\w\W]{0,10};\d{0,10};([0-9]{2}/[0-9]{2}/[0-9]{4}){0,1};"
            cabecera += "([0-9]{2}/[0-9]{2}/[0-9]{4}){0,1};\d{0,4};\d{0,4};\d{0,4};"
            cabecera += "\w{0,4};\w{0,4};\w{0,2};\w{0,8};\w{0,8};"
            If ebuscar.MatchRegex(primeralinea, cabecera) Then
                If cabecera.Split(";").Length = primeralinea.Split(";").Length Then
                    lista_conversores.Add("ISAGRI Partos")
                    contador += 1
                End If
            End If

            ' This is the previous layout with one numeric field fewer, thirty-two semicolons.
            cabecera = "^\d{0,15};\d{0,1};"
            cabecera += "\w{0,1};"
            cabecera += "([0-9]{2}/[0-9]{2}/[0-9]{4}){0,1};\w{0,10};([0-9]{2}/[0-9]{2}/[0-9]{4}){0,1};[\w\W]{0,10};"
            cabecera += "([0-9]{2}/[0-9]{2}/[0-9]{4}){0,1};\d{0,4};"
            cabecera += "([0-9]{2}/[0-9]{2}/[0-9]{4}){0,1};\w{0,10};"
            cabecera += "[\w\W]{0,6};([0-9]{2}/[0-9]{2}/[0-9]{4}){0,1};\w{0,1};\w{0,1};[\w\W]{0,10};([0-9]{2}/[0-9]{2}/[0-9]{4}){0,1};([0-9]{2}/[0-9]{2}/[0-9]{4}){0,1};\w{0,3};"
            cabecera += "\w{0,3};"
            cabecera += "[\w\W]{0,10};[\w\W]{0,10};\d{0,10};([0-9]{2}/[0-9]{2}/[0-9]{4}){0,1};"
            cabecera += "([0-9]{2}/[0-9]{2}/[0-9]{4}){0,1};\d{0,4};\d{0,4};"
            cabecera += "\w{0,4};\w{0,4};\w{0,2};\w{0,8};\w{0,8};"
            If ebuscar.MatchRegex(primeralinea, cabecera) Then
                If cabecera.Split(";").Length = primeralinea.Split(";").Length Then
                    lista_conversores.Add("ISAGRI Partos")
                    contador += 1
                End If
            End If

            ' A short layout with seven semicolons: a number, two codes, two optional dates and
            ' two text fields.
            cabecera = "^\d{0,15};"
            cabecera += "\w{0,5};"
            cabecera += "\w{0,1};"
            cabecera += "([0-9]{2}/[0-9]{2}/[0-9]{4}){0,1};"
            cabecera += "([0-9]{2}/[0-9]{2}/[0-9]{4}){0,1};"
            cabecera += "\w{0,10};"
            cabecera += "\w{0,10};"
            If ebuscar.MatchRegex(primeralinea, cabecera) Then
                If cabecera.Split(";").Length = primeralinea.Split(";").Length Then
                    lista_conversores.Add("ISAGRI Partos")
                    contador += 1
                End If
            End If
            ' This adds a one-character second field to the previous layout, eight semicolons in
            ' all.
            cabecera = "^\d{0,15};"
            cabecera += "\w{0,1};"
            cabecera += "\w{0,5};"
            cabecera += "\w{0,1};"
            cabecera += "([0-9]{2}/[0-9]{2}/[0-9]{4}){0,1};"
            cabecera += "([0-9]{2}/[0-9]{2}/[0-9]{4}){0,1};"
            cabecera += "\w{0,10};"
            cabecera += "\w{0,10};"
            If ebuscar.MatchRegex(primeralinea, cabecera) Then
                If cabecera.Split(";").Length = primeralinea.Split(";").Length Then
                    lista_conversores.Add("ISAGRI Partos")
                    contador += 1
                End If
            End If
            '' Partos Idental
            cabecera = "^\d{0,15};([0-9]{2}/[0-9]{2}/[0-9]{2,4}){0,1};\w{0,6};\d{0,4};[\W\w]{0,3};[\w\W]{0,10};[\W\w]{0,10};[\W\w]{0,10};\w{0,2};\d{0,3};\w{0,2};\w{0,10};([0-9]{2}/[0-9]{2}/[0-9]{2,4}){0,1};([0-9]{2}/[0-9]{2}/[0-9]{2,4}){0,1};([0-9]{2}/[0-9]{2}/[0-9]{2,4}){0,1};\w{0,8};([0-9]{2}/[0-9]{2}/[0-9]{2,4}){0,1};\d{0,1};([0-9]{2}/[0-9]{2}/[0-9]{2,4}){0,1};[\W\w]{0,4};[\W\w]{0,4};[\W\w]{0,4};[\W\w]{0,4};\d{0,2};\d{0,3};([0-9]{2}/[0-9]{2}/[0-9]{2,4}){0,1};\d{0,4};[\w\W]{0,4};[\W\w]{0,4};\d{0,2};([0-9]{2}/[0-9]{2}/[0-9]{2,4}){0,1};\d{0,3};([0-9]{2}/[0-9]{2}/[0-9]{2,4}){0,1};([0-9]{2}/[0-9]{2}/[0-9]{2,4}){0,1};([0-9]{2}/[0-9]{2}/[0-9]{2,4}){0,1};([0-9]{2}/[0-9]{2}/[0-9]{2,4}){0,1};[\w\W]{0,10};[\w\W]{0,15};([0-9]{2}/[0-9]{2}/[0-9]{2,4}){0,1};([0-9]{2}/[0-9]{2}/[0-9]{2,4}){0,1};[\w\W]{0,3};[\w\W]{0,3};([0-9]{2}/[0-9]{2}/[0-9]{2,4}){0,1};([0-9]{2}/[0-9]{2}/[0-9]{2,4}){0,1};"
            ' All dates here accept a 2- to 4-digit year, and the layout adds "Meldedor".
            If ebuscar.MatchRegex(primeralinea, cabecera) Then
                ' The count test uses the same rule as every other block: the number of semicolons
                ' in the line must equal the number in the pattern.
                If cabecera.Split(";").Length = primeralinea.Split(";").Length Then
                    lista_conversores.Add("Meldedor")
                    contador += 1
                End If
            End If

            ''' MELDEDOR
            cabecera = "^\d{0,15};"
            ' Meldedor II dates take only two-digit years (dd/mm/yy).
            cabecera = cabecera + "([0-9]{2}/[0-9]{2}/[0-9]{2}){0,1};\w{0,6};\d{0,4};\w{0,3};[\w\W]{0,10};[\w\W]{0,10};[\w\W]{0,10};\d{0,2};\w{0,3};\w{0,2};\w{0,10};"
            cabecera = cabecera + "([0-9]{2}/[0-9]{2}/[0-9]{2}){0,1};"
            cabecera = cabecera + "([0-9]{2}/[0-9]{2}/[0-9]{2}){0,1};"
            cabecera = cabecera + "([0-9]{2}/[0-9]{2}/[0-9]{2}){0,1};"
            cabecera = cabecera + "([0-9]{2}/[0-9]{2}/[0-9]{2}){0,1};\d{0,1};"
            cabecera = cabecera + "([0-9]{2}/[0-9]{2}/[0-9]{2}){0,1};\d{0,4};\d{0,4};\d{0,4};\d{0,4};\d{0,2};\d{0,3};\w{0,3};"
            cabecera = cabecera + "([0-9]{2}/[0-9]{2}/[0-9]{2}){0,1};\d{0,5};\d{0,4};\d{0,4};\w{0,2};"
            cabecera = cabecera + "([0-9]{2}/[0-9]{2}/[0-9]{2}){0,1};\d{0,3};"
            cabecera = cabecera + "([0-9]{2}/[0-9]{2}/[0-9]{2}){0,1};([0-9]{2}/[0-9]{2}/[0-9]{2}){0,1};([0-9]{2}/[0-9]{2}/[0-9]{2}){0,1};"
            cabecera = cabecera + "([0-9]{2}/[0-9]{2}/[0-9]{2}){0,1};[\w\W]{0,10};[\W\w]{0,15};"
            cabecera = cabecera + "([0-9]{2}/[0-9]{2}/[0-9]{2}){0,1};"
            cabecera = cabecera + "([0-9]{2}/[0-9]{2}/[0-9]{2}){0,1};[\w\W]{0,3};[\w\W]{0,3};"
            cabecera = cabecera + "([0-9]{2}/[0-9]{2}/[0-9]{2}){0,1};"
            cabecera = cabecera + "([0-9]{2}/[0-9]{2}/[0-9]{2}){0,1};"
            cabecera = cabecera + "[\w\W]{0,15};"
            If ebuscar.MatchRegex(primeralinea, cabecera) Then
                ' The name is added only when every two-digit-year field and the semicolon count
                ' both agree.
                If cabecera.Split(";").Length = primeralinea.Split(";").Length Then
                    lista_conversores.Add("Meldedor II")
                    contador += 1
                End If
            End If

            cabecera = "^\d{0,15};"
            ' This shorter variant has twenty-one semicolons, mainly two-digit-year dates after
            ' twelve descriptive fields.
            cabecera = cabecera + "([0-9]{2}/[0-9]{2}/[0-9]{2}){0,1};\w{0,6};\d{0,4};\w{0,3};[\w\W]{0,10};[\w\W]{0,10};[\w\W]{0,10};\d{0,2};\w{0,2};[\w\.]{0,10};\w{0,10};"
            cabecera = cabecera + "([0-9]{2}/[0-9]{2}/[0-9]{2}){0,1};"
            cabecera = cabecera + "([0-9]{2}/[0-9]{2}/[0-9]{2}){0,1};"
            cabecera = cabecera + "([0-9]{2}/[0-9]{2}/[0-9]{2}){0,1};"
            cabecera = cabecera + "([0-9]{2}/[0-9]{2}/[0-9]{2}){0,1};"
            cabecera = cabecera + "([0-9]{2}/[0-9]{2}/[0-9]{2}){0,1};"
            cabecera = cabecera + "([0-9]{2}/[0-9]{2}/[0-9]{2}){0,1};"
            cabecera = cabecera + "([0-9]{2}/[0-9]{2}/[0-9]{2}){0,1};[\w\W]{0,10};"
            cabecera = cabecera + "([0-9]{2}/[0-9]{2}/[0-9]{2}){0,1};"
            If ebuscar.MatchRegex(primeralinea, cabecera) Then
                If cabecera.Split(";").Length = primeralinea.Split(";").Length Then
                    lista_conversores.Add("Meldedor 3")
                    contador += 1
                End If
            End If
            '' NUEVO
            cabecera = "^\d{0,15};"
            ' Fifteen semicolons. Eleven mostly free-text fields are followed by four optional
            ' two-digit-year dates.
            cabecera = cabecera + "([0-9]{2}/[0-9]{2}/[0-9]{2}){0,1};\w{0,6};\d{0,4};\w{0,4};[\w\W]{0,12};[\w\W]{0,10};[\w\W]{0,10};[\w\W]{0,12};[\w\W]{0,10};[\w\W]{0,8};"
            cabecera = cabecera + "([0-9]{2}/[0-9]{2}/[0-9]{2}){0,1};"
            cabecera = cabecera + "([0-9]{2}/[0-9]{2}/[0-9]{2}){0,1};"
            cabecera = cabecera + "([0-9]{2}/[0-9]{2}/[0-9]{2}){0,1};"
            cabecera = cabecera + "([0-9]{2}/[0-9]{2}/[0-9]{2}){0,1};"

            If ebuscar.MatchRegex(primeralinea, cabecera) Then
                Dim longcab, longprimera As Integer
                ' longcab and longprimera hold the same two counts that the next If computes
                ' again.
                longcab = cabecera.Split(";").Length
                longprimera = primeralinea.Split(";").Length
                If cabecera.Split(";").Length = primeralinea.Split(";").Length Then
                    lista_conversores.Add("Meldedor NUEVO")
                    contador += 1
                End If
            End If

            '' NUEVO2
            cabecera = "^\d{0,15};"
            ' Twenty semicolons. Fourteen leading fields are followed by six four-digit-year
            ' dates.
            cabecera = cabecera + "([0-9]{2}/[0-9]{2}/[0-9]{4}){0,1};\d{0,4};\w{0,6};\w{0,4};[\w\W]{0,17};[\w\W]{0,10};[\w\W]{0,10};[\w\W]{0,15};[\w\W]{0,10};[\w\W]{0,10};[\w\W]{0,16};[\w\W]{0,13};[\w\W]{0,15};"
            cabecera = cabecera + "([0-9]{2}/[0-9]{2}/[0-9]{4}){0,1};"
            cabecera = cabecera + "([0-9]{2}/[0-9]{2}/[0-9]{4}){0,1};"
            cabecera = cabecera + "([0-9]{2}/[0-9]{2}/[0-9]{4}){0,1};"
            cabecera = cabecera + "([0-9]{2}/[0-9]{2}/[0-9]{4}){0,1};"
            cabecera = cabecera + "([0-9]{2}/[0-9]{2}/[0-9]{4}){0,1};"
            cabecera = cabecera + "([0-9]{2}/[0-9]{2}/[0-9]{4}){0,1};"
            If ebuscar.MatchRegex(primeralinea, cabecera) Then
                Dim longcab, longprimera As Integer
                longcab = cabecera.Split(";").Length
                longprimera = primeralinea.Split(";").Length
                If cabecera.Split(";").Length = primeralinea.Split(";").Length Then
                    lista_conversores.Add("Meldedor NUEVO2")
                    contador += 1
                End If
            End If



            '' NUEVO4
            cabecera = "^\d{0,15};"
            ' This is like the previous layout but with no date after the identifier and one text
            ' field fewer, sixteen semicolons in all.
            cabecera += "\d{0,4};\w{0,6};\w{0,4};[\w\W]{0,17};[\w\W]{0,10};[\w\W]{0,10};[\w\W]{0,10};[\w\W]{0,10};[\w\W]{0,15};([0-9]{2}/[0-9]{2}/[0-9]{4}){0,1};"
            cabecera = cabecera + "([0-9]{2}/[0-9]{2}/[0-9]{4}){0,1};"
            cabecera = cabecera + "([0-9]{2}/[0-9]{2}/[0-9]{4}){0,1};"
            cabecera = cabecera + "([0-9]{2}/[0-9]{2}/[0-9]{4}){0,1};"
            cabecera = cabecera + "([0-9]{2}/[0-9]{2}/[0-9]{4}){0,1};"
            cabecera = cabecera + "([0-9]{2}/[0-9]{2}/[0-9]{4}){0,1};"
            If ebuscar.MatchRegex(primeralinea, cabecera) Then
                Dim longcab, longprimera As Integer
                longcab = cabecera.Split(";").Length
                longprimera = primeralinea.Split(";").Length
                If cabecera.Split(";").Length = primeralinea.Split(";").Length Then
                    lista_conversores.Add("Meldedor NUEVO4")
                    contador += 1
                End If
            End If
            ' ID OFICIAL - Dalreno

            cabecera = "^\d{0,23};[\W\w]{0,20};"
            cabecera = cabecera & "([0-9]{2}/[0-9]{2}/[0-9]{4}){0,1};"

            cabecera = cabecera & "\w{0,10};([0-9]{2}/[0-9]{2}/[0-9]{4}){0,1};"
            If ebuscar.MatchRegex(primeralinea, cabecera) Then
                If cabecera.Split(";").Length = primeralinea.Split(";").Length Then
                    lista_conversores.Add("VALVILIA")
                    contador += 1
                End If
            End If
            'NUEVO
            cabecera = "^\d{0,23};[\w|\W]{0,2};[\w|\W]{0,5};[\w|\W]{0,15};[\w|\W]{0,10};([0-9]{2}/[0-9]{2}/[0-9]{4}){0,1};"
            ' There are two VALVILIA II layouts, with 11 and 16 semicolons. Both add the same
            ' name.
            cabecera += "([0-9]{2}/[0-9]{2}/[0-9]{4}){0,1};[\w|\W]{0,10};"
            cabecera += "([0-9]{2}/[0-9]{2}/[0-9]{4}){0,1};[\w|\W]{0,2};([0-9]{2}/[0-9]{2}/[0-9]{4}){0,1};"
            If ebuscar.MatchRegex(primeralinea, cabecera) Then
                If cabecera.Split(";").Length = primeralinea.Split(";").Length Then
                    lista_conversores.Add("VALVILIA II")
                    contador += 1
                End If
            End If
            ' Sixteen semicolons. This is the eleven-semicolon layout above with five more fields.
            cabecera = "^\d{0,23};[\w|\W]{0,2};[\w|\W]{0,5};[\w|\W]{0,15};[\w|\W]{0,10};([0-9]{2}/[0-9]{2}/[0-9]{4}){0,1};"
            cabecera += "([0-9]{2}/[0-9]{2}/[0-9]{4}){0,1};[\w|\W]{0,10};"
            cabecera += "([0-9]{2}/[0-9]{2}/[0-9]{4}){0,1};[\w|\W]{0,2};([0-9]{2}/[0-9]{2}/[0-9]{4}){0,1};"
            cabecera += "\d{0,5};\w{0,2};\w{0,1};([0-9]{2}/[0-9]{2}/[0-9]{4}){0,1};"
            cabecera += "\d{0,5};"
            If ebuscar.MatchRegex(primeralinea, cabecera) Then
                If cabecera.Split(";").Length = primeralinea.Split(";").Length Then
                    lista_conversores.Add("VALVILIA II")
                    contador += 1
                End If
            End If
            'BRILATOR

            cabecera = "^\d{0,15};\w{0,12};"
            ' BRILATOR dates use two-digit years, and times allow one or two digits per part.
            cabecera += "([0-9]{2}/[0-9]{2}/[0-9]{2}){0,1};\w{0,10};[\w\W]{0,10};"
            ' Times allow one or two digits per part, so "9:5:3" fits as well as "09:05:03".
            cabecera += "([0-9]{2}/[0-9]{2}/[0-9]{2}){0,1};(\d{1,2}:\d{1,2}:\d{1,2}){0,1};\w{0,10};\w{0,3};\d{0,4};\w{0,1};"
            cabecera += "([0-9]{2}/[0-9]{2}/[0-9]{2}){0,1};(\d{1,2}:\d{1,2}:\d{1,2}){0,1};[\w\W]{0,10};\w{0,10};"
            cabecera += "([0-9]{2}/[0-9]{2}/[0-9]{2}){0,1};(\d{1,2}\:\d{1,2}:\d{1,2}){0,1};[\d\.]{0,4};"
            cabecera += "([0-9]{2}/[0-9]{2}/[0-9]{2}){0,1};\d{0,4};\w{0,1};\d{0,4};\w{0,1};"
            cabecera += "([0-9]{2}/[0-9]{2}/[0-9]{2}){0,1};\d{0,4};[\W\w]{0,10};"
            cabecera += "\d{0,1};\d{0,1};\d{0,1};\d{0,1};"
            cabecera += "([0-9]{2}/[0-9]{2}/[0-9]{2}){0,1};\d{0,1};\d{0,1};\d{0,1};\d{0,1};\d{0,1};"
            cabecera += "([0-9]{2}/[0-9]{2}/[0-9]{2}){0,1};\d{0,1};\d{0,1};"
            cabecera += "([0-9]{2}/[0-9]{2}/[0-9]{2}){0,1};\d{0,1};\d{0,1};\d{0,1};"

            ' The name is added only when the forty-odd fields, many of them single digits, match
            ' and the count agrees.
            If ebuscar.MatchRegex(primeralinea, cabecera) Then
                If cabecera.Split(";").Length = primeralinea.Split(";").Length Then
                    lista_conversores.Add("BRILATOR")
                    contador += 1
                End If
            End If

            'AGRUPACION WELRATO2

            cabecera = "^\d{0,15};\w{0,12};"
            ' This layout differs from the first grouping layout in its two-digit fields and its
            ' text fields, eleven semicolons in all.
            cabecera += "\d{0,2};\d{0,2};([0-9]{2}/[0-9]{2}/[0-9]{4}){0,1};"
            cabecera += "\d{0,2};\w{0,10};([0-9]{2}/[0-9]{2}/[0-9]{4}){0,1};"
            cabecera += "\w{0,10};([0-9]{2}/[0-9]{2}/[0-9]{4}){0,1};"
            cabecera += "\d{0,4};([0-9]{2}/[0-9]{2}/[0-9]{4}){0,1};"
            If ebuscar.MatchRegex(primeralinea, cabecera) Then
                If cabecera.Split(";").Length = primeralinea.Split(";").Length Then
                    lista_conversores.Add("Agrupación WELRATO 2")
                    contador += 1
                End If
            End If

            'LIBRO ASSAF
            cabecera = "[\w\W]{0,2};[\W|\w]{0,8};"
            cabecera += "\w{0,6};([0-9]{2}/[0-9]{2}/[0-9]{4}){0,1};"
            ' Field seven must be exactly 23 digits. Around it are short fields of any characters.
            cabecera += "[\w|\W]{0,8};[\W|\w]{0,8};\d{23};"
            cabecera += "([0-9]{2}/[0-9]{2}/[0-9]{4}){0,1};"
            cabecera += "[\w|\W]{0,10};"

            If ebuscar.MatchRegex(primeralinea, cabecera) Then
                If cabecera.Split(";").Length = primeralinea.Split(";").Length Then
                    lista_conversores.Add("Libro Assaf")
                    contador += 1
                End If
            End If

            ' SAT Garbetix
            cabecera = "^\d{0,15};\d{0,1};[\w\W]{0,5};[\w\W]{0,12};[\w\W]{0,15};[\w\W]{0,10};([0-9]{2}/[0-9]{2}/[0-9]{4}){0,1};([0-9]{2}/[0-9]{2}/[0-9]{4}){0,1};[\d\.]{0,5};[\d\.]{0,5};([0-9]{2}/[0-9]{2}/[0-9]{4}){0,1};([0-9]{2}/[0-9]{2}/[0-9]{4}){0,1};\w{0,10};([0-9]{2}/[0-9]{2}/[0-9]{4}){0,1};([0-9]{2}/[0-9]{2}/[0-9]{4}){0,1};\w{0,8};([0-9]{2}/[0-9]{2}/[0-9]{4}){0,1};[\W\w]{0,15};[\W\w]{0,15};([0-9]{2}/[0-9]{2}/[0-9]{4}){0,1};[\W\w]{0,15};[\W\w]{0,15};[\W\w]{0,10};[\W\w]{0,10};([0-9]{2}/[0-9]{2}/[0-9]{4}){0,1};\w{0,1};\w{0,10};\w{0,1};([0-9]{2}/[0-9]{2}/[0-9]{4}){0,1};[\W\w]{0,4};([0-9]{2}/[0-9]{2}/[0-9]{4}){0,1};\w{0,6};\d{0,5};\w{0,1};\d{0,5};\w{0,1};\d{0,5};\w{0,1};([0-9]{2}/[0-9]{2}/[0-9]{4}){0,1};([0-9]{2}/[0-9]{2}/[0-9]{4}){0,1};\d{0,1};([0-9]{2}/[0-9]{2}/[0-9]{4}){0,1};"

            ' A long layout in which dates, codes and free-text fields alternate. Both the pattern
            ' and the exact count must hold.
            If ebuscar.MatchRegex(primeralinea, cabecera) Then
                If cabecera.Split(";").Length = primeralinea.Split(";").Length Then
                    lista_conversores.Add("SAT Garbetix")
                    contador += 1
                End If
            End If

            'ISAGAN
            'Clasificación lecheros
            cabecera = "^\d{0,23};\d{0,5};\w{0,1};\d{0,5};\w{0,1};\d{0,5};\w{0,1};\d{0,5};\w{0,1};([0-9]{2}/[0-9]{2}/[0-9]{4}){0,1};[\d\.]{0,6};([0-9]{2}/[0-9]{2}/[0-9]{4}){0,1};\w{0,8};[\d\.]{0,3};([0-9]{2}/[0-9]{2}/[0-9]{4}){0,1};([0-9]{2}/[0-9]{2}/[0-9]{4}){0,1};[\d\.]{0,4};([0-9]{2}/[0-9]{2}/[0-9]{4}){0,1};[\w\W]{0,12};([0-9]{2}/[0-9]{2}/[0-9]{4}){0,1};([0-9]{2}/[0-9]{2}/[0-9]{4}){0,1};\d{0,5};([0-9]{2}/[0-9]{2}/[0-9]{4}){0,1};\d{0,5};\d{0,5};([0-9]{2}/[0-9]{2}/[0-9]{4}){0,1};"
            ' Twenty-six semicolons. Four number-and-letter pairs come first, followed by dated
            ' measurements.
            If ebuscar.MatchRegex(primeralinea, cabecera) Then
                If cabecera.Split(";").Length = primeralinea.Split(";").Length Then
                    lista_conversores.Add("ISAGAN")
                    contador += 1
                End If
            End If

            ' Eight semicolons. The 23-digit field is second here, after a code of up to seven
            ' word characters.
            cabecera = "\w{0,7};\d{0,23};\d{0,4};\w{0,6};([0-9]{2}/[0-9]{2}/[0-9]{4}){0,1};\d{0,12};([0-9]{2}/[0-9]{2}/[0-9]{4}){0,1};[\w\W]{0,10};"
            If ebuscar.MatchRegex(primeralinea, cabecera) Then
                If cabecera.Split(";").Length = primeralinea.Split(";").Length Then
                    lista_conversores.Add("RIIAOC (Comunidad Valenciana)")
                    contador += 1
                End If
                ' The log is checked inside the pattern test but outside the count test, so it is
                ' read even when the main line's field count differs.
                Dim fichero_correspondiente As String = carpetaDatos & "\" & RutaDelLog(LDatos.SelectedItems(0).Text)
                If System.IO.File.Exists(fichero_correspondiente) Then
                    Dim lineas_log() As String
                    ' Only element 0 is used. An empty log is read as a single empty line.
                    lineas_log = System.IO.File.ReadAllLines(fichero_correspondiente)
                    If lineas_log.Length = 0 Then lineas_log = New String() {""}
                    ' The first log layout has eighteen semicolons and the one below has twenty. A
                    ' given log line passes at most one of them, so the shared names are added
                    ' once per block.
                    cabecera = "\d{0,23};[\W\w]{0,3};\w{0,14};\w{0,7};\d{0,4};([0-9]{2}/[0-9]{2}/[0-9]{4}){0,1};\w{0,2};\w{0,7};\w{0,14};\d{0,4};([0-9]{2}/[0-9]{2}/[0-9]{4}){0,1};\w{0,7};([0-9]{2}/[0-9]{2}/[0-9]{4}){0,1};\d{0,4};\w{0,4};([0-9]{2}/[0-9]{2}/[0-9]{4}){0,1};\w{0,14};[\w\W]{0,10};"
                    If ebuscar.MatchRegex(lineas_log(0), cabecera) Then
                        If cabecera.Split(";").Length = lineas_log(0).Split(";").Length Then
                            lista_conversores.Add("Libro explotación (C. Valenciana) ")
                            contador += 1
                            lista_conversores.Add("Saneamiento (C. Valenciana) ")
                            contador += 1
                            lista_conversores.Add("Lectura (C. Valenciana) ")
                            contador += 1
                        End If
                    End If
                    ' This log layout has twenty semicolons. It ends in fields that allow <, -, ?,
                    ' + and spaces, and passing it also adds the scans name.
                    cabecera = "\w{0,15};\w{0,1};\d{0,12};\w{0,7};\d{0,4};([0-9]{2}/[0-9]{2}/[0-9]{4}){0,1};\w{0,2};\w{0,6};\d{0,12};([0-9]{2}/[0-9]{2}/[0-9]{4}){0,1};[\w\s\.]{0,15};\w{0,7};([0-9]{2}/[0-9]{2}/[0-9]{4}){0,1};\d{0,4};\w{0,4};([0-9]{2}/[0-9]{2}/[0-9]{4}){0,1};\d{0,12};[\<\-\w\s]{0,10};\d{0,12};[\?\w\+]{0,4};"
                    If ebuscar.MatchRegex(lineas_log(0), cabecera) Then
                        If cabecera.Split(";").Length = lineas_log(0).Split(";").Length Then
                            lista_conversores.Add("Libro explotación (C. Valenciana) ")
                            contador += 1
                            lista_conversores.Add("Saneamiento (C. Valenciana) ")
                            contador += 1
                            lista_conversores.Add("Lectura(C. Valenciana)")
                            contador += 1
                            lista_conversores.Add("Ecografías")
                            contador += 1
                        End If
                    End If

                End If

            End If
            ' This adds a trailing field of up to twelve digits, nine semicolons against eight.
            ' The log handling that follows is the same as above.
            cabecera = "\w{0,7};\d{0,23};\d{0,4};\w{0,6};([0-9]{2}/[0-9]{2}/[0-9]{4}){0,1};\d{0,12};([0-9]{2}/[0-9]{2}/[0-9]{4}){0,1};[\w\W]{0,10};\d{0,12};"
            If ebuscar.MatchRegex(primeralinea, cabecera) Then
                If cabecera.Split(";").Length = primeralinea.Split(";").Length Then
                    lista_conversores.Add("RIIAOC (C. Valenciana)")
                    contador += 1
                End If
                Dim fichero_correspondiente As String = carpetaDatos & "\" & RutaDelLog(LDatos.SelectedItems(0).Text)
                If System.IO.File.Exists(fichero_correspondiente) Then
                    Dim lineas_log() As String
                    lineas_log = System.IO.File.ReadAllLines(fichero_correspondiente)
                    If lineas_log.Length = 0 Then lineas_log = New String() {""}
                    cabecera = "\d{0,23};[\W\w]{0,3};\w{0,14};\w{0,7};\d{0,4};([0-9]{2}/[0-9]{2}/[0-9]{4}){0,1};\w{0,2};\w{0,7};\w{0,14};\d{0,4};([0-9]{2}/[0-9]{2}/[0-9]{4}){0,1};\w{0,7};([0-9]{2}/[0-9]{2}/[0-9]{4}){0,1};\d{0,4};\w{0,4};([0-9]{2}/[0-9]{2}/[0-9]{4}){0,1};\w{0,14};[\w\W]{0,10};"
                    If ebuscar.MatchRegex(lineas_log(0), cabecera) Then
                        If cabecera.Split(";").Length = lineas_log(0).Split(";").Length Then
                            lista_conversores.Add("Libro explotación (C. Valenciana) ")
                            contador += 1
                            lista_conversores.Add("Saneamiento (C. Valenciana) ")
                            contador += 1
                            lista_conversores.Add("Lectura (C. Valenciana) ")
                            contador += 1
                        End If
                    End If
                    cabecera = "\w{0,15};\w{0,1};\d{0,12};\w{0,7};\d{0,4};([0-9]{2}/[0-9]{2}/[0-9]{4}){0,1};\w{0,2};\w{0,6};\d{0,12};([0-9]{2}/[0-9]{2}/[0-9]{4}){0,1};[\w\s\.]{0,15};\w{0,7};([0-9]{2}/[0-9]{2}/[0-9]{4}){0,1};\d{0,4};\w{0,4};([0-9]{2}/[0-9]{2}/[0-9]{4}){0,1};\d{0,12};[\<\-\w\s]{0,10};\d{0,12};[\?\w\+]{0,4};"
                    If ebuscar.MatchRegex(lineas_log(0), cabecera) Then
                        If cabecera.Split(";").Length = lineas_log(0).Split(";").Length Then
                            lista_conversores.Add("Libro explotación (C. Valenciana) ")
                            contador += 1
                            lista_conversores.Add("Saneamiento (C. Valenciana) ")
                            contador += 1
                            lista_conversores.Add("Lectura(C. Valenciana)")
                            contador += 1
                            lista_conversores.Add("Ecografías")
                            contador += 1
                        End If
                    End If

                End If

            End If
            ' The first log layout is now tested on the selected file itself. These names have no
            ' trailing spaces, unlike the ones added from a log.
            cabecera = "\d{0,23};[\W\w]{0,3};\w{0,14};\w{0,7};\d{0,4};([0-9]{2}/[0-9]{2}/[0-9]{4}){0,1};\w{0,2};\w{0,7};\w{0,14};\d{0,4};([0-9]{2}/[0-9]{2}/[0-9]{4}){0,1};\w{0,7};([0-9]{2}/[0-9]{2}/[0-9]{4}){0,1};\d{0,4};\w{0,4};([0-9]{2}/[0-9]{2}/[0-9]{4}){0,1};\w{0,14};[\w\W]{0,10};"
            If ebuscar.MatchRegex(primeralinea, cabecera) Then
                If cabecera.Split(";").Length = primeralinea.Split(";").Length Then
                    lista_conversores.Add("Libro explotación (C. Valenciana)")
                    contador += 1
                    lista_conversores.Add("Saneamiento (C. Valenciana)")
                    contador += 1
                    lista_conversores.Add("Lectura (C. Valenciana)")
                    contador += 1
                End If
            End If
            ' The second log layout is tested on the selected file itself. It adds five names,
            ' including a census name that the log route does not add.
            cabecera = "\w{0,15};\w{0,1};\d{0,12};\w{0,7};\d{0,4};([0-9]{2}/[0-9]{2}/[0-9]{4}){0,1};\w{0,2};\w{0,6};\d{0,12};([0-9]{2}/[0-9]{2}/[0-9]{4}){0,1};[\w\s\.]{0,15};\w{0,7};([0-9]{2}/[0-9]{2}/[0-9]{4}){0,1};\d{0,4};\w{0,4};([0-9]{2}/[0-9]{2}/[0-9]{4}){0,1};\d{0,12};[\<\-\w\s]{0,10};\d{0,12};[\?\w\+]{0,4};"
            If ebuscar.MatchRegex(primeralinea, cabecera) Then
                If cabecera.Split(";").Length = primeralinea.Split(";").Length Then
                    lista_conversores.Add("Libro explotación (C. Valenciana)")
                    contador += 1
                    lista_conversores.Add("Saneamiento (C. Valenciana)")
                    contador += 1
                    lista_conversores.Add("Lectura(C. Valenciana) ")
                    contador += 1
                    lista_conversores.Add("Censo(C. Valenciana) ")
                    contador += 1
                    lista_conversores.Add("Ecografías ")
                    contador += 1
                End If
            End If
            ' ISLAS CANARIAS - SIGGAN OFICIAL 
            cabecera = "^\d{23};\d{12};\w{0,2};\w{0,1};[\W\w]{0,10};[\W\w]{0,10};\w{0,1};([0-9]{2}/[0-9]{2}/[0-9]{4}){0,1};([0-9]{2}/[0-9]{2}/[0-9]{4}){0,1};"
            ' This layout requires exactly 23 digits and then exactly twelve digits, with nine
            ' semicolons in all.
            If ebuscar.MatchRegex(primeralinea, cabecera) Then
                If cabecera.Split(";").Length = primeralinea.Split(";").Length Then
                    lista_conversores.Add("Islas Canarias (Identificación oficial)")
                    contador += 1
                End If
            End If
            'Ovino Gardenix
            cabecera = "[\w|\W];\d{0,1};[\w\W]{0,5};([0-9]{2}/[0-9]{2}/[0-9]{4}){0,1};\d{0,5};\w{0,1};\d{0,1};([0-9]{2}/[0-9]{2}/[0-9]{4}){0,1};[\+|\-]{0,1};([0-9]{2}/[0-9]{2}/[0-9]{4}){0,1};\d{0,1};\d{0,1};"
            If ebuscar.MatchRegex(primeralinea, cabecera) Then
                If cabecera.Split(";").Length = primeralinea.Split(";").Length Then
                    lista_conversores.Add("Ovino Gardenix")
                    contador += 1
                    lista_conversores.Add("Ovino Gardenix - Faltas")
                    contador += 1
                    lista_conversores.Add("Ovino Gardenix - Partos")
                    contador += 1
                End If
            End If
            ''' JALDEVIO
            cabecera = "\d{0,23};\d{0,1};\w{0,2};\w{0,2};[\w\,\.\s]{0,3};\d{0,3};[\w\W]{0,20};[\w\W]{0,20};([0-9]{2}/[0-9]{2}/[0-9]{4}){0,1};\d{0,2};([0-9]{2}/[0-9]{2}/[0-9]{4}){0,1};[\w|\W]{0,15};"
            ' "JALDEVIO " has a trailing space. The two later layouts add "JALDEVIO" without it.
            If ebuscar.MatchRegex(primeralinea, cabecera) Then
                If cabecera.Split(";").Length = primeralinea.Split(";").Length Then
                    lista_conversores.Add("JALDEVIO ")
                    contador += 1
                End If
            End If

            ' Eight semicolons, with three free fields of up to twenty characters.
            cabecera = "\d{0,23};[\w\W]{0,20};[\w\W]{0,20};[\w\W]{0,20};([0-9]{2}/[0-9]{2}/[0-9]{4}){0,1};\d{0,2};([0-9]{2}/[0-9]{2}/[0-9]{4}){0,1};[\w|\W]{0,15};"
            If ebuscar.MatchRegex(primeralinea, cabecera) Then
                If cabecera.Split(";").Length = primeralinea.Split(";").Length Then
                    lista_conversores.Add("JALDEVIO")
                    contador += 1
                End If
            End If

            ' Eleven semicolons. A third layout that adds the same name without a trailing space.
            cabecera = "\d{0,23};[\d]{0,1};[\w\W]{0,12};[\w\W]{0,20};([0-9]{2}/[0-9]{2}/[0-9]{4}){0,1};\d{0,2};([0-9]{2}/[0-9]{2}/[0-9]{4}){0,1};[\w\W]{0,12};[\w\W]{0,15};([0-9]{2}/[0-9]{2}/[0-9]{4}){0,1};[\w|\W]{0,15};"
            If ebuscar.MatchRegex(primeralinea, cabecera) Then
                If cabecera.Split(";").Length = primeralinea.Split(";").Length Then
                    lista_conversores.Add("JALDEVIO")
                    contador += 1
                End If
            End If

            ' Fourteen semicolons, ending in three single word characters and one digit.
            cabecera = "\d{0,15};[\w\W]{0,20};[\w\W]{0,20};[\w\W]{0,12};([0-9]{2}/[0-9]{2}/[0-9]{4}){0,1};\w{0,1};\w{0,12};([0-9]{2}/[0-9]{2}/[0-9]{4}){0,1};[\w\W]{0,15};([0-9]{2}/[0-9]{2}/[0-9]{4}){0,1};\w{0,1};\w{0,1};\w{0,1};\d{0,1};"

            If ebuscar.MatchRegex(primeralinea, cabecera) Then
                If cabecera.Split(";").Length = primeralinea.Split(";").Length Then
                    lista_conversores.Add("DORRATOR CARNE")
                    contador += 1
                End If
            End If
            'Gestión Ovino carne
            cabecera = "\d{0,15};[\w\W]{0,20};[\w\W]{0,15};([0-9]{2}/[0-9]{2}/[0-9]{4}){0,1};[\w\W]{0,6};[\w\W]{0,2};([0-9]{2}/[0-9]{2}/[0-9]{4}){0,1};"
            cabecera = cabecera + "([0-9]{2}/[0-9]{2}/[0-9]{4}){0,1};"
            cabecera = cabecera + "\w{0,1};[\w\W]{0,20};([0-9]{2}/[0-9]{2}/[0-9]{4}){0,1};[\W\w]{0,15};"
            cabecera = cabecera + "([0-9]{2}/[0-9]{2}/[0-9]{4}){0,1};[\w\W]{0,12};[\w\W]{0,10};"
            cabecera = cabecera + "[\w\W]{0,12};\w{0,14};"
            cabecera = cabecera + "\d{0,1};\d{0,1};\d{0,5};"

            If ebuscar.MatchRegex(primeralinea, cabecera) Then
                If cabecera.Split(";").Length = primeralinea.Split(";").Length Then
                    lista_conversores.Add("Gestión Ovino Carne")
                    contador += 1
                End If
            End If
            'CydaRen
            cabecera = "\d{0,15};[\w\W]{0,20};([0-9]{2}/[0-9]{2}/[0-9]{4}){0,1};([0-9]{2}/[0-9]{2}/[0-9]{4}){0,1};\d{0,3};"
            If ebuscar.MatchRegex(primeralinea, cabecera) Then
                If cabecera.Split(";").Length = primeralinea.Split(";").Length Then
                    lista_conversores.Add("CydaRen (Lotes)")
                    contador += 1

                    ' If a companion log exists, two calving names are offered as well. Unlike
                    ' some blocks, this check sits inside the count test.
                    Dim fichero_correspondiente As String = carpetaDatos & "\" & RutaDelLog(LDatos.SelectedItems(0).Text)
                    If System.IO.File.Exists(fichero_correspondiente) Then
                        lista_conversores.Add("CydaRen (Partos)")
                        contador += 1
                        lista_conversores.Add("CydaRen (PartosDelpro)")
                        contador += 1
                    End If
                End If
            End If

            'GESTION (Cabeceras)
            cabecera = "^\d{0,15};[\w|\W]{0,7};[\w|\W]{0,7};[\w|\W]{0,7};([0-9]{2}/[0-9]{2}/[0-9]{4}){0,1};\d{0,4};\d{0,1};([0-9]{2}/[0-9]{2}/[0-9]{4}){0,1};[\d|\W]{0,5};\d{0,1};"
            cabecera += "([0-9]{2}/[0-9]{2}/[0-9]{4}){0,1};(\d{1,2}:\d{1,2}:\d{1,2}){0,1};[\w|\W]{0,1};\d{0,1};\d{0,1};"
            cabecera += "([0-9]{2}/[0-9]{2}/[0-9]{4}){0,1};\d{0,1};\d{0,1};"
            cabecera += "([0-9]{2}/[0-9]{2}/[0-9]{4}){0,1};(\d{1,2}:\d{1,2}:\d{1,2}){0,1};\d{0,4};\d{0,1};\d{0,1};\d{0,1};\d{0,4};\d{0,1};"
            If ebuscar.MatchRegex(primeralinea, cabecera) Then
                If cabecera.Split(";").Length = primeralinea.Split(";").Length Then
                    lista_conversores.Add("Gestión (Cabeceras)")
                    contador += 1
                End If
            End If
            ' Cárnicas Welvalin
            cabecera = "^\d{0,15};([0-9]{2}/[0-9]{2}/[0-9]{4}){0,1};[\w|\W]{0,20};[\w|\W]{0,15};"
            If ebuscar.MatchRegex(primeralinea, cabecera) Then
                If cabecera.Split(";").Length = primeralinea.Split(";").Length Then
                    lista_conversores.Add("Cárnicas Welvalin")
                    contador += 1
                End If
            End If
            ' Galberex
            cabecera = "^\d{0,15};[\w\W]{0,12};[\w\W]{0,14};([0-9]{2}/[0-9]{2}/[0-9]{2}){0,1};[\w\W]{0,6};([0-9]{2}/[0-9]{2}/[0-9]{2}){0,1};\w{0,10};([0-9]{2}/[0-9]{2}/[0-9]{2}){0,1};\w{0,10};([0-9]{2}/[0-9]{2}/[0-9]{2}){0,1};"
            If ebuscar.MatchRegex(primeralinea, cabecera) Then
                If cabecera.Split(";").Length = primeralinea.Split(";").Length Then
                    lista_conversores.Add("Galberex")
                    contador += 1
                End If
            End If

            ' Eighteen semicolons. It has different field sizes from the previous layout and adds
            ' a separate name.
            cabecera = "^\d{0,15};[\w\W]{0,12};[\w\W]{0,14};([0-9]{2}/[0-9]{2}/[0-9]{2}){0,1};[\w\W]{0,6};[\w\W]{0,8};([0-9]{2}/[0-9]{2}/[0-9]{2}){0,1};[\w\W]{0,5};\d{0,1};\d{0,1};([0-9]{2}/[0-9]{2}/[0-9]{2}){0,1};[\w\W]{0,10};[\w\W]{0,10};([0-9]{2}/[0-9]{2}/[0-9]{2}){0,1};[\w\W]{0,6};([0-9]{2}/[0-9]{2}/[0-9]{2}){0,1};[\w\W]{0,9};([0-9]{2}/[0-9]{2}/[0-9]{2}){0,1};"
            If ebuscar.MatchRegex(primeralinea, cabecera) Then
                If cabecera.Split(";").Length = primeralinea.Split(";").Length Then
                    lista_conversores.Add("Galberex2")
                    contador += 1
                End If
            End If

            ' Ten semicolons. The layout below has the same fields except the last free field,
            ' nine semicolons, and its name has a trailing space.
            cabecera = "\d{0,23};\d{0,1};\w{0,1};\d{0,4};\w{0,6};\w{0,1};[\w\W]{0,6};\w{0,1};[\w\W]{0,6};([0-9]{2}/[0-9]{2}/[0-9]{4}){0,1};"
            If ebuscar.MatchRegex(primeralinea, cabecera) Then
                If cabecera.Split(";").Length = primeralinea.Split(";").Length Then
                    lista_conversores.Add("Sanejament")
                    contador += 1
                End If
            End If

            cabecera = "\d{0,23};\d{0,1};\w{0,1};\d{0,4};\w{0,6};\w{0,1};[\w\W]{0,6};\w{0,1};([0-9]{2}/[0-9]{2}/[0-9]{4}){0,1};"
            If ebuscar.MatchRegex(primeralinea, cabecera) Then
                If cabecera.Split(";").Length = primeralinea.Split(";").Length Then
                    lista_conversores.Add("Sanejament ")
                    contador += 1
                End If
            End If
            'VALTATIX
            cabecera = "[\D\d]{0,15};([0-9]{2}/[0-9]{2}/[0-9]{4}){0,1};\w{0,1};[\D\d]{0,2};"

            If ebuscar.MatchRegex(primeralinea, cabecera) Then
                If cabecera.Split(";").Length = primeralinea.Split(";").Length Then
                    lista_conversores.Add("Valtatix")
                    contador += 1
                End If
            End If
            'ARIES
            cabecera = "\d{0,23};[\w\W]{0,8};\d{0,3};02;[\w\W]{0,10};\w{0,3};\d{0,4};([0-9]{2}/[0-9]{2}/[0-9]{4}){0,1};\w{0,1};"
            If ebuscar.MatchRegex(primeralinea, cabecera) Then
                If cabecera.Split(";").Length = primeralinea.Split(";").Length Then
                    lista_conversores.Add("ARIES")
                    contador += 1
                End If
            End If

            'SELBERIX
            cabecera = "^\w{0,15};"
            cabecera += "[\w\W]{0,10};[\w\W]{0,7};\w{0,5};([0-9]{2}/[0-9]{2}/[0-9]{4}){0,1};"
            cabecera += "\d{0,1};\d{0,1};"
            cabecera += "([0-9]{2}/[0-9]{2}/[0-9]{4}){0,1};\w{0,6};([0-9]{2}/[0-9]{2}/[0-9]{4}){0,1};"
            cabecera += "\w{0,7};([0-9]{2}/[0-9]{2}/[0-9]{4}){0,1};"
            cabecera += "\d{0,2};\w{0,10};\w{0,10};\w{0,23};([0-9]{2}/[0-9]{2}/[0-9]{4}){0,1};([0-9]{2}/[0-9]{2}/[0-9]{4}){0,1};"
            cabecera += "\w{0,6};([0-9]{2}/[0-9]{2}/[0-9]{4}){0,1};"
            cabecera += "\w{0,12};([0-9]{2}/[0-9]{2}/[0-9]{4}){0,1};"

            If ebuscar.MatchRegex(primeralinea, cabecera) Then
                If cabecera.Split(";").Length = primeralinea.Split(";").Length Then
                    lista_conversores.Add("SELBERIX Ganaderos - Partos")
                    contador += 1
                End If
            End If
            '' CAMPO-OVINO
            cabecera = "^\w{0,15};\d{0,1};[\w\W]{0,12};\w{0,1};"
            cabecera += "\w{0,6};([0-9]{2}/[0-9]{2}/[0-9]{2}){0,1};\d{0,1};"
            cabecera += "\d{0,5};([0-9]{2}/[0-9]{2}/[0-9]{2}){0,1};\d{0,1};"
            cabecera += "\w{0,10};[\w\W]{0,15};([0-9]{2}/[0-9]{2}/[0-9]{2}){0,1};\d{0,1};"
            cabecera += "\w{0,1};([0-9]{2}/[0-9]{2}/[0-9]{2}){0,1};\d{0,1};"
            cabecera += "[\w\.]{0,7};([0-9]{2}/[0-9]{2}/[0-9]{2}){0,1};([0-9]{2}:[0-9]{2}:[0-9]{2}){0,1};\d{0,1};"
            cabecera += "\d{0,4};"
            cabecera += "\w{0,5};([0-9]{2}/[0-9]{2}/[0-9]{2}){0,1};\d{0,1};"
            cabecera += "[\w\W]{0,8};([0-9]{2}/[0-9]{2}/[0-9]{2}){0,1};\d{0,1};"
            cabecera += "[\w\W]{0,10};[\w\W]{0,12};([0-9]{2}/[0-9]{2}/[0-9]{2}){0,1};\d{0,1};"
            cabecera += "[\w\W]{0,10};([0-9]{2}/[0-9]{2}/[0-9]{2}){0,1};"
            cabecera += "\d{0,3};([0-9]{2}/[0-9]{2}/[0-9]{2}){0,1};"
            cabecera += "([0-9]{2}/[0-9]{2}/[0-9]{2}){0,1};"
            cabecera += "([0-9]{2}/[0-9]{2}/[0-9]{2}){0,1};"
            cabecera += "([0-9]{2}/[0-9]{2}/[0-9]{2}){0,1};"
            cabecera += "[\w\W]{0,15};"

            cabecera += "([0-9]{2}/[0-9]{2}/[0-9]{2}){0,1};"
            cabecera += "([0-9]{2}/[0-9]{2}/[0-9]{2}){0,1};"
            cabecera += "([0-9]{2}/[0-9]{2}/[0-9]{2}){0,1};"
            If ebuscar.MatchRegex(primeralinea, cabecera) Then
                If cabecera.Split(";").Length = primeralinea.Split(";").Length Then
                    lista_conversores.Add("Campo Ovino")
                    contador += 1
                End If
            End If

            '''Libro Ovino
            cabecera = "\d{23};"
            cabecera += "([0-9]{2}/[0-9]{2}/[0-9]{2,4}){0,1};\w{0,6};([0-9]{2}/[0-9]{2}/[0-9]{2,4}){0,1};\d{0,4};"
            cabecera += "\w{0,7};([0-9]{2}/[0-9]{2}/[0-9]{2,4}){0,1};\d{0,4};"
            cabecera += "\d{0,1};\d{0,3};\w{0,1};\d{0,3};\w{0,1};\d{0,3};\w{0,1};([0-9]{2}/[0-9]{2}/[0-9]{2,4}){0,1};\d{0,4};"
            cabecera += "\d{0,1};\w{0,7};([0-9]{2}/[0-9]{2}/[0-9]{2,4}){0,1};\d{0,4};"
            cabecera += "\w{0,20};\w{0,20};([0-9]{2}/[0-9]{2}/[0-9]{2,4}){0,1};\d{0,4};"
            cabecera += "\w{0,6};([0-9]{2}/[0-9]{2}/[0-9]{2,4}){0,1};\d{0,4};"


            ' Seven semicolons. Dates allow two- to four-digit years.
            cabecera = "^\d{0,23};\d{0,10};\w{0,7};([0-9]{2}/[0-9]{2}/[0-9]{2,4}){0,1};([0-9]{2}/[0-9]{2}/[0-9]{2,4}){0,1};\w{0,6};[\.\s\w]{0,10};"
            If ebuscar.MatchRegex(primeralinea, cabecera) Then
                If cabecera.Split(";").Length = primeralinea.Split(";").Length Then
                    lista_conversores.Add("La Rioja (Altas)")

                    Dim fichero_correspondiente As String = carpetaDatos & "\" & RutaDelLog(LDatos.SelectedItems(0).Text)

                    ' The single-line If guards only the census name. The
                    ' census-plus-registrations name on the next line is added whenever this
                    ' layout passes.
                    If System.IO.File.Exists(fichero_correspondiente) Then lista_conversores.Add("La Rioja (Censo)")
                    lista_conversores.Add("La Rioja (Censo + Altas)")
                End If
            End If

            ' Three semicolons. Its census name ends in a space, so it stays distinct from the one
            ' added above.
            cabecera = "^\d{0,23};\d{0,10};([0-9]{2}/[0-9]{2}/[0-9]{2,4}){0,1};"
            If ebuscar.MatchRegex(primeralinea, cabecera) Then
                If cabecera.Split(";").Length = primeralinea.Split(";").Length Then

                    lista_conversores.Add("La Rioja (Censo) ")

                End If
            End If

            ''''TUBERCULOSIS - CEV
            cabecera = "^\w{0,23};"
            ' The layout is assembled field by field, sixteen semicolons in all, with two dates
            ' and several short numbers.
            cabecera += "\w{0,14};"
            cabecera += "\d{0,2};"
            cabecera += "([0-9]{2}/[0-9]{2}/[0-9]{2,4}){0,1};"

            cabecera += "([0-9]{2}/[0-9]{2}/[0-9]{2,4}){0,1};"
            cabecera += "\w{0,1};"


            cabecera += "\d{0,3};"
            cabecera += "\d{0,3};"
            cabecera += "\d{0,3};"
            cabecera += "\d{0,3};"
            cabecera += "\w{0,1};"
            cabecera += "\d{0,2};"
            cabecera += "\w{0,14};"
            cabecera += "\d{0,5};"
            cabecera += "\w{0,14};"
            cabecera += "\d{0,2};"


            If ebuscar.MatchRegex(primeralinea, cabecera) Then
                If cabecera.Split(";").Length = primeralinea.Split(";").Length Then
                    lista_conversores.Add("Tuberculosis (C. Valenciana)")
                End If
            End If

            '' NODRIZAS
            cabecera = "\w{0,15};"

            ' The loop runs six times and adds six semicolons each time. With the first field that
            ' makes 37, so a matching line needs exactly 37 semicolons.
            For i As Integer = 0 To 5
                cabecera += "\w{0,10};([0-9]{2}/[0-9]{2}/[0-9]{2,4}){0,1};(\d{1,2}:\d{1,2}:\d{1,2}){0,1};"
                cabecera += "\w{0,10};([0-9]{2}/[0-9]{2}/[0-9]{2,4}){0,1};(\d{1,2}:\d{1,2}:\d{1,2}){0,1};"
            Next
            If ebuscar.MatchRegex(primeralinea, cabecera) Then
                If cabecera.Split(";").Length = primeralinea.Split(";").Length Then
                    lista_conversores.Add("Nodrizas")

                End If
            End If

            ''' QUESOS EL PAJARETE
            cabecera = "\w{0,15};"
            ' This single field allows up to three word characters followed by up to six digits.
            cabecera += "\w{0,3}\d{0,6};"
            cabecera += "\w{0,1};"
            cabecera += "([0-9]{2}/[0-9]{2}/[0-9]{2,4}){0,1};"
            cabecera += "\w{0,6};"
            cabecera += "([0-9]{2}/[0-9]{2}/[0-9]{2,4}){0,1};"
            cabecera += "\w{0,8};"
            cabecera += "([0-9]{2}/[0-9]{2}/[0-9]{2,4}){0,1};"
            cabecera += "\d{0,1};"
            cabecera += "\d{0,4};"
            cabecera += "\w{0,1};"
            cabecera += "\d{0,4};"
            cabecera += "\w{0,1};"
            cabecera += "([0-9]{2}/[0-9]{2}/[0-9]{2,4}){0,1};"
            cabecera += "\d{0,1};"
            cabecera += "\w{0,10};"
            cabecera += "([0-9]{2}/[0-9]{2}/[0-9]{2,4}){0,1};"
            cabecera += "\w{0,10};"
            cabecera += "\w{0,10};"
            cabecera += "([0-9]{2}/[0-9]{2}/[0-9]{2,4}){0,1};"
            cabecera += "\w{0,10};"
            cabecera += "([0-9]{2}/[0-9]{2}/[0-9]{2,4}){0,1};"
            cabecera += "([0-9]{2}/[0-9]{2}/[0-9]{2,4}){0,1};"

            ' Twenty-two semicolons. All the dates accept two- to four-digit years.
            If ebuscar.MatchRegex(primeralinea, cabecera) Then
                If cabecera.Split(";").Length = primeralinea.Split(";").Length Then
                    lista_conversores.Add("Quesos Pajarete")
                End If
            End If


            ''''''ARAGON INSPECCION'''''
            cabecera = "[0-9]{23};([0-9]{12}){0,1};([0]{1}){0,1};(\w{0,12}){0,1};([0-9]{2}/[0-9]{2}/[0-9]{2,4}){0,1};"
            ' Five semicolons. Field two is twelve digits or empty, and field three is a single
            ' "0" or empty.
            If ebuscar.MatchRegex(primeralinea, cabecera) Then
                If cabecera.Split(";").Length = primeralinea.Split(";").Length Then
                    lista_conversores.Add("Aragon Inspeccion")

                End If
            End If

            'GUIAS VALENCIA

            cabecera = "\w{0,15};(\d{1,2}:\d{1,2}:\d{1,2}){0,1};([0-9]{2}/[0-9]{2}/[0-9]{4}){0,1};\w{0,12};"
            ' Four semicolons: an identifier, an optional time, an optional date and a code.
            If ebuscar.MatchRegex(primeralinea, cabecera) Then
                If cabecera.Split(";").Length = primeralinea.Split(";").Length Then
                    lista_conversores.Add("Guias Valencia")

                End If
            End If


        Else

            ' ITALIA (PRIONICS)
            cabecera = "[0-9]{23};[\d,\D]{0,9};\w{0,1};\w{0,6};\w{0,3};\d{0,2};\w{0,10};([0-9]{2}/[0-9]{2}/[0-9]{4}){0,1};\d{0,4};[\d\D]{0,7};([0-9]{2}:[0-9]{2}:[0-9]{2}){0,1};[\d\D]{0,9};\d{0,5};"
            ' This is the only layout tried when the language is not Spanish. Thirteen semicolons,
            ' including an hh:mm:ss time.
            If ebuscar.MatchRegex(primeralinea, cabecera) Then
                If cabecera.Split(";").Length = primeralinea.Split(";").Length Then
                    lista_conversores.Add("Italia (Prionics)")
                End If
            End If

        End If




        ' This runs for every language. The second field is exactly one character, and the line
        ' needs two semicolons; for example, 23 digits;A; splits into three pieces.
        cabecera = "[0-9]{23};[\d,\D]{1};"
        If ebuscar.MatchRegex(primeralinea, cabecera) Then
            If cabecera.Split(";").Length = primeralinea.Split(";").Length Then
                lista_conversores.Add("Elbroc")

            End If
        End If
    End Sub

End Class

Imports LybraVb
Imports System.IO

Module varios

    ' -------------------------------------------------------------
    Public _DNIAntiguo As String    ' Para recordar el DNI entre pantallas

    ' 20141117 ----------------------------
    Public _Explotacion As String   ' Para recordar el NOMBRE de la explotacion seleccionada del listado de Generico2
    Public _FechaNac As String      ' Para recordar la fecha de nacimiento para comprobaciones
    Public _FechaIde As String      ' Para recordar la FECHA DE IDENTIFICACION en el cual la identificación anterior está vigente
    Public _RazaAntigua As String
    Public _TipoID As String        ' Para recordar el TIPO de identificacion anterior que se está reciclando
    Public _Sexo As String          ' Para recordar el sexo actual del animal en caso de que tenga tiempos retro-validos
    Public _Especie As String       ' Para recordar la especie(4 caraceteres ) actual del animal para comprobaciones con el radio
    Public _Muestras As String      ' Para almacenar el json de los tubos de la ultima extracción activa
    Public _nslector As String      ' Para recordar el Id del lector utilizado para compropbar los radios
    Public _Edad As String          ' Almacena la edad para asignarsela a machos(no eliminados) con informaciones que aparezca en modo 72 y 83.
    Public _Bolo As String          ' Almacena el numero de bolo del ultimo bolo vivo asignado.
    ' ------------------------------------------------------------------------------

    Public ListadoErrores As New ArrayList
    ''' <summary>
    ''' Filled only by ListarPaises.
    ''' </summary>
    Public ListaPaises As New List(Of objISO)
    Public ficheroEntero As Boolean
    Public numCampEnFich As Integer
    Public numCamposEnvio As Integer
    Public RutaXls As String

    Public UsuarioErrorAries As String
    Public NumTubo As String
    Public CodTubo As String
    Public lineaErrorTubo As Integer
    Public lineaError As Integer

    Public idioma As String = Globalization.CultureInfo.CurrentCulture.Name

    ''' <summary>
    ''' Module-level, so every call to espera shares these two values.
    ''' </summary>
    Dim TiempoEnCorrer, TiempoActual As Date

    Public Sub espera(ByVal tiempo As Double)
        TiempoActual = Now
        TiempoEnCorrer = TiempoActual.AddSeconds(tiempo)

        ' Do...Loop Until always runs at least once, so pending window messages are processed even
        ' when tiempo is zero or negative.
        Do
            ' The deadline is compared against the system clock. Changing the clock during the
            ' wait shortens or lengthens it.
            TiempoActual = Now
            ' DoEvents lets queued UI events, such as clicks and timers, run inside this loop.
            ' Their handlers execute before espera returns.
            Application.DoEvents()
        Loop Until TiempoActual > TiempoEnCorrer

    End Sub

    ' Devuelve un valor boolean indicando si el archivo fichero tiene cabeceras.
    Public Function TieneCabeceras(ByVal fichero As String) As Boolean

        Dim rw As New StreamReader(fichero)
        ' ReadLine returns Nothing for an empty file, which is reported as having no headers.
        Dim linea As String = rw.ReadLine
        ' The reader is closed before the check, so the file is not held open after this function
        ' returns.
        rw.Close()

        ' And does not short-circuit, so linea(1) is read even when the first character is not a
        ' letter. A first line shorter than two characters is reported as having no headers. A
        ' data row whose first two characters are letters is also reported as having headers.
        If linea Is Nothing OrElse linea.Length < 2 Then
            Return False
        End If
        If (Char.IsLetter(linea(0)) And Char.IsLetter(linea(1))) Then
            Return True
        End If

        Return False

    End Function

    ' Crea un archivo ajustados que contiene solo los ID que no estaban en el fichero origen.
    Public Function QuitaDuplicados(ByVal origen As String) As String
        Dim reader As StreamReader    'Lector para leer el fichero de origen
        Dim writer As StreamWriter   'Escritor para crear el fichero ajustado
        Dim lineasOrigen As ArrayList = New ArrayList
        Dim linea As String
        Dim id As String
        Dim PaisCodigo As String
        Dim PaisNombre As String


        ' The whole source file is loaded into memory before the output is opened, so the reader
        ' is closed before any writing starts.
        reader = New StreamReader(origen)

        Do While Not reader.EndOfStream()
            lineasOrigen.Add(reader.ReadLine())
        Loop

        reader.Close()

        Dim vectorLineas As ArrayList = New ArrayList

        Dim f As String     'f - Formato: _IMP_DD_MM_NN_
        Dim fecha As String = ""
        Dim newRandom As New Random
        ' Random.Next(1, 100) yields 1 to 99, padded to three digits. On 17 November with 42
        ' drawn, the file is "1711042" in the application folder, with no extension.
        Dim ruta As String = My.Application.Info.DirectoryPath & "\" & Now.ToString("ddMM") & newRandom.Next(1, 100).ToString("000") 'Se crea un fichero de nombre ddMMxxx(xxx = random de 1 a 99).

        Dim i As Integer = 0
        Dim textoSinDuplicados As String = ""
        Dim idsVistas As New List(Of String)

        ' The first occurrence of each ID is kept and the original order is preserved. A header
        ' row is not skipped, so it is handled like any other row.
        Do While i < lineasOrigen.Count
            linea = lineasOrigen(i)

            Dim vectorLinea() As String
            ' Every row must have at least three semicolon-separated fields, or reading field 2
            ' throws IndexOutOfRangeException. This holds even though the country fields are never
            ' used afterwards.
            vectorLinea = linea.Split(";")

            id = vectorLinea(0) 'Se almacena la ID para compararla.
            PaisCodigo = vectorLinea(1)
            PaisNombre = vectorLinea(2)

            ' The test is an exact match on the IDs of earlier kept rows. Rows with an empty
            ' first field are never written.
            If id <> "" AndAlso Not idsVistas.Contains(id) Then 'Si la ID aún no está en la variable, se concatena la linea completa para escribir después.
                idsVistas.Add(id)
                textoSinDuplicados = textoSinDuplicados & linea & vbNewLine
            End If

            i = i + 1
        Loop

        ' Each kept line ends in vbNewLine, including the last one. If every row was dropped, the
        ' file is created empty.
        ' StreamWriter(path) overwrites an existing file. A second call on the same day that draws
        ' the same number replaces the earlier output.
        writer = New StreamWriter(ruta)
        writer.Write(textoSinDuplicados) 'Se escribe todo de una vez para asegurarse de que no repite líneas.

        writer.Close()

        Return ruta 'Devuelve la ruta del nuevo fichero

    End Function
    ' Carga en la lista todos los paises para la carga rapida de libro registro.

    Public Sub ListarPaises()


        ' Each call appends to ListaPaises without clearing it, so calling this twice duplicates
        ' every entry. Lookups still return the first match. This must run before getCodigoPais,
        ' or every lookup returns Nothing.
        ListaPaises.Add(New objISO("AF", 4))
        ListaPaises.Add(New objISO("AX", 248))
        ListaPaises.Add(New objISO("AL", 8))
        ListaPaises.Add(New objISO("DE", 276))
        ListaPaises.Add(New objISO("AD", 20))
        ListaPaises.Add(New objISO("AO", 24))
        ListaPaises.Add(New objISO("AI", 660))
        ListaPaises.Add(New objISO("AQ", 10))
        ListaPaises.Add(New objISO("AG", 28))
        ListaPaises.Add(New objISO("SA", 682))
        ListaPaises.Add(New objISO("DZ", 12))
        ListaPaises.Add(New objISO("AR", 32))
        ListaPaises.Add(New objISO("AM", 51))
        ListaPaises.Add(New objISO("AW", 533))
        ListaPaises.Add(New objISO("AU", 36))
        ListaPaises.Add(New objISO("AT", 40))
        ListaPaises.Add(New objISO("AZ", 31))
        ListaPaises.Add(New objISO("BS", 44))
        ListaPaises.Add(New objISO("BD", 50))
        ListaPaises.Add(New objISO("BB", 52))
        ListaPaises.Add(New objISO("BH", 48))
        ListaPaises.Add(New objISO("BE", 56))
        ListaPaises.Add(New objISO("BZ", 84))
        ListaPaises.Add(New objISO("BJ", 204))
        ListaPaises.Add(New objISO("BM", 60))
        ListaPaises.Add(New objISO("BY", 112))
        ListaPaises.Add(New objISO("MM", 104))
        ListaPaises.Add(New objISO("BO", 68))
        ListaPaises.Add(New objISO("BA", 70))
        ListaPaises.Add(New objISO("BW", 72))
        ListaPaises.Add(New objISO("BR", 76))
        ListaPaises.Add(New objISO("BN", 96))
        ListaPaises.Add(New objISO("BG", 100))
        ListaPaises.Add(New objISO("BF", 854))
        ListaPaises.Add(New objISO("BI", 108))
        ListaPaises.Add(New objISO("BT", 64))
        ListaPaises.Add(New objISO("CV", 132))
        ListaPaises.Add(New objISO("KH", 116))
        ListaPaises.Add(New objISO("CM", 120))
        ListaPaises.Add(New objISO("CA", 124))
        ListaPaises.Add(New objISO("QA", 634))
        ListaPaises.Add(New objISO("BQ", 535))
        ListaPaises.Add(New objISO("TD", 148))
        ListaPaises.Add(New objISO("CL", 152))
        ListaPaises.Add(New objISO("CN", 156))
        ListaPaises.Add(New objISO("CY", 196))
        ListaPaises.Add(New objISO("CO", 170))
        ListaPaises.Add(New objISO("KM", 174))
        ListaPaises.Add(New objISO("KP", 408))
        ListaPaises.Add(New objISO("KR", 410))
        ListaPaises.Add(New objISO("CI", 384))
        ListaPaises.Add(New objISO("CR", 188))
        ListaPaises.Add(New objISO("HR", 191))
        ListaPaises.Add(New objISO("CU", 192))
        ListaPaises.Add(New objISO("CW", 531))
        ListaPaises.Add(New objISO("DK", 208))
        ListaPaises.Add(New objISO("DM", 212))
        ListaPaises.Add(New objISO("EC", 218))
        ListaPaises.Add(New objISO("EG", 818))
        ListaPaises.Add(New objISO("SV", 222))
        ListaPaises.Add(New objISO("AE", 784))
        ListaPaises.Add(New objISO("ER", 232))
        ListaPaises.Add(New objISO("SK", 703))
        ListaPaises.Add(New objISO("SI", 705))
        ListaPaises.Add(New objISO("ES", 724))
        ListaPaises.Add(New objISO("US", 840))
        ListaPaises.Add(New objISO("EE", 233))
        ListaPaises.Add(New objISO("ET", 231))
        ListaPaises.Add(New objISO("PH", 608))
        ListaPaises.Add(New objISO("FI", 246))
        ListaPaises.Add(New objISO("FJ", 242))
        ListaPaises.Add(New objISO("FR", 250))
        ListaPaises.Add(New objISO("GA", 266))
        ListaPaises.Add(New objISO("GM", 270))
        ListaPaises.Add(New objISO("GE", 268))
        ListaPaises.Add(New objISO("GH", 288))
        ListaPaises.Add(New objISO("GI", 292))
        ListaPaises.Add(New objISO("GD", 308))
        ListaPaises.Add(New objISO("GR", 300))
        ListaPaises.Add(New objISO("GL", 304))
        ListaPaises.Add(New objISO("GP", 312))
        ListaPaises.Add(New objISO("GU", 316))
        ListaPaises.Add(New objISO("GT", 320))
        ListaPaises.Add(New objISO("GF", 254))
        ListaPaises.Add(New objISO("GG", 831))
        ListaPaises.Add(New objISO("GN", 324))
        ListaPaises.Add(New objISO("GW", 624))
        ListaPaises.Add(New objISO("GQ", 226))
        ListaPaises.Add(New objISO("GY", 328))
        ListaPaises.Add(New objISO("HT", 332))
        ListaPaises.Add(New objISO("HN", 340))
        ListaPaises.Add(New objISO("HK", 344))
        ListaPaises.Add(New objISO("HU", 348))
        ListaPaises.Add(New objISO("IN", 356))
        ListaPaises.Add(New objISO("ID", 360))
        ListaPaises.Add(New objISO("IQ", 368))
        ListaPaises.Add(New objISO("IR", 364))
        ListaPaises.Add(New objISO("IE", 372))
        ListaPaises.Add(New objISO("BV", 74))
        ListaPaises.Add(New objISO("IM", 833))
        ListaPaises.Add(New objISO("CX", 162))
        ListaPaises.Add(New objISO("NF", 574))
        ListaPaises.Add(New objISO("IS", 352))
        ListaPaises.Add(New objISO("KY", 136))
        ListaPaises.Add(New objISO("CC", 166))
        ListaPaises.Add(New objISO("CK", 184))
        ListaPaises.Add(New objISO("FO", 234))
        ListaPaises.Add(New objISO("GS", 239))
        ListaPaises.Add(New objISO("HM", 334))
        ListaPaises.Add(New objISO("FK", 238))
        ListaPaises.Add(New objISO("MP", 580))
        ListaPaises.Add(New objISO("MH", 584))
        ListaPaises.Add(New objISO("PN", 612))
        ListaPaises.Add(New objISO("SB", 90))
        ListaPaises.Add(New objISO("TC", 796))
        ListaPaises.Add(New objISO("UM", 581))
        ListaPaises.Add(New objISO("VG", 92))
        ListaPaises.Add(New objISO("VI", 850))
        ListaPaises.Add(New objISO("IL", 376))
        ListaPaises.Add(New objISO("IT", 380))
        ListaPaises.Add(New objISO("JM", 388))
        ListaPaises.Add(New objISO("JP", 392))
        ListaPaises.Add(New objISO("JE", 832))
        ListaPaises.Add(New objISO("JO", 400))
        ListaPaises.Add(New objISO("KZ", 398))
        ListaPaises.Add(New objISO("KE", 404))
        ListaPaises.Add(New objISO("KG", 417))
        ListaPaises.Add(New objISO("KI", 296))
        ListaPaises.Add(New objISO("KW", 414))
        ListaPaises.Add(New objISO("LA", 418))
        ListaPaises.Add(New objISO("LS", 426))
        ListaPaises.Add(New objISO("LV", 428))
        ListaPaises.Add(New objISO("LB", 422))
        ListaPaises.Add(New objISO("LR", 430))
        ListaPaises.Add(New objISO("LY", 434))
        ListaPaises.Add(New objISO("LI", 438))
        ListaPaises.Add(New objISO("LT", 440))
        ListaPaises.Add(New objISO("LU", 442))
        ListaPaises.Add(New objISO("MO", 446))
        ListaPaises.Add(New objISO("MG", 450))
        ListaPaises.Add(New objISO("MY", 458))
        ListaPaises.Add(New objISO("MW", 454))
        ListaPaises.Add(New objISO("MV", 462))
        ListaPaises.Add(New objISO("ML", 466))
        ListaPaises.Add(New objISO("MT", 470))
        ListaPaises.Add(New objISO("MA", 504))
        ListaPaises.Add(New objISO("MQ", 474))
        ListaPaises.Add(New objISO("MU", 480))
        ListaPaises.Add(New objISO("MR", 478))
        ListaPaises.Add(New objISO("YT", 175))
        ListaPaises.Add(New objISO("MX", 484))
        ListaPaises.Add(New objISO("FM", 583))
        ListaPaises.Add(New objISO("MD", 498))
        ListaPaises.Add(New objISO("MC", 492))
        ListaPaises.Add(New objISO("MN", 496))
        ListaPaises.Add(New objISO("ME", 499))
        ListaPaises.Add(New objISO("MS", 500))
        ListaPaises.Add(New objISO("MZ", 508))
        ListaPaises.Add(New objISO("NA", 516))
        ListaPaises.Add(New objISO("NR", 520))
        ListaPaises.Add(New objISO("NP", 524))
        ListaPaises.Add(New objISO("NI", 558))
        ListaPaises.Add(New objISO("NE", 562))
        ListaPaises.Add(New objISO("NG", 566))
        ListaPaises.Add(New objISO("NU", 570))
        ListaPaises.Add(New objISO("NO", 578))
        ListaPaises.Add(New objISO("NC", 540))
        ListaPaises.Add(New objISO("NZ", 554))
        ListaPaises.Add(New objISO("OM", 512))
        ListaPaises.Add(New objISO("NL", 528))
        ListaPaises.Add(New objISO("PK", 586))
        ListaPaises.Add(New objISO("PW", 585))
        ListaPaises.Add(New objISO("PS", 275))
        ListaPaises.Add(New objISO("PA", 591))
        ListaPaises.Add(New objISO("PG", 598))
        ListaPaises.Add(New objISO("PY", 600))
        ListaPaises.Add(New objISO("PE", 604))
        ListaPaises.Add(New objISO("PF", 258))
        ListaPaises.Add(New objISO("PL", 616))
        ListaPaises.Add(New objISO("PT", 620))
        ListaPaises.Add(New objISO("PR", 630))
        ListaPaises.Add(New objISO("GB", 826))
        ListaPaises.Add(New objISO("CF", 140))
        ListaPaises.Add(New objISO("CZ", 203))
        ListaPaises.Add(New objISO("MK", 807))
        ListaPaises.Add(New objISO("CG", 178))
        ListaPaises.Add(New objISO("CD", 180))
        ListaPaises.Add(New objISO("DO", 214))
        ListaPaises.Add(New objISO("RE", 638))
        ListaPaises.Add(New objISO("RW", 646))
        ListaPaises.Add(New objISO("RO", 642))
        ListaPaises.Add(New objISO("RU", 643))
        ListaPaises.Add(New objISO("EH", 732))
        ListaPaises.Add(New objISO("WS", 882))
        ListaPaises.Add(New objISO("AS", 16))
        ListaPaises.Add(New objISO("BL", 652))
        ListaPaises.Add(New objISO("KN", 659))
        ListaPaises.Add(New objISO("SM", 674))
        ListaPaises.Add(New objISO("MF", 663))
        ListaPaises.Add(New objISO("PM", 666))
        ListaPaises.Add(New objISO("VC", 670))
        ListaPaises.Add(New objISO("SH", 654))
        ListaPaises.Add(New objISO("LC", 662))
        ListaPaises.Add(New objISO("ST", 678))
        ListaPaises.Add(New objISO("SN", 686))
        ListaPaises.Add(New objISO("RS", 688))
        ListaPaises.Add(New objISO("SC", 690))
        ListaPaises.Add(New objISO("SL", 694))
        ListaPaises.Add(New objISO("SG", 702))
        ListaPaises.Add(New objISO("SX", 534))
        ListaPaises.Add(New objISO("SY", 760))
        ListaPaises.Add(New objISO("SO", 706))
        ListaPaises.Add(New objISO("LK", 144))
        ListaPaises.Add(New objISO("SZ", 748))
        ListaPaises.Add(New objISO("ZA", 710))
        ListaPaises.Add(New objISO("SD", 729))
        ListaPaises.Add(New objISO("SS", 728))
        ListaPaises.Add(New objISO("SE", 752))
        ListaPaises.Add(New objISO("CH", 756))
        ListaPaises.Add(New objISO("SR", 740))
        ListaPaises.Add(New objISO("SJ", 744))
        ListaPaises.Add(New objISO("TH", 764))
        ListaPaises.Add(New objISO("TW", 158))
        ListaPaises.Add(New objISO("TZ", 834))
        ListaPaises.Add(New objISO("TJ", 762))
        ListaPaises.Add(New objISO("IO", 86))
        ListaPaises.Add(New objISO("TF", 260))
        ListaPaises.Add(New objISO("TL", 626))
        ListaPaises.Add(New objISO("TG", 768))
        ListaPaises.Add(New objISO("TK", 772))
        ListaPaises.Add(New objISO("TO", 776))
        ListaPaises.Add(New objISO("TT", 780))
        ListaPaises.Add(New objISO("TN", 788))
        ListaPaises.Add(New objISO("TM", 795))
        ListaPaises.Add(New objISO("TR", 792))
        ListaPaises.Add(New objISO("TV", 798))
        ListaPaises.Add(New objISO("UA", 804))
        ListaPaises.Add(New objISO("UG", 800))
        ListaPaises.Add(New objISO("UY", 858))
        ListaPaises.Add(New objISO("UZ", 860))
        ListaPaises.Add(New objISO("VU", 548))
        ListaPaises.Add(New objISO("VA", 336))
        ListaPaises.Add(New objISO("VE", 862))
        ListaPaises.Add(New objISO("VN", 704))
        ListaPaises.Add(New objISO("WF", 876))
        ListaPaises.Add(New objISO("YE", 887))
        ListaPaises.Add(New objISO("DJ", 262))
        ListaPaises.Add(New objISO("ZM", 894))
        ListaPaises.Add(New objISO("ZW", 716))


        ' ----------------------------------------------------------
    End Sub

    ' Funciopn que dado un string, retorna  el codigo numerico de la lista. Si no lo encuentra retorna null.
    Public Function getCodigoPais(ByVal codLetras As String) As String

        ' This is a linear scan in insertion order, so the first entry with a matching code wins.
        For Each item As objISO In ListaPaises

            ' codLetras is upper-cased but not trimmed, so "es" matches and " ES" does not. A
            ' Nothing argument throws NullReferenceException.
            If item.getNombre = codLetras.ToUpper Then
                Return item.getNumerico
            End If
        Next

        ' Callers must handle Nothing for codes not in the list.
        Return Nothing

    End Function

    ''' <summary>
    ''' A name for a new output file: base & extension, or the first of base(1), base(2)... &
    ''' extension that does not exist yet.
    ''' </summary>
    Public Function NombreLibre(ByVal base As String, ByVal extension As String) As String
        Dim fichero As String = base & extension
        Dim n As Integer = 0
        Do While File.Exists(fichero)
            n += 1
            fichero = base & "(" & n & ")" & extension
        Loop
        Return fichero
    End Function

    ''' <summary>
    ''' The companion log of a data file: every ".txt" in the path, in any case, becomes " log.txt",
    ''' so "lote1.txt" and "lote1.TXT" both give "lote1 log.txt".
    ''' </summary>
    Public Function RutaDelLog(ByVal fichero As String) As String
        Return Strings.Replace(fichero, ".txt", " log.txt", 1, -1, CompareMethod.Text)
    End Function

End Module

' Castilla y León identification and fattening farm, CLM scrapie, Murcia census, Valencia
' tuberculosis and Italy (Prionics), each run from the conversions window on a data file in the
' layout Form1 offers its label for; a bad value of CyL and Italy opens its correction screen.
Public Class ConversoresNuevos1Tests

    ''' <summary>
    ''' The identifiers expected in the outputs come from this chip. Its last twelve digits,
    ''' 012345678901, are written as the crotal ES012345678901.
    ''' </summary>
    Private Const Chip As String = "12345678724012345678901"

    ' The text of the prompt the correction screen puts on the window's panel.
    Private Function Pantalla(ByVal c As universal.conversiones) As String
        ' Joins the text of every label on the panel with "|". A test can then find one prompt
        ' with Contains, whatever other labels sit beside it.
        Return String.Join("|", c.GradientPanelXP1.Controls.OfType(Of Label)().Select(Function(l) l.Text))
    End Function

    <Fact>
    Public Sub CastillaYLeonEscribeElXml()
        Dim destino As String = Nothing
        ' destino starts as Nothing and comes back holding the folder the run wrote into. The
        ' twelve-digit farm is expected as ES123456789012 and the lowercase "cr" as "Cr".
        Dim c = Convertir("cyl.txt", {"O;" & Chip & ";0001;H;2019;123456789012;01/02/2020;cr;12345678Z;1;"}, "Identificación Castilla y León", destino)
        Dim xml As String = File.ReadAllText(Path.Combine(destino, "Castilla y Leon", "cyl.xml"))
        ' Opening the output goes through the desktop stand-in, and the run ends with its message.
        Assert.StartsWith("El proceso ha finalizado correctamente", c.label1.Text)
        Assert.Contains(Application.OpenForms.OfType(Of SustitutoEscritorio.VentanaRuta)(), Function(v) v.Contenido.Text = xml)
        For Each dato As String In {"<Especie>O</Especie>", "<Crotal>ES012345678901</Crotal>", "<Raza>0001</Raza>", "<Sexo>H</Sexo>", "<Nacimiento>2019</Nacimiento>",
                                    "<Explotacion>ES123456789012</Explotacion>", "<FechaIdentificacion>01/02/2020</FechaIdentificacion>", "<TipoIdentificacion>Cr</TipoIdentificacion>", "<NIF>12345678Z</NIF>"}
            Assert.Contains(dato, xml)
        Next
    End Sub

    <Fact>
    Public Sub CastillaYLeonCebaderoLlevaLaProcedencia()
        Dim destino As String = Nothing
        Convertir("ceb.txt", {"C;" & Chip & ";21;M;01/03/2019;123456789012;210987654321;01/02/2020;Subc;B12345674;0;"}, "Cebadero CYL ", destino)
        Dim xml As String = File.ReadAllText(Path.Combine(destino, "Castilla y Leon", "Cebadero", "ceb.xml"))
        Assert.Contains("<ExplotacionProcedencia>ES210987654321</ExplotacionProcedencia>", xml)
        Assert.Contains("<NIF>B12345674</NIF>", xml)
    End Sub

    <Fact>
    Public Sub CastillaYLeonConExplotacionCortaPideLaCorrecta()
        Dim destino As String = Nothing
        ' Here the farm has eleven digits, 12345678901, one short of the twelve the prompt asks
        ' for.
        Dim c As universal.conversiones = Convertir("cyl.txt", {"O;" & Chip & ";0001;H;2019;12345678901;01/02/2020;Cr;12345678Z;1;"}, "Identificación Castilla y León", destino)
        Assert.Equal(Drawing.Color.Red, c.label1.ForeColor)
        Assert.Contains("explotación(12345678901)", c.label1.Text)
        Assert.Contains("Introduzca los 12 dígitos de una explotación correcta.", Pantalla(c))
        ' This holds when the folder was never made or is empty, so no XML was written for the bad
        ' line.
        Assert.False(Directory.Exists(Path.Combine(destino, "Castilla y Leon")) AndAlso Directory.GetFiles(Path.Combine(destino, "Castilla y Leon")).Any())
    End Sub

    ' An identification date that doesn't parse opens the date correction with today in its picker.
    <Fact>
    Public Sub CastillaYLeonConFechaQueNoSeLeePideLasFechas()
        ' destino is left out because this test looks only at the window. The date 31/02/2020
        ' names no real day.
        Dim c As universal.conversiones = Convertir("cyl.txt", {"O;" & Chip & ";0001;H;2019;123456789012;31/02/2020;Cr;12345678Z;1;"}, "Identificación Castilla y León")
        Assert.Contains("Fecha de identificación", Pantalla(c))
        Assert.Contains(c.GradientPanelXP1.Controls.OfType(Of DateTimePicker)(), Function(d) d.Value.Date = Today)
    End Sub

    <Fact>
    Public Sub ScrapieCLMEscribeUnaLineaPorAnimal()
        Dim destino As String = Nothing
        Convertir("scrapie.txt", {Chip & ";OVI;0001;Cr;2019;H;24;123456789012;01/02/2020;123;"}, "SCRAPIE CLM", destino)
        Dim salida() As String = File.ReadAllLines(Directory.GetFiles(Path.Combine(destino, "Scrapie CLM")).Single())
        ' Index 1 skips the file's first line. The animal's line gains the crotal in front and ES
        ' before the farm, and it loses the trailing semicolon.
        Assert.Equal("ES012345678901;" & Chip & ";OVI;0001;Cr;2019;H;24;ES123456789012;01/02/2020;123", salida(1))
    End Sub

    <Fact>
    Public Sub RecensoMurciaPasaElAnoACuatroCifras()
        Dim destino As String = Nothing
        ' The two-digit year 21 is expected back as 2021, and the time passes through unchanged.
        Convertir("murcia.txt", {Chip & ";05/03/21;10:30;"}, "Recenso Murcia", destino)
        Dim salida() As String = File.ReadAllLines(Directory.GetFiles(Path.Combine(destino, "Murcia")).Single())
        Assert.Equal("ES012345678901;" & Chip & ";05/03/2021;10:30", salida(1))
    End Sub

    <Fact>
    Public Sub TuberculosisValenciaLlevaElVeterinarioYLasFechas()
        Dim destino As String = Nothing
        ' The handler is registered before Convertir because the dialog opens during the run. It
        ' fills the form and presses Aceptar so the run can go on.
        Dialogos.AlAbrirse(Of universal.TuberculosisValencia)(
            Sub(f)
                f.txtVeterinario.Text = "Dr. Pérez"
                f.dtpInoculacion.Value = New Date(2024, 3, 1)
                f.dtpLectura.Value = New Date(2024, 3, 4)
                Dialogos.Pulsar(f.cmdAceptar)
            End Sub)
        Convertir("tb.txt", {Chip & ";ES012345678901;1;01/01/2019;01/02/2020;H;10;12;11;15;N;24;ES123456789012;7;X;1;"}, "Tuberculosis (C. Valenciana)", destino)
        Dim salida() As String = File.ReadAllLines(Directory.GetFiles(Path.Combine(destino, "RIIAOC")).Single())
        ' Field 12, the farm ES123456789012, moves to the front. The vet and both dialog dates
        ' follow the data, with the dates written as dd/MM/yyyy.
        Assert.Equal("ES123456789012;" & Chip & ";ES012345678901;1;01/01/2019;01/02/2020;H;10;12;11;15;N;24;7;X;1;Dr. Pérez;01/03/2024;04/03/2024", salida(1))
    End Sub

    Private Function Italia(ByVal granja As String, ByRef destino As String) As universal.conversiones
        Dim idioma As String = universal.varios.idioma
        ' Italy's converter is run with the shared language setting at it-IT.
        universal.varios.idioma = "it-IT"
        Try
            ' The farm code is field 6, and it is the only thing the two Italy tests change.
            Return Convertir("italia.txt", {Chip & ";S1234;F;SARDA;OVI;24;" & granja & ";01/02/2020;1;TEAM1;10:30:00;RDR1;5;"}, "Italia (Prionics)", destino)
        Finally
            ' This runs in Finally, so the previous language comes back even when the run throws
            ' and later tests keep their usual setting.
            universal.varios.idioma = idioma
        End Try
    End Function

    <Fact>
    Public Sub ItaliaPrionicsEscribeLasMuestras()
        Dim destino As String = Nothing
        Italia("001AB123", destino)
        Dim salida() As String = File.ReadAllLines(Directory.GetFiles(Path.Combine(destino, "Italia")).Single())
        ' The line comes out as it went in, minus the trailing semicolon and with no crotal added.
        Assert.Equal(Chip & ";S1234;F;SARDA;OVI;24;001AB123;01/02/2020;1;TEAM1;10:30:00;RDR1;5", salida(1))
    End Sub

    <Fact>
    Public Sub ItaliaPrionicsSinGranjaPideElCodigo()
        Dim destino As String = Nothing
        ' An empty farm code stops the run on the correction screen.
        Dim c As universal.conversiones = Italia("", destino)
        Assert.Equal(Drawing.Color.Red, c.label1.ForeColor)
        Assert.Contains("Type a valid farm code.", Pantalla(c))
        ' Unlike the Castilla y León case, the Italy folder must not exist at all.
        Assert.False(Directory.Exists(Path.Combine(destino, "Italia")))
    End Sub

End Class

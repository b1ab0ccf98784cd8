' Correction screens of the conversions window (a converter finds one bad value, the screen for
' its key asks for it, the file is mended and the converter runs again), the NIF/CIF rules, and
' the small dialogs whose values reach a converter's output.
Imports System.Drawing

Public Class CorreccionesTests

    ' Adds linea to a file beside the program when the file lacks it.
    Private Shared Sub Asegurar(ByVal relativo As String, ByVal linea As String)
        ' relativo is resolved against Carpeta.
        Dim ruta As String = Path.Combine(Carpeta, relativo)
        ' AppendAllText creates the file when it is missing. The check means the line is added
        ' once, however many times the tests run.
        If Not File.Exists(ruta) OrElse Not File.ReadAllLines(ruta).Contains(linea) Then File.AppendAllText(ruta, linea & vbCrLf)
    End Sub

    Private Shared Function Campos(ByVal destino As String, ByVal fichero As String) As String()
        ' Only the first line is read, with Encoding.Default, and it is split on ";".
        Return File.ReadAllLines(Path.Combine(destino, fichero), System.Text.Encoding.Default)(0).Split(";"c)
    End Function

    Private Shared Sub Exito(ByVal c As universal.conversiones)
        ' Blue marks success, and the label text is the failure message.
        Assert.True(c.label1.ForeColor = Color.Blue, c.label1.Text)
    End Sub

    <Fact>
    Public Sub RazaDeAriesSeEligeDeSuTablaYSeReconvierte()
        ' Tabla gives a row of the breed table, and its first value is the code to choose.
        Dim raza As String = Tabla("rzaries.und")(0)
        Dim destino As String = Nothing
        ' Field 6 holds NOEXISTE, which is not in the table.
        Dim c = Convertir("aries.txt", {"10000000724000012345678;1234;02/03/2020;5;123456789012;02;NOEXISTE;ABC;2019;01/01/2019;H;"}, "Aries", destino)
        ' Corregir enters the value on the correction screen and returns the control it used. A
        ' breed from the table is picked in a ComboBox.
        Assert.IsType(Of ComboBox)(Corregir(c, raza))
        ' The chosen breed is written back into field 6 of the data file before the converter runs
        ' again.
        Assert.Equal(raza, Campos(destino, "aries.txt")(6))
        Exito(c)
        Assert.True(File.Exists(Path.Combine(destino, "Aries", "aries_Aries.txt")))
    End Sub

    <Fact>
    Public Sub RazasDeAndaluciaSeEligenDeSuTablaYSeReconvierte()
        ' Aries (Andalucía): the sheep breed of column 6, from rzarand.und.
        Dim linea As String = "10000000724000012345678;ES0000012345678;02/03/2020;12345678Z;040130000001;0;NOEXISTE;;B;01/01/2019;H;AB;2019;"
        Dim raza As String = Tabla("rzarand.und")(0)
        Dim destino As String = Nothing
        ' The label's trailing spaces select the Andalucía variant of Aries.
        Dim c = Convertir("and.txt", {linea}, "Aries    ", destino)
        Corregir(c, raza)
        Assert.Equal(raza, Campos(destino, "and.txt")(6))
        Exito(c)
        ' Identificación Andalucía: the same column, from rzando.und; the second run checks the
        ' vet's NIF too.
        Dim xml As String = Path.Combine(Carpeta, "definiciones", "andalucia.xml")
        ' When no definitions file exists, a minimal one is written that maps identification type
        ' B, the value in field 8.
        If Not File.Exists(xml) Then
            Directory.CreateDirectory(Path.GetDirectoryName(xml))
            File.WriteAllText(xml, "<Guia><Tipo_Iden><B>1</B></Tipo_Iden></Guia>")
        End If
        ' The breed code is the first row of rzando.und whose second value is neither 15 nor 16.
        raza = File.ReadAllLines(Path.Combine(Carpeta, "data", "rzando.und"), System.Text.Encoding.Default).Select(Function(l) l.Split(";"c)).First(Function(r) r.Length > 1 AndAlso r(1) <> "15" AndAlso r(1) <> "16")(0)
        c = Convertir("andalucia.txt", {linea}, "Identificación Andalucia", destino)
        ' The first run of this converter stops on the sheep breed.
        Assert.True(c.label1.Text.Contains("raza ovina"), c.label1.Text)
        Corregir(c, raza)
        Assert.Equal(raza, Campos(destino, "andalucia.txt")(6))
        Exito(c)
    End Sub

    <Fact>
    Public Sub ValenciaCorrigeExplotacionYLuegoRazaEscritas()
        Asegurar(Path.Combine("data", "rzcvo.und"), "0101")
        Dim destino As String = Nothing
        ' Detection takes a first line that starts with two letters for a header: two animals.
        Dim linea As String = "OVINO;724000012345678;9999;HEMBRA;01/01/2019;12345678901;02/03/2020;Bolo;"
        ' The second line differs only in the chip, ending in 679 instead of 678.
        Dim c = Convertir("valencia.txt", {linea, linea.Replace("12345678;", "12345679;")}, "RIIAOC (Comunidad Valenciana)", destino)
        ' The eleven-digit farm, 12345678901, is caught first.
        Assert.StartsWith("Error en la explotación", c.label1.Text)
        ' The farm is typed into a TextBox.
        Assert.IsType(Of TextBox)(Corregir(c, "123456789012"))
        ' Only after the farm is mended does the run reach the breed, 9999.
        Assert.StartsWith("Error en la raza", c.label1.Text)
        Corregir(c, "0101")
        ' Both the farm and the breed are mended in the file, and the other fields are kept.
        Assert.Equal({"OVINO", "724000012345678", "0101", "HEMBRA", "01/01/2019", "123456789012"}, Campos(destino, "valencia.txt").Take(6))
        Exito(c)
        ' The output file carries the mended farm in its name.
        Assert.Single(Directory.GetFiles(Path.Combine(destino, "RIIAOC"), "RIIAOC_ES123456789012_*.txt"))
    End Sub

    <Fact>
    Public Sub CanariasCorrigeLaExplotacionYGuardaElLibro()
        Dim destino As String = Nothing
        Dim c = Convertir("canarias.txt", {"10000000724000012345678;123456789012;OV;O;RZ;RZ;H;01/01/2019;02/03/2020;"}, "Islas Canarias (Identificación oficial)", destino)
        Assert.StartsWith("Error en la explotación", c.label1.Text)
        ' 350000000001 is accepted where 123456789012 was not.
        Corregir(c, "350000000001")
        Assert.Equal("350000000001", Campos(destino, "canarias.txt")(1))
        Exito(c)
        ' The book is named after today's date.
        Assert.True(File.Exists(Path.Combine(destino, "Canarias", Now.ToString("dd-MM-yyyy") & ".xls")))
    End Sub

    <Fact>
    Public Sub GarsanorPideLaCausaDeLaBajaYLaEscribe()
        Dim f(30) As String
        ' Indices up to 30 give 31 fields. Field 24 is S, and field 18, the cause, is left empty.
        f(0) = "724012345678901" : f(1) = "ES0001" : f(10) = "H" : f(11) = "ovino" : f(17) = "01/03/2020" : f(24) = "S"
        Dim destino As String = Nothing
        ' If(x, "") turns unset elements into empty strings before the join.
        Dim c = Convertir("garsanor.txt", {String.Join(";", f.Select(Function(x) If(x, "")))}, "GARSANOR", destino)
        Assert.StartsWith("Error en la causa de la baja", c.label1.Text)
        Corregir(c, "Baja parto")
        ' The cause chosen as "Baja parto" is written without its space.
        Assert.Equal("Bajaparto", Campos(destino, "garsanor.txt")(18))
        ' The second run gets past the check and writes its files (opening them needs a desktop).
        Assert.DoesNotContain("causa", c.label1.Text)
        ' At least one text file other than the data file was written somewhere under destino.
        Assert.NotEmpty(Directory.GetFiles(destino, "*.txt", SearchOption.AllDirectories).Where(Function(x) Not x.EndsWith("garsanor.txt")))
    End Sub

    <Fact>
    Public Sub NifYCifSiguenSusReglas()
        ' 12345678 mod 23 is 14, and position 14 in the DNI letter sequence
        ' TRWAGMYFPDXBNJZSQVHLCKE is Z.
        Assert.True(universal.nif.Verificar_NIF("12345678Z", ""))
        Assert.True(universal.nif.Verificar_NIF("012345678Z", ""))      ' padded to 10
        Assert.False(universal.nif.Verificar_NIF("12345678A", ""))
        Assert.False(universal.nif.Verificar_NIF("1234567AZ", ""))
        ' For the digits 1234567, the doubled odd-place digits sum to 2+6+1+5 = 14 and the
        ' even-place ones to 2+4+6 = 12. The total, 26, ends in 6, and 10 minus 6 gives the
        ' control digit 4.
        Assert.True(universal.nif.Verificar_CIF("B12345674", ""))
        Assert.True(universal.nif.Verificar_CIF("B123456740", ""))      ' padded to 10
        ' Control value 4 taken as a letter is D.
        Assert.True(universal.nif.Verificar_CIF("P1234567D", ""))       ' P takes the letter
        Assert.False(universal.nif.Verificar_CIF("P12345674", ""))
        Assert.False(universal.nif.Verificar_CIF("A1234567D", ""))      ' A takes the digit
        Assert.False(universal.nif.Verificar_CIF("B12345675", ""))
        Assert.False(universal.nif.Verificar_CIF("I12345674", ""))      ' no such organisation letter
        ' X counts as 0, and 01234567 mod 23 is 19, which gives L.
        Assert.True(universal.nif.Verificar_CIF("X1234567L", ""))       ' NIE
        Dim control As String = ""
        ' control is filled with the right letter even when the check fails.
        universal.nif.Verificar_NIF("12345678A", control)
        Assert.Equal("Z", control)
    End Sub

    <Fact>
    Public Sub ValoresAries6DaFechaYExplotacionAlFichero()
        Dialogos.AlAbrirse(Of universal.ValoresAries6)(Sub(f)
                                                           ' The date comes out as 02032020. The farm comes out
                                                           ' as ES123456789012 and also names the output file.
                                                           f.dtpFecha.Value = New Date(2020, 3, 2)
                                                           f.txtExplotacion.Text = "123456789012"
                                                           Pulsar(f.cmdAceptar)
                                                       End Sub)
        Dim destino As String = Nothing
        Convertir("aries6.txt", {"10000000724000012345678;1234;5;02;" & Tabla("rzaries.und")(0) & ";ABC;2019;01/01/2019;H;"}, "ARIES", destino)
        Dim salida As String = File.ReadAllText(Path.Combine(destino, "Aries", "123456789012.txt"))
        ' The second field is ES plus the chip's last twelve digits, and 5 is padded to 005.
        Assert.StartsWith("[|A0000000724000012345678|ES000012345678|02032020|005|ES123456789012|02|" & Tabla("rzaries.und")(1) & "|", salida)
    End Sub

    ''' <summary>
    ''' Both spellings of the file name must run the converter alike.
    ''' </summary>
    <Theory>
    <InlineData("continua.txt")>
    <InlineData("CONTINUA.TXT")>
    Public Sub ValoresContAragonDaLosDatosComunes(ByVal fichero As String)
        ' raza(0) is the code chosen in the dialog, and raza(1) is what the output carries.
        Dim raza = Tabla("rzargn.und")
        Dialogos.AlAbrirse(Of universal.ValoresContAragon)(Sub(f)
                                                               f.txtExplotacion.Text = "123456789012"
                                                               f.cmbSexo.Text = "Hembra"
                                                               f.dtpNac.Value = New Date(2019, 1, 1)
                                                               f.cmbEspecie.Text = "Ovino"
                                                               f.cmbRaza.Text = raza(0)
                                                               Pulsar(f.cmdAceptar)
                                                           End Sub)
        Dim destino As String = Nothing
        Dim c = Convertir(fichero, {"10000000724000012345678;02/03/2020;10:00:00;;;;"}, "Lectura continua(Formato Aragón)", destino)
        Exito(c)
        ' The reading date is written as 02032020 and the dialog's birth date, 01/01/2019, as
        ' 0119. The file sits in today's dd_MM_yyyy folder under the farm's name.
        Assert.Equal({"[|A0000000724000012345678|ES000012345678|02032020|24|123456789012|02|" & raza(1) & "|AAA0001|0119|02|]"},
                     File.ReadAllLines(Path.Combine(destino, Today.ToString("dd_MM_yyyy"), "123456789012.txt")))
        ' The data file is still there under its own spelling.
        Assert.True(File.Exists(Path.Combine(destino, fichero)))
    End Sub

    <Fact>
    Public Sub LetraCorderosIsagriPrecedeAlCrotal()
        Dim destino As String = NuevaCarpeta()
        File.WriteAllLines(Path.Combine(destino, "isagri.txt"), {"724012345678901;1;A;01/01/2019;OVINO;VET;1;01/01/2019;;;;;;;"})
        ' The log line holds a lamb, 724012345678902, numbered 7.
        File.WriteAllLines(Path.Combine(destino, "isagri log.txt"), {"724012345678902;7;01/03/2020;OVINO;H;;;;;"})
        Dim c = AbrirConversiones(AbrirPrincipal(destino), "isagri.txt")
        Dialogos.AlAbrirse(Of universal.LetraCorderosIsagriRG)(Sub(f)
                                                                   f.txtLetra.Text = "B"
                                                                   Pulsar(f.cmdAceptar)
                                                               End Sub)
        Ejecutar(c, "ISAGRI(RG)")
        Dim partos As String = Path.Combine(destino, "ISAGRI", "Partos Ovino_" & Now.ToString("dd_MM_yy") & ".txt")
        ' The letter B typed in the dialog goes before lamb number 7, which is padded to four
        ' digits as B0007.
        Assert.Contains("ES012345678902;B0007;H;1;01/03/2020;", File.ReadAllLines(partos))
    End Sub

End Class

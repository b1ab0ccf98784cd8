' Castilla-La Mancha saneamiento/recenso: a bad species and a bad holding in the file a label
' reads open their corrections, the value lands in that file, and the rerun converts.
Public Class CLMCorreccionesTests

    Private Const Sigca As String = "10000000724000012345678;O;H;NOMBRE;APELLIDO;ABC;123456789012;01/02/2020;02/03/2020;"

    ' A destino whose name has capitals, holding sig.txt and the file given.
    Private Shared Function Datos(ByVal fichero As String, ByVal lineas As String()) As String
        Dim destino As String = Path.Combine(NuevaCarpeta(), "Datos CLM")
        Directory.CreateDirectory(destino)
        File.WriteAllLines(Path.Combine(destino, "sig.txt"), {Sigca})
        File.WriteAllLines(Path.Combine(destino, fichero), lineas)
        Return destino
    End Function

    <Fact>
    Public Sub EspecieYExplotacionSeCorrigenEnSuFicheroYSeReconvierte()
        Dim v1 As String = "{0};XX;;;;{1};{2};;;;;;;;;2019;"
        Dim v2 As String = "{0};1;12;1;AB;ABC;H;{1};{2};;;;01/02/2020;10:00:00;;;;02/03/2020;"
        Dim v4 As String = "{0};;1;;;;H;{1};{2};;;02/03/2020;;;;;02/03/2020;"
        ' Selected file, file read, its layout, label, species and holding columns, output date.
        For Each caso In {("sig.txt", "sig log.txt", v1, "CLM Recenso ", 6, 5, "2019"),
                          ("sig.txt", "sig log.txt", v2, "Recenso ", 8, 7, "02032020"),
                          ("k log.txt", "k log.txt", v2, "Recenso", 8, 7, "02032020"),
                          ("sig.txt", "sig log.txt", v4, "Recenso CLM ", 8, 7, "02032020"),
                          ("k.txt", "k.txt", v4, "Recenso CLM", 8, 7, "02032020")}
            Dim destino = Datos(caso.Item2, {String.Format(caso.Item3, "724000012345678", "123456789012", "X"),
                                             String.Format(caso.Item3, "724000012345679", "1234567890", "O")})
            Dim leido As String = Path.Combine(destino, caso.Item2)
            Dim c = AbrirConversiones(AbrirPrincipal(destino), caso.Item1)
            Ejecutar(c, caso.Item4)
            Assert.Equal("Especie no válida", c.label1.Text)
            Corregir(c, "Ovino")
            Assert.Equal("O", File.ReadAllLines(leido)(0).Split(";"c)(caso.Item5))
            Ejecutar(c, caso.Item4)
            Assert.Equal("Explotación no válida", c.label1.Text)
            Corregir(c, "123456789012")
            Assert.Equal("123456789012", File.ReadAllLines(leido)(1).Split(";"c)(caso.Item6))
            Ejecutar(c, caso.Item4)
            Assert.Equal({"[1|A0040000724000012345678|ES123456789012|" & caso.Item7 & "]", "[1|A0040000724000012345679|ES123456789012|" & caso.Item7 & "]"},
                         File.ReadAllLines(Path.Combine(destino, "Recenso CLM", "ES123456789012.txt")))
            Assert.Equal({Sigca}, File.ReadAllLines(Path.Combine(destino, "sig.txt")))
        Next
    End Sub

    ' An 18-field log detected first leaves the next file's "CLM ..." labels on their own columns.
    <Fact>
    Public Sub ClmRecensoTrasUnLogDe18CamposLeeSusColumnas()
        Dim destino = Datos("sig log.txt", {"724000012345678;XX;;;;123456789012;O;;;;;;;;;2019;"})
        File.WriteAllLines(Path.Combine(destino, "nuevo log.txt"), {"724000012345678;1;12;1;AB;ABC;H;123456789012;O;;;;01/02/2020;10:00:00;;;;02/03/2020;"})
        Dim f = AbrirPrincipal(destino)
        AbrirConversiones(f, "nuevo log.txt")
        Ejecutar(AbrirConversiones(f, "sig.txt"), "CLM Recenso ")
        Assert.Equal({"[1|A0040000724000012345678|ES123456789012|2019]"}, File.ReadAllLines(Path.Combine(destino, "Recenso CLM", "ES123456789012.txt")))
    End Sub

End Class

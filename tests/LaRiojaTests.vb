' La Rioja's correction screen: the bad value is typed right, the file mended and the variant run again.
Public Class LaRiojaTests

    <Fact>
    Public Sub RazaMalaSeCorrigeYAltasEscribeElFichero()
        Dim raza = Tabla("rzrio.und")
        Dim destino As String = Nothing
        Dim c = Convertir("rioja.txt", {"724000012345678;1234567890;OVINO;02/03/2020;01/01/2019;HEMBRA;NOEXISTE;"}, "La Rioja (Altas)", destino)
        Assert.Equal("Error en la raza", c.label1.Text)
        Assert.IsType(Of TextBox)(Corregir(c, raza(2)))
        Assert.Equal({"[W99]", "[724000012345678|ES261234567890|03|02032020|01012019|02|" & raza(0) & "]", "[W20]"},
                     File.ReadAllLines(Path.Combine(destino, "La Rioja", Now.ToString("dd-MM-yyyy") & " Altas.txt")))
    End Sub

End Class

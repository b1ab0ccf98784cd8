' The main window and the helpers that the program's jobs rest on.
Public Class ArranqueTests

    <Fact>
    Public Sub VentanaPrincipalAbreConSusListasYBotones()
        Using f As New universal.Form1()
            f.Show()
            ' DoEvents runs the window messages queued by Show before the assertions read the
            ' form's title, lists and buttons.
            Application.DoEvents()
            Assert.Equal("Unitransfer", f.Text)
            Assert.NotNull(f.LDatos)
            Assert.NotNull(f.Lprogramas)
            Assert.True(f.b_recibir_datos.Visible)
            Assert.True(f.b_enviar_datos.Visible)
            ' A CheckBox-type button flips Checked on each click in the Lybra stub, so this button
            ' keeps an on/off state rather than acting as a plain push button.
            Assert.Equal(Lybra.Forms.Controls.HoverGradientButton.HoverButtonType.CheckBox, f.permitir_conversiones.ButtonType)
        End Using
    End Sub

    <Fact>
    Public Sub INIReadIgnoraMayusculasYDevuelveDefecto()
        Dim dir As String = NuevaCarpeta()
        Dim ini As String = Path.Combine(dir, "settings.ini")
        ' The spaces around "=" in "Destino = C:\datos" are trimmed by INIRead, so asking for
        ' "destino" in "GENERAL" still returns "C:\datos". The key "clave" exists only under
        ' [Otra], so reading it from General gives the default.
        File.WriteAllText(ini, "[General]" & vbCrLf & "Destino = C:\datos" & vbCrLf & "[Otra]" & vbCrLf & "clave=x" & vbCrLf)
        Assert.Equal("C:\datos", LybraVb.iniaccess.INIRead(ini, "GENERAL", "destino", "def"))
        Assert.Equal("def", LybraVb.iniaccess.INIRead(ini, "General", "clave", "def"))
        Assert.Equal("def", LybraVb.iniaccess.INIRead(ini, "Nada", "destino", "def"))
        Assert.Equal("def", LybraVb.iniaccess.INIRead(Path.Combine(dir, "no.ini"), "General", "destino", "def"))
    End Sub

    <Fact>
    Public Sub MatchRegexReconoceLaLineaDeCastillaYLeon()
        Dim patron As String = "[C,O]{0,1};[0-9]{23};[0-9]{0,4};[M,H]{0,1};[0-9]{0,4};[0-9]{0,12};([0-9]{2}/[0-9]{2}/[0-9]{4}){0,1};[A-Z,a-z,0,1,.]{0,4};[A-Z,a-z,0-9]{0,10};[0-9]{0,1};"
        Dim r As New universal.reg_ex()
        Assert.True(r.MatchRegex("O;12345678901234567890123;0001;H;0034;123456789012;01/02/2020;CHUR;ES12345;1;", patron))
        ' The second field here has 3 digits where the pattern needs exactly 23, so the line is
        ' rejected.
        Assert.False(r.MatchRegex("O;123;0001;H;", patron))
    End Sub

    <Fact>
    Public Sub PrimeraLineaTextoSaltaLaCabecera()
        Dim fichero As String = Path.Combine(NuevaCarpeta(), "d.txt")
        File.WriteAllLines(fichero, {"Crotal;Fecha", "ES1;01/01/2020"})
        Dim r As New universal.reg_ex()
        ' The second argument chooses whether the first line counts as a header: True skips it and
        ' returns the second line, False returns the first.
        Assert.Equal("ES1;01/01/2020", r.PrimeraLineaTexto(fichero, True))
        Assert.Equal("Crotal;Fecha", r.PrimeraLineaTexto(fichero, False))
    End Sub

    <Fact>
    Public Sub IntToBinRellenaAlAnchoPedido()
        ' 5 is 101 in binary, padded with leading zeros to the requested width of 5, giving 00101.
        ' 0 at width 10 gives ten zeros.
        Assert.Equal("00101", Bin.Conversion.IntToBin(5, 5))
        Assert.Equal("1", Bin.Conversion.IntToBin(1, 1))
        Assert.Equal("0000000000", Bin.Conversion.IntToBin(0, 10))
    End Sub

    <Fact>
    Public Sub GetStringDaElTextoEnEspanol()
        Dim m As New universal.MultiLenguaje("es-ES")
        Assert.Equal("Examinar", m.GetString("Examinar"))
        Assert.Equal("No enviar tabla secundaria", m.GetString("NoTablaLog"))
    End Sub

End Class

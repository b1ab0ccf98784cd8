' Handles the correction step of the form. Key and text handlers filter or capture input, and
' pressing Enter in the DNI box calls Aceptado, which picks a correction routine from the shared
' tipoError string. The Aragon routines rewrite the semicolon-separated file through a hidden .tmp
' copy. They replace each field equal to a stored old value with the combo's text, swap the copy
' in, and rerun the Aragon conversion. IslasCanarias runs the Canarias conversion and, on failure,
' sets tipoError from the error text before showing the correction controls.
Imports System.Runtime.InteropServices
Imports System.IO
Imports LybraVb
Imports System.Text

Partial Public Class conversiones
    Inherits System.Windows.Forms.Form

    'variables Dni

    ''' <summary>
    ''' Variable Dni en la que recogemos el valor escrito en el txt.
    ''' </summary>




    '
    'Al salir del cuadro de texto,anotamos el valor leido en su variable Dni
    '
    Public Sub RecogeTxtDNI(ByVal sender As Object, _
             ByVal e As System.EventArgs)
        ' AuxDni only changes when this handler runs, so text typed since the last run is not
        ' reflected in it.
        AuxDni = txtDNI.Text
    End Sub

    ''' <summary>
    ''' Only keys for which Char.IsLetter is true are dropped; digits, punctuation and control keys
    ''' such as Backspace still reach the box.
    ''' </summary>
    Public Sub RecogeTxtNumTubo(ByVal sender As Object, ByVal e As KeyPressEventArgs)
        ' Setting the key to Chr(0) drops it. Letters never reach the tube number box.
        If Char.IsLetter(e.KeyChar) Then
            'si es una letra
            e.KeyChar = Chr(0)
        End If

    End Sub

    Public Sub RecogeKeyTxtDNI(ByVal sender As Object, ByVal e As KeyPressEventArgs)

        If Char.IsLetter(e.KeyChar) Then

            ' Typed letters are upper-cased as they arrive; text that is pasted does not pass
            ' through KeyPress and keeps its case.
            e.KeyChar = Char.ToUpper(e.KeyChar)

        End If

        ' Enter arrives as character 13, which equals Chr(Keys.Enter), so pressing it submits the
        ' correction.
        If e.KeyChar = Chr(Keys.Enter) Then
            Aceptado()
        End If
    End Sub

    Private Sub Aceptado()
        ' The current label text is saved before the wait message below overwrites it.
        mensaje_anterior = label1.Text
        escribe_mensaje(m.GetString("EsperePorFavor"), Color.Blue)
        ' A tipoError value with no matching case does nothing beyond showing the wait message.
        Select Case tipoError

            Case "DNI_and"
                'Corregimos el DNI en el fichero origen
                CompruebaDNI()

            Case "DNI_CyL"
                'Corregimos el DNI en el fichero origen
                CompruebaDNI()


            Case "Explo_and", "Explo_CyL", "Explo_CLM", "Explo_CLM2", "Explo_CLM_Cebadero", "Explo_Argn", "Explo_Argn3", "Explo_Aries", "Explo_Aries_AND"
                'corregimos la explotación en el fichero  origen
                compruebaExplotacion()

            Case "Explo_CLMS"
                CorregirExplotacionCLMS()
            Case "Explo_CLMS2"
                CorregirExplotacionCLMS2()

            Case "Explo_CLMSL"
                CorregirExplotacionCLMS()

            Case "Explo_MR"
                CorregirExplotacionRIIA()

            Case "Explo_MG"
                CorregirExplotaciongenotiapdo()

            Case "Explo_EXT"
                CorregirExplotacionEXT()

            Case "Fechas_and", "Fechas_CyL", "Fechas_CLM", "Fechas_CLM2", "Fechas_CLM_Cebadero", "Fechas_Argn", "Fechas_Argn3", "Fechas_Aries", "Fechas_MR", "Fechas_MG", "Fechas_EXT", "Fechas_EXT_Cebadero", "Fechas_Aries_AND"
                compruebaFechas()

            Case "Raza_CyL"
                ' This case passes the old breed value and the DNI box's text, rather than reading
                ' the combo as the Aragon routines do.
                CorregirRazaCYL(_RazaAntigua, txtDNI.Text)

            Case "Tubo_Argn", "Tubo_Argn3"
                CorreccionTuboAragon()

            Case "Raza_Aries"
                correccionRazaAries()

            Case "Raza_Argn", "Raza_Argn3"
                correccionRazaAragon()

            Case "Raza_Aries_AND"
                correccionRazaAriesAND()

            Case "Razas_ANDAC", "Razas_ANDAO"
                correccionRazaAND()


            Case "Raza_CLMC", "Raza_CLMO", "Raza_CLMC2", "Raza_CLMO2"
                CorregirRazaCLM()

            Case "Raza_MRC"
                CorregirRazaMadridRIIA()

            Case "Raza_MG"
                CorregirRazaMadridgenotipado()

            Case "Raza_MRO"
                CorregirRazaMadridRIIA()

            Case "Raza_EXTC", "Raza_EXTO"
                CorregirRazaEXT()


            Case "Usr_Argn", "Usr_Argn3"
                'Corregimos el Dni en el fichero origen
                CorregirUsuarioAragon()

            Case "Sexo_CLM", "Sexo_CLM2"
                'Corregimos el Sexo en el fichero origen
                CorregirSexoCLM()

            Case "Sexo_EXT"
                CorregirSexoEXT()

            Case "Sexo_MR"
                CorregirSexoMadridRIIA()

            Case "Sexo_MG"
                CorregirSexoMadridGenotipado()

            Case "Sexo_Argn", "Sexo_Argn3"
                CorregirSexoAragon()

            ' Raza_Argn2 does not end in "3", so CorregirRazaAragon reruns ConversionAragon when
            ' reached from here.
            Case "Raza_Argn2"
                CorregirRazaAragon()

            ' Both values lead to CorregirEspecieAragon; only Raza_Esp3 ends in "3", so only it
            ' edits the file from RutaDelLog and reruns ConversionAragonLOG.
            Case "Raza_Esp2", "Raza_Esp3"
                CorregirEspecieAragon()

            Case "Usuario_Aries"
                CorreccionUsuarioAries()

            Case "TipoID_CyL"
                CorregirTipoIDCYL()

            Case "ID_CLM2"
                CorregirTipoIDCLM2()

            Case "Explo_Italia"
                CorregirExploItalia()
            Case "Equipo_Italia"
                CorregirEquipoMuestrasItalia()
            Case "Lector_Italia"
                CorregirNSLectorItalia()
            Case "Edad_Italia"
                CorregirEdadItalia()
            Case "Explo_MelteNex"
                CorregirExploMelteNex()
            Case "Crotal_dorratorSangrado"
                CorregirCrotalDorratorSangrado()
            Case "GarsanorCausaMuerte"
                CorregirBajaGarsanor()

            Case "Raza_ValenciaO"
                CorreccionRazaValencia()
            Case "Raza_ValenciaC"
                CorreccionRazaValencia()
            Case "Explo_Valencia"
                CorreccionExplotacionValencia()
            Case "Fechas_Valencia"
                compruebaFechas()
            Case "Explo_Canarias"
                CorreccionExplotacionCanarias()
            Case "Fechas_Canarias"
                compruebaFechas()
            Case "Especie_CLMR"
                CorregirEspecieCLMR()

            Case "Especie_CLMS2"
                CorregirEspecieCLMS2()

            Case "Sexo_CLMS2"
                CorregirSexoCLMS2()
        End Select
    End Sub

    Private Sub IslasCanarias()
        Dim convCanarias As Canarias
        convCanarias = New Canarias(Me)
        ' When Convertir returns False, getResultado holds the message that decides which
        ' correction comes next.
        If convCanarias.Convertir(origen) Then
            escribe_mensaje(convCanarias.getResultado, Color.Blue)
        Else
            Dim err As String = convCanarias.getResultado
            escribe_mensaje(err, Color.Red)
            ' Only these two message prefixes change tipoError; any other failure keeps the
            ' previous value, which then decides what Aceptado does.
            If err.StartsWith("Error de fechas") Then
                tipoError = "Fechas_Canarias"
            ElseIf err.StartsWith("Error en la explotación") Then
                tipoError = "Explo_Canarias"
            End If
            ' Called on every failure, including those whose message matched neither prefix.
            genera_controles_andalucia(False)
        End If
    End Sub

    Private Sub CorregirSexoAragon()

        ' The new value is read here, before the combo is removed from the form.
        Dim sNuevoSexo As String = cmbRazas.Text

        Dim archivo As String
        'Corregimos en el fichero origen
        If tipoError.EndsWith("3") Then
            ' Types ending in "3" edit the file that RutaDelLog(origen) returns; the others edit
            ' origen itself. The same test picks the conversion rerun at the end.
            archivo = RutaDelLog(origen)
        Else
            archivo = origen
        End If

        'Escondemos el combo y el botón
        Me.Controls.Remove(cmbRazas)
        ' Each control is removed from both the form and the panel, so it goes whichever of the
        ' two holds it.
        Me.Controls.Remove(Etiqueta)
        Me.Controls.Remove(aceptar)
        GradientPanelXP1.Controls.Remove(cmbRazas)
        GradientPanelXP1.Controls.Remove(Etiqueta)
        GradientPanelXP1.Controls.Remove(aceptar)
        ' Redimensionamos la caja de diálogo
        Me.Width = 226
        ' Update repaints the narrowed form now, before the blocking file work below.
        Me.Update()

        Dim line As String
        Dim linea() As String
        Dim nueva_line As String = ""

        Dim Objet = New StreamReader(archivo)
        ' The rewritten lines go to a sibling .tmp file; an existing file of that name is
        ' overwritten.
        Dim temp = New StreamWriter(archivo + ".tmp")

        Dim tmI = New IO.FileInfo(archivo + ".tmp")
        ' The copy stays hidden while it is written and is set back to Normal before the swap.
        tmI.Attributes = IO.FileAttributes.Hidden

        Dim i As Integer
        Try
        While Not Objet.EndOfStream 'Siempre que no haya llegado al final
            line = Objet.ReadLine()
            linea = line.Split(";")
            ' Every row whose field 10 equals _Sexo exactly is changed, not only the first. A row
            ' with fewer than 11 fields throws and sends control to the Catch.
            If linea(10) = _Sexo Then
                linea(10) = sNuevoSexo
            End If
            nueva_line = ""
            ' The last split piece is never written. For "a;b;" the split gives {"a","b",""}, and
            ' i runs 0 to 1, rebuilding "a;b;". A line without a trailing semicolon would lose its
            ' last field.
            For i = 0 To linea.Length - 2
                nueva_line = nueva_line + linea(i) + ";"
            Next
            temp.WriteLine(nueva_line)
        End While
        Catch
            ' On failure the half-written copy is closed and deleted and the exception rethrown,
            ' so the original file stays as it was. Finally still closes both streams, and closing
            ' the writer a second time has no effect.
            temp.Close()
            System.IO.File.Delete(archivo + ".tmp")
            Throw
        Finally
        Objet.Close() 'cerramos el archivo de lectura
        temp.Close() 'cerramos el archivo de escritura
        End Try
        tmI.Attributes = IO.FileAttributes.Normal
        ' The original is deleted first because Rename throws if the target name already exists.
        System.IO.File.Delete(archivo)
        Rename(archivo + ".tmp", archivo)

        If tipoError.EndsWith("3") Then
            ' The conversion is rerun on the rewritten file, choosing the variant by the same
            ' suffix test as above.
            ConversionAragonLOG(False)
        Else
            ConversionAragon()
        End If

    End Sub

    Private Sub CorregirEspecieAragon()
        ' Read first, because the combo's text is cleared below.
        Dim sNueva As String = cmbRazas.Text
        Dim archivo As String
        'Corregimos en el fichero origen
        If tipoError.EndsWith("3") Then
            archivo = RutaDelLog(origen)
        Else
            archivo = origen
        End If

        'Escondemos el combo y el botón
        Me.Controls.Remove(cmbRazas)
        Me.Controls.Remove(Etiqueta)
        Me.Controls.Remove(aceptar)
        cmbRazas.Text = ""
        GradientPanelXP1.Controls.Remove(cmbRazas)
        GradientPanelXP1.Controls.Remove(Etiqueta)
        GradientPanelXP1.Controls.Remove(aceptar)
        ' Redimensionamos la caja de diálogo
        Me.Width = 226
        Me.Update()

        Dim line As String
        Dim linea() As String
        Dim nueva_line As String = ""

        Dim Objet = New StreamReader(archivo)
        Dim temp = New StreamWriter(archivo + ".tmp")

        Dim tmI = New IO.FileInfo(archivo + ".tmp")
        tmI.Attributes = IO.FileAttributes.Hidden

        Dim i As Integer
        Try
        While Not Objet.EndOfStream 'Siempre que no haya llegado al final
            line = Objet.ReadLine()
            linea = line.Split(";")
            ' Field 5 is compared with _Especie. Rows are rebuilt as in CorregirSexoAragon,
            ' keeping the trailing semicolon and dropping the empty last piece.
            If linea(5) = _Especie Then
                linea(5) = sNueva
            End If
            nueva_line = ""
            For i = 0 To linea.Length - 2
                nueva_line = nueva_line + linea(i) + ";"
            Next
            temp.WriteLine(nueva_line)
        End While
        Catch
            temp.Close()
            System.IO.File.Delete(archivo + ".tmp")
            Throw
        Finally
        Objet.Close() 'cerramos el archivo de lectura
        temp.Close() 'cerramos el archivo de escritura
        End Try
        tmI.Attributes = IO.FileAttributes.Normal
        System.IO.File.Delete(archivo)
        Rename(archivo + ".tmp", archivo)

        If tipoError.EndsWith("3") Then
            ConversionAragonLOG(False)
        Else
            ConversionAragon()
        End If
    End Sub


    ''' <summary>
    ''' Unlike the sex and species routines, this always rewrites origen itself, even when tipoError
    ''' ends in "3"; the suffix only chooses which conversion is rerun.
    ''' </summary>
    Private Sub CorregirRazaAragon()

        Dim sNuevaRaza As String = cmbRazas.Text

        'Escondemos el combo y el botón
        Me.Controls.Remove(cmbRazas)
        Me.Controls.Remove(Etiqueta)
        Me.Controls.Remove(aceptar)
        GradientPanelXP1.Controls.Remove(cmbRazas)
        GradientPanelXP1.Controls.Remove(Etiqueta)
        GradientPanelXP1.Controls.Remove(aceptar)
        ' Redimensionamos la caja de diálogo
        Me.Width = 226
        Me.Update()

        Dim line As String
        Dim linea() As String
        Dim nueva_line As String = ""

        Dim Objet = New StreamReader(origen)
        Dim temp = New StreamWriter(origen + ".tmp")

        Dim tmI = New IO.FileInfo(origen + ".tmp")
        tmI.Attributes = IO.FileAttributes.Hidden

        Dim i As Integer
        Try
        While Not Objet.EndOfStream 'Siempre que no haya llegado al final
            line = Objet.ReadLine()
            linea = line.Split(";")
            ' Field 6 is compared with _RazaAntigua, and every matching row is given the new
            ' breed.
            If linea(6) = _RazaAntigua Then
                linea(6) = sNuevaRaza
            End If
            nueva_line = ""
            For i = 0 To linea.Length - 2
                nueva_line = nueva_line + linea(i) + ";"
            Next
            temp.WriteLine(nueva_line)
        End While
        Catch
            temp.Close()
            System.IO.File.Delete(origen + ".tmp")
            Throw
        Finally
        Objet.Close() 'cerramos el archivo de lectura
        temp.Close() 'cerramos el archivo de escritura
        End Try
        tmI.Attributes = IO.FileAttributes.Normal
        System.IO.File.Delete(origen)
        Rename(origen + ".tmp", origen)

        If tipoError.EndsWith("3") Then
            ConversionAragonLOG(False)
        Else
            ConversionAragon()
        End If

    End Sub

End Class

' Runs the form's many file conversions on the shared source path origen and reports each outcome
' with escribe_mensaje, blue for success and red for failure. Each routine builds a fresh
' converter bound to the form, calls one method on origen, and then colours the returned text by a
' Boolean result or by its wording. Several routines sort a failure message by prefix or keyword
' into the shared field tipoError and then call genera_controles_andalucia(False). The Corregir
' routines rewrite origen line by line through a hidden ".tmp" file using values from the form's
' controls, replace the original, clear tipoError and rerun the conversion that failed.
Imports System.IO
Imports LybraVb
Imports System.Data.OleDb

Partial Public Class conversiones
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' The converter gets origen twice, at construction and in Convertir_CSV. The Boolean result
    ''' only picks the colour, and the getResultado text is shown in either case.
    ''' </summary>
    Private Sub AragonInspeccion()
        Dim convAragonI As New Aragon_Inspeccion(Me, origen)
        If convAragonI.Convertir_CSV(origen) Then
            Me.escribe_mensaje(convAragonI.getResultado, Color.Blue)
        Else
            Me.escribe_mensaje(convAragonI.getResultado, Color.Red)
        End If
    End Sub
    ''' <summary>
    ''' JALDEVIO takes origen in its constructor, so convertir needs no argument. getResultado
    ''' supplies the message and the Boolean supplies its colour.
    ''' </summary>
    Private Sub cJaldevio()
        Dim convJaldevio As New JALDEVIO(Me, origen)
        If convJaldevio.convertir() Then
            Me.escribe_mensaje(convJaldevio.getResultado, Color.Blue)
        Else
            Me.escribe_mensaje(convJaldevio.getResultado, Color.Red)
        End If
    End Sub
    ''' <summary>
    ''' Same flow as cJaldevio, but with the JALDEVIO3 class.
    ''' </summary>
    Private Sub cJaldevio3()
        Dim convJaldevio3 As New JALDEVIO3(Me, origen)
        If convJaldevio3.convertir() Then
            Me.escribe_mensaje(convJaldevio3.getResultado, Color.Blue)
        Else
            Me.escribe_mensaje(convJaldevio3.getResultado, Color.Red)
        End If
    End Sub

    ''' <summary>
    ''' The message is read from the converter's toString after Conversion has run on origen.
    ''' </summary>
    Private Sub OvGardenix()
        Dim convGardenix As New OvinoGardenix(Me)
        If convGardenix.Conversion(origen) Then
            Me.escribe_mensaje(convGardenix.toString(), Color.Blue)
        Else
            Me.escribe_mensaje(convGardenix.toString(), Color.Blue)
        End If
    End Sub

    ''' <summary>
    ''' Uses the same converter class as OvGardenix but runs Faltas. The next routine does the same
    ''' with Partos.
    ''' </summary>
    Private Sub OvGardenixFaltas()
        Dim convGardenixFaltas As New OvinoGardenix(Me)
        If convGardenixFaltas.Faltas(origen) Then
            Me.escribe_mensaje(convGardenixFaltas.toString(), Color.Blue)
        Else
            Me.escribe_mensaje(convGardenixFaltas.toString(), Color.Blue)
        End If
    End Sub

    Private Sub OvGardenixPartos()
        Dim convGardenixPartos As New OvinoGardenix(Me)
        If convGardenixPartos.Partos(origen) Then
            Me.escribe_mensaje(convGardenixPartos.toString(), Color.Blue)
        Else
            Me.escribe_mensaje(convGardenixPartos.toString(), Color.Blue)
        End If
    End Sub

    ''' <summary>
    ''' On failure the message prefix selects a correction code. For example, "Error en la raza ...
    ''' Caprino" upper-cases to a string ending in CAPRINO, which gives Raza_ValenciaC. tipoError is
    ''' not reset here, so the check below also sees any value it already held.
    ''' </summary>
    Private Sub RIIAOC()
        Dim convRIIAOC As New RIIAOC(Me)
        If convRIIAOC.Convertir(origen) Then
            Me.escribe_mensaje(convRIIAOC.getResultado, Color.Blue)
        Else
            Dim errorCreado As String = convRIIAOC.getResultado
            Me.escribe_mensaje(errorCreado, Color.Red)
            ' StartsWith is case-sensitive, so only these exact prefixes are recognised. The OVINO
            ' and CAPRINO endings are compared after ToUpper.
            If errorCreado.StartsWith("Error en la raza") Then
                If errorCreado.ToUpper.EndsWith("OVINO") Then
                    tipoError = "Raza_ValenciaO"
                ElseIf errorCreado.ToUpper.EndsWith("CAPRINO") Then
                    tipoError = "Raza_ValenciaC"
                End If
            ElseIf errorCreado.StartsWith("Error en la explotación.") Then
                tipoError = "Explo_Valencia"
            ElseIf errorCreado.StartsWith("Error de fechas") Then
                tipoError = "Fechas_Valencia"
            End If
            ' genera_controles_andalucia runs only when tipoError is non-empty. A failure with an
            ' unrecognised message therefore only writes the red text.
            If tipoError <> "" Then
                Me.genera_controles_andalucia(False)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Same classification as RIIAOC, but the conversion runs through Convertir2.
    ''' </summary>
    Private Sub RIIAOC2()
        Dim convRIIAOC As New RIIAOC(Me)
        If convRIIAOC.Convertir2(origen) Then
            Me.escribe_mensaje(convRIIAOC.getResultado, Color.Blue)
        Else
            Dim errorCreado As String = convRIIAOC.getResultado
            Me.escribe_mensaje(errorCreado, Color.Red)
            If errorCreado.StartsWith("Error en la raza") Then
                If errorCreado.ToUpper.EndsWith("OVINO") Then
                    tipoError = "Raza_ValenciaO"
                ElseIf errorCreado.ToUpper.EndsWith("CAPRINO") Then
                    tipoError = "Raza_ValenciaC"
                End If
            ElseIf errorCreado.StartsWith("Error en la explotación.") Then
                tipoError = "Explo_Valencia"
            ElseIf errorCreado.StartsWith("Error de fechas") Then
                tipoError = "Fechas_Valencia"
            End If
            If tipoError <> "" Then
                Me.genera_controles_andalucia(False)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Generar is called for its effect alone, and this routine writes no message of its own.
    ''' </summary>
    Private Sub SATGarbetix()
        Dim convGarbetix As New Garbetix(Me)
        convGarbetix.Generar(origen)
    End Sub
    ''' <summary>
    ''' The text returned by LibroAssaf is always shown in blue, so success and failure differ only
    ''' in wording.
    ''' </summary>
    Private Sub LAssaf()
        Dim convAssaf As New Assaf(Me)
        Me.escribe_mensaje(convAssaf.LibroAssaf(origen), Color.Blue)
    End Sub
    Private Sub AgrWelrato2()
        Dim agrupa2 As New AgrupacionWELRATO2(Me)
        Me.escribe_mensaje(agrupa2.Convertir(origen), Color.Blue)
    End Sub

    ''' <summary>
    ''' Whatever text CreaXLS returns is shown in blue.
    ''' </summary>
    Private Sub ConvBrilator()
        Dim Nute As New Brilator(Me)
        Me.escribe_mensaje(Nute.CreaXLS(origen), Color.Blue)
    End Sub
    Private Sub ConvVALVILIA()
        Dim Valvilia As New VALVILIA(Me)
        Me.escribe_mensaje(Valvilia.Convertir(origen), Color.Blue)
    End Sub
    ''' <summary>
    ''' Uses the same class as ConvVALVILIA but calls ConvertirNuevo.
    ''' </summary>
    Private Sub ConvVALVILIA2()
        Dim Valvilia2 As New VALVILIA(Me)
        Me.escribe_mensaje(Valvilia2.ConvertirNuevo(origen), Color.Blue)
    End Sub
    ''' <summary>
    ''' Only Convertir sits inside the Try, so an exception from the constructor reaches the caller.
    ''' An exception from Convertir is shown in red. The Meldedor2, Meldedor3 and NUEVO routines
    ''' below repeat this shape with their own classes.
    ''' </summary>
    Private Sub ConvMeldedor()
        Dim Meldedor As New Meldedor(Me)
        Try
            Me.escribe_mensaje(Meldedor.Convertir(origen), Color.Blue)
        Catch ex As Exception
            Me.escribe_mensaje(ex.Message, Color.Red)
        End Try
    End Sub
    Private Sub ConvMeldedor2()
        Dim Meldedor2 As New Meldedor2(Me)
        Try
            Me.escribe_mensaje(Meldedor2.Convertir(origen), Color.Blue)
        Catch ex As Exception
            Me.escribe_mensaje(ex.Message, Color.Red)
        End Try
    End Sub
    Private Sub ConvMeldedor3()
        Dim Meldedor3 As New Meldedor3(Me)
        Try
            Me.escribe_mensaje(Meldedor3.Convertir(origen), Color.Blue)
        Catch ex As Exception
            Me.escribe_mensaje(ex.Message, Color.Red)
        End Try
    End Sub

    Private Sub ConvMeldedorNUEVO()
        Dim Meldedor_ As New Meldedor_NUEVO(Me)
        Try
            Me.escribe_mensaje(Meldedor_.Convertir(origen), Color.Blue)
        Catch ex As Exception
            Me.escribe_mensaje(ex.Message, Color.Red)
        End Try
    End Sub

    Private Sub ConvMeldedorNUEVO2()
        Dim Meldedor_2 As New Meldedor_NUEVO2(Me)
        Try
            Me.escribe_mensaje(Meldedor_2.Convertir(origen), Color.Blue)
        Catch ex As Exception
            Me.escribe_mensaje(ex.Message, Color.Red)
        End Try
    End Sub

    Private Sub ConvMeldedorNUEVO4()
        Dim Meldedor_4 As New Meldedor_NUEVO4(Me)
        Try
            Me.escribe_mensaje(Meldedor_4.Convertir(origen), Color.Blue)
        Catch ex As Exception
            Me.escribe_mensaje(ex.Message, Color.Red)
        End Try
    End Sub


    ''' <summary>
    ''' Any value returned by Convertir is discarded, and no message is written here.
    ''' </summary>
    Private Sub AgrWelrato()
        Dim Agrupa As New AgrupacionWELRATO(Me)
        Agrupa.Convertir(origen)
    End Sub
    ''' <summary>
    ''' There is no Try here, so an exception from AdaptarFichero reaches the caller.
    ''' ISAGRIRG_Corderos makes the same call but catches the exception and shows it with an
    ''' "ERROR:" prefix.
    ''' </summary>
    Private Sub ISAGRIRG()
        Dim LeerIsagrip As New IsagriMelnoZo(Me)
        Me.escribe_mensaje(LeerIsagrip.AdaptarFichero(origen), Color.Blue)


    End Sub
    Private Sub ISAGRIRG_Corderos()
        Dim LeerIsagrip As New IsagriMelnoZo(Me)
        Try
            Me.escribe_mensaje(LeerIsagrip.AdaptarFichero(origen), Color.Blue)
        Catch ex As Exception
            Me.escribe_mensaje("ERROR:" & ex.Message, Color.Red)
        End Try


    End Sub
    ''' <summary>
    ''' Both the constructor and FicheroSangrado run inside the Try, so a failure in either one is
    ''' reported.
    ''' </summary>
    Private Sub DorratorSangrado()
        Try
            Dim Dorrator As New Dorrator(Me)
            Me.escribe_mensaje(Dorrator.FicheroSangrado(origen), Color.Blue)
        Catch ex As Exception
            ' Every exception is written to the message area; only crotal errors set the crotal
            ' correction and open its controls.
            Me.escribe_mensaje(ex.Message, Color.Red)
            If ex.Message.StartsWith("Error de crotal") Then
                Me.tipoError = "Crotal_dorratorSangrado"
                Me.genera_controles_andalucia(False)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' This routine and the next three each build a new instance of the same converter class. They
    ''' differ only in which method they run on origen, and each shows the returned text in blue.
    ''' </summary>
    Private Sub PariderasDeLaval()
        Dim convDeLaval As New deLaval(Me)
        Me.escribe_mensaje(convDeLaval.ConvertirParideras(origen), Color.Blue)
    End Sub

    Private Sub NuevosDeLaval()
        Dim convDeLaval As New deLaval(Me)
        Me.escribe_mensaje(convDeLaval.NuevosAnimales(origen), Color.Blue)
    End Sub
    Private Sub DeLavalNuevosYParideras()
        Dim convDeLaval As New deLaval(Me)
        Me.escribe_mensaje(convDeLaval.NuevosAnimales_Y_Parideras(origen), Color.Blue)
    End Sub
    Private Sub DeLaval_Bajas()
        Dim convDeLaval As New deLaval(Me)
        Me.escribe_mensaje(convDeLaval.Bajas(origen), Color.Blue)
    End Sub
    ''' <summary>
    ''' CrearArchivo runs on origen, and this routine writes no message.
    ''' </summary>
    Private Sub Aragon_Recenso()
        Dim convAragonCenso As New AragonRecenso(Me)
        convAragonCenso.CrearArchivo(origen)
    End Sub
    ''' <summary>
    ''' A message is written only when Convertir returns True, and a False result leaves the message
    ''' area unchanged.
    ''' </summary>
    Private Sub Valtatix()
        Dim convValtatix As New ValtaTix(Me, origen)
        If convValtatix.Convertir() Then
            Me.escribe_mensaje(convValtatix.ToString, Color.Blue)
        End If
    End Sub
    ''' <summary>
    ''' The input path is origen unless the converter list holds an item whose text is exactly
    ''' "Aragón (Id. Oficial)". In that case the path comes from RutaDelLog(origen). The Boolean
    ''' from NuevoAnimalesPresentes picks the colour of the getMensaje text.
    ''' </summary>
    Private Sub AragonPresentes()
        Dim convAragonP As New convAragon(Me)
        Dim colorMensaje As Color
        Dim logTxt As String = origen
        ' The comparison is on the whole item text and is exact, and Exit For stops at the first
        ' match.
        For Each item As ListViewItem In Me.L_conversores.Items
            If item.Text = "Aragón (Id. Oficial)" Then
                logTxt = RutaDelLog(origen)
                Exit For
            End If
        Next
        If convAragonP.NuevoAnimalesPresentes(logTxt) Then
            colorMensaje = Color.Blue
        Else
            colorMensaje = Color.Red
        End If
        Me.escribe_mensaje(convAragonP.getMensaje, colorMensaje)
    End Sub
    ''' <summary>
    ''' Chooses the path the same way as AragonPresentes, but runs ListaPerdidas.
    ''' </summary>
    Private Sub AragonPerdidas()
        Dim convAragonP As New convAragon(Me)
        Dim colorMensaje As Color
        Dim logTxt As String = origen
        For Each item As ListViewItem In Me.L_conversores.Items
            If item.Text = "Aragón (Id. Oficial)" Then
                logTxt = RutaDelLog(origen)
                Exit For
            End If
        Next
        If convAragonP.ListaPerdidas(logTxt) Then
            colorMensaje = Color.Blue
        Else
            colorMensaje = Color.Red
        End If
        Me.escribe_mensaje(convAragonP.getMensaje, colorMensaje)
    End Sub
    ''' <summary>
    ''' Works on origen directly, with no log-path lookup and no message.
    ''' </summary>
    Private Sub AragonPresentes2()
        Dim convAragonP As New convAragon(Me)
        convAragonP.AnimalesPresentes(origen)
    End Sub

    Private Sub ContinuaAragon()
        Dim convAragonContinua As New convAragonContinua(Me)
        Me.escribe_mensaje(convAragonContinua.CrearFicheroAragon(origen), Color.Blue)
    End Sub
    Private Sub FomentoAgricola()
        ' A failure while building or running ZenleRel is reported in red rather than thrown.
        Try
            Dim ZenleRel As New ZenleRel(Me)
            escribe_mensaje(ZenleRel.Convertir(origen), Color.Blue)
        Catch ex As Exception
            escribe_mensaje(ex.Message, Color.Red)
        End Try
    End Sub

    ''' <summary>
    ''' Only exceptions are reported, in red. A successful SoloFicheroBajasCorderos writes nothing
    ''' here.
    ''' </summary>
    Private Sub GarsanorBajaCorderos()
        Dim convGarsanor As New Garsanor(Me)
        Try

            convGarsanor.SoloFicheroBajasCorderos(origen)
        Catch ex As Exception
            Me.escribe_mensaje(ex.Message, Color.Red)
        End Try
    End Sub
    ''' <summary>
    ''' Success is recognised by a result ending in "tareas.". Any other result is split on ";", the
    ''' first part is shown in blue, and the rest is listed one per line in a critical message box.
    ''' For example, "A;101;205" shows "A" and a box listing 101 and 205.
    ''' </summary>
    Private Sub Garsanor()
        Try
            Dim convGarsanor As New Garsanor(Me)
            Dim mensajeFinal As String = convGarsanor.Convertir(origen)
            If Not mensajeFinal.EndsWith("tareas.") Then
                Dim hayError As Boolean = True
                Dim arError() As String = mensajeFinal.Split(";")
                Me.escribe_mensaje(arError(0), Color.Blue)
                Dim mensaje As String = "Los siguientes números corresponden a animales con más de 4 crías:"
                ' If the result has no ";", arError has one element, this loop runs zero times,
                ' and the box shows only the heading line.
                For i As Integer = 1 To arError.Length - 1
                    mensaje = mensaje & vbNewLine & arError(i)
                Next
                MsgBox(mensaje, MsgBoxStyle.Critical, "ERROR")
            Else
                Me.escribe_mensaje(mensajeFinal, Color.Blue)
            End If

        Catch ex As Exception
            Me.escribe_mensaje(ex.Message, Color.Red)
            ' An exception whose message contains BAJA, in any case, sets GarsanorCausaMuerte and
            ' calls genera_controles_andalucia.
            If ex.Message.ToUpper.Contains("BAJA") Then
                tipoError = "GarsanorCausaMuerte"
                Me.genera_controles_andalucia(False)
            End If
        End Try
    End Sub
    ''' <summary>
    ''' Tarea 0, 1 or 2 runs Sangres, Censos or Perdidas. Any other value leaves resultado False, so
    ''' the converter's ToString is shown in red without any of the three running.
    ''' </summary>
    Private Sub TareasAlnoza(ByVal Tarea As Integer)
        Dim convAlnoza As New Alnoza(Me, origen)
        Dim resultado As Boolean
        Select Case Tarea
            Case 0
                resultado = convAlnoza.Sangres
            Case 1
                resultado = convAlnoza.Censos
            Case 2
                resultado = convAlnoza.Perdidas
        End Select
        If resultado Then
            Me.escribe_mensaje(convAlnoza.ToString, Color.Blue)
        Else
            Me.escribe_mensaje(convAlnoza.ToString, Color.Red)
        End If
    End Sub
    ''' <summary>
    ''' Success means the result starts with "FICHERO TERMINADO", ignoring case. A failure
    ''' mentioning MARCA sets Explo_MelteNex, and CorregirExploCalSerrat later reruns this routine
    ''' after rewriting the file.
    ''' </summary>
    Private Sub SaneamientoCalPrivarel()
        Dim convCalPrivarel As New CalPrivarel(Me)
        Dim erroresEncontrados As String = convCalPrivarel.Convertir(origen)
        If erroresEncontrados.ToUpper.StartsWith("FICHERO TERMINADO") Then
            Me.escribe_mensaje(erroresEncontrados, Color.Blue)
        Else
            Me.escribe_mensaje(erroresEncontrados, Color.Red)
            If erroresEncontrados.ToUpper.Contains("MARCA") Then
                tipoError = "Explo_MelteNex"
                Me.genera_controles_andalucia(False)
            End If
        End If

    End Sub

    ''' <summary>
    ''' The replacement explotación value is read from txtDNI before its controls are removed. Every
    ''' line whose third field equals varios._Explotacion then gets that value.
    ''' </summary>
    Private Sub CorregirExploCalSerrat()
        Dim exploCal As String = txtDNI.Text
        ' The controls are removed from both the form and the panel so that whichever container
        ' holds them releases them. ControlCollection.Remove does nothing for a control it does
        ' not contain.
        Me.Controls.Remove(txtDNI)
        Me.Controls.Remove(Etiqueta)
        Me.Controls.Remove(aceptar)
        GradientPanelXP1.Controls.Remove(txtDNI)
        GradientPanelXP1.Controls.Remove(Etiqueta)
        GradientPanelXP1.Controls.Remove(aceptar)
        Me.Width = 226
        Me.Update()
        Dim sr As New StreamReader(origen)
        Dim sw As New StreamWriter(origen & ".tmp")
        ' The StreamWriter has already created the .tmp file, so its attributes can be set here.
        Dim fic As New FileInfo(origen & ".tmp")
        fic.Attributes = FileAttributes.Hidden
        Dim sCadena As String
        Dim sArray() As String
        Try
        Do Until sr.EndOfStream
            Dim StringNuevo As String
            sCadena = sr.ReadLine
            sArray = sCadena.Split(";")
            ' A line with fewer than three fields throws IndexOutOfRangeException here. The Catch
            ' below then deletes the temporary file and rethrows, which leaves origen untouched.
            If sArray(2) = varios._Explotacion Then
                sArray(2) = exploCal
            End If
            StringNuevo = ""
            ' Stopping at Length - 2 drops the last split element and ends every kept field with
            ' ";". For example, "a;b;c;" is rewritten unchanged, while "a;b;c" becomes "a;b;".
            For i As Integer = 0 To sArray.Length - 2
                StringNuevo = StringNuevo & sArray(i) & ";"
            Next
            sw.WriteLine(StringNuevo)
        Loop
        Catch
            sw.Close()
            sr.Close()
            File.Delete(origen & ".tmp")
            Throw
        End Try
        sw.Close()
        sr.Close()
        sw.Dispose()
        sr.Dispose()
        ' The original is deleted first so that Rename can move the temporary file to its name.
        ' The hidden attribute is cleared so the replacement is a normal file.
        File.Delete(origen)
        fic.Attributes = FileAttributes.Normal
        Rename(origen & ".tmp", origen)
        Me.escribe_mensaje("Fichero corregido." & vbNewLine & "Se va a reiniciar el proceso...", Color.Blue)
        ' tipoError is cleared before the rerun, so SaneamientoCalPrivarel starts with no pending
        ' correction and may set one again.
        tipoError = ""
        Me.SaneamientoCalPrivarel()
    End Sub

    Private Sub continuaSinDuplicados()
        Dim convSinDuplicados As New EliminarDuplicados(Me)
        escribe_mensaje(convSinDuplicados.QuitaDuplicados(origen), Color.Blue)
    End Sub
    ''' <summary>
    ''' Success means the upper-cased result starts with "EL PROCESO HA ". Otherwise the keywords
    ''' are tested in order, so a message containing both "raza" and "fecha" gives Raza_MG. The
    ''' keyword tests are case-sensitive, and genera_controles_andalucia runs on every failure.
    ''' </summary>
    Private Sub MadridGenotipado()
        Dim mGen As New MadridGENOTIPADO(Me)
        Dim Mensaje As String = mGen.GenerarFichero(origen)
        If Mensaje.ToUpper.StartsWith("EL PROCESO HA ") Then
            Me.escribe_mensaje(Mensaje, Color.Blue)
        Else
            Me.escribe_mensaje(Mensaje, Color.Red)
            If Mensaje.Contains("explotación") Then
                tipoError = "Explo_MG"
            ElseIf Mensaje.Contains("raza") Then
                tipoError = "Raza_MG"
            ElseIf Mensaje.Contains("fecha") Then
                tipoError = "Fechas_MG"
            ElseIf Mensaje.Contains("sexo") Then
                tipoError = "Sexo_MG"
            ElseIf Mensaje.Contains("especie") Then
                tipoError = "Especie_MG"
            End If
            Me.genera_controles_andalucia(False)
        End If
    End Sub

    ''' <summary>
    ''' Same as MadridGenotipado, except that a raza error is split by "ovina" or "caprina". A raza
    ''' message containing neither word leaves tipoError as it was.
    ''' </summary>
    Private Sub Extremadura()
        Dim convExtre As New Extremadura(Me)
        Dim Mensaje As String = convExtre.CrearFichero(origen)
        If Mensaje.ToUpper.StartsWith("EL PROCESO HA ") Then
            Me.escribe_mensaje(Mensaje, Color.Blue)
        Else
            Me.escribe_mensaje(Mensaje, Color.Red)
            If Mensaje.Contains("explotación") Then
                tipoError = "Explo_EXT"
            ElseIf Mensaje.Contains("raza") Then
                If Mensaje.Contains("ovina") Then
                    tipoError = "Raza_EXTO"
                ElseIf Mensaje.Contains("caprina") Then
                    tipoError = "Raza_EXTC"
                End If
            ElseIf Mensaje.Contains("fecha") Then
                tipoError = "Fechas_EXT"
            ElseIf Mensaje.Contains("sexo") Then
                tipoError = "Sexo_EXT"
            ElseIf Mensaje.Contains("especie") Then
                tipoError = "Especie_EXT"
            End If
            Me.genera_controles_andalucia(False)
        End If
    End Sub
    ''' <summary>
    ''' Same classification as Extremadura, using the Extremadura2 class.
    ''' </summary>
    Private Sub Extremadura2()
        Dim convExtre As New Extremadura2(Me)
        Dim Mensaje As String = convExtre.CrearFichero(origen)
        If Mensaje.ToUpper.StartsWith("EL PROCESO HA ") Then
            Me.escribe_mensaje(Mensaje, Color.Blue)
        Else
            Me.escribe_mensaje(Mensaje, Color.Red)
            If Mensaje.Contains("explotación") Then
                tipoError = "Explo_EXT"
            ElseIf Mensaje.Contains("raza") Then
                If Mensaje.Contains("ovina") Then
                    tipoError = "Raza_EXTO"
                ElseIf Mensaje.Contains("caprina") Then
                    tipoError = "Raza_EXTC"
                End If
            ElseIf Mensaje.Contains("fecha") Then
                tipoError = "Fechas_EXT"
            ElseIf Mensaje.Contains("sexo") Then
                tipoError = "Sexo_EXT"
            ElseIf Mensaje.Contains("especie") Then
                tipoError = "Especie_EXT"
            End If
            Me.genera_controles_andalucia(False)
        End If
    End Sub
    ''' <summary>
    ''' Success needs the exact, case-sensitive prefix "El proceso ha finalizado con éxito". Only a
    ''' failure containing "fecha" sets a correction code and calls genera_controles_andalucia.
    ''' </summary>
    Private Sub Extremadura_Cebadero()
        Me.Cursor = Cursors.WaitCursor
        Dim convExtre As New Extremadura2(Me)
        Dim Mensaje As String = convExtre.CrearFicheroCebadero(origen)
        If Mensaje.StartsWith("El proceso ha finalizado con éxito") Then
            Me.escribe_mensaje(Mensaje, Color.Blue)
        Else
            Me.escribe_mensaje(Mensaje, Color.Red)
            If Mensaje.Contains("fecha") Then
                tipoError = "Fechas_EXT_Cebadero"
                Me.genera_controles_andalucia(False)
            End If
        End If
        Me.Cursor = Cursors.Default
    End Sub

    ''' <summary>
    ''' Uses the same keyword order and ovina/caprina split as Extremadura, with _MR codes.
    ''' CorregirFechasMadridRIIA reruns this routine after a date correction.
    ''' </summary>
    Private Sub MadridRIIA()
        Dim mRiia As New MadridRIIA(Me)
        Dim Mensaje As String = mRiia.GenerarFichero(origen)
        If Mensaje.ToUpper.StartsWith("EL PROCESO HA ") Then
            Me.escribe_mensaje(Mensaje, Color.Blue)
        Else
            Me.escribe_mensaje(Mensaje, Color.Red)
            If Mensaje.Contains("explotación") Then
                tipoError = "Explo_MR"
            ElseIf Mensaje.Contains("raza") Then
                If Mensaje.Contains("ovina") Then
                    tipoError = "Raza_MRO"
                ElseIf Mensaje.Contains("caprina") Then
                    tipoError = "Raza_MRC"
                End If
            ElseIf Mensaje.Contains("fecha") Then
                tipoError = "Fechas_MR"
            ElseIf Mensaje.Contains("sexo") Then
                tipoError = "Sexo_MR"
            ElseIf Mensaje.Contains("especie") Then
                tipoError = "Especie_MR"
            End If
            Me.genera_controles_andalucia(False)
        End If
    End Sub
    ''' <summary>
    ''' Rewrites origen, replacing the dates in fields 1 and 6 on each line where both still equal
    ''' the stored varios._FechaIde and varios._FechaNac. The new dates come from the two date
    ''' pickers, and the conversion is then rerun.
    ''' </summary>
    Private Sub CorregirFechasMadridRIIA()
        Dim sr As New StreamReader(origen)
        Dim sw As New StreamWriter(origen & ".tmp")
        Dim fic As New FileInfo(origen & ".tmp")
        fic.Attributes = FileAttributes.Hidden
        Try
        Do Until sr.EndOfStream
            Dim sArray() As String = sr.ReadLine.Split(";")
            Dim StringNuevo As String = ""
            Dim i As Integer = 0
            ' And evaluates both sides, so sArray(6) is indexed even when field 1 differs. A line
            ' with fewer than seven fields throws, and the Catch then removes the temporary file.
            If sArray(1) = varios._FechaIde And sArray(6) = varios._FechaNac Then
                ' Only the date part of each picker is written, as short date text.
                sArray(1) = dtpIde.Value.ToShortDateString()
                sArray(6) = dtpNac.Value.ToShortDateString()
            End If
            ' As in CorregirExploCalSerrat, the element after the last ";" is dropped and each
            ' kept field is written with a trailing ";".
            For i = 0 To sArray.Length - 2
                StringNuevo = StringNuevo & sArray(i) & ";"

            Next
            sw.WriteLine(StringNuevo)
        Loop
        Catch
            sr.Close()
            sw.Close()
            File.Delete(origen & ".tmp")
            Throw
        End Try
        sr.Close()
        sw.Close()
        ' The original is deleted before the rename, and tipoError is cleared before MadridRIIA
        ' reruns, so a new failure can set a new code.
        File.Delete(origen)
        fic.Attributes = FileAttributes.Normal
        Rename(origen & ".tmp", origen)
        tipoError = ""
        Me.escribe_mensaje("El archivo ha sido corregido. Se va a iniciar el proceso de nuevo...", Color.Blue)
        Me.MadridRIIA()
    End Sub

    ''' <summary>
    ''' Same rewrite as CorregirFechasMadridRIIA, but the dates sit in fields 2 and 9 and
    ''' MadridGenotipado is rerun. A line with fewer than ten fields throws, and the Catch then
    ''' removes the temporary file.
    ''' </summary>
    Private Sub CorregirFechasMadridGenotipado()
        Dim sr As New StreamReader(origen)
        Dim sw As New StreamWriter(origen & ".tmp")
        Dim fic As New FileInfo(origen & ".tmp")
        fic.Attributes = FileAttributes.Hidden
        Try
        Do Until sr.EndOfStream
            Dim sArray() As String = sr.ReadLine.Split(";")
            Dim StringNuevo As String = ""
            Dim i As Integer = 0
            If sArray(2) = varios._FechaIde And sArray(9) = varios._FechaNac Then
                sArray(2) = dtpIde.Value.ToShortDateString()
                sArray(9) = dtpNac.Value.ToShortDateString()
            End If
            For i = 0 To sArray.Length - 2
                StringNuevo = StringNuevo & sArray(i) & ";"

            Next
            sw.WriteLine(StringNuevo)
        Loop
        Catch
            sr.Close()
            sw.Close()
            File.Delete(origen & ".tmp")
            Throw
        End Try
        sr.Close()
        sw.Close()
        File.Delete(origen)
        fic.Attributes = FileAttributes.Normal
        Rename(origen & ".tmp", origen)
        tipoError = ""
        Me.escribe_mensaje("El archivo ha sido corregido. Se va a iniciar el proceso de nuevo...", Color.Blue)
        Me.MadridGenotipado()

    End Sub

    ''' <summary>
    ''' Success means the result starts with "El proceso". Otherwise the keywords are tested in this
    ''' order: CIF, explotación, raza, fecha, identificación. For example, a message naming both a
    ''' CIF and a fecha gives DNI_CyL.
    ''' </summary>
    Private Sub CYL()
        Dim alerta As String = ""
        Dim crearCyL As New ConversionesCYL(Me)
        alerta = crearCyL.GenerarXML(origen)
        If alerta.StartsWith("El proceso") Then
            escribe_mensaje(alerta, Color.Blue)
        Else
            escribe_mensaje(alerta, Color.Red)
            If alerta.Contains("CIF") Then
                tipoError = "DNI_CyL"
            ElseIf alerta.Contains("explotación") Then
                tipoError = "Explo_CyL"
            ElseIf alerta.Contains("raza") Then
                tipoError = "Raza_CyL"
            ElseIf alerta.Contains("fecha") Then
                tipoError = "Fechas_CyL"
            ElseIf alerta.Contains("identificación") Then
                tipoError = "TipoID_CyL"
            End If
            Me.genera_controles_andalucia(False)
        End If

    End Sub
    ''' <summary>
    ''' When esLog is True the XML is built from RutaDelLog(origen) rather than origen. The failure
    ''' classification is the same as in CYL.
    ''' </summary>
    Private Sub CYL_Cebaderos(ByVal esLog As Boolean)
        Dim alerta As String = ""
        Dim crearCyL As New ConversionesCYL(Me)
        Dim fichero As String = origen
        If esLog Then
            fichero = RutaDelLog(origen)
        End If
        alerta = crearCyL.GenerarXML_Cebadero(fichero)
        If alerta.StartsWith("El proceso") Then
            escribe_mensaje(alerta, Color.Blue)
        Else
            escribe_mensaje(alerta, Color.Red)
            If alerta.Contains("CIF") Then
                tipoError = "DNI_CyL"
            ElseIf alerta.Contains("explotación") Then
                tipoError = "Explo_CyL"
            ElseIf alerta.Contains("raza") Then
                tipoError = "Raza_CyL"
            ElseIf alerta.Contains("fecha") Then
                tipoError = "Fechas_CyL"
            ElseIf alerta.Contains("identificación") Then
                tipoError = "TipoID_CyL"
            End If
            Me.genera_controles_andalucia(False)
        End If

    End Sub
    ''' <summary>
    ''' The returned text is shown in blue whatever it says, and OrdeñoGalnetia below does the same
    ''' with the OrdenoGalnetia class.
    ''' </summary>
    Private Sub OrdeñoGalnetiaSoloOrdeños()
        Dim alerta As String = ""
        Dim Ordenocovap As New OrdenoGalnetiaSoloOrd(Me)
        alerta = Ordenocovap.GenerarFichero(origen)
        escribe_mensaje(alerta, Color.Blue)
    End Sub
    Private Sub OrdeñoGalnetia()
        Dim alerta As String = ""
        Dim Ordenocovap As New OrdenoGalnetia(Me)
        alerta = Ordenocovap.GenerarFichero(origen)
        escribe_mensaje(alerta, Color.Blue)
    End Sub

    ''' <summary>
    ''' The wait cursor covers the conversion. On failure, "fecha" is tested before the raza checks,
    ''' so a message with both gives Fechas_and.
    ''' </summary>
    Private Sub Andalucia()
        Dim reg_exp As New reg_ex
        Cursor = Cursors.WaitCursor
        Dim alerta As String = ""
        Dim crearAndalucia As New ConversionAndalucia(Me)
        alerta = crearAndalucia.GenerarFichero(origen)
        If alerta.StartsWith("El proceso") Then
            escribe_mensaje(alerta, Color.Blue)
        Else
            escribe_mensaje(alerta, Color.Red)
            If alerta.Contains("CIF") Then
                tipoError = "DNI_and"
            ElseIf alerta.Contains("explotación") Then
                tipoError = "Explo_and"
            ElseIf alerta.Contains("fecha") Then
                tipoError = "Fechas_and"
            ElseIf alerta.ToLower.Contains("raza ovina") Then
                tipoError = "Razas_ANDAO"
            ElseIf alerta.ToLower.Contains("raza caprina") Then
                tipoError = "Razas_ANDAC"
            End If
            Me.genera_controles_andalucia(False)
        End If
        Cursor = Cursors.Default
    End Sub

    ''' <summary>
    ''' Every typed character is replaced with Chr(0), so typing adds no text to the control that
    ''' handles this event.
    ''' </summary>
    Private Sub KeyCombo(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs)
        e.KeyChar = Chr(0)
    End Sub

    ''' <summary>
    ''' Enter (Chr(13)) calls Aceptado, and every other key passes through unchanged.
    ''' </summary>
    Private Sub txtDNIKeypress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs)
        If e.KeyChar = Chr(13) Then
            Me.Aceptado()
        End If
    End Sub
End Class

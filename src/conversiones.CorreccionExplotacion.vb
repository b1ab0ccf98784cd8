' Corrects records in the semicolon-delimited file named by origen after a conversion has stopped
' on a wrong holding number, wrong dates or a mismatched breed code, and then restarts that
' conversion. The shared field tipoError decides both which column layout is edited and which
' conversion routine runs afterwards. For that reason each branch clears it only once it has been
' read, and failure paths set it back so the next attempt lands in the same branch. Each
' correction streams the file line by line into a sibling temp file, replacing a field only when
' it equals the stored wrong value held in varios. It then deletes the original and renames the
' temp file over it. The user's entry is read from form controls, which each entry routine removes
' from the form before doing the file work.
Imports System.IO
Imports Microsoft.VisualBasic
Imports System.Data.OleDb
Imports Microsoft.Win32

Partial Public Class conversiones
    Inherits System.Windows.Forms.Form

#Region "Variables generales del script"
#End Region

#Region "Variables de uso privado"
#End Region

#Region "Subrutina que corrige el número de explotación"
    ''' <summary>
    ''' Handles the holding-number entry. The prefix-stripped value replaces the holding field
    ''' wherever that field equals varios._Explotacion, and the conversion named by tipoError is
    ''' restarted. Layouts differ per branch: field 4 for the Andalucía, Aragón and Aries layouts,
    ''' field 5 for CyL, and field 7 or 6 for the CLM layouts.
    ''' </summary>
    <CodeAnalysis.SuppressMessage("Microsoft.Performance", "CA1800")> _
    <CodeAnalysis.SuppressMessage("Microsoft.Performance", "CA1803")> _
    Public Sub compruebaExplotacion()
        ' Upper-cased so that an entry typed with a lower-case "es" prefix is still stripped by
        ' the StartsWith("ES") tests below.
        Dim numExplotacin As String = txtDNI.Text.ToUpper

        ' The entry controls are removed from both the form and the gradient panel, because they
        ' may be parented to either. The form then shrinks back to its message-only width.
        Me.Controls.Remove(txtDNI)
        Me.Controls.Remove(Etiqueta)
        Me.Controls.Remove(aceptar)
        Me.GradientPanelXP1.Controls.Remove(txtDNI)
        Me.GradientPanelXP1.Controls.Remove(Etiqueta)
        Me.GradientPanelXP1.Controls.Remove(aceptar)
        Me.Width = 226
        ' Update repaints the shrunken form at once, before the potentially long file rewrite
        ' blocks the UI thread.
        Me.Update()

        ' The trimmed entry must be exactly 12 characters. Any other length returns to
        ' genera_controles_andalucia without touching the file, and tipoError is left as it was so
        ' the same branch is used on the next try.
        If txtDNI.Text.Trim.Length <> 12 Then
            genera_controles_andalucia(False)
            Return
        End If

        If tipoError = "Explo_and" Then
            Dim ca As New ConversionAndalucia(Me)

            Try
                ' Example: an entry of "ES1234567890" becomes "1234567890", which is the value
                ' written into the file.
                If numExplotacin.StartsWith("ES") = True Then numExplotacin = numExplotacin.Substring(2)
                Dim NumExplo As String = numExplotacin
                Dim sr As New StreamReader(origen)
                ' The rewritten content goes to origen plus "_". The original stays intact until
                ' the whole file has been read.
                Dim sw As New StreamWriter(origen & "_")
                Dim linea As String
                Dim ItemListado As Integer = Nothing
                Dim ItemLetra As Integer = Nothing
                Dim ArrayListado As New ArrayList
                ArrayListado.Clear()
                Dim PosDelim3 As Integer = Nothing
                While Not sr.EndOfStream
                    ' The field list is reused, so it must be cleared per line or fields from
                    ' earlier lines would shift the indexes.
                    ArrayListado.Clear()
                    Try
                        PosDelim3 = 0
                        linea = sr.ReadLine()
                        Dim AModificar() As Char = linea.ToCharArray
                        Dim iLen As Integer = linea.Length
                        ItemLetra = 0
                        ' Splits the line by hand: every ';' closes a field that runs from
                        ' PosDelim3 up to that character. Only text followed by a ';' becomes a
                        ' field. For "A;B;C;D;OLD;F;" the list holds A, B, C, D, OLD and F. The
                        ' index equal to iLen raises inside the inner Try and is ignored, which
                        ' ends the scan.
                        While ItemLetra <= iLen
                            Try
                                If AModificar(ItemLetra) = ";" Then
                                    ArrayListado.Add(linea.Substring(PosDelim3, ItemLetra - PosDelim3))
                                    PosDelim3 = ItemLetra + 1
                                End If
                            Catch ex As Exception
                            End Try
                            ItemLetra += 1
                        End While
                        ' A line with no ';' yields no fields and is not written to the temp file
                        ' at all.
                        If ArrayListado.Count > 0 Then
                            Dim cadena As String = ""
                            ' Field 4 holds the holding number in this layout. A line with fewer
                            ' than five fields raises here, and the per-line Try drops that line
                            ' from the output.
                            If ArrayListado(4).ToString = varios._Explotacion Then
                                ' The line is rebuilt with every field followed by ';'. With
                                ' varios._Explotacion = "OLD" and NumExplo = "1234567890",
                                ' "A;B;C;D;OLD;F;" becomes "A;B;C;D;1234567890;F;".
                                For ItemListado = 0 To ArrayListado.Count - 1
                                    If ItemListado = 4 Then
                                        cadena += NumExplo & ";"
                                    Else
                                        cadena += ArrayListado(ItemListado).ToString & ";"
                                    End If
                                Next
                            Else
                                ' A line whose holding field does not match is copied unchanged,
                                ' including any text after its last ';'.
                                cadena = linea
                            End If
                            sw.WriteLine(cadena)
                        End If
                    Catch ex As Exception
                    End Try
                End While
                ' Both streams are closed before Kill and Rename, since open handles on either
                ' file would block the delete or the rename.
                sr.Close()
                sw.Close()
                Kill(origen)
                Rename(origen & "_", origen)
                tipoError = ""
                escribe_mensaje("Se ha corregido el número de explotación. Se va a iniciar el proceso de nuevo...", Color.Blue)
                tipoError = ""
                ' tipoError has been cleared, so the restarted Andalucía conversion starts from a
                ' clean state. If it finds another problem it sets tipoError again itself.
                Andalucia()
            Catch ex As Exception
                ' Any failure reaching this Catch reports the number as wrong, restores tipoError
                ' to this branch and shows the entry controls again.
                escribe_mensaje("El número de explotación introducido no es correcto.", Color.Red)
                tipoError = "Explo_and"
                varios.espera(0.2)
                genera_controles_andalucia(False)
            End Try
        ElseIf tipoError = "Explo_CyL" Then
            Try
                If numExplotacin.StartsWith("ES") = True Then numExplotacin = numExplotacin.Substring(2)
                ' The number must still be 12 characters after the prefix is removed. A failure
                ' here returns before any file is opened, so origen is not touched.
                If numExplotacin.Length <> 12 Then
                    escribe_mensaje("El número de explotación introducido no es correcto.", Color.Red)
                    tipoError = "Explo_CyL"
                    varios.espera(0.2)
                    genera_controles_andalucia(False)
                    Exit Sub
                End If
                Dim NumExplo As String = numExplotacin
                Dim sr As New StreamReader(origen)
                Dim sw As New StreamWriter(origen & "_")
                Dim linea As String
                Dim ItemListado As Integer = Nothing
                Dim ItemLetra As Integer = Nothing
                Dim ArrayListado As New ArrayList
                ArrayListado.Clear()
                Dim PosDelim3 As Integer = Nothing
                While Not sr.EndOfStream
                    ArrayListado.Clear()
                    Try
                        PosDelim3 = 0
                        linea = sr.ReadLine()
                        Dim AModificar() As Char = linea.ToCharArray
                        Dim iLen As Integer = linea.Length
                        ItemLetra = 0
                        While ItemLetra <= iLen
                            Try
                                If AModificar(ItemLetra) = ";" Then
                                    ArrayListado.Add(linea.Substring(PosDelim3, ItemLetra - PosDelim3))
                                    PosDelim3 = ItemLetra + 1
                                End If
                            Catch ex As Exception
                            End Try
                            ItemLetra += 1
                        End While
                        If ArrayListado.Count > 0 Then
                            Dim cadena As String = ""
                            ' The CyL layout keeps the holding number in field 5, so a line needs
                            ' at least six fields to be matched. Shorter lines raise and are left
                            ' out of the output.
                            If ArrayListado(5).ToString = varios._Explotacion Then
                                For ItemListado = 0 To ArrayListado.Count - 1
                                    If ItemListado = 5 Then
                                        cadena += NumExplo & ";"
                                    Else
                                        cadena += ArrayListado(ItemListado).ToString & ";"
                                    End If
                                Next
                            Else
                                cadena = linea
                            End If
                            sw.WriteLine(cadena)
                        End If
                    Catch ex As Exception
                    End Try
                End While
                sr.Close()
                sw.Close()
                Kill(origen)
                Rename(origen & "_", origen)
                tipoError = ""
                escribe_mensaje("Se ha corregido el número de explotación. Se va iniciar de nuevo el proceso...", Color.Blue)
                tipoError = ""
                ' Restarts the CyL conversion on the corrected file.
                CYL()
            Catch ex As Exception
                escribe_mensaje("El número de explotación introducido no es correcto.", Color.Red)
                tipoError = "Explo_CyL"
                varios.espera(0.2)
                genera_controles_andalucia(False)
            End Try
        ElseIf tipoError = "Explo_Argn" Then
            ' The Aragón layout uses field 4, just like the Andalucía branch. Only the restart
            ' routine differs.
            Dim cAr As New convAragon(Me)
            Try
                If numExplotacin.StartsWith("ES") = True Then numExplotacin = numExplotacin.Substring(2)
                Dim NumExplo As String = numExplotacin
                Dim sr As New StreamReader(origen)
                Dim sw As New StreamWriter(origen & "_")
                Dim linea As String
                Dim ItemListado As Integer = Nothing
                Dim ItemLetra As Integer = Nothing
                Dim ArrayListado As New ArrayList
                ArrayListado.Clear()
                Dim PosDelim3 As Integer = Nothing
                While Not sr.EndOfStream
                    ArrayListado.Clear()
                    Try
                        PosDelim3 = 0
                        linea = sr.ReadLine()
                        Dim AModificar() As Char = linea.ToCharArray
                        Dim iLen As Integer = linea.Length
                        ItemLetra = 0
                        While ItemLetra <= iLen
                            Try
                                If AModificar(ItemLetra) = ";" Then
                                    ArrayListado.Add(linea.Substring(PosDelim3, ItemLetra - PosDelim3))
                                    PosDelim3 = ItemLetra + 1
                                End If
                            Catch ex As Exception
                            End Try
                            ItemLetra += 1
                        End While
                        If ArrayListado.Count > 0 Then
                            Dim cadena As String = ""
                            If ArrayListado(4).ToString = varios._Explotacion Then
                                For ItemListado = 0 To ArrayListado.Count - 1
                                    If ItemListado = 4 Then
                                        cadena += NumExplo & ";"
                                    Else
                                        cadena += ArrayListado(ItemListado).ToString & ";"
                                    End If
                                Next
                            Else
                                cadena = linea
                            End If
                            sw.WriteLine(cadena)
                        End If
                    Catch ex As Exception
                    End Try
                End While
                sr.Close()
                sw.Close()
                Kill(origen)
                Rename(origen & "_", origen)
                tipoError = ""
                escribe_mensaje("Se ha corregido el número de explotación. Se iniciará de nuevo el proceso...", Color.Blue)
                tipoError = ""
                ConversionAragon()
            Catch ex As Exception
                escribe_mensaje("El número de explotación introducido no es correcto.", Color.Red)
                tipoError = "Explo_Argn"
                varios.espera(0.2)
                genera_controles_andalucia(False)
            End Try
        ElseIf tipoError = "Explo_Argn3" Then
            Dim cAr As New convAragon(Me)
            Try
                If numExplotacin.StartsWith("ES") = True Then numExplotacin = numExplotacin.Substring(2)
                Dim NumExplo As String = numExplotacin
                ' This Aragón variant edits the file returned by RutaDelLog(origen) rather than
                ' origen itself. The temp file, the delete and the rename all follow that same
                ' path.
                Dim sr As New StreamReader(RutaDelLog(origen))
                Dim sw As New StreamWriter(RutaDelLog(origen) & "_")
                Dim linea As String
                Dim ItemListado As Integer = Nothing
                Dim ItemLetra As Integer = Nothing
                Dim ArrayListado As New ArrayList
                ArrayListado.Clear()
                Dim PosDelim3 As Integer = Nothing
                While Not sr.EndOfStream
                    ArrayListado.Clear()
                    Try
                        PosDelim3 = 0
                        linea = sr.ReadLine()
                        Dim AModificar() As Char = linea.ToCharArray
                        Dim iLen As Integer = linea.Length
                        ItemLetra = 0
                        While ItemLetra <= iLen
                            Try
                                If AModificar(ItemLetra) = ";" Then
                                    ArrayListado.Add(linea.Substring(PosDelim3, ItemLetra - PosDelim3))
                                    PosDelim3 = ItemLetra + 1
                                End If
                            Catch ex As Exception
                            End Try
                            ItemLetra += 1
                        End While
                        If ArrayListado.Count > 0 Then
                            Dim cadena As String = ""
                            If ArrayListado(4).ToString = varios._Explotacion Then
                                For ItemListado = 0 To ArrayListado.Count - 1
                                    If ItemListado = 4 Then
                                        cadena += NumExplo & ";"
                                    Else
                                        cadena += ArrayListado(ItemListado).ToString & ";"
                                    End If
                                Next
                            Else
                                cadena = linea
                            End If
                            sw.WriteLine(cadena)
                        End If
                    Catch ex As Exception
                    End Try
                End While
                sr.Close()
                sw.Close()
                Kill(RutaDelLog(origen))
                Rename(RutaDelLog(origen) & "_", RutaDelLog(origen))
                tipoError = ""
                escribe_mensaje("Se ha corregido el número de explotación. Se iniciará de nuevo el proceso...", Color.Blue)
                tipoError = ""
                ' Restarts the Aragón log conversion with False, the same argument used elsewhere
                ' in this file for the restart paths.
                ConversionAragonLOG(False)
            Catch ex As Exception
                escribe_mensaje("El número de explotación introducido no es correcto.", Color.Red)
                tipoError = "Explo_Argn3"
                varios.espera(0.2)
                genera_controles_andalucia(False)
            End Try
        ElseIf tipoError = "Explo_Aries" Then
            ' The Aries branches have no outer Catch. An I/O failure propagates to the caller
            ' instead of being reported as a wrong number.
            If numExplotacin.ToUpper.StartsWith("ES") = True Then numExplotacin = numExplotacin.Substring(2)
            Dim srAries As New StreamReader(origen)
            Dim swAries As New StreamWriter(origen & ".tmp")
            ' The temp file already exists once the writer is created, so it can be hidden while
            ' the rewrite is in progress.
            Dim dataAries As New IO.FileInfo(origen & ".tmp")
            dataAries.Attributes = FileAttributes.Hidden
            Try
            Do While Not srAries.EndOfStream
                ' Split keeps a trailing empty element: "A;B;C;D;E;" gives six elements, the last
                ' one empty.
                Dim CAMPOS() As String = srAries.ReadLine.Split(";"c)
                ' Replace removes every "ES" in the stored value, not only a leading one, before
                ' comparing with field 4. A line with fewer than five elements raises here and
                ' goes to the Catch.
                If varios._Explotacion.Replace("ES", "") = CAMPOS(4) Then
                    CAMPOS(4) = numExplotacin.Replace("ES", "")
                End If
                Dim auxUno As String = ""
                ' Stops at Length - 2, dropping the last element. For a line ending in ';' that
                ' element is the empty one, so "A;B;C;D;E;" is written back unchanged. A line
                ' without a trailing ';' loses its last field.
                For AuxAries As Integer = 0 To CAMPOS.Length - 2
                    auxUno = auxUno & CAMPOS(AuxAries) & ";"
                Next
                swAries.WriteLine(auxUno)
            Loop
            Catch
                ' On any failure both streams are closed and the partial temp file is deleted, so
                ' origen is untouched. The exception is rethrown with tipoError unchanged.
                swAries.Close()
                srAries.Close()
                File.Delete(origen & ".tmp")
                Throw
            End Try
            swAries.Close()
            srAries.Close()
            ' The original is deleted first because Visual Basic's Rename fails when the target
            ' name already exists.
            File.Delete(origen)
            Rename(origen & ".tmp", origen)
            ' The renamed file keeps the hidden attribute set on the temp file, so it is reset to
            ' Normal under its final name.
            dataAries = New IO.FileInfo(origen)
            dataAries.Attributes = FileAttributes.Normal
            escribe_mensaje("Fichero corregido." & vbCr & "Iniciando el proceso de nuevo...", Color.Blue)
            tipoError = ""
            ' Restarts the Aries conversion. The Aries_AND branch below is identical except that
            ' it restarts ariesTubo.
            galnetia()
        ElseIf tipoError = "Explo_Aries_AND" Then
            If numExplotacin.ToUpper.StartsWith("ES") = True Then numExplotacin = numExplotacin.Substring(2)
            Dim srAries As New StreamReader(origen)
            Dim swAries As New StreamWriter(origen & ".tmp")
            Dim dataAries As New IO.FileInfo(origen & ".tmp")
            dataAries.Attributes = FileAttributes.Hidden
            Try
            Do While Not srAries.EndOfStream
                Dim CAMPOS() As String = srAries.ReadLine.Split(";"c)
                If varios._Explotacion.Replace("ES", "") = CAMPOS(4) Then
                    CAMPOS(4) = numExplotacin.Replace("ES", "")
                End If
                Dim auxUno As String = ""
                For AuxAries As Integer = 0 To CAMPOS.Length - 2
                    auxUno = auxUno & CAMPOS(AuxAries) & ";"
                Next
                swAries.WriteLine(auxUno)
            Loop
            Catch
                swAries.Close()
                srAries.Close()
                File.Delete(origen & ".tmp")
                Throw
            End Try
            swAries.Close()
            srAries.Close()
            File.Delete(origen)
            Rename(origen & ".tmp", origen)
            dataAries = New IO.FileInfo(origen)
            dataAries.Attributes = FileAttributes.Normal
            escribe_mensaje("Fichero corregido." & vbCr & "Iniciando el proceso de nuevo...", Color.Blue)
            tipoError = ""
            ' Restarts the Aries Andalucía conversion on the corrected file.
            ariesTubo()
        ElseIf tipoError = "Explo_CLM" Or tipoError = "Explo_CLM2" Or tipoError = "Explo_CLM_Cebadero" Then
            ' The three Castilla-La Mancha layouts share one rewrite loop. numCampos is the field
            ' that must be non-empty for a line to be edited, and campoExplo is the field holding
            ' the number.
            Dim numCampos As Integer = Nothing
            Dim campoExplo As Integer = Nothing
            ' "Explo_CLM" files hold the holding number in field 7 and are edited only when field
            ' 9 is not empty. "Explo_CLM2" uses field 6 and field 8, and so does the Cebadero
            ' layout, as its date correction does.
            If tipoError.ToUpper.EndsWith("CLM") Then
                numCampos = 9
                campoExplo = 7
            ElseIf tipoError.ToUpper.EndsWith("CLM2") Or tipoError.ToUpper.EndsWith("CEBADERO") Then
                numCampos = 8
                campoExplo = 6
            End If
            If numExplotacin.ToUpper.StartsWith("ES") = True Then numExplotacin = numExplotacin.Substring(2)
            Dim srMBCLM As New StreamReader(origen)
            Dim swMBCLM As New StreamWriter(origen & ".tmp")
            Dim dataMBCLM As New IO.FileInfo(origen & ".tmp")
            dataMBCLM.Attributes = FileAttributes.Hidden
            Do While Not srMBCLM.EndOfStream
                Dim lineaMBNuevo As String = ""
                lineaMBNuevo = srMBCLM.ReadLine
                Dim CAMPOS() As String = lineaMBNuevo.Split(";"c)
                ' Lines whose check field is empty are written back exactly as read. A line with
                ' too few fields for numCampos raises, and with no Try here the exception leaves
                ' this method.
                If CAMPOS(numCampos) <> "" Then
                    ' As in the Aries branches, every "ES" is removed from the stored value before
                    ' the comparison.
                    If varios._Explotacion.Replace("ES", "") = CAMPOS(campoExplo) Then
                        CAMPOS(campoExplo) = numExplotacin.Replace("ES", "")
                    End If
                    lineaMBNuevo = ""
                    ' Edited lines are rebuilt without the last split element, so a trailing ';'
                    ' is kept and any text after the final ';' is dropped.
                    For AuxMBCLM As Integer = 0 To CAMPOS.Length - 2
                        lineaMBNuevo = lineaMBNuevo & CAMPOS(AuxMBCLM) & ";"
                    Next
                End If
                swMBCLM.WriteLine(lineaMBNuevo)
            Loop
            swMBCLM.Close()
            srMBCLM.Close()
            File.Delete(origen)
            Rename(origen & ".tmp", origen)
            dataMBCLM = New IO.FileInfo(origen)
            dataMBCLM.Attributes = FileAttributes.Normal
            escribe_mensaje("Fichero corregido." & vbCr & "Iniciando el proceso de nuevo...", Color.Blue)
            ' tipoError still holds the branch value at this point, so it picks the matching CLM
            ' restart before being cleared.
            If tipoError = "Explo_CLM" Then
                tipoError = ""
                CastillaLaMancha()
            ElseIf tipoError = "Explo_CLM2" Then
                tipoError = ""
                CastillaLaMancha2()
            ElseIf tipoError = "Explo_CLM_Cebadero" Then
                tipoError = ""
                Cebadero_CLM()
            End If
        End If
    End Sub
#End Region

#Region "Subrutina que corrige las fechas erróneas"
    ''' <summary>
    ''' Handles the birth and identification date entry. An identification date earlier than the
    ''' birth date sends the user back to the date controls. Otherwise it dispatches to the
    ''' region-specific date correction chosen by tipoError.
    ''' </summary>
    <CodeAnalysis.SuppressMessage("Microsoft.Performance", "CA1809")> _
    Public Sub compruebaFechas()
        ' The picker values are copied into the shared NuevaFechaNac and NuevaFechaID fields,
        ' which the correction routines read after these controls are gone.
        NuevaFechaNac = dtpNac.Value
        NuevaFechaID = dtpIde.Value

        Me.Controls.Remove(dtpNac)
        Me.Controls.Remove(dtpIde)
        Me.Controls.Remove(lblFnac)
        Me.Controls.Remove(lblFIde)
        Me.Controls.Remove(Etiqueta)
        Me.Controls.Remove(aceptar)
        Me.GradientPanelXP1.Controls.Remove(dtpNac)
        Me.GradientPanelXP1.Controls.Remove(dtpIde)
        Me.GradientPanelXP1.Controls.Remove(lblFnac)
        Me.GradientPanelXP1.Controls.Remove(lblFIde)
        Me.GradientPanelXP1.Controls.Remove(Etiqueta)
        Me.GradientPanelXP1.Controls.Remove(aceptar)
        Me.Width = 226
        Me.Update()

        ' Equal dates are accepted. Only a birth date later than the identification date is
        ' rejected.
        If NuevaFechaNac > NuevaFechaID Then
            escribe_mensaje("La fecha de identificación no puede ser anterior a la de nacimiento.", Color.Red)
            varios.espera(0.2)
            ' Contains is case-sensitive, so "and" matches only lower-case tags such as
            ' "Explo_and" or "Fechas_and". The tag is normalised to its "Fechas_" form so the next
            ' entry comes back here as a date correction. Tags matching none of these keep their
            ' current value.
            If tipoError.Contains("and") Then
                tipoError = "Fechas_and"
            ElseIf tipoError.Contains("CyL") Then
                tipoError = "Fechas_CyL"
            ElseIf tipoError.Contains("Argn3") Then
                tipoError = "Fechas_Argn3"
            ElseIf tipoError.Contains("Argn") Then
                tipoError = "Fechas_Argn"
            ElseIf tipoError.Contains("CLM") Then
                tipoError = "Fechas_CLM"
            ElseIf tipoError.Contains("EXT") Then
                ' Extremadura keeps its Cebadero variant apart, so the retry restarts the correct
                ' layout.
                tipoError = If(tipoError.EndsWith("Cebadero"), "Fechas_EXT_Cebadero", "Fechas_EXT")
            ElseIf tipoError.Contains("MR") Then
                tipoError = "Fechas_MR"
            ElseIf tipoError.Contains("MG") Then
                tipoError = "Fechas_MG"
            End If
            genera_controles_andalucia(False)
        Else
            ' The same case-sensitive tests choose the correction. "Aries_AND" is not caught by
            ' the "and" test because its letters are upper case, and it is tested before "Aries"
            ' since it also contains "Aries". Every tag containing "Argn", including "Argn3", goes
            ' to correccionFechasArgn.
            If tipoError.Contains("and") Then
                correccionFechas()
            ElseIf tipoError.Contains("CyL") Then
                CorregirFechasCYL()
            ElseIf tipoError.Contains("Argn") Then
                correccionFechasArgn()
            ElseIf tipoError.Contains("Aries_AND") Then
                CorreccionFechasAriesAND()
            ElseIf tipoError.Contains("Aries") Then
                CorreccionFechasAries()
            ElseIf tipoError.Contains("CLM") Then
                CorreccionFechasCLM()
            ElseIf tipoError.Contains("EXT") Then
                CorreccionFechasExtremadura()
            ElseIf tipoError.Contains("MR") Then
                CorregirFechasMadridRIIA()
            ElseIf tipoError.Contains("MG") Then
                CorregirFechasMadridGenotipado()
            ElseIf tipoError.Contains("Valencia") Then
                CorreccionFechasValencia()
            ElseIf tipoError.Contains("Canarias") Then
                CorreccionFechasCanarias()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Andalucía date correction. Fields 2 (identification date) and 9 (birth date) are rewritten
    ''' in every line where both equal the stored wrong values in varios, and then the Andalucía
    ''' conversion is restarted.
    ''' </summary>
    <CodeAnalysis.SuppressMessage("Microsoft.Performance", "CA1800")> _
    <CodeAnalysis.SuppressMessage("Microsoft.Performance", "CA1803")> _
    Public Sub correccionFechas()

        Dim sr As New StreamReader(origen)
        Dim sw As New StreamWriter(origen & "_")
        Dim linea As String
        Dim item As Integer = Nothing

        Dim ArrayListado As New ArrayList
        ArrayListado.Clear()

        Dim ItemListado As Integer = Nothing
        Dim ItemLetra As Integer = Nothing
        Dim PosDelim3 As Integer = Nothing
        While Not sr.EndOfStream
            ' Same hand-made split as in compruebaExplotacion. Only text followed by ';' becomes a
            ' field, and a line without ';' is not written out.
            ArrayListado.Clear()
            Try
                PosDelim3 = 0
                linea = sr.ReadLine()
                Dim AModificar() As Char = linea.ToCharArray
                Dim iLen As Integer = linea.Length
                ItemLetra = 0
                While ItemLetra <= iLen
                    Try
                        If AModificar(ItemLetra) = ";" Then
                            ArrayListado.Add(linea.Substring(PosDelim3, ItemLetra - PosDelim3))
                            PosDelim3 = ItemLetra + 1
                        End If
                    Catch ex As Exception
                    End Try
                    ItemLetra += 1
                End While

                Dim FechaCampoIde, FechaCampoNac As Integer
                If tipoError.Contains("and") Then
                    FechaCampoIde = 2
                    FechaCampoNac = 9
                End If
                If ArrayListado.Count > 0 Then
                    Dim cadena As String = ""
                    ' Both dates must match for a line to change. And evaluates both sides, so a
                    ' line with fewer than ten fields raises even when field 2 differs, and the
                    ' per-line Try leaves that line out of the output.
                    If ArrayListado(2).ToString = varios._FechaIde And ArrayListado(9).ToString = varios._FechaNac Then
                        For ItemListado = 0 To ArrayListado.Count - 1
                            If ItemListado = 2 Then
                                ' The Date values are turned into text by Visual Basic's default
                                ' Date-to-String conversion when concatenated, and each field
                                ' keeps its trailing ';'.
                                cadena += NuevaFechaID & ";"
                            ElseIf ItemListado = 9 Then
                                cadena += NuevaFechaNac & ";"
                            Else
                                cadena += ArrayListado(ItemListado).ToString & ";"
                            End If
                        Next
                    Else
                        cadena = linea
                    End If
                    sw.WriteLine(cadena)
                End If

            Catch ex As Exception
            End Try
        End While
        sr.Close()
        sw.Close()
        ' The original is replaced only after the whole file has been read and both streams are
        ' closed.
        Kill(origen)
        Rename(origen & "_", origen)
        escribe_mensaje("Se ha corregido el archivo. El proceso se iniciará de nuevo...", Color.Blue)
        tipoError = ""
        ' tipoError is cleared just before the restart so the Andalucía conversion begins with no
        ' pending error.
        Andalucia()
    End Sub
#End Region

#Region "Subrutina para corregir códigos de raza erróneos"
    'Esta subrutina es para corregir los códigos de raza cuando los valores asignados por CyL en oveja y cabra no coinciden.
    <CodeAnalysis.SuppressMessage("Microsoft.Performance", "CA1800")> _
    <CodeAnalysis.SuppressMessage("Microsoft.Performance", "CA1803")> _
    <CodeAnalysis.SuppressMessage("Microsoft.Performance", "CA1804")> _
    Public Sub CorregirRazaCYL(ByVal RazaAntigua As String, ByVal RazaNueva As String)
        ' Replaces every field-2 breed code equal to RazaAntigua with RazaNueva and restarts the
        ' CyL conversion. The entry controls are removed first, as in compruebaExplotacion.
        Me.Controls.Remove(txtDNI)
        Me.Controls.Remove(Etiqueta)
        Me.Controls.Remove(aceptar)
        Me.GradientPanelXP1.Controls.Remove(txtDNI)
        Me.GradientPanelXP1.Controls.Remove(Etiqueta)
        Me.GradientPanelXP1.Controls.Remove(aceptar)
        Me.Width = 226
        Me.Update()

        Dim sr As New StreamReader(origen)
        ' The corrected copy is written to origen plus "_" and is swapped in only if every line is
        ' processed.
        Dim sw As New StreamWriter(origen & "_")
        Dim linea As String
        Dim item As Integer = Nothing

        Dim ArrayListado As New ArrayList
        ArrayListado.Clear()

        Dim ItemListado As Integer = Nothing
        Dim ItemLetra As Integer = Nothing
        Dim PosDelim3 As Integer = Nothing

        ' Unlike the other rewrites, a single Try wraps the whole loop. Any failing line aborts
        ' the correction, and origen is left as it was.
        Try
            While Not sr.EndOfStream
                ArrayListado.Clear()
                PosDelim3 = 0
                linea = sr.ReadLine()
                Dim AModificar() As Char = linea.ToCharArray
                Dim iLen As Integer = linea.Length
                ItemLetra = 0
                ' Same split as above: fields are collected only up to the last ';' on the line.
                While ItemLetra <= iLen
                    Try
                        If AModificar(ItemLetra) = ";" Then
                            ArrayListado.Add(linea.Substring(PosDelim3, ItemLetra - PosDelim3))
                            PosDelim3 = ItemLetra + 1
                        End If
                    Catch ex As Exception
                    End Try
                    ItemLetra += 1
                End While

                If ArrayListado.Count > 0 Then
                    ' Reading field 3 means every line with at least one ';' needs at least four
                    ' fields. A shorter line raises and aborts the whole correction.
                    Dim especie As String = ArrayListado(3).ToString
                    Dim cadena As String = ""
                    Dim campoRaza As Integer = 2
                    ' Example: with RazaAntigua "X" and RazaNueva "Y", "A;B;X;D;" is written as
                    ' "A;B;Y;D;". Lines whose field 2 differs are copied unchanged.
                    If ArrayListado(campoRaza).ToString = RazaAntigua Then
                        Dim CorrRaza As New ConversionesCYL(Me)
                        For ItemListado = 0 To ArrayListado.Count - 1
                            If ItemListado = campoRaza Then
                                cadena += RazaNueva & ";"
                            Else
                                cadena += ArrayListado(ItemListado).ToString & ";"
                            End If
                        Next
                    Else
                        cadena = linea
                    End If
                    ' A line without any ';' has no fields and is not written to the corrected
                    ' file.
                    sw.WriteLine(cadena)
                End If
            End While
            sr.Close()
            sw.Close()
            Kill(origen)
            Rename(origen & "_", origen)
            escribe_mensaje("Se ha corregido el archivo. El proceso se está reiniciando...", Color.Blue)
            tipoError = ""
            ' The CyL conversion reruns on the corrected file with tipoError cleared.
            CYL()
        Catch ex As Exception
            ' On failure both streams are closed and origen is not replaced. The exception's own
            ' message is shown, and tipoError becomes "Raza_CyL" before the controls are shown
            ' again.
            sr.Close()
            sw.Close()
            escribe_mensaje(ex.Message, Color.Red)
            tipoError = "Raza_CyL"
            varios.espera(0.2)
            genera_controles_andalucia(False)
        End Try

    End Sub
#End Region

End Class

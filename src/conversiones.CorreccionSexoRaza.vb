' Holds the correction side of a conversion form. Some methods run a conversion object on the file
' at `origen`, show its result message, and on failure pick a `tipoError` code from keywords in
' that message before calling `genera_controles_andalucia(False)`. The correction methods read the
' value chosen in `cmbRazas` or `txtDNI` and remove the prompt controls. They then stream `origen`
' into a sibling temporary file, replacing one `;`-separated field wherever it matches a stored
' bad value (`_Sexo`, `_RazaAntigua`, `_TipoID`) or is empty, and swap the copy in for the
' original. Most of them then clear `tipoError` and rerun the conversion, so the result check
' happens again on the fixed file.
Imports System.IO.File
Imports Lybra.Forms.Controls
Imports Lybra.Skins
Imports Lybra.Forms
Imports LybraWin32
Imports System.Data.OleDb
Imports ADODB

Partial Public Class conversiones
    Inherits System.Windows.Forms.Form

    'Declaramos las variables que utilizaremos

    Private Sub CorregirUsuarioAragon()
        ' The DNI is read before the text box is removed, because the value is needed for every
        ' line the loop fixes.
        Dim dni As String
        dni = Me.txtDNI.Text
        'Ocultamos los controles que no usaremos para la corrección
        Me.Controls.Remove(txtDNI)
        Me.Controls.Remove(Etiqueta)
        Me.Controls.Remove(aceptar)
        GradientPanelXP1.Controls.Remove(txtDNI)
        GradientPanelXP1.Controls.Remove(Etiqueta)
        GradientPanelXP1.Controls.Remove(aceptar)

        ' Shrinks the form to its message-only width, and `Update` repaints it now rather than
        ' after the file loop has run.
        Me.Width = 226
        Me.Update()
        'Recorremos el archivo para corregirlo
        Dim archivo As New System.IO.StreamReader(origen, System.Text.Encoding.Default)
        ' `Peek` makes the reader fill its buffer and detect any byte-order mark, so
        ' `CurrentEncoding` is settled before the writer copies it. Without it, the writer would
        ' get the default encoding passed to the constructor.
        archivo.Peek()
        ' The copy is written next to the source with a ".tmp" suffix and only replaces it once
        ' every line has been written. The writer uses the encoding that the reader found for
        ' the source.
        Dim copia As New System.IO.StreamWriter(origen & ".tmp", False, archivo.CurrentEncoding)
        ' The writer has already created the file, so `FileInfo` can set its attributes. It stays
        ' hidden while it is being filled.
        Dim atributos As New System.IO.FileInfo(origen & ".tmp")
        atributos.Attributes = System.IO.FileAttributes.Hidden
        Try
        ' Each line is split on `;`. A line with fewer than four fields throws here, and the Catch
        ' below handles it.
        While archivo.EndOfStream = False
            Dim atributos_linea As String() = archivo.ReadLine.Split(";")

            ' Only an empty fourth field (index 3, blank after trimming) is filled with the DNI.
            ' Any non-empty value is kept as it is.
            If atributos_linea(3).Trim = "" Then
                'Si hemos encontrado líneas a corregirlas
                atributos_linea(3) = dni
            End If
            Dim c As Integer
            Dim mensaje As String = ""
            ' The line is rebuilt by appending each field plus `;` and stopping before the last
            ' element. This relies on lines ending in `;`. For example, `a;b;;` splits into `a`,
            ' `b`, empty, empty, and the loop writes back `a;b;;`.
            For c = 0 To atributos_linea.Length - 2
                mensaje &= atributos_linea(c) & ";"
            Next

            copia.WriteLine(mensaje)
        End While
        Catch
            ' On any failure, both streams are closed so the files are released, the partial copy
            ' is deleted, and the exception is rethrown. The original file is left untouched.
            archivo.Close()
            copia.Close()
            System.IO.File.Delete(origen & ".tmp")
            Throw
        End Try
        'Cerramos los objetos utilizados
        archivo.Close()
        copia.Close()
        ' The original is deleted first because `Rename` does not overwrite an existing file.
        ' Between these two calls, only the `.tmp` copy exists.
        System.IO.File.Delete(origen)
        FileSystem.Rename(origen & ".tmp", origen)
        atributos = New System.IO.FileInfo(origen)
        ' The rename keeps the Hidden attribute set on the copy, so it is reset to Normal on the
        ' renamed file.
        atributos.Attributes = System.IO.FileAttributes.Normal
        escribe_mensaje("Archivo corregido." & vbCr & "Se va a iniciar el proceso de nuevo...", Color.Blue)

        ' `tipoError` is not cleared here. A code ending in `3` reruns the log variant of the
        ' Aragón conversion, and anything else reruns the standard one.
        If tipoError.EndsWith("3") Then
            'Si el tipo de conversión es un Log
            ConversionAragonLOG(False)
        Else : ConversionAragon()
        End If
    End Sub

#Region "Correción de errores CLM"
    ''' <summary>
    ''' Runs the CLM generator and treats the result as success only if it starts with the exact
    ''' success sentence.
    ''' </summary>
    Private Sub CastillaLaMancha()
        Me.Cursor = Cursors.WaitCursor
        Dim convCLM As New CLM(Me)
        Dim resultado As String = convCLM.GenerarFichero(origen)
        If resultado.StartsWith("El proceso ha finalizado con éxito") Then
            escribe_mensaje(resultado, Color.Blue)
        Else
            escribe_mensaje(resultado, Color.Red)
            ' The keywords are matched in lower case and in this order, so the first match wins. A
            ' message naming both the holding and a date becomes `Explo_CLM`. A breed message that
            ' mentions neither sheep nor goat leaves `tipoError` as it was.
            If resultado.ToLower.Contains("explotación") Then
                tipoError = "Explo_CLM"
            ElseIf resultado.ToLower.Contains("raza") Then
                If resultado.ToLower.Contains("ovina") Then
                    tipoError = "Raza_CLMO"
                ElseIf resultado.ToLower.Contains("caprina") Then
                    tipoError = "Raza_CLMC"
                End If
            ElseIf resultado.ToLower.Contains("fecha") Then
                tipoError = "Fechas_CLM"
            ElseIf resultado.ToLower.Contains("especie") Then
                tipoError = "Esp_CLM"
            ElseIf resultado.ToLower.Contains("sexo") Then
                tipoError = "Sexo_CLM"
            End If
            ' This is called on every failure, including messages that matched no keyword.
            genera_controles_andalucia(False)
        End If
        Me.Cursor = Cursors.Default
    End Sub

#End Region

#Region "Correcciones ARAGON"
    ''' <summary>
    ''' Runs the Aragón fattening-unit generator. Here `Contains("fecha")` is case-sensitive, unlike
    ''' the CLM handlers. Only date errors set `tipoError` and build the correction controls; other
    ''' failures only show the message.
    ''' </summary>
    Sub Aragon_Cebadero()
        Me.Cursor = Cursors.WaitCursor
        Dim convArg As New convAragon(Me)
        Dim resultado As String = convArg.CrearFicheroAragonCebadero(origen)
        If resultado.StartsWith("El proceso ha finalizado con éxito") Then
            escribe_mensaje(resultado, Color.Blue)
        Else
            escribe_mensaje(resultado, Color.Red)
            If resultado.Contains("fecha") Then
                tipoError = "Fechas_Argn_Cebadero"
                genera_controles_andalucia(False)
            End If

        End If
        Me.Cursor = Cursors.Default
    End Sub
#End Region

#Region "Correcciones de CLM -engorde "

    ''' <summary>
    ''' Same pattern for the CLM2 fattening generator. Only a date error leads to
    ''' `Fechas_CLM_Cebadero` and the correction controls.
    ''' </summary>
    Private Sub Cebadero_CLM()
        Me.Cursor = Cursors.WaitCursor
        Dim convCLM As New CLM2(Me)
        Dim resultado As String = convCLM.GenerarFicheroCebadero(origen)
        If resultado.StartsWith("El proceso ha finalizado con éxito") Then
            escribe_mensaje(resultado, Color.Blue)
        Else
            escribe_mensaje(resultado, Color.Red)
            If resultado.ToLower.Contains("fecha") Then
                tipoError = "Fechas_CLM_Cebadero"
                genera_controles_andalucia(False)
            End If
        End If
        Me.Cursor = Cursors.Default
    End Sub

    ''' <summary>
    ''' Mirrors `CastillaLaMancha`, but uses the `CLM2` generator and adds an identification case.
    ''' Every code ends in `2`, and the correction methods rely on that suffix to choose the column
    ''' layout and which conversion to rerun.
    ''' </summary>
    Private Sub CastillaLaMancha2()
        Me.Cursor = Cursors.WaitCursor
        Dim convCLM As New CLM2(Me)
        Dim resultado As String = convCLM.GenerarFichero(origen)
        If resultado.StartsWith("El proceso ha finalizado con éxito") Then
            escribe_mensaje(resultado, Color.Blue)
        Else
            escribe_mensaje(resultado, Color.Red)
            If resultado.ToLower.Contains("explotación") Then
                tipoError = "Explo_CLM2"
            ElseIf resultado.ToLower.Contains("raza") Then
                If resultado.ToLower.Contains("ovina") Then
                    tipoError = "Raza_CLMO2"
                ElseIf resultado.ToLower.Contains("caprina") Then
                    tipoError = "Raza_CLMC2"
                End If
            ElseIf resultado.ToLower.Contains("fecha") Then
                tipoError = "Fechas_CLM2"
            ElseIf resultado.ToLower.Contains("especie") Then
                tipoError = "Esp_CLM2"
            ElseIf resultado.ToLower.Contains("sexo") Then
                tipoError = "Sexo_CLM2"
            ElseIf resultado.ToLower.Contains("identificación") Then
                tipoError = "ID_CLM2"
            End If
            genera_controles_andalucia(False)
        End If
        Me.Cursor = Cursors.Default
    End Sub

    ''' <summary>
    ''' `Macho` and `Hembra` are mapped to `M` and `H` without regard to case. Any other text in the
    ''' combo is written as typed.
    ''' </summary>
    Private Sub CorregirSexoCLM()
        Dim sexo As String = Me.cmbRazas.Text
        If sexo.ToUpper = "MACHO" Then
            sexo = "M"
        ElseIf sexo.ToUpper = "HEMBRA" Then
            sexo = "H"
        End If

        Me.cmbRazas.Visible = False
        Me.cmbRazas.Text = ""
        Me.Controls.Remove(cmbRazas)
        Me.Controls.Remove(Etiqueta)
        Me.Controls.Remove(aceptar)
        GradientPanelXP1.Controls.Remove(cmbRazas)
        GradientPanelXP1.Controls.Remove(Etiqueta)
        GradientPanelXP1.Controls.Remove(aceptar)

        Me.Width = 226
        Me.Update()

        ' `primera_linea` is declared but never read in this method.
        Dim primera_linea As Boolean = False
        Dim col_sexo As Integer = 3
        Dim col_a_contrastar As Integer

        'Recorremos el archivo para corregirlo
        Dim archivo As New System.IO.StreamReader(origen, System.Text.Encoding.Default)
        archivo.Peek()
        Dim copia As New System.IO.StreamWriter(origen & ".tmp", False, archivo.CurrentEncoding)

        ' Picks the column layout from the code suffix. `Sexo_CLM` in upper case ends with `CLM`,
        ' giving sex at index 3 and a check at index 9. `Sexo_CLM2` ends with `CLM2`, giving
        ' indexes 2 and 8. With neither suffix, `col_a_contrastar` stays 0.
        If tipoError.ToUpper.EndsWith("CLM") Then
            col_sexo = 3
            col_a_contrastar = 9
        ElseIf tipoError.ToUpper.EndsWith("CLM2") Then
            col_sexo = 2
            col_a_contrastar = 8
        End If
        Try
        While archivo.EndOfStream = False
            Dim nueva_linea As String = ""
            nueva_linea = archivo.ReadLine
            Dim atributos_linea As String() = nueva_linea.Split(";")
            ' Only lines whose check column is non-empty are examined and rebuilt. All other lines
            ' are copied verbatim.
            If atributos_linea(col_a_contrastar) <> "" Then
                ' This is an exact, case-sensitive match against the stored wrong value, so every
                ' line carrying that same value is changed.
                If atributos_linea(col_sexo) = _Sexo Then
                    'Si hemos encontrado líneas a corregirlas
                    atributos_linea(col_sexo) = sexo
                End If
                'Recomponemos la línea
                nueva_linea = ""
                For i = 0 To atributos_linea.Length - 2
                    nueva_linea = nueva_linea & atributos_linea(i) & ";"
                Next
            End If
            copia.WriteLine(nueva_linea)
        End While
        Catch
            archivo.Close()
            copia.Close()
            System.IO.File.Delete(origen & ".tmp")
            Throw
        End Try
        'Cerramos los objetos utilizados
        archivo.Close()
        copia.Close()
        System.IO.File.Delete(origen)
        FileSystem.Rename(origen & ".tmp", origen)
        escribe_mensaje("El archivo ha sido corregido." & vbCrLf & "Se va a iniciar de nuevo el proceso...", Color.Blue)
        ' The suffix is tested before `tipoError` is cleared, because clearing it first would lose
        ' the choice of which conversion to rerun.
        If tipoError.ToUpper.EndsWith("CLM") Then
            tipoError = ""
            CastillaLaMancha()
        ElseIf tipoError.ToUpper.EndsWith("CLM2") Then
            tipoError = ""
            CastillaLaMancha2()
        End If
    End Sub

#End Region

#Region "Correcciones Madrid y Extremadura"
    ''' <summary>
    ''' Madrid RIIA files keep sex at index 7. Unlike CLM, every line is split and rebuilt, so every
    ''' line needs at least eight fields.
    ''' </summary>
    Private Sub CorregirSexoMadridRIIA()
        Dim sexo As String = Me.cmbRazas.Text
        If sexo.ToUpper = "MACHO" Then
            sexo = "M"
        ElseIf sexo.ToUpper = "HEMBRA" Then
            sexo = "H"
        End If

        Me.cmbRazas.Visible = False
        Me.cmbRazas.Text = ""
        Me.Controls.Remove(cmbRazas)
        Me.Controls.Remove(Etiqueta)
        Me.Controls.Remove(aceptar)
        GradientPanelXP1.Controls.Remove(cmbRazas)
        GradientPanelXP1.Controls.Remove(Etiqueta)
        GradientPanelXP1.Controls.Remove(aceptar)

        Me.Width = 226
        Me.Update()

        Dim primera_linea As Boolean = False
        Dim col_sexo As Integer = 7

        'Recorremos el archivo para corregirlo
        Dim archivo As New System.IO.StreamReader(origen, System.Text.Encoding.Default)
        archivo.Peek()
        Dim copia As New System.IO.StreamWriter(origen & ".tmp", False, archivo.CurrentEncoding)
        Try
        While archivo.EndOfStream = False
            Dim nueva_linea As String = ""
            nueva_linea = archivo.ReadLine
            Dim atributos_linea As String() = nueva_linea.Split(";")
            ' Any line whose sex field equals `_Sexo` exactly is replaced, not just the line that
            ' raised the error.
            If atributos_linea(col_sexo) = _Sexo Then
                atributos_linea(col_sexo) = sexo
            End If
            'Recomponemos la línea
            nueva_linea = ""
            For i = 0 To atributos_linea.Length - 2
                nueva_linea = nueva_linea & atributos_linea(i) & ";"
            Next
            copia.WriteLine(nueva_linea)
        End While
        Catch
            archivo.Close()
            copia.Close()
            System.IO.File.Delete(origen & ".tmp")
            Throw
        End Try
        'Cerramos los objetos utilizados
        archivo.Close()
        copia.Close()
        System.IO.File.Delete(origen)
        FileSystem.Rename(origen & ".tmp", origen)
        ' `tipoError` is cleared before rerunning, so the new run starts without the previous
        ' error code.
        tipoError = ""
        escribe_mensaje("El archivo ha sido corregido." & vbCrLf & "Se va a iniciar de nuevo el proceso...", Color.Blue)
        Me.MadridRIIA()
    End Sub

    ''' <summary>
    ''' Same flow as the RIIA sex fix, but the genotyping file keeps sex at index 10, so lines need
    ''' at least eleven fields.
    ''' </summary>
    Private Sub CorregirSexoMadridGenotipado()
        Dim sexo As String = Me.cmbRazas.Text
        If sexo.ToUpper = "MACHO" Then
            sexo = "M"
        ElseIf sexo.ToUpper = "HEMBRA" Then
            sexo = "H"
        End If

        Me.cmbRazas.Visible = False
        Me.cmbRazas.Text = ""
        Me.Controls.Remove(cmbRazas)
        Me.Controls.Remove(Etiqueta)
        Me.Controls.Remove(aceptar)
        GradientPanelXP1.Controls.Remove(cmbRazas)
        GradientPanelXP1.Controls.Remove(Etiqueta)
        GradientPanelXP1.Controls.Remove(aceptar)

        Me.Width = 226
        Me.Update()

        Dim primera_linea As Boolean = False
        Dim col_sexo As Integer = 10

        'Recorremos el archivo para corregirlo
        Dim archivo As New System.IO.StreamReader(origen, System.Text.Encoding.Default)
        archivo.Peek()
        Dim copia As New System.IO.StreamWriter(origen & ".tmp", False, archivo.CurrentEncoding)
        Try
        While archivo.EndOfStream = False
            Dim nueva_linea As String = ""
            nueva_linea = archivo.ReadLine
            Dim atributos_linea As String() = nueva_linea.Split(";")
            If atributos_linea(col_sexo) = _Sexo Then
                atributos_linea(col_sexo) = sexo
            End If
            'Recomponemos la línea
            nueva_linea = ""
            For i = 0 To atributos_linea.Length - 2
                nueva_linea = nueva_linea & atributos_linea(i) & ";"
            Next
            copia.WriteLine(nueva_linea)
        End While
        Catch
            archivo.Close()
            copia.Close()
            System.IO.File.Delete(origen & ".tmp")
            Throw
        End Try
        'Cerramos los objetos utilizados
        archivo.Close()
        copia.Close()
        System.IO.File.Delete(origen)
        FileSystem.Rename(origen & ".tmp", origen)
        tipoError = ""
        escribe_mensaje("El archivo ha sido corregido." & vbCrLf & "Se va a iniciar de nuevo el proceso...", Color.Blue)
        MadridGenotipado()
    End Sub

    ''' <summary>
    ''' Same flow for Extremadura, with sex at index 5.
    ''' </summary>
    Private Sub CorregirSexoEXT()
        Dim sexo As String = Me.cmbRazas.Text
        If sexo.ToUpper = "MACHO" Then
            sexo = "M"
        ElseIf sexo.ToUpper = "HEMBRA" Then
            sexo = "H"
        End If

        Me.cmbRazas.Visible = False
        Me.cmbRazas.Text = ""
        Me.Controls.Remove(cmbRazas)
        Me.Controls.Remove(Etiqueta)
        Me.Controls.Remove(aceptar)
        GradientPanelXP1.Controls.Remove(cmbRazas)
        GradientPanelXP1.Controls.Remove(Etiqueta)
        GradientPanelXP1.Controls.Remove(aceptar)

        Me.Width = 226
        Me.Update()

        Dim primera_linea As Boolean = False
        Dim col_sexo As Integer = 5

        'Recorremos el archivo para corregirlo
        Dim archivo As New System.IO.StreamReader(origen, System.Text.Encoding.Default)
        archivo.Peek()
        Dim copia As New System.IO.StreamWriter(origen & ".tmp", False, archivo.CurrentEncoding)
        Try
        While archivo.EndOfStream = False
            Dim nueva_linea As String = ""
            nueva_linea = archivo.ReadLine
            Dim atributos_linea As String() = nueva_linea.Split(";")
            If atributos_linea(col_sexo) = _Sexo Then
                atributos_linea(col_sexo) = sexo
            End If
            'Recomponemos la línea
            nueva_linea = ""
            For i = 0 To atributos_linea.Length - 2
                nueva_linea = nueva_linea & atributos_linea(i) & ";"
            Next
            copia.WriteLine(nueva_linea)
        End While
        Catch
            archivo.Close()
            copia.Close()
            System.IO.File.Delete(origen & ".tmp")
            Throw
        End Try
        'Cerramos los objetos utilizados
        archivo.Close()
        copia.Close()
        System.IO.File.Delete(origen)
        FileSystem.Rename(origen & ".tmp", origen)
        tipoError = ""
        escribe_mensaje("El archivo ha sido corregido." & vbCrLf & "Se va a iniciar de nuevo el proceso...", Color.Blue)
        Me.Extremadura()
    End Sub

    ''' <summary>
    ''' Replaces the old breed with the chosen one in the Madrid RIIA file. The column depends on
    ''' the previous error message: one mentioning `caprina` means index 5, and otherwise index 4.
    ''' </summary>
    Private Sub CorregirRazaMadridRIIA()
        Dim raza As String = Me.cmbRazas.Text
        Me.cmbRazas.Visible = False
        Me.cmbRazas.Text = ""
        Me.Controls.Remove(cmbRazas)
        Me.Controls.Remove(Etiqueta)
        Me.Controls.Remove(aceptar)
        GradientPanelXP1.Controls.Remove(cmbRazas)
        GradientPanelXP1.Controls.Remove(Etiqueta)
        GradientPanelXP1.Controls.Remove(aceptar)

        Me.Width = 226
        Me.Update()

        Dim caprino As Boolean = False
        If mensaje_anterior.Contains("caprina") Then
            caprino = True
        End If
        Dim col_raza As Integer
        If caprino Then
            col_raza = 5
        Else
            col_raza = 4
        End If

        'Recorremos el archivo para corregirlo
        Dim archivo As New System.IO.StreamReader(origen, System.Text.Encoding.Default)
        archivo.Peek()
        Dim copia As New System.IO.StreamWriter(origen & ".tmp", False, archivo.CurrentEncoding)
        Try
        While archivo.EndOfStream = False
            Dim nueva_linea As String = ""
            nueva_linea = archivo.ReadLine
            Dim atributos_linea As String() = nueva_linea.Split(";")
            ' The breed is compared without regard to case, so `merina` matches a stored `MERINA`.
            ' The written value keeps the combo's own casing.
            If atributos_linea(col_raza).ToUpper = _RazaAntigua.ToUpper Then
                atributos_linea(col_raza) = raza
            End If
            'Recomponemos la línea
            nueva_linea = ""
            For i = 0 To atributos_linea.Length - 2
                nueva_linea = nueva_linea & atributos_linea(i) & ";"
            Next
            copia.WriteLine(nueva_linea)
        End While
        Catch
            archivo.Close()
            copia.Close()
            System.IO.File.Delete(origen & ".tmp")
            Throw
        End Try
        'Cerramos los objetos utilizados
        archivo.Close()
        copia.Close()
        System.IO.File.Delete(origen)
        FileSystem.Rename(origen & ".tmp", origen)
        tipoError = ""
        escribe_mensaje("El archivo ha sido corregido." & vbCrLf & "Se va a iniciar de nuevo el proceso...", Color.Blue)
        Me.MadridRIIA()
    End Sub

    ''' <summary>
    ''' The genotyping file keeps breed at index 6 for both species, so no species check is needed.
    ''' </summary>
    Private Sub CorregirRazaMadridgenotipado()
        Dim raza As String = Me.cmbRazas.Text
        Me.cmbRazas.Visible = False
        Me.cmbRazas.Text = ""
        Me.Controls.Remove(cmbRazas)
        Me.Controls.Remove(Etiqueta)
        Me.Controls.Remove(aceptar)
        GradientPanelXP1.Controls.Remove(cmbRazas)
        GradientPanelXP1.Controls.Remove(Etiqueta)
        GradientPanelXP1.Controls.Remove(aceptar)

        Me.Width = 226
        Me.Update()

        Dim col_raza As Integer = 6

        'Recorremos el archivo para corregirlo
        Dim archivo As New System.IO.StreamReader(origen, System.Text.Encoding.Default)
        archivo.Peek()
        Dim copia As New System.IO.StreamWriter(origen & ".tmp", False, archivo.CurrentEncoding)
        Try
        While archivo.EndOfStream = False
            Dim nueva_linea As String = ""
            nueva_linea = archivo.ReadLine
            Dim atributos_linea As String() = nueva_linea.Split(";")
            If atributos_linea(col_raza).ToUpper = _RazaAntigua.ToUpper Then
                atributos_linea(col_raza) = raza
            End If
            'Recomponemos la línea
            nueva_linea = ""
            For i = 0 To atributos_linea.Length - 2
                nueva_linea = nueva_linea & atributos_linea(i) & ";"
            Next
            copia.WriteLine(nueva_linea)
        End While
        Catch
            archivo.Close()
            copia.Close()
            System.IO.File.Delete(origen & ".tmp")
            Throw
        End Try
        'Cerramos los objetos utilizados
        archivo.Close()
        copia.Close()
        System.IO.File.Delete(origen)
        FileSystem.Rename(origen & ".tmp", origen)
        tipoError = ""
        escribe_mensaje("El archivo ha sido corregido." & vbCrLf & "Se va a iniciar de nuevo el proceso...", Color.Blue)
        MadridGenotipado()
    End Sub
#End Region

#Region "Correcciones raza CLM"
    ''' <summary>
    ''' Fixes the breed in CLM files. The column is derived from both the error code and the species
    ''' named in the last message.
    ''' </summary>
    Private Sub CorregirRazaCLM()
        Dim raza As String = Me.cmbRazas.Text
        Me.cmbRazas.Visible = False
        Me.cmbRazas.Text = ""
        Me.Controls.Remove(cmbRazas)
        Me.Controls.Remove(Etiqueta)
        Me.Controls.Remove(aceptar)
        GradientPanelXP1.Controls.Remove(cmbRazas)
        GradientPanelXP1.Controls.Remove(Etiqueta)
        GradientPanelXP1.Controls.Remove(aceptar)

        Me.Width = 226
        Me.Update()

        Dim caprino As Boolean = False
        If mensaje_anterior.Contains("caprina") Then
            caprino = True
        End If
        Dim col_raza As Integer
        Dim desplazamiento As Integer = 0
        Dim col_a_contrastar As Integer = 8
        ' Only codes ending exactly in `CLMO` or `CLMC` (first-generation CLM) shift the breed
        ' column by one and check index 9. `Raza_CLMO2` ends in `O2`, so it keeps an offset of 0
        ' and checks index 8.
        If tipoError.EndsWith("CLMO") Or tipoError.EndsWith("CLMC") Then
            desplazamiento = 1
            col_a_contrastar = 9
        End If
        ' Example: `Raza_CLMC` with a goat message gives 3 + 1 = 4. `Raza_CLMO2` with a sheep
        ' message gives 4 + 0 = 4. `Raza_CLMC2` with a goat message gives 3.
        If caprino Then
            col_raza = 3 + desplazamiento
        Else
            col_raza = 4 + desplazamiento
        End If

        'Recorremos el archivo para corregirlo
        Dim archivo As New System.IO.StreamReader(origen)
        Dim copia As New System.IO.StreamWriter(origen & ".tmp")
        Try
        While archivo.EndOfStream = False
            Dim nueva_linea As String = ""
            nueva_linea = archivo.ReadLine
            Dim atributos_linea As String() = nueva_linea.Split(";")
            ' Lines with an empty check column are passed through unchanged. The breed match here
            ' is case-sensitive, unlike the Madrid breed fixes.
            If atributos_linea(col_a_contrastar) <> "" Then
                If atributos_linea(col_raza) = _RazaAntigua Then
                    'Si hemos encontrado líneas a corregirlas
                    atributos_linea(col_raza) = raza
                End If
                'Recomponemos la línea
                nueva_linea = ""
                For i = 0 To atributos_linea.Length - 2
                    nueva_linea = nueva_linea & atributos_linea(i) & ";"
                Next
            End If
            copia.WriteLine(nueva_linea)
        End While
        Catch
            archivo.Close()
            copia.Close()
            System.IO.File.Delete(origen & ".tmp")
            Throw
        End Try
        'Cerramos los objetos utilizados
        archivo.Close()
        copia.Close()
        System.IO.File.Delete(origen)
        FileSystem.Rename(origen & ".tmp", origen)
        escribe_mensaje("El archivo ha sido corregido." & vbCrLf & "Se va a iniciar de nuevo el proceso...", Color.Blue)
        ' A trailing `2` in the code sends the rerun to the CLM2 conversion. Every other code
        ' reruns the first CLM conversion.
        If tipoError.EndsWith("2") Then
            tipoError = ""
            CastillaLaMancha2()
        Else
            tipoError = ""
            CastillaLaMancha()
        End If
    End Sub
#End Region

#Region "Correcciones CYL"
    ''' <summary>
    ''' The match on index 7 ignores case. A selection not listed in the `Select Case` leaves the
    ''' field as it was, but the matching line is still rebuilt.
    ''' </summary>
    Private Sub CorregirTipoIDCYL()
        'Lee el txt de origen (columna 8 "Tipo identificación") y sustituye las letras de bocle por las 
        'Que usa cyl (Cr, Subc, Bcr . . .)
        Dim nuevo_tipo As String = Me.cmbRazas.Text
        Me.cmbRazas.Text = ""
        Me.cmbRazas.Visible = False
        Me.Controls.Remove(cmbRazas)
        Me.Controls.Remove(Etiqueta)
        Me.Controls.Remove(aceptar)
        GradientPanelXP1.Controls.Remove(cmbRazas)
        GradientPanelXP1.Controls.Remove(Etiqueta)
        GradientPanelXP1.Controls.Remove(aceptar)
        Me.Width = 226
        Me.Update()
        Dim archivo As New System.IO.StreamReader(origen, System.Text.Encoding.Default)
        archivo.Peek()
        ' The temporary path is made by replacing `.txt` in `origen` with `.txt.tmp`. The same
        ' expression is repeated for the delete and the rename below, so all three must stay
        ' identical.
        Dim copia As New System.IO.StreamWriter(origen.Replace(".txt", ".txt.tmp"), False, archivo.CurrentEncoding)

        Try
        While archivo.EndOfStream = False

            Dim linea As String = archivo.ReadLine
            Dim atributos_linea As String() = linea.Split(";")
            Dim linea_nueva As String = linea

            ' Only lines whose type field equals `_TipoID` are rebuilt. Other lines are written
            ' back exactly as read, including lines that do not end in `;`.
            If atributos_linea(7).ToUpper = _TipoID.ToUpper Then
                Select Case nuevo_tipo.ToLower
                    Case "crotal"
                        atributos_linea(7) = "Cr"
                    Case "bolo + crotal"
                        atributos_linea(7) = "BCr"
                    Case "subcutáneo"
                        atributos_linea(7) = "Subc"
                    Case "crotal electrónico"
                        atributos_linea(7) = "Cr.e"
                    Case "bolo + 2 crotales"
                        atributos_linea(7) = "B2Cr"
                End Select

                'Recomponemos la línea
                linea_nueva = ""
                For i = 0 To atributos_linea.Length - 2
                    linea_nueva = linea_nueva & atributos_linea(i) & ";"
                Next
            End If
            copia.WriteLine(linea_nueva)
        End While
        Catch
            ' The cleanup here closes the writer before the reader. The order does not matter as
            ' long as both are closed before the temporary file is deleted.
            copia.Close()
            archivo.Close()
            System.IO.File.Delete(origen.Replace(".txt", ".txt.tmp"))
            Throw
        End Try
        copia.Close()
        archivo.Close()

        System.IO.File.Delete(origen)
        FileSystem.Rename(origen.Replace(".txt", ".txt.tmp"), origen)
        escribe_mensaje("Archivo corregido" & vbCrLf & "Iniciando de nuevo el proceso...", Color.Blue)
        ' `tipoError` is not cleared before the CYL conversion reruns.
        CYL()
    End Sub
#End Region

#Region "Correcciones CLM 2 -engorde"
    ''' <summary>
    ''' Same flow as the CYL fix, but on index 5, with CLM's own codes and no double-tag option. It
    ''' does not rerun any conversion; the message asks the user to start the process again.
    ''' </summary>
    Private Sub CorregirTipoIDCLM2()
        'Lee el txt de origen (columna 6 "Tipo identificación") y sustituye las letras de bocle por las 
        'que usa CLM (Cr, Ch, BCr . . .)
        Dim nuevo_tipo As String = Me.cmbRazas.Text
        Me.cmbRazas.Text = ""
        Me.cmbRazas.Visible = False
        Me.Controls.Remove(cmbRazas)
        Me.Controls.Remove(Etiqueta)
        Me.Controls.Remove(aceptar)
        GradientPanelXP1.Controls.Remove(cmbRazas)
        GradientPanelXP1.Controls.Remove(Etiqueta)
        GradientPanelXP1.Controls.Remove(aceptar)
        Me.Width = 226
        Me.Update()
        Dim archivo As New System.IO.StreamReader(origen, System.Text.Encoding.Default)
        archivo.Peek()
        Dim copia As New System.IO.StreamWriter(origen.Replace(".txt", ".txt.tmp"), False, archivo.CurrentEncoding)

        Try
        While archivo.EndOfStream = False
            Dim linea As String = archivo.ReadLine
            Dim atributos_linea As String() = linea.Split(";")
            Dim linea_nueva As String = linea
            ' Matching ignores case. For example, a chosen `Subcutáneo` becomes `Ch` on every line
            ' whose type equals `_TipoID`.
            If atributos_linea(5).ToUpper = _TipoID.ToUpper Then
                Select Case nuevo_tipo.ToLower
                    Case "crotal"
                        atributos_linea(5) = "Cr"
                    Case "bolo + crotal"
                        atributos_linea(5) = "BCr"
                    Case "subcutáneo"
                        atributos_linea(5) = "Ch"
                    Case "crotal electrónico"
                        atributos_linea(5) = "CrE"
                End Select
                'Recomponemos la línea
                linea_nueva = ""
                For i = 0 To atributos_linea.Length - 2
                    linea_nueva = linea_nueva & atributos_linea(i) & ";"
                Next
            End If
            copia.WriteLine(linea_nueva)
        End While
        Catch
            copia.Close()
            archivo.Close()
            System.IO.File.Delete(origen.Replace(".txt", ".txt.tmp"))
            Throw
        End Try
        copia.Close()
        archivo.Close()

        System.IO.File.Delete(origen)
        FileSystem.Rename(origen.Replace(".txt", ".txt.tmp"), origen)
        escribe_mensaje("Archivo corregido" & vbCrLf & "Inicie de nuevo el proceso por favor", Color.Blue)
    End Sub
#End Region

#Region "Ángra"

    ''' <summary>
    ''' Spaces are stripped from the chosen reason, so `U R` is written as `UR`.
    ''' </summary>
    Private Sub CorregirBajaGarsanor()
        'Esta corrección pasa en las bajas de Garsanor. No nos envían el colectivo
        'por lo que no las podemos calcular. La solución es que el proveedor nos
        'envíe los movimientos del día antes, pero a veces vienen fuera de plazo y
        'no afectan al ordeño. En estos casos les decimos que nos cambien el motivo
        'de la baja a UR, que es la utilizan para encerrarlas.
        Dim nuevo_motivo As String = Me.cmbRazas.Text.Replace(" ", "")
        Me.cmbRazas.Text = ""
        Me.cmbRazas.Visible = False
        Me.Controls.Remove(cmbRazas)
        Me.Controls.Remove(Etiqueta)
        Me.Controls.Remove(aceptar)
        GradientPanelXP1.Controls.Remove(cmbRazas)
        GradientPanelXP1.Controls.Remove(Etiqueta)
        GradientPanelXP1.Controls.Remove(aceptar)
        Me.Width = 226
        Me.Update()
        Dim archivo As New System.IO.StreamReader(origen, System.Text.Encoding.Default)
        archivo.Peek()
        Dim copia As New System.IO.StreamWriter(origen.Replace(".txt", ".txt.tmp"), False, archivo.CurrentEncoding)
        Try
        While archivo.EndOfStream = False
            Dim linea As String = archivo.ReadLine
            Dim atributos As String() = linea.Split(";")
            ' A line is changed only when index 24 is exactly `S` and index 18 is empty. `And`
            ' evaluates both sides, so every line needs at least 25 fields or the Catch runs.
            If atributos(24) = "S" And atributos(18) = "" Then
                atributos(18) = nuevo_motivo
            End If
            ' Every line is rebuilt, whether or not it was changed, using the same
            ' drop-the-last-element join as the other corrections.
            Dim mens_linea As String = ""
            For i = 0 To atributos.Length - 2
                mens_linea &= atributos(i) & ";"
            Next
            copia.WriteLine(mens_linea)
        End While
        Catch
            archivo.Close()
            copia.Close()
            System.IO.File.Delete(origen.Replace(".txt", ".txt.tmp"))
            Throw
        End Try
        archivo.Close()
        copia.Close()
        System.IO.File.Delete(origen)
        FileSystem.Rename(origen.Replace(".txt", ".txt.tmp"), origen)
        escribe_mensaje("Archivo corregido" & vbCrLf & "Iniciando de nuevo el proceso...", Color.Blue)
        ' Reruns the Garsanor conversion on the corrected file without clearing `tipoError`.
        Garsanor()
    End Sub

#End Region

    Private Sub radioCustom_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles radioCustom.CheckedChanged
        ' The name box is editable only while the custom option is selected.
        If radioCustom.Checked Then
            txtNombre.Enabled = True
        Else
            txtNombre.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' This handler has no `Handles` clause. `sender.checked` is late-bound, so it relies on Option
    ''' Strict being off and on the sender exposing a `Checked` property. `DoEvents` processes
    ''' pending window messages before the notice is written.
    ''' </summary>
    Private Sub CheckBox1_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Application.DoEvents()
        If sender.checked Then
            escribe_mensaje("La corrección se aplicará a todos los que tengan el mismo error.", Color.Blue)
        Else : escribe_mensaje("La corrección se aplicará sólo a la línea en la que se ha encontrado el error.", Color.Blue)

        End If
    End Sub

    Private Sub L_conversores_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles L_conversores.SelectedIndexChanged
    End Sub
End Class

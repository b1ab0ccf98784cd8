' Corrects one field in semicolon-separated data files, using a value the user typed into txtDNI
' or picked in cmbRazas. Each correction routine follows the same order. It reads the input first,
' removes the input controls from both the form and GradientPanelXP1, shrinks the form to width
' 226 and then rewrites the file. The file path comes from origen, from RutaDelLog(origen) or from
' miErrorCLM.getarchivo. tipoError selects the column, the file and which routine restarts
' afterwards, and fields such as _Explotacion, _Edad or _DNIAntiguo hold the old value to look
' for. Two rewrite styles are used: streaming into a temporary sibling file that then replaces the
' original, or loading all lines with ReadAllLines and writing them back.
Imports System.Runtime.InteropServices
Imports Lybra.Todas
Imports Lybra.Forms.DPI
Imports System.Runtime.InteropServices.Marshal
Imports Lybra.Services
Imports System.IO
Imports System.Data.OleDb
Imports System.Management
Imports System.Security.Permissions

Partial Public Class conversiones
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Replaces column 2 of every line whose value equals _Explotacion with the typed value, then
    ''' restarts DorratorSangrado.
    ''' </summary>
    Private Sub CorregirCrotalDorratorSangrado()
        ' Captured before the controls are removed; the rest of the method uses only this copy.
        Dim nuevoValor As String = txtDNI.Text
        ' The controls are removed from both the form and GradientPanelXP1, so they go whichever
        ' parent holds them. Removing a control that is not in a collection does nothing.
        Controls.Remove(txtDNI)
        Controls.Remove(Etiqueta)
        Controls.Remove(aceptar)
        GradientPanelXP1.Controls.Remove(txtDNI)
        GradientPanelXP1.Controls.Remove(Etiqueta)
        GradientPanelXP1.Controls.Remove(aceptar)
        ' Shrinks the form back to its compact width. Update repaints it before the file work
        ' blocks the UI thread.
        Width = 226
        Update()
        ' Lines are streamed from origen into a sibling "<origen>.tmp" file, which is hidden while
        ' it is written.
        Dim sr As New StreamReader(origen)
        Dim sw As New StreamWriter(origen + ".tmp")
        Dim FI As New FileInfo(origen + ".tmp")
        FI.Attributes = FileAttributes.Hidden
        While Not sr.EndOfStream
            Dim reg As String = sr.ReadLine
            ' Column 2 is replaced only when the line has at least three fields and the field
            ' equals _Explotacion exactly (case-sensitive). Other lines pass through the rebuild
            ' unchanged.
            Dim array() As String = reg.Split(";")
            If array.Length > 2 AndAlso array(2) = _Explotacion Then array(2) = nuevoValor
            Dim cadena As String = ""
            ' Writes every element except the last, each followed by ';'. "A;B;X;" splits into A,
            ' B, X and "", and comes back as "A;B;NEW;". An empty line splits into one element and
            ' is written as an empty line.
            For i As Integer = 0 To array.Length - 2
                cadena = cadena & array(i) & ";"
            Next
            sw.WriteLine(cadena)
        End While
        ' Both streams must be closed before origen can be deleted and the temp file renamed over
        ' it.
        sw.Close()
        sr.Close()
        sw.Dispose()
        sr.Dispose()
        IO.File.Delete(origen)
        ' Clearing the hidden attribute before the rename means the rewritten origen ends up with
        ' normal attributes.
        FI.Attributes = FileAttributes.Normal
        ' Rename is the Visual Basic file-system function. origen was deleted just above, so the
        ' target name is free.
        Rename(origen & ".tmp", origen)
        escribe_mensaje("El archivo ha sido corregido." + vbNewLine + "Se va a reiniciar el proceso", Color.Blue)
        ' Clearing tipoError means the restarted run begins with no pending error.
        tipoError = ""
        DorratorSangrado()
    End Sub

    ''' <summary>
    ''' Forwards the accept click to Aceptado.
    ''' </summary>
    Private Sub aceptar_andalucia_click(ByVal sender As Object, ByVal e As System.EventArgs)
        Aceptado()
    End Sub

    ''' <summary>
    ''' Same rewrite as CorregirCrotalDorratorSangrado on column 6, restarting ItaliaPrionics.
    ''' </summary>
    Private Sub CorregirExploItalia()
        Dim nuevoValor As String = txtDNI.Text
        Controls.Remove(txtDNI)
        Controls.Remove(Etiqueta)
        Controls.Remove(aceptar)
        GradientPanelXP1.Controls.Remove(txtDNI)
        GradientPanelXP1.Controls.Remove(Etiqueta)
        GradientPanelXP1.Controls.Remove(aceptar)
        Width = 226
        Update()
        Dim sr As New StreamReader(origen)
        Dim sw As New StreamWriter(origen + ".tmp")
        Dim FI As New FileInfo(origen + ".tmp")
        FI.Attributes = FileAttributes.Hidden
        While Not sr.EndOfStream
            Dim reg As String = sr.ReadLine
            Dim array() As String = reg.Split(";")
            ' Compares column 6 (the seventh field) with _Explotacion, so the line needs at least
            ' seven fields.
            If array.Length > 6 AndAlso array(6) = _Explotacion Then array(6) = nuevoValor
            Dim cadena As String = ""
            For i As Integer = 0 To array.Length - 2
                cadena = cadena & array(i) & ";"
            Next
            sw.WriteLine(cadena)
        End While
        sw.Close()
        sr.Close()
        sw.Dispose()
        sr.Dispose()
        IO.File.Delete(origen)
        FI.Attributes = FileAttributes.Normal
        Rename(origen & ".tmp", origen)
        escribe_mensaje("The file bas been repaired." + vbNewLine + "The process is restarting", Color.Blue)
        tipoError = ""
        ' Restarts the ItaliaPrionics process on the corrected file.
        ItaliaPrionics()
    End Sub

    ''' <summary>
    ''' Uses the same temp-file rewrite, replacing column 9 where it equals _Muestras, then restarts
    ''' ItaliaPrionics.
    ''' </summary>
    Private Sub CorregirEquipoMuestrasItalia()
        Dim nuevoValor As String = txtDNI.Text
        Controls.Remove(txtDNI)
        Controls.Remove(Etiqueta)
        Controls.Remove(aceptar)
        GradientPanelXP1.Controls.Remove(txtDNI)
        GradientPanelXP1.Controls.Remove(Etiqueta)
        GradientPanelXP1.Controls.Remove(aceptar)
        Width = 226
        Update()
        Dim sr As New StreamReader(origen)
        Dim sw As New StreamWriter(origen + ".tmp")
        Dim FI As New FileInfo(origen + ".tmp")
        FI.Attributes = FileAttributes.Hidden
        While Not sr.EndOfStream
            Dim reg As String = sr.ReadLine
            Dim array() As String = reg.Split(";")
            ' Only lines with at least ten fields are considered.
            If array.Length > 9 AndAlso array(9) = _Muestras Then array(9) = nuevoValor
            Dim cadena As String = ""
            For i As Integer = 0 To array.Length - 2
                cadena = cadena & array(i) & ";"
            Next
            sw.WriteLine(cadena)
        End While
        sw.Close()
        sr.Close()
        sw.Dispose()
        sr.Dispose()
        IO.File.Delete(origen)
        FI.Attributes = FileAttributes.Normal
        Rename(origen & ".tmp", origen)
        escribe_mensaje("The file bas been repaired." + vbNewLine + "The process is restarting", Color.Blue)
        tipoError = ""
        ItaliaPrionics()
    End Sub

    ''' <summary>
    ''' Uses the same temp-file rewrite, replacing column 11 where it equals _nslector, then
    ''' restarts ItaliaPrionics.
    ''' </summary>
    Private Sub CorregirNSLectorItalia()
        Dim nuevoValor As String = txtDNI.Text
        Controls.Remove(txtDNI)
        Controls.Remove(Etiqueta)
        Controls.Remove(aceptar)
        GradientPanelXP1.Controls.Remove(txtDNI)
        GradientPanelXP1.Controls.Remove(Etiqueta)
        GradientPanelXP1.Controls.Remove(aceptar)
        Width = 226
        Update()
        Dim sr As New StreamReader(origen)
        Dim sw As New StreamWriter(origen + ".tmp")
        Dim FI As New FileInfo(origen + ".tmp")
        FI.Attributes = FileAttributes.Hidden
        While Not sr.EndOfStream
            Dim reg As String = sr.ReadLine
            Dim array() As String = reg.Split(";")
            If array.Length > 11 AndAlso array(11) = _nslector Then array(11) = nuevoValor
            Dim cadena As String = ""
            For i As Integer = 0 To array.Length - 2
                cadena = cadena & array(i) & ";"
            Next
            sw.WriteLine(cadena)
        End While
        sw.Close()
        sr.Close()
        sw.Dispose()
        sr.Dispose()
        IO.File.Delete(origen)
        FI.Attributes = FileAttributes.Normal
        Rename(origen & ".tmp", origen)
        escribe_mensaje("The file bas been repaired." + vbNewLine + "The process is restarting", Color.Blue)
        tipoError = ""
        ItaliaPrionics()
    End Sub

    ''' <summary>
    ''' Uses the same temp-file rewrite on column 5 where it equals _Edad, but only once the typed
    ''' value parses as an Integer.
    ''' </summary>
    Private Sub CorregirEdadItalia()
        Dim nuevoValor As String = txtDNI.Text
        Controls.Remove(txtDNI)
        Controls.Remove(Etiqueta)
        Controls.Remove(aceptar)
        GradientPanelXP1.Controls.Remove(txtDNI)
        GradientPanelXP1.Controls.Remove(Etiqueta)
        GradientPanelXP1.Controls.Remove(aceptar)
        Width = 226
        Update()
        ' Integer.Parse is only a check. "12" or " -3 " pass, and the raw text, spaces included,
        ' is what gets written. "" or "12a" throw, hand control back to
        ' genera_controles_andalucia(False) and leave the file untouched.
        Try
            Dim prueba As Integer = Integer.Parse(nuevoValor)
        Catch ex As Exception
            genera_controles_andalucia(False)
            Exit Sub
        End Try
        Dim sr As New StreamReader(origen)
        Dim sw As New StreamWriter(origen + ".tmp")
        Dim FI As New FileInfo(origen + ".tmp")
        FI.Attributes = FileAttributes.Hidden
        While Not sr.EndOfStream
            Dim reg As String = sr.ReadLine
            Dim array() As String = reg.Split(";")
            If array.Length > 5 AndAlso array(5) = _Edad Then array(5) = nuevoValor
            Dim cadena As String = ""
            For i As Integer = 0 To array.Length - 2
                cadena = cadena & array(i) & ";"
            Next
            sw.WriteLine(cadena)
        End While
        sw.Close()
        sr.Close()
        sw.Dispose()
        sr.Dispose()
        IO.File.Delete(origen)
        FI.Attributes = FileAttributes.Normal
        Rename(origen & ".tmp", origen)
        escribe_mensaje("The file bas been repaired." + vbNewLine + "The process is restarting", Color.Blue)
        tipoError = ""
        ItaliaPrionics()
    End Sub

    ''' <summary>
    ''' Replaces the old breed _RazaAntigua with the text chosen in cmbRazas, then restarts
    ''' Extremadura.
    ''' </summary>
    Private Sub CorregirRazaEXT()
        Dim newRAZA As String = cmbRazas.Text
        ' The chosen text is already saved in newRAZA, so the combo can be hidden and emptied
        ' here.
        cmbRazas.Visible = False
        cmbRazas.Text = ""
        Controls.Remove(cmbRazas)
        Controls.Remove(Etiqueta)
        Controls.Remove(aceptar)
        GradientPanelXP1.Controls.Remove(cmbRazas)
        GradientPanelXP1.Controls.Remove(Etiqueta)
        GradientPanelXP1.Controls.Remove(aceptar)
        Width = 226
        Update()
        Dim Explotaciones As Boolean
        ' A tipoError of "Raza_EXTO" selects column 3; any other value selects column 4.
        If tipoError = "Raza_EXTO" Then Explotaciones = True
        Dim sr As New StreamReader(origen)
        ' Unlike the other stream rewrites, this temp file is not marked hidden.
        Dim sw As New StreamWriter(origen + ".tmp")
        Dim colRaza As Int16
        If Explotaciones = True Then
            colRaza = 3 'Explotaciones
        Else
            colRaza = 4 'Muestras
        End If

        While Not sr.EndOfStream
            Dim cadena As String = ""
            Dim reg As String = sr.ReadLine
            Dim array() As String = reg.Split(";")
            ' Both sides are uppercased before comparing, so "abc" in the file matches an old
            ' value of "ABC".
            If array.Length > colRaza AndAlso array(colRaza).ToUpper = _RazaAntigua.ToUpper Then array(colRaza) = newRAZA
            Dim j As Integer = 0
            ' Same rebuild as the other routines: the last element after the final ';' is not
            ' written.
            For j = 0 To array.Length - 2
                cadena = cadena & array(j) & ";"
            Next
            sw.WriteLine(cadena)
        End While
        sw.Close()
        sr.Close()
        IO.File.Delete(origen)
        Rename(origen + ".tmp", origen)
        tipoError = ""
        Extremadura()
    End Sub

    ''' <summary>
    ''' Validates the replacement identifier. A valid one goes to CorregirDNIenFichero; an invalid
    ''' one gets an error message and the input controls are rebuilt.
    ''' </summary>
    Public Sub CompruebaDNI()
        Dim NumeroNIF As Boolean = True
        ' Only the first character of the typed text picks the check. A leading digit selects
        ' Verificar_NIF; anything else, including empty text, selects Verificar_CIF.
        If txtDNI.Text.Length > 0 AndAlso Char.IsNumber(txtDNI.Text.Substring(0, 1)) Then
            NumeroNIF = True
        Else
            NumeroNIF = False
        End If
        Controls.Remove(txtDNI)
        Controls.Remove(Etiqueta)
        Controls.Remove(aceptar)
        GradientPanelXP1.Controls.Remove(txtDNI)
        GradientPanelXP1.Controls.Remove(Etiqueta)
        GradientPanelXP1.Controls.Remove(aceptar)
        Width = 226
        Update()
        Dim compruebaNIF As Boolean = False
        ' The value checked and later written is AuxDni, not txtDNI.Text. The CIF branch
        ' substitutes "" when AuxDni is Nothing.
        If NumeroNIF = True Then compruebaNIF = Verificar_NIF(AuxDni, "")
        If NumeroNIF = False Then compruebaNIF = Verificar_CIF(If(AuxDni, ""), "")
        If compruebaNIF = True Then CorregirDNIenFichero(_DNIAntiguo, AuxDni)
        If compruebaNIF = False Then
            escribe_mensaje("Ha escrito un DNI no válido", Color.Red)
            ' Pauses briefly through espera so the message is shown before the input controls are
            ' rebuilt.
            espera(0.2)
            genera_controles_andalucia(False)
        End If
    End Sub

    Public Sub correccionDNI(ByVal linea As Integer, ByVal DNIantiguo As String, ByVal Ruta As String)
    End Sub


    ''' <summary>
    ''' Rewrites origen, replacing the identifier in the column chosen by tipoError wherever it
    ''' equals _DNIAntiguo. It then restarts Andalucia or CYL.
    ''' </summary>
    Public Sub CorregirDNIenFichero(ByVal DniAntiguo As String, ByVal nuevoDNI As String)
        ' The parameter is overwritten with the _DNIAntiguo field, so the value passed in has no
        ' effect.
        DniAntiguo = _DNIAntiguo
        Dim sr As New StreamReader(origen)
        ' Output goes to "<origen>_", which replaces origen once every line is processed.
        Dim sw As New StreamWriter(origen & "_")
        Dim cadena As String
        Dim finlinea, i As Integer
        i = 0
        Dim aux As String
        finlinea = 0
        Dim arrElementos As New ArrayList
        arrElementos.Clear()
        Dim origenaux As Integer = 0
        ' Removes dashes and uppercases, so "12345678-z" becomes "12345678Z".
        nuevoDNI = Replace(nuevoDNI, "-", "").ToUpper
        Dim miarray() As Char
        Dim caracter As String
        Dim longitud As Integer
        Dim posDNI As Integer
        Do Until sr.EndOfStream
            arrElementos.Clear()
            origenaux = 0
            aux = sr.ReadLine
            miarray = aux.ToCharArray
            longitud = aux.Length
            i = 0
            ' Manual split. The loop runs to i = longitud, one past the last character; that index
            ' throws and the empty Catch swallows it. Text after the final ';' is never added, so
            ' "a;b;c" yields a and b.
            Do Until i > longitud
                Try
                    caracter = miarray(i)
                    If caracter = ";" Then
                        arrElementos.Add(aux.Substring(origenaux, i - origenaux))
                        origenaux = i + 1
                    End If
                Catch ex As Exception
                End Try
                i += 1
            Loop
            ' A line without any ';' produces no fields and is left out of the output file
            ' entirely.
            If arrElementos.Count > 0 Then
                Dim DNI As String = If(arrElementos.Count > 3, arrElementos.Item(3).ToString, "")

                cadena = ""
                ' "DNI_and" compares column 3 and "DNI_CyL" compares column 8. With any other
                ' tipoError, posDNI keeps its earlier value, starting at 0.
                If tipoError = "DNI_and" Then
                    posDNI = 3
                ElseIf tipoError = "DNI_CyL" Then
                    posDNI = 8
                End If

                If arrElementos.Count > posDNI AndAlso arrElementos.Item(posDNI).ToString = DniAntiguo Then
                    ' Matching lines are rebuilt from the collected fields, each followed by ';',
                    ' with the new identifier at posDNI. Non-matching lines are copied exactly as
                    ' read.
                    For s As Integer = 0 To arrElementos.Count - 1
                        If s = posDNI Then
                            cadena &= nuevoDNI & ";"
                        Else
                            cadena &= arrElementos.Item(s).ToString & ";"

                        End If
                    Next
                Else
                    cadena = aux
                End If
                sw.WriteLine(cadena)
            End If
        Loop
        sr.Close()
        sw.Close()
        ' Kill and Rename are Visual Basic file-system functions. Both streams were closed just
        ' above so the swap can happen.
        Kill(origen)
        Rename(origen & "_", origen)
        escribe_mensaje("Se ha corregido el archivo. Se va a iniciar de nuevo el proceso...", Color.Blue)
        ' The restart is chosen by substring: "DNI_and" uppercases to "DNI_AND" and runs
        ' Andalucia; "DNI_CyL" becomes "DNI_CYL" and runs CYL. tipoError is cleared only inside
        ' these branches.
        If tipoError.ToUpper.Contains("AND") Then
            tipoError = ""
            Andalucia()
        ElseIf tipoError.ToUpper.Contains("CYL") Then
            tipoError = ""
            CYL()
        End If
    End Sub

    ''' <summary>
    ''' Corrects a 12-character farm code in column 5 + ClmConBusquedas. It does not restart
    ''' anything; the message asks the user to start the process again.
    ''' </summary>
    Private Sub CorregirExplotacionCLMS()
        Dim nuevoValor As String = txtDNI.Text.Trim.ToUpper
        Controls.Remove(txtDNI)
        Controls.Remove(Etiqueta)
        Controls.Remove(aceptar)
        GradientPanelXP1.Controls.Remove(txtDNI)
        GradientPanelXP1.Controls.Remove(Etiqueta)
        GradientPanelXP1.Controls.Remove(aceptar)
        Width = 226
        Update()
        ' The check reads txtDNI after its removal, which still works because the control keeps
        ' its text. An input other than exactly 12 characters after trimming shows an error, calls
        ' genera_controles_andalucia(True) and leaves the file untouched.
        If txtDNI.Text.Trim.Length <> 12 Then
            escribe_mensaje("La explotación introducida no es válida", Color.Red)
            genera_controles_andalucia(True)
            Exit Sub
        End If
        Dim origenAux As String
        ' "Explo_CLMS" edits origen itself; "Explo_CLMSL" edits the file path RutaDelLog derives
        ' from origen.
        If tipoError = "Explo_CLMS" Then
            origenAux = origen
        ElseIf tipoError = "Explo_CLMSL" Then
            origenAux = RutaDelLog(origen)
        End If
        ' The whole file is loaded into memory, edited in the array, then written back.
        Dim ArchivoCorregido() As String = IO.File.ReadAllLines(origenAux)
        If chkTodos IsNot Nothing Then
            ' With chkTodos ticked, every row whose column equals _Explotacion gets the new value,
            ' and every row must have at least 6 + ClmConBusquedas fields. For example,
            ' ClmConBusquedas = 1 targets index 6. Each row is rebuilt without its last element.
            If chkTodos.Checked Then
                For fila As Integer = 0 To ArchivoCorregido.Length - 1
                    Dim linea() As String = ArchivoCorregido(fila).Split(";")
                    If linea(5 + ClmConBusquedas) = _Explotacion Then linea(5 + ClmConBusquedas) = nuevoValor
                    ArchivoCorregido(fila) = ""
                    For i As Integer = 0 To linea.Length - 2
                        ArchivoCorregido(fila) &= linea(i) & ";"
                    Next
                Next
            Else
                ' Otherwise only the error row changes, and its column is replaced
                ' unconditionally. lineaError is 1-based, so lineaError = 3 edits array index 2.
                Dim linea() As String = ArchivoCorregido(lineaError - 1).Split(";")
                linea(ClmConBusquedas + 5) = nuevoValor
                Dim nuevaLinea As String = ""
                For Each campo As String In linea
                    nuevaLinea &= campo & ";"
                Next
                ' Joining every field with ';' and then removing the final separator reproduces
                ' the row with the same field count. Unlike the all-rows path, no element is
                ' dropped.
                ArchivoCorregido(lineaError - 1) = nuevaLinea.Remove(nuevaLinea.Length - 1)
            End If
        Else
            Dim linea() As String = ArchivoCorregido(lineaError - 1).Split(";")
            linea(ClmConBusquedas + 5) = nuevoValor
            Dim nuevaLinea As String = ""
            For Each campo As String In linea
                nuevaLinea &= campo & ";"
            Next
            ArchivoCorregido(lineaError - 1) = nuevaLinea.Remove(nuevaLinea.Length - 1)
        End If
        ' The original is deleted and a new file is written with the edited lines.
        IO.File.Delete(origenAux)
        IO.File.WriteAllLines(origenAux, ArchivoCorregido)
        escribe_mensaje("Se ha corregido el archivo. Inicie de nuevo el proceso...", Color.Blue)
    End Sub

    ''' <summary>
    ''' Same as CorregirExplotacionCLMS, but on column 7 of the error's file, with no column offset.
    ''' </summary>
    Private Sub CorregirExplotacionCLMS2()
        Dim nuevoValor As String = txtDNI.Text.Trim.ToUpper
        Controls.Remove(txtDNI)
        Controls.Remove(Etiqueta)
        Controls.Remove(aceptar)
        GradientPanelXP1.Controls.Remove(txtDNI)
        GradientPanelXP1.Controls.Remove(Etiqueta)
        GradientPanelXP1.Controls.Remove(aceptar)
        Width = 226
        Update()
        If txtDNI.Text.Trim.Length <> 12 Then
            escribe_mensaje("La explotación introducida no es válida", Color.Red)
            genera_controles_andalucia(True)
            Exit Sub
        End If
        Dim origenAux As String
        ' Only "Explo_CLMS2" sets the path, which is taken from miErrorCLM.getarchivo.
        If tipoError = "Explo_CLMS2" Then
            origenAux = miErrorCLM.getarchivo
        End If
        Dim ArchivoCorregido() As String = IO.File.ReadAllLines(origenAux)
        If chkTodos IsNot Nothing Then
            If chkTodos.Checked Then
                For fila As Integer = 0 To ArchivoCorregido.Length - 1
                    Dim linea() As String = ArchivoCorregido(fila).Split(";")
                    ' Index 7 is read on every row, so each row needs at least eight fields.
                    If linea(7) = _Explotacion Then linea(7) = nuevoValor
                    ArchivoCorregido(fila) = ""
                    For i As Integer = 0 To linea.Length - 2
                        ArchivoCorregido(fila) &= linea(i) & ";"
                    Next
                Next
            Else
                Dim linea() As String = ArchivoCorregido(lineaError - 1).Split(";")
                ' The single-row path replaces index 7 unconditionally on row lineaError - 1.
                linea(7) = nuevoValor
                Dim nuevaLinea As String = ""
                For Each campo As String In linea
                    nuevaLinea &= campo & ";"
                Next
                ArchivoCorregido(lineaError - 1) = nuevaLinea.Remove(nuevaLinea.Length - 1)
            End If
        Else
            Dim linea() As String = ArchivoCorregido(lineaError - 1).Split(";")
            linea(7) = nuevoValor
            Dim nuevaLinea As String = ""
            For Each campo As String In linea
                nuevaLinea &= campo & ";"
            Next
            ArchivoCorregido(lineaError - 1) = nuevaLinea.Remove(nuevaLinea.Length - 1)
        End If
        IO.File.Delete(origenAux)
        IO.File.WriteAllLines(origenAux, ArchivoCorregido)
        escribe_mensaje("Se ha corregido el archivo. Inicie de nuevo el proceso...", Color.Blue)
    End Sub

    ''' <summary>
    ''' Species fix for CLM files, in column 6 plus ClmConBusquedas of the error's file.
    ''' </summary>
    Private Sub CorregirEspecieCLMR()
        ' newEspecie(0) below takes only the first character of the uppercased combo text, so
        ' "abc" writes "A". An empty selection throws there.
        Dim newEspecie As String = cmbRazas.Text.ToUpper
        Controls.Remove(cmbRazas)
        Controls.Remove(Etiqueta)
        Controls.Remove(aceptar)
        ' chkTodos is taken off the panel but still read below. Removing it from the collection
        ' does not dispose it, so Checked keeps the user's choice.
        GradientPanelXP1.Controls.Remove(chkTodos)
        GradientPanelXP1.Controls.Remove(txtDNI)
        GradientPanelXP1.Controls.Remove(Etiqueta)
        GradientPanelXP1.Controls.Remove(aceptar)
        Width = 226
        Update()
        Dim origenAux As String
        ' Only "Especie_CLMR" sets the path, from miErrorCLM.getarchivo.
        If tipoError = "Especie_CLMR" Then
            origenAux = miErrorCLM.getarchivo
        End If
        Dim ArchivoCorregido() As String = IO.File.ReadAllLines(origenAux)
        If chkTodos IsNot Nothing Then
            If chkTodos.Checked Then
                For fila As Integer = 0 To ArchivoCorregido.Length - 1
                    Dim linea() As String = ArchivoCorregido(fila).Split(";")
                    ' An exact match against _Especie is required. Each row needs at least 7 +
                    ' ClmConBusquedas fields and is rebuilt without its last element.
                    If linea(6 + ClmConBusquedas) = _Especie Then linea(6 + ClmConBusquedas) = newEspecie(0)
                    ArchivoCorregido(fila) = ""
                    For i As Integer = 0 To linea.Length - 2
                        ArchivoCorregido(fila) &= linea(i) & ";"
                    Next
                Next
            Else
                Dim linea() As String = ArchivoCorregido(lineaError - 1).Split(";")

                ' Single-row path: row lineaError - 1 gets the first letter unconditionally, and
                ' all of its fields are kept.
                linea(ClmConBusquedas + 6) = newEspecie(0)
                Dim nuevaLinea As String = ""
                For Each campo As String In linea
                    nuevaLinea &= campo & ";"
                Next
                ArchivoCorregido(lineaError - 1) = nuevaLinea.Remove(nuevaLinea.Length - 1)
            End If
        Else
            Dim linea() As String = ArchivoCorregido(lineaError - 1).Split(";")
            linea(ClmConBusquedas + 6) = newEspecie(0)

            Dim nuevaLinea As String = ""
            For Each campo As String In linea
                nuevaLinea &= campo & ";"
            Next
            ArchivoCorregido(lineaError - 1) = nuevaLinea.Remove(nuevaLinea.Length - 1)
        End If

        ' The original is deleted and the edited lines are written in its place; the user then
        ' restarts the process by hand.
        IO.File.Delete(origenAux)
        IO.File.WriteAllLines(origenAux, ArchivoCorregido)
        escribe_mensaje("Se ha corregido el archivo. Inicie de nuevo el proceso...", Color.Blue)
    End Sub


End Class

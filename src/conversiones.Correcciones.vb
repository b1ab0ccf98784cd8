Imports System.IO

Partial Public Class conversiones
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Aries breed (Raza_Aries): column 6 of every line holding _RazaAntigua gets the breed picked
    ''' from rzaries.und, then galnetia runs again.
    ''' </summary>
    Private Sub correccionRazaAries()
        CorregirCampoOrigen(cmbRazas, cmbRazas.Text, Function(c) 6, _RazaAntigua)
        galnetia()
    End Sub

    ''' <summary>
    ''' Andalucía Aries breed (Raza_Aries_AND): the sheep breed is column 6 (species "0"), the goat
    ''' breed column 7 (species "1"); then ariesTubo runs again.
    ''' </summary>
    Private Sub correccionRazaAriesAND()
        CorregirCampoOrigen(cmbRazas, cmbRazas.Text, Function(c) If(c(5) = "1", 7, 6), _RazaAntigua)
        ariesTubo()
    End Sub

    ''' <summary>
    ''' Andalucía breed: Razas_ANDAO is the sheep breed in column 6, Razas_ANDAC the goat breed in
    ''' column 7. Andalucia runs again.
    ''' </summary>
    Private Sub correccionRazaAND()
        Dim columna As Integer = If(tipoError = "Razas_ANDAC", 7, 6)
        CorregirCampoOrigen(cmbRazas, cmbRazas.Text, Function(c) columna, _RazaAntigua)
        Andalucia()
    End Sub

    ''' <summary>
    ''' Valencia breed (Raza_ValenciaO / Raza_ValenciaC): the code typed replaces column 2, then
    ''' RIIAOC runs again, as after a date correction.
    ''' </summary>
    Private Sub CorreccionRazaValencia()
        CorregirCampoOrigen(txtDNI, txtDNI.Text.Trim, Function(c) 2, _RazaAntigua)
        RIIAOC()
    End Sub

    ''' <summary>
    ''' Valencia holding (Explo_Valencia): the 12 digits typed replace column 5.
    ''' </summary>
    Private Sub CorreccionExplotacionValencia()
        CorregirCampoOrigen(txtDNI, txtDNI.Text.Trim, Function(c) 5, _Explotacion)
        RIIAOC()
    End Sub

    ''' <summary>
    ''' Canary Islands holding (Explo_Canarias): the code typed replaces column 1, then
    ''' IslasCanarias runs again.
    ''' </summary>
    Private Sub CorreccionExplotacionCanarias()
        CorregirCampoOrigen(txtDNI, txtDNI.Text.Trim.ToUpper, Function(c) 1, _Explotacion)
        IslasCanarias()
    End Sub

    ''' <summary>
    ''' Shared by the corrections above: hides the input, the prompt and the button, writes nuevo in
    ''' the column that columna gives for each line whose value there equals antiguo, and clears
    ''' tipoError for the re-run. Lines end in ";", so the empty last piece is skipped and each
    ''' field gets its ";" back.
    ''' </summary>
    Private Sub CorregirCampoOrigen(ByVal entrada As Control, ByVal nuevo As String, ByVal columna As Func(Of String(), Integer), ByVal antiguo As String)
        Controls.Remove(entrada)
        Controls.Remove(Etiqueta)
        Controls.Remove(aceptar)
        GradientPanelXP1.Controls.Remove(entrada)
        GradientPanelXP1.Controls.Remove(Etiqueta)
        GradientPanelXP1.Controls.Remove(aceptar)
        Width = 226
        Update()
        Dim lineas() As String = File.ReadAllLines(origen, System.Text.Encoding.Default)
        For fila As Integer = 0 To lineas.Length - 1
            Dim campos() As String = lineas(fila).Split(";")
            Dim n As Integer = columna(campos)
            If campos.Length > n AndAlso campos(n) = antiguo Then
                campos(n) = nuevo
                lineas(fila) = ""
                For i As Integer = 0 To campos.Length - 2
                    lineas(fila) &= campos(i) & ";"
                Next
            End If
        Next
        File.WriteAllLines(origen, lineas, System.Text.Encoding.Default)
        escribe_mensaje("Fichero corregido." & vbCr & "Se va a iniciar de nuevo el proceso...", Color.Blue)
        tipoError = ""
    End Sub

End Class

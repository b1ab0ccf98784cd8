Imports System.IO

''' <summary>
''' Comunidad Valenciana tuberculin test: asks for the veterinarian and the test dates, then writes
''' the reader's list as a ";" text file, one line per animal, under the RIIAOC folder of destino and
''' opens it. ToString returns the last message; a bad line throws after setting it.
''' </summary>
Public Class TuberculosisValencia
    Private origen As String
    Private padre As conversiones
    Private mensaje As String

    Public Sub New(ByVal _origen As String, ByVal _padre As conversiones)
        ' Llamada necesaria para el diseñador.
        InitializeComponent()
        origen = _origen
        padre = _padre
    End Sub

    Private Sub cmdAceptar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdAceptar.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub cmdCancelar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancelar.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    ''' <summary>
    ''' The file is written once the dialog has closed with OK, so that an error reaches the caller.
    ''' </summary>
    Public Shadows Function ShowDialog() As DialogResult
        Dim resultado As DialogResult = MyBase.ShowDialog()
        If resultado = System.Windows.Forms.DialogResult.OK Then Convertir()
        Return resultado
    End Function

    ''' <summary>
    ''' Layout: chip;crotal;especie;nacimiento;identificación;sexo;aviar 0 h;aviar 72 h;bovina 0 h;
    ''' bovina 72 h;resultado;campo 12;explotación;tubo;campo 15;campo 16; The farm may carry "ES"
    ''' and must have 12 characters without it.
    ''' </summary>
    Private Sub Convertir()
        Dim lineas() As String = File.ReadAllLines(origen)
        Dim salida As New List(Of String)
        salida.Add("Explotacion;Chip;Crotal;Especie;Nacimiento;Identificacion;Sexo;Aviar0;Aviar72;Bovina0;Bovina72;Resultado;Campo12;Tubo;Campo15;Campo16;Veterinario;Inoculacion;Lectura")
        Dim fechas As String = ";" & txtVeterinario.Text & ";" & dtpInoculacion.Value.ToString("dd/MM/yyyy") & ";" & dtpLectura.Value.ToString("dd/MM/yyyy")
        For j As Integer = 0 To lineas.Length - 1
            If lineas(j).Trim = "" Then Continue For
            If j Mod 100 = 0 Then
                padre.label1.Text = "Líneas procesadas: " & j
                Application.DoEvents()
            End If
            Dim c() As String = lineas(j).Split(";")
            Dim explo As String = c(12).ToUpper
            If explo.StartsWith("ES") Then explo = explo.Substring(2)
            If explo.Length <> 12 Then
                varios._Explotacion = c(12)
                mensaje = "Error en la explotación(" & c(12) & ")(Línea: " & j + 1 & ")"
                Throw New Exception(mensaje)
            End If
            Dim linea As String = "ES" & explo
            For i As Integer = 0 To 15
                If i <> 12 Then linea &= ";" & c(i)
            Next
            salida.Add(linea & fechas)
        Next

        Dim dest As String = iniaccess.INIRead(My.Application.Info.DirectoryPath & "\settings.ini", "General", "Destino", My.Computer.FileSystem.SpecialDirectories.MyDocuments & "\Miveto\Unitransfer")
        If Not dest.EndsWith("\") Then dest &= "\"
        dest &= "RIIAOC"
        If Not Directory.Exists(dest) Then Directory.CreateDirectory(dest)
        Dim nombre As String = NombreLibre(dest & "\Tuberculosis " & Now.ToString("yyyyMMdd_HHmm"), ".txt")
        File.WriteAllLines(nombre, salida.ToArray)
        Process.Start(nombre)
        mensaje = "Proceso finalizado con éxito" & vbNewLine & "Animales: " & salida.Count - 1
    End Sub

    Public Overrides Function ToString() As String
        Return mensaje
    End Function
End Class

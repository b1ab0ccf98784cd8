' Test helper: the path a user takes from the main window to a converter.
Public Module AyudasConversiones

    ' The main window over a new destino folder holding the given data files (name, lines),
    ' made and shown as the program does.
    Public Function AbrirPrincipal(ByVal destino As String) As universal.Form1
        FijarDestino(destino)
        Dialogos.Vigilar()
        Dim f As New universal.Form1()
        f.Show()
        Application.DoEvents()
        Return f
    End Function

    ' Chooses the data file in LDatos with "Detectar posibles conversiones" on: returns the
    ' conversions window that opens (Nothing when none opens).
    Public Function AbrirConversiones(ByVal f As universal.Form1, ByVal fichero As String) As universal.conversiones
        f.permitir_conversiones.Checked = True
        Dim item As ListViewItem = f.LDatos.Items.Cast(Of ListViewItem)().First(Function(i) i.Text = fichero)
        f.LDatos.SelectedItems.Clear()
        item.Selected = True
        item.Focused = True
        Dialogos.Lanzar(f.LDatos, "OnItemActivate")
        Return Application.OpenForms.OfType(Of universal.conversiones)().LastOrDefault()
    End Function

    ' Double-clicks a converter's label in the conversions window.
    Public Sub Ejecutar(ByVal c As universal.conversiones, ByVal etiqueta As String)
        Dim item As ListViewItem = c.L_conversores.Items.Cast(Of ListViewItem)().First(Function(i) i.Text = etiqueta)
        c.L_conversores.SelectedItems.Clear()
        item.Selected = True
        Dialogos.Lanzar(c.L_conversores, "OnDoubleClick")
    End Sub

    ' From data file to converter: writes the file into a new destino, opens the main window,
    ' detects and runs the label. Returns the conversions window (its label1 holds the result).
    Public Function Convertir(ByVal fichero As String, ByVal lineas As String(), ByVal etiqueta As String, Optional ByRef destino As String = Nothing) As universal.conversiones
        destino = NuevaCarpeta()
        File.WriteAllLines(Path.Combine(destino, fichero), lineas, System.Text.Encoding.Default)
        Dim f As universal.Form1 = AbrirPrincipal(destino)
        Dim c As universal.conversiones = AbrirConversiones(f, fichero)
        Assert.NotNull(c)
        Assert.Contains(etiqueta, c.L_conversores.Items.Cast(Of ListViewItem)().Select(Function(i) i.Text))
        Ejecutar(c, etiqueta)
        Return c
    End Function

    ' Fills the correction screen now shown: the value goes into its combo or text box, then Aceptar.
    Public Function Corregir(ByVal c As universal.conversiones, ByVal valor As String) As Control
        Dim controles = c.GradientPanelXP1.Controls.Cast(Of Control)()
        Dim entrada As Control = controles.Last(Function(x) x.Visible AndAlso (TypeOf x Is ComboBox OrElse TypeOf x Is TextBox))
        If TypeOf entrada Is ComboBox Then Assert.Contains(valor, CType(entrada, ComboBox).Items.Cast(Of Object)().Select(Function(o) o.ToString))
        entrada.Text = valor
        Pulsar(controles.Last(Function(x) x.Text = "Aceptar"))
        Return entrada
    End Function

End Module

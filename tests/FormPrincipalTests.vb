' The main window's jobs: data and program lists, detection, the reader, the data folder.
Public Class FormPrincipalTests

    ''' <summary>
    ''' Stands in for the reader device. LlenarLector rebuilds it, and the send, receive and delete
    ''' tests read the program and data files back from it.
    ''' </summary>
    Private ReadOnly lector As String = Path.Combine(Carpeta, "lector")

    ' The main window over destino, made as the program makes it (its default instance, which
    ' Avanzadas reads back).
    Private Function Principal(ByVal destino As String) As universal.Form1
        FijarDestino(destino)
        ' Starts the shared timer before the window loads, so any message box it raises is
        ' answered and logged in Dialogos.Mensajes instead of blocking the test.
        Dialogos.Vigilar()
        ' The My.Forms default instance is rebuilt once the previous one is disposed. Each test's
        ' closing f.Close() therefore lets the next test get a fresh window.
        Dim f As universal.Form1 = universal.My.MyProject.Forms.Form1
        f.Show()
        ' Lets Load and the first paint run before the test touches the lists.
        Application.DoEvents()
        Return f
    End Function

    Private Sub Elegir(ByVal lista As ListView, ByVal texto As String)
        ' First throws when no item has that text, so a list that failed to fill shows up here.
        Dim item As ListViewItem = lista.Items.Cast(Of ListViewItem)().First(Function(i) i.Text = texto)
        ' Clearing first leaves only this item in SelectedItems. The item is also focused, so
        ' handlers reading either the selected or the focused item see the same file.
        lista.SelectedItems.Clear()
        item.Selected = True
        item.Focused = True
        Application.DoEvents()
    End Sub

    Private Function Programa(ByVal lineas As String()) As String
        ' A GUID name cannot clash with a real program in the shared programas folder. Each caller
        ' deletes it in its Finally block.
        Dim nombre As String = "prueba_" & Guid.NewGuid().ToString("N") & ".txt"
        Directory.CreateDirectory(Path.Combine(Carpeta, "programas"))
        File.WriteAllLines(Path.Combine(Carpeta, "programas", nombre), lineas)
        Return nombre
    End Function

    Private Sub LlenarLector(ParamArray lineas As String())
        ' Recursive delete also removes the programa subfolder left by an earlier test.
        If Directory.Exists(lector) Then Directory.Delete(lector, True)
        Directory.CreateDirectory(lector)
        ' With no lines no registros.txt is written, which leaves the reader empty for the
        ' "nothing to receive" case.
        If lineas.Length > 0 Then File.WriteAllLines(Path.Combine(lector, "registros.txt"), lineas)
    End Sub

    <Fact>
    Public Sub DetectarOfreceLosConversoresDeCadaFormato()
        Dim destino As String = NuevaCarpeta()
        ' One line per format: cyl.txt and murcia.txt each match one converter, and otro.txt
        ' matches none.
        File.WriteAllLines(Path.Combine(destino, "cyl.txt"), {"O;12345678901234567890123;0001;H;0034;123456789012;01/02/2020;CHUR;ES12345;1;"})
        File.WriteAllLines(Path.Combine(destino, "murcia.txt"), {"12345678901234567890123;01/02/20;10:30;"})
        File.WriteAllLines(Path.Combine(destino, "otro.txt"), {"0000"})
        Dim f As universal.Form1 = Principal(destino)
        Try
            f.permitir_conversiones.Checked = True
            Elegir(f.LDatos, "cyl.txt")
            Dialogos.Lanzar(f.LDatos, "OnItemActivate")
            Assert.Contains("Identificación Castilla y León", f.lista_conversores)
            Assert.DoesNotContain("Recenso Murcia", f.lista_conversores)
            ' Every activation may open its own conversions window, so Last takes the newest one.
            Dim c As universal.conversiones = Application.OpenForms.OfType(Of universal.conversiones)().Last()
            Assert.Contains("Identificación Castilla y León", c.L_conversores.Items.Cast(Of ListViewItem)().Select(Function(i) i.Text))
            Elegir(f.LDatos, "murcia.txt")
            Dialogos.Lanzar(f.LDatos, "OnItemActivate")
            Assert.Equal({"Recenso Murcia"}, f.lista_conversores)
            Elegir(f.LDatos, "otro.txt")
            Dialogos.Lanzar(f.LDatos, "OnItemActivate")
            Assert.Empty(f.lista_conversores)
            ' With detection off, choosing a file opens nothing.
            Dim abiertas As Integer = Application.OpenForms.Count
            f.permitir_conversiones.Checked = False
            Dialogos.Lanzar(f.LDatos, "OnItemActivate")
            ' Comparing the count of open forms catches any window at all, not just a conversions
            ' one.
            Assert.Equal(abiertas, Application.OpenForms.Count)
        Finally
            ' Closes every conversions window opened above, even when an assertion failed.
            For Each c As Form In Application.OpenForms.OfType(Of universal.conversiones)().ToList()
                c.Close()
            Next
            f.Close()
        End Try
    End Sub

    <Fact>
    Public Sub RecibirGuardaYListaLosRegistrosDelLector()
        Dim destino As String = NuevaCarpeta()
        LlenarLector("12345678901234567890123;01/02/20;10:30;", "12345678901234567890124;01/02/20;10:31;")
        Dim f As universal.Form1 = Principal(destino)
        Try
            Dialogos.Pulsar(f.b_recibir_datos)
            ' Single checks that exactly one file was written to destino.
            Dim recibido As String = Directory.GetFiles(destino).Single()
            Assert.Equal({"12345678901234567890123;01/02/20;10:30;", "12345678901234567890124;01/02/20;10:31;"}, File.ReadAllLines(recibido))
            Assert.Equal({Path.GetFileName(recibido)}, f.LDatos.Items.Cast(Of ListViewItem)().Select(Function(i) i.Text))
            ' An empty reader gives no file.
            LlenarLector()
            ' Without this, the empty-reader step below would still find the first received file
            ' and Assert.Empty would fail.
            File.Delete(recibido)
            Dialogos.Pulsar(f.b_recibir_datos)
            Assert.Empty(Directory.GetFiles(destino))
        Finally
            f.Close()
        End Try
    End Sub

    <Fact>
    Public Sub EnviarPoneElProgramaYLosDatosPreparadosEnElLector()
        Dim destino As String = NuevaCarpeta()
        File.WriteAllLines(Path.Combine(destino, "partida.txt"), {"Crotal;Explotacion;Fecha;Raza;", "724000012345678;ES071234567890;01/03/2024;Rasa"})
        Dim nombre As String = Programa({"LOG_false"})
        LlenarLector("viejo;")
        Dim f As universal.Form1 = Principal(destino)
        Try
            Elegir(f.Lprogramas, nombre)
            ' Registered before the click, because the Avanzadas dialog is modal. Pulsar only
            ' returns once the timer's tick, running inside that modal loop, has filled in the
            ' form and pressed Aceptar.
            Dialogos.AlAbrirse(Of universal.Avanzadas)(Sub(a)
                                                          a.txtRutaPrincipal.Text = Path.Combine(destino, "partida.txt")
                                                          a.optCompleto.Checked = True
                                                          Dialogos.Pulsar(a.cmdAceptar)
                                                      End Sub)
            Dialogos.Pulsar(f.b_enviar_datos)
            Assert.Equal({"LOG_false"}, File.ReadAllLines(Path.Combine(lector, "programa", nombre)))
            ' Only the prepared file remains at the top level, so the old registros.txt from
            ' LlenarLector was replaced.
            Assert.Equal({"partida.txt.tmp"}, Directory.GetFiles(lector).Select(Function(x) Path.GetFileName(x)))
            ' The header row is dropped and "ES" is cut from the farm field, so ES071234567890
            ' becomes 071234567890. A closing ";" is added.
            Assert.Equal({"724000012345678;071234567890;01/03/2024;Rasa;"}, File.ReadAllLines(Path.Combine(lector, "partida.txt.tmp")))
        Finally
            f.Close()
            File.Delete(Path.Combine(Carpeta, "programas", nombre))
        End Try
    End Sub

    <Fact>
    Public Sub BorrarVaciaElLectorSoloTrasConfirmar()
        Dim nombre As String = Programa({"LOG_false"})
        LlenarLector("12345678901234567890123;01/02/20;10:30;")
        Dim f As universal.Form1 = Principal(NuevaCarpeta())
        Try
            Elegir(f.Lprogramas, nombre)
            ' The first answer is Cancel, so the reader keeps its one data file.
            Dialogos.AlAbrirse(Of universal.AdverBorrarFichero)(Sub(a) Dialogos.Pulsar(a.cmdCancelar))
            Dialogos.Pulsar(f.b_borrar)
            Assert.Single(Directory.GetFiles(lector))
            Dialogos.AlAbrirse(Of universal.AdverBorrarFichero)(Sub(a) Dialogos.Pulsar(a.cmdAceptar))
            Dialogos.Pulsar(f.b_borrar)
            Assert.Empty(Directory.GetFiles(lector))
            ' GetFiles above lists the top level only, so the program copied into the programa
            ' subfolder is expected to survive the delete.
            Assert.True(File.Exists(Path.Combine(lector, "programa", nombre)))
        Finally
            f.Close()
            File.Delete(Path.Combine(Carpeta, "programas", nombre))
        End Try
    End Sub

    <Fact>
    Public Sub LaCarpetaElegidaSeGuardaYSeLista()
        Dim nueva As String = NuevaCarpeta()
        File.WriteAllText(Path.Combine(nueva, "x.txt"), "1;")
        Dim f As universal.Form1 = Principal(NuevaCarpeta())
        Try
            ' Mono's folder dialog is a form of its own: the folder is set on the component and the
            ' form closed with OK, as its Aceptar button does.
            Dialogos.AlAbrirse(Of Form)(Sub(d)
                                            ' Only the component's SelectedPath is set here.
                                            ' Setting DialogResult on the dialog form closes its
                                            ' modal loop.
                                            f.FolderBrowserDialog1.SelectedPath = nueva
                                            d.DialogResult = DialogResult.OK
                                        End Sub)
            ' The answer is registered for any Form, which Form1 would also match. It reaches the
            ' folder dialog because no tick can run between registering and this click, and each
            ' tick walks the open forms newest first.
            Dialogos.Pulsar(f.b_carpeta_defecto)
            ' The chosen folder is stored in settings.ini under General/destino.
            Assert.Equal(nueva, LybraVb.iniaccess.INIRead(Path.Combine(Carpeta, "settings.ini"), "General", "destino", ""))
            Assert.Equal({"x.txt"}, f.LDatos.Items.Cast(Of ListViewItem)().Select(Function(i) i.Text))
        Finally
            f.Close()
        End Try
    End Sub

    <Fact>
    Public Sub EliminarBorraElFicheroElegido()
        Dim destino As String = NuevaCarpeta()
        File.WriteAllText(Path.Combine(destino, "d.txt"), "1;")
        Dim nombre As String = Programa({"LOG_false"})
        Dim f As universal.Form1 = Principal(destino)
        Try
            Elegir(f.LDatos, "d.txt")
            Dialogos.AlAbrirse(Of universal.AdverBorrarFichero)(Sub(a) Dialogos.Pulsar(a.cmdAceptar))
            f.b_eliminar_datos.PerformClick()
            Assert.False(File.Exists(Path.Combine(destino, "d.txt")))
            ' d.txt was the only file in destino, so the refreshed list is empty.
            Assert.Empty(f.LDatos.Items)
            Elegir(f.Lprogramas, nombre)
            Dialogos.AlAbrirse(Of universal.AdverBorrarFichero)(Sub(a) Dialogos.Pulsar(a.cmdAceptar))
            f.EliminarToolStripMenuItem.PerformClick()
            Assert.False(File.Exists(Path.Combine(Carpeta, "programas", nombre)))
            Assert.DoesNotContain(nombre, f.Lprogramas.Items.Cast(Of ListViewItem)().Select(Function(i) i.Text))
        Finally
            f.Close()
            ' File.Delete does not throw when the file is already gone, so this cleanup also works
            ' after the test deleted it.
            File.Delete(Path.Combine(Carpeta, "programas", nombre))
        End Try
    End Sub

End Class

' Lets the user pick real breed names to replace the generic pure and crossbred breed codes for
' sheep and goats in a semicolon-separated file whose path is given at construction. The
' constructor enables only the breed lists whose flag is set, then loads both breed catalogues
' from the application's data folder. On accept, the file is rewritten line by line into a
' temporary copy, which replaces the original only if the whole pass succeeds.
Imports System.IO


Public Class F_AndaluciaMestizo

    Private Ruta As String
    ''' <summary>
    ''' Each catalogue line is kept unsplit: its first field is the name shown in the lists, and its
    ''' second is the code returned by the lookup functions.
    ''' </summary>
    Private ArrayCaprino As New ArrayList
    Private ArrayOvino As New ArrayList

    ''' <summary>
    ''' Each flag enables one list, and ModificarFichero only changes codes whose list is enabled,
    ''' so a disabled list leaves those records as they are.
    ''' </summary>
    Public Sub New(ByVal _Ruta As String, ByVal OvMestiza As Boolean, ByVal OvPuras As Boolean, ByVal CbMestiza As Boolean, ByVal CbPuras As Boolean)
        Ruta = _Ruta
        Me.InitializeComponent()
        If OvPuras Then
            CmbRazasO1.Enabled = True
        Else
            CmbRazasO1.Enabled = False
        End If

        If OvMestiza Then
            cmbRazasO2.Enabled = True
        Else
            cmbRazasO2.Enabled = False
        End If

        If CbPuras Then
            cmbRazasC1.Enabled = True
        Else
            cmbRazasC1.Enabled = False
        End If

        If CbMestiza Then
            cmbRazasC2.Enabled = True
        Else
            cmbRazasC2.Enabled = False
        End If
        CargarCombos()
    End Sub

    Public Sub CargarCombos()
        'Raza de ganado ovino
        CmbRazasO1.Items.Clear()
        cmbRazasO2.Items.Clear()
        ArrayOvino.Clear()
        ' Both sheep lists get the same names, and a line without a semicolon still adds its whole
        ' text as a name.
        Dim reader As New StreamReader(My.Application.Info.DirectoryPath & "\data\rzando.und")
        Dim linea As String
        While Not reader.EndOfStream
            linea = reader.ReadLine()
            ArrayOvino.Add(linea)
            Dim dato() As String = linea.Split(";")
            CmbRazasO1.Items.Add(dato(0))
            cmbRazasO2.Items.Add(dato(0))
        End While
        reader.Close()
        reader.Dispose()

        'Raza de ganado caprino
        cmbRazasC1.Items.Clear()
        cmbRazasC2.Items.Clear()
        ArrayCaprino.Clear()
        reader = New StreamReader(My.Application.Info.DirectoryPath & "\data\rzandc.und")

        While Not reader.EndOfStream
            linea = reader.ReadLine()
            Dim dato() As String = linea.Split(";")
            ArrayCaprino.Add(linea)
            cmbRazasC1.Items.Add(dato(0))
            cmbRazasC2.Items.Add(dato(0))
        End While
        reader.Close()
        reader.Dispose()
    End Sub

    Private Sub cmdAceptar_Click(sender As System.Object, e As System.EventArgs) Handles cmdAceptar.Click
        ModificarFichero()
        Me.Close()
    End Sub

    Public Sub ModificarFichero()
        Dim TipoGanado As String
        Dim RazaOvPura As String
        Dim RazaOvMestiza As String
        Dim RazaCbPura As String
        Dim RazaCbMestiza As String
        Dim reader As New StreamReader(Ruta)
        Dim writer As New StreamWriter(Ruta + ".tmp")
        Try
        While Not reader.EndOfStream
            Dim linea As String = reader.ReadLine()
            Dim Dato() As String = linea.Split(";")
            'Comparamos que sea ovino o caprino
            TipoGanado = Dato(7)
            If TipoGanado = "3" Then
                If CmbRazasO1.Enabled = True Then
                    RazaOvPura = Dato(9)
                    If RazaOvPura = "15" Then
                        If CmbRazasO1.Text <> "" Then
                            'Reemplazamos la raza pura con la raza
                            Dato(9) = CodigoRazaOvino(CmbRazasO1.Text)
                        End If
                    End If
                End If
                ' This check reads Dato(9) after the pure-breed replacement above, so it tests the
                ' code as that step left it.
                If cmbRazasO2.Enabled = True Then
                    RazaOvMestiza = Dato(9)
                    If RazaOvMestiza = "16" Then
                        If cmbRazasO2.Text <> "" Then
                            'Reemplazamos la raza mestiza con la raza
                            Dato(9) = CodigoRazaOvino(cmbRazasO2.Text)
                        End If
                    End If
                End If
            ElseIf TipoGanado = "2" Then
                If cmbRazasC1.Enabled = True Then
                    RazaCbPura = Dato(9)
                    If RazaCbPura = "8" Then
                        If cmbRazasC1.Text <> "" Then
                            'Reemplazamos la raza pura con la raza
                            Dato(9) = CodigoRazaCaprino(cmbRazasC1.Text)
                        End If
                    End If
                End If
                If cmbRazasC2.Enabled = True Then
                    RazaCbMestiza = Dato(9)
                    If RazaCbMestiza = "9" Then
                        If cmbRazasC2.Text <> "" Then
                            'Reemplazamos la raza mestiza con la raza
                            Dato(9) = CodigoRazaCaprino(cmbRazasC2.Text)
                        End If
                    End If
                End If
            End If
            Dim Cadena As String = ""
            ' Stopping one short of the end drops the last split element. For a line ending in a
            ' semicolon that element is empty, so a;b; splits into a, b and an empty string and is
            ' written back as a;b;.
            For i As Integer = 0 To Dato.Length - 2
                Cadena = Cadena & Dato(i) & ";"
            Next
            writer.WriteLine(Cadena)
        End While
        Catch
            ' Closing both streams and deleting the temporary file before rethrowing leaves the
            ' original unchanged. The exception also escapes cmdAceptar_Click before Me.Close, so
            ' the form stays open.
            writer.Close()
            reader.Close()
            File.Delete(Ruta & ".tmp")
            Throw
        End Try
        writer.Close()
        reader.Close()
        ' The original is deleted only after both streams are closed, and then the temporary copy
        ' takes its name.
        File.Delete(Ruta)
        Rename(Ruta & ".tmp", Ruta)
    End Sub

    ''' <summary>
    ''' Compares the name case-insensitively with each catalogue line's first field and returns the
    ''' second field. A name that matches no line throws, which aborts the rewrite.
    ''' </summary>
    Public Function CodigoRazaOvino(ByVal Raza As String)
        For i As Integer = 0 To ArrayOvino.Count - 1
            Dim Resultado() As String = ArrayOvino(i).ToString.Split(";")
            If Resultado(0).ToUpper = Raza.ToUpper Then
                Return Resultado(1)
            End If
        Next
        Throw New Exception("Error en la raza.")
    End Function

    ''' <summary>
    ''' Does the same lookup as CodigoRazaOvino, against the goat catalogue.
    ''' </summary>
    Public Function CodigoRazaCaprino(ByVal Raza As String)
        For i As Integer = 0 To ArrayCaprino.Count - 1
            Dim Resultado() As String = ArrayCaprino(i).ToString.Split(";")
            If Resultado(0).ToUpper = Raza.ToUpper Then
                Return Resultado(1)
            End If
        Next
        Throw New Exception("Error en la raza.")
    End Function

    Private Sub cmdCancelar_Click(sender As System.Object, e As System.EventArgs) Handles cmdCancelar.Click
        Me.Close()
    End Sub

    Private Sub F_AndaluciaMestizo_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

    End Sub
End Class

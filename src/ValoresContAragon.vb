Imports System.IO

Public Class ValoresContAragon
    ' The continuous Aragón file carries only IDs and reading dates: the holding, sex, birth date,
    ' species and breed asked here are written for every animal.
    Public Sub New(ByVal fechaLectura As Date)

        ' Llamada necesaria para el diseñador.
        InitializeComponent()
        ' The birth can't be later than the first reading.
        dtpNac.MaxDate = fechaLectura.Date
        dtpNac.Value = fechaLectura.Date
        cmbSexo.Items.AddRange(New Object() {"Hembra", "Macho"})
        cmbEspecie.Items.AddRange(New Object() {"Ovino", "Caprino"})
        ' Breeds are the codes before the first ';' of rzargn.und, as the converter reads them.
        Dim r As New StreamReader(AppDomain.CurrentDomain.BaseDirectory & "data\rzargn.und")
        Do While r.EndOfStream = False
            cmbRaza.Items.Add(r.ReadLine.Split(";"c)(0))
        Loop
        r.Close()

    End Sub
    Public ReadOnly Property Explotacion() As String
        Get
            Return txtExplotacion.Text.Trim
        End Get
    End Property
    Public ReadOnly Property Sexo() As String
        Get
            Return cmbSexo.Text
        End Get
    End Property
    Public ReadOnly Property fNac() As String
        Get
            Return dtpNac.Value.ToString("dd/MM/yyyy")
        End Get
    End Property
    Public ReadOnly Property especie() As String
        Get
            Return cmbEspecie.Text
        End Get
    End Property
    Public ReadOnly Property raza() As String
        Get
            Return cmbRaza.Text
        End Get
    End Property
    Private Sub cmdAceptar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdAceptar.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub
    Private Sub cmdCancelar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancelar.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub
End Class

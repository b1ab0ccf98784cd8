' Stand-in for Microsoft Word (a host program, not available here): CreateObject("Word.Application")
' finds Aplicacion by its ProgId. Only the members the program calls, late-bound: the typed text is
' kept, and Visible = True shows it in a plain window.
Imports System.Runtime.InteropServices

Namespace SustitutoWord

    <ProgId("Word.Application")>
    Public Class Aplicacion
        Friend ReadOnly Texto As New System.Text.StringBuilder
        Private _visible As Boolean

        Public ReadOnly Property Documents As New Documentos(Me)

        Public ReadOnly Property Selection As New Seleccion(Me)

        Public Property Visible As Boolean
            Get
                Return _visible
            End Get
            Set(value As Boolean)
                _visible = value
                If value Then
                    Dim v As New VentanaDocumento(Texto.ToString)
                    v.Show()
                End If
            End Set
        End Property
    End Class

    Public Class Documentos
        Private ReadOnly App As Aplicacion

        Friend Sub New(ByVal a As Aplicacion)
            App = a
        End Sub

        ' A new, empty document: typing starts again.
        Public Function Add(Optional ByVal plantilla As Object = Nothing) As Object
            App.Texto.Clear()
            Return Me
        End Function
    End Class

    Public Class Seleccion
        Private ReadOnly App As Aplicacion

        Friend Sub New(ByVal a As Aplicacion)
            App = a
        End Sub

        ' Orientation is accepted, nothing is laid out.
        Public ReadOnly Property PageSetup As New ConfigPagina

        Public Sub TypeText(ByVal texto As String)
            App.Texto.Append(texto)
        End Sub
    End Class

    Public Class ConfigPagina
        Public Property Orientation As Object
    End Class

    ' The window Visible = True shows: the typed text.
    Public Class VentanaDocumento
        Inherits Form

        Public ReadOnly Documento As New TextBox With {.Multiline = True, .ReadOnly = True, .WordWrap = True, .ScrollBars = ScrollBars.Vertical, .Dock = DockStyle.Fill}

        Friend Sub New(ByVal texto As String)
            Text = "Documento1"
            Size = New Size(700, 500)
            Documento.Text = texto
            Controls.Add(Documento)
        End Sub
    End Class

End Namespace

' Stand-in for the desktop (a host this machine lacks): opening a file or folder with its program.
' The program's unqualified Process.Start(x) binds to universal.Process, since a type of its own
' namespace comes before the imported System.Diagnostics. It asks the system first; where that
' throws Win32Exception (no desktop), it shows the path in a plain window: a folder as the list of
' its entries, an .xls/.xlsx through the Excel stand-in, any other file as read-only text.
' The unqualified Shell(x, estilo) binds to universal.Escritorio.Shell the same way: where the
' system has no such program (Explorer's /select,"a"), it shows that file's folder.
Imports System.IO

Namespace universal

    Public Class Process
        Public Shared Function Start(ByVal ruta As String) As Object
            Try
                Return System.Diagnostics.Process.Start(ruta)
            Catch ex As System.ComponentModel.Win32Exception
                ruta = ruta.Replace("\"c, Path.DirectorySeparatorChar)
                If Not Directory.Exists(ruta) AndAlso Not File.Exists(ruta) Then Throw
            End Try
            Dim extension As String = Path.GetExtension(ruta).ToLower
            If File.Exists(ruta) AndAlso (extension = ".xls" OrElse extension = ".xlsx") Then
                Dim excel As New SustitutoExcel.Aplicacion
                excel.Workbooks.Open(ruta)
                excel.Visible = True
            Else
                Dim v As New SustitutoEscritorio.VentanaRuta(ruta)
                v.Show()
            End If
            Return Nothing
        End Function
    End Class

    Public Module Escritorio
        Public Function Shell(ByVal orden As String, ByVal estilo As AppWinStyle) As Integer
            Try
                Return Interaction.Shell(orden, estilo)
            Catch ex As FileNotFoundException
                Dim fichero As String = orden.Substring(orden.IndexOf("/select,") + 8).Trim.Trim(""""c)
                Process.Start(fichero.Substring(0, fichero.LastIndexOfAny("\/")))
                Return 0
            End Try
        End Function
    End Module

End Namespace

Namespace SustitutoEscritorio

    ' The window that shows a folder's entries or a file's text.
    Public Class VentanaRuta
        Inherits Form

        Public ReadOnly Contenido As New TextBox With {.Multiline = True, .ReadOnly = True, .WordWrap = False, .ScrollBars = ScrollBars.Both, .Dock = DockStyle.Fill}

        Friend Sub New(ByVal ruta As String)
            Text = ruta
            Size = New Size(700, 500)
            If Directory.Exists(ruta) Then
                Contenido.Lines = Directory.GetFileSystemEntries(ruta).Select(Function(e) Path.GetFileName(e)).OrderBy(Function(n) n).ToArray
            Else
                Contenido.Text = File.ReadAllText(ruta, System.Text.Encoding.Default)
            End If
            Controls.Add(Contenido)
        End Sub
    End Class

End Namespace

' Test helper: answers the modal windows (message boxes, dialogs) that the program opens while a
' test runs, through a timer that ticks inside their modal loop.
Imports System.Reflection

Public Module Dialogos

    ' Text of every message box closed so far (title & ": " & text).
    Public ReadOnly Mensajes As New List(Of String)
    Private ReadOnly respuestas As New List(Of KeyValuePair(Of Type, Action(Of Form)))
    Private WithEvents reloj As Timer

    ' Has accion run on the next open window of type T (then it must close it, e.g. with DialogResult).
    Public Sub AlAbrirse(Of T As Form)(ByVal accion As Action(Of T))
        Vigilar()
        respuestas.Add(New KeyValuePair(Of Type, Action(Of Form))(GetType(T), Sub(f) accion(CType(f, T))))
    End Sub

    ' Starts closing message boxes (answering OK/Yes) as soon as they open.
    Public Sub Vigilar()
        If reloj Is Nothing Then
            reloj = New Timer() With {.Interval = 150}
            reloj.Start()
        End If
    End Sub

    Private Sub reloj_Tick(sender As Object, e As EventArgs) Handles reloj.Tick
        For Each f As Form In Application.OpenForms.Cast(Of Form)().Reverse().ToList()
            If Not f.Visible Then Continue For
            Dim r = respuestas.FirstOrDefault(Function(p) p.Key.IsInstanceOfType(f))
            If r.Key IsNot Nothing Then
                respuestas.Remove(r)
                r.Value.Invoke(f)
            ElseIf f.GetType().Name = "MessageBoxForm" Then
                Dim texto As String = ""
                Dim campo As FieldInfo = f.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)
                If campo IsNot Nothing Then texto = CStr(campo.GetValue(f))
                Mensajes.Add(f.Text & ": " & texto)
                f.DialogResult = DialogResult.OK
                f.Close()
            End If
        Next
    End Sub

    ' Raises a protected On... event method of a control, as the user's action would
    ' (Pulsar: a click; DobleClic: a double click; Activar: a ListView's ItemActivate).
    Public Sub Lanzar(ByVal control As Control, ByVal metodo As String)
        Dim m As MethodInfo = control.GetType().GetMethod(metodo, BindingFlags.NonPublic Or BindingFlags.Instance Or BindingFlags.Public, Nothing, {GetType(EventArgs)}, Nothing)
        m.Invoke(control, {EventArgs.Empty})
        Application.DoEvents()
    End Sub

    Public Sub Pulsar(ByVal control As Control)
        Lanzar(control, "OnClick")
    End Sub

End Module

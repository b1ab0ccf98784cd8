' Stand-in for the LybraVb helper library (not available here): INI file access.
Imports System.IO

Namespace LybraVb

    Public Module iniaccess

        ' Value of key in section of an INI file; section and key match without regard
        ' to case. The default comes back when the file, section or key is missing.
        Public Function INIRead(ByVal fichero As String, ByVal seccion As String, ByVal clave As String, ByVal porDefecto As String) As String
            If Not File.Exists(fichero) Then Return porDefecto
            Dim actual As String = Nothing
            For Each linea As String In File.ReadAllLines(fichero, System.Text.Encoding.UTF8)
                Dim l As String = linea.Trim()
                If l.StartsWith("[") AndAlso l.EndsWith("]") Then
                    actual = l.Substring(1, l.Length - 2).Trim()
                ElseIf actual IsNot Nothing AndAlso String.Equals(actual, seccion, StringComparison.OrdinalIgnoreCase) Then
                    Dim igual As Integer = l.IndexOf("="c)
                    If igual > 0 AndAlso String.Equals(l.Substring(0, igual).Trim(), clave, StringComparison.OrdinalIgnoreCase) Then
                        Return l.Substring(igual + 1).Trim()
                    End If
                End If
            Next
            Return porDefecto
        End Function

        ' Sets key in section of an INI file, creating the file, section or key as needed.
        Public Sub INIWrite(ByVal fichero As String, ByVal seccion As String, ByVal clave As String, ByVal valor As String)
            Dim lineas As New List(Of String)
            If File.Exists(fichero) Then lineas.AddRange(File.ReadAllLines(fichero, System.Text.Encoding.UTF8))
            Dim actual As String = Nothing
            Dim finSeccion As Integer = -1
            For i As Integer = 0 To lineas.Count - 1
                Dim l As String = lineas(i).Trim()
                If l.StartsWith("[") AndAlso l.EndsWith("]") Then
                    actual = l.Substring(1, l.Length - 2).Trim()
                    If String.Equals(actual, seccion, StringComparison.OrdinalIgnoreCase) Then finSeccion = i + 1
                ElseIf actual IsNot Nothing AndAlso String.Equals(actual, seccion, StringComparison.OrdinalIgnoreCase) Then
                    Dim igual As Integer = l.IndexOf("="c)
                    If igual > 0 AndAlso String.Equals(l.Substring(0, igual).Trim(), clave, StringComparison.OrdinalIgnoreCase) Then
                        lineas(i) = clave & "=" & valor
                        File.WriteAllLines(fichero, lineas)
                        Return
                    End If
                    If l <> "" Then finSeccion = i + 1
                End If
            Next
            If finSeccion < 0 Then
                lineas.Add("[" & seccion & "]")
                finSeccion = lineas.Count
            End If
            lineas.Insert(finSeccion, clave & "=" & valor)
            File.WriteAllLines(fichero, lineas)
        End Sub

    End Module

End Namespace

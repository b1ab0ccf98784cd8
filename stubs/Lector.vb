' Stand-in for the animal-ID reader device (not available here). Its memory is the folder
' "lector" beside the program: the records it holds are the files in that folder, and the program
' sent to it lies in its "programa" subfolder. It holds only what was put there.
Imports System.IO

Public Class Lector

    Private ReadOnly memoria As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "lector")

    ' Writes the records the reader holds into fichero; False (and no file) when it holds none.
    Public Function Recibir(ByVal fichero As String) As Boolean
        If Not Directory.Exists(memoria) Then Return False
        Dim registros As New List(Of String)
        Dim ficheros() As String = Directory.GetFiles(memoria)
        Array.Sort(ficheros)
        For Each f As String In ficheros
            registros.AddRange(File.ReadAllLines(f, System.Text.Encoding.Default))
        Next
        If registros.Count = 0 Then Return False
        File.WriteAllLines(fichero, registros, System.Text.Encoding.Default)
        Return True
    End Function

    ' Writes the program (when there is one) and the data files into the reader's memory.
    Public Sub Enviar(ByVal programa As String, ByVal datos() As String)
        Directory.CreateDirectory(Path.Combine(memoria, "programa"))
        If programa IsNot Nothing Then File.Copy(programa, Path.Combine(memoria, "programa", Path.GetFileName(programa)), True)
        For Each d As String In datos
            File.Copy(d, Path.Combine(memoria, Path.GetFileName(d)), True)
        Next
    End Sub

    ' Empties the reader's memory: records and program.
    Public Sub Borrar()
        If Directory.Exists(memoria) Then Directory.Delete(memoria, True)
        Directory.CreateDirectory(memoria)
    End Sub

End Class

Imports System.IO

''' <summary>
''' Splits a SIGCA-CLM farm-task file into its tasks. Each task is a date field with the non-date
''' fields that follow it: 2 (3 to 9), 10 (11), 12, 13, 14, 15 and 16 (17), numbered 1 to 7. The
''' Alarmas layout has one more field, the alarm digit, after the microchip. Every task found
''' gives a line "microchip;animal;[alarma;]fecha;datos...", all in one file (UnSoloArchivo, with
''' the task number after the animal) or in one file per task, in a dated folder beside origen.
''' </summary>
Public Class TareasGranja

    Protected padre As conversiones
    ' 1 when the file carries the alarm field after the microchip.
    Protected desplazamiento As Integer = 0
    Protected unSoloArchivo As Boolean = False
    Private ReadOnly inicioTareas() As Integer = {2, 10, 12, 13, 14, 15, 16, 18}

    Public Sub New(ByVal _padre As conversiones)
        padre = _padre
    End Sub

    Public Sub GenerarFichero(ByVal origen As String)
        Dim carpeta As String = origen.Substring(0, origen.LastIndexOf("\") + 1) & Today.ToString("dd-MM-yyyy")
        If Not Directory.Exists(carpeta) Then Directory.CreateDirectory(carpeta)
        Dim nombre As String = Path.GetFileNameWithoutExtension(origen.Substring(origen.LastIndexOf("\") + 1))

        Dim tareas(inicioTareas.Length - 2) As List(Of String)
        For t As Integer = 0 To tareas.Length - 1
            tareas(t) = New List(Of String)
        Next
        Dim lineas() As String = File.ReadAllLines(origen)
        Dim numlin As Integer = 0
        For Each linea As String In lineas
            numlin += 1
            padre.label1.Text = "Procesando línea " & numlin
            If numlin Mod 50 = 0 Then Application.DoEvents()
            ' Every line needs the 18 fields (19 with the alarm) of its layout.
            Dim campos() As String = linea.Split(";")
            Dim cabeza As String = campos(0) & ";" & campos(1 + desplazamiento) & ";"
            If desplazamiento = 1 Then cabeza &= campos(1) & ";"
            For t As Integer = 0 To tareas.Length - 1
                Dim datos As String = ""
                Dim vacia As Boolean = True
                For c As Integer = inicioTareas(t) To inicioTareas(t + 1) - 1
                    datos &= ";" & campos(c + desplazamiento)
                    If campos(c + desplazamiento) <> "" Then vacia = False
                Next
                If Not vacia Then
                    If unSoloArchivo Then
                        tareas(t).Add(cabeza & "Tarea " & (t + 1) & datos)
                    Else
                        tareas(t).Add(cabeza & datos.Substring(1))
                    End If
                End If
            Next
        Next

        Dim destino As String = carpeta
        Dim total As Integer = 0
        If unSoloArchivo Then
            destino = NombrarFichero(carpeta, nombre & "_Tareas")
            Dim fDestino As New StreamWriter(destino)
            For t As Integer = 0 To tareas.Length - 1
                For Each registro As String In tareas(t)
                    fDestino.WriteLine(registro)
                Next
                If tareas(t).Count > 0 Then total += 1
            Next
            fDestino.Close()
        Else
            ' Tasks without records get no file.
            For t As Integer = 0 To tareas.Length - 1
                If tareas(t).Count > 0 Then
                    total += 1
                    File.WriteAllLines(NombrarFichero(carpeta, nombre & "_Tarea" & (t + 1)), tareas(t).ToArray)
                End If
            Next
        End If

        padre.escribe_mensaje("Proceso finalizado." & vbCrLf & "Líneas procesadas: " & numlin & vbCrLf & "Total tareas: " & total, Color.Blue)
        ' Opens the file, or the folder holding one file per task.
        Process.Start(destino)
    End Sub

    ' carpeta\nombre_1.txt, or the first of _2, _3... that does not exist yet.
    Private Function NombrarFichero(ByVal carpeta As String, ByVal nombre As String) As String
        Dim contador As Integer = 1
        Dim resultado As String = carpeta & "\" & nombre & "_" & contador & ".txt"
        While File.Exists(resultado)
            contador += 1
            resultado = carpeta & "\" & nombre & "_" & contador & ".txt"
        End While
        Return resultado
    End Function

End Class

Public Class TareasGranjaAlarmas
    Inherits TareasGranja
    Public Sub New(ByVal _padre As conversiones)
        MyBase.New(_padre)
        desplazamiento = 1
    End Sub
End Class

Public Class TareasGranjaUnSoloArchivo
    Inherits TareasGranja
    Public Sub New(ByVal _padre As conversiones)
        MyBase.New(_padre)
        unSoloArchivo = True
    End Sub
End Class

Public Class TareasGranjaUnSoloArchivoAlarmas
    Inherits TareasGranja
    Public Sub New(ByVal _padre As conversiones)
        MyBase.New(_padre)
        unSoloArchivo = True
        desplazamiento = 1
    End Sub
End Class

Imports System.IO

''' <summary>
''' Conversor a ARAGON
''' </summary>
''' <remarks></remarks>
Public Class AragonRecenso
    Private padre As conversiones
    ''' <summary>
    ''' Sólo tiene como argumento el padre para poder mostrar mensajes en el label inferior
    ''' </summary>
    ''' <param name="oMain"></param>
    ''' <remarks></remarks>
    Public Sub New(ByVal oMain As conversiones)
        padre = oMain
    End Sub
    ''' <summary>
    ''' Crea un fichero en destino con la fecha actual para que lo lea el recenso de Aragon. La bodega va en el propio archivo por SELBERIX
    ''' </summary>
    ''' <param name="origen"></param>
    ''' <remarks></remarks>
    Public Sub CrearArchivo(ByVal origen As String)
        'Para evitar duplicados y que garantice la completitud de los datos...
        Dim nombreArchivoNuevo As String = varios.QuitaDuplicados(origen)
        ' The deduplicated copy, not origen, is read here. It is deleted at the end, so this
        ' reader must be closed before that.
        Dim brOrigen As StreamReader = New StreamReader(nombreArchivoNuevo)

        'Aquí se crea el fichero de salida
        Dim destino As String = INIRead(My.Application.Info.DirectoryPath & "\settings.ini", "general", "destino", My.Computer.FileSystem.SpecialDirectories.MyDocuments & "\Miveto\Unitransfer\")
        ' Output goes to one folder per day and one file per HHmmss, so two runs within the
        ' same second target the same file name.
        destino = destino & "\" & Today.ToString("dd_MM_yyyy")
        If Not IO.Directory.Exists(destino) Then
            Try
                IO.Directory.CreateDirectory(destino)
            Catch ex As Exception
                padre.label1.Text = "No hay permisos para crear la carpeta"
                brOrigen.Close()
                IO.File.Delete(nombreArchivoNuevo)
                Exit Sub
            End Try
        End If
        destino = destino & "\" & Now.ToString("HHmmss") & ".txt"
        Dim bwDestino As StreamWriter = New StreamWriter(destino)

        Dim fechaE, horaE, fechaF, horaF As String
        fechaE = ""
        horaE = ""
        fechaF = ""
        horaF = ""
        While Not brOrigen.EndOfStream
            Dim linea() As String = brOrigen.ReadLine.Split(";")
            ' Lines whose first field is empty are skipped and do not change the carried-over
            ' date and time.
            If linea(0) <> "" Then
                Try
                    ' An unparseable date reuses the previous written line's date. On the
                    ' first line it stays empty.
                    fechaE = DateTime.Parse(linea(1)).ToString("ddMMyy")
                Catch ex As Exception
                    fechaE = fechaF
                End Try
                Try
                    ' The time follows the same fallback: the previous line's time, or empty
                    ' on the first line.
                    horaE = DateTime.Parse(linea(2)).ToString("HHmmss")
                Catch ex As Exception
                    horaE = horaF
                End Try
                ' The first character of the identifier is replaced by "A", followed by the
                ' six-digit date (ddMMyy) and the six-digit time (HHmmss).
                bwDestino.WriteLine("A" & linea(0).Substring(1) & " " & fechaE & " " & horaE)
                fechaF = fechaE
                horaF = horaE
            End If
        End While
        brOrigen.Close()
        bwDestino.Close()
        ' The temporary copy is removed only after both streams are closed.
        IO.File.Delete(nombreArchivoNuevo)
        Process.Start(destino)
    End Sub
End Class

''' <summary>
''' Converts a semicolon-separated source file and its paired log, found through RutaDelLog, into
''' bracketed pipe-delimited text records. For each source line, the log lines that share its first
''' field are collected as lambs to form a births record. A filled removal date, either on the
''' source line or on a lamb's log line, adds a removal record. Three lists hold the records until
''' the whole file is read; each non-empty list is then written to a numbered file in a dated
''' VALVILIA folder and opened. Convertir and ConvertirNuevo differ only in the source columns they
''' read.
''' </summary>
Public Class VALVILIA
    Private padre As conversiones

    Sub New(ByVal _padre As conversiones)
        padre = _padre
    End Sub

    Public Function Convertir(ByVal origen As String) As String
        Dim lNumLineas As Integer = 0, lNumLineas2 As Integer = 0

        ' Output goes to a VALVILIA subfolder named by the day (dd-MM-yyyy) under the "destino"
        ' setting. The folder is created whether or not the setting ends in "\".
        Dim lDirectorioDestino As String = iniaccess.INIRead(My.Application.Info.DirectoryPath & "\settings.ini", "General", "destino", My.Computer.FileSystem.SpecialDirectories.MyDocuments & "\Miveto\Unitransfer\")
        If lDirectorioDestino.EndsWith("\") Then
            lDirectorioDestino &= "VALVILIA\" & Now.ToString("dd-MM-yyyy") & "\"
        Else
            lDirectorioDestino &= "\VALVILIA\" & Now.ToString("dd-MM-yyyy") & "\"
        End If

        Dim lDestino As String = lDirectorioDestino & "Partos.txt"
        Dim lDestinoBajas As String = lDirectorioDestino & "Bajas.txt"
        Dim lDestinoBCorderos As String = lDirectorioDestino & "Bajas corderos.txt"

        ' Each name is numbered independently. The checks run before the folder exists, so in a
        ' new folder the base names are used.
        Dim i As Integer = 0
        While System.IO.File.Exists(lDestino)
            i += 1
            lDestino = lDirectorioDestino & "Partos(" & i & ").txt"
        End While

        i = 0
        While System.IO.File.Exists(lDestinoBajas)
            i += 1
            lDestinoBajas = lDirectorioDestino & "Bajas(" & i & ").txt"
        End While

        i = 0
        While System.IO.File.Exists(lDestinoBCorderos)
            i += 1
            lDestinoBCorderos = lDirectorioDestino & "Bajas corderos(" & i & ").txt"
        End While

        ' CreateDirectory does nothing if the folder already exists, so only a real failure
        ' reaches the dialog. In that case a status string is returned and no file is read.
        Try
            System.IO.Directory.CreateDirectory(lDirectorioDestino)
        Catch ex As Exception
            Dim fileerror As New MsgBoxError("No se puede crear la carpeta de destino")
            fileerror.ShowDialog()
            Return "No se puede crear la carpeta de destino"
        End Try

        Dim lineas() As String = System.IO.File.ReadAllLines(origen)
        Dim lineasLog() As String = System.IO.File.ReadAllLines(RutaDelLog(origen))

        Dim RegistrosPartos As New ArrayList
        Dim RegistrosBajas As New ArrayList
        Dim RegistrosBajasCorderos As New ArrayList

        For Each linea As String In lineas
            lNumLineas += 1
            Dim lRegistro As String = ""
            padre.label1.Text = "Procesando línea: " & lNumLineas & "/" & lineas.Length
            If lNumLineas Mod 10 = 0 Then My.Application.DoEvents()

            Dim lDatos As String() = linea.Split(";"c)

            'Madre
            Dim lNumEJ As String = "A" & lDatos(0).Substring(1)
            ' Removes every slash, so the date field is written as one run of characters.
            Dim lFechaEJ As String = lDatos(2).Replace("/", "")
            Dim numcorderos As Integer = 0
            Dim corderos As String = ""
            Dim corderosaparicion As Boolean = False
            ' Matches on the raw first field, not the "A" form. Each match appends three fields
            ' (id, Sexo code, Peso value) plus a pipe. A filled log field 5 flags the ewe and also
            ' queues a lamb removal record holding the id, the slash-free field 5 and field 4.
            For Each lineaLog As String In lineasLog
                Dim lDatosLog As String() = lineaLog.Split(";"c)
                If lDatosLog(0) = lDatos(0) Then
                    lNumLineas2 += 1
                    numcorderos += 1
                    corderos += lDatosLog(1) & "|" & Sexo(lDatosLog(2)) & "|" & Peso(lDatosLog(3)) & "|"
                    If Not lDatosLog(5) = "" Then
                        corderosaparicion = True
                        RegistrosBajasCorderos.Add("[" & lDatosLog(1) & "|" & lDatosLog(5).Replace("/", "") & "|" & lDatosLog(4) & "]")
                    End If
                End If
            Next

            ' The leading flag is N for exactly two lambs, S for three, and empty for any other
            ' count.
            If numcorderos = 2 Then
                lRegistro = "[N|"
            ElseIf numcorderos = 3 Then
                lRegistro = "[S|"
            Else
                lRegistro = "[|"
            End If
            lRegistro &= lNumEJ & "|"
            If corderosaparicion Then
                lRegistro &= "S|"
            Else
                lRegistro &= "N|"
            End If
            lRegistro &= lFechaEJ & "|"
            ' Pads the lamb fields to ten pieces, which is three lambs' worth. One lamb ("a|b|c|")
            ' splits into 4 pieces, so six pipes are added. Two lambs give 7 pieces, so three
            ' pipes are added. Three or more lambs get no padding.
            While corderos.Split("|"c).Length < 10
                corderos &= "|"
            End While
            lRegistro &= corderos
            If corderosaparicion Then
                lRegistro &= "S]"
            Else
                lRegistro &= "N]"
            End If

            ' Example with two lambs and no removal: "[N|A123|N|<date>|l1|1|3.5|l2|2|4.0||||N]". A
            ' ewe with no matching log lines gets no births record, but can still get a removal
            ' record.
            If numcorderos > 0 Then RegistrosPartos.Add(lRegistro)
            If Not lDatos(4) = "" Then RegistrosBajas.Add("[" & lNumEJ & "|" & lDatos(4).Replace("/", "") & "|" & lDatos(3) & "]")
        Next

        ' All writing happens after the loop, so an exception from Sexo leaves no output files.
        ' Process.Start opens each file with its associated program, and a list with no records
        ' produces no file.
        If RegistrosPartos.Count > 0 Then
            Dim Fichero As New IO.StreamWriter(lDestino)
            For Each lRegistro In RegistrosPartos
                Fichero.WriteLine(lRegistro)
            Next
            Fichero.Close()
            Process.Start(lDestino)
        End If

        If RegistrosBajas.Count > 0 Then
            Dim Fichero As New IO.StreamWriter(lDestinoBajas)
            For Each lRegistro In RegistrosBajas
                Fichero.WriteLine(lRegistro)
            Next
            Fichero.Close()
            Process.Start(lDestinoBajas)
        End If

        If RegistrosBajasCorderos.Count > 0 Then
            Dim Fichero As New IO.StreamWriter(lDestinoBCorderos)
            For Each lRegistro In RegistrosBajasCorderos
                Fichero.WriteLine(lRegistro)
            Next
            Fichero.Close()
            Process.Start(lDestinoBCorderos)
        End If

        Return "El proceso ha finalizado con éxito." & vbNewLine & "Se han procesado " & lNumLineas & " líneas."
    End Function

    ''' <summary>
    ''' Splits a weight code at its single digit position: "35" becomes "3.5" and "4" becomes "4.0".
    ''' An empty value or one of three or more characters gives "0.0".
    ''' </summary>
    Private Function Peso(ByVal valor As String) As String
        If valor.Length = 2 Then
            Return valor(0) & "." & valor(1)
        ElseIf valor.Length = 1 Then
            Return valor & "." & 0
        Else
            Return "0.0"
        End If
    End Function

    ''' <summary>
    ''' Maps H to 2 and M to 1 in either case, and empty to empty. Any other letter throws, which
    ''' ends the whole conversion.
    ''' </summary>
    Private Function Sexo(ByVal valor As String) As String
        If valor.ToUpper = "H" Then
            Return "2"
        ElseIf valor.ToUpper = "M" Then
            Return "1"
        ElseIf valor = "" Or valor Is Nothing Then
            Return ""
        Else
            Throw New Exception("Error en la conversión. El valor especificado no tiene correspondencia.")
        End If
    End Function

    ''' <summary>
    ''' Same flow as Convertir, but the ewe date is taken from field 6 and the removal from fields 8
    ''' and 7, instead of fields 2, 4 and 3.
    ''' </summary>
    Public Function ConvertirNuevo(ByVal origen As String) As String
        Dim lNumLineas As Integer = 0, lNumLineas2 As Integer = 0

        Dim lDirectorioDestino As String = iniaccess.INIRead(My.Application.Info.DirectoryPath & "\settings.ini", "General", "destino", My.Computer.FileSystem.SpecialDirectories.MyDocuments & "\Miveto\Unitransfer\")
        If lDirectorioDestino.EndsWith("\") Then
            lDirectorioDestino &= "VALVILIA\" & Now.ToString("dd-MM-yyyy") & "\"
        Else
            lDirectorioDestino &= "\VALVILIA\" & Now.ToString("dd-MM-yyyy") & "\"
        End If

        Dim lDestino As String = lDirectorioDestino & "Partos.txt"
        Dim lDestinoBajas As String = lDirectorioDestino & "Bajas.txt"
        Dim lDestinoBCorderos As String = lDirectorioDestino & "Bajas corderos.txt"

        Dim i As Integer = 0
        While System.IO.File.Exists(lDestino)
            i += 1
            lDestino = lDirectorioDestino & "Partos(" & i & ").txt"
        End While

        i = 0
        While System.IO.File.Exists(lDestinoBajas)
            i += 1
            lDestinoBajas = lDirectorioDestino & "Bajas(" & i & ").txt"
        End While

        i = 0
        While System.IO.File.Exists(lDestinoBCorderos)
            i += 1
            lDestinoBCorderos = lDirectorioDestino & "Bajas corderos(" & i & ").txt"
        End While

        Try
            System.IO.Directory.CreateDirectory(lDirectorioDestino)
        Catch ex As Exception
            Dim fileerror As New MsgBoxError("No se puede crear la carpeta de destino")
            fileerror.ShowDialog()
            Return "No se puede crear la carpeta de destino"
        End Try

        Dim lineas() As String = System.IO.File.ReadAllLines(origen)
        Dim lineasLog() As String = System.IO.File.ReadAllLines(RutaDelLog(origen))

        Dim RegistrosPartos As New ArrayList
        Dim RegistrosBajas As New ArrayList
        Dim RegistrosBajasCorderos As New ArrayList

        For Each linea As String In lineas
            lNumLineas += 1
            Dim lRegistro As String = ""
            padre.label1.Text = "Procesando línea: " & lNumLineas & "/" & lineas.Length
            If lNumLineas Mod 10 = 0 Then My.Application.DoEvents()

            Dim lDatos As String() = linea.Split(";"c)

            'Madre
            Dim lNumEJ As String = "A" & lDatos(0).Substring(1)
            Dim lFechaEJ As String = lDatos(6).Replace("/", "")
            Dim numcorderos As Integer = 0
            Dim corderos As String = ""
            Dim corderosaparicion As Boolean = False
            For Each lineaLog As String In lineasLog
                Dim lDatosLog As String() = lineaLog.Split(";"c)
                If lDatosLog(0) = lDatos(0) Then
                    lNumLineas2 += 1
                    numcorderos += 1
                    corderos += lDatosLog(1) & "|" & Sexo(lDatosLog(2)) & "|" & Peso(lDatosLog(3)) & "|"
                    If Not lDatosLog(5) = "" Then
                        corderosaparicion = True
                        RegistrosBajasCorderos.Add("[" & lDatosLog(1) & "|" & lDatosLog(5).Replace("/", "") & "|" & lDatosLog(4) & "]")
                    End If
                End If
            Next

            If numcorderos = 2 Then
                lRegistro = "[N|"
            ElseIf numcorderos = 3 Then
                lRegistro = "[S|"
            Else
                lRegistro = "[|"
            End If
            lRegistro &= lNumEJ & "|"
            If corderosaparicion Then
                lRegistro &= "S|"
            Else
                lRegistro &= "N|"
            End If
            lRegistro &= lFechaEJ & "|"
            While corderos.Split("|"c).Length < 10
                corderos &= "|"
            End While
            lRegistro &= corderos
            If corderosaparicion Then
                lRegistro &= "S]"
            Else
                lRegistro &= "N]"
            End If

            If numcorderos > 0 Then RegistrosPartos.Add(lRegistro)
            ' Written only when field 8 is filled; field 7 supplies the record's last element.
            If Not lDatos(8) = "" Then RegistrosBajas.Add("[" & lNumEJ & "|" & lDatos(8).Replace("/", "") & "|" & lDatos(7) & "]")
        Next

        If RegistrosPartos.Count > 0 Then
            Dim Fichero As New IO.StreamWriter(lDestino)
            For Each lRegistro In RegistrosPartos
                Fichero.WriteLine(lRegistro)
            Next
            Fichero.Close()
            Process.Start(lDestino)
        End If

        If RegistrosBajas.Count > 0 Then
            Dim Fichero As New IO.StreamWriter(lDestinoBajas)
            For Each lRegistro In RegistrosBajas
                Fichero.WriteLine(lRegistro)
            Next
            Fichero.Close()
            Process.Start(lDestinoBajas)
        End If

        If RegistrosBajasCorderos.Count > 0 Then
            Dim Fichero As New IO.StreamWriter(lDestinoBCorderos)
            For Each lRegistro In RegistrosBajasCorderos
                Fichero.WriteLine(lRegistro)
            Next
            Fichero.Close()
            Process.Start(lDestinoBCorderos)
        End If

        Return "El proceso ha finalizado con éxito." & vbNewLine & "Se han procesado " & lNumLineas & " líneas."
    End Function
End Class

''' <summary>
''' Converts a semicolon-separated lambing file into a tab-separated text file. The new file is
''' placed in an "ISAGRI Partos" folder under the destino path from settings.ini, and it is then
''' opened. Lines with nine fields map directly to columns. Other lines take two extra values from a
''' companion file whose name drops " log". Progress is shown in the parent conversiones form's
''' label1.
''' </summary>
Public Class IsagriPartos
    Private padre As conversiones
    Public Sub New(ByVal _padre As conversiones)
        padre = _padre
    End Sub
    ''' <summary>
    ''' Writes a tab-separated lambing file and opens it. It returns a summary, or Nothing if the
    ''' destination folder cannot be created. Ixvonor adds the RAZA and OBSERVACIONES headers.
    ''' </summary>
    Public Function Convertir(ByVal origen As String, Optional ByVal Ixvonor As Boolean = False) As String
        Dim mensaje As String
        ' The fallback folder, used when settings.ini has no GENERAL/destino entry, is
        ' Miveto\Unitransfer under My Documents.
        Dim destino As String = iniaccess.INIRead(My.Application.Info.DirectoryPath & "\settings.ini", "GENERAL", "destino", My.Computer.FileSystem.SpecialDirectories.MyDocuments & "\Miveto\Unitransfer")
        Dim lineasIxvonor As String() = New String() {}
        Dim desti As String
        Dim cua As Integer = 0
        If Ixvonor Then
            cua = 2
        End If

        ' The subfolder is joined with exactly one backslash, whether or not destino already ends
        ' in one.
        If destino.EndsWith("\") Then
            destino = destino & "ISAGRI Partos\"
        Else
            destino = destino & "\ISAGRI Partos\"
        End If
        If Not System.IO.Directory.Exists(destino) Then
            Try : System.IO.Directory.CreateDirectory(destino) : Catch ex As Exception : Dim m3 As New MsgBoxError("No se puede crear la carpeta de destino") : m3.ShowDialog() : GoTo DEST : End Try
        End If
        Dim sr As New System.IO.StreamReader(origen, System.Text.Encoding.Default)
        desti = destino & "ISP_" & Now.ToString("yyyyMMdd") & ".txt"
        Dim ind As Integer = 0
        ' Existing files are never overwritten. If ISP_yyyyMMdd.txt exists, a counter is added,
        ' giving ISP_yyyyMMdd(1).txt, then (2), and so on until a free name is found.
        While System.IO.File.Exists(desti)
            ind = ind + 1
            desti = destino & "ISP_" & Now.ToString("yyyyMMdd") & "(" & ind & ")" & ".txt"
        End While
        Dim sw As New System.IO.StreamWriter(desti, False, System.Text.Encoding.Default)

        Dim linea As String
        ' Both header variants are followed by data lines that always carry nine tab-separated
        ' values. Without Ixvonor the last two values are empty, and with it they are extra
        ' columns.
        If Ixvonor Then
            sw.WriteLine("MADRE" & vbTab & "F.NAC" & vbTab & "COR1" & vbTab & "SEXO1" & vbTab & "F.BAJA" & vbTab & "CAUSA" & vbTab & "OBSERVACIONES" & vbTab & "RAZA" & vbTab & "OBSERVACIONES")
        Else
            sw.WriteLine("MADRE" & vbTab & "F.NAC" & vbTab & "COR1" & vbTab & "SEXO1" & vbTab & "F.BAJA" & vbTab & "CAUSA" & vbTab & "OBSERVACIONES")
        End If
        Dim m2 As Integer = 0
        Try
        ' Companion path: " log.txt" becomes ".txt". For example, "C:\x\Datos log.txt" becomes
        ' "C:\x\Datos.txt".
        If System.IO.File.Exists(origen.Replace(" log.txt", ".txt")) Then
            lineasIxvonor = System.IO.File.ReadAllLines(origen.Replace(" log.txt", ".txt"))
        End If
        While Not sr.EndOfStream
            m2 = m2 + 1
            Dim a As String = sr.ReadLine()
            Dim elementos As String() = a.Split(";")
            Dim v1, v2, v3, v4, v5, v6, v7 As String, vr1 As String = "", vr2 As String = ""
            ' A nine-field line joins fields 1 and 2 into the lamb column, which shifts later
            ' fields by one. Any other line must have at least seven fields, because index 6 is
            ' read.
            If elementos.Length = 9 Then
                v1 = elementos(0)
                v2 = elementos(5)
                v3 = elementos(1) & elementos(2)
                v4 = elementos(3)
                v5 = elementos(7)
                v6 = elementos(4)
                v7 = elementos(6)
            Else
                v1 = elementos(0)
                v2 = elementos(4)
                v3 = elementos(1)
                v4 = elementos(2)
                v5 = elementos(6)
                v6 = elementos(3)
                v7 = elementos(5)
                vr1 = ""
                vr2 = ""
                ' Each companion line is scanned with no early exit, so if several lines share the
                ' mother's ID, the last match supplies vr1 and vr2. No match leaves both empty.
                For Each lín As String In lineasIxvonor
                    If lín.Split(";")(0) = v1 Then
                        vr1 = lín.Split(";")(2)
                        vr2 = lín.Split(";")(3)
                    End If
                Next

            End If
            ' The output order swaps v5 and v6, so the field from the drop-date index is written
            ' before the cause field.
            sw.WriteLine(v1 & vbTab & v2 & vbTab & v3 & vbTab & v4 & vbTab & v6 & vbTab & v5 & vbTab & v7 & vbTab & vr1 & vbTab & vr2)
            If m2 Mod 10 = 0 Then
                padre.label1.Text = "Líneas procesadas: " & m2
                Application.DoEvents()
            End If
        End While
        Finally
        ' The Finally block closes both files even if a line fails to parse. The exception still
        ' propagates, so the result file is not opened.
        sw.Close()
        sr.Close()
        End Try
        ' The result file is opened with its associated program.
        Process.Start(desti)
        mensaje = "Proceso finalizado con éxito" & vbCrLf & "Líneas procesadas: " & m2


DEST:
        Return mensaje
    End Function


End Class

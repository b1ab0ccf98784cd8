' Builds the working files for the Avanzadas dialog when the user accepts it. The main file (.txt,
' .xls or .xlsx) is processed first into a working copy under a hidden Temp folder beside the
' executable, or a placeholder is made when only a log is given, and its path goes into
' FicheroFinal. The log file is then processed the same way and its path is appended to
' FicheroFinal after a space, so the main part must run first. Each half sets its own flag, and
' the form closes with OK only when both succeed. Conversion is done by helpers such as
' InversoCLM, PrepararFichero, xls_txt and PrepararFicheroLOG.
Imports System.IO
Imports System.Text.RegularExpressions

Partial Public Class Avanzadas
    Inherits System.Windows.Forms.Form


    Private Sub cmdAceptar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdAceptar.Click
        ' estado0 tracks the main file and estado1 the log file, and both must end True for the
        ' dialog to close.
        Dim estado0, estado1 As Boolean
        ' If the folder can't be created, the system temp folder is used as the destination instead.
        Dim destino As String = System.AppDomain.CurrentDomain.BaseDirectory & "Temp"
        estado0 = False

        If Not Directory.Exists(destino) Then
            Try
                Directory.CreateDirectory(destino)
                Dim di As DirectoryInfo = New DirectoryInfo(destino)
                di.CreationTime = Now
                di.LastAccessTime = Now
                di.LastWriteTime = Now
                di.Attributes = FileAttributes.Hidden
            Catch ex As Exception
                ' TrimEnd drops the trailing backslash because every later path is built by
                ' appending a piece that already starts with a separator.
                destino = Path.GetTempPath().TrimEnd("\"c)
            End Try
        End If

        ' Upper-casing makes the extension test case-insensitive, so "a.Txt" takes this branch.
        If (txtRutaPrincipal.Text.ToUpper.EndsWith(".TXT")) Then
            'Controlamos el CLM(le quita el ES en carteras) solo control de consecuencia, no el de saneamientoS
            If (optCompleto.Checked) Then
                Dim StringFichero As String
                Dim hayCabeceras As Boolean
                Dim archivoalee As StreamReader
                Dim archivoescribe As StreamWriter
                ' Either branch leaves StringFichero naming a working file, so the source file
                ' chosen by the user is never rewritten here.
                If esClm Then
                    Dim convert As New CLM(Nothing)
                    StringFichero = convert.InversoCLM(txtRutaPrincipal.Text)
                Else
                    ' The substring keeps the leading separator, so "C:\d\a.txt" becomes destino &
                    ' "\a.txt.tmp".
                    StringFichero = destino & txtRutaPrincipal.Text.Substring(txtRutaPrincipal.Text.LastIndexOfAny("\/")) & ".tmp"
                    FileCopy(txtRutaPrincipal.Text, destino & txtRutaPrincipal.Text.Substring(txtRutaPrincipal.Text.LastIndexOfAny("\/")) & ".tmp")
                End If
                ' Headers are detected before the reader opens, and the skipped header line is
                ' never written, so the rewritten file has no header row.
                hayCabeceras = varios.TieneCabeceras(StringFichero)
                archivoalee = Nothing
                archivoescribe = Nothing
                Try
                archivoalee = New StreamReader(StringFichero)
                archivoescribe = New StreamWriter(StringFichero & ".tmp")
                If hayCabeceras = True Then
                    archivoalee.ReadLine()

                End If
                While archivoalee.EndOfStream = False
                    Dim campos() As String = archivoalee.ReadLine.Split(";"c)
                    Dim i As Integer
                    Dim resultado As String
                    ' The loop starts at 1, so the first field is never stripped.
                    For i = 1 To campos.Length - 1
                        Dim regex As New reg_ex
                        ' When MatchRegex reports a match, the first two characters are dropped,
                        ' e.g. "ES123456789012" becomes "123456789012".
                        If (regex.MatchRegex(campos(i), "ES\d{12}")) Then
                            campos(i) = campos(i).Substring(2)
                        End If
                    Next
                    ' Every field gets a trailing ";", so the line "a;b" is written as "a;b;".
                    resultado = ""
                    For i = 0 To campos.Length - 1
                        resultado &= campos(i) & ";"
                    Next
                    archivoescribe.WriteLine(resultado)
                End While
                Finally
                    ' Both streams must be closed before the delete and rename below, or the files
                    ' would still be locked.
                    If archivoalee IsNot Nothing Then archivoalee.Close()
                    If archivoescribe IsNot Nothing Then archivoescribe.Close()
                End Try
                ' Deleting and renaming replaces the working copy with the filtered version, so
                ' FicheroFinal keeps the same path.
                File.Delete(StringFichero)
                Rename(StringFichero & ".tmp", StringFichero)

                FicheroFinal = StringFichero
                estado0 = True
            Else
                Try
                    FicheroFinal = PrepararFichero("")
                    estado0 = True
                Catch ex As Exception
                    Dim Err As New MsgBoxError(ex.Message)
                    Err.ShowDialog()
                    ResaltarTextBox()
                    If txtCampos.Text.Length > 2 Then
                        Try
                            ' If ValorDelError is not found, IndexOf returns -1 and setting
                            ' SelectionStart throws, which the empty Catch swallows.
                            txtCampos.SelectionStart = txtCampos.Text.IndexOf(ValorDelError)
                            txtCampos.SelectionLength = ValorDelError.Length
                        Catch
                        End Try
                    End If
                    Exit Sub
                End Try
            End If
            'xls
        ElseIf (txtRutaPrincipal.Text.ToUpper.EndsWith(".XLS")) Or (txtRutaPrincipal.Text.ToUpper.EndsWith(".XLSX")) Then
            If (optCompleto.Checked) Then
                ' esMeldedor picks the Meldedor conversion; otherwise the full or filtered generic
                ' spreadsheet conversion is used.
                If (esMeldedor(txtRutaPrincipal.Text)) Then
                    FicheroFinal = InversoMeldedor(txtRutaPrincipal.Text)
                Else
                    FicheroFinal = xls_txt_completo(txtRutaPrincipal.Text, FilaInicioTabla)
                End If
                estado0 = True
            Else
                Try
                    If (esMeldedor(txtRutaPrincipal.Text)) Then
                        FicheroFinal = PrepararMeldedor(txtRutaPrincipal.Text)
                    Else
                        FicheroFinal = xls_txt(txtRutaPrincipal.Text)
                    End If
                    estado0 = True
                Catch ex As Exception
                    Dim Err As New MsgBoxError(ex.Message)
                    Err.ShowDialog()
                    Exit Sub
                End Try
            End If
        Else
            ' With no main file but a log, a placeholder file holding ";;;" stands in for the main
            ' file. Its random name joins a number from 1 to 9998 padded to four digits, "a" and
            ' the time, e.g. "0042a153012.txt.tmp".
            If (txtRutaPrincipal.Text.Trim = "") Then
                If (txtRutaLog.Text <> "") Then
                    Dim numAleatorio As New Random
                    Dim RutaAleatoria = destino & "\" & numAleatorio.Next(1, 9999).ToString("0000") & "a" & Now.ToString("HHmmss") & ".txt.tmp"


                    Dim archivoescribe As New StreamWriter(RutaAleatoria)
                    archivoescribe.WriteLine(";;;")
                    archivoescribe.Close()

                    FicheroCreado = RutaAleatoria
                    FicheroFinal = RutaAleatoria
                    estado0 = True
                Else
                    estado0 = False
                End If
            Else
                ' An unsupported extension leaves estado0 False, but the log part still runs and
                ' the dialog stays open.
                Dim Err As New MsgBoxError(m.GetString("E_archivo no valido"))
                Err.ShowDialog()
            End If
        End If

        estado1 = False
        If (txtRutaLog.Text.ToUpper.EndsWith(".TXT")) Then
            Dim RutaLogSani As String
            If esClmLOG Then
                Dim convert As New CLM_Saneamiento()
                RutaLogSani = convert.OficialToSaneamientoLOG(txtRutaLog.Text)
            Else
                ' This mirrors the main-file copy, so the log's working copy is
                ' "destino\name.ext.tmp".
                RutaLogSani = destino & txtRutaLog.Text.Substring(txtRutaLog.Text.LastIndexOfAny("\/")) & ".tmp"
                FileCopy(txtRutaLog.Text, destino & txtRutaLog.Text.Substring(txtRutaLog.Text.LastIndexOfAny("\/")) & ".tmp")
            End If
            If (optCompletoLog.Checked) Then
                ' In full mode the working copy is copied again, e.g. "x.txt.tmp" becomes
                ' "x.txt.tmp.tmp", and that second path is the one appended.
                FileCopy(RutaLogSani, destino & RutaLogSani.Substring(RutaLogSani.LastIndexOfAny("\/")) & ".tmp")
                FicheroFinal &= " " & destino & RutaLogSani.Substring(RutaLogSani.LastIndexOfAny("\/")) & ".tmp"
                estado1 = True
            Else
                Try
                    FicheroFinal &= " " & PrepararFicheroLOG()
                    estado1 = True
                Catch ex As Exception
                    Dim Err As New MsgBoxError(ex.Message)
                    Err.ShowDialog()
                    ResaltarTextBox()
                    If txtCamposLOG.Text.Length > 2 Then
                        Try
                            ' As with the main fields, an error value not present in txtCamposLOG
                            ' makes the selection throw, which is ignored.
                            txtCamposLOG.SelectionStart = txtCamposLOG.Text.IndexOf(ValorDelError)
                            txtCamposLOG.SelectionLength = ValorDelError.Length
                        Catch
                        End Try
                    End If
                    Exit Sub
                End Try
            End If
        ElseIf (txtRutaLog.Text.ToUpper.EndsWith(".XLS")) Or (txtRutaLog.Text.ToUpper.EndsWith(".XLSX")) Then
            If (optCompletoLog.Checked) Then
                ' filaInicioLog gives the starting row for the log sheet, as FilaInicioTabla does
                ' for the main sheet.
                FicheroFinal &= " " & xls_txt_completo(txtRutaLog.Text, filaInicioLog)
                estado1 = True
            Else
                Try
                    FicheroFinal &= " " & xls_txtLOG(txtRutaLog.Text)
                    estado1 = True
                Catch ex As Exception
                    Dim Err As New MsgBoxError(ex.Message)
                    Err.ShowDialog()
                    Exit Sub
                End Try
            End If
        ElseIf Not (txtRutaLog.Text.Trim = "") Then
            Dim Err As New MsgBoxError(m.GetString("E_archivo no valido"))
            Err.ShowDialog()
        Else
            ' Having no log file at all counts as success for the log half.
            estado1 = True
        End If

        ' On any failure the form stays open, and FicheroFinal may already hold a partial value.
        If (estado0) And (estado1) Then
            DialogResult = System.Windows.Forms.DialogResult.OK
            Me.Close()
        End If


    End Sub
End Class

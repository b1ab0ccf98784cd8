Imports System.IO
Imports System.Management
Imports System.Runtime.InteropServices
Imports LybraVb
Imports Microsoft.Win32

Imports System.Drawing.Color

Partial Public Class conversiones

    Private padre As Form1
    Dim m As MultiLenguaje
    Dim origen As String
    Private AuxDni As String
    Private txtDNI As System.Windows.Forms.TextBox
    Private txtNumTubo As TextBox
    Private _Ruta As String
    Private aceptar As Lybra.Forms.Controls.HoverGradientButton
    Private Etiqueta As Label
    Private tipoError As String
    Private dtpNac As DateTimePicker
    Private dtpIde As DateTimePicker
    Private lblFnac As Label
    Private lblFIde As Label
    Private NuevaFechaNac As Date
    Private NuevaFechaID As Date
    Private HoraInicio As Date
    Dim cmbRazas As ComboBox
    Dim X As Int16
    Dim Y As Int16
    Dim rutaCenturion As String
    Public ClmConBusquedas As Integer
    Private miErrorCLM As ErrorCLM
    Private miErrorLaRioja As ErrorLaRioja
    Private miErrorSELBERIX As ErrorSELBERIX
    Dim a As Integer
    Private chkTodos As CheckBox

    Dim mensaje_anterior As String
    Dim cantFicheros As Int16
    Dim FicherosSeparados As New System.Collections.ArrayList
    Dim primeraRuta As String
    Dim columnas As New ArrayList
    Dim cambioAuto As Boolean

    Private Sub Nodrizas()
        Dim miNodriza As New NodrizasCampoOvino(Me, origen)
        ' Convertir reports success, and ToString holds the message in both cases. Only the colour
        ' depends on the result.
        If miNodriza.Convertir Then
            escribe_mensaje(miNodriza.ToString, Blue)
        Else
            escribe_mensaje(miNodriza.ToString, Red)
        End If
    End Sub

    Private Sub Jalrorex()
        Dim miLoteSelvonor As New LotesSelvonor(Me)

        If miLoteSelvonor.Convertir(origen) Then 'todo ok...
            escribe_mensaje(miLoteSelvonor.ToString, Blue)
        Else
            escribe_mensaje(miLoteSelvonor.ToString, Red)
        End If

    End Sub

    Private Sub TuberculosisCV()
        Dim miCV As New TuberculosisValencia(origen, Me)
        Try
            ' Only an OK result writes a message. Cancelling the dialog writes nothing. An
            ' exception writes the converter's text in red.
            If miCV.ShowDialog = Windows.Forms.DialogResult.OK Then
                escribe_mensaje(miCV.ToString, Blue)
            End If
        Catch ex As Exception
            escribe_mensaje(miCV.ToString, Red)
        End Try

    End Sub

    Private Sub DorratorADS()
        Dim miDorrator As New universal.DorratorADS(Me)
        ' Whatever Convertir returns is shown in blue, with no success check.
        escribe_mensaje(miDorrator.Convertir(origen), Blue)
    End Sub

    Private Sub dorratorADSReposicion()
        Dim miDorratorReposicion As New DorratorADS(Me)
        If miDorratorReposicion.ReposicionXLS(origen) Then
            escribe_mensaje(miDorratorReposicion.ToString, Blue)
        Else
            escribe_mensaje(miDorratorReposicion.ToString, Red)
        End If

    End Sub

    Private Sub IsagriPartos(Optional ByVal Ixvonor As Boolean = False)
        Dim MiRegExp As New reg_ex
        Dim LineaRef As String = ""
        Dim SR As StreamReader

        ' Only the first line is read to pick the file to convert. The reader is opened just for
        ' this check and closed before the converter runs.
        SR = New StreamReader(origen)
        LineaRef = SR.ReadLine
        SR.Close()
        Dim formato As String

        ' The default layout starts with up to 15 digits and then at most one digit. Either field
        ' may be empty.
        formato = "^\d{0,15};\d{0,1};" ' + de 17 caracteres y no más de 1 numérico 
        ' The Castellón layout changes only the first two columns. It has no leading ^, so it can
        ' match from any position in the line.
        If Ixvonor Then
            'Nuevo formato para Castellón
            formato = "\w{0,10};[\w\s]{0,10};"
        End If

        formato += "\w{0,1};"
        ' Every date column is optional and only checks the shape nn/nn/nnnn, so "99/99/2020"
        ' passes.
        formato += "([0-9]{2}/[0-9]{2}/[0-9]{4}){0,1};" 'Date(\d/\d/\d\d\d\d)
        formato += "\w{0,10};" '+ de 11 caracteres no mas de 10
        formato += "([0-9]{2}/[0-9]{2}/[0-9]{4}){0,1};" 'Date(\d/\d/\d\d\d\d)
        formato += "[\w\W]{0,10};"
        formato += "([0-9]{2}/[0-9]{2}/[0-9]{4}){0,1};" 'Date(\d/\d/\d\d\d\d)

#Region "Nuevo bloque de fechas parto"
        'INTERVAL (FECHA DE PARTO 1) 
        formato += "\d{0,4};" 'no mas de 4 digitos
        formato += "([0-9]{2}/[0-9]{2}/[0-9]{4}){0,1};" 'Date(\d/\d/\d\d\d\d)
        'IDENTIFICACION DEL PADRE 
        formato += "\w{0,10};" ' no mas de 10 alfanumericos

#End Region

        'SERVICIO 
        formato += "[\w\W]{0,6};" 'de momento la ultima columna es texto libre
        'FECHA DEL SERVICIO 
        formato += "([0-9]{2}/[0-9]{2}/[0-9]{4}){0,1};" 'Date(\d/\d/\d\d\d\d)
        'TODOS LOS PARTOS 
        formato += "\w{0,1};"
        'NUMERO DE PARTOS 
        formato += "\w{0,1};"
        'FECHA DE PARTO 2 
        formato += "[\w\W]{0,10};" 'de momento la ultima columna es texto libre
        formato += "([0-9]{2}/[0-9]{2}/[0-9]{4}){0,1};" '"Date(\d/\d/\d\d\d\d)
        'FECHA DE PARTO 3 
        formato += "([0-9]{2}/[0-9]{2}/[0-9]{4}){0,1};" '"Date(\d/\d/\d\d\d\d)
        'SERVICIO 2 
        formato += "\w{0,3};" 'de momento la ultima columna es texto libre
        'EXPLOTACION DE SERVICIO 2 
        formato += "\w{0,3};"
        'IDENTIFICACION DEL PADRE 2 
        formato += "[\w\W]{0,10};" 'de momento la ultima columna es texto libre
        'NOMBRE DEL PADRE 2 
        formato += "[\w\W]{0,10};"
        'PROBABILIDAD DE PATERNIDAD 
        formato += "\d{0,10};" '+ de 11 caracteres no mas de 10
        'FECHA DE INSEMINACION 
        formato += "([0-9]{2}/[0-9]{2}/[0-9]{4}){0,1};" '"Date(\d/\d/\d\d\d\d)


        Dim NuevoFormato As String
        NuevoFormato = "^\d{0,15};" ' + de 17 caracteres y no más de 1 numérico 

        NuevoFormato += "\w{0,5};"

        NuevoFormato += "\w{0,1};"
        NuevoFormato += "([0-9]{2}/[0-9]{2}/[0-9]{4}){0,1};" '"Date(\d/\d/\d\d\d\d)
        NuevoFormato += "([0-9]{2}/[0-9]{2}/[0-9]{4}){0,1};" '"Date(\d/\d/\d\d\d\d)
        NuevoFormato += "\w{0,10};" '+ de 11 caracteres no mas de 10
        NuevoFormato += "\w{0,10};" '+ de 11 caracteres no mas de 10

        Dim isagrip As New IsagriPartos(Me)
        Dim ficheroEscogido As String
        ' The pattern has no end anchor, so extra columns after the last one still match. A
        ' matching line sends the converter to the sibling log file, e.g. "partos.txt" becomes
        ' "partos log.txt". Every ".txt" in the path is replaced, not only the extension.
        If MiRegExp.MatchRegex(LineaRef, formato) Then
            ficheroEscogido = RutaDelLog(origen)
        Else
            ficheroEscogido = origen
        End If

        ' The converter's returned text is always shown in blue, whether or not it describes a
        ' failure.
        escribe_mensaje(isagrip.Convertir(ficheroEscogido, Ixvonor), Blue)

    End Sub

    ''' <summary>
    ''' Converts origen as it stands, skipping the first-line check and passing False as the
    ''' Ixvonor flag.
    ''' </summary>
    Public Sub IsaovinoIxvonor()
        Dim Ixvonor As New IsagriPartos(Me)
        escribe_mensaje(Ixvonor.Convertir(origen, False), Blue)
    End Sub


    Private Sub ContinuaADSMitaVia()
        ' These converters report success themselves. This form only writes a red message when an
        ' exception escapes.
        Try
            Dim miContinuaADS As New ADSMitaVia(Me)
            miContinuaADS.GenerarFichero(origen)
        Catch ex As Exception
            escribe_mensaje("Se ha producido un error durante la conversion.", Color.Red)
        End Try
    End Sub

    Private Sub TareasDeGranjaAlarmas()
        Try
            Dim Miada As New TareasGranjaUnSoloArchivoAlarmas(Me)
            Miada.GenerarFichero(origen)
        Catch ex As Exception
            escribe_mensaje("Se ha producido un error durante la conversion.", Color.Red)
        End Try
    End Sub

    Private Sub TareasDeGranjaSeparadoAlarmas()
        Try
            Dim Miada As New TareasGranjaAlarmas(Me)
            Miada.GenerarFichero(origen)
        Catch ex As Exception
            escribe_mensaje("Se ha producido un error durante la conversion.", Color.Red)
        End Try
    End Sub

    Private Sub TareasDeGranja()
        Try
            Dim Miada As New TareasGranjaUnSoloArchivo(Me)
            Miada.GenerarFichero(origen)
        Catch ex As Exception
            escribe_mensaje("Se ha producido un error durante la conversion.", Color.Red)
        End Try
    End Sub

    Private Sub TareasDeGranjaSeparado()
        Try
            Dim Miada As New TareasGranja(Me)
            Miada.GenerarFichero(origen)
        Catch ex As Exception
            escribe_mensaje("Se ha producido un error durante la conversion.", Color.Red)
        End Try
    End Sub
End Class

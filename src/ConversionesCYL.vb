Imports System.IO
Imports System.Xml

''' <summary>
''' Castilla y León identification: turns the reader's list into the region's XML import file. The
''' first bad value stops the run; its message names CIF, explotación, raza, fecha or
''' identificación, which the conversions window turns into its correction screen, and the value
''' is kept in varios for that screen.
''' </summary>
Public Class ConversionesCYL
    Private padre As conversiones

    Public Sub New(ByVal oMain As conversiones)
        padre = oMain
    End Sub

    ''' <summary>
    ''' Identification layout: especie;chip;raza;sexo;nacimiento;explotación;fecha de
    ''' identificación;tipo de identificación;NIF/CIF;indicador;
    ''' </summary>
    Public Function GenerarXML(ByVal origen As String) As String
        Return Generar(origen, False)
    End Function

    ''' <summary>
    ''' Fattening-farm layout: as the identification one plus the farm of origin after the farm.
    ''' </summary>
    Public Function GenerarXML_Cebadero(ByVal origen As String) As String
        Return Generar(origen, True)
    End Function

    Private Function Generar(ByVal origen As String, ByVal cebadero As Boolean) As String
        Dim carpeta As String = iniaccess.INIRead(AppDomain.CurrentDomain.BaseDirectory & "\settings.ini", "general", "destino", My.Computer.FileSystem.SpecialDirectories.MyDocuments & "\Miveto\UniTransfer") & "\Castilla y Leon"
        If cebadero Then carpeta &= "\Cebadero"
        If Not Directory.Exists(carpeta) Then Directory.CreateDirectory(carpeta)
        ' Existing files are kept: name.xml becomes name(1).xml, then name(2).xml and so on.
        Dim nombre As String = Path.GetFileNameWithoutExtension(origen.Replace("\", "/"))
        Dim destino As String = NombreLibre(carpeta & "\" & nombre, ".xml")

        ' The fattening layout has the farm of origin after the farm, so the later fields move one place.
        Dim d As Integer = If(cebadero, 1, 0)
        Dim lineas() As String = File.ReadAllLines(origen)
        Dim escritor As New XmlTextWriter(destino, System.Text.Encoding.UTF8)
        escritor.Formatting = Formatting.Indented
        escritor.WriteStartDocument()
        escritor.WriteStartElement(If(cebadero, "Cebadero", "Identificaciones"))
        Dim procesadas As Integer = 0
        For j As Integer = 0 To lineas.Length - 1
            If lineas(j).Trim = "" Then Continue For
            If j Mod 100 = 0 Then
                padre.label1.Text = "Líneas procesadas: " & j
                Application.DoEvents()
            End If
            Dim c() As String = lineas(j).Split(";")
            Try
                Dim explotacion As String = Explo(c(5))
                Dim especie As String = c(0).ToUpper
                If especie <> "O" And especie <> "C" Then Throw New Exception("La especie (" & c(0) & ") no es válida.")
                Raza(c(2), especie)
                If c(3).ToUpper <> "M" And c(3).ToUpper <> "H" Then Throw New Exception("El sexo (" & c(3) & ") no es válido.")
                Fechas(c(4), c(6 + d))
                Dim tipo As String = TipoID(c(7 + d))
                Dim nif As String = Tec(c(8 + d))
                escritor.WriteStartElement("Animal")
                escritor.WriteElementString("Especie", especie)
                escritor.WriteElementString("Chip", c(1))
                escritor.WriteElementString("Crotal", "ES" & c(1).Substring(11))
                escritor.WriteElementString("Raza", c(2))
                escritor.WriteElementString("Sexo", c(3).ToUpper)
                escritor.WriteElementString("Nacimiento", c(4))
                escritor.WriteElementString("Explotacion", explotacion)
                If cebadero And c(6) <> "" Then escritor.WriteElementString("ExplotacionProcedencia", "ES" & c(6))
                escritor.WriteElementString("FechaIdentificacion", c(6 + d))
                escritor.WriteElementString("TipoIdentificacion", tipo)
                escritor.WriteElementString("NIF", nif)
                escritor.WriteElementString("Indicador", c(9 + d))
                escritor.WriteEndElement()
                procesadas += 1
            Catch ex As Exception
                ' The first bad line stops the run and the partial file is deleted.
                escritor.Close()
                File.Delete(destino)
                Return ex.Message & "(Línea: " & j + 1 & ")"
            End Try
        Next
        escritor.WriteEndElement()
        escritor.WriteEndDocument()
        escritor.Close()
        Process.Start(destino)
        Return "El proceso ha finalizado correctamente. Se han procesado " & procesadas & " líneas"
    End Function

    Private Function Explo(ByVal _explo As String) As String
        If _explo.Length = 12 And IsNumeric(_explo) Then Return "ES" & _explo
        _Explotacion = _explo
        Throw New Exception("Error en el número de explotación(" & _explo & ")")
    End Function

    ''' <summary>
    ''' Lines of data\rzcylo.und (sheep) and data\rzcylc.und (goats) are "code;name"; the code must
    ''' be in the table of the animal's species. Codes are compared by value, so "0001" is "1".
    ''' </summary>
    Private Sub Raza(ByVal _raza As String, ByVal especie As String)
        Dim tabla As String = If(especie = "O", "rzcylo.und", "rzcylc.und")
        For Each l As String In File.ReadAllLines(AppDomain.CurrentDomain.BaseDirectory & "data\" & tabla)
            If _raza <> "" AndAlso l.Split(";")(0) <> "" AndAlso Val(l.Split(";")(0)) = Val(_raza) Then Exit Sub
        Next
        _RazaAntigua = _raza
        Throw New Exception("La raza " & If(especie = "O", "ovina ", "caprina ") & _raza & " no existe.")
    End Sub

    ''' <summary>
    ''' The birth field is a year (identification layout) or a date (fattening layout). A year is
    ''' kept in _FechaNac as 1 January of that year, which the date correction cuts back to the year.
    ''' </summary>
    Private Sub Fechas(ByVal _nac As String, ByVal _ide As String)
        _FechaNac = If(_nac.Length = 4, "01/01/" & _nac, _nac)
        _FechaIde = _ide
        Dim fIde As Date
        Dim fNac As Date
        If Not Date.TryParse(_ide, fIde) Or Not Date.TryParse(_FechaNac, fNac) Then
            Throw New Exception("Error en la fecha de nacimiento y/o de identificación")
        End If
        If fNac > fIde Or (_nac.Length <> 4 And fNac = fIde) Then
            Throw New Exception("La fecha de nacimiento ha de ser anterior a la de identificación.")
        End If
    End Sub

    ''' <summary>
    ''' The region's identification types, as the correction screen writes them.
    ''' </summary>
    Private Function TipoID(ByVal _tipo As String) As String
        For Each t As String In New String() {"Cr", "BCr", "Subc", "Cr.e", "B2Cr"}
            If t.ToUpper = _tipo.ToUpper Then Return t
        Next
        _TipoID = _tipo
        Throw New Exception("Error en el tipo de identificación(" & _tipo & ")")
    End Function

    ''' <summary>
    ''' A leading letter means a CIF, a leading digit a NIF; an empty field is rejected too.
    ''' </summary>
    Private Function Tec(ByVal _DNI As String) As String
        _DNIAntiguo = _DNI
        If _DNI.Trim = "" Then Throw New Exception("Error en el CIF/NIF. No ha sido introducido")
        If Char.IsLetter(_DNI(0)) Then
            If Not Verificar_CIF(_DNI, "") Then Throw New Exception("Error en el CIF/NIF(" & _DNI & ").")
        ElseIf Not Verificar_NIF(_DNI, "") Then
            Throw New Exception("Error en el CIF/NIF(" & _DNI & ").")
        End If
        Return _DNI.ToUpper
    End Function
End Class

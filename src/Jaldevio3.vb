Imports System.IO
Public Class JALDEVIO3
    Private padre As conversiones
    Private origen, resultado As String
    Public Sub New(ByVal _padre As conversiones, ByVal ruta As String)
        padre = _padre
        origen = ruta
    End Sub
    ''' <summary>
    ''' Codes 0 to 6 pass through. 7 maps to 9, 8 to 10, 9 to 11 and 10 to 13. Any other number, or
    ''' non-numeric text, gives 0.
    ''' </summary>
    Private Function Bajas(ByVal Valor As String) As Integer
        Try
            Select Case Integer.Parse(Valor)
                Case 0 'vendidoa  matadero (mercado con cadahuno que hayan llevado)
                    Return 0
                Case 1 'muerto explotacion 
                    Return 1
                Case 2 'vendido a vida
                    Return 2
                Case 3 'Consumo de la explotacion
                    Return 3
                Case 4 'movimiento vivo a cebadero
                    Return 4
                Case 5 'Movimiento vivo para cebado
                    Return 5
                Case 6 'Centro de recepcion y expedicion
                    Return 6
                Case 7 'Haciendas
                    Return 9
                Case 8 'Centro de selección (no existe)
                    Return 10
                Case 9 'Movimiento vivo a otros establecimientos ganaderos
                    Return 11
                Case 10 'El resto
                    Return 13
                Case Else
                    Return 0
            End Select


        Catch ex As Exception
            Return 0
        End Try
    End Function
    Private Function Nacimientos(ByVal valor As String) As Integer
        Select Case valor.ToUpper
            Case "DESCONOCID"
                Return 0
            Case "SIMPLE"
                Return 1
            Case "DOBLE"
                Return 2
            Case "TRIPLE"
                Return 3
            Case "CUADRUPLE"
                Return 4
            Case "QUINTUPLE"
                Return 5
            Case "ABORTO"
                Return 6
            Case "ABORTO DOB"
                Return 7
            Case "ABORTO TRI"
                Return 8
            Case "ABORTO CUA"
                Return 9
            Case "ABORTO QUI"
                Return 10

            ' An unlisted value returns the Integer default 0, the same as DESCONOCID.
            Case Else

        End Select

    End Function
    Private Function cambiofecha(ByVal valor As String) As String
        Try
            Return DateTime.Parse(valor).ToString("ddMMyyyy")
        Catch ex As Exception
            ' An unparseable date gives Nothing, which concatenates as an empty field.
            Return Nothing
        End Try


    End Function
    ''' <summary>
    ''' The log file is the source path with ".txt" replaced by " log.txt". Each log line whose
    ''' field 0 equals the mother adds "field2|field1|" as one offspring slot.
    ''' </summary>
    Private Function buscaPartos(ByVal madre As String, ByVal tipoParto As Integer) As String()
        Dim datos(4) As String
        Dim cont As Integer = 0
        Try
            Dim Todo = File.ReadAllLines(RutaDelLog(origen))
            For Each linea In Todo
                Dim aux = linea.Split(";")
                If aux(0) = madre Then
                    datos(cont) = aux(2) & "|" & aux(1) & "|"
                    cont += 1
                End If
            Next
            'Rellenamos con las filas que faltan.
            Do While cont < tipoParto And cont < 4
                datos(cont) = "A||"
                cont += 1
            Loop
            Do While cont < 4
                datos(cont) = "||"
                cont += 1
            Loop
            ' The trailing "|" is dropped from the fourth slot, so the four slots give eight
            ' fields before "]".
            datos(3) = datos(3).Substring(0, datos(3).Length - 1)
            Return datos
        Catch ex As Exception
            Do While cont < 4
                datos(cont) = "||"
                cont += 1
            Loop
            datos(3) = datos(3).Substring(0, datos(3).Length - 1)
            Return datos
        End Try

    End Function
    Private Function BajasCorderos() As String()
        Try
            Dim aEntrada As String() = File.ReadAllLines(RutaDelLog(origen))
            Dim aSalida As String()
            ReDim aSalida(aEntrada.Length + 2)
            Dim cont As Integer = 1
            aSalida(0) = "[CROTAL TRANS.|FECHA BAJA|DESTINO|OBSERVACIONES]"
            ' The log is read from the last line to the first, and only lines with a date in field
            ' 5 become removals.
            For i = aEntrada.Length - 1 To 0 Step -1
                Dim linea() As String = aEntrada(i).Split(";")
                If linea(5) = "" Then
                    'nada
                Else
                    aSalida(cont) = "[" & linea(1) & "|" & cambiofecha(linea(5)) & "|" & Bajas(linea(3)) & "|" & linea(4) & "]"
                    cont += 1
                End If
            Next
            aSalida(cont) = "[CSWORK]"
            Array.Resize(aSalida, cont + 1)
            Return aSalida
        Catch ex As Exception
            ' Any failure, including a missing log file, returns Nothing, and convertir then
            ' writes no lamb removal file.
            Return Nothing
        End Try
    End Function

    Public Function getResultado() As String
        Return resultado
    End Function
    Public Function convertir() As Boolean
        Dim aSalPartos(0), aSalBajas(0) As String 'Creamos las variables que hacen referencia a los archivos que saldrán.
        Dim i As Integer = 1 'Creamos el contador de las líneas actuales para los 3 archivos.
        Dim j As Integer = 1    'Este contador sirve para saber cuantos abortos llevamos.
        Dim lineasfinales As Integer = 1 'Este contador sirve para saber las líneas que tendrá el archivo de bajas.
        Dim aEntrada As String() = File.ReadAllLines(origen) 'Leemos el archivo y lo volcamos en un array.

        ' Each input line adds at most one birth and one removal, so the input length plus the
        ' header and the [CSWORK] trailer always fits.
        Array.Resize(aSalPartos, aEntrada.Length + 2) 'Redimensionamos el archivo de salidas de los partos.
        Array.Resize(aSalBajas, aEntrada.Length + 2) 'Redimensionamos el archivo de salidas de las bajas.
        aSalPartos(0) = "[IDEO|Fecha Parto|Modo Nacimiento|Sexo Cria 1|Cr.Transitorio 1|Sexo Cria 2|Cr.Transitorio 2|Sexo Cria 3|Cr.Transitorio 3|Sexo Cria 4|Cr.Transitorio 4]"
        aSalBajas(0) = "[IDEO|FECHA BAJA|MOTIVO BAJA]"
        Dim cont As Integer = 0
        For Each Linea As String In aEntrada 'Recorremos el array que contiene el archivo de origen.
            cont += 1
            If cont Mod 50 = 0 Then
                padre.label1.Text = "Procesando línea: " & cont
                Application.DoEvents()
            End If
            Dim arr As String() = Linea.Split(";") 'Creamos el array que tendra cada linea.
            'Construimos el chip CASTELLANO
            Dim chip As String = arr(0)


            ' A 23-character chip gets an "A" prefix. A 15-character code gets an eight-character
            ' prefix chosen by whether it starts with 9. Other lengths pass unchanged.
            If chip.Length = 23 Then
                chip = "A" & chip
            ElseIf chip.Length = 15 Then
                If chip.StartsWith("9") Then
                    chip = "A0000000" & chip
                Else
                    chip = "A0040000" & chip
                End If

            Else

            End If
            'Miramos si es un parto
            If Not arr(8) = "" Then
                Dim fecha As String = cambiofecha(arr(8))
                Dim nacimiento As Integer = Nacimientos(arr(7))
                ' The mother is matched with the raw arr(0), not with the converted chip.
                Dim aCrias As String() = buscaPartos(arr(0), nacimiento)
                'Construimos la línea 
                Dim legalinea As String = "[" & chip & "|" & fecha & "|" & nacimiento & "|" & aCrias(0) & aCrias(1) & aCrias(2) & aCrias(3) & "]"
                aSalPartos(i) = legalinea
                i += 1 'Incrementamos la línea actual de los partos
            End If

            'Miramos si es una baja
            If Not arr(10) = "" Then
                Dim fecha As String = cambiofecha(arr(10))
                Dim causa As Integer = Bajas(arr(9))
                Dim legalinea As String = "[" & chip & "|" & fecha & "|" & causa & "]"
                aSalBajas(lineasfinales) = legalinea
                lineasfinales += 1

            End If

        Next
        aSalBajas(lineasfinales) = "[CSWORK]"
        aSalPartos(i) = "[CSWORK]"
        Dim baja As String() = BajasCorderos()
        'Guardamos los archivos
        Dim aArchivos As String() = New String(2) {}
        Dim carpetaDestino As String = iniaccess.INIRead(My.Application.Info.DirectoryPath & "\settings.ini", "GENERAL", "Destino", My.Computer.FileSystem.SpecialDirectories.MyDocuments & "\Miveto\Unitransfer\")

        'Constuimos el destino Final.

        If carpetaDestino.EndsWith("\") Then
            carpetaDestino = carpetaDestino & "JALDEVIO\" & Now.ToString("dd-MM-yyyy") & "\"
        Else
            carpetaDestino = carpetaDestino & "\JALDEVIO\" & Now.ToString("dd-MM-yyyy") & "\"
        End If

        'Creamos la carpeta de destino.
        If Not Directory.Exists(carpetaDestino) Then
            Directory.CreateDirectory(carpetaDestino)
        End If

        'Construimos la ruta Final.
        Dim archivoNuevo As String = carpetaDestino & "Partos.txt"
        Dim cont2 As Integer = 0

        Do While File.Exists(archivoNuevo)
            cont2 += 1
            archivoNuevo = carpetaDestino & "Partos (" & cont2 & ").txt"
        Loop
        'Insertamos la ruta en el array de los archivos a abrir
        aArchivos(0) = archivoNuevo
        ' Trims the unused entries so the file ends at the [CSWORK] line.
        Array.Resize(aSalPartos, i + 1)
        File.WriteAllLines(archivoNuevo, aSalPartos)


        archivoNuevo = carpetaDestino & "Bajas.txt"
        cont2 = 0
        Do While File.Exists(archivoNuevo)
            cont2 += 1
            archivoNuevo = carpetaDestino & "Bajas (" & cont2 & ").txt"
        Loop
        'Insertamos la ruta en el array de los archivos a abrir
        aArchivos(1) = archivoNuevo
        Array.Resize(aSalBajas, lineasfinales + 1)
        File.WriteAllLines(archivoNuevo, aSalBajas)


        archivoNuevo = carpetaDestino & "Bajas Corderos.txt"
        cont2 = 0
        Do While File.Exists(archivoNuevo)
            cont2 += 1
            archivoNuevo = carpetaDestino & "Bajas Corderos (" & cont2 & ").txt"
        Loop
        'Insertamos la ruta en el array de los archivos a abrir
        aArchivos(2) = archivoNuevo
        ' When BajasCorderos returns Nothing, no file is written, so its Process.Start fails and
        ' the file is not counted in cont3.
        If baja Is Nothing Then
            'nada
        Else
            File.WriteAllLines(archivoNuevo, baja)
        End If

        'Abrimos los archivos
        Dim cont3 As Integer = 0
        For Each archivo As String In aArchivos
            Try
                Process.Start(archivo)
                cont3 += 1
            Catch ex As Exception
                'nada
            End Try

        Next
        resultado = "Proceso finalizado con éxito." & vbCrLf &
            "Líneas procesadas: " & aEntrada.Length & vbCrLf &
            "Total archivos: " & cont3
        Return True
    End Function

End Class

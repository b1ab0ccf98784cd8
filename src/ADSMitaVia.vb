' Reads a semicolon-separated text file, splits consecutive lines into groups by the pair in
' fields 3 and 4, drops lines whose field 0 repeats within a group, and writes the result to a new
' file in a dated subfolder beside the source, then opens it. GenerarFichero drives this, calling
' NombrarFichero for an unused output path and FiltrarDuplicados once per group.
Imports System.Runtime.InteropServices
Imports Interop.Excel
Imports System.Data.OleDb
Imports System.IO
Imports LybraVb.Cadena
Imports System.Linq

Public Class ADSMitaVia

    Private padre As Windows.Forms.Form

    Public Sub New(ByVal oPadre As Windows.Forms.Form)
        padre = oPadre
    End Sub

    Public Sub GenerarFichero(origen As String)
        ' Output folder is the source's folder plus today's date, so C:\data\in.txt goes under
        ' C:\data\ followed by a dd-MM-yyyy folder.
        Dim carpeta As String = origen.Substring(0, origen.LastIndexOf("\") + 1) & Today.ToString("dd-MM-yyyy")
        If Not Directory.Exists(carpeta) Then
            Directory.CreateDirectory(carpeta)
        End If
        Dim destino As String = NombrarFichero(carpeta, origen.Substring(origen.LastIndexOf("\") + 1))
        Dim fOrigen As New StreamReader(origen)
        Dim fDestino As StreamWriter = Nothing
        Try
        fDestino = New StreamWriter(destino)

        Dim linea As String = fOrigen.ReadLine
        ' The first line must exist and have at least five fields; it is written unchanged and
        ' seeds the current key.
        Dim animalAnterior As String = linea.Split(";")(3)
        Dim propietarioAnterior As String = linea.Split(";")(4)
        Dim listaTemp As New ArrayList
        Dim lista As New ArrayList
        lista.Add(linea)
        While Not fOrigen.EndOfStream
            Dim pLinea As String = fOrigen.ReadLine
            Dim trozos() As String = pLinea.Split(";")
            If trozos(3) <> "" Or trozos(4) <> "" Then
                ' A key that reappears after a different one starts a new group, so duplicates are
                ' only filtered within each consecutive run.
                If trozos(3) <> animalAnterior Or trozos(4) <> propietarioAnterior Then
                    listaTemp.Add(lista)
                    lista = New ArrayList
                    animalAnterior = trozos(3)
                    propietarioAnterior = trozos(4)
                End If
            End If
            ' Only fields 0–2 are kept, followed by the current group key.
            Dim registro As String = trozos(0) & ";" & trozos(1) & ";" & trozos(2) & ";" & animalAnterior & ";" & propietarioAnterior & ";"
            lista.Add(registro)
        End While
        listaTemp.Add(lista)
        lista = Nothing
        Dim contador As Integer
        For contador = 0 To listaTemp.Count - 1
            lista = listaTemp(contador)
            lista = FiltrarDuplicados(lista)
            Dim contadorInterior As Integer
            For contadorInterior = 0 To lista.Count - 1
                fDestino.WriteLine(lista(contadorInterior))
            Next
        Next
        Finally
        If fDestino IsNot Nothing Then fDestino.Close()
        fOrigen.Close()
        End Try
        Process.Start(destino)
    End Sub


    ''' <summary>
    ''' Keeps the first line for each field-0 value and preserves order.
    ''' </summary>
    Public Function FiltrarDuplicados(ByVal a As ArrayList) As ArrayList
        Dim lista As New ArrayList
        Dim existe As Boolean
        For contador = 0 To a.Count - 1
            Dim receptor As String = a(contador).ToString.Split(";")(0)
            existe = False
            For contadorInterior = 0 To lista.Count - 1
                If receptor = lista(contadorInterior).ToString.Split(";")(0) Then
                    existe = True
                    Exit For
                End If
            Next
            If Not existe Then
                lista.Add(a(contador))
            End If
        Next
        Return lista

    End Function

    Public Function NombrarFichero(ByVal carpeta As String, ByVal ficheroOrigen As String) As String
        Dim contador As Integer = 1
        Dim nombreFichero As String
        Try
            nombreFichero = ficheroOrigen.Substring(4, 6)
            nombreFichero = nombreFichero.Substring(4) + "_" + nombreFichero.Substring(2, 2) + "_" + nombreFichero.Substring(0, 2)
        Catch ex As Exception
            nombreFichero = ficheroOrigen
        End Try
        Dim resultado As String = carpeta & "\" & nombreFichero & "_" & contador & ".txt"
        ' The suffix counts up from 1 until the name is free, so earlier outputs are never
        ' overwritten.
        While File.Exists(resultado)
            contador = contador + 1
            resultado = carpeta & "\" & nombreFichero & "_" & contador & ".txt"
        End While
        Return resultado
    End Function

End Class

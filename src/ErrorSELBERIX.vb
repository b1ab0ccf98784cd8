' Holds one bad value found in a ";"-separated table file (path, zero-based row and column, the
' offending text and its kind) and rewrites that file with a corrected value. Corregir either
' patches the single stored cell or replaces every cell in that column still equal to the bad
' value, then writes all lines back over the same file.
Imports System.IO
Imports System.Exception
Imports universal.manejoCadenas
Public Class ErrorSELBERIX
    Enum archivoError
        Table
        Log
    End Enum
    Enum tipoError
        Explotacion
        FechaNacimiento
        DNI
    End Enum
    Private archivo As String
    Private tipo As tipoError
    Private fila As Integer
    Private columna As Integer
    Private valorError As String


    Public Sub New(ByVal _archivo As String, ByVal _tipo As tipoError, ByVal _fila As Integer, ByVal _columna As Integer, ByVal _valorError As String)
        archivo = _archivo
        tipo = _tipo
        fila = _fila
        columna = _columna
        valorError = _valorError
    End Sub
    Public Function getTipo() As tipoError
        Return tipo
    End Function
    ''' <summary>
    ''' Función de corrección
    ''' </summary>
    ''' <param name="valorCorrecto">El valor correcto del campo</param>
    ''' <param name="todos">True si se quieren corregir todos los valores con ese error</param>
    ''' <returns>True si no ha dado error al escribir el archivo</returns>
    ''' <remarks></remarks>
    Public Function Corregir(ByVal valorCorrecto As String, ByVal todos As Boolean) As Boolean
        ' The whole file is loaded and rewritten, so fila must index this array; blank lines keep
        ' their positions.
        Dim lineasTable() As String = IO.File.ReadAllLines(archivo)
        If todos = False Then
            Dim registro() As String = lineasTable(fila).Split(";")
            registro(columna) = valorCorrecto
            Dim nuevaFila As String = ""
            ' Stopping at Length - 2 and re-adding ";" keeps a line intact only when it ends in
            ' ";": "a;b;" splits to a, b, "" and is rebuilt as "a;b;".
            For i As Integer = 0 To registro.Length - 2
                nuevaFila = nuevaFila & registro(i) & ";"
            Next
            lineasTable(fila) = nuevaFila
        Else
            For i As Integer = 0 To lineasTable.Length - 1
                If lineasTable(i) = "" Then
                    Continue For
                End If
                Dim registro() As String = lineasTable(i).Split(";")
                ' Only cells exactly equal to valorError in this column change; every other line
                ' is still rebuilt through the same join.
                If registro(columna) = valorError Then
                    registro(columna) = valorCorrecto
                End If
                Dim fila As String = ""
                For j As Integer = 0 To registro.Length - 2
                    fila = fila & registro(j) & ";"
                Next
                lineasTable(i) = fila
            Next

        End If
        IO.File.WriteAllLines(archivo, lineasTable)
        ' True comes back whenever the write finishes; read or write failures surface as
        ' exceptions, not as False.
        Return True
    End Function
End Class

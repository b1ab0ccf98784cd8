''' <summary>
''' Un parto de una madre con sus crías
''' </summary>
''' <remarks></remarks>
Friend Class Parto
    ''' <summary>
    ''' A lambing is identified by EID plus FechaParto; both are stored as given, and only ToString
    ''' reshapes the EID.
    ''' </summary>
    Private EID As String
    Private Tatuaje As String
    Private Crias As List(Of Cordero)
    Private FechaParto As String

    Public Sub New(ByVal _EID As String, ByVal _Tatuaje As String, ByVal _FechaParto As String)
        EID = _EID
        Tatuaje = _Tatuaje
        FechaParto = _FechaParto
        ' The list starts empty so AñadirCordero can add lambs one at a time, in the order they
        ' will appear in the output.
        Crias = New List(Of Cordero)
    End Sub

    Public Sub AñadirCordero(ByVal Crotal As String, ByVal TipoNac As String, ByVal Sexo As String)
        Crias.Add(New Cordero(Crotal, TipoNac, Sexo))
    End Sub

    Public Function Existe(ByVal _EID As String, ByVal _FechaParto As String) As Boolean
        ' Both values must match exactly as strings, so the same mother on another date, or a date
        ' written differently, counts as a different lambing.
        If getEID() = _EID And getFechaParto() = _FechaParto Then
            Return True
        Else
            Return False
        End If
    End Function

    Public Function getEID() As String
        Return EID
    End Function

    Public Function getFechaParto() As String
        Return FechaParto
    End Function

    Public Overrides Function ToString() As String
        Dim bolo As String
        ' Same prefix rule as Garsanor.Bolo for 15-character EIDs: 8 + 15 gives a 23-character
        ' code. Other lengths pass unchanged.
        If EID.Length = 15 Then
            If EID.StartsWith("724") Then
                bolo = "A0040000" & EID
            Else
                bolo = "A0000000" & EID
            End If
        Else
            bolo = EID
        End If
        Dim cadena As String = bolo & "|"
        cadena = cadena & Tatuaje & "|"
        ' The count written is the real number of lambs, even above four.
        cadena = cadena & Crias.Count & "|"
        cadena = cadena & FechaParto
        Dim numCrias As Integer = 0
        For Each cria As Cordero In Crias
            numCrias = numCrias + 1
            cadena = cadena & cria.ToString
        Next
        ' Pads with empty slots up to four lambs: four leading fields plus 4 × 3 lamb fields gives
        ' 16 fields. With more than four lambs there is no padding and the row is longer.
        While numCrias < 4
            numCrias = numCrias + 1
            cadena = cadena & "|||"
        End While
        Return cadena
    End Function
End Class

''' <summary>
''' Una cría de un parto
''' </summary>
''' <remarks></remarks>
Friend Class Cordero
    Private Crotal As String
    Private TipoNac As String
    Private Sexo As String

    Public Sub New(ByVal _Crotal As String, ByVal _TipoNac As String, ByVal _Sexo As String)
        Crotal = _Crotal
        TipoNac = _TipoNac
        Sexo = _Sexo
    End Sub

    Public Overrides Function ToString() As String
        ' The leading "|" lets each lamb append straight after FechaParto or the previous lamb, as
        ' type, tag, sex.
        Return "|" & TipoNac & "|" & Crotal & "|" & Sexo
    End Function
End Class

''' <summary>
''' Check rules of the Spanish tax numbers, called bare by conversiones and ConversionAndalucia and
''' as nif. by SELBERIX. The callers pad the numbers to 10 characters: a NIF gets leading zeros
''' ("012345678Z"), a CIF a trailing "0" ("B123456740"). control receives the control character
''' that the number should carry.
''' </summary>
Module nif

    Private Const LetrasNIF As String = "TRWAGMYFPDXBNJZSQVHLCKE"

    ''' <summary>
    ''' NIF: up to 9 digits (leading zeros allowed) and a letter, the remainder of the number
    ''' divided by 23 in LetrasNIF. "12345678Z" and "012345678Z" pass, "12345678A" fails.
    ''' </summary>
    Public Function Verificar_NIF(ByVal valor As String, ByRef control As String) As Boolean
        Dim numero As String = valor.Replace("-", "").Replace(" ", "").ToUpper
        If numero.Length < 2 Then Return False
        Dim letra As Char = numero(numero.Length - 1)
        numero = numero.Substring(0, numero.Length - 1).TrimStart("0"c)
        If numero = "" Or numero.Length > 8 Or Not numero.All(Function(c) Char.IsDigit(c)) Then Return False
        control = LetrasNIF(CInt(CLng(numero) Mod 23))
        Return letra = control
    End Function

    ''' <summary>
    ''' CIF: an organisation letter, 7 digits and a control. The digits in odd places are doubled
    ''' and their figures added, the even ones added as they are; the control digit is 10 minus the
    ''' last figure of the sum (0 for 10), or the letter in that place of "JABCDEFGHI". P, Q, R, S, N
    ''' and W take the letter, A, B, E and H the digit, the others either. A NIE (X, Y, Z for 0, 1,
    ''' 2) is a NIF of a foreigner and follows the NIF rule.
    ''' </summary>
    Public Function Verificar_CIF(ByVal valor As String, ByRef control As String) As Boolean
        Dim cif As String = valor.Replace("-", "").Replace(" ", "").ToUpper
        If cif.Length > 0 AndAlso "XYZ".Contains(cif(0)) Then
            Return Verificar_NIF("XYZ".IndexOf(cif(0)) & cif.Substring(1, Math.Min(8, cif.Length - 1)), control)
        End If
        If cif.Length > 9 Then cif = cif.Substring(0, 9)
        If cif.Length <> 9 OrElse Not "ABCDEFGHJNPQRSUVW".Contains(cif(0)) Then Return False
        Dim cifras As String = cif.Substring(1, 7)
        If Not cifras.All(Function(c) Char.IsDigit(c)) Then Return False
        Dim suma As Integer = 0
        For i As Integer = 0 To 6
            Dim d As Integer = AscW(cifras(i)) - 48
            If i Mod 2 = 0 Then
                suma += (d * 2) \ 10 + (d * 2) Mod 10
            Else
                suma += d
            End If
        Next
        Dim digito As Integer = (10 - suma Mod 10) Mod 10
        Dim letraControl As Char = "JABCDEFGHI"(digito)
        If "PQRSNW".Contains(cif(0)) Then
            control = letraControl
        Else
            control = CStr(digito)
        End If
        If "ABEH".Contains(cif(0)) Then Return cif(8) = CStr(digito)
        If "PQRSNW".Contains(cif(0)) Then Return cif(8) = letraControl
        Return cif(8) = CStr(digito) Or cif(8) = letraControl
    End Function

End Module

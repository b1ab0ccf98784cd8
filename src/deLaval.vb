''' <summary>
''' Converts semicolon-separated export files into one fixed-width text file, with one public method
''' per kind of record: removals, new animals with lambings, new animals, and lambings. Every method
''' follows the same path: it overwrites the same fixed output file, writes three header lines whose
''' last one differs per method, turns each input line into one record starting with VN, and adds a
''' closing ZN line. It then returns a summary with the line count. The private helpers pad tag
''' numbers and turn sex values into codes.
''' </summary>
Public Class deLaval
    Dim padre As conversiones

    Sub New(ByRef oMain As Windows.Forms.Form)
        padre = CType(oMain, universal.conversiones)
    End Sub

    Public Function Bajas(ByVal origen As String) As String
        Dim l As String
        Dim lee As System.IO.StreamReader
        Dim escribe As System.IO.StreamWriter
        Dim reg() As String
        Dim pos As Short
        Dim linea As Short
        Dim TotalBajas As Short
        linea = 0
        TotalBajas = 0

        ' The output path is fixed and the writer overwrites it, so each run of any method
        ' replaces the previous output.
        escribe = New System.IO.StreamWriter("C:\Alpro\setisoin.txt")

        lee = New System.IO.StreamReader(origen)
        escribe.WriteLine("DH990001000000000800090000624000900008050009000111000090000208000900009080009000120800090000308000900004060")
        escribe.WriteLine("VH990001DD      CBI Sync System         100  CBI       2000    ALPRO_DD650     20051206150030")
        escribe.WriteLine("DN00000000312007060")
        While lee.EndOfStream = False
            linea = linea + 1
            l = lee.ReadLine
            reg = l.Split(";")
            ' Only rows whose fifth field is S, in either case, become records; TotalBajas counts
            ' those, while linea counts every line read.
            If reg(4).ToUpper = "S" Then
                TotalBajas = TotalBajas + 1
                ' The key is six zeros plus the last six characters of the first field, so
                ' 724000012345678 gives VN000000345678; an identifier under six characters throws.
                l = "VN" & "000000" & reg(0).Substring(reg(0).Length - 6)
                escribe.WriteLine(l)
            End If
        End While
        lee.Close()
        escribe.WriteLine("ZN")
        escribe.Close()

        Return "El proceso ha finalizado." & vbCrLf & "Líneas procesadas: " & linea & vbCrLf & "Bajas procesadas: " & TotalBajas
    End Function

    Public Function NuevosAnimales_Y_Parideras(ByVal origen As String) As String
        Dim l As String
        Dim lee As System.IO.StreamReader
        Dim escribe As System.IO.StreamWriter
        Dim reg() As String
        Dim pos As Short
        Dim linea As Short

        linea = 0

        escribe = New System.IO.StreamWriter("C:\Alpro\setisoin.txt")
        lee = New System.IO.StreamReader(origen)
        escribe.WriteLine("DH990001000000000800090000624000900008050009000111000090000208000900009080009000120800090000308000900004060")
        escribe.WriteLine("VH990001DD      CBI Sync System         100  CBI       2000    ALPRO_DD650     20051206150030")
        escribe.WriteLine("DN000000003120080600030393015000304064010003000330800030003508000300194080")
        While lee.EndOfStream = False
            linea = linea + 1
            l = lee.ReadLine
            reg = l.Split(";")
            l = "VN" & "000000"
            l &= reg(0).Substring(reg(0).Length - 6)
            ' After the six-character key come the whole identifier and then a literal 1, with the
            ' integer converted to text.
            l &= reg(0)
            l &= 1
            ' Each of the three dates becomes yyyyMMdd. An empty or unparsable field becomes eight
            ' spaces, so later fields keep their positions.
            Try
                l &= Date.Parse(reg(1)).ToString("yyyyMMdd")
            Catch ex As Exception
                l &= "        "
            End Try
            Try
                l &= Date.Parse(reg(2)).ToString("yyyyMMdd")
            Catch ex As Exception
                l &= "        "
            End Try
            Try
                l &= Date.Parse(reg(3)).ToString("yyyyMMdd")
            Catch ex As Exception
                l &= "        "
            End Try
            escribe.WriteLine(l)

        End While
        escribe.WriteLine("ZN")
        lee.Close()
        escribe.Close()

        Return "El proceso ha finalizado correctamente." & vbCrLf & "Se han procesado " & linea & " líneas."
    End Function

    Public Function NuevosAnimales(ByVal origen As String) As String
        Dim l As String
        Dim lee As System.IO.StreamReader
        Dim escribe As System.IO.StreamWriter
        Dim reg() As String
        Dim pos As Short
        Dim linea As Short

        linea = 0

        escribe = New System.IO.StreamWriter("C:\Alpro\setisoin.txt")
        lee = New System.IO.StreamReader(origen)
        escribe.WriteLine("DH990001000000000800090000624000900008050009000111000090000208000900009080009000120800090000308000900004060")
        escribe.WriteLine("VH990001DD      CBI Sync System         100  CBI       2000    ALPRO_DD650     20051206150030")
        escribe.WriteLine("DN00000000312008060003039301500030003308000303926010")
        While lee.EndOfStream = False
            linea = linea + 1
            l = lee.ReadLine
            reg = l.Split(";")
            l = "VN" & "000000"
            l &= reg(0).Substring(reg(0).Length - 6)
            ' Only the last fifteen characters of the identifier are appended, so it needs at
            ' least fifteen. The date keeps the input's own order with the slashes removed:
            ' 05/03/2021 gives 05032021.
            l &= reg(0).Substring(reg(0).Length - 15)
            l &= reg(1).Replace("/", "")
            l &= SexoNuevosAnimales(reg(2))

            escribe.WriteLine(l)
        End While
        escribe.WriteLine("ZN")
        lee.Close()
        escribe.Close()
        Return "El proceso ha finalizado correctamente." & vbCrLf & "Se han procesado " & linea & " líneas."
    End Function

    Public Function ConvertirParideras(ByVal origen As String) As String
        Dim l As String
        Dim lee As System.IO.StreamReader
        Dim escribe As System.IO.StreamWriter
        Dim reg() As String
        Dim pos As Integer
        Dim linea As Integer
        linea = 0
        escribe = New System.IO.StreamWriter("C:\Alpro\setisoin.txt")
        lee = New System.IO.StreamReader(origen)
        escribe.WriteLine("DH990001000000000800090000624000900008050009000111000090000208000900009080009000120800090000308000900004060")
        escribe.WriteLine("VH990001DD      CBI Sync System         100  CBI       2000    ALPRO_DD650     20051206150030")
        escribe.WriteLine("DN00000000300001060003040640100030003508000300339060003003420100030034006000300343010")
        While lee.EndOfStream = False
            linea = linea + 1
            reg = lee.ReadLine.Split(";")
            l = "VN" & "000000" & reg(0).Substring(reg(0).Length - 6)
            ' After the literal 1 comes the lambing date from the third field, with no fallback,
            ' so an empty or invalid date throws and stops the run.
            l &= "1"
            'Tal y como está Scauri Visual no permite parideras sin fecha.
            l &= Date.Parse(reg(2)).ToString("yyyyMMdd")

            ' Two lambs follow, taken from fields 3 to 6, each as a tag padded to six characters
            ' plus a sex code.
            l &= Crotal(reg(3))
            l &= Sexo(reg(4))
            l &= Crotal(reg(5))
            l &= Sexo(reg(6))
            escribe.WriteLine(l)
        End While
        escribe.WriteLine("ZN")
        lee.Close()
        escribe.Close()
        Return "El proceso ha finalizado correctamente." & vbCrLf & "Líneas procesadas: " & linea
    End Function
    ''' <summary>
    ''' Left-pads with spaces to six characters, so 123 becomes three spaces then 123; values of six
    ''' or more characters pass unchanged and widen the record.
    ''' </summary>
    Private Function Crotal(ByVal c As String) As String
        Dim l As String

        l = c
        While l.Length < 6
            l = " " & l
        End While
        Return l
    End Function

    ''' <summary>
    ''' Both the letter and the full word are accepted: H or Hembra gives 2, M or Macho gives 1, and
    ''' anything else, including empty, gives -.
    ''' </summary>
    Private Function Sexo(ByVal s As String) As String
        Dim Tipo As String
        Select Case s
            Case "H"
                Tipo = "2"
            Case "M"
                Tipo = "1"
            Case "Hembra"
                Tipo = "2"
            Case "Macho"
                Tipo = "1"
            Case Else
                Tipo = "-"
        End Select
        Return Tipo

    End Function

    ''' <summary>
    ''' Uses a different code set from Sexo: Hembra gives 1 and Macho gives 0. Single letters are
    ''' not matched, so they give -.
    ''' </summary>
    Private Function SexoNuevosAnimales(ByVal s As String) As String
        Select Case s
            Case "Hembra"
                Return "1"
            Case "Macho"
                Return "0"
            Case Else
                Return "-"
        End Select
    End Function
End Class

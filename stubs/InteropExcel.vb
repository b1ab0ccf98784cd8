' Stand-in for the namespace of the Excel interop assembly, which ADSMitaVia.vb imports.
' The program drives Excel late-bound (CreateObject), so no member of it is used.
Namespace Interop.Excel
    Friend Class Marca
    End Class
End Namespace

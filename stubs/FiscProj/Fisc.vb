Namespace FiscProj
    Public Class Fisc
    End Class
End Namespace

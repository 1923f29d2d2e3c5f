' Adds three WithEvents fields to this partial class, so any Handles clauses on them rebind
' whenever a field is reassigned.
Partial Public Class MaskDevKalk
    Inherits MaskOpstSoTab

#Region " Windows Form Designer generated code "

    Public WithEvents MojDevKalk As WTrgP.BazaDevKalk
    Private WithEvents lstNaim As WTrgP.NasLstEd
    Private WithEvents lstNaimSt As WTrgP.NasLstEd

#End Region

End Class

' Holds class-wide shared values, not per-instance ones; grouping starts at GrupirajPo.PoNisto.
Partial Public Class IzvMater
    Public Shared sGotPoPresm As String
    Public Shared KontrSerVozilo As String = ""
    Public Shared SifArtVozilo As String = ""
    Public Shared GrpGrpBy As GrupirajPo = GrupirajPo.PoNisto
End Class

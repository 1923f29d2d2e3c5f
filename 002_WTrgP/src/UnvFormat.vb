''' <summary>
''' Builds display strings for documents and orders by trimming each part and joining the parts with
''' fixed separators, for example '-' and '/' in OeDokBroj or '_' in OeDokBroj_Under. Every function
''' is shared and keeps no state. Each part is trimmed directly, so passing Nothing for any string
''' part throws a NullReferenceException.
''' </summary>
Public Class UnvFormat

  '----------------------------------------------------------
  ' Struktuali za vrakjanje u ref parametar na funkcija
  '----------------------------------------------------------
  Structure OeDokBrojStr
    Public Sifra_Oe As String
    Public Sifra_Dok As String
    Public Broj_Dok As String
  End Structure
  '-------------------------------

  Public Shared Function OeDokBroj(ByVal wOe As String, _
      ByVal wDok As String, ByVal wBroj As String) As String
    Return wOe.Trim + "-" + wDok.Trim + "/" + wBroj.Trim
  End Function
  Public Shared Function TipnalBrojnal( _
      ByVal wTipNal As String, ByVal wBrojNal As String) As String
    Return wTipNal.Trim + "/" + wBrojNal.Trim
  End Function
  Public Shared Function TipnalBrojnal(ByVal wTipNal As String, _
                                       ByVal wBrojNal As Int32) As String
    Return wTipNal.Trim + "/" + wBrojNal.ToString
  End Function
  Public Shared Function TipnalBrojDok_PI(ByVal wTipNal As String, _
                                 ByVal wBrojDok As String, ByVal wPI As String) As String
    ' wPI is appended without trimming: ("A ", " 7", "1") gives "A/7-1", but any spaces inside wPI
    ' would be kept.
    Return wTipNal.Trim + "/" + wBrojDok.Trim + "-" + wPI
  End Function
  Public Shared Function OeDokBroj_Under(ByVal wOe As String, _
      ByVal wDok As String, ByVal wBroj As String) As String
    Return wOe.Trim + "_" + wDok.Trim + "_" + wBroj.Trim
  End Function
  Public Shared Function Oe_Under(ByVal wOe As String) As String
    Return wOe.Trim
  End Function
  Public Shared Function OrgEdBrojRabNal( _
      ByVal wSifOe As String, ByVal wBrojNal As String) As String
    Return wSifOe.Trim + "/" + wBrojNal.Trim
  End Function

End Class

' Decides whether a document code may be used by checking it against space-separated allow and
' deny lists.
Option Strict On
Option Explicit On 

Imports WTrgP.UnvTrans

Public Class UnvOrgDok

Public Shared Function MozeOrgDok ( Sifra_oe As String , Sifra_Dok as string , DozvTipdok as string , ZabrTipDok as String ) As Boolean

  ' Padding with spaces matches whole codes only: with Dozv "10 20" the code "2" becomes " 2 ", is
  ' not found, and the result is False.
  Dim SifraDok As String = " " & Sifra_dok & " "
  Dim Dozv As String = " " & DozvTipdok.Trim & " "
  Dim Zabr As String = " " & ZabrTipDok.Trim & " "
  If (Sifra_oe.Trim = "" OrElse Sifra_dok.Trim = "") Then
    Return True
  End If

  ' A non-empty allow list takes precedence, and the deny list is checked only when the allow list
  ' is empty.
  If (Dozv.Trim <> "") Then
    If (Dozv.LastIndexOf( SifraDok ) < 0) Then
      Return False
    End If
  Else
    If (Zabr.Trim <> "" AndAlso Zabr.LastIndexOf( SifraDok ) >= 0) Then
      Return False
    End If
  End If
  Return True

End Function

End Class

' Moves an existing document's receiving organisational unit to StaviSifPrim after several checks,
' and saves the document only when Norrelor returns True. Every rejection shows a message and
' returns False.
Option Strict On
Option Explicit On 

Imports WTrgP.BazaDokr
Imports WTrgP.IzvMater
Imports WTrgP.Msg
Imports WTrgP.Specifi
Imports WTrgP.SpecifiPrasanja

Public Class UnvPotvPriem

Public Shared Function PotvPriem ( SifOe As String , SifDok As String , BrDok As String , StaviSifPrim As String ) As Boolean

  Dim Dok As New BazaDokr
  ' The target code must convert to a positive integer.
  If (Konv.TxtVoInt (StaviSifPrim) <= 0) Then
    Msgbox("Nema org.edinica - podtvrdi priem vo")
    Return False
  End If
  With Dok
    .Sifra_oe = SifOe
    .Sifra_dok = SifDok
    .Broj_dok = BrDok
    If (.SostObj <> SostDataObj.DefiniranOdBaza) Then
      Msgbox("Dokumentot ne postoi")
      Return False
    End If
    Dim SifPrim As String = .Sifra_prim
    If (Konv.TxtVoInt (SifPrim) <= 0) Then
      Msgbox("Nema org.edinica - prima")
      Return False
    End If
    ' The current receiving unit must be numerically 900 or above.
    If (Konv.TxtVoInt (SifPrim) < 900) Then
      Msgbox("Org.edinica-prima mora da e od oblikot 9xx")
      Return False
    End If
    ' The codes are compared as strings, so the same number written differently is not treated as
    ' equal here.
    If (SifPrim = StaviSifPrim) Then
      Msgbox("Org.edinica prima = Org.edinica potvrdi priem vo")
      Return False
    End If

    FakturaKalkulacija ("E", SifOe, SifDok, BrDok, "", TipObrazec.Faktura, False, DaNe.Ne, 1, KojaCena.Osnovna, _
                        KojaCena.Osnovna, "X", DaNe.Ne, DaNe.Da, DaNe.Ne) 
    If (Not (Norrelor("potv-priem-vo", SifPrim, DaNe.Ne, True))) Then Return False
    .Sifra_prim = StaviSifPrim
    Dim xGr As Greski
    ' The result of Zacuvaj becomes the function's result.
    Return .Zacuvaj(xGr)
  End With

End Function

End Class

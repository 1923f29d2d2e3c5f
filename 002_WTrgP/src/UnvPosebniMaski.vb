' Works out which special screen variant applies from configuration values, and gives the article
' code width.
Option Strict On
Option Explicit On 

Imports System.Data.SqlClient
Imports WTrgP.Greski
Imports WTrgP.IzvMater
Imports WTrgP.Msg
Imports WTrgP.Specifi
Imports WTrgP.SlogDokrStavki

Public Class UnvPosebniMaski


Public Shared Sub VidiPosebniMaski(ByRef PosebniMaskiLok As PosebniMaskiMozni)

  Dim PMaski As String = Zemi.PosebniMaski
  ' Two exact values of Zemi.PosebniMaski are checked first. Otherwise the firm-name check comes
  ' before everything else, and then PosebniMaskiFirmaTemp is compared case-sensitively in order,
  ' with the first match winning. If nothing matches, the caller's ByRef value is left unchanged.
  Select Case PMaski
    Case "Nestle"
      PosebniMaskiLok = PosebniMaskiMozni.Nestle
    Case "HartijaKo"
      PosebniMaskiLok = PosebniMaskiMozni.HartijaKo
    Case Else
      If (TekParam.KojaFirma.ToUpper = "FIORI") Then
        PosebniMaskiLok = PosebniMaskiMozni.Fiori
      ElseIf ( PMaski = "MZT" OrElse TekParam.PosebniMaskiFirmaTemp = "MZT") Then
        PosebniMaskiLok = PosebniMaskiMozni.MZT
      ElseiF ( TekParam.PosebniMaskiFirmaTemp = "LANRAVAN") Then
        PosebniMaskiLok = PosebniMaskiMozni.LANRAVAN
      ElseIf ( TekParam.PosebniMaskiFirmaTemp = "PELLARIA") Then
        PosebniMaskiLok = PosebniMaskiMozni.Pellaria
      ElseiF ( TekParam.PosebniMaskiFirmaTemp = "MIA") Then
        PosebniMaskiLok = PosebniMaskiMozni.MiA
      ElseiF ( TekParam.PosebniMaskiFirmaTemp = "WELD") Then
        PosebniMaskiLok = PosebniMaskiMozni.Weld
      ElseiF ( TekParam.PosebniMaskiFirmaTemp = "IMPULS") Then
        PosebniMaskiLok = PosebniMaskiMozni.IMPULS
      ElseIf ( TekParam.PosebniMaskiFirmaTemp = "OTKUP" ) Then
        PosebniMaskiLok = PosebniMaskiMozni.OTKUP
      ElseIf ( TekParam.PosebniMaskiFirmaTemp = "LOTSOROK" ) Then
        PosebniMaskiLok = PosebniMaskiMozni.LotSoRok
      ElseIf (TekParam.PosebniMaskiFirmaTemp = "TALIJA") Then
        PosebniMaskiLok = PosebniMaskiMozni.Talija
      ElseIf (TekParam.PosebniMaskiFirmaTemp = "GS1Plus") Then
        PosebniMaskiLok = PosebniMaskiMozni.GS1Plus
      ElseIf (TekParam.PosebniMaskiFirmaTemp = "GS1_128") Then
        PosebniMaskiLok = PosebniMaskiMozni.GS1_128
      ElseiF ( TekParam.PosebniMaskiFirmaTemp = "BoiGol" ) Then
        PosebniMaskiLok = PosebniMaskiMozni.BoiGolemini
    End If
  End Select

End Sub

Public Shared Function ArtSirProd() As Integer

  ' For this one firm the width is always 6, whatever TekParam.ArtSir holds.
  If (TekParam.KojaFirma = "ALMA") Then
    Return 6
  End If
  Return TekParam.ArtSir

End Function

End Class

' Holds per-instance state for MaskNarStavBO: flags, format strings, rounding settings, and
' event-bound references to a MaskNarBO and a TugaSifra.
Imports System.Data.OleDb 
Imports Ekod = WTrgP.Eof
Imports WTrgP.Dmd
Imports WTrgP.FiskPrint

Partial Public Class MaskNarStavBO

#Region " Controls "

  Private bGranDanok As Integer

  Private bAbsDozvCeni As Boolean

  Private bAbsIzborCeni As Integer

  ''' <summary>
  ''' Because of WithEvents, assigning a new object moves any Handles-bound handlers to it, and
  ''' Nothing detaches them.
  ''' </summary>
  Private WithEvents bVoForma As MaskNarBO
  Public WithEvents txtSifraArt As TugaSifra

#End Region

#Region " Properties "

  Private bBeseVoTxt As OpstTextBox
  Private bCenaFormat As String
  Private bPCenaFormat As String
  Private bKolicFormat As String
  Private bSumaFormat As String
  Private bPakuvFormat As String
  Private bZaokrPCena As Integer
  Private bZaokrSumaDok As Integer
  Private bZaokrSumaDokInterna As Integer
  Private bZaokrStavkaDok As Integer
#End Region
End Class

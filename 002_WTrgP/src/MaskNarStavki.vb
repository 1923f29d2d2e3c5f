Imports WTrgP.FrmNabavki
Imports System.Math

Partial Public Class MaskNarStavki

    Private WithEvents txtCRR As TugaSifra
    Private WithEvents MojList As NasLstEd

    ''' <summary>
    ''' Shared, so CenaNabSifr is called once when the class's shared fields initialise, and every
    ''' screen reads the same value; assigning it from one instance changes it for all.
    ''' </summary>
    Public Shared FixImeNabcKata As String = ResNasi.CenaNabSifr()
    Private bGranDanok As Integer, bAbsDozvCeni As Boolean
    ''' <summary>
    ''' The trailing As Integer applies to all three names here, and As Boolean to both names on the
    ''' next line.
    ''' </summary>
    Private bAbsIzborCeni As Integer
    Private bFceSoDan As String

    'If this is true then when showing assortiman, prodocna
    'Will contain nabavna cena

    ''' <summary>
    ''' Decimal fields start at zero, so a value never set reads as 0 rather than as missing.
    ''' </summary>
    Private bBeseDogCena, bBeseMalCena, bBeseGotCena, bBeseFakturna, bBeseSpeCena As Decimal
    Private bBesePCena4, bBesePCena5, bBesePCena6 As Decimal
    Private bBeseVoTxt As OpstTextBox
    'Zamislena formatna konstanta
    Private bCenaFormat, bPCenaFormat, bKolicFormat, bSumaFormat, bPakuvFormat As String
    ''' <summary>
    ''' Dim at class level declares Private fields; all four start at zero.
    ''' </summary>
    Dim bZaokrPCena, bZaokrSumaDok, bZaokrSumaDokInterna, bZaokrStavkaDok As Integer

End Class

' Holds the per-instance state of a class that inherits MaskOpstSoTab: one list control bound with
' WithEvents, several format strings, the current article and coefficient records, setup arrays,
' document identifier strings, and arrays of items. Only fields are declared here, so every field
' starts at its language default (Nothing, 0 or False) until some method assigns it.
Partial Public Class MaskDevKalk
    Inherits MaskOpstSoTab
#Region " Kontroli so nastani "
    ''' <summary>
    ''' Because of WithEvents, any handler declared with Handles lstStavki follows whatever instance
    ''' is assigned here, so reassigning the field moves those handlers to the new control.
    ''' </summary>
    Private WithEvents lstStavki As NasLstEd
#End Region
#Region " Bazni Promenlivi za ova maska "

#Region " Integer zap so bazne vrednosti i slicni bazni parametri "
#End Region
#Region " String zap. za konf.form. na nekoi polinja kako i mask. minus "
    Private bSumaFormat As String
    Private bKolicFormat As String
    Private bPCenaFormat As String
    Private bPakuvFormat As String
    Private bPosledenOeDokBroj As OeDokBroj
#End Region
#Region " Base vo tekovna kalkulacija za edna processor. "
#End Region
#Region "Stavki po artikal (artikal-koefic.). Brojki  koi posle vnesuvanje,se prevzemaat od tekovniot zap (artikal.."
    Private bTekZelPellelor As rtnZelez.ZelPellelorArt
    Private bTekKoefArt As rtnZelez.KoefArt
#End Region

#Region " Koeficienti "
    Private MagStTipd As String ' Vo ovoj objekt vnesuvaj go oninpmag.tipd (ona od thuga) koj mu odgovara na komercijalistot (ona vo cenovnik za maloop)
    ''' <summary>
    ''' Public, so code outside the class can read or replace this array; until it is assigned it is
    ''' Nothing.
    ''' </summary>
    Public acMagStTipd() As String
    Public MagStTipdIma As Boolean
    ''' <summary>
    ''' Decimal keeps coefficient arithmetic in base ten, so values like 0.1 are stored exactly;
    ''' both coefficients start at 0.
    ''' </summary>
    Private bKoef1 As Decimal
    Private bKoef2 As Decimal
#End Region

#Region " Setup "
    ''' <summary>
    ''' Nothing until assigned, so iterating it before setup throws NullReferenceException.
    ''' </summary>
    Private acOrgEdMoraLotovi As String()
    Private bGranDanok As Integer
#End Region
#Region " Tekovni processor. "
    Private TekovenFindok As MaskTabFinDok
#End Region
#End Region

#Region " Baza Objekt - OVOJ E KLJUCEN BAZEN OBJEKT - MATICEN "
#End Region

#Region "  Error provaider premetnat dole so ostanatite Lbl"
#End Region

#Region " Part Decl. - Visual - zap. sega vo Designer"
    ' grboxes
#End Region

#Region " Procedural proprajanja - glavno koristeni vo mnogu delovi ner. "
    Private iBrNal As Integer
    Private sIOE As String
    Private sIDok As String
    Private sIKom As String
    Private sIKto As String
    Private TekKto As String
#End Region

#Region " Variables Trosoci komercijalist - stavki kalkul."
    Private bBeseProcMarza As Decimal
    ' Var for dodavani stavki i suma trsosci
    ' Dodadeni lbls za Kalkulacija
#End Region
#Region "   Vo imeOE i vo biznis partner glavar dok. vo proces Kalkulacija ( avtomatski vo imeOE i pri promena siFOE)"

    ''' <summary>
    ''' Arrays here start as Nothing and must be sized or assigned before indexing.
    ''' </summary>
    Private MatStavki() As DevStavki
#End Region
#Region " Tugi info-Imenik Sifarvo u txtSifNal  - kako sif. naracki. do koja ja klikame prevzema (Stavki i lista)"
    Private CarNaim() As CarNaim
    Private CarNaimSt() As StavkiFakt
    Private TekCarBr As String
#End Region
#Region " Labeli del.trosoci pri prevoz,materijal "

#End Region
#Region " Priem od narackata - bZaokrProdCena - zaokruvanje na cena i iznos na centav ili do dvie decimali "
    Private bPrevzNar As BazaNaracki
#End Region

#Region " Components "
    ''' <summary>
    ''' In the Windows Forms designer pattern, components added to this container are disposed
    ''' together with the form.
    ''' </summary>
    Private components As System.ComponentModel.IContainer

#End Region

End Class

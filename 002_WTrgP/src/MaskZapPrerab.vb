' Holds the per-instance state of the MaskZapPrerab form, which derives from WTrgP.MaskOpst:
' configuration strings, rounding and format settings, input controls, labels, group boxes and
' panels. Option Strict Off lets this class use late binding and implicit narrowing conversions,
' so values can move between these String, Integer and Decimal fields without explicit casts.
' Fields declared with New are created by their initializers on every construction, after the base
' constructor runs and before the rest of the constructor body. Fields without New stay Nothing,
' False or 0 until assigned, and WithEvents fields let methods handle their events through Handles
' clauses.
Option Strict Off
Partial Public Class MaskZapPrerab
    Inherits WTrgP.MaskOpst

#Region " Windows Form Designer generated code "

    ''' <summary>
    ''' SirinaForma has no initializer, so it is 0 until it is assigned. Unlike VisinaForma, it can
    ''' change at run time.
    ''' </summary>
    Private SirinaForma As Integer
    ''' <summary>
    ''' As a Const, 610 is fixed at compile time and written into each place that uses VisinaForma,
    ''' so it cannot be changed per instance.
    ''' </summary>
    Private Const VisinaForma As Integer = 610
    ''' <summary>
    ''' components stays Nothing until a container is assigned. Disposing that container disposes
    ''' every component added to it.
    ''' </summary>
    Private components As System.ComponentModel.IContainer

#End Region

#Region "Vo Konstruktor"
    ''' <summary>
    ''' MapArtDok has no New, so a Hashtable must be assigned before any lookup or insert.
    ''' </summary>
    Private MapArtDok As Hashtable
    Private MapArtIma As Boolean

    ''' <summary>
    ''' The rounding settings start at 0 until they are assigned.
    ''' </summary>
    Private bZaokrSumaDok As Integer
    Private bZaokrSumaDokDen As Integer
    Private bZaokrStavkaDok As Integer
    ''' <summary>
    ''' The format strings are Nothing until assigned, so code must set them before it formats any
    ''' sums, prices, quantities or packaging values with them.
    ''' </summary>
    Private bSumaFormat As String
    Private bPCenaFormat As String
    Private bKolicFormat As String
    Private bPakuvFormat As String
    Private bPosledenOeDokBroj As OeDokBroj

    Private DefProizOrgTrosok As Integer
    Private DefProizOrgTrosokZap As Integer
    Private DefProizOrgProiz As Integer
    Private DobavVoZPrerab As String
    Private LotVoZPrerab As String
    Private PecEtikOrg As String
    Private ProizSoBezDDVPazi As String
    Private OrgZVKolTopli As String
    ''' <summary>
    ''' acOrgZVKolTopli is declared without bounds, so it is Nothing, not an empty array, until an
    ''' array is assigned. Reading its Length before then fails.
    ''' </summary>
    Private acOrgZVKolTopli() As String
    Private ForsPrerabDokNetoTros As String
    Private ForsPrerabDokNetoProiz As String
    Private ZapTrosRokKontr As String
    Private KonfSirPakuv As Integer
    ''' <summary>
    ''' bTekFaktor and bTekFaktor2 are Decimal and start at 0. Decimal keeps base-10 fractions
    ''' exact, so, for example, 0.1 + 0.2 gives exactly 0.3 rather than a binary approximation.
    ''' </summary>
    Private bTekFaktor As Decimal
    Private bTekFaktor2 As Decimal
    Private bTekRokKontrDali As String
    Private bProizRokKontrDali As String
    Private bTrosRokKontrDali As String
    Private bGranDanok As Integer
    Public PakuvMaska As String
    Public PakuvMaskaZap As String
    Public TrosProsCena As String
    Public NabVoProdTros As String
    Public NabVoProdProiz As String
    Public ZapisnPresmProd As String
    Private PlanCProizPredl As String
    Private ZapisnDokCeNabavna As String
    Private bPredlKojaCena As String
    Public ZapisPriemTekc As String
    Public ZapisPrik1Tros As String
    Public wMapArtPrerab As String
    Private AltKolicZaedMag As String
    Private resMat As ResN
    Private PromSifraPrerab As String
    Private OgrVnsSamo1ArtProiz As String
    Private MoraDaImaPlanCena As String
    Private bDoBrojSledenZP As Integer
    Private bZapisnNeVleziCena As String
    Private bVleziTroCena As Boolean
    Private bVleziProCena As Boolean
    Private bZapPrerabFors0Tros As String
    Private bZapPrerabKolicDat As String
    Private bZapPrerabPrikCenaCinenje As String
    Private bZapPrerabKarticiKnig As String
    Private bZapPrerabForsCeni As String
    Private ProvAzDokr As String
    Private ProizLotFormatRL As String
    Private ZapPrerabProizLotOdTros As String
    Private WHMKakovRokProiz As String
    Private ZapPrerabProizLotOdTrosBroj As String
    Private ZapPrerabProizLotOdBroj As String
    Private ZapPrerabZabraniIzmena As String
    Private OENeVleziZapTr As String
    Private OENeVleziZapPr As String
    Private ZPZabraniRazlKolic As String
    ''' <summary>
    ''' ZPTolerRazlKolic is Decimal, like the factors above, and starts at 0 until a tolerance is
    ''' assigned.
    ''' </summary>
    Private ZPTolerRazlKolic As Decimal
    Private bZbirKolicZaOE As String
    ''' <summary>
    ''' SlobTekstRasiren is Public and defaults to False, so code outside the class can read or set
    ''' it along with SlobTekst.
    ''' </summary>
    Public SlobTekstRasiren As Boolean

#End Region

#Region "Vo Objekti"

    ''' <summary>
    ''' WithEvents fields without New hold no control until one is assigned. On each assignment,
    ''' Handles-based handlers are detached from the old object and attached to the new one.
    ''' </summary>
    Private WithEvents txtPoluprProiz As StrTextBox
    Private WithEvents txtSifOEProiz As TugaSifra
    Private WithEvents txtPoluprTros As StrTextBox
    Private WithEvents txtSifOETros As TugaSifra
    ''' <summary>
    ''' Declared As New with WithEvents, txtBrRab exists from construction, so its Handles handlers
    ''' are connected immediately.
    ''' </summary>
    Private WithEvents txtBrRab As New NumTextBox
    ''' <summary>
    ''' MojRabNal is Public WithEvents, so outside code may replace it, and the replacement takes
    ''' over every Handles handler tied to this field.
    ''' </summary>
    Public WithEvents MojRabNal As BazaZapPrerab
    Private WithEvents txtSifSmena As TugaSifra
    Private WithEvents txtBrRabNal As New NumTextBox
    Private WithEvents txtSifra_PFaza As TugaSifra
    Private WithEvents txtPloviSostDat2 As New OpstTextBox
    Private WithEvents txtAltKolic2 As New NumTextBox
    Private WithEvents txtKolicTopli As New NumTextBox
    Private WithEvents txtLokac2 As New OpstTextBox
    Private WithEvents txtPloviKatSts2 As TugaSifra
    Private WithEvents txtPloviRokRed2 As New OpstTextBox
    Private WithEvents lblDPOsn2 As New System.Windows.Forms.Label
    Private WithEvents txtPloviImeSts2 As New OpstTextBox
    Private WithEvents lblDDvProc2 As New System.Windows.Forms.Label
    Private WithEvents txtLokac As New OpstTextBox
    Private WithEvents txtSifArt As TugaSifra
    Private WithEvents txtTokenKontr2 As New OpstTextBox
    Private WithEvents txtCena As New NumTextBox
    ''' <summary>
    ''' SlobTekst is built with the argument "D" passed to the OpstTextMultBox constructor. It is
    ''' Public, unlike most controls here.
    ''' </summary>
    Public WithEvents SlobTekst As New OpstTextMultBox("D")
#End Region

#Region "Privatni promenlivi"
    ''' <summary>
    ''' Both grid flags start False.
    ''' </summary>
    Private bGridAktiven As Boolean
    Private bGridAktiven2 As Boolean
#End Region
    ''' <summary>
    ''' GreskaProv shows an error icon and message beside whichever control is passed to its
    ''' SetError method.
    ''' </summary>
    Private GreskaProv As New System.Windows.Forms.ErrorProvider
    Private lblSifOETros As New System.Windows.Forms.Label
    Private lblSifOEProiz As New System.Windows.Forms.Label
    Private lblImeOrgTros As New System.Windows.Forms.Label
    Private lblImeOrgProiz As New System.Windows.Forms.Label
    Private lblSifDok As New System.Windows.Forms.Label
    Private lblImeDok As New System.Windows.Forms.Label
    Private lblBrDok As New System.Windows.Forms.Label
    Private lblBrRabNal As New System.Windows.Forms.Label
    Private lblDatDok As New System.Windows.Forms.Label
    Private lblStorno As New System.Windows.Forms.Label
    Private lblOpis As New System.Windows.Forms.Label
    Private lblBrGotovi As New System.Windows.Forms.Label
    Private lblSifNal As New System.Windows.Forms.Label
    Private lblImeNal As New System.Windows.Forms.Label
    Private lblDobav As New System.Windows.Forms.Label
    Private lblImeDobav As New System.Windows.Forms.Label
    Private lblSifSmena As New System.Windows.Forms.Label
    Private lblImeSmena As New System.Windows.Forms.Label
    Private lblBrRab As New System.Windows.Forms.Label
    Private lblAltBrRN As New System.Windows.Forms.Label
    Private lblKolicTopli As New System.Windows.Forms.Label
    Private lblSoDanok As New System.Windows.Forms.Label
    Private grboxOsn As New System.Windows.Forms.GroupBox
    Private lblAvtPecEtik As New System.Windows.Forms.Label
    Private txtImeArt As New OpstTextBox
    ''' <summary>
    ''' This label set matches the one ending in 2 below, field for field. Each set has its own
    ''' group box and panel, so a change to one set usually needs the same change in the other.
    ''' </summary>
    Private grboxDodStavki As New System.Windows.Forms.GroupBox
    Private lblSifTar As New System.Windows.Forms.Label
    Private lblImeTar As New System.Windows.Forms.Label
    Private lblpDokVr As New System.Windows.Forms.Label
    Private lblDokVr As New System.Windows.Forms.Label
    Private lblpMagVr As New System.Windows.Forms.Label
    Private lblMagVr As New System.Windows.Forms.Label
    Private lblpRazlVr As New System.Windows.Forms.Label
    Private lblRazlVr As New System.Windows.Forms.Label
    Private lblpTekSost As New System.Windows.Forms.Label
    Private lblTekSost As New System.Windows.Forms.Label
    Private lblTekSostDat2 As New System.Windows.Forms.Label
    Private lblpTekCena As New System.Windows.Forms.Label
    Private lblTekCena As New System.Windows.Forms.Label
    Private lblpTekKolic As New System.Windows.Forms.Label
    Private lblTekKolic As New System.Windows.Forms.Label
    Private lblTekCenaCinenje As New System.Windows.Forms.Label
    Private pnlStavki As New System.Windows.Forms.Panel
    Private txtImeArt2 As New OpstTextBox
    Private grboxDodStavki2 As New System.Windows.Forms.GroupBox
    Private lblSifTar2 As New System.Windows.Forms.Label
    Private lblImeTar2 As New System.Windows.Forms.Label
    Private lblpDokVr2 As New System.Windows.Forms.Label
    Private lblDokVr2 As New System.Windows.Forms.Label
    Private lblpMagVr2 As New System.Windows.Forms.Label
    Private lblMagVr2 As New System.Windows.Forms.Label
    Private lblpTekSost2 As New System.Windows.Forms.Label
    Private lblTekSost2 As New System.Windows.Forms.Label
    Private lblpTekCena2 As New System.Windows.Forms.Label
    Private lblTekCena2 As New System.Windows.Forms.Label
    Private pnlStavki2 As New System.Windows.Forms.Panel
    ''' <summary>
    ''' These flags default to False, and the string fields that follow are Nothing until assigned.
    ''' </summary>
    Private bBeseMagSoDanokTros As Boolean
    Private bBeseMagSoDanokProiz As Boolean
    Private bPomosen As String
    Private bVoKg As Boolean
    Private bBeseSifraPrim As String
    Private wVlIzlTros As String
    Private bPoslLot As String
    Private bFixOeNal As String
    Private bFixBrojNal As String
    Private bFixRabNalId As String

#Region "Web Service"
#End Region
    ''' <summary>
    ''' These labels, like the other New-initialized labels, exist from construction but appear only
    ''' once they are added to a container's Controls collection.
    ''' </summary>
    Private lblBrojRabNal As New Label
    Private lbltxtBrojRabNal As New Label
    Private lblPolupr As New System.Windows.Forms.Label
    Private lblPoluprOpis As New System.Windows.Forms.Label
    Private lblImePFazi As New System.Windows.Forms.Label
    Private lblSifra_PFaza As New System.Windows.Forms.Label
    ''' <summary>
    ''' bZapZaPrerabVredn, like the other configuration strings, is Nothing until it is assigned.
    ''' </summary>
    Private bZapZaPrerabVredn As String

End Class

Option Strict Off
Partial Public Class MaskZapPrerab
    Inherits WTrgP.MaskOpst

#Region " Windows Form Designer generated code "

    Private SirinaForma As Integer
    ''' <summary>
    ''' This is a Const, so the height is fixed at compile time. SirinaForma above is a field and
    ''' can change at run time.
    ''' </summary>
    Private Const VisinaForma As Integer = 610
    Private components As System.ComponentModel.IContainer

#End Region

#Region "Vo Konstruktor"
    ''' <summary>
    ''' Hashtable stores keys and values as Object. With Option Strict Off, reads convert
    ''' implicitly, so a wrong value type fails only at run time, not at compile time.
    ''' </summary>
    Private MapArtDok As Hashtable
    Private MapArtIma As Boolean

    Private bZaokrSumaDok As Integer
    Private bZaokrSumaDokDen As Integer
    Private bZaokrStavkaDok As Integer
    Private bSumaFormat As String
    Private bPCenaFormat As String
    Private bKolicFormat As String
    Private bPakuvFormat As String
    ''' <summary>
    ''' Nothing until assigned, so reading its members first throws NullReferenceException.
    ''' </summary>
    Private bPosledenOeDokBroj As OeDokBroj

    Private DefProizOrgTrosok As Integer
    Private DefProizOrgTrosokZap As Integer
    Private DefProizOrgProiz As Integer
    ''' <summary>
    ''' Many settings in this block are Strings rather than Booleans. Under Option Strict Off,
    ''' comparing them with other types converts at run time. A String field is Nothing until
    ''' assigned, and in VB a Nothing string compares equal to an empty one.
    ''' </summary>
    Private DobavVoZPrerab As String
    Private LotVoZPrerab As String
    Private PecEtikOrg As String
    Private ProizSoBezDDVPazi As String
    Private OrgZVKolTopli As String
    ''' <summary>
    ''' Nothing until an array is assigned, so indexing it or reading Length before then throws
    ''' NullReferenceException.
    ''' </summary>
    Private acOrgZVKolTopli() As String
    Private ForsPrerabDokNetoTros As String
    Private ForsPrerabDokNetoProiz As String
    Private ZapTrosRokKontr As String
    Private KonfSirPakuv As Integer
    ''' <summary>
    ''' Starts at 0D. Decimal division by zero throws DivideByZeroException instead of giving
    ''' infinity, so this must be set before it is used as a divisor.
    ''' </summary>
    Private bTekFaktor As Decimal
    Private bTekFaktor2 As Decimal
    Private bTekRokKontrDali As String
    Private bProizRokKontrDali As String
    Private bTrosRokKontrDali As String
    Private bGranDanok As Integer
    ''' <summary>
    ''' Public fields with no property wrapper: any caller can write them, and nothing here checks
    ''' the value.
    ''' </summary>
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
    ''' Starts at 0D until set, and no range is enforced on the field.
    ''' </summary>
    Private ZPTolerRazlKolic As Decimal
    Private bZbirKolicZaOE As String
    Public SlobTekstRasiren As Boolean

#End Region

#Region "Vo Objekti"

    ''' <summary>
    ''' WithEvents fields wire their Handles methods when they are assigned. Assigning a new control
    ''' detaches those handlers from the old one and attaches them to the new one. Assigning Nothing
    ''' stops all of its events reaching this form.
    ''' </summary>
    Private WithEvents txtPoluprProiz As StrTextBox
    Private WithEvents txtSifOEProiz As TugaSifra
    Private WithEvents txtPoluprTros As StrTextBox
    Private WithEvents txtSifOETros As TugaSifra
    Private WithEvents txtBrRab As NumTextBox
    ''' <summary>
    ''' This field is Public and WithEvents, so code outside this form can swap the object. That
    ''' also changes which instance this form's handlers listen to.
    ''' </summary>
    Public WithEvents MojRabNal As BazaZapPrerab
    Private WithEvents txtSifSmena As TugaSifra
    Private WithEvents txtBrRabNal As NumTextBox
    Private WithEvents txtSifra_PFaza As TugaSifra
    Private WithEvents txtPloviSostDat2 As OpstTextBox
    Private WithEvents txtAltKolic2 As NumTextBox
    Private WithEvents txtKolicTopli As NumTextBox
    Private WithEvents txtLokac2 As OpstTextBox
    Private WithEvents txtPloviKatSts2 As TugaSifra
    Private WithEvents txtPloviRokRed2 As OpstTextBox
    Private WithEvents lblDPOsn2 As System.Windows.Forms.Label
    Private WithEvents txtPloviImeSts2 As OpstTextBox
    Private WithEvents lblDDvProc2 As System.Windows.Forms.Label
    Private WithEvents txtLokac As OpstTextBox
    Private WithEvents txtSifArt As TugaSifra
    Private WithEvents txtTokenKontr2 As OpstTextBox
    Private WithEvents txtCena As NumTextBox
    Public WithEvents SlobTekst As OpstTextMultBox
#End Region

#Region "Privatni promenlivi"
    ''' <summary>
    ''' Both flags start as False.
    ''' </summary>
    Private bGridAktiven As Boolean
    Private bGridAktiven2 As Boolean
#End Region
    ''' <summary>
    ''' An ErrorProvider shows its error icon next to each control it is given an error for, until
    ''' that error is cleared.
    ''' </summary>
    Private GreskaProv As New System.Windows.Forms.ErrorProvider
    Private lblSifOETros As System.Windows.Forms.Label
    Private lblSifOEProiz As System.Windows.Forms.Label
    Private lblImeOrgTros As System.Windows.Forms.Label
    Private lblImeOrgProiz As System.Windows.Forms.Label
    Private lblSifDok As System.Windows.Forms.Label
    Private lblImeDok As System.Windows.Forms.Label
    Private lblBrDok As System.Windows.Forms.Label
    Private lblBrRabNal As System.Windows.Forms.Label
    Private lblDatDok As System.Windows.Forms.Label
    Private lblStorno As System.Windows.Forms.Label
    Private lblOpis As System.Windows.Forms.Label
    Private lblBrGotovi As System.Windows.Forms.Label
    Private lblSifNal As System.Windows.Forms.Label
    Private lblImeNal As System.Windows.Forms.Label
    Private lblDobav As System.Windows.Forms.Label
    Private lblImeDobav As System.Windows.Forms.Label
    Private lblSifSmena As System.Windows.Forms.Label
    Private lblImeSmena As System.Windows.Forms.Label
    Private lblBrRab As System.Windows.Forms.Label
    Private lblAltBrRN As System.Windows.Forms.Label
    Private lblKolicTopli As System.Windows.Forms.Label
    Private lblSoDanok As System.Windows.Forms.Label
    Private grboxOsn As System.Windows.Forms.GroupBox
    Private lblAvtPecEtik As System.Windows.Forms.Label
    Private txtImeArt As OpstTextBox
    Private grboxDodStavki As System.Windows.Forms.GroupBox
    Private lblSifTar As System.Windows.Forms.Label
    Private lblImeTar As System.Windows.Forms.Label
    Private lblpDokVr As System.Windows.Forms.Label
    Private lblDokVr As System.Windows.Forms.Label
    Private lblpMagVr As System.Windows.Forms.Label
    Private lblMagVr As System.Windows.Forms.Label
    Private lblpRazlVr As System.Windows.Forms.Label
    Private lblRazlVr As System.Windows.Forms.Label
    Private lblpTekSost As System.Windows.Forms.Label
    Private lblTekSost As System.Windows.Forms.Label
    Private lblTekSostDat2 As System.Windows.Forms.Label
    Private lblpTekCena As System.Windows.Forms.Label
    Private lblTekCena As System.Windows.Forms.Label
    Private lblpTekKolic As System.Windows.Forms.Label
    Private lblTekKolic As System.Windows.Forms.Label
    Private lblTekCenaCinenje As System.Windows.Forms.Label
    Private pnlStavki As System.Windows.Forms.Panel
    Private txtImeArt2 As OpstTextBox
    Private grboxDodStavki2 As System.Windows.Forms.GroupBox
    Private lblSifTar2 As System.Windows.Forms.Label
    Private lblImeTar2 As System.Windows.Forms.Label
    Private lblpDokVr2 As System.Windows.Forms.Label
    Private lblDokVr2 As System.Windows.Forms.Label
    Private lblpMagVr2 As System.Windows.Forms.Label
    Private lblMagVr2 As System.Windows.Forms.Label
    Private lblpTekSost2 As System.Windows.Forms.Label
    Private lblTekSost2 As System.Windows.Forms.Label
    Private lblpTekCena2 As System.Windows.Forms.Label
    Private lblTekCena2 As System.Windows.Forms.Label
    Private pnlStavki2 As System.Windows.Forms.Panel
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
    Private lblBrojRabNal As Label
    Private lbltxtBrojRabNal As Label
    Private lblPolupr As System.Windows.Forms.Label
    Private lblPoluprOpis As System.Windows.Forms.Label
    Private lblImePFazi As System.Windows.Forms.Label
    Private lblSifra_PFaza As System.Windows.Forms.Label
    Private bZapZaPrerabVredn As String

End Class

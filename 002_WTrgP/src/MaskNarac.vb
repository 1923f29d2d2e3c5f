' Sets up a Windows Forms class derived from MaskOpst: it declares setting fields, labels, input
' controls and three constructors. Each constructor first calls the base constructor with the
' BazaNaracki object, True and the option string, then CistNov with that object, option and
' subtype. VB runs the field initializers after the base constructor and before the rest of the
' body, so every control and setting below exists when CistNov runs. The second overload stores
' default codes only after CistNov returns. The third builds the designer layout, stores an
' external document key and the calling form, and starts a timer.
Option Strict Off
Option Explicit On 
Imports System.Windows.Forms
Imports VB = Microsoft.VisualBasic
Partial Public Class MaskNar
    Inherits MaskOpst

    ''' <summary>
    ''' Most String settings start empty and the Integers at zero. wZabraniTarifa and ZabrObjNula
    ''' start as "N", and RezZalSporedTipNar starts as "D".
    ''' </summary>
    Dim CenPoPodgrTipKup As String = ""
    Public AkciiPodelKup As String = ""
    Public SirSekvSerBr As Integer = 0
    Dim PodigPodrStaNar As String = ""
    Dim LimitPoDiv As String = ""
    Dim TolerDenaSaldoDosp As Integer = 0
    Dim DokCenaDozvDanOpc As String = ""
    Public wZabraniTarifa As String = "N"
    Dim ZabrObjNula As String = "N"
    Public KObjZemiOdDrCen As String = ""
    Private TipNarStatus As String = ""
    ''' <summary>
    ''' Read once per instance from Zemi.ZemiKonfig and trimmed, during field initialization, so its
    ''' value is already set when CistNov runs.
    ''' </summary>
    Public ZalWHMKatStatus As String = Zemi.ZemiKonfig("ZalWHMKatStatus").Trim
    Public TipNarNedeliPrik As String = ""
    Private AvtNar As String = ""
    Public NarPoAsortSpec As String = ""
    Public CenPoPodgrTipArt As String = ""
    Public CenPoPodgr_Rabat2 As String = ""
    Public KomercMnoziNeto As String = ""
    Public bNabCKatArtBezDDV As String = ""
    Public NabCenaSifrovnik As String = ""
    Public PredlCenaVlezNar As String = ""
    Public ZabrIzmenaImaPrev As String = ""
    Public SegaImaLimitPoDiv As Boolean = False

    ''' <summary>
    ''' The three multiline text boxes differ only in the letter passed to their constructor.
    ''' WithEvents lets handlers in this class attach to them with Handles clauses.
    ''' </summary>
    Public WithEvents SlobTekst As New OpstTextMultBox("D")
    Public WithEvents SlobTekstG As New OpstTextMultBox("G")
    Public WithEvents SlobTekstUsl As New OpstTextMultBox("U")
    ''' <summary>
    ''' A single ErrorProvider is passed to most lookup and text controls below, so their validation
    ''' marks all come from this one provider.
    ''' </summary>
    Dim GreskaProv As New System.Windows.Forms.ErrorProvider
    ''' <summary>
    ''' Starting width value, kept in a field rather than written inline.
    ''' </summary>
    Dim SirinaForma As Integer = 930
    ''' <summary>
    ''' Loading flag, false until the class sets it.
    ''' </summary>
    Dim bSeLoadira As Boolean = False

    Protected lblSifra_oe As New System.Windows.Forms.Label
    Protected lblSifra_nar As New System.Windows.Forms.Label
    Protected lblBroj_nar As New System.Windows.Forms.Label
    Private lblToc200 As New System.Windows.Forms.Label
    Protected lblSifra_kup As New System.Windows.Forms.Label
    Protected lblSifra_Obj As New System.Windows.Forms.Label
    Protected lblIdentif_br As New System.Windows.Forms.Label
    Private lblSmena As New System.Windows.Forms.Label
    Private lblPrvaVtora As New System.Windows.Forms.Label
    Private lblGarancija As New System.Windows.Forms.Label
    Protected lblDatum_dok As New System.Windows.Forms.Label
    Protected lblRok As New System.Windows.Forms.Label
    Protected lblDatum_dosp As New System.Windows.Forms.Label
    Protected lblUces As New System.Windows.Forms.Label
    Protected lblSifra_Pat As New System.Windows.Forms.Label
    Private lblKasa As New System.Windows.Forms.Label
    Protected lblNivo As New System.Windows.Forms.Label
    Private lblSoDanok As New System.Windows.Forms.Label
    Private lblMagSoDanok As New System.Windows.Forms.Label
    Private lblPlatenDDV As New System.Windows.Forms.Label
    Protected lblImeDok As New System.Windows.Forms.Label
    Protected lblImeOrg As New System.Windows.Forms.Label
    Protected lblImeKup As New System.Windows.Forms.Label
    Protected lblImePat As New System.Windows.Forms.Label
    Protected lblImeNivo As New System.Windows.Forms.Label
    Private lblKojaSmetka As New System.Windows.Forms.Label
    ''' <summary>
    ''' Each TugaSifra gets, as a constructor argument, a Label and GreskaProv declared earlier in
    ''' the class. Field initializers run in declaration order, so moving a label below its control
    ''' would pass Nothing instead of the label.
    ''' </summary>
    Friend WithEvents txtSifra_oe As New TugaSifra("OrgEd", 3, lblImeOrg, GreskaProv)
    Friend WithEvents txtSifra_nar As New TugaSifra("TipNarac", 3, lblImeDok, GreskaProv)
    Friend WithEvents txtBroj_nar As New NumTextBox
    Private WithEvents txtToc200 As New NumTextBox
    Protected WithEvents txtNivo As New TugaSifra("Nivo", 3, lblImeNivo, True, GreskaProv, True)
    Public WithEvents txtSifra_kup As New TugaSifra("Komint", 6, lblImeKup, GreskaProv)
    ''' <summary>
    ''' Combo box built with True and the SifraPaIme mode of OpstSifrovnik.KakovSifrovnikString.
    ''' </summary>
    Protected WithEvents lstObj As New OpstSifComboBox(True, OpstSifrovnik.KakovSifrovnikString.SifraPaIme)
    Friend WithEvents txtIdentif_br As New OpstTextBox
    Private WithEvents txtSmena As New StrTextBox(1, "21", False, GreskaProv)
    Private lbltxtGarancija As New System.Windows.Forms.Label
    Public WithEvents txtDatum_dok As New DatumTextBox
    Protected WithEvents txtRok As New NumTextBox
    Protected WithEvents txtDatum_dosp As New DatumTextBox
    Public WithEvents txtUces As New NumTextBox
    Public WithEvents txtKasa As New NumTextBox
    Public WithEvents txtSifra_Pat As New TugaSifra("Patnici", 4, lblImePat, GreskaProv)
    Private lblSaldo As New System.Windows.Forms.Label
    Private lbltxtSaldo As New System.Windows.Forms.Label
    Private txtFloatingWait As New System.Windows.Forms.Label
    Private lblKojaSmetkaOpis As New System.Windows.Forms.Label
    Public WithEvents txtKojaSmetka As New TugaSifra("BankSmetki", 1, lblKojaSmetkaOpis, True, GreskaProv, True)
    Public WithEvents chkSoDanok As New OpstCheckBox
    Public WithEvents chkMagSoDanok As New OpstCheckBox
    Public WithEvents chkPlatenDDV As New OpstCheckBox
    Private lblProcMarza As New System.Windows.Forms.Label
    Public WithEvents txtProcMarza As New NumTextBox
    Private lblKurs As New System.Windows.Forms.Label
    Public WithEvents txtKurs As New NumTextBox
    Private lblDat_Ocek_Dali As New System.Windows.Forms.Label
    Private WithEvents chkDat_Ocek_Dali As New OpstCheckBox
    Private lblDat_Ocek As New System.Windows.Forms.Label
    ''' <summary>
    ''' Unlike txtDatum_dok and txtDatum_dosp, this date box is built with the Nema restriction
    ''' option instead of the default constructor.
    ''' </summary>
    Private WithEvents txtDat_Ocek As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private lblPrev As New System.Windows.Forms.Label
    Private lblImePrev As New System.Windows.Forms.Label
    ''' <summary>
    ''' txtPrev and txtProekt are given Nothing instead of GreskaProv, so they do not use the shared
    ''' error provider.
    ''' </summary>
    Private WithEvents txtPrev As New TugaSifra("Prevoznik", 6, lblImePrev, Nothing)
    Private grboxOsn As New System.Windows.Forms.GroupBox
    Private grboxEkst As New System.Windows.Forms.GroupBox
    Private WithEvents cmdScanpal As New System.Windows.Forms.Button
    Private WithEvents cmdOdProfra As New System.Windows.Forms.Button
    Private WithEvents cmdNedNar As New System.Windows.Forms.Button
    Private WithEvents cmdPredlOdOdjava As New System.Windows.Forms.Button
    Private WithEvents cmdPredlOdZal0 As New System.Windows.Forms.Button
    Private WithEvents cmdExcel As New System.Windows.Forms.Button
    Private WithEvents cmdOdDokr As New System.Windows.Forms.Button
    Private WithEvents cmdNerealizirani As New System.Windows.Forms.Button
    Private WithEvents cmdCelAsort As New System.Windows.Forms.Button
    Private WithEvents cmdImport As New System.Windows.Forms.Button
    Public WithEvents chBO As New OpstCheckBox
    Public WithEvents chForsBO As New OpstCheckBox
    Public WithEvents chZacuvajKakoPrivrNar As New OpstCheckBox
    Private lblBrProekt As New System.Windows.Forms.Label
    Private lblImeBrProekt As New System.Windows.Forms.Label
    Private WithEvents txtProekt As New TugaSifra("Proekt", 6, lblImeBrProekt, Nothing)
    Private WithEvents MeniKomint As New System.Windows.Forms.ContextMenu
    Private lblOsnUslProd As New System.Windows.Forms.Label
    Private WithEvents lstOsnUslProd As New OpstComboBox(System.Windows.Forms.ComboBoxStyle.DropDownList, False, True)
    ''' <summary>
    ''' Created with the instance, like the controls, before any constructor body code runs.
    ''' </summary>
    Dim MonitKomint As New MonKomint

    '-------------------------------- VALUTI ---------------------------------
    Dim bBeseKurs As Decimal = 0.0

    Public bForsUcesKom As String = ""
    Public PodTipNar As String = ""
    Public PrasajFiksni As Boolean = True
    Public KomintTipKup As String = ""
    Public KomintTipKupZaCenPoPodgr As String = ""
    Public KObjSifraKupCen As String = ""
    Public ImeCenaFakturna As String = ""
    Dim PredlNarPoOdjava As String = ""
    Dim bDefDatNarPlusDena As Integer = 0
    Dim PredlNarOdZal0 As String = ""
    Dim bDatNarDatIspor As String = ""
    Dim bZatvNar As String = ""
    ''' <summary>
    ''' Created with each instance, so every instance has its own BzPodelArtKomUsl object.
    ''' </summary>
    Public MojPodelArtKomUsl As New BzPodelArtKomUsl
    Dim CijaFakt As String = ""
    Dim PreglNerealizirani As String = ""
    Public PovRabatiVoGrid As String = ""
    Public KanalKupBezKolicRabat As String = ""
    Public wRabatPoPodelArt As String = ""
    Dim wPrevzNarOdDokr As String = ""
    Public PakuvDec As String = ""
    Public RezZalSporedTipNar As String = "D"
    Dim NarDaliDatOcek As String = ""
    Dim wCijaNar As String = ""
    Dim bOdnadvorNarId As Integer = 0
    Public bSkeniranaNar As Boolean = False
    Public TovList_Odma As String = ""
    ''' <summary>
    ''' The bound is an upper index, so this holds four entries, 0 through 3.
    ''' When bKolkuPecOeDok is above zero, printing uses these documents instead of the current
    ''' order.
    ''' </summary>
    Public bacPecOeDok(3) As OeDokBroj
    Public SifGrOrgZaRezZal As String = String.Empty
    ''' <summary>
    ''' Starts at -100 rather than zero. Because it is Protected, derived classes can read and
    ''' change it.
    ''' </summary>
    Protected TekOpcijaFixCena As Integer = -100

    ''' <summary>
    ''' Plain constructor. After the base setup, all further initialization is delegated to CistNov.
    ''' </summary>
    Public Sub New(ByVal LokObj As BazaNaracki, ByVal AktMoznost As String, ByVal wPodTipNar As String)

        MyBase.New(LokObj, True, AktMoznost)

        ' This call is required by the Windows Form Designer.
        CistNov(LokObj, AktMoznost, wPodTipNar)
    End Sub

    ''' <summary>
    ''' Same as the plain constructor, except that bDefOe and bDefNar are assigned after CistNov
    ''' finishes. Anything CistNov does with those two fields therefore sees their earlier values,
    ''' not DefSifOE and DefSifNar.
    ''' </summary>
    Public Sub New(ByVal LokObj As BazaNaracki, ByVal AktMoznost As String, ByVal wPodTipNar As String, ByVal DefSifOE As String, ByVal DefSifNar As String)

        MyBase.New(LokObj, True, AktMoznost)

        ' This call is required by the Windows Form Designer.
        CistNov(LokObj, AktMoznost, wPodTipNar)

        bDefOe = DefSifOE
        bDefNar = DefSifNar
    End Sub

    ''' <summary>
    ''' The parameter PodTipNar hides the public field of the same name. Inside this constructor the
    ''' name means the argument, and the field is not assigned here. This is the only overload that
    ''' calls InitializeComponent, and it does so before CistNov.
    ''' </summary>
    Public Sub New(ByVal LokObj As BazaNaracki, ByVal AktMoznost As String, ByVal PodTipNar As String, ByVal wSifOe As String, ByVal wSifDok As String, ByVal wBrDok As String, ByVal wPovikanOdForm As System.Windows.Forms.Form)
        MyBase.New(LokObj, True, AktMoznost)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call
        CistNov(LokObj, AktMoznost, PodTipNar)

        ' The external key and the calling form are stored only after CistNov returns, so CistNov
        ' cannot see them.
        bOdnadvorSifOe = wSifOe
        bOdnadvorSifDok = wSifDok
        bOdnadvorBrDok = wBrDok
        bPovikanOdForm = wPovikanOdForm

        ' A System.Windows.Forms.Timer raises Tick through the UI message loop. With a 300 ms
        ' interval, the first tick comes only after the constructor has returned and the form is
        ' processing messages.
        bTimer = New System.Windows.Forms.Timer
        bTimer.Interval = 300
        bTimer.Enabled = True
    End Sub
End Class

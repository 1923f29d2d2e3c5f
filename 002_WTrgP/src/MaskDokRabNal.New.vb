' Sets up a document form derived from MaskOpst. It reads many settings through TekParam into
' instance fields and creates the labels and input controls, linking each TugaSifra to the label
' or text box that displays its name. It also sets the form width from the features that are
' switched on. VB runs field initializers in declaration order right after MyBase.New and before
' InitializeComponent, so these settings and controls exist before the rest of the constructor and
' any later handler use them. When TekParam.RabNalGen is True, a one-shot timer calls
' PrasajGenRabotenNalog shortly after construction.
Imports WBaza
Imports NBaza.BazaDokRabNal
Imports WTrgP.UnvMater
Imports WTrgP.MaskBaraz
Imports WTrgP.CitajVaga
Imports System.ServiceProcess

Partial Public Class MaskDokRabNal
    Inherits MaskOpst

    ''' <summary>
    ''' Starting width only. The constructor adds to it per enabled feature, so any new feature that
    ''' needs more room should add to it there rather than change this base value.
    ''' </summary>
    Private SirinaForma As Integer = 860
    Private MapArtIma As Boolean = False

    Private bZaokrSumaDok As Integer = 2
    Private bZaokrSumaDokDen As Integer = 0
    Private bZaokrStavkaDok As Integer = 2
    Private bBeseCena As Decimal = 0
    Private bBesePCena As Decimal = 0

    Dim KonfSirPakuv As Integer = 50
    Private bTekFaktor2 As Decimal = 0
    Private bTekRokKontrDali As String = ""

    ''' <summary>
    ''' Each TekParam value below is read once, when the form instance is created. A setting changed
    ''' while the form is open takes effect only in forms created after the change.
    ''' </summary>
    Dim DefProizOrgTrosok As Integer = TekParam.ZemiInt("proiz_org_trosok")
    Dim DefProizOrgProizv As Integer = TekParam.ZemiInt("proiz_org_proizv")
    Dim DefProizOrgPolu As Integer = TekParam.ZemiInt("proiz_org_polu")
    Dim DefProizTipdTrosok As Integer = TekParam.ZemiInt("proiz_tipd_trosok")
    Dim DefProizTipdProizv As Integer = TekParam.ZemiInt("proiz_tipd_proizv")
    Dim ProizKaloTrosokDali As String = TekParam.ZemiStr("proiz_kalo_trosok")
    Dim LotVoZPrerab As String = TekParam.ZemiStr("lot_vo_zprerab")
    Dim PecEtikOrg As String = TekParam.ZemiStr("pec_etik_org")
    Public PakuvMaska As String = TekParam.ZemiStr("pakuv_proizv")
    Public TrosProsCena As String = TekParam.ZemiStr("tros_pros_cena_rabn")
    Dim PlanCProizPredl As String = TekParam.ZemiStr("plan_c_proiz_predl")
    Dim RabnTrosVodecki As String = TekParam.ZemiStr("rabn_tros_vodecki")
    Dim PredlLotZaLokacVoTreb As String = TekParam.ZemiStr("PredlLotZaLokacVoTreb")

    ''' <summary>
    ''' The value is trimmed so that spaces around the stored setting do not break comparisons made
    ''' against it.
    ''' </summary>
    Private KomintVoDokRabNal As String = TekParam.ZemiStr("KomintVoDokRabNal").Trim
    Private MoraOznPriPriemRabN As String = TekParam.ZemiStr("MoraOznPriPriemRabN")
    Private MoraDaImaPlanCena As String = TekParam.ZemiStr("MoraDaImaPlanCena")

    Private ProizLotFormatRL As String = TekParam.ZemiStr("ProizLotFormatRL")
    Private VnesLotIzlWHM10 As String = TekParam.ZemiStr("VnesLotIzlWHM10")
    Private PredlStsWHM As String = TekParam.ZemiStr("PredlStsWHM")
    Private PrevRabNalTros As String = TekParam.ZemiStr("PrevRabNalTros")
    Private RabNOELotNeVlezi As String = TekParam.ZemiStr("RabNOELotNeVlezi")
    Private WHMKakovRokProiz As String = TekParam.ZemiStr("WHMKakovRokProiz")
    Private ZabraniPromenaBrojRabNalog As String = TekParam.ZemiStr("ZabraniPromenaBrojRabNalog")
    Private IzberiRabotenNalogProzorec As String = TekParam.ZemiStr("IzberiRabotenNalogProzorec")
    Private ZabrVnesDokPoPopis As String = TekParam.ZemiStr("ZabrVnesDokPoPopis")
    Private KopceZaDirPrevzVaga As String = TekParam.ZemiStr("KopceZaDirPrevzVaga")
    Private RabNSamo1Art As String = TekParam.ZemiStr("RabNSamo1Art")
    Private MoraSmena As String = TekParam.ZemiStr("MoraSmena")

    Private RN_SmenskiIzv As String = TekParam.ZemiStr("RN_SmenskiIzv").Trim
    Private OrgZVKolTopli As String = TekParam.ZemiStr("ZP_OrgZVkolTopli")
    ''' <summary>
    ''' Declared after OrgZVKolTopli so the split runs on an already loaded value, because
    ''' initializers run top to bottom. Split always returns at least one element, so an unset
    ''' setting gives a one-element array, not an empty one.
    ''' </summary>
    Private acOrgZVKolTopli() As String = OrgZVKolTopli.Split(","c)
    Private wPredlLotBrRN As String = TekParam.ZemiStr("PredlLotBrRN")
    Private PrikLinijaBrivalin As String = TekParam.ZemiStr("PrikLinijaBrivalin")
    Private PecatiWHMDok As String = TekParam.ZemiStr("PecatiWHMDok")
    Private OrgEdPredlLotBrRN As String = TekParam.ZemiStr("OrgEdPredlLotBrRN")

    ''' <summary>
    ''' Taken once per form and kept for the form's lifetime.
    ''' </summary>
    Private resMat As ResN = ResNasi.ResMatDaj

    ''' <summary>
    ''' Both fields start at FiksniCeni.Nikoja. The paired string fields start empty until other
    ''' code assigns them.
    ''' </summary>
    Private bPredvidenaCena As FiksniCeni = FiksniCeni.Nikoja
    Private bPredvidenaCenaM As FiksniCeni = FiksniCeni.Nikoja
    Private bVleziCena As String = ""
    Private bVleziCenaM As String = ""

    Public WithEvents SlobTekst As OpstTextMultBox = New OpstTextMultBox("D")

    Private bGridAktiven2 As Boolean = False
    ''' <summary>
    ''' One ErrorProvider is shared by every control below that receives GreskaProv, so their error
    ''' marks all appear through the same provider. It must be declared above those controls, or
    ''' they would receive Nothing.
    ''' </summary>
    Private GreskaProv As ErrorProvider = New ErrorProvider

#Region " Windows Form Designer generated code "

    Private lblSifOETros As System.Windows.Forms.Label = New System.Windows.Forms.Label()
    Private lblImeOrgTros As System.Windows.Forms.Label = New System.Windows.Forms.Label()
    Private lblSifDok As System.Windows.Forms.Label = New System.Windows.Forms.Label()
    Private lblImeDok As System.Windows.Forms.Label = New System.Windows.Forms.Label()
    Private lblBrRabNal As System.Windows.Forms.Label = New System.Windows.Forms.Label()
    Private lblBrDok As System.Windows.Forms.Label = New System.Windows.Forms.Label()
    Private lblDatDok As System.Windows.Forms.Label = New System.Windows.Forms.Label()
    Private lblStorno As System.Windows.Forms.Label = New System.Windows.Forms.Label()
    Private lblOpis As System.Windows.Forms.Label = New System.Windows.Forms.Label()
    Private lblIdentif_Br As System.Windows.Forms.Label = New System.Windows.Forms.Label()
    Private lblSifNal As System.Windows.Forms.Label = New System.Windows.Forms.Label()
    Private lblImeNal As System.Windows.Forms.Label = New System.Windows.Forms.Label()

#End Region

    ''' <summary>
    ''' The name labels and GreskaProv passed here are declared earlier in the class, so they are
    ''' already created when this initializer runs. If a label were moved below its TugaSifra, the
    ''' TugaSifra would receive Nothing.
    ''' </summary>
    Private WithEvents txtSifOETros As TugaSifra = New TugaSifra("OrgEd", 3, lblImeOrgTros, GreskaProv)
    Private WithEvents txtSifDok As TugaSifra = New TugaSifra("TipDok", 3, lblImeDok, GreskaProv)
    Private WithEvents txtSifNal As TugaSifra = New TugaSifra("TipNal", 3, lblImeNal, GreskaProv)
    Private WithEvents txtBrRabNal As NumTextBox = New NumTextBox(True)
    Private WithEvents txtBrDok As NumTextBox = New NumTextBox(True)
    Private WithEvents txtIdentif_br As OpstTextBox = New OpstTextBox()
    Private WithEvents txtDatDok As DatumTextBox = New DatumTextBox()
    Private WithEvents txtOpis As StrTextBox = New StrTextBox(40, "", True, GreskaProv)

    Private lblSoDanok As System.Windows.Forms.Label = New System.Windows.Forms.Label()
    Public WithEvents chkSoDanokTros As OpstCheckBox = New OpstCheckBox()
    Public WithEvents chkMagSoDanokTros As OpstCheckBox = New OpstCheckBox()

    Private grboxOsn As System.Windows.Forms.GroupBox = New System.Windows.Forms.GroupBox()
    Private grboxDrugo As System.Windows.Forms.GroupBox = New System.Windows.Forms.GroupBox()

    Private bPoslLot As String = ""
    Private bPoslRok As String = ""
    Private bLotOdRabNal As String = ""
    Private wSifArtSur As String = ""

    Private txtImeArt2 As OpstTextBox = New OpstTextBox()
    ''' <summary>
    ''' txtImeArt2 is declared just above so that this TugaSifra receives a live box for the article
    ''' name. This lookup passes Nothing instead of GreskaProv.
    ''' </summary>
    Private WithEvents txtSifArt2 As TugaSifra = New TugaSifra("KatArt", 6, txtImeArt2, Nothing)
    Private WithEvents txtPakuv2 As NumTextBox = New NumTextBox("+0")
    Private WithEvents txtKolic2 As NumTextBox = New NumTextBox()
    Private WithEvents txtEdM2 As OpstTextBox = New OpstTextBox()
    Private WithEvents txtCena2 As NumTextBox = New NumTextBox()
    Private WithEvents txtPCena2 As NumTextBox = New NumTextBox()
    Private WithEvents txtKaloProc As NumTextBox = New NumTextBox()
    Private WithEvents txtVodecki As StrTextBox = New StrTextBox(1, "DN", False, Nothing)
    Private WithEvents txtLot As OpstTextBox = New OpstTextBox()
    ''' <summary>
    ''' Receives a new Label that no field holds, so the name this lookup writes is not reachable
    ''' through any field of the form.
    ''' </summary>
    Private WithEvents txtSSCC As TugaSifra = New TugaSifra("SSCC", 18, New System.Windows.Forms.Label(), GreskaProv)
    Private lblImeBoja As OpstTextBox = New OpstTextBox()
    Private lblImeVel As OpstTextBox = New OpstTextBox()
    Private WithEvents txtSifBoja As TugaSifra = New TugaSifra("Boja", 4, lblImeBoja, Nothing)
    Private WithEvents txtSifVel As TugaSifra = New TugaSifra("Velicina", 4, lblImeVel, Nothing)
    Private WithEvents txtSifTar2 As OpstTextBox = New OpstTextBox()
    Private WithEvents txtPOsn2 As NumTextBox = New NumTextBox()
    Private WithEvents txtPloviTekSost2 As OpstTextBox = New OpstTextBox()
    Private WithEvents txtPloviTekCena2 As OpstTextBox = New OpstTextBox()
    Private WithEvents txtPloviKontrSer As OpstTextBox = New OpstTextBox()
    Private WithEvents txtPloviImeSts As OpstTextBox = New OpstTextBox()
    Private WithEvents txtPloviRokRed As OpstTextBox = New OpstTextBox()
    Private WithEvents txtPloviLokac As OpstTextBox = New OpstTextBox()
    Private WithEvents txtPloviTipEtiketa As OpstTextBox = New OpstTextBox()
    ''' <summary>
    ''' Relies on txtPloviImeSts already existing from its earlier declaration.
    ''' </summary>
    Private WithEvents txtPloviKatSts As TugaSifra = New TugaSifra("KatStatus", 2, txtPloviImeSts, Nothing)
    Private WithEvents txtAltKolic As NumTextBox = New NumTextBox()
    Private WithEvents txtPloviUsl As OpstTextBox = New OpstTextBox()
    ''' <summary>
    ''' Starts at "M" before any other code changes it.
    ''' </summary>
    Private bTekSmatUsl As String = "M"

    Private grboxDodStavki2 As System.Windows.Forms.GroupBox = New System.Windows.Forms.GroupBox()
    Private lblSifTar2 As System.Windows.Forms.Label = New System.Windows.Forms.Label()
    Private lblImeTar2 As System.Windows.Forms.Label = New System.Windows.Forms.Label()
    Private WithEvents txtDSifTar2 As TugaSifra = New TugaSifra("Tarifi", 3, lblImeTar2, Nothing)
    Private WithEvents lblDDvProc2 As System.Windows.Forms.Label = New System.Windows.Forms.Label()
    Private WithEvents lblDPOsn2 As System.Windows.Forms.Label = New System.Windows.Forms.Label()
    Private WithEvents lblpKolLot As System.Windows.Forms.Label = New System.Windows.Forms.Label()
    Private WithEvents lblKolLot As System.Windows.Forms.Label = New System.Windows.Forms.Label()
    Private lblKomint As System.Windows.Forms.Label = New System.Windows.Forms.Label()
    Private lblImeKomint As System.Windows.Forms.Label = New System.Windows.Forms.Label()
    Private WithEvents txtKomint As TugaSifra = New TugaSifra("Komint", 6, lblImeKomint, Nothing)
    Private lblSifSmena As System.Windows.Forms.Label = New System.Windows.Forms.Label()
    Private lblImeSmena As System.Windows.Forms.Label = New System.Windows.Forms.Label()
    Private lblBrRab As System.Windows.Forms.Label = New System.Windows.Forms.Label()
    Private WithEvents txtSifSmena As TugaSifra = New TugaSifra("Smeni", 3, lblImeSmena, Nothing)
    Private WithEvents txtBrRab As NumTextBox = New NumTextBox()
    Private lbltxtBrojRabNal As System.Windows.Forms.Label = New System.Windows.Forms.Label()
    Private lblpDokVr2 As System.Windows.Forms.Label = New System.Windows.Forms.Label()
    Private lblDokVr2 As System.Windows.Forms.Label = New System.Windows.Forms.Label()
    Private lblpMagVr2 As System.Windows.Forms.Label = New System.Windows.Forms.Label()
    Private lblMagVr2 As System.Windows.Forms.Label = New System.Windows.Forms.Label()
    Private lblpTekSost2 As System.Windows.Forms.Label = New System.Windows.Forms.Label()
    Private lblTekSost2 As System.Windows.Forms.Label = New System.Windows.Forms.Label()
    Private lblpTekCena2 As System.Windows.Forms.Label = New System.Windows.Forms.Label()
    Private lblTekCena2 As System.Windows.Forms.Label = New System.Windows.Forms.Label()
    Private lblpBrutoKolic As System.Windows.Forms.Label = New System.Windows.Forms.Label()
    Private lblBrutoKolic As System.Windows.Forms.Label = New System.Windows.Forms.Label()
    Private lblpNetoCena As System.Windows.Forms.Label = New System.Windows.Forms.Label()
    Private lblNetoCena As System.Windows.Forms.Label = New System.Windows.Forms.Label()
    Private pnlStavki2 As System.Windows.Forms.Panel = New System.Windows.Forms.Panel()
    Private WithEvents cmdOdVaga As System.Windows.Forms.Button = New System.Windows.Forms.Button()
    Private WithEvents chAvtPecEtik As OpstCheckBox = New OpstCheckBox()
    Private lblAvtPecEtik As System.Windows.Forms.Label = New System.Windows.Forms.Label()
    Private WithEvents cmdPrevz As System.Windows.Forms.Button = New System.Windows.Forms.Button()
    Private WithEvents cmdPoSostav As System.Windows.Forms.Button = New System.Windows.Forms.Button()
    Private lblZaKolic As System.Windows.Forms.Label = New System.Windows.Forms.Label()
    Private WithEvents txtZaKolic As NumTextBox = New NumTextBox()
    ''' <summary>
    ''' Trimmed for the same reason as the other trimmed settings: surrounding spaces would make
    ''' comparisons fail.
    ''' </summary>
    Private KojaTara As String = TekParam.ZemiStr("KojaTara").Trim
    Private wSirLot As Integer = 105
    Private wSirKontr As Integer = 60

    Private lblPolupr As System.Windows.Forms.Label = New System.Windows.Forms.Label()
    Private lblPoluprOpis As System.Windows.Forms.Label = New System.Windows.Forms.Label()
    Private WithEvents txtPolupr As StrTextBox = New StrTextBox(1, "DN", False, Nothing)
    Private WithEvents cmdPrevzOdRabN As System.Windows.Forms.Button = New System.Windows.Forms.Button()
    Private WithEvents cmdPrikRabN As System.Windows.Forms.Button = New System.Windows.Forms.Button()
    Private WithEvents chCitajVagaF5 As OpstCheckBox = New OpstCheckBox()
    Private lblCitajVagaF5 As System.Windows.Forms.Label = New System.Windows.Forms.Label()
    Private WithEvents cmdPrikKolic As System.Windows.Forms.Button = New System.Windows.Forms.Button()
    Private lblRabLinija As System.Windows.Forms.Label = New System.Windows.Forms.Label()
    Private WithEvents txtRabLinija As NumTextBox = New NumTextBox()
    Private lblKolicTopli As System.Windows.Forms.Label = New System.Windows.Forms.Label()
    Private WithEvents txtKolicTopli As NumTextBox = New NumTextBox()
    Private lblImePFazi As System.Windows.Forms.Label = New System.Windows.Forms.Label()
    Private lblSifra_PFaza As System.Windows.Forms.Label = New System.Windows.Forms.Label()
    Private WithEvents txtSifra_PFaza As TugaSifra = New TugaSifra("ProizFazi", 6, lblImePFazi, Nothing)
    Private WithEvents cmdPecRabNal As System.Windows.Forms.Button = New System.Windows.Forms.Button()
    Private WithEvents cmdPrezmOdNarac As System.Windows.Forms.Button = New System.Windows.Forms.Button()
    Private lblPecTezEtik As System.Windows.Forms.Label = New System.Windows.Forms.Label()
    Private WithEvents chPecTezEtik As OpstCheckBox = New OpstCheckBox()

#Region " Windows Form Designer generated code "

    ''' <summary>
    ''' LokObj goes both to the base constructor and to MojDokRabNal. AktMoznost goes only to the
    ''' base. TrosIliProiz and PoluprDali are kept as given, with no check of their values here.
    ''' </summary>
    Public Sub New(ByVal LokObj As BazaDokRabNal, ByVal AktMoznost As String, ByVal TrosIliProiz As String, ByVal PoluprDali As String)

        ' MyBase.New has to be the first statement. The field initializers run right after it and
        ' before InitializeComponent, so every TekParam read and control creation above has
        ' finished by the next line.
        MyBase.New(LokObj, True, AktMoznost)

        InitializeComponent()

        ' Holds the same object that was passed to the base constructor, typed as BazaDokRabNal so
        ' that code in this class can reach its members directly.
        MojDokRabNal = LokObj

        bTrosIliProiz = TrosIliProiz

        bPoluprDali = PoluprDali

        ' The width increases add up rather than replace each other. For example, with
        ' DaliPelveLin "D", Whm "D" and ProizLotFormatRL "D", the width is 860 + 210 + 110 + 50 =
        ' 1230. With every increase enabled it reaches 1465.
        If TekParam.DaliPelveLin = "D" Then SirinaForma += 210
        ' Adds 110 only when GS1_128 masks are on and the barcode format is "LKL". GS1_128 alone
        ' adds nothing.
        If TekParam.PosebniMaski = PosebniMaskiMozni.GS1_128 Then
            If TekParam.FormaBarGS1.FormaBarKod = "LKL" Then
                SirinaForma += 110
            End If
        End If
        If TekParam.Whm = "D" Then SirinaForma = SirinaForma + 110

        ' The 50 for ProizLotFormatRL is nested under Whm, so that setting alone does not widen
        ' the form. The two Whm checks together add 160.
        If TekParam.Whm = "D" Then
            If ProizLotFormatRL = "D" Then
                SirinaForma = SirinaForma + 50
            End If
        End If

        ' Either SSCC setting adds 125 once. If both are "D", the OrElse still adds 125 only one
        ' time.
        If TekParam.DaliSSCC = "D" OrElse TekParam.DaliSSCCEdenArtPriem = "D" Then
            SirinaForma += 125
        End If

        ' The timer is created only when RabNalGen is True. Otherwise bTimer is never assigned
        ' here and the Tick handler never runs.
        If TekParam.RabNalGen = True Then
            ' bTimer must be a WithEvents field for the Handles clause below, so assigning a new
            ' Timer here attaches bTimer_Tick to it.
            bTimer = New Timer()
            ' Ticks are handled by the message loop, so the first tick can only come after the
            ' constructor has returned. The earliest it arrives is 400 ms after this point.
            bTimer.Interval = 400
            bTimer.Enabled = True
        End If

        ' Each form creates its own CitajVaga, so no two forms share one.
        MojaVaga = New CitajVaga()

    End Sub


    ''' <summary>
    ''' A Tick event means this is a Windows Forms timer, so the handler runs on the UI thread.
    ''' </summary>
    Private Sub bTimer_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bTimer.Tick
        ' The timer is turned off before the call so that it fires only once. This also stops
        ' another tick from starting the same call again while it is still running, for example if
        ' it opens a modal dialog.
        bTimer.Enabled = False
        PrasajGenRabotenNalog()
    End Sub

#End Region

End Class

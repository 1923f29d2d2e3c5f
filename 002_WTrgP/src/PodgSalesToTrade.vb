''' <summary>
''' Builds a sales report filter screen whose layout and target report both depend on the report
''' code held in sKojIzv (set through KojIzv). NacrtajEkran places the fields for that code on tabs
''' and panels, and DrugoLoad fills lists, sets defaults and adjusts positions once the controls
''' exist. The Validated handlers keep paired filters consistent while the user types: single versus
''' group org unit, and the client range with its object list. DajRabDenovi keeps the working-day
''' counts current whenever a date changes. IzvrsiPrikaz resolves the org-unit, measure and date
''' choices into plain values and passes them, with the raw field texts, to one IzvKomerc report
''' method chosen by the code.
''' </summary>
Public Class PodgSalesToTrade
    Inherits PodgOpst

#Region " Objekti "

    Dim GreskaProv As ErrorProvider = New ErrorProvider()

#End Region

#Region " Deklaracii "

    ''' <summary>
    ''' Comma-separated "tipdoknabavka" parameter split into an array; an empty parameter yields a
    ''' one-element array holding an empty string.
    ''' </summary>
    Private sTipDokNab() As String = Split(TekParam.ZemiStr("tipdoknabavka"), ",")
    ''' <summary>
    ''' Document types ticked by default in lstTipDokProd; DrugoLoad passes this array to
    ''' CekirajOdLista after the list is filled.
    ''' </summary>
    Private sTipDokProd() As String = Split(TekParam.TipDokProd, ",")
    Private KojaFirma As String = TekParam.KojaFirma.Trim
    ''' <summary>
    ''' When this parameter is "D", entering a subgroup code shorter than six characters ticks
    ''' chPocnuvaSo automatically (see txtPodg_Validated).
    ''' </summary>
    Private PocnuvaSo As String = TekParam.ZemiStr("PodgPocnuvaSo")
    ''' <summary>
    ''' Read in DrugoLoad: a non-empty value other than "Nest" moves the first focus to the date,
    ''' and under the special-mask setting it also prefills and locks the org-unit fields from the
    ''' three values below.
    ''' </summary>
    Private MeniPC As String = Zemi.MeniOznPC
    Private POrgEd As String = Zemi.POE_PC
    Private ZOrgEd As String = Zemi.ZOE_PC
    Private NOrgEd As String = Zemi.NOE_PC

    Private WithEvents MojTabOsnoven As New OpstEdenTabPage("", TipoviEkrani.Podg)
    Private WithEvents MojTabVtor As New OpstEdenTabPage("", TipoviEkrani.Podg)
    Private WithEvents MojTabTret As New OpstEdenTabPage("", TipoviEkrani.Podg)
    Private WithEvents MojTabPodelba As New OpstEdenTabPage("", TipoviEkrani.Podg)

    Private WithEvents lstObj As New OpstSifComboBox(True, OpstSifrovnik.KakovSifrovnikString.SifraPaIme)
    Private lblSifra_Obj As New Label()

    Private lblOrgEd, lblImeOrgEd As New Label()
    Private WithEvents txtOrgEd As New TugaSifra("OrgEd", 6, lblImeOrgEd, Nothing)
    Private lblGOrgEd, lblGImeOrgEd As New Label()
    Private WithEvents txtGOrgEd As New TugaSifra("GrOrg", 6, lblGImeOrgEd, True, Nothing)

    Private lblLstOE As New Label()
    Private lstOrgEd As New OpstChkListBox

    Private lblGradovi As New Label()
    Private lstGradovi As New OpstChkListBox

    Private lblTipDokProd As New Label()
    Private lstTipDokProd As New OpstChkListBox

    Private lblOd, lblDo As New Label()
    Private WithEvents txtOd As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private WithEvents txtDo As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)

    Private chSite As New OpstCheckBox(), lblch As New Label() 'ne se koristi
    Private chDatVnes As New OpstCheckBox()

    Private lblTipKup, lblImeKup As New Label()
    Private WithEvents txtTipKup As New TugaSifra("Gtipkup", 11, lblImeKup, True, Nothing)

    Private lblSifraTip, lblImeSifraTip As New Label()
    Private WithEvents txtSifraTip As New TugaSifra("TipKomint", 3, lblImeSifraTip, True, Nothing)

    Private lblArt, lblImeArt As New Label()
    Private WithEvents txtArtOd As New TugaSifra("KatArt", 6, lblImeArt, Nothing)
    Private lblArtDo, lblImeArtDo As New Label()
    Private WithEvents txtArtDo As New TugaSifra("KatArt", 6, lblImeArtDo, Nothing)

    Private PrethBaza As String = TekParam.ZemiStr("PrethBaza").Trim()
    Private lblPrethBaza As New Label()
    Private WithEvents chPrethBaza As New OpstCheckBox()

    Private lblGr, lblImeGr As New Label()
    Private WithEvents txtGr As New TugaSifra("Grupi", 3, lblImeGr, Nothing)
    Private lblPodg, lblImePodg As New Label()
    Private WithEvents txtPodg As New TugaSifra("Podgrupi", 6, lblImePodg, Nothing)

    Private lblKolkuMesta As New Label()
    ''' <summary>
    ''' Built with length 1 and the character set "23456"; DrugoLoad sets it to "6", and
    ''' IzvrsiPrikaz reads it only when chPocnuvaSo is ticked.
    ''' </summary>
    Private WithEvents txtKolkuMesta As New StrTextBox(1, "23456", False, GreskaProv)
    Private lblOpisKolkuMesta As New Label()

    Private lblPocnuvaSo As New Label()
    Private WithEvents chPocnuvaSo As New OpstCheckBox()
    Private lblLok As New Label()
    Private WithEvents txtLok As New OpstTextBox()

    Private lblSifra, lblImeSifra As New Label()
    Private lblImeSifraOd As New Label()
    Private WithEvents txtSifraOd As New TugaSifra("Komint", 6, lblImeSifraOd, Nothing)
    Private WithEvents txtSifraDo As New TugaSifra("Komint", 6, lblImeSifra, Nothing)

    ''' <summary>
    ''' Client code for which lstObj was last filled, so revalidating the same code does not reload
    ''' the list; reset to "" whenever the code changes.
    ''' </summary>
    Private bBeseKom As String

    Private lblBrands As New Label(), lblImeBrand As New Label()
    Private WithEvents txtBrandOd As New TugaSifra("DrgPodel", 4, lblImeBrand, Nothing, True)
    Private lblRazbij As New Label()
    Private chRazbij As New OpstCheckBox()

    Private lblMesDnevno As New Label()
    Private lblOpisMesDnevno As New Label()
    Private WithEvents txtMesDnevno As New StrTextBox(1, "MD", False, GreskaProv)

    Private lblPod1, lblImePod1 As New Label()
    Private WithEvents txtPod1 As New TugaSifra("KDrugo1", 4, lblImePod1, Nothing, True)
    Private lblPod2, lblImePod2 As New Label()
    Private WithEvents txtPod2 As New TugaSifra("KDrugo2", 4, lblImePod2, Nothing, True)
    Private lblPod3, lblImePod3 As New Label()
    Private WithEvents txtPod3 As New TugaSifra("KDrugo3", 4, lblImePod3, Nothing, True)
    Private lblPod4, lblImePod4 As New Label()
    Private WithEvents txtPod4 As New TugaSifra("KDrugo4", 4, lblImePod4, Nothing, True)
    Private lblPod5, lblImePod5 As New Label()
    Private WithEvents txtPod5 As New TugaSifra("KDrugo5", 4, lblImePod5, Nothing, True)

    Private lblImeDr1 As New Label(), lblImeDr2 As New Label()
    Private lblImeDr3 As New Label(), lblImeDr4 As New Label(), lblImeDr5 As New Label()
    Private lblDr1 As New Label(), lblDr2 As New Label(), lblDr3 As New Label(), lblDr4 As New Label(), lblDr5 As New Label()
    Private WithEvents txtDrugo1 As New TugaSifra("Drugo1", 4, lblImeDr1, GreskaProv, True)
    Private WithEvents txtDrugo2 As New TugaSifra("Drugo2", 4, lblImeDr2, GreskaProv, True)
    Private WithEvents txtDrugo3 As New TugaSifra("Drugo3", 4, lblImeDr3, GreskaProv, True)
    Private WithEvents txtDrugo4 As New TugaSifra("Drugo4", 4, lblImeDr4, GreskaProv, True)
    Private WithEvents txtDrugo5 As New TugaSifra("Drugo5", 4, lblImeDr5, GreskaProv, True)

    Private lblPatnik, lblImePat As New Label()
    Private WithEvents txtPat As New TugaSifra("Patnici", 4, lblImePat, Nothing, True)

    Private lblIstTek As New Label()
    ''' <summary>
    ''' Built with length 1 and the characters "TI"; DrugoLoad defaults it to "I", and its text goes
    ''' unchanged to every report call except STTKB.
    ''' </summary>
    Private WithEvents txtIstTek As New StrTextBox(1, "TI", False, GreskaProv)
    Private lblOpisIstTek As New Label()

    Private lblReg As New Label()
    Private lstReg As New OpstChkListBox

    Private lblSifMst, lblImeMst As New Label()
    Private WithEvents txtSifMest As New TugaSifra("ProdMest", 6, lblImeMst, Nothing, True)

    Private lblTipDok, lblImeTipDok As New Label()
    Private WithEvents txtTipDok As New TugaSifra("TipDok", 3, lblImeTipDok, Nothing)

    Private lblSifZbiren, lblImeSifZbiren As New Label()
    Private WithEvents txtSifZbiren As New TugaSifra("DrgPodel1", 4, lblImeSifZbiren, Nothing, True)

    Private lblNivo, lblImeNivo As New Label()
    Private WithEvents txtNivo As New TugaSifra("Nivo", 6, lblImeNivo, True, Nothing)

    Private grboxSelect As New GroupBox(), grboxTekZal As New GroupBox(), grboxNadz As New GroupBox(), _
    grboxPrikazi As New GroupBox(), grboxPodKom As New GroupBox(), grboxPodArt As New GroupBox(), _
    grboxGroupBy As New GroupBox()

    Private WithEvents optPoPodg, optPoPat, optPoKomint As New OpstRadioButton()

    Private lblPrikArt As New Label()
    Private WithEvents chPrikArt As New OpstCheckBox()
    Private lblPrikPodg As New Label()
    Private WithEvents chPrikPodg As New OpstCheckBox()

    Private lblTZOrgEd, lblTZImeOrgEd As New Label()
    Private WithEvents txtTZOrgEd As New TugaSifra("OrgEd", 6, lblTZImeOrgEd, Nothing)
    Private lblTZGOrgEd, lblTZGImeOrgEd As New Label()
    Private WithEvents txtTZGOrgEd As New TugaSifra("GrOrg", 6, lblTZGImeOrgEd, True, Nothing)

    Private lblNOrgEd, lblNImeOrgEd As New Label()
    Private WithEvents txtNOrgEd As New TugaSifra("OrgEd", 6, lblNImeOrgEd, Nothing)
    Private lblNGOrgEd, lblNGImeOrgEd As New Label()
    Private WithEvents txtNGOrgEd As New TugaSifra("GrOrg", 6, lblNGImeOrgEd, True, Nothing)

    Private lblSifHier As New Label()
    ''' <summary>
    ''' The selected code of this combo becomes sNadKom in IzvrsiPrikaz and is passed to every
    ''' report call except STTKB.
    ''' </summary>
    Private WithEvents lstSifHier As New OpstTugaComboBox("KatHier", True, OpstSifrovnik.KakovSifrovnikString.SifraPaIme, False)

    Private optKolic As New OpstRadioButton(), optTezina As New OpstRadioButton(), optPaketi As New OpstRadioButton(), _
    optVrednost As New OpstRadioButton(), optLitri As New OpstRadioButton(), chAltIme As New OpstCheckBox()
    Private grboxOpt As New GroupBox()

    Private lblRabDenMes As New Label()
    ''' <summary>
    ''' Filled by DajRabDenovi with the working days of the whole month of the "to" date; it is
    ''' shown only for STT, STTC and STTKB.
    ''' </summary>
    Private WithEvents txtRabDenMes As New NumTextBox("+0")
    Private lblRabDenTek As New Label()
    ''' <summary>
    ''' Filled by DajRabDenovi with the working days from the first of that month up to the "to"
    ''' date itself.
    ''' </summary>
    Private WithEvents txtRabDenTek As New NumTextBox("+0")

    Private lblTopN As New Label()
    Private WithEvents txtTopN As New NumTextBox("+0")

    Private lblOdTopN, lblDoTopN As New Label()
    Private WithEvents txtOdTopN As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private WithEvents txtDoTopN As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private sKojIzv As String 'za testiranje, pa za pravo izvestaenje, dodadeno 1.12.03
    ''' <summary>
    ''' Set on each run of IzvrsiPrikaz: PrethBaza when chPrethBaza is ticked, otherwise empty; it
    ''' is passed to the KAN, TIP, REG and default calls.
    ''' </summary>
    Private sPrethBaza As String = "" 'dodadeno 1.12.03

    Private lblPod6, lblImePod6 As New Label()
    Private WithEvents txtPod6 As New TugaSifra("KDrugo6", 4, lblImePod6, Nothing, True)
    Private lblPod7, lblImePod7 As New Label()
    Private WithEvents txtPod7 As New TugaSifra("KDrugo7", 4, lblImePod7, Nothing, True)

    Private lblImeDr6 As New Label(), lblImeDr7 As New Label()
    Private lblDr6 As New Label(), lblDr7 As New Label()
    Private WithEvents txtDrugo6 As New TugaSifra("Drugo6", 4, lblImeDr6, GreskaProv, True)
    Private WithEvents txtDrugo7 As New TugaSifra("Drugo7", 4, lblImeDr7, GreskaProv, True)

    Private lblDob, lblImeDob As New Label()
    Private WithEvents txtDob As New TugaSifra("Komint", 6, lblImeDob, Nothing)

#End Region

#Region " Sopstveni Metodi "

    ''' <summary>
    ''' AktMoznost goes straight to the base constructor; sKojIzv is not set here, so KojIzv has to
    ''' be assigned before the screen is drawn for the code-dependent layout to apply.
    ''' </summary>
    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost, True)

        'This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub

    Protected Overrides Function ImeIzvestaj() As String
        Return ""
    End Function

    ''' <summary>
    ''' Appends the report code, so each variant gets its own internal name; for code "SOL" the
    ''' result is the user name followed by "SOLSTT".
    ''' </summary>
    Protected Overrides Function ImeInterno() As String
        Return ImeNaUserot & sKojIzv & "STT"
    End Function

    ''' <summary>
    ''' Lays out all fields in the order the Nov/Dod/Zavrsi helpers require: open a container or
    ''' group, add fields top to bottom, then close it before the next one. Which fields appear
    ''' depends on sKojIzv, and IzvrsiPrikaz must read only fields that exist for that code.
    ''' </summary>
    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me

        OpstiPodatociForma("meni-toplist", 550, TekProm.fontTekNum, 9, 880)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)

        NovContainer(pnlLev)
        NovTabCelAnchorGore(MojTabCel, 385)
        NovTabEden("prazen", MojTabOsnoven, MojTabCel)
        NovContainer(MojTabOsnoven)
        NovGroup(grboxSelect, MojTabOsnoven, "prazen")
        DodPoleOpis("p-OE", 6, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)
        DodPoleOpis("p-gr_orged", 6, lblGOrgEd, txtGOrgEd, lblGImeOrgEd, 10)
        ' These codes get a from/to date range; the other codes get one date, which IzvrsiPrikaz
        ' later widens to the month from its first day up to that date.
        If sKojIzv = "STT" Or sKojIzv = "SOL" Or sKojIzv = "STTC" Or sKojIzv = "STTKB" Or sKojIzv = "PZI_NM" Then
            DodPole("m-datdok", 8, lblOd, txtOd)
            DodPoleDesnoTxt(1, 8, lblOd, txtDo)
        Else
            DodPole("p-zakl_so", 8, lblOd, txtOd)
        End If

        DodPoleOpis("m-nivo", 6, lblNivo, txtNivo, lblImeNivo, 10)
        DodPole("meni-komint", 6, lblSifra, txtSifraOd)
        DodPoleDesnoTxt(1, 6, lblSifra, txtSifraDo)
        DodPole("prazen", 30, lblImeSifraOd, lblImeSifraOd)
        DodPoleOpis("p-art_od", 6, lblArt, txtArtOd, lblImeArt, 15)
        DodPoleOpis("p-art_do", 6, lblArtDo, txtArtDo, lblImeArtDo, 15)
        DodPoleOpis(AltIm.NajdiOpcImeMaska("p-komerc"), 6, lblPatnik, txtPat, lblImePat, 10)

        ' The previous-database checkbox is shown, shifted down 50 pixels and ticked by default
        ' only for these codes; for the rest it stays unticked, so sPrethBaza ends up empty.
        If sKojIzv = "STT" Or sKojIzv = "STTC" Or sKojIzv = "KAN" Or sKojIzv = "TIP" _
          Or sKojIzv = "REG" Or sKojIzv = "STTKB" Then
            DodPoleDesnoTxt(1, 10, lblPrethBaza, chPrethBaza)
            lblPrethBaza.Top += 50
            chPrethBaza.Top += 50
            chPrethBaza.Checked = True
        End If

        DodPoleOpis("prazen", 2, lblIstTek, txtIstTek, lblOpisIstTek, 10)

        ' Working-day fields exist only for the STT variants; they are the only codes that run
        ' DajRabDenovi.
        If sKojIzv = "STT" Or sKojIzv = "STTC" Or sKojIzv = "STTKB" Then
            DodPole("p-rabden_mes", 3, lblRabDenMes, txtRabDenMes)
            DodPole("p-rabden_per", 3, lblRabDenTek, txtRabDenTek)
        End If

        ' Adds vertical spacing for these codes before the group is closed at a fixed width.
        If sKojIzv = "KAN" Or sKojIzv = "TIP" Or sKojIzv = "REG" Or sKojIzv = "STTKB" Then
            NadoluTek(1.5)
        End If

        'prvi tab
        ZavrsiGroup(390)
        NovGroupRadio(grboxOpt, pnlLev, "p-prik")
        DodPoleRadio("p-kolicina", optKolic)
        DodPoleRadio("tezina", optTezina)
        ' STTKB offers no packet option, so optPaketi can never be checked for it.
        If sKojIzv <> "STTKB" Then DodPoleRadio("p-pak", optPaketi)
        DodPoleRadio("sto", optVrednost)
        DodPoleRadio("m-litri", optLitri)
        ' PZI_NM has no alternate-name checkbox, and its report call takes no alternate-name
        ' argument.
        If sKojIzv <> "PZI_NM" Then DodPoleCheckBox("p-alt_ime", chAltIme)
        ZavrsiGroupRadio(190)

        'vtor tab Podelba
        NovTabEden("podelba", MojTabPodelba, MojTabCel)
        NovContainer(MojTabPodelba)
        NovGroup(grboxPodKom, MojTabPodelba, "p-pod_kom")
        DodPoleOpis(AltIm.NajdiOpcImeMaska("meni-kdr1"), 4, lblPod1, txtPod1, lblImePod1, 10)
        DodPoleOpis(AltIm.NajdiOpcImeMaska("meni-kdr2"), 4, lblPod2, txtPod2, lblImePod2, 10)
        DodPoleOpis(AltIm.NajdiOpcImeMaska("meni-kdr3"), 4, lblPod3, txtPod3, lblImePod3, 10)
        DodPoleOpis(AltIm.NajdiOpcImeMaska("podelba4"), 4, lblPod4, txtPod4, lblImePod4, 10)
        DodPoleOpis(AltIm.NajdiOpcImeMaska("podelba5"), 4, lblPod5, txtPod5, lblImePod5, 10)
        ' The sixth and seventh client dimensions appear only for codes whose report calls pass
        ' txtPod6 and txtPod7 (STTC, PZI_NM and the default STT call).
        If sKojIzv = "STT" Or sKojIzv = "STTC" Or sKojIzv = "PZI_NM" Then
            DodPoleOpis(AltIm.NajdiOpcImeMaska("podelba6"), 4, lblPod6, txtPod6, lblImePod6, 10)
            DodPoleOpis(AltIm.NajdiOpcImeMaska("podelba7"), 4, lblPod7, txtPod7, lblImePod7, 10)
        End If
        ZavrsiGroup(390)
        NovGroup(grboxPodArt, MojTabPodelba, "p-pod_art")
        DodPoleOpis(AltIm.NajdiOpcImeMaska("p-pod_art1"), 4, lblDr1, txtDrugo1, lblImeDr1, 15)
        DodPoleOpis(AltIm.NajdiOpcImeMaska("p-pod_art2"), 4, lblDr2, txtDrugo2, lblImeDr2, 15)
        DodPoleOpis(AltIm.NajdiOpcImeMaska("p-pod_art3"), 4, lblDr3, txtDrugo3, lblImeDr3, 15)
        DodPoleOpis(AltIm.NajdiOpcImeMaska("p-pod_art4"), 4, lblDr4, txtDrugo4, lblImeDr4, 15)
        DodPoleOpis(AltIm.NajdiOpcImeMaska("p-pod_art5"), 4, lblDr5, txtDrugo5, lblImeDr5, 15)
        ' Same restriction for the sixth and seventh article dimensions, which go to the same
        ' three calls.
        If sKojIzv = "STT" Or sKojIzv = "STTC" Or sKojIzv = "PZI_NM" Then
            DodPoleOpis(AltIm.NajdiOpcImeMaska("p-pod_art6"), 4, lblDr6, txtDrugo6, lblImeDr6, 15)
            DodPoleOpis(AltIm.NajdiOpcImeMaska("p-pod_art7"), 4, lblDr7, txtDrugo7, lblImeDr7, 15)
        End If
        ZavrsiGroup(390)
        'zavrsen Podelba

        'tret tab tip dok
        NovTabEden("meni-TD", MojTabTret, MojTabCel)
        NovContainer(MojTabTret)
        NovBezGroup()
        NadoluTekMe(0.1)
        DodPoleMe("p-izlez", 16, lblTipDokProd, lstTipDokProd)
        ZavrsiNovBezGroup()

        'tab Drugi Filtri
        NovTabEden("p-dr_filtri", MojTabVtor, MojTabCel)
        NovContainer(MojTabVtor)
        NovBezGroup()
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("p-tip_kup"), 11, lblTipKup, txtTipKup, lblImeKup, 10)
        DodPoleOpisMe("Grupa", 6, lblGr, txtGr, lblImeGr, 10)
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("Podgrupa"), 6, lblPodg, txtPodg, lblImePodg, 10)
        DodPoleMe("Lokacija", 10, lblLok, txtLok)
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("brand"), 4, lblBrands, txtBrandOd, lblImeBrand, 10)
        DodPoleOpisMe("zbbrand", 6, lblSifZbiren, txtSifZbiren, lblImeSifZbiren, 10)
        ZavrsiNovBezGroup()

        'dolen Del vo pnlDesen
        NovContainer(pnlDesen)

        'ProdImpZalNedMes BEZ tekovnata zaliha
        If sKojIzv <> "PZI_NM" Then
            ' The two groups below hold the org-unit filters for current stock and for
            ' supervision; IzvrsiPrikaz reduces each pair to OrgEdTZ and OrgEd2Z.
            NovGroup(grboxTekZal, pnlDesen, "tekzal")
            DodPoleOpis("p-OE", 6, lblTZOrgEd, txtTZOrgEd, lblTZImeOrgEd, 10)
            DodPoleOpis("p-gr_orged", 6, lblTZGOrgEd, txtTZGOrgEd, lblTZGImeOrgEd, 10)
            ZavrsiGroup(390)

            NovGroup(grboxNadz, pnlDesen, "tekzal")
            DodPoleOpis("p-OE", 6, lblNOrgEd, txtNOrgEd, lblNImeOrgEd, 10)
            DodPoleOpis("p-gr_orged", 6, lblTZGOrgEd, txtNGOrgEd, lblNGImeOrgEd, 10)
            ZavrsiGroup(390)
        End If

        NovBezGroup()
        NadoluTekMe(0.1)
        DodPoleMe("m-SifKatHier", 19, lblSifHier, lstSifHier)
        DodPoleMe(AltIm.NajdiOpcImeMaska("p-grad"), 10, lblGradovi, lstGradovi)

        NadoluTekMe(1.2)
        DodPoleMe("m-region", 12, lblReg, lstReg)

        ' Top-N fields are built only for SOL, and only the SOL call passes their texts.
        If sKojIzv = "SOL" Then
            NadoluTekMe(1.2)
            DodPoleMe("p-topN_art", 6, lblTopN, txtTopN)
            DodPoleMe("p-period", 8, lblOdTopN, txtOdTopN)
            DodPoleMeDesnoTxt(1, 8, lblOdTopN, txtDoTopN)
        ElseIf sKojIzv = "PZI_NM" Or sKojIzv = "STT" Or sKojIzv = "STTC" Or sKojIzv = "STTKB" Then
            If sKojIzv <> "PZI_NM" Then NadoluTekMe(2)
            DodPoleOpisMe("m-dobavuvac", 6, lblDob, txtDob, lblImeDob, 10)
        End If

        ZavrsiNovBezGroup()
        DefContainer()
    End Sub

    ''' <summary>
    ''' Runs after NacrtajEkran, so every control referenced here already has its position; the
    ''' moves at the end rely on that.
    ''' </summary>
    Protected Overrides Sub DrugoLoad()
        ' A menu code other than "Nest" starts the user on the date. Under the special-mask
        ' setting, the three org units come from the Zemi values and all six org-unit fields are
        ' disabled, so they cannot be changed.
        If MeniPC <> "" AndAlso MeniPC <> "Nest" Then
            Me.ActiveControl = txtOd

            If TekParam.PosebniMaski = PosebniMaskiMozni.Telnevex Then
                txtOrgEd.Text = POrgEd
                txtTZOrgEd.Text = ZOrgEd
                txtNOrgEd.Text = NOrgEd
                txtOrgEd.Enabled = False : txtTZOrgEd.Enabled = False : txtNOrgEd.Enabled = False
                txtGOrgEd.Enabled = False
                txtTZGOrgEd.Enabled = False
                txtNGOrgEd.Enabled = False
            End If
        Else
            Me.ActiveControl = txtOrgEd
            ' Without such a menu code, the same mask setting only prefills the org units as
            ' editable defaults.
            If TekParam.PosebniMaski = PosebniMaskiMozni.Telnevex Then
                txtOrgEd.Text = "5"
                txtTZOrgEd.Text = "5"
                txtNOrgEd.Text = "8"
            End If
        End If

        ' Only these codes get a from-date default of the first day of the current month; the rest
        ' keep whatever the date box starts with.
        If sKojIzv = "SOL" Or sKojIzv = "STT" Or sKojIzv = "STTC" Then
            txtOd.Value = DatVre.PrvDatumMesec(Now)
        End If

        chSite.Text = resTek.GetStrRob("p-check")
        lblImeArt.Left = lblArt.Left

        lstOrgEd.Height = 60
        lstOrgEd.Width = 200
        lstOrgEd.PopolniLista("OrgEd")
        grboxTekZal.Text = UCase(grboxTekZal.Text)

        lstTipDokProd.Height = 150
        lstTipDokProd.Width = 200
        lstGradovi.Height = 60
        lstGradovi.Width = 200
        lstGradovi.PopolniLista("Grad")

        ' The list must be filled from the stored procedure before CekirajOdLista can tick the
        ' default document types from sTipDokProd.
        lstTipDokProd.PopolLstOdProcedura("sp_PodigniMatTipDok", "sifra_za", "1")
        lstTipDokProd.CekirajOdLista(sTipDokProd)

        lblImeSifraOd.Left = lblSifra.Left
        lstObj.Height = 400
        lstObj.Visible = True

        grboxPrikazi.Top = 20
        grboxPrikazi.Left = 220

        lstReg.Height = 60
        lstReg.Width = 200
        lstReg.PopolniLista("Gregion")

        chDatVnes.Left = txtDo.Left
        chDatVnes.Text = resTek.GetStrRob("p-po_datvnes")

        chPocnuvaSo.Text = resTek.GetStrRob("p-pocnuva_so")
        txtKolkuMesta.Text = "6"
        lblOpisKolkuMesta.Text = resTek.GetStrRob("p-kolku_mesta")

        lblOpisMesDnevno.Text = resTek.GetStrRob("p-opis_mesdn")
        txtIstTek.Text = "I"
        lblOpisIstTek.Text = resTek.GetStrRob("p-ist_tek")
        txtMesDnevno.Text = "D"

        chPrikArt.Text = resTek.GetStrRob("p-prik_art")
        chPrikArt.Checked = True
        chPrikPodg.Text = resTek.GetStrRob("p-prik_podg")
        chPrikPodg.Checked = True
        chPrikPodg.Visible = False

        lblTipDok.Text &= "(" & LCase(resTek.GetStrRob("p-odobrenie")) & ")"
        chPrethBaza.Text = resTek.GetStrRob("p-preth_baza")
        chPrethBaza.Left -= 80
        chPrethBaza.Width += 10

        ' Places the measure option group just right of grpKadePrikazi, 10 pixels apart.
        grboxOpt.Top = grpKadePrikazi.Top - 10
        grboxOpt.Left = grpKadePrikazi.Left + grpKadePrikazi.Width + 10

        ' Weight is the default measure, matching the PrikaziSto.Tezina default that IzvrsiPrikaz
        ' uses when no other option is checked.
        optTezina.Checked = True
        chAltIme.Checked = True

        grboxNadz.Text = UCase(grboxNadz.Text)
        grboxNadz.Text &= " " & UCase(resTek.GetStrRob("p-nadzor"))

        ' Fills the working-day fields once at load, since the date defaults above may be set
        ' before the change handlers produce counts.
        If sKojIzv = "STT" Or sKojIzv = "STTC" Or sKojIzv = "STTKB" Then DajRabDenovi()

        ' Gives the input controls fixed Name values; anything matching controls by name sees only
        ' these strings.
        IminjataPostavi()

        grboxPodKom.Top -= 23
        grboxPodArt.Top -= 30

        MojTabCel.Top -= 18
        MojTabCel.Height += 42
    End Sub

    ''' <summary>
    ''' Fills the brand field with its default code once user preferences have been applied.
    ''' </summary>
    Protected Overrides Sub DrugoLoadPoUserPref()
        UnvFunkcii.PostaviDefSifBrand(txtBrandOd)
    End Sub

    Private Sub IminjataPostavi()
        txtOrgEd.Name = "tOrgEd"
        txtGOrgEd.Name = "tGOrgEd"
        txtArtOd.Name = "tArtOd"
        txtArtDo.Name = "tArtDo"
        txtPodg.Name = "tPodg"
        txtGr.Name = "tGr"
        txtLok.Name = "tLok"

        txtBrandOd.Name = "tBrandOd"
        txtDrugo1.Name = "tDrugo1"
        txtDrugo2.Name = "tDrugo2"
        txtDrugo3.Name = "tDrugo3"
        txtDrugo4.Name = "tDrugo4"
        txtDrugo5.Name = "tDrugo5"
        txtKolkuMesta.Name = "tKolkuMesta"

        txtPod1.Name = "tPod1"
        txtPod2.Name = "tPod2"
        txtPod3.Name = "tPod3"
        txtPod4.Name = "tPod4"
        txtPod5.Name = "tPod5"
        txtIstTek.Name = "tIstTek"
        txtSifMest.Name = "tSifMest"
        txtTipKup.Name = "tTipKup"

        txtPat.Name = "tPat"
        chPocnuvaSo.Name = "cPocnuvaSo"
        chPrikArt.Name = "cPrikArt"
        chPrikPodg.Name = "cPrikPodg"
        optPoPat.Name = "oPoPat"
        optPoPodg.Name = "oPoPodg"
        optPoKomint.Name = "oPoKomint"
        optTezina.Name = "oTezona"
        optKolic.Name = "oKolic"
        optPaketi.Name = "oPaketi"
        optVrednost.Name = "oVrednost"
        optLitri.Name = "oLitri"
        chAltIme.Name = "cAltIme"
        txtTZOrgEd.Name = "tTZOrgEd"
        txtTZGOrgEd.Name = "tTZGOrgEd"
        txtNOrgEd.Name = "tNOrgEd"
        txtNGOrgEd.Name = "tNGOrgEd"

        txtTopN.Name = "tTopN"
        chPrethBaza.Name = "cPrethBaza"
        txtDob.Name = "tDob"
    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        Return ZgolemenaVisina(3.9)
    End Function

    Protected Overrides Sub NaknPoPotv()
        Me.ActiveControl = txtOrgEd
    End Sub

    ''' <summary>
    ''' Converts the filter controls into arguments and starts exactly one IzvKomerc report chosen
    ''' by sKojIzv; the single case that exits without a report is value measure under PZI_NM.
    ''' </summary>
    Protected Overrides Sub IzvrsiPrikaz()

        Dim OrgEd As String, NizaOrgEd As String
        Dim bBroj As Boolean = True
        Dim sBrand As String
        ' Dates are passed as strings; for the single-date codes they are recomputed further down.
        Dim dDatOd As String = Convert.ToString(txtOd.Value)
        Dim dDatDo As String = Convert.ToString(txtDo.Value)

        Dim bPocnuvaSo As DaNe
        Dim sGrOrgEd As String

        Dim sGrOrgSif As String
        Dim kPodredenost As PodreduvanjeKomerc
        ' Checked entries of the list boxes are read once here and passed as-is to the report
        ' calls.
        Dim NadOrgEd As String = lstGradovi.DajCekiraniPoNovo
        Dim sTipDok As String = lstTipDokProd.DajCekiraniPoNovo
        Dim sBrKomOrg As String
        Dim sZatvoren As String = "O"
        Dim sReon As String = lstReg.DajCekiraniPoNovo
        Dim sRegZatv As String = "D"
        Dim bVoRezerva As DaNe = DaNe.Ne
        Dim iKolkuMesta As String = "6"
        Dim Podreduvanje1 As Podreduvanje = Podreduvanje.PoPodgr
        Dim bPrikArt As DaNe = DaNe.Ne
        Dim bPrikPodg As DaNe = DaNe.Ne
        Dim PrikSto As PrikaziSto = PrikaziSto.Tezina
        Dim bAltIm As DaNe = DaNe.Da
        Dim sNadKom As String = lstSifHier.SelektiranaSifra

        Dim KomintDo As String = ""

        ' The selected object of the client is taken only when it is neither empty nor "0".
        If lstObj.SelektiranaSifra <> "" AndAlso lstObj.SelektiranaSifra <> "0" Then _
        KomintDo = lstObj.SelektiranaSifra

        Dim OrgEdTZ As String
        Dim OrgEd2Z As String

        ' Org-unit priority: a single code wins. Otherwise a group code is loaded through
        ' BazaGrOrg, and its list is taken only when Podigni returns True. With neither, the
        ' ticked entries of lstOrgEd are used. The Validated handlers keep the single and group
        ' fields from both holding values.
        If txtOrgEd.Text.Trim <> "" Then
            OrgEd = txtOrgEd.Text.Trim
            NizaOrgEd = ""
        ElseIf txtGOrgEd.Text.Trim <> "" And txtOrgEd.Text.Trim = "" Then
            Dim bGr As New BazaGrOrg
            If bGr.Podigni(txtGOrgEd.Text, PodigniOpcii.Postoecki) = bBroj Then NizaOrgEd = bGr.DajNizaOrgEd
            bGr = Nothing
            sGrOrgEd = txtGOrgEd.Text.Trim & " " & lblGImeOrgEd.Text.Trim
            OrgEd = ""
        Else
            OrgEd = ""
            NizaOrgEd = lstOrgEd.DajCekiraniPoNovo
        End If

        'poseben uslov za tekovna zaliha / poseben uslov za nadzor
        If txtTZOrgEd.Text <> "" Then
            OrgEdTZ = txtTZOrgEd.Text
        ElseIf txtTZGOrgEd.Text <> "" And txtTZOrgEd.Text = "" Then
            Dim bGr2 As New BazaGrOrg
            If bGr2.Podigni(txtTZGOrgEd.Text, PodigniOpcii.Postoecki) = bBroj Then OrgEdTZ = bGr2.DajNizaOrgEd
            bGr2 = Nothing
        End If

        ' And again for the supervision org units, producing OrgEd2Z.
        If txtNOrgEd.Text <> "" Then
            OrgEd2Z = txtNOrgEd.Text
        ElseIf txtNGOrgEd.Text <> "" And txtNOrgEd.Text = "" Then
            Dim bGr3 As New BazaGrOrg
            If bGr3.Podigni(txtNGOrgEd.Text, PodigniOpcii.Postoecki) = bBroj Then OrgEd2Z = bGr3.DajNizaOrgEd
            bGr3 = Nothing
        End If

        If txtGOrgEd.Text.Trim <> "" Then
            sGrOrgEd = txtGOrgEd.Text.Trim
        End If

        ' bBroj is True, so this reads as a plain test of the checkbox.
        If chPrethBaza.Checked = bBroj Then sPrethBaza = PrethBaza Else sPrethBaza = ""

        sBrKomOrg = txtTipKup.Text.Trim
        ' The client ordering is fixed to ordering by code on every run.
        kPodredenost = PodreduvanjeKomerc.PoSifra

        If txtBrandOd.Text.Trim <> "" Then sBrand = txtBrandOd.Text.Trim
        If txtSifZbiren.Text.Trim <> "" Then sGrOrgSif = txtSifZbiren.Text.Trim

        If optPoPat.Checked = bBroj Then
            Podreduvanje1 = Podreduvanje.PoPatnik
        ElseIf optPoKomint.Checked = bBroj Then
            Podreduvanje1 = Podreduvanje.PoKomintent
        End If

        If chPrikArt.Checked = bBroj Then bPrikArt = DaNe.Da
        If chPrikPodg.Checked = bBroj Then bPrikPodg = DaNe.Da

        ' Prefix matching takes its length from txtKolkuMesta only when ticked; otherwise the
        ' local default of "6" stays.
        If chPocnuvaSo.Checked = bBroj Then
            bPocnuvaSo = DaNe.Da
            iKolkuMesta = txtKolkuMesta.Text
        End If

        ' The measure options are tested in this order; when none of them is checked, weight
        ' remains from the initialisation.
        If optKolic.Checked = bBroj Then
            PrikSto = PrikaziSto.Kolicina
        ElseIf optPaketi.Checked = bBroj Then
            PrikSto = PrikaziSto.Paketi
        ElseIf optVrednost.Checked = bBroj Then
            ' Value measure is refused for PZI_NM: a message is shown and the method returns
            ' before any report runs.
            If sKojIzv = "PZI_NM" Then Msg.Por("nemozevredn") : Exit Sub
            PrikSto = PrikaziSto.Vrednost
        ElseIf optLitri.Checked = bBroj Then
            PrikSto = PrikaziSto.Litri
        End If

        If chAltIme.Checked = False Then bAltIm = DaNe.Ne

        ' The single-date codes widen their one date into a month-to-date range: a date on the
        ' 20th becomes from the 1st of that month to the 20th.
        If sKojIzv = "KAN" Or sKojIzv = "TIP" Or sKojIzv = "REG" Then
            dDatDo = Convert.ToString(txtOd.Value)
            dDatOd = Convert.ToString(DatVre.PrvDatumMesec(txtOd.Value))
        End If

        ' KAN, TIP, REG and SOL share PoArtHierarhii with identical filters. They differ only in
        ' the letter passed after OrgEd2Z and, for SOL, in the three top-N texts with an empty
        ' previous-database argument.
        If sKojIzv = "KAN" Then
            IzvKomerc.PoArtHierarhii(KadeIzv, OrgEd, NizaOrgEd, dDatOd, dDatDo, txtArtOd.Text, txtArtDo.Text, _
            txtSifraOd.Text.Trim, txtSifraDo.Text.Trim, txtGr.Text.Trim, txtPodg.Text.Trim, txtLok.Text.Trim, sBrKomOrg, sBrand, _
            sGrOrgSif, txtPod1.Text.Trim, txtPod2.Text.Trim, NadOrgEd, txtPat.Text.Trim, sTipDok, txtPod3.Text, txtPod4.Text, _
            txtPod5.Text, sReon, txtDrugo1.Text, txtDrugo2.Text, txtDrugo3.Text, txtDrugo4.Text, _
            txtDrugo5.Text, txtIstTek.Text, txtNivo.Text.Trim, kPodredenost, PrikSto, bAltIm, _
            OrgEdTZ, sNadKom, OrgEd2Z, "K", "", "", "", sPrethBaza)

        ElseIf sKojIzv = "TIP" Then
            IzvKomerc.PoArtHierarhii(KadeIzv, OrgEd, NizaOrgEd, dDatOd, dDatDo, txtArtOd.Text, txtArtDo.Text, _
            txtSifraOd.Text.Trim, txtSifraDo.Text.Trim, txtGr.Text.Trim, txtPodg.Text.Trim, txtLok.Text.Trim, sBrKomOrg, sBrand, _
            sGrOrgSif, txtPod1.Text.Trim, txtPod2.Text.Trim, NadOrgEd, txtPat.Text.Trim, sTipDok, txtPod3.Text, txtPod4.Text, _
            txtPod5.Text, sReon, txtDrugo1.Text, txtDrugo2.Text, txtDrugo3.Text, txtDrugo4.Text, _
            txtDrugo5.Text, txtIstTek.Text, txtNivo.Text.Trim, kPodredenost, PrikSto, bAltIm, _
            OrgEdTZ, sNadKom, OrgEd2Z, "T", "", "", "", sPrethBaza)

        ElseIf sKojIzv = "REG" Then
            IzvKomerc.PoArtHierarhii(KadeIzv, OrgEd, NizaOrgEd, dDatOd, dDatDo, txtArtOd.Text, txtArtDo.Text, _
            txtSifraOd.Text.Trim, txtSifraDo.Text.Trim, txtGr.Text.Trim, txtPodg.Text.Trim, txtLok.Text.Trim, sBrKomOrg, sBrand, _
            sGrOrgSif, txtPod1.Text.Trim, txtPod2.Text.Trim, NadOrgEd, txtPat.Text.Trim, sTipDok, txtPod3.Text, txtPod4.Text, _
            txtPod5.Text, sReon, txtDrugo1.Text, txtDrugo2.Text, txtDrugo3.Text, txtDrugo4.Text, _
            txtDrugo5.Text, txtIstTek.Text, txtNivo.Text.Trim, kPodredenost, PrikSto, bAltIm, _
            OrgEdTZ, sNadKom, OrgEd2Z, "R", "", "", "", sPrethBaza)

        ElseIf sKojIzv = "SOL" Then
            IzvKomerc.PoArtHierarhii(KadeIzv, OrgEd, NizaOrgEd, dDatOd, dDatDo, txtArtOd.Text, txtArtDo.Text, _
            txtSifraOd.Text.Trim, txtSifraDo.Text.Trim, txtGr.Text.Trim, txtPodg.Text.Trim, txtLok.Text.Trim, sBrKomOrg, sBrand, _
            sGrOrgSif, txtPod1.Text.Trim, txtPod2.Text.Trim, NadOrgEd, txtPat.Text.Trim, sTipDok, txtPod3.Text, txtPod4.Text, _
            txtPod5.Text, sReon, txtDrugo1.Text, txtDrugo2.Text, txtDrugo3.Text, txtDrugo4.Text, _
            txtDrugo5.Text, txtIstTek.Text, txtNivo.Text.Trim, kPodredenost, PrikSto, bAltIm, _
            OrgEdTZ, sNadKom, OrgEd2Z, "P", txtTopN.Text.Trim, txtOdTopN.Text.Trim, txtDoTopN.Text.Trim, "")

        ElseIf sKojIzv = "STTC" Then
            ' STTC passes the working-day counts as integers through Konv.ObjVoInt, plus the
            ' sixth/seventh dimensions and the supplier.
            IzvKomerc.SalesToTradeChannel(KadeIzv, OrgEd, NizaOrgEd, dDatOd, dDatDo, txtArtOd.Text, txtArtDo.Text, _
            txtSifraOd.Text.Trim, txtSifraDo.Text.Trim, txtGr.Text.Trim, txtPodg.Text.Trim, txtLok.Text.Trim, sBrKomOrg, sBrand, _
            sGrOrgSif, txtPod1.Text.Trim, txtPod2.Text.Trim, NadOrgEd, txtPat.Text.Trim, sTipDok, txtPod3.Text, txtPod4.Text, _
            txtPod5.Text, sReon, txtDrugo1.Text, txtDrugo2.Text, txtDrugo3.Text, txtDrugo4.Text, _
            txtDrugo5.Text, txtIstTek.Text, txtNivo.Text.Trim, kPodredenost, PrikSto, bAltIm, _
            OrgEdTZ, sNadKom, OrgEd2Z, Konv.ObjVoInt(txtRabDenMes.Text), Konv.ObjVoInt(txtRabDenTek.Text), _
            txtPod6.Text, txtPod7.Text, txtDrugo6.Text, txtDrugo7.Text, txtDob.Text)

        ElseIf sKojIzv = "STTKB" Then
            ' STTKB uses its own method with a different argument order. It passes raw, mostly
            ' untrimmed texts, the fixed codes "PI" and "H1", and the working-day texts instead of
            ' integers.
            IzvKomerc.STTKomPoBrendovi(KadeIzv, OrgEd, NizaOrgEd, dDatOd, dDatDo, _
            txtArtOd.Text, txtArtDo.Text, txtSifraOd.Text, txtSifraDo.Text, "", txtGr.Text, txtPodg.Text, _
            txtLok.Text.Trim, txtTipKup.Text, txtBrandOd.Text, txtPod1.Text, txtPod2.Text, sTipDok, txtPat.Text.Trim, _
            NadOrgEd, txtPod3.Text, txtPod4.Text, txtPod5.Text, txtSifraTip.Text, sReon, txtDrugo1.Text, txtDrugo2.Text, _
            txtDrugo3.Text, txtDrugo4.Text, txtDrugo5.Text, "PI", "H1", txtRabDenMes.Text.Trim, txtRabDenTek.Text, _
            PrikSto, txtDob.Text)

        ElseIf sKojIzv = "PZI_NM" Then
            ' PZI_NM takes neither ordering, alternate-name, working-day nor previous-database
            ' arguments.
            IzvKomerc.ProdImpZalNedMes(KadeIzv, OrgEd, NizaOrgEd, dDatOd, dDatDo, txtArtOd.Text, _
            txtArtDo.Text, txtSifraOd.Text, txtSifraDo.Text, txtGr.Text, txtPodg.Text, _
            txtLok.Text.Trim, sBrKomOrg, sBrand, sGrOrgSif, txtPod1.Text, txtPod2.Text, NadOrgEd, txtPat.Text, _
            sTipDok, txtPod3.Text, txtPod4.Text, txtPod5.Text, sReon, txtDrugo1.Text, txtDrugo2.Text, txtDrugo3.Text, _
            txtDrugo4.Text, txtDrugo5.Text, txtIstTek.Text, txtNivo.Text, PrikSto, sNadKom, _
            txtPod6.Text, txtPod7.Text, txtDrugo6.Text, txtDrugo7.Text, txtDob.Text)

        Else
            ' STT and any unlisted code, including an unset one, fall through to SalesToTrade.
            IzvKomerc.SalesToTrade(KadeIzv, OrgEd, NizaOrgEd, dDatOd, dDatDo, txtArtOd.Text, txtArtDo.Text, _
            txtSifraOd.Text.Trim, txtSifraDo.Text.Trim, txtGr.Text.Trim, txtPodg.Text.Trim, txtLok.Text.Trim, sBrKomOrg, sBrand, _
            sGrOrgSif, txtPod1.Text.Trim, txtPod2.Text.Trim, NadOrgEd, txtPat.Text.Trim, sTipDok, txtPod3.Text, txtPod4.Text, _
            txtPod5.Text, sReon, txtDrugo1.Text, txtDrugo2.Text, txtDrugo3.Text, txtDrugo4.Text, _
            txtDrugo5.Text, txtIstTek.Text, txtNivo.Text.Trim, kPodredenost, PrikSto, bAltIm, _
            OrgEdTZ, sNadKom, OrgEd2Z, Konv.ObjVoInt(txtRabDenMes.Text), Konv.ObjVoInt(txtRabDenTek.Text), sPrethBaza, _
            txtPod6.Text, txtPod7.Text, txtDrugo6.Text, txtDrugo7.Text, txtDob.Text)
        End If

    End Sub

    ''' <summary>
    ''' Recounts working days whenever either date changes or is validated, but only for the STT
    ''' variants that show those fields.
    ''' </summary>
    Private Sub txtDo_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) _
                                 Handles txtDo.Validated, txtDo.ValueChanged
        If sKojIzv = "STT" Or sKojIzv = "STTC" Or sKojIzv = "STTKB" Then DajRabDenovi()
    End Sub
    Private Sub txtOd_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) _
                                 Handles txtOd.Validated, txtOd.ValueChanged
        If sKojIzv = "STT" Or sKojIzv = "STTC" Or sKojIzv = "STTKB" Then DajRabDenovi()
    End Sub

    ''' <summary>
    ''' Counts working days with UnvFunkcii.BrRabDenovi from the first of the month of the "to"
    ''' date, once to the month's last day and once to the "to" date. For the 15th of a 30-day
    ''' month, the first count covers the 1st–30th and the second the 1st–15th. If the from-date is
    ''' after the to-date, nothing is recalculated and the previous counts stay.
    ''' </summary>
    Private Sub DajRabDenovi()
        Dim da As String
        Dim oddo As Date
        Dim iZemiGodina As Integer

        If CDate(txtOd.Value) <= CDate(txtDo.Value) Then
            'posleden den vo mesecot na do datum
            iZemiGodina = txtDo.Value.Year
            ' DaysInMonth gives the month's last day, accounting for leap-year February (29).
            da = Konv.ObjVoStr(Date.DaysInMonth(iZemiGodina, txtDo.Value.Month))
            oddo = New Date(iZemiGodina, txtDo.Value.Month, CInt(da))

            txtRabDenMes.Text = Konv.ObjVoStr(UnvFunkcii.BrRabDenovi(DatVre.PrvDatumMesec(txtDo.Value), oddo, DaNe.Ne))
            txtRabDenTek.Text = Konv.ObjVoStr(UnvFunkcii.BrRabDenovi(DatVre.PrvDatumMesec(txtDo.Value), txtDo.Value, DaNe.Ne))
        End If
    End Sub

    ''' <summary>
    ''' Runs only when the from-client code actually changed since the last fill. It clears the
    ''' object list, and for a non-empty code it copies the code into txtSifraDo, giving a
    ''' one-client range. It then loads that client's objects into lstObj and remembers the code.
    ''' Clearing the field leaves the list empty and bBeseKom blank.
    ''' </summary>
    Private Sub txtSifraOd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) _
                                 Handles txtSifraOd.Validated
        Dim NovKomint As String = txtSifraOd.Text.Trim
        If bBeseKom <> NovKomint Then
            lstObj.BrisiCelaLista()
            bBeseKom = ""
            If NovKomint <> "" Then
                txtSifraDo.Text = NovKomint
                UnvKomObj.KomObjZemi(NovKomint, lstObj)
                bBeseKom = txtSifraOd.Text.Trim
            End If
        End If
    End Sub

    Private Sub txtOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) _
             Handles txtOrgEd.Validated
        ' A single org unit clears the group code and unticks lstOrgEd, so IzvrsiPrikaz sees just
        ' one source.
        If txtOrgEd.Text.Trim <> "" Then txtGOrgEd.Text = "" : lstOrgEd.Decekiraj()

    End Sub

    Private Sub txtGOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) _
             Handles txtGOrgEd.Validated
        ' A group code likewise clears the single org unit and the list ticks.
        If txtGOrgEd.Text.Trim <> "" Then txtOrgEd.Text = "" : lstOrgEd.Decekiraj()

    End Sub

    Private Sub txtTZOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) _
            Handles txtTZOrgEd.Validated
        ' Current-stock single and group org units exclude each other in the same way.
        If txtTZOrgEd.Text <> "" Then txtTZGOrgEd.Text = ""

    End Sub

    Private Sub txtTZGOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) _
            Handles txtTZGOrgEd.Validated
        If txtTZGOrgEd.Text <> "" Then txtTZOrgEd.Text = ""

    End Sub

    Private Sub txtNOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) _
              Handles txtNOrgEd.Validated
        ' Supervision single and group org units exclude each other too.
        If txtNOrgEd.Text <> "" Then txtNGOrgEd.Text = ""

    End Sub

    Private Sub txtNGOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) _
            Handles txtNGOrgEd.Validated
        If txtNGOrgEd.Text <> "" Then txtNOrgEd.Text = ""

    End Sub

    ''' <summary>
    ''' A subgroup code shorter than six characters, such as "12", ticks prefix matching when the
    ''' PodgPocnuvaSo parameter is "D". A full six-character code, or the parameter off, leaves the
    ''' checkbox as it is.
    ''' </summary>
    Private Sub txtPodg_Validated(ByVal sender As Object, ByVal e As System.EventArgs) _
            Handles txtPodg.Validated
        If txtPodg.Text.Trim <> "" Then
            If Len(txtPodg.Text.Trim) < 6 Then
                If PocnuvaSo = "D" Then chPocnuvaSo.Checked = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' The show-subgroup checkbox is visible and ticked only while ordering by traveller is
    ''' selected; otherwise it is hidden and unticked, so bPrikPodg stays Ne.
    ''' </summary>
    Private Sub optPoPat_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) _
            Handles optPoPat.CheckedChanged
        Dim bBroj As Boolean = True
        If optPoPat.Checked = bBroj Then
            chPrikPodg.Checked = True
            chPrikPodg.Visible = True
        Else
            chPrikPodg.Checked = False
            chPrikPodg.Visible = False
        End If
    End Sub

    ''' <summary>
    ''' Report code read by NacrtajEkran, DrugoLoad, IzvrsiPrikaz and the date handlers; valid
    ''' values used here are STT, STTC, STTKB, KAN, TIP, REG, SOL and PZI_NM.
    ''' </summary>
    Public Property KojIzv() As String
        Get
            Return sKojIzv
        End Get
        Set(ByVal Value As String)
            sKojIzv = Value
        End Set
    End Property

#End Region

#Region " Virtual Usercontrol 'Meni Levo' "

    ''' <summary>
    ''' Keys for the left-hand menu supplied to the base class; the array starts with an empty
    ''' entry.
    ''' </summary>
    Protected Overrides Function DefMeniLevo() As String()
        Return New String() {"", "a-SalesToTrade", "a-mes_izv_nes", "a-mes_kanali", "a-mes_trade", "a-mes_area", "a-mes_sold", _
                             "h-F8p", "h-F11", "h-F12"}
    End Function

#End Region

End Class

' Collects filter criteria for a daily tracking report and hands them to IzvKomerc.DailyTracking
' in one positional call. NacrtajEkran lays out the tab pages (organisational unit, dates and
' partner range; customer divisions; article divisions; document types; other filters) plus a
' right-hand pane of salesman fields and check lists. DrugoLoad fills those lists and sets
' defaults and privilege filters. Validated handlers clear competing inputs: organisational unit
' vs group vs checked list, and salesman vs salesman group. Two popup panels store their chosen
' groups in GrKupObj and GrArt. IzvrsiPrikaz reads every control and resolves the organisational
' unit before making the call.
Option Strict Off
Option Explicit On
Partial Public Class PodgDailyTracking
    Inherits PodgOpst

    ''' <summary>
    ''' One error provider is shared by txtIstTek and the seven txtDrugo boxes. NacrtajEkran binds
    ''' it to this form through ContainerControl.
    ''' </summary>
    Dim GreskaProv As New System.Windows.Forms.ErrorProvider

    ''' <summary>
    ''' Created in PostaviPrivFilt only after every PrivFiltIme has been assigned.
    ''' </summary>
    Dim cPrivFilt As PrivFilt

    Dim sTipDokNab() As String = Split(TekParam.ZemiStr("tipdoknabavka"), ",")
    ''' <summary>
    ''' Comma-split default document types, for example "10,11" gives {"10","11"". DrugoLoad
    ''' pre-checks these entries in lstTipDokProd.
    ''' </summary>
    Dim sTipDokProd() As String = Split(TekParam.TipDokProd, ",")

    Dim PocnuvaSo As String = TekParam.ZemiStr("PodgPocnuvaSo").Trim

    Dim PrikVredn As String = Zemi.PrikVredn
    Dim PrikGrKup As String = TekParam.ZemiStr("PrikgrKup").Trim
    Dim PrikGrArt As String = TekParam.ZemiStr("PrikGrArt").Trim

    ''' <summary>
    ''' Each page that NacrtajEkran passes to NovTabEden is attached to MojTabCel as a tab.
    ''' </summary>
    Private WithEvents MojTabOsnoven As New OpstEdenTabPage("", TipoviEkrani.Podg)
    Private WithEvents MojTabPrv As New OpstEdenTabPage("", TipoviEkrani.Podg)
    Private WithEvents MojTabVtor As New OpstEdenTabPage("", TipoviEkrani.Podg)
    Private WithEvents MojTabTret As New OpstEdenTabPage("", TipoviEkrani.Podg)
    Private WithEvents MojTabPatnik As New OpstEdenTabPage("", TipoviEkrani.Podg)
    Private WithEvents MojTabBrand As New OpstEdenTabPage("", TipoviEkrani.Podg)
    Private WithEvents MojTabPodelba As New OpstEdenTabPage("", TipoviEkrani.Podg)
    Private WithEvents MojTabPodArt As New OpstEdenTabPage("", TipoviEkrani.Podg)
    Private WithEvents MojTabGrPodg As New OpstEdenTabPage("", TipoviEkrani.Podg)


    Dim lblOrgEd As New System.Windows.Forms.Label
    Dim lblImeOrgEd As New System.Windows.Forms.Label
    ''' <summary>
    ''' Field initializers run top to bottom, so a description label must be declared above the
    ''' TugaSifra that receives it. If the order were reversed, the constructor would get Nothing
    ''' instead of the label.
    ''' </summary>
    Private WithEvents txtOrgEd As New TugaSifra("OrgEd", 6, lblImeOrgEd, Nothing)

    Dim lblGOrgEd As New System.Windows.Forms.Label
    Dim lblGImeOrgEd As New System.Windows.Forms.Label
    ''' <summary>
    ''' When filled and no single unit is given, IzvrsiPrikaz expands this group into a unit list
    ''' through BazaGrOrg.
    ''' </summary>
    Private WithEvents txtGOrgEd As New TugaSifra("GrOrg", 6, lblGImeOrgEd, True, Nothing)

    Dim lblLstOE As New System.Windows.Forms.Label
    ''' <summary>
    ''' Declared WithEvents so lstOrgEd_Validated can clear the two organisational unit text boxes
    ''' once items are checked.
    ''' </summary>
    Dim WithEvents lstOrgEd As New OpstChkListBox
    Dim lblGradovi As New System.Windows.Forms.Label
    Dim lstGradovi As New OpstChkListBox
    Dim lblPat As New System.Windows.Forms.Label
    Dim WithEvents lstPat As New OpstChkListBox
    Dim lblTipDokProd As New System.Windows.Forms.Label
    Dim lstTipDokProd As New OpstChkListBox
    Dim lblOd As New System.Windows.Forms.Label
    Dim lblDo As New System.Windows.Forms.Label
    ''' <summary>
    ''' Date range. DrugoLoad sets txtOd to the first date of the current year and leaves txtDo as
    ''' constructed. IzvrsiPrikaz passes both as strings.
    ''' </summary>
    Private WithEvents txtOd As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private WithEvents txtDo As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)

    'grupa: tip na komitent, artikal
    Dim lblTipKup As New System.Windows.Forms.Label
    Dim lblImeKup As New System.Windows.Forms.Label
    Private WithEvents txtTipKup As New TugaSifra("Gtipkup", 11, lblImeKup, True, Nothing)

    Dim lblSifraTip As New System.Windows.Forms.Label
    Dim lblImeSifraTip As New System.Windows.Forms.Label
    Private WithEvents txtSifraTip As New TugaSifra("TipKomint", 3, lblImeSifraTip, True, Nothing)

    Dim lblArt As New System.Windows.Forms.Label
    Dim lblImeArt As New System.Windows.Forms.Label
    Private WithEvents txtArtOd As New TugaSifra("KatArt", 6, lblImeArt, Nothing)
    Dim lblArtDo As New System.Windows.Forms.Label
    Dim lblImeArtDo As New System.Windows.Forms.Label
    Private WithEvents txtArtDo As New TugaSifra("KatArt", 6, lblImeArtDo, Nothing)

    'grupa: podgrupa, grupa,komitent, sifra i lokacija
    Dim lblKom As New System.Windows.Forms.Label
    Dim lblImeKom As New System.Windows.Forms.Label
    Private WithEvents txtKom As New TugaSifra("Komint", 6, lblImeKom, Nothing)
    Dim lblGr As New System.Windows.Forms.Label
    Dim lblImeGr As New System.Windows.Forms.Label
    Private WithEvents txtGr As New TugaSifra("Grupi", 3, lblImeGr, Nothing)
    Dim lblPodg As New System.Windows.Forms.Label
    Dim lblImePodg As New System.Windows.Forms.Label
    Private WithEvents txtPodg As New TugaSifra("Podgrupi", 6, lblImePodg, Nothing)
    Dim lblLok As New System.Windows.Forms.Label
    Dim WithEvents txtLok As New OpstTextBox
    Dim lblSifra As New System.Windows.Forms.Label
    Dim lblImeSifra As New System.Windows.Forms.Label
    Dim lblImeSifraOd As New System.Windows.Forms.Label
    ''' <summary>
    ''' txtSifraOd and txtSifraDo form a partner code range on the first tab. Each has its own
    ''' description label, and those labels are laid out as separate rows.
    ''' </summary>
    Private WithEvents txtSifraOd As New TugaSifra("Komint", 6, lblImeSifraOd, Nothing)
    Private WithEvents txtSifraDo As New TugaSifra("Komint", 6, lblImeSifra, Nothing)


    'brand
    Dim lblBrands As New System.Windows.Forms.Label
    Dim lblImeBrand As New System.Windows.Forms.Label
    ''' <summary>
    ''' Its starting value comes from user preferences in DrugoLoadPoUserPref.
    ''' </summary>
    Private WithEvents txtBrandOd As New TugaSifra("DrgPodel", 4, lblImeBrand, Nothing, True)

    Dim lblPod1 As New System.Windows.Forms.Label
    Dim lblImePod1 As New System.Windows.Forms.Label
    ''' <summary>
    ''' txtPod1 to txtPod7 are the customer division filters. PostaviPrivFilt binds them to
    ''' privileges PodelKup1 to PodelKup7.
    ''' </summary>
    Private WithEvents txtPod1 As New TugaSifra("KDrugo1", 4, lblImePod1, Nothing, True)

    Dim lblPod2 As New System.Windows.Forms.Label
    Dim lblImePod2 As New System.Windows.Forms.Label
    Private WithEvents txtPod2 As New TugaSifra("KDrugo2", 4, lblImePod2, Nothing, True)

    Dim lblPod3 As New System.Windows.Forms.Label
    Dim lblImePod3 As New System.Windows.Forms.Label
    Private WithEvents txtPod3 As New TugaSifra("KDrugo3", 4, lblImePod3, Nothing, True)

    Dim lblPod4 As New System.Windows.Forms.Label
    Dim lblImePod4 As New System.Windows.Forms.Label
    Private WithEvents txtPod4 As New TugaSifra("KDrugo4", 4, lblImePod4, Nothing, True)

    Dim lblPod5 As New System.Windows.Forms.Label
    Dim lblImePod5 As New System.Windows.Forms.Label
    Private WithEvents txtPod5 As New TugaSifra("KDrugo5", 4, lblImePod5, Nothing, True)

    Dim lblPod6 As New System.Windows.Forms.Label
    Dim lblImePod6 As New System.Windows.Forms.Label
    Private WithEvents txtPod6 As New TugaSifra("KDrugo6", 4, lblImePod6, Nothing, True)

    Dim lblPod7 As New System.Windows.Forms.Label
    Dim lblImePod7 As New System.Windows.Forms.Label
    Private WithEvents txtPod7 As New TugaSifra("KDrugo7", 4, lblImePod7, Nothing, True)

    Dim lblPatnik As New System.Windows.Forms.Label
    Dim lblImePat As New System.Windows.Forms.Label
    ''' <summary>
    ''' txtPat and txtGrPat clear each other in their Validated handlers.
    ''' </summary>
    Private WithEvents txtPat As New TugaSifra("Patnici", 4, lblImePat, Nothing, True)

    Dim lblGrPat As New System.Windows.Forms.Label
    Dim lblImeGrPat As New System.Windows.Forms.Label
    Private WithEvents txtGrPat As New TugaSifra("GrPat", 6, lblImeGrPat, True, Nothing)


    Dim lblImeDr1 As New System.Windows.Forms.Label
    Dim lblImeDr2 As New System.Windows.Forms.Label
    Dim lblImeDr3 As New System.Windows.Forms.Label
    Dim lblImeDr4 As New System.Windows.Forms.Label
    Dim lblImeDr5 As New System.Windows.Forms.Label
    Dim lblImeDr6 As New System.Windows.Forms.Label
    Dim lblImeDr7 As New System.Windows.Forms.Label

    Dim lblDr1 As New System.Windows.Forms.Label
    Dim lblDr2 As New System.Windows.Forms.Label
    Dim lblDr3 As New System.Windows.Forms.Label
    Dim lblDr4 As New System.Windows.Forms.Label
    Dim lblDr5 As New System.Windows.Forms.Label
    Dim lblDr6 As New System.Windows.Forms.Label
    Dim lblDr7 As New System.Windows.Forms.Label

    ''' <summary>
    ''' Article division filters, bound to privileges PodelArt1 to PodelArt7 in PostaviPrivFilt.
    ''' They report errors through the shared GreskaProv.
    ''' </summary>
    Private WithEvents txtDrugo1 As New TugaSifra("Drugo1", 4, lblImeDr1, GreskaProv, True)
    Private WithEvents txtDrugo2 As New TugaSifra("Drugo2", 4, lblImeDr2, GreskaProv, True)
    Private WithEvents txtDrugo3 As New TugaSifra("Drugo3", 4, lblImeDr3, GreskaProv, True)
    Private WithEvents txtDrugo4 As New TugaSifra("Drugo4", 4, lblImeDr4, GreskaProv, True)
    Private WithEvents txtDrugo5 As New TugaSifra("Drugo5", 4, lblImeDr5, GreskaProv, True)
    Private WithEvents txtDrugo6 As New TugaSifra("Drugo6", 4, lblImeDr6, GreskaProv, True)
    Private WithEvents txtDrugo7 As New TugaSifra("Drugo7", 4, lblImeDr7, GreskaProv, True)

    Dim lblReg As New System.Windows.Forms.Label
    Dim lstReg As New OpstChkListBox

    Dim lblIstTek As New System.Windows.Forms.Label
    ''' <summary>
    ''' One-character field. DrugoLoad sets it to "I", and its text goes unchanged into the
    ''' DailyTracking call.
    ''' </summary>
    Private WithEvents txtIstTek As New StrTextBox(1, "TI", False, GreskaProv)
    Dim lblOpisIstTek As New System.Windows.Forms.Label

    Dim grboxSelect As New System.Windows.Forms.GroupBox
    Dim grboxKupObj As New System.Windows.Forms.GroupBox
    Dim grboxKoiCeni As New System.Windows.Forms.GroupBox

    Dim grboxTekZal As New System.Windows.Forms.GroupBox

    Dim grboxDesno As New System.Windows.Forms.GroupBox
    Dim grboxLevo As New System.Windows.Forms.GroupBox

    Dim grboxPrikazi As New System.Windows.Forms.GroupBox

    Dim grboxRabat As New System.Windows.Forms.GroupBox

    Dim grboxKupObjFrz As New System.Windows.Forms.GroupBox

    Dim optFrz As New OpstRadioButton
    ''' <summary>
    ''' Exactly one of these two options picks the KupObj flag in IzvrsiPrikaz: "K" for optKomObj,
    ''' "F" otherwise.
    ''' </summary>
    Dim optKomObj As New OpstRadioButton

    Dim lblKupObj As New System.Windows.Forms.Label

    'popup panel grkup
    Private WithEvents MojTabGrKup As New OpstEdenTabPage("", TipoviEkrani.Podg)
    Dim lblGrKup As New System.Windows.Forms.Label
    Private WithEvents btnGrKup As New System.Windows.Forms.Button
    ''' <summary>
    ''' Opened by btnGrKup. When it raises VratiPodatoci, its GrKup property is copied into
    ''' GrKupObj.
    ''' </summary>
    Private WithEvents wPopUpKomint As New NasPanelPopUpGrKomObj(5, 100, Nothing, Nothing, True, "M")
    ''' <summary>
    ''' Set only through KojTopList. It becomes part of the key that ImeInterno returns.
    ''' </summary>
    Private sKojTop As String
    ''' <summary>
    ''' Stays Nothing until the popup returns data. It is passed as-is to DailyTracking.
    ''' </summary>
    Dim GrKupObj As String

    'popup panel grart
    Private WithEvents MojTabGrArt As New OpstEdenTabPage("", TipoviEkrani.Podg)
    Dim lblGrArt As New System.Windows.Forms.Label
    Private WithEvents btnGrArt As New System.Windows.Forms.Button
    Private WithEvents wPopUpArt As New NasPanelPopUpGrArt(5, 100, Nothing, Nothing, True)
    Private GrArt As String
    Dim pnlGrArtKup As New System.Windows.Forms.Panel


    ''' <summary>
    ''' Passes AktMoznost to PodgOpst. The same value later goes to RazresiPrivil in
    ''' PostaviPrivFilt.
    ''' </summary>
    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost, True)
        InitializeComponent()
    End Sub

    Protected Overrides Function ImeIzvestaj() As String

    End Function

    ''' <summary>
    ''' Joins the user name, sKojTop and a fixed suffix. For a user "U1" with sKojTop "X" the result
    ''' is "U1XDailyTracking". If KojTopList was never set, the Nothing string concatenates as
    ''' empty, giving "U1DailyTracking".
    ''' </summary>
    Protected Overrides Function ImeInterno() As String
        Return ImeNaUserot & sKojTop & "DailyTracking"
    End Function

    ''' <summary>
    ''' Returns the same "G" that IzvrsiPrikaz passes as the first argument to DailyTracking.
    ''' </summary>
    Protected Overrides Function PregledKadeDef() As String
        Return "G"
    End Function
    ''' <summary>
    ''' Each block follows one pattern: NovTabEden attaches a page to MojTabCel, NovContainer
    ''' selects it, and fields are added between a NovBezGroup/ZavrsiNovBezGroup pair or a
    ''' NovGroup/ZavrsiGroup pair. Keep those pairs matched when moving fields between pages.
    ''' </summary>
    Protected Overrides Sub NacrtajEkran()

        ' Standard ErrorProvider binding. It lets the provider place its icons on controls of this
        ' form.
        GreskaProv.ContainerControl = Me

        OpstiPodatociForma("meni-toplist", 550, TekProm.fontTekNum, 9, 880)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)

        NovContainer(pnlLev)
        NovTabCelFixSir(MojTabCel, 410, 421, 0)

        NovTabEden("prazen", MojTabOsnoven, MojTabCel)
        NovContainer(MojTabOsnoven)

        NovGroup(grboxSelect, MojTabOsnoven, "prazen")
        DodPoleOpis("p-OE", 6, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)
        DodPoleOpis("p-gr_orged", 6, lblGOrgEd, txtGOrgEd, lblGImeOrgEd, 10)
        DodPole("m-datdok", 8, lblOd, txtOd)
        ' txtDo is placed with the same lblOd label as txtOd, so both dates share one caption.
        DodPoleDesnoTxt(1, 8, lblOd, txtDo)

        DodPole("meni-komint", 6, lblSifra, txtSifraOd)
        DodPoleDesnoTxt(1, 6, lblSifra, txtSifraDo)
        ' The partner description labels are passed as both label and control, so each occupies a
        ' row of its own.
        DodPole("prazen", 30, lblImeSifraOd, lblImeSifraOd)
        DodPole("prazen", 30, lblImeSifra, lblImeSifra)

        ZavrsiGroup(390)

        NovGroupRadio(grboxKupObjFrz, MojTabOsnoven, "prazen")

        ' Captions for both options are assigned in DrugoLoad, which also checks optKomObj.
        DodPoleRadio("qwe", optKomObj)
        DodPoleRadio("qwe", optFrz)

        ZavrsiGroupRadio(190)

        NovTabEden("p-pod_kom", MojTabPodelba, MojTabCel)
        NovContainer(MojTabPodelba)
        NovBezGroup()

        ' Division captions are looked up through AltIm.NajdiOpcImeMaska rather than used as fixed
        ' keys.
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("meni-kdr1"), 4, lblPod1, txtPod1, lblImePod1, 10)
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("meni-kdr2"), 4, lblPod2, txtPod2, lblImePod2, 10)
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("meni-kdr3"), 4, lblPod3, txtPod3, lblImePod3, 10)
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("podelba4"), 4, lblPod4, txtPod4, lblImePod4, 10)
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("podelba5"), 4, lblPod5, txtPod5, lblImePod5, 10)
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("podelba6"), 4, lblPod6, txtPod6, lblImePod6, 10)
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("podelba7"), 4, lblPod7, txtPod7, lblImePod7, 10)

        ZavrsiNovBezGroup()

        NovTabEden("p-pod_art", MojTabPodArt, MojTabCel)
        NovContainer(MojTabPodArt)
        NovBezGroup()

        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("p-pod_art1"), 4, lblDr1, txtDrugo1, lblImeDr1, 15)
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("p-pod_art2"), 4, lblDr2, txtDrugo2, lblImeDr2, 15)
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("p-pod_art3"), 4, lblDr3, txtDrugo3, lblImeDr3, 15)
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("p-pod_art4"), 4, lblDr4, txtDrugo4, lblImeDr4, 15)
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("p-pod_art5"), 4, lblDr5, txtDrugo5, lblImeDr5, 15)
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("p-pod_art6"), 4, lblDr6, txtDrugo6, lblImeDr6, 15)
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("p-pod_art7"), 4, lblDr7, txtDrugo7, lblImeDr7, 15)

        ZavrsiNovBezGroup()

        NovTabEden("m-tipdokskr", MojTabTret, MojTabCel)
        NovContainer(MojTabTret)
        NovBezGroup()

        DodPoleMe("p-izlez", 16, lblTipDokProd, lstTipDokProd)
        ZavrsiNovBezGroup()

        NovTabEden("p-dr_filtri", MojTabGrPodg, MojTabCel)
        NovContainer(MojTabGrPodg)
        NovBezGroup()

        'grupa: podgrupa, grupa,komitent, sifra i lokacija
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("p-komint_kto"), 6, lblKom, txtKom, lblImeKom, 10)
        DodPoleOpisMe("p-art_od", 6, lblArt, txtArtOd, lblImeArt, 15)
        DodPoleOpisMe("p-art_do", 6, lblArtDo, txtArtDo, lblImeArtDo, 15)
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("p-tip_kup"), 11, lblTipKup, txtTipKup, lblImeKup, 10)
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("brand"), 4, lblBrands, txtBrandOd, lblImeBrand, 10)
        DodPoleOpisMe("Grupa", 6, lblGr, txtGr, lblImeGr, 10)
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("Podgrupa"), 6, lblPodg, txtPodg, lblImePodg, 10)
        DodPoleMe("Lokacija", 10, lblLok, txtLok)
        DodPoleOpisMe("prazen", 4, lblSifraTip, txtSifraTip, lblImeSifraTip, 10)


        ZavrsiNovBezGroup()


        ' Adds the group popup buttons only when PrikGrKup is "D". Otherwise GrKupObj and GrArt
        ' stay Nothing.
        DodajPanelGrKupArt()

        ' The right-hand pane holds salesman fields, txtIstTek and the organisational unit, region
        ' and city check lists.
        NovContainer(pnlDesen)

        NovBezGroup()

        NadoluTekMe(1)

        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("p-gr_pat"), 5, lblGrPat, txtGrPat, lblImeGrPat, 10)
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("p-komerc"), 6, lblPatnik, txtPat, lblImePat, 10)
        DodPoleOpisMe("prazen", 2, lblIstTek, txtIstTek, lblOpisIstTek, 10)

        NadoluTekMe(1.2)

        DodPoleMe("p-OE", 10, lblLstOE, lstOrgEd)

        NadoluTekMe(1.2)
        DodPoleMe("m-region", 12, lblReg, lstReg)

        NadoluTekMe(1.2)
        DodPoleMe(AltIm.NajdiOpcImeMaska("p-grad"), 10, lblGradovi, lstGradovi)

        NadoluTekMe(1.2)


        ZavrsiNovBezGroup()

        DefContainer()


    End Sub


    ''' <summary>
    ''' When the trimmed PrikGrKup setting is exactly "D", puts both popup buttons in one panel. The
    ''' panel is added straight to the form's Controls at a fixed point, not into a tab page. Any
    ''' other value, including empty, leaves the panel off the form.
    ''' </summary>
    Private Sub DodajPanelGrKupArt()
        If PrikGrKup = "D" Then

            ' DrugoLoad also assigns Height 40 and Width 110 to both buttons. Whichever of the two
            ' runs last decides their final size.
            btnGrArt.Size = New System.Drawing.Size(35, 20)
            btnGrArt.Location = New System.Drawing.Point(5, 48)
            btnGrKup.Size = New System.Drawing.Size(35, 20)
            btnGrKup.Location = New System.Drawing.Point(4, 5)
            With pnlGrArtKup
                .Size = New System.Drawing.Size(130, 90)
                .Location = New System.Drawing.Point(210, 440)
                .Controls.AddRange(New System.Windows.Forms.Control() {btnGrArt, btnGrKup})
                .BackColor = Color.FromArgb(214, 214, 231)
            End With
            Me.Controls.AddRange(New System.Windows.Forms.Control() {pnlGrArtKup})

        End If
    End Sub
    ''' <summary>
    ''' Fills every check list, applies defaults, names controls and resolves privileges.
    ''' </summary>
    Protected Overrides Sub DrugoLoad()

        Me.ActiveControl = txtOrgEd
        ' Each list is filled from the source key passed to PopolniLista.
        lstOrgEd.PopolniLista("OrgEd")
        lstOrgEd.Height = 60
        lstOrgEd.Width = 200

        lstGradovi.Height = 60
        lstGradovi.Width = 200
        lstGradovi.PopolniLista("Grad")

        'listbox
        lstTipDokProd.PopolLstOdProcedura("sp_PodigniMatTipDok", "sifra_za", "1")
        lstTipDokProd.CekirajOdLista(sTipDokProd)
        lstTipDokProd.Height = 150
        lstTipDokProd.Width = 200
        lstPat.Height = 100
        lstPat.Width = 200
        lstPat.PopolniLista("Patnici")

        lstReg.Height = 60
        lstReg.Width = 200
        lstReg.PopolniLista("Gregion")

        ' Default value for the one-character field, sent unchanged unless the user edits it.
        txtIstTek.Text = "I"

        lblOpisIstTek.Text = resTek.GetStrRob("p-ist_tek")


        btnGrKup.Text = resTek.GetStrRob("p-gr_Diviz")
        btnGrKup.Height = 40
        btnGrKup.Width = 110

        btnGrArt.Text = resTek.GetStrRob("m-grart")
        btnGrArt.Height = 40
        btnGrArt.Width = 110

        ' Only the start date gets a default: the first date of the current year.
        txtOd.Value = DatVre.PrvDatumGod(Now)

        ' Runs before PostaviPrivFilt, so the controls already carry these names when
        ' RazresiPrivil receives the form.
        IminjataPostavi()

        PostaviPrivFilt()

        ' Assigned whatever PrikGrKup holds, so the panel gets this color even when it was never
        ' added to the form.
        pnlGrArtKup.BackColor = Color.FromArgb(204, 232, 214)

        ' Hides the inherited grpKadePrikazi group on this screen.
        grpKadePrikazi.Visible = False

        optKomObj.Text = resTek.GetStrRob("m-kupobj")
        optFrz.Text = resTek.GetStrRob("m-frz")

        ' With this default, KupObj is "K" unless the user picks optFrz.
        optKomObj.Checked = True


    End Sub


    ''' <summary>
    ''' Gives the filter controls fixed Name values: a "t" prefix for code fields and "dt" for the
    ''' two dates.
    ''' </summary>
    Private Sub IminjataPostavi()

        txtOrgEd.Name = "tOrgEd"
        txtGOrgEd.Name = "tGOrgEd"

        txtArtOd.Name = "tArtOd"
        txtArtDo.Name = "tArtDo"

        txtPodg.Name = "tPodg"
        txtGr.Name = "tGr"
        txtKom.Name = "tKom"
        txtLok.Name = "tLok"
        txtBrandOd.Name = "tBrandOd"
        txtTipKup.Name = "tTipKup"
        txtSifraTip.Name = "tSifraTip"
        txtSifraOd.Name = "tSifraOd"
        txtSifraDo.Name = "tSifraDo"

        txtPod1.Name = "tPod1"
        txtPod2.Name = "tPod2"
        txtPod3.Name = "tPod3"
        txtPod4.Name = "tPod4"
        txtPod5.Name = "tPod5"
        txtPod6.Name = "tPod6"
        txtPod7.Name = "tPod7"

        txtDrugo1.Name = "tDrugo1"
        txtDrugo2.Name = "tDrugo2"
        txtDrugo3.Name = "tDrugo3"
        txtDrugo4.Name = "tDrugo4"
        txtDrugo5.Name = "tDrugo5"
        txtDrugo6.Name = "tDrugo6"
        txtDrugo7.Name = "tDrugo7"

        txtOd.Name = "dtOd"
        txtDo.Name = "dtDo"

        txtGrPat.Name = "tGrPat"

    End Sub

    ''' <summary>
    ''' Fills txtBrandOd with the user's default brand.
    ''' </summary>
    Protected Overrides Sub DrugoLoadPoUserPref()
        PostaviDefSifBrand(txtBrandOd)
    End Sub

    ''' <summary>
    ''' Height is derived from ZgolemenaVisina with a factor of 2.9.
    ''' </summary>
    Protected Overrides Function TocnaVisina() As Integer
        Return ZgolemenaVisina(2.9)
    End Function

    ''' <summary>
    ''' Returns focus to the first filter after confirmation.
    ''' </summary>
    Protected Overrides Sub NaknPoPotv()
        Me.ActiveControl = txtOrgEd
    End Sub

    ''' <summary>
    ''' Gathers every filter, resolves the organisational unit source, and calls the report with all
    ''' values in positional order.
    ''' </summary>
    Protected Overrides Sub IzvrsiPrikaz()

        Dim bTrue As Boolean = True
        Dim sDoDatum As String, sOdDatum As String
        ' Reg holds the checked cities from lstGradovi. The checked regions from lstReg go
        ' separately in sRegion.
        Dim Reg As String = lstGradovi.DajCekiraniPoNovo

        Dim NOrgEd As String, sCentar As String
        Dim sTipDok As String = lstTipDokProd.DajCekiraniPoNovo
        Dim GrupiraiKupObj As String
        Dim KupObj As String

        GrupiraiKupObj = ""
        Dim sRegion As String = lstReg.DajCekiraniPoNovo

        If optKomObj.Checked = bTrue Then
            KupObj = "K"
        Else
            KupObj = "F"
        End If

        ' Precedence: a single unit wins, giving sCentar its code and NOrgEd "". For example,
        ' "001" yields sCentar "001". Otherwise a group fills NOrgEd from DajNizaOrgEd when
        ' Podigni returns True. Otherwise NOrgEd takes the checked list items. In the last two
        ' cases sCentar is "".
        If Not txtOrgEd.Text = "" Then
            sCentar = txtOrgEd.Text
            NOrgEd = ""
        ElseIf Not txtGOrgEd.Text = "" And txtOrgEd.Text = "" Then
            Dim GrOrg As New BazaGrOrg
            If GrOrg.Podigni(txtGOrgEd.Text, PodigniOpcii.Postoecki) = True Then NOrgEd = GrOrg.DajNizaOrgEd
            sCentar = ""
        Else
            sCentar = ""

            NOrgEd = lstOrgEd.DajCekiraniPoNovo
        End If

        ' DailyTracking receives the text form of each date value, not the date itself.
        sOdDatum = Convert.ToString(txtOd.Value)
        sDoDatum = Convert.ToString(txtDo.Value)

        ' Arguments are matched by position only. The order is irregular: txtPod3 to txtPod5
        ' follow Reg, and txtPod6/txtPod7 sit between txtDrugo5 and txtDrugo6. Any new filter must
        ' be inserted exactly where the DailyTracking signature expects it.
        IzvKomerc.DailyTracking("G", sCentar, NOrgEd, sOdDatum, sDoDatum, txtArtOd.Text, txtArtDo.Text, txtSifraOd.Text, txtSifraDo.Text, txtKom.Text, txtGr.Text, txtPodg.Text, txtLok.Text.Trim, txtTipKup.Text, txtBrandOd.Text, txtPod1.Text, txtPod2.Text, sTipDok, txtPat.Text, Reg, txtPod3.Text, txtPod4.Text, txtPod5.Text, txtSifraTip.Text, sRegion, txtIstTek.Text, txtDrugo1.Text, txtDrugo2.Text, txtDrugo3.Text, txtDrugo4.Text, txtDrugo5.Text, txtPod6.Text, txtPod7.Text, txtDrugo6.Text, txtDrugo7.Text, GrKupObj, GrArt, txtGrPat.Text, KupObj)

    End Sub

    ''' <summary>
    ''' A filled unit code unchecks the list and clears the group. Together with the next two
    ''' handlers, this keeps one organisational unit source active, and IzvrsiPrikaz's precedence
    ''' settles anything left over.
    ''' </summary>
    Private Sub txtOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOrgEd.Validated
        If Not txtOrgEd.Text = "" Then
            lstOrgEd.Decekiraj()
            txtGOrgEd.Text = ""
        End If

    End Sub

    ''' <summary>
    ''' A filled group code unchecks the list and clears the single unit code.
    ''' </summary>
    Private Sub txtGOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtGOrgEd.Validated
        If Not txtGOrgEd.Text = "" Then
            lstOrgEd.Decekiraj()
            txtOrgEd.Text = ""
        End If
    End Sub

    ''' <summary>
    ''' Once any item is checked, both unit text boxes are cleared so the checked list is the source
    ''' IzvrsiPrikaz uses.
    ''' </summary>
    Private Sub lstOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstOrgEd.Validated
        Dim bTrue As Boolean = True
        If Me.lstOrgEd.DaliECekirano = bTrue Then
            txtOrgEd.Text = ""
            txtGOrgEd.Text = ""
        End If
    End Sub

    ''' <summary>
    ''' Each PrivFiltIme is assigned before RazresiPrivil receives the form, so every filter box
    ''' carries its privilege name when resolution runs.
    ''' </summary>
    Private Sub PostaviPrivFilt()

        txtDrugo1.PrivFiltIme = PrivFilt.IminjaPrivil.PodelArt1
        txtDrugo2.PrivFiltIme = PrivFilt.IminjaPrivil.PodelArt2
        txtDrugo3.PrivFiltIme = PrivFilt.IminjaPrivil.PodelArt3
        txtDrugo4.PrivFiltIme = PrivFilt.IminjaPrivil.PodelArt4
        txtDrugo5.PrivFiltIme = PrivFilt.IminjaPrivil.PodelArt5
        txtDrugo6.PrivFiltIme = PrivFilt.IminjaPrivil.PodelArt6
        txtDrugo7.PrivFiltIme = PrivFilt.IminjaPrivil.PodelArt7

        txtPod1.PrivFiltIme = PrivFilt.IminjaPrivil.PodelKup1
        txtPod2.PrivFiltIme = PrivFilt.IminjaPrivil.PodelKup2
        txtPod3.PrivFiltIme = PrivFilt.IminjaPrivil.PodelKup3
        txtPod4.PrivFiltIme = PrivFilt.IminjaPrivil.PodelKup4
        txtPod5.PrivFiltIme = PrivFilt.IminjaPrivil.PodelKup5
        txtPod6.PrivFiltIme = PrivFilt.IminjaPrivil.PodelKup6
        txtPod7.PrivFiltIme = PrivFilt.IminjaPrivil.PodelKup7

        txtKom.PrivFiltIme = PrivFilt.IminjaPrivil.Kto

        cPrivFilt = New PrivFilt
        cPrivFilt.RazresiPrivil(Me, AktMoznost)

    End Sub

    ''' <summary>
    ''' Opens the customer group popup. Its result arrives through VratiPodatoci.
    ''' </summary>
    Private Sub btnGrKup_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnGrKup.Click
        wPopUpKomint.Aktiviraj()
    End Sub


    ''' <summary>
    ''' Ignores the event argument and reads the popup's GrKup property instead.
    ''' </summary>
    Private Sub wPopUpKomint_VratiPodatoci(ByVal Grkup As String) Handles wPopUpKomint.VratiPodatoci
        GrKupObj = wPopUpKomint.GrKup
    End Sub

    Private Sub btnGrArt_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnGrArt.Click
        wPopUpArt.Aktiviraj()
    End Sub

    ''' <summary>
    ''' Reads the popup's GrArt property. The event argument is not used.
    ''' </summary>
    Private Sub wPopUpArt_VratiPodatoci(ByVal Grkup As String) Handles wPopUpArt.VratiPodatoci
        GrArt = wPopUpArt.GrArt
    End Sub

    ''' <summary>
    ''' A chosen salesman clears the salesman group, so only one reaches DailyTracking.
    ''' </summary>
    Private Sub txtPat_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPat.Validated
        If Not txtPat.Text = "" Then
            txtGrPat.Text = ""
        End If
    End Sub


    ''' <summary>
    ''' A chosen salesman group clears the single salesman.
    ''' </summary>
    Private Sub txtGrPat_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtGrPat.Validated
        If Not txtGrPat.Text = "" Then
            txtPat.Text = ""
        End If
    End Sub

    ''' <summary>
    ''' Must be set before ImeInterno is used for its value to appear in the returned key.
    ''' </summary>
    Public Property KojTopList() As String
        Get
            Return sKojTop
        End Get
        Set(ByVal value As String)
            sKojTop = value
        End Set
    End Property

End Class

' Builds a filter screen for a sales report and, on request, packs every filter value into one
' call to IzvKomerc.ProdPoGodMesPatKom. NacrtajEkran lays the controls out on tabs and panels.
' DrugoLoad then fills the lists and sets the defaults. IzvrsiPrikaz reads the controls, requires
' exactly one checked measure, resolves the organisational unit and the Patnici selections, and
' builds a grouping order string. Validated handlers keep the single-code, group-code and
' checked-list inputs mutually exclusive. KoiPrik carries the checked measure codes from the main
' tab's Leave event to its next Paint, and the two pop-ups fill GrKupObj and GrArt through their
' return events.
#Region " Imports "

Imports System.Drawing
Imports System.Windows.Forms
Imports WTrgP.PrivFilt

#End Region

Partial Public Class PodgProdPoGodMesPatKup
    Inherits PodgOpst

    ''' <summary>
    ''' Hands an empty string, AktMoznost and True to the PodgOpst constructor, then builds the
    ''' designer part. PostaviPrivFilt later reads AktMoznost again when it resolves privileges.
    ''' </summary>
    Public Sub New(ByVal AktMoznost As String)

        MyBase.New("", AktMoznost, True)

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

#Region " Objaveni se "

#Region " Opsti promenlivi "

    ''' <summary>
    ''' One error provider is shared by the StrTextBox fields, the Drugo code fields and the
    ''' division field. NacrtajEkran binds it to this form through ContainerControl.
    ''' </summary>
    Private GreskaProv As New ErrorProvider
    Private cPrivFilt As PrivFilt
    ''' <summary>
    ''' The comma-separated TipDokProd parameter is split into separate codes, for example "A,B"
    ''' becomes {"A","B"}. DrugoLoad checks the matching document types from these codes.
    ''' </summary>
    Private sTipDokProd() As String = Split(TekParam.TipDokProd, ",")
    ''' <summary>
    ''' Together with MeniPC, this decides whether the "V" measure is offered. It is left out only
    ''' when PrikVredn is "N" and MeniPC is "WRG".
    ''' </summary>
    Private PrikVredn As String = Zemi.PrikVredn
    Private MeniPC As String = Zemi.MeniOznPC
    Private PocnuvaSo As String = TekParam.ZemiStr("PodgPocnuvaSo").Trim()
#End Region

#Region " Objaveni kontroli "

#Region " VidPresmetka "

    ''' <summary>
    ''' These tab pages are filled in NacrtajEkran. MojTabOsnoven also handles Leave and Paint so
    ''' that the measure checks can be saved and restored.
    ''' </summary>
    Private WithEvents MojTabOsnoven As New OpstEdenTabPage("", TipoviEkrani.Podg)
    Private WithEvents MojTabVtor As New OpstEdenTabPage("", TipoviEkrani.Podg)
    Private WithEvents MojTabPodelba As New OpstEdenTabPage("", TipoviEkrani.Podg)
    Private WithEvents MojTabPodArt As New OpstEdenTabPage("", TipoviEkrani.Podg)
    Private WithEvents MojTabDok As New OpstEdenTabPage("", TipoviEkrani.Podg)
    Private WithEvents MojTabBrAkt As New OpstEdenTabPage("", TipoviEkrani.Podg)

    Private lblOrgEd As New Label
    Private lblImeOrgEd As New Label
    ''' <summary>
    ''' A single organisational unit code. When it is filled and validated, it clears the group code
    ''' and unchecks lstOrgEd, and IzvrsiPrikaz gives it priority over both.
    ''' </summary>
    Private WithEvents txtOrgEd As New TugaSifra("OrgEd", 6, lblImeOrgEd, Nothing)

    Private lblGOrgEd As New Label
    Private lblGImeOrgEd As New Label
    ''' <summary>
    ''' A group of organisational units. IzvrsiPrikaz expands it into a list of units through
    ''' BazaGrOrg, but only when txtOrgEd is blank.
    ''' </summary>
    Private WithEvents txtGOrgEd As New TugaSifra("GrOrg", 6, lblGImeOrgEd, True, Nothing)

    Private lblLstOE As New Label
    Private WithEvents lstOrgEd As New OpstChkListBox

    Private lblPat As New Label
    Private lblImePat As New Label
    ''' <summary>
    ''' A single code from the Patnici catalogue. It is mutually exclusive with txtGrPat and lstPat
    ''' through their Validated handlers.
    ''' </summary>
    Private WithEvents txtPat As New TugaSifra("Patnici", 3, lblImePat, Nothing)

    Private lblLstPat As New Label
    Private WithEvents lstPat As New OpstChkListBox

    Private lblIstTek As New Label
    ''' <summary>
    ''' DrugoLoad sets this one-character field to "I", and its text goes unchanged to the report
    ''' call.
    ''' </summary>
    Private WithEvents txtIstTek As New StrTextBox(1, "TI", False, GreskaProv)
    Private lblOpisIstTek As New Label

    Private lblGrPat As New Label
    Private lblImeGrPat As New Label
    Private WithEvents txtGrPat As New TugaSifra("GrPat", 6, lblImeGrPat, Nothing)

    Private lblGradovi As New Label
    Private lstGradovi As New OpstChkListBox

    Private lblOd As New Label
    Private lblDo As New Label

    ''' <summary>
    ''' DrugoLoad defaults txtOd to PrvDatumGod(Now). Both dates reach the report as
    ''' Convert.ToString of their Value.
    ''' </summary>
    Private WithEvents txtOd As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private WithEvents txtDo As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)

    Private lblTipKup As New Label
    Private WithEvents lstTipKup As New OpstChkListBox

    Private lblSifTip As New Label
    ''' <summary>
    ''' The trimmed SelektiranaSifra of this combo goes straight to the report call, and so does
    ''' lstVidProdObj's below.
    ''' </summary>
    Private WithEvents lstSifTip As New OpstTugaComboBox("TipKomint", True, OpstSifrovnik.KakovSifrovnikString.SifraPaIme, False)

    Private lblVidProdObj As New Label
    Private WithEvents lstVidProdObj As New OpstTugaComboBox("VidProdObj", True, OpstSifrovnik.KakovSifrovnikString.SifraPaIme, False)

    ''' <summary>
    ''' Selects the KomintObjekt value sent to the report. optKup is checked in DrugoLoad, so
    ''' Komintent is the default.
    ''' </summary>
    Private optKup As New OpstRadioButton
    Private optObj As New OpstRadioButton
    Private lblKupObj As New Label

#End Region

#Region " VidArtikl "

    Private lblArt As New Label
    Private lblImeArt As New Label
    ''' <summary>
    ''' The article range bounds, txtArtOd and txtArtDo, are passed as raw text with no check that
    ''' the start is not past the end.
    ''' </summary>
    Private WithEvents txtArtOd As New TugaSifra("KatArt", 6, lblImeArt, Nothing)

    Private lblArtDo As New Label
    Private lblImeArtDo As New Label
    Private WithEvents txtArtDo As New TugaSifra("KatArt", 6, lblImeArtDo, Nothing)

    Private lblKom As New Label
    Private lblImeKom As New Label
    Private WithEvents txtKom As New TugaSifra("Komint", 6, lblImeKom, Nothing)


    Private lblGr As New Label
    Private lblImeGr As New Label
    Private WithEvents txtGr As New TugaSifra("Grupi", 3, lblImeGr, Nothing)

    Private lblPodg As New Label
    Private lblImePodg As New Label
    Private WithEvents txtPodg As New TugaSifra("Podgrupi", 6, lblImePodg, Nothing)

    Private lblLok As New Label
    Private WithEvents txtLok As New OpstTextBox

    Private lblSifra As New Label
    Private lblImeSifra As New Label
    Private lblImeSifraOd As New Label

    ''' <summary>
    ''' A Komint code range. NacrtajEkran puts lblImeSifraOd on its own row under the pair, and
    ''' DrugoLoad aligns it with lblSifra.
    ''' </summary>
    Private WithEvents txtSifraOd As New TugaSifra("Komint", 6, lblImeSifraOd, Nothing)
    Private WithEvents txtSifraDo As New TugaSifra("Komint", 6, lblImeSifra, Nothing)

    Private lblBrands As New Label
    Private lblImeBrand As New Label
    Private WithEvents txtBrandOd As New TugaSifra("DrgPodel", 4, lblImeBrand, Nothing, True)

    Private lblPod1 As New Label
    Private lblImePod1 As New Label
    ''' <summary>
    ''' Each txtPodN code field is paired with chKPodN. Proveri shows the checkbox only while the
    ''' code field holds non-blank text.
    ''' </summary>
    Private WithEvents txtPod1 As New TugaSifra("KDrugo1", 4, lblImePod1, Nothing, True)

    Private lblPod2 As New Label
    Private lblImePod2 As New Label
    Private WithEvents txtPod2 As New TugaSifra("KDrugo2", 4, lblImePod2, Nothing, True)

    Private lblPod3 As New Label
    Private lblImePod3 As New Label
    Private WithEvents txtPod3 As New TugaSifra("KDrugo3", 4, lblImePod3, Nothing, True)

    Private lblPod4 As New Label
    Private lblImePod4 As New Label
    Private WithEvents txtPod4 As New TugaSifra("KDrugo4", 4, lblImePod4, Nothing, True)

    Private lblPod5 As New Label
    Private lblImePod5 As New Label
    Private WithEvents txtPod5 As New TugaSifra("KDrugo5", 4, lblImePod5, Nothing, True)

    Private lblPod6 As New Label
    Private lblImePod6 As New Label
    Private WithEvents txtPod6 As New TugaSifra("KDrugo6", 4, lblImePod6, Nothing, True)

    Private lblPod7 As New Label
    Private lblImePod7 As New Label
    Private WithEvents txtPod7 As New TugaSifra("KDrugo7", 4, lblImePod7, Nothing, True)

    Private lblChPod1 As New Label
    ''' <summary>
    ''' A checked chKPodN becomes DaNe.Da for PodKomintN in IzvrsiPrikaz. An unchecked or hidden one
    ''' stays DaNe.Ne.
    ''' </summary>
    Private WithEvents chKPod1 As New OpstCheckBox

    Private lblChPod2 As New Label
    Private WithEvents chKPod2 As New OpstCheckBox

    Private lblChPod3 As New Label
    Private WithEvents chKPod3 As New OpstCheckBox

    Private lblChPod4 As New Label
    Private WithEvents chKPod4 As New OpstCheckBox

    Private lblChPod5 As New Label
    Private WithEvents chKPod5 As New OpstCheckBox

    Private lblChPod6 As New Label
    Private WithEvents chKPod6 As New OpstCheckBox

    Private lblChPod7 As New Label
    Private WithEvents chKPod7 As New OpstCheckBox

    Private lblNivo As New Label
    Private lblImeNivo As New Label
    Private WithEvents txtNivo As New TugaSifra("Nivo", 6, lblImeNivo, True, Nothing)


#End Region

#Region " DrugiParam "
    Private lblReg As New Label
    Private lstReg As New OpstChkListBox
    Private lblTipDokProd As New Label
    Private lstTipDokProd As New OpstChkListBox
    Private lblPrikazi As New Label
    Private lstPrikazi As New OpstChkListBox
    Private lblImeDr1 As New Label
    Private lblImeDr2 As New Label
    Private lblImeDr3 As New Label
    Private lblImeDr4 As New Label
    Private lblImeDr5 As New Label
    Private lblImeDr6 As New Label
    Private lblImeDr7 As New Label

    Private lblDr1 As New Label
    Private lblDr2 As New Label
    Private lblDr3 As New Label
    Private lblDr4 As New Label
    Private lblDr5 As New Label
    Private lblDr6 As New Label
    Private lblDr7 As New Label
    ''' <summary>
    ''' Each field is tagged in PostaviPrivFilt with the matching PodelArt privilege name before
    ''' privileges are resolved.
    ''' </summary>
    Private WithEvents txtDrugo1 As New TugaSifra("Drugo1", 4, lblImeDr1, GreskaProv, True)
    Private WithEvents txtDrugo2 As New TugaSifra("Drugo2", 4, lblImeDr2, GreskaProv, True)
    Private WithEvents txtDrugo3 As New TugaSifra("Drugo3", 4, lblImeDr3, GreskaProv, True)
    Private WithEvents txtDrugo4 As New TugaSifra("Drugo4", 4, lblImeDr4, GreskaProv, True)
    Private WithEvents txtDrugo5 As New TugaSifra("Drugo5", 4, lblImeDr5, GreskaProv, True)
    Private WithEvents txtDrugo6 As New TugaSifra("Drugo6", 4, lblImeDr6, GreskaProv, True)
    Private WithEvents txtDrugo7 As New TugaSifra("Drugo7", 4, lblImeDr7, GreskaProv, True)
#End Region

#Region " groupBoxovi "
    Private grboxKupObj As New GroupBox
    Private grboxSelect As New GroupBox
    Private grboxPodKom As New GroupBox
    Private grboxPrik As New GroupBox
    Private grboxPat As New GroupBox
    Private grboxPodArt As New GroupBox
#End Region

#Region " za estraGrupiranje "

    Private ZapamtiCek() As String

    ' Podatokot koj pri druga promena go ostanuva ist
    Private KoiPrik As String
#End Region

#Region " Ostanati textBoxovi "
    Private lblDivizija As New Label
    Private lblImeDivizija As New Label
    Private WithEvents txtDivizija As New TugaSifra("Divizii", 4, lblImeDivizija, GreskaProv)

#End Region

#End Region

#Region " groupBoxoviParam "

    ''' <summary>
    ''' Only the value "D" makes DodajPanelGrKupArt add the grouping button panel.
    ''' </summary>
    Private PrikGrKup As String = TekParam.ZemiStr("PrikgrKup").Trim()
    Private GrKupObj As String
    Private lblGrKup As New Label
    Private WithEvents btnGrKup As New Button
    ''' <summary>
    ''' The return events copy each pop-up's chosen value into GrKupObj or GrArt. The report call
    ''' then passes those fields as they are, which is Nothing if the pop-up never returned.
    ''' </summary>
    Private WithEvents wPopUpKomint As New NasPanelPopUpGrKomObj(5, 100, Nothing, Nothing, True, "M")
    Private GrArt As String
    Private lblGrArt As New Label
    Private WithEvents btnGrArt As New Button
    Private WithEvents wPopUpArt As New NasPanelPopUpGrArt(5, 100, Nothing, Nothing, True)
    Private lblParalBaza As New Label
    Private WithEvents txtParalBaza As New OpstTextBox

    Private WithEvents lblRPat As New Label
    Private WithEvents lblRKomint As New Label
    Private WithEvents lblRGrKup As New Label
    Private WithEvents lblRBrend As New Label
    ''' <summary>
    ''' These four one-character fields set the grouping order. DrugoLoad defaults them to 1 to 4,
    ''' and IzvrsiPrikaz turns them into RedosledGr.
    ''' </summary>
    Private WithEvents txtRPat As New StrTextBox(1, "1234", False, GreskaProv)
    Private WithEvents txtRKomint As New StrTextBox(1, "1234", False, GreskaProv)
    Private WithEvents txtRGrKup As New StrTextBox(1, "1234", False, GreskaProv)
    Private WithEvents txtRBrend As New StrTextBox(1, "1234", False, GreskaProv)
    Private grboxRedosled As New GroupBox
    Private pnlGrArtKup As New Panel
#End Region

#End Region

#Region " Opsti Metodi "

    Protected Overrides Function ImeIzvestaj() As String

    End Function

    ''' <summary>
    ''' Prefixes a fixed suffix with ImeNaUserot, so the result differs per user. For example, "U1"
    ''' gives "U1ProdPoGodMesPatKup".
    ''' </summary>
    Protected Overrides Function ImeInterno() As String
        Return ImeNaUserot & "ProdPoGodMesPatKup"
    End Function

    ''' <summary>
    ''' Builds the screen with the base helpers. NovContainer picks the target, and every NovGroup
    ''' or NovBezGroup is closed before the next one opens. The left panel gets a fixed 390-wide tab
    ''' control with five tabs. The right panel gets the Patnici group, the customer/object radio
    ''' group and the organisational unit and customer-range fields. DefContainer finishes the
    ''' layout.
    ''' </summary>
    Protected Overrides Sub NacrtajEkran()
        ' The error provider must know its container form before it can show error marks next to
        ' this form's fields.
        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("meni-toplist", 550, TekProm.fontTekNum, 9, 880)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)

        NovContainer(pnlLev)
        NovTabCelFixSir(MojTabCel, 390, 421, 0)
        NovTabEden("prazen", MojTabOsnoven, MojTabCel)
        NovContainer(MojTabOsnoven)

        NovGroup(grboxSelect, MojTabOsnoven, "prazen")
        DodPoleOpis("p-OE", 6, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)
        DodPoleOpis("p-gr_orged", 6, lblGOrgEd, txtGOrgEd, lblGImeOrgEd, 10)

        DodPole("m-datdok", 8, lblOd, txtOd)
        ' txtDo goes to the right of txtOd and reuses lblOd, so one caption covers the whole date
        ' range.
        DodPoleDesnoTxt(1, 8, lblOd, txtDo)
        ZavrsiGroup(390)

        NovGroup(grboxPrik, MojTabOsnoven, "prazen")

        DodPole("p-prik", 16, lblPrikazi, lstPrikazi)
        ' Leaves extra vertical room below the measure list, whose height PopolniLista later
        ' raises by 80.
        NadoluTekMe(2.4)
        ZavrsiGroup(390)

        NovTabEden("p-pod_kom", MojTabPodelba, MojTabCel)
        NovContainer(MojTabPodelba)

        NovBezGroup()

        ' NajdiOpcImeMaska supplies the captions, so the seven division labels follow the
        ' configured names. Each code field is followed by its hidden check box.
        DodPoleOpisMe(NajdiOpcImeMaska("meni-kdr1"), 4, lblPod1, txtPod1, lblImePod1, 10)
        DodPoleMe("prazen", 15, lblChPod1, chKPod1)
        DodPoleOpisMe(NajdiOpcImeMaska("meni-kdr2"), 4, lblPod2, txtPod2, lblImePod2, 10)
        DodPoleMe("prazen", 15, lblChPod2, chKPod2)
        DodPoleOpisMe(NajdiOpcImeMaska("meni-kdr3"), 4, lblPod3, txtPod3, lblImePod3, 10)
        DodPoleMe("prazen", 15, lblChPod3, chKPod3)
        DodPoleOpisMe(NajdiOpcImeMaska("podelba4"), 4, lblPod4, txtPod4, lblImePod4, 10)
        DodPoleMe("prazen", 15, lblChPod4, chKPod4)
        DodPoleOpisMe(NajdiOpcImeMaska("podelba5"), 4, lblPod5, txtPod5, lblImePod5, 10)
        DodPoleMe("prazen", 15, lblChPod5, chKPod5)
        DodPoleOpisMe(NajdiOpcImeMaska("podelba6"), 4, lblPod6, txtPod6, lblImePod6, 10)
        DodPoleMe("prazen", 15, lblChPod6, chKPod6)
        DodPoleOpisMe(NajdiOpcImeMaska("podelba7"), 4, lblPod7, txtPod7, lblImePod7, 10)
        DodPoleMe("prazen", 15, lblChPod7, chKPod7)

        ZavrsiNovBezGroup()

        NovTabEden("p-pod_art", MojTabPodArt, MojTabCel)

        NovContainer(MojTabPodArt)
        NovGroup(grboxPodArt, MojTabPodArt, "prazen")
        DodPoleOpis(NajdiOpcImeMaska("p-pod_art1"), 4, lblDr1, txtDrugo1, lblImeDr1, 15)
        DodPoleOpis(NajdiOpcImeMaska("p-pod_art2"), 4, lblDr2, txtDrugo2, lblImeDr2, 15)
        DodPoleOpis(NajdiOpcImeMaska("p-pod_art3"), 4, lblDr3, txtDrugo3, lblImeDr3, 15)
        DodPoleOpis(NajdiOpcImeMaska("p-pod_art4"), 4, lblDr4, txtDrugo4, lblImeDr4, 15)
        DodPoleOpis(NajdiOpcImeMaska("p-pod_art5"), 4, lblDr5, txtDrugo5, lblImeDr5, 15)
        DodPoleOpis(NajdiOpcImeMaska("p-pod_art6"), 4, lblDr6, txtDrugo6, lblImeDr6, 15)
        DodPoleOpis(NajdiOpcImeMaska("p-pod_art7"), 4, lblDr7, txtDrugo7, lblImeDr7, 15)
        ZavrsiGroup(390)

        ' MojTabVtor and MojTabDok are both created with the caption key "p-dr_filtri".
        NovTabEden("p-dr_filtri", MojTabVtor, MojTabCel)

        NovContainer(MojTabVtor)

        NovBezGroup()
        DodPoleOpisMe("p-art_od", 6, lblArt, txtArtOd, lblImeArt, 15)
        DodPoleOpisMe("p-art_do", 6, lblArtDo, txtArtDo, lblImeArtDo, 15)
        DodPoleOpisMe("m-nivo", 6, lblNivo, txtNivo, lblImeNivo, 10)
        DodPoleOpisMe(NajdiOpcImeMaska("p-komint_kto"), 6, lblKom, txtKom, lblImeKom, 10)
        DodPoleOpisMe("Grupa", 6, lblGr, txtGr, lblImeGr, 10)
        DodPoleOpisMe(NajdiOpcImeMaska("Podgrupa"), 6, lblPodg, txtPodg, lblImePodg, 10)
        DodPoleMe("Lokacija", 10, lblLok, txtLok)
        DodPoleOpisMe(NajdiOpcImeMaska("brand"), 4, lblBrands, txtBrandOd, lblImeBrand, 10)
        DodPoleMe(NajdiOpcImeMaska("p-tip_kup"), 10, lblTipKup, lstTipKup)
        ZavrsiNovBezGroup()

        NovTabEden("p-dr_filtri", MojTabDok, MojTabCel)

        NovContainer(MojTabDok)

        NovBezGroup()
        ' The document-type list is 16 wide and DrugoLoad makes it 150 high, which is why the
        ' cursor moves down 4.6 before the region list.
        DodPoleMe("meni-TD", 16, lblTipDokProd, lstTipDokProd)
        NadoluTekMe(4.6)
        DodPoleMe("m-region", 12, lblReg, lstReg)
        NadoluTekMe(1.2)
        DodPoleMe(NajdiOpcImeMaska("p-grad"), 10, lblGradovi, lstGradovi)
        NadoluTekMe(1.2)
        DodPoleMe(NajdiOpcImeMaska("p-TipKom"), 18, lblSifTip, lstSifTip)
        DodPoleMe(NajdiOpcImeMaska("m-vidprodobj"), 18, lblVidProdObj, lstVidProdObj)
        DodPoleOpisMe(NajdiOpcImeMaska("p-divizija"), 3, lblDivizija, txtDivizija, lblImeDivizija, 20)

        ZavrsiNovBezGroup()

        NovContainer(pnlDesen)
        NovGroup(grboxPat, pnlDesen, "prazen")
        DodPoleOpis(NajdiOpcImeMaska("p-gr_pat"), 5, lblGrPat, txtGrPat, lblImeGrPat, 10)
        DodPoleOpis(NajdiOpcImeMaska("p-komerc"), 5, lblPat, txtPat, lblImePat, 10)
        DodPoleOpis("prazen", 2, lblIstTek, txtIstTek, lblOpisIstTek, 10)
        DodPole("p-po_izbor", 10, lblLstPat, lstPat)
        NadoluTekMe(3)
        ZavrsiGroup(390)

        ' Groups the two radio buttons so only one of optKup and optObj can be checked at a time.
        NovGroupRadio(grboxKupObj, pnlDesen, "prazen")
        DodPoleRadio("m-kupuvac", optKup)
        DodPoleRadio("m-obj", optObj)
        ZavrsiGroupRadio(150)

        NovBezGroup()
        DodPoleMe("p-OE", 10, lblLstOE, lstOrgEd)
        NadoluTekMe(1.3)
        DodPoleMe("meni-komint", 6, lblSifra, txtSifraOd)
        DodPoleMeDesnoTxt(1, 6, lblSifra, txtSifraDo)
        ' lblImeSifraOd is passed as both the caption and the control, so the name label takes a
        ' row of its own under the code range.
        DodPoleMe("prazen", 30, lblImeSifraOd, lblImeSifraOd)
        ' Shows the PrethBaza parameter. DrugoLoad makes it read-only, so the user cannot change
        ' the value sent as ParalBaza.
        DodPoleMe("p-par_baza", 12, lblParalBaza, txtParalBaza)
        ZavrsiNovBezGroup()

        DefContainer()
    End Sub

    ''' <summary>
    ''' Adds nothing unless PrikGrKup is "D". Otherwise it builds a small panel with the
    ''' article-group and customer-group buttons, which open the pop-ups, and adds it to pnlLev.
    ''' </summary>
    Private Sub DodajPanelGrKupArt()
        If PrikGrKup = "D" Then
            With btnGrArt
                .Size = New Size(80, 35)
                .Location = New Point(4, 40)
                .Text = resTek.GetStrRob("m-grart")
            End With

            With btnGrKup
                .Size = New Size(80, 33)
                .Location = New Point(3, 5)
                .Text = resTek.GetStrRob("p-gr_Diviz")
            End With

            With pnlGrArtKup
                .Size = New Size(130, 70)
                ' The panel sits 10 to the right of grpKadePrikazi and 10 below its top. For
                ' example, Left 10, Width 300 and Top 50 give the point (320, 60).
                .Location = New Point(grpKadePrikazi.Left + grpKadePrikazi.Width + 10, grpKadePrikazi.Top + 10)
                .Controls.AddRange(New Control() {btnGrArt, btnGrKup})
                .BackColor = Color.FromArgb(214, 214, 231)
            End With

            pnlLev.Controls.AddRange(New Control() {pnlGrArtKup})
        End If
    End Sub

    ''' <summary>
    ''' Sets defaults and fills the lists after the layout exists. The document types must be loaded
    ''' before CekirajOdLista can check them, and the PrivFiltIme tags must be set inside
    ''' PostaviPrivFilt before RazresiPrivil runs.
    ''' </summary>
    Protected Overrides Sub DrugoLoad()
        Me.ActiveControl = txtOrgEd
        optKup.Checked = True
        txtOd.Value = PrvDatumGod(Now)

        txtOd.Value = PrvDatumGod(Now)

        lstOrgEd.Height = 60
        lstOrgEd.Width = 200
        ' Each PopolniLista call takes a catalogue key and fills the checked list from it. Width
        ' and height are set first so every list gets the same 200-wide box.
        lstOrgEd.PopolniLista("OrgEd")

        With lstPat
            .Height = 120
            .Width = 200
            .PopolniLista("Patnici")
        End With

        lstGradovi.Height = 60
        lstGradovi.Width = 200
        lstGradovi.PopolniLista("Grad")

        lblImeSifraOd.Left = lblSifra.Left

        With lstReg
            .Height = 60
            .Width = 200
            .PopolniLista("Gregion")
        End With

        IminjataPostavi()

        grboxPrik.Top -= 5
        With lstTipDokProd
            ' Loads the document types from the stored procedure sp_PodigniMatTipDok with sifra_za
            ' as the value and "1" as the argument. The codes from TipDokProd are then
            ' pre-checked.
            .PopolLstOdProcedura("sp_PodigniMatTipDok", "sifra_za", "1")
            .CekirajOdLista(sTipDokProd)
        End With
        With lstTipDokProd
            .Height = 150
            .Width = 200
        End With
        ' Nudges the group boxes upward after layout, by 15 and 20 for grboxPodKom and grboxPodArt
        ' and by 5 for grboxPrik above.
        grboxPodKom.Top -= 15
        grboxPodArt.Top -= 20

        txtIstTek.Text = "I"
        lblOpisIstTek.Text = resTek.GetStrRob("p-ist_tek")

        chKPod1.Text = resTek.GetStrRob("p-kontra")
        chKPod2.Text = resTek.GetStrRob("p-kontra")
        chKPod3.Text = resTek.GetStrRob("p-kontra")
        chKPod4.Text = resTek.GetStrRob("p-kontra")
        chKPod5.Text = resTek.GetStrRob("p-kontra")
        chKPod6.Text = resTek.GetStrRob("p-kontra")
        chKPod7.Text = resTek.GetStrRob("p-kontra")

        ' Every division checkbox starts hidden and appears only when Proveri sees text in its
        ' code field.
        chKPod1.Visible = False
        chKPod2.Visible = False
        chKPod3.Visible = False
        chKPod4.Visible = False
        chKPod5.Visible = False
        chKPod6.Visible = False
        chKPod7.Visible = False

        With lstTipKup
            .Height = 100
            .Width = 200
            .PopolniLista("Gtipkup")
        End With

        ' Fills the measure list. Its item order sets the indices that MojTabOsnoven_Paint uses.
        PopolniLista()

        PostaviPrivFilt()

        'stavam grupiranje - avgust 2012
        DodajPanelGrKupArt()
        'END
        pnlGrArtKup.BackColor = Color.FromArgb(204, 232, 214)

        txtParalBaza.Text = TekParam.ZemiStr("PrethBaza")
        txtParalBaza.ReadOnly = True
        txtParalBaza.Font = New Font("Tahoma", 9)

        ' With these defaults, IzvrsiPrikaz builds RedosledGr as "PKGB".
        txtRPat.Text = "1"
        txtRKomint.Text = "2"
        txtRGrKup.Text = "3"
        txtRBrend.Text = "4"
    End Sub

#Region " PopolniListaPrikazi "

    ''' <summary>
    ''' Builds the measure choices as ArrListBox items of caption plus a single-letter code and
    ''' binds them through getIme and getKod. There are nine items, or eight when "V" is left out.
    ''' </summary>
    Private Sub PopolniLista()
        Dim ALarr As New ArrayList
        With ALarr
            .Add(New ArrListBox(resTek.GetStrRob("p-kolicina"), "K"))
            .Add(New ArrListBox(resTek.GetStrRob("p-ssu"), "S"))
            ' By De Morgan, "V" is dropped only when both tests fail. For example, PrikVredn "N"
            ' with MeniPC "XYZ" still adds "V", but "N" with "WRG" leaves it out.
            If PrikVredn <> "N" OrElse MeniPC <> "WRG" Then
                .Add(New ArrListBox(resTek.GetStrRob("sto"), "V"))
            End If
            .Add(New ArrListBox(resTek.GetStrRob("mp-bruto"), "B"))
            .Add(New ArrListBox(resTek.GetStrRob("mp-neto"), "T"))
            .Add(New ArrListBox(resTek.GetStrRob("m-litri"), "L"))
            .Add(New ArrListBox(resTek.GetStrRob("broj-objekti"), "O"))
            .Add(New ArrListBox(resTek.GetStrRob("mes-poseti"), "F"))
            .Add(New ArrListBox(resTek.GetStrRob("vredn-poseta"), "P"))
        End With
        With lstPrikazi
            .DataSource = ALarr
            .DisplayMember = "getIme"
            .ValueMember = "getKod"
            .Height += 80
        End With
    End Sub

#End Region

    ''' <summary>
    ''' Puts the default brand code into txtBrandOd through the base helper PostaviDefSifBrand.
    ''' </summary>
    Protected Overrides Sub DrugoLoadPoUserPref()
        PostaviDefSifBrand(txtBrandOd)
    End Sub

    ''' <summary>
    ''' Gives the filter controls fixed, distinct Name values with short prefixes: "t" for code and
    ''' text fields, "o" for the radio buttons and "dt" for the dates.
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
        txtSifraOd.Name = "tSifraOd"
        txtSifraDo.Name = "tSifraDo"
        txtPod1.Name = "tPod1"
        txtPod2.Name = "tPod2"
        txtPod3.Name = "tPod3"
        txtPod4.Name = "tPod4"
        txtPod5.Name = "tPod5"
        txtPod6.Name = "tPod6"
        txtPod7.Name = "tPod7"
        txtNivo.Name = "tNivo"
        optKup.Name = "oKup"
        optObj.Name = "oObj"
        txtPat.Name = "tPat"
        txtGrPat.Name = "tGrPat"
        txtIstTek.Name = "tIstTek"
        txtOd.Name = "dtOd"
        txtDo.Name = "dtDo"
        txtDrugo1.Name = "tDrugo1"
        txtDrugo2.Name = "tDrugo2"
        txtDrugo3.Name = "tDrugo3"
        txtDrugo4.Name = "tDrugo4"
        txtDrugo5.Name = "tDrugo5"
        txtDrugo6.Name = "tDrugo6"
        txtDrugo7.Name = "tDrugo7"
        txtDivizija.Name = "tDivizija"

        txtRPat.Name = "tRPat"
        txtRKomint.Name = "tRKomint"
        txtRGrKup.Name = "tRGrKup"
        txtRBrend.Name = "tRBrend"
    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        ' Returns the base height enlarged by the factor 2.9 through ZgolemenaVisina.
        Return ZgolemenaVisina(2.9)
    End Function

    Protected Overrides Sub NaknPoPotv()
        ' Moves focus back to the first filter field, the organisational unit code.
        Me.ActiveControl = txtOrgEd
    End Sub

    ''' <summary>
    ''' Collects every filter, rejects any run that does not have exactly one measure checked,
    ''' derives the grouping order, the PodKomint flags and the organisational unit and Patnici
    ''' selections, and passes them all, with "G" as the first argument, to
    ''' IzvKomerc.ProdPoGodMesPatKom.
    ''' </summary>
    Protected Overrides Sub IzvrsiPrikaz()
        ' Works only as the True value that the checkbox states and Podigni results are compared
        ' against.
        Dim Selektirano As Boolean = True

        Dim DatumOd, DatumDo As String
        DatumOd = System.Convert.ToString(txtOd.Value)
        DatumDo = System.Convert.ToString(txtDo.Value)


        Dim Grkup, NizaPat As String
        Dim VlOrgenEd As String = ""
        Dim Objekt As KomintObjekt = KomintObjekt.Komintent
        Dim PodKomint1, PodKomint2, PodKomint3, PodKomint4 As DaNe
        Dim PodKomint5, PodKomint6, PodKomint7 As DaNe
        Dim VlPatnik As String = ""
        Dim VlGrOrgED As String = ""
        ' The region, city and document-type lists each become one string of their checked codes
        ' through DajCekiraniPoNovo. A list with nothing checked goes through as whatever that
        ' method returns.
        Dim VlGradovi As String = lstGradovi.DajCekiraniPoNovo
        Dim VlReg As String = lstReg.DajCekiraniPoNovo

        Dim VlTipDok As String = lstTipDokProd.DajCekiraniPoNovo
        Dim Poeidno As New DaNe '' Kako default da bide DaNe.Ne
        Poeidno = DaNe.Ne
        Dim KolkuPrikazi As Integer
        KolkuPrikazi = lstPrikazi.KolkuImaCekirani
        Dim VlVidProdObj As String
        VlVidProdObj = lstVidProdObj.SelektiranaSifra().Trim()

        Dim Patnici As String = ""
        PodKomint1 = DaNe.Ne    'default DaNe.Ne
        PodKomint2 = DaNe.Ne    'default DaNe.Ne
        PodKomint3 = DaNe.Ne    'default DaNe.Ne
        PodKomint4 = DaNe.Ne
        PodKomint5 = DaNe.Ne
        PodKomint6 = DaNe.Ne    'default DaNe.Ne
        PodKomint7 = DaNe.Ne    'default DaNe.Ne
        Dim sTipKup As String
        ' Unlike the other lists, the customer types are read with DajCekiraniSoNavodnici.
        sTipKup = lstTipKup.DajCekiraniSoNavodnici

        Dim ParalBaza As String = txtParalBaza.Text.Trim
        Dim RedosledGr As String = ""

        ' Zero checked measures shows OdbPodatok, and two or more show OdbEdenPodatok. For
        ' example, checking K and S gives a count of 2 and ends the method before the report call.
        If KolkuPrikazi < 1 Then
            Msg.Por("OdbPodatok")
            Exit Sub
        ElseIf KolkuPrikazi > 1 Then
            Msg.Por("OdbEdenPodatok")
            Exit Sub
        End If

        ' Exactly one measure is checked at this point, so KoiPrik holds a single code such as "T"
        ' and never has a comma.
        KoiPrik = DajCekirani(lstPrikazi)

        ' Four passes build RedosledGr, one per position from 1 to 4. Each pass appends the first
        ' of Pat, Komint, GrKup and Brend holding that digit. Komint "1", Pat "2", GrKup "3" and
        ' Brend "4" give "KPGB". Pat and Komint both "1" with GrKup "3" and Brend "4" give "PGB",
        ' because the chain stops at the first match and no field holds "2".
        If txtRPat.Text = "1" Then
            RedosledGr = "P"
        ElseIf txtRKomint.Text = "1" Then
            RedosledGr = "K"
        ElseIf txtRGrKup.Text = "1" Then
            RedosledGr = "G"
        ElseIf txtRBrend.Text = "1" Then
            RedosledGr = "B"
        End If
        If txtRPat.Text = "2" Then
            RedosledGr &= "P"
        ElseIf txtRKomint.Text = "2" Then
            RedosledGr &= "K"
        ElseIf txtRGrKup.Text = "2" Then
            RedosledGr &= "G"
        ElseIf txtRBrend.Text = "2" Then
            RedosledGr &= "B"
        End If
        If txtRPat.Text = "3" Then
            RedosledGr &= "P"
        ElseIf txtRKomint.Text = "3" Then
            RedosledGr &= "K"
        ElseIf txtRGrKup.Text = "3" Then
            RedosledGr &= "G"
        ElseIf txtRBrend.Text = "3" Then
            RedosledGr &= "B"
        End If
        If txtRPat.Text = "4" Then
            RedosledGr &= "P"
        ElseIf txtRKomint.Text = "4" Then
            RedosledGr &= "K"
        ElseIf txtRGrKup.Text = "4" Then
            RedosledGr &= "G"
        ElseIf txtRBrend.Text = "4" Then
            RedosledGr &= "B"
        End If

        ' A division flag becomes Da only when its checkbox is checked. Proveri unchecks the box
        ' whenever its code field is cleared.
        If chKPod1.Checked = Selektirano Then
            PodKomint1 = DaNe.Da
        End If
        If chKPod2.Checked = Selektirano Then
            PodKomint2 = DaNe.Da
        End If
        If chKPod3.Checked = Selektirano Then
            PodKomint3 = DaNe.Da
        End If
        If chKPod4.Checked = Selektirano Then
            PodKomint4 = DaNe.Da
        End If
        If chKPod5.Checked = Selektirano Then
            PodKomint5 = DaNe.Da
        End If
        If chKPod6.Checked = Selektirano Then
            PodKomint6 = DaNe.Da
        End If
        If chKPod7.Checked = Selektirano Then
            PodKomint7 = DaNe.Da
        End If

        ' The single code goes to VlOrgenEd, while the group expansion and the checked list both
        ' go to VlGrOrgED. If BazaGrOrg fails to load the group, VlGrOrgED stays empty, and the
        ' error code in KodaNOK is not examined.
        If Not txtOrgEd.Text.Trim = "" Then
            VlOrgenEd = txtOrgEd.Text.Trim
        ElseIf Not (txtGOrgEd.Text.Trim = "") And txtOrgEd.Text.Trim = "" Then
            Dim KodaNOK As Greski
            Dim BGrEd As New BazaGrOrg
            If BGrEd.Podigni(txtGOrgEd.Text, PodigniOpcii.Postoecki, KodaNOK) = Selektirano Then
                VlGrOrgED = BGrEd.DajNizaOrgEd
            End If
        Else
            VlGrOrgED = lstOrgEd.DajCekiraniPoNovo
        End If

        ' Uses the same priority for Patnici: single code first, then the group expanded by
        ' BazaGrPat, then the checked list. All three end in VlPatnik, which stays "" if the group
        ' cannot be loaded.
        If txtPat.Text <> "" Then
            VlPatnik = txtPat.Text
        ElseIf Not (txtGrPat.Text = "") And txtPat.Text = "" Then
            Dim KodaNOK As Greski
            Dim BGrPat As New BazaGrPat
            If BGrPat.Podigni(txtGrPat.Text, PodigniOpcii.Postoecki, KodaNOK) = Selektirano Then
                VlPatnik = BGrPat.DajNizaPatnici
            End If
        Else
            VlPatnik = lstPat.DajCekiraniPoNovo
        End If

        If optObj.Checked = True Then Objekt = KomintObjekt.Objekt

        ' A non-empty database name gets a trailing comma, so "B2" becomes "B2,". An empty field
        ' stays "".
        If ParalBaza <> "" Then ParalBaza &= ","

        ' GrKupObj and GrArt hold whatever the pop-ups last returned. ParalBaza comes from the
        ' read-only field, and KoiPrik and RedosledGr are the values built above.
        IzvKomerc.ProdPoGodMesPatKom("G", VlOrgenEd, VlGrOrgED, DatumOd, DatumDo, _
        txtArtOd.Text, txtArtDo.Text, txtSifraOd.Text, txtSifraDo.Text, _
        txtKom.Text, txtGr.Text, txtPodg.Text, txtLok.Text.Trim, sTipKup, _
        Objekt, txtBrandOd.Text, txtPod1.Text, txtPod2.Text, txtPod3.Text, _
        txtPod4.Text, txtPod5.Text, txtPod6.Text, txtPod7.Text, _
        lstSifTip.SelektiranaSifra().Trim(), VlReg, VlGradovi, VlTipDok, VlPatnik, _
        txtDrugo1.Text, txtDrugo2.Text, txtDrugo3.Text, txtDrugo4.Text, _
        txtDrugo5.Text, txtDrugo6.Text, txtDrugo7.Text, VlVidProdObj, txtIstTek.Text, _
        PodKomint1, PodKomint2, PodKomint3, PodKomint4, PodKomint5, PodKomint6, _
        PodKomint7, txtDivizija.Text, GrKupObj, GrArt, txtNivo.Text, ParalBaza, KoiPrik, RedosledGr)

    End Sub

#End Region

#Region " Med objektni Metodi "

#Region " ProveriKomentiGroup "

    ''' <summary>
    ''' Filling a single unit code clears the group code and unchecks the list. The next two
    ''' handlers do the same for the other inputs, so at most one of the three sources stays filled
    ''' after validation.
    ''' </summary>
    Private Sub txtOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOrgEd.Validated
        If Not txtOrgEd.Text.Trim = "" Then
            txtGOrgEd.Text = ""
            lstOrgEd.Decekiraj()
        End If
    End Sub

    Private Sub txtGOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtGOrgEd.Validated
        If Not txtGOrgEd.Text.Trim = "" Then
            txtOrgEd.Text = ""
            lstOrgEd.Decekiraj()
        End If
    End Sub

    ''' <summary>
    ''' Runs only when something is checked. It then empties both code fields so the checked list
    ''' becomes the source used.
    ''' </summary>
    Private Sub lstOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstOrgEd.Validated
        If lstOrgEd.DaliECekirano = True Then
            txtOrgEd.Text = ""
            txtGOrgEd.Text = ""
        End If
    End Sub

    ''' <summary>
    ''' The Patnici inputs get the same three-way exclusion. A non-empty single code clears the
    ''' group code and unchecks the list.
    ''' </summary>
    Private Sub txtPat_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPat.Validated
        If Not txtPat.Text = "" Then
            lstPat.Decekiraj()
            txtGrPat.Text = ""
        End If
    End Sub

    Private Sub lstPat_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstPat.Validated
        If lstPat.DaliECekirano = True Then
            txtPat.Text = ""
            txtGrPat.Text = ""
        End If
    End Sub

    ''' <summary>
    ''' A group code clears the single code and unchecks the list, so the next run expands the group
    ''' through BazaGrPat.
    ''' </summary>
    Private Sub txtGrPat_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtGrPat.Validated
        If Not txtGrPat.Text = "" Then
            lstPat.Decekiraj()
            txtPat.Text = ""
        End If
    End Sub

#End Region

    ''' <summary>
    ''' Selects each checked item in turn and reads SelectedValue to get its code, then joins the
    ''' codes with commas and strips the last comma with Mid. For example, S and V checked give
    ''' "S,V," and then "S,V". Both callers first make sure at least one item is checked, and the
    ''' call leaves the last checked item selected.
    ''' </summary>
    Private Shared Function DajCekirani(ByVal lst As OpstChkListBox) As String

        Dim DaliJePrik As Boolean = True
        Dim i As Integer
        Dim VlPrikaz As String
        VlPrikaz = ""
        For i = 0 To lst.Items.Count - 1
            If lst.GetItemChecked(i) = DaliJePrik Then
                lst.SetSelected(i, True)
                VlPrikaz &= System.Convert.ToString(lst.SelectedValue) & ","
            End If
        Next
        Return Mid(VlPrikaz, 1, Len(VlPrikaz) - 1)
    End Function

    ''' <summary>
    ''' Saves the checked measure codes as the user leaves the main tab, or "" if none are checked.
    ''' The next Paint of the tab puts them back.
    ''' </summary>
    Private Sub MojTabOsnoven_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles MojTabOsnoven.Leave
        Dim KolkuPrikazi As Integer
        KolkuPrikazi = lstPrikazi.KolkuImaCekirani
        KoiPrik = ""
        If KolkuPrikazi > 0 Then
            KoiPrik = DajCekirani(lstPrikazi)
        End If
    End Sub

    ''' <summary>
    ''' Puts back the measure checks saved in KoiPrik on the first repaint after they were saved. It only ever
    ''' checks items and never unchecks them. The indices 0 to 8 follow the order in which
    ''' PopolniLista adds the items, and those after V move down by one when V is left out, so
    ''' reordering that list means changing these indices too.
    ''' Matching with InStr works because every code is a single, distinct letter.
    ''' </summary>
    Private Sub MojTabOsnoven_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles MojTabOsnoven.Paint
        ' When "V" is missing from the list, each later code sits one index lower. For example, B
        ' moves from index 3 to index 2.
        Dim BezV As Integer = 0
        If PrikVredn = "N" AndAlso MeniPC = "WRG" Then BezV = 1
        If InStr(KoiPrik, "K") > 0 Then
            lstPrikazi.SetItemChecked(0, True)
        End If
        If InStr(KoiPrik, "S") > 0 Then
            lstPrikazi.SetItemChecked(1, True)
        End If
        If InStr(KoiPrik, "V") > 0 Then
            lstPrikazi.SetItemChecked(2, True)
        End If
        If InStr(KoiPrik, "B") > 0 Then
            lstPrikazi.SetItemChecked(3 - BezV, True)
        End If
        If InStr(KoiPrik, "T") > 0 Then
            lstPrikazi.SetItemChecked(4 - BezV, True)
        End If
        If InStr(KoiPrik, "L") > 0 Then
            lstPrikazi.SetItemChecked(5 - BezV, True)
        End If
        If InStr(KoiPrik, "O") > 0 Then
            lstPrikazi.SetItemChecked(6 - BezV, True)
        End If
        If InStr(KoiPrik, "F") > 0 Then
            lstPrikazi.SetItemChecked(7 - BezV, True)
        End If
        If InStr(KoiPrik, "P") > 0 Then
            lstPrikazi.SetItemChecked(8 - BezV, True)
        End If
        KoiPrik = ""
    End Sub

    ''' <summary>
    ''' Each division code field calls Proveri after validation to show or hide its checkbox.
    ''' </summary>
    Private Sub txtPod1_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPod1.Validated
        Proveri(txtPod1, chKPod1)
    End Sub

    Private Sub txtPod2_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPod2.Validated
        Proveri(txtPod2, chKPod2)
    End Sub

    Private Sub txtPod3_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPod3.Validated
        Proveri(txtPod3, chKPod3)
    End Sub
    Private Sub txtPod4_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPod4.Validated
        Proveri(txtPod4, chKPod4)
    End Sub
    Private Sub txtPod5_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPod5.Validated
        Proveri(txtPod5, chKPod5)
    End Sub
    Private Sub txtPod6_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPod6.Validated
        Proveri(txtPod6, chKPod6)
    End Sub
    Private Sub txtPod7_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPod7.Validated
        Proveri(txtPod7, chKPod7)
    End Sub

    ''' <summary>
    ''' Shows the checkbox while the code field has non-blank text. Otherwise it unchecks and hides
    ''' it, so a hidden box never adds DaNe.Da. No value is returned to the callers.
    ''' </summary>
    Private Function Proveri(ByVal txt As System.Windows.Forms.TextBox, ByVal ch As OpstCheckBox) As String
        If Not txt.Text.Trim = "" Then
            ch.Visible = True
        Else
            ' A CheckState of 0 is CheckState.Unchecked.
            ch.CheckState = 0
            ch.Visible = False
        End If
    End Function

#Region " PostaviPrivilegii "

    ''' <summary>
    ''' Tags the article division, customer division and Kto fields with their privilege names, then
    ''' resolves privileges for the whole form using AktMoznost. The tags must be set before
    ''' RazresiPrivil runs.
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

#End Region

    Private Sub btnGrKup_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnGrKup.Click
        ' Opens the customer-group pop-up. Its choice comes back through VratiPodatoci.
        wPopUpKomint.Aktiviraj()
    End Sub

    Private Sub wPopUpKomint_VratiPodatoci(ByVal Grkup As String) Handles wPopUpKomint.VratiPodatoci
        ' Ignores the event argument and reads GrKup from the pop-up instead. The report call uses
        ' this value as GrKupObj.
        GrKupObj = wPopUpKomint.GrKup
    End Sub

    Private Sub btnGrArt_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnGrArt.Click
        ' Opens the article-group pop-up. Its choice comes back through VratiPodatoci.
        wPopUpArt.Aktiviraj()
    End Sub

    Private Sub wPopUpArt_VratiPodatoci(ByVal Grkup As String) Handles wPopUpArt.VratiPodatoci
        ' Takes GrArt from the pop-up rather than the event argument, and the report call passes
        ' it on.
        GrArt = wPopUpArt.GrArt
    End Sub

#End Region

End Class

' Builds a report filter form with two tab sets: three tabs in the left panel and two in the
' right. It then passes every chosen filter to IzvFin.IzvFriz. NacrtajEkran lays out the controls
' declared as fields, and DrugoLoad fills the group and subgroup check lists. IzvrsiPrikaz reads
' all controls and forwards them in one positional call. The Validated handlers at the end stop a
' typed group or subgroup code and a checked list entry from being used together: whichever was
' validated last clears the other.
Option Strict Off
Option Explicit On
Partial Public Class PodgIzvFriz
    Inherits PodgOpst

    ''' <summary>
    ''' AktMoznost goes to the base constructor with an empty first argument. InitializeComponent
    ''' runs only after the base is built, so designer controls exist before any override draws the
    ''' screen.
    ''' </summary>
    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    ''' <summary>
    ''' Appends a fixed suffix to ImeNaUserot. For example, if ImeNaUserot is "X", the result is
    ''' "XIzvFriz".
    ''' </summary>
    Protected Overrides Function ImeInterno() As String
        Return ImeNaUserot & "IzvFriz"
    End Function

    ''' <summary>
    ''' Shared by only the fields that pass GreskaProv in their constructor, such as Drugo1 to
    ''' Drugo7, Grad, TipKomint, KatArt and Divizii. Fields that pass Nothing get no error icon from
    ''' it.
    ''' </summary>
    Dim GreskaProv As New ErrorProvider

    ''' <summary>
    ''' Left panel pages, added to MojTabCel in NacrtajEkran in the order basic data, articles, then
    ''' groups.
    ''' </summary>
    WithEvents MojTabOsnPod As New OpstEdenTabPage("")
    WithEvents MojTabVtor As New OpstEdenTabPage("NC")
    WithEvents MojTabKontakt As New OpstEdenTabPage("NC")
    WithEvents MojTabBanki As New OpstEdenTabPage("NC")
    WithEvents MojTabDesno As New OpstEdenTabPage("NC")
    WithEvents MojTabDesno1 As New OpstEdenTabPage("NC")
    ''' <summary>
    ''' Right panel tab control. NacrtajEkran adds MojTabDesno and MojTabDesno1 to it, and both use
    ''' the same caption key "p-dr_filtri".
    ''' </summary>
    WithEvents MojTabCelD As New TabControl

    Dim lblOrgEd, lblImeOrgEd As New Label
    ''' <summary>
    ''' In each TugaSifra, the label given to the constructor is the same one NacrtajEkran places
    ''' beside the box as the name label through DodPoleOpisMe.
    ''' </summary>
    WithEvents txtOrgEd As New TugaSifra("OrgEd", 6, lblImeOrgEd, Nothing)
    Dim lblVidProdObj As New Label
    WithEvents lstVidProdObj As New OpstTugaComboBox("VidProdObj", True, OpstSifrovnik.KakovSifrovnikString.SifraPaIme, False)
    Dim lblOd, lblDo As New Label
    ''' <summary>
    ''' Both use OgranicuvanjaDatum.Nema. Their Value properties, not their Text, are the date range
    ''' sent to IzvFriz.
    ''' </summary>
    WithEvents txtOd, txtDo As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Dim lblKupOd, lblKupDo As New Label
    Dim lblImeKupOd, lblImeKupDo As New Label
    WithEvents txtKupOd As New TugaSifra("Komint", 6, lblImeKupOd, Nothing)
    WithEvents txtKupDo As New TugaSifra("Komint", 6, lblImeKupDo, Nothing)
    Dim lblSifZbiren, lblImeSifZbiren As New Label
    WithEvents txtSifZbiren As New TugaSifra("DrgPodel1", 4, lblImeSifZbiren, Nothing, True)
    Dim lblGr, lblImeGr As New Label
    WithEvents txtGr As New TugaSifra("Grupi", 3, lblImeGr, Nothing)
    Dim lblPodg, lblImePodg As New Label
    WithEvents txtPodg As New TugaSifra("Podgrupi", 6, lblImePodg, Nothing)
    Dim lblGrupa As New Label
    WithEvents lstGrupa As New OpstChkListBox
    Dim lblPodg1 As New Label
    WithEvents lstPodg As New OpstChkListBox
    Dim lblImeDr1 As New Label
    Dim lblImeDr2, lblImeDr3, lblImeDr4, lblImeDr5, lblImeDr6, lblImeDr7 As New Label
    Dim lblDr1 As New Label
    Dim lblDr2, lblDr3, lblDr4, lblDr5, lblDr6, lblDr7 As New Label
    WithEvents txtDrugo1 As New TugaSifra("Drugo1", 4, lblImeDr1, GreskaProv, True)
    WithEvents txtDrugo2 As New TugaSifra("Drugo2", 4, lblImeDr2, GreskaProv, True)
    WithEvents txtDrugo3 As New TugaSifra("Drugo3", 4, lblImeDr3, GreskaProv, True)
    WithEvents txtDrugo4 As New TugaSifra("Drugo4", 4, lblImeDr4, GreskaProv, True)
    WithEvents txtDrugo5 As New TugaSifra("Drugo5", 4, lblImeDr5, GreskaProv, True)
    WithEvents txtDrugo6 As New TugaSifra("Drugo6", 4, lblImeDr6, GreskaProv, True)
    WithEvents txtDrugo7 As New TugaSifra("Drugo7", 4, lblImeDr7, GreskaProv, True)


    Dim lblTipKomint, lblImeTipKomint As New Label
    ''' <summary>
    ''' Declared without WithEvents, so no handler in this class can subscribe to its events. The
    ''' same holds for txtSifraArt, txtSifDrugo5 and txtGrad.
    ''' </summary>
    Dim txtTipKomint As New TugaSifra("TipKomint", 6, lblImeTipKomint, GreskaProv)
    Dim lblSifraArt, lblImeArt As New Label
    Dim txtSifraArt As New TugaSifra("KatArt", 6, lblImeArt, GreskaProv)
    Dim lblDivizija, lblImeDivizija As New Label
    WithEvents txtDivizija As New TugaSifra("Divizii", 4, lblImeDivizija, GreskaProv)
    Dim lblSifDrugo5, lblImeDrugo5 As New Label
    Dim txtSifDrugo5 As New TugaSifra("Drugo5", 6, lblImeDrugo5, GreskaProv)


    Dim lblGOrgEd, lblGImeOrgEd As New Label
    ''' <summary>
    ''' The True and Nothing arguments come in a different order than in txtSifMestOd, so this call
    ''' may resolve to a different constructor overload.
    ''' </summary>
    WithEvents txtGOrgEd As New TugaSifra("GrOrg", 6, lblGImeOrgEd, True, Nothing)
    Dim lblSifMstOd, lblImeMstOd As New Label
    Dim lblSifMstDo, lblImeMstDo As New Label
    WithEvents txtSifMestOd As New TugaSifra("ProdMest", 6, lblImeMstOd, Nothing, True)
    WithEvents txtSifMestDo As New TugaSifra("ProdMest", 6, lblImeMstDo, Nothing, True)
    Dim lblSif_TipProdM As New Label
    WithEvents lstSif_TipProdM As New OpstTugaComboBox("TipProdMesto", True, OpstSifrovnik.KakovSifrovnikString.SifraPaIme, False)

    Dim lblFrizGoleminaOd As New Label
    ''' <summary>
    ''' The from and to combos load the same "FRIZGOLEMINA" list. IzvFriz receives both selected
    ''' codes trimmed, as a range.
    ''' </summary>
    WithEvents lstFrizGoleminaOd As New OpstTugaComboBox("FRIZGOLEMINA", False, OpstSifrovnik.KakovSifrovnikString.SifraPaIme, False)
    Dim lblFrizGoleminaDo As New Label
    WithEvents lstFrizGoleminaDo As New OpstTugaComboBox("FRIZGOLEMINA", False, OpstSifrovnik.KakovSifrovnikString.SifraPaIme, False)

    Dim lblPod1, lblImePod1 As New Label
    WithEvents txtPod1 As New TugaSifra("KDrugo1", 4, lblImePod1, Nothing, True)
    Dim lblPod2, lblImePod2 As New Label
    WithEvents txtPod2 As New TugaSifra("KDrugo2", 4, lblImePod2, Nothing, True)
    Dim lblPod3, lblImePod3 As New Label
    WithEvents txtPod3 As New TugaSifra("KDrugo3", 4, lblImePod3, Nothing, True)
    Dim lblPod4, lblImePod4 As New Label
    WithEvents txtPod4 As New TugaSifra("KDrugo4", 4, lblImePod4, Nothing, True)
    Dim lblPod5, lblImePod5 As New Label
    WithEvents txtPod5 As New TugaSifra("KDrugo5", 4, lblImePod5, Nothing, True)
    Dim lblPod6, lblImePod6 As New Label
    WithEvents txtPod6 As New TugaSifra("KDrugo6", 4, lblImePod6, Nothing, True)
    Dim lblPod7, lblImePod7 As New Label
    WithEvents txtPod7 As New TugaSifra("KDrugo7", 4, lblImePod7, Nothing, True)
    Dim lblPod11, lblImePod11 As New Label
    WithEvents txtPod11 As New TugaSifra("KDrugo11", 4, lblImePod11, Nothing, True)
    Dim lblPod12, lblImePod12 As New Label
    WithEvents txtPod12 As New TugaSifra("KDrugo12", 4, lblImePod12, Nothing, True)

    Dim lblGrad, lblImeGrad As New Label
    Dim txtGrad As New TugaSifra("Grad", 6, lblImeGrad, GreskaProv)
    Dim lblSifReg, lblImeReg As New Label
    WithEvents txtSifReg As New TugaSifra("GRegion", 5, lblImeReg, Nothing)

    Dim lblBrands, lblImeBrand As New Label
    WithEvents txtBrandOd As New TugaSifra("DrgPodel", 4, lblImeBrand, Nothing, True)

    Dim lblKom, lblImeKom As New Label
    WithEvents txtKom As New TugaSifra("Komint", 6, lblImeKom, Nothing)

    Dim grboxOsn, grboxDrPod, grboxKraj As New GroupBox
    Dim grboxVtorTab As New GroupBox
    Dim grboxPodelba As New GroupBox

    Dim lblTipDok As New Label
    ''' <summary>
    ''' Not WithEvents. It is filled in NacrtajEkran rather than in DrugoLoad, unlike lstGrupa and
    ''' lstPodg.
    ''' </summary>
    Dim lstTipDok As New OpstChkListBox
    Dim grpBox As New GroupBox



    ''' <summary>
    ''' Layout follows the call order. Each NovContainer makes a panel or tab page current, and
    ''' NovBezGroup and ZavrsiNovBezGroup bracket the fields added to it. The DodPole calls place
    ''' fields one after another in call order, so reordering calls moves fields on screen.
    ''' </summary>
    Protected Overrides Sub NacrtajEkran()
        ' Set before any field is added, so error icons from GreskaProv appear on this form.
        GreskaProv.ContainerControl = Me
        'Incijalizacii
        OpstiPodatociForma("meni-anal_fin_dok", 550, fontTekNum, 9, 880)
        SetirajParamForma(TipoviMaski.Gusta)

        NovContainer(pnlLev)
        NovTabCelFixSir(MojTabCel, 310, 420, 0)
        NovTabEden("p-osn_pod", MojTabOsnPod, MojTabCel)

        NovContainer(MojTabOsnPod)

        ' Set before the first NovBezGroup so it takes effect for the first block on the basic
        ' data tab.
        KonfPrvGoreY = 5
        NovBezGroup()

        'OpisMe -> dodava ime i sifra na control
        DodPoleOpisMe("p-OE", 6, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)
        DodPoleOpisMe("p-gr_orged", 6, lblGOrgEd, txtGOrgEd, lblGImeOrgEd, 10)

        DodPoleMe("m-datdok", 8, lblOd, txtOd)
        ' txtDo is placed with lblOd rather than lblDo, so the date-from and date-to boxes share
        ' one caption. lblDo is never laid out.
        DodPoleMeDesnoTxt(1, 8, lblOd, txtDo)
        DodPoleOpisMe("p-kom_od", 6, lblKupOd, txtKupOd, lblImeKupOd, 30)
        DodPoleOpisMe("p-kom_do", 6, lblKupDo, txtKupDo, lblImeKupDo, 30)

        DodPoleOpisMe("p-friz-od", 6, lblSifMstOd, txtSifMestOd, lblImeMstOd, 30)
        DodPoleOpisMe("p-friz-do", 6, lblSifMstDo, txtSifMestDo, lblImeMstDo, 30)
        ' Captions for these fields go through AltIm.NajdiOpcImeMaska. Other calls pass the
        ' caption key directly.
        DodPoleMe(AltIm.NajdiOpcImeMaska("m-imetipprodm"), 12, lblSif_TipProdM, lstSif_TipProdM)

        DodPoleMe(AltIm.NajdiOpcImeMaska("m-sifravelic-od"), 12, lblFrizGoleminaOd, lstFrizGoleminaOd)
        DodPoleMe(AltIm.NajdiOpcImeMaska("m-sifravelic-do"), 12, lblFrizGoleminaDo, lstFrizGoleminaDo)

        ZavrsiNovBezGroup()

        NovTabEden("p-pod_art", MojTabVtor, MojTabCel)
        NovContainer(MojTabVtor)
        NovBezGroup()

        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("p-pod_art1"), 4, lblDr1, txtDrugo1, lblImeDr1, 15)
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("p-pod_art2"), 4, lblDr2, txtDrugo2, lblImeDr2, 15)
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("p-pod_art3"), 4, lblDr3, txtDrugo3, lblImeDr3, 15)
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("p-pod_art4"), 4, lblDr4, txtDrugo4, lblImeDr4, 15)
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("p-pod_art5"), 4, lblDr5, txtDrugo5, lblImeDr5, 15)
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("p-pod_art6"), 4, lblDr6, txtDrugo6, lblImeDr6, 15)
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("p-pod_art7"), 4, lblDr7, txtDrugo7, lblImeDr7, 15)

        ZavrsiNovBezGroup()

        NovTabEden("p-gr_podg", MojTabKontakt, MojTabCel)
        NovContainer(MojTabKontakt)
        NovBezGroup()

        DodPoleOpisMe("Grupa", 6, lblGr, txtGr, lblImeGr, 10)
        DodPoleMe("prazen", 17, lblGrupa, lstGrupa)
        ' After each check list, the position moves down by 2.5 to leave space for the list.
        ' DrugoLoad later sets the list height to 100.
        NadoluTekMe(2.5)
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("Podgrupa"), 6, lblPodg, txtPodg, lblImePodg, 10)
        DodPoleMe("prazen", 17, lblPodg1, lstPodg)
        NadoluTekMe(2.5)

        ZavrsiNovBezGroup()

        ' From here on, controls go into the right panel's own tab control, not MojTabCel.
        NovContainer(pnlDesen)
        NovTabCelFixSir(MojTabCelD, 496, 416, 0)
        NovTabEden("p-dr_filtri", MojTabDesno, MojTabCelD)


        NovContainer(MojTabDesno)
        NovBezGroup()


        DodPoleOpisMe("m-region", 4, lblSifReg, txtSifReg, lblImeReg, 10)

        DodPoleOpisMe("p-grad1", 6, lblGrad, txtGrad, lblImeGrad, 10)
        DodPoleOpisMe("p-tip-komint", 6, lblTipKomint, txtTipKomint, lblImeTipKomint, 10)

        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("podelba1"), 4, lblPod1, txtPod1, lblImePod1, 10)
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("podelba2"), 4, lblPod2, txtPod2, lblImePod2, 10)
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("podelba3"), 4, lblPod3, txtPod3, lblImePod3, 10)
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("podelba4"), 4, lblPod4, txtPod4, lblImePod4, 10)
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("podelba5"), 4, lblPod5, txtPod5, lblImePod5, 10)
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("podelba6"), 4, lblPod6, txtPod6, lblImePod6, 10)

        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("podelba7"), 4, lblPod7, txtPod7, lblImePod7, 10)
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("podelba11"), 4, lblPod11, txtPod11, lblImePod11, 10)
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("podelba12"), 4, lblPod12, txtPod12, lblImePod12, 10)

        DodPoleOpisMe("p-sif_art", 6, lblSifraArt, txtSifraArt, lblImeArt, 6)
        DodPoleMe("m-TipDok", 18, lblTipDok, lstTipDok)
        ZavrsiNovBezGroup()

        NovTabEden("p-dr_filtri", MojTabDesno1, MojTabCelD)
        NovContainer(MojTabDesno1)
        NovBezGroup()

        DodPoleOpisMe("zbbrand", 6, lblSifZbiren, txtSifZbiren, lblImeSifZbiren, 10)
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("p-divizija"), 3, lblDivizija, txtDivizija, lblImeDivizija, 20)
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("p-komint_kto"), 6, lblKom, txtKom, lblImeKom, 10)
        DodPoleMe(AltIm.NajdiOpcImeMaska("m-vidprodobj"), 18, lblVidProdObj, lstVidProdObj)


        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("brand"), 4, lblBrands, txtBrandOd, lblImeBrand, 10)

        ZavrsiNovBezGroup()

        ' Called after every tab is filled. The TipDok list is then populated and its height
        ' fixed, which matches the 18 width given to it above.
        DefContainer()
        lstTipDok.PopolniLista("TipDok")
        lstTipDok.Height = 100

    End Sub


    ''' <summary>
    ''' Gives the listed text boxes, buttons and date boxes fixed short Name values. Controls not
    ''' listed here keep whatever Name they already had.
    ''' </summary>
    Private Sub IminjataPostavi()
        txtOrgEd.Name = "tOrgEd"
        txtGOrgEd.Name = "tGOrgEd"

        txtPodg.Name = "tPodg"
        txtGr.Name = "tGr"
        txtKom.Name = "tKom"
        txtBrandOd.Name = "tBrandOd"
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


        btnEkran.Name = "bEkran"
        btnPreview.Name = "bPreview"
        btnPrint.Name = "bPrint"

        txtOd.Name = "dtOd"
        txtDo.Name = "dtDo"
        txtDivizija.Name = "tDivizija"

    End Sub

    ''' <summary>
    ''' TekParam.PodrComboPoIme controls each list's display order. If it contains "G", the group
    ''' list is filled with ImePaSifra; "P" does the same for the subgroup list. Otherwise the
    ''' default format is used. For example, "GP" changes both lists and "P" changes only subgroups.
    ''' IndexOf is case-sensitive, so lowercase letters do not match.
    ''' </summary>
    Protected Overrides Sub DrugoLoad()
        '19.02.2008
        If TekParam.PodrComboPoIme.IndexOf("G") >= 0 Then
            lstGrupa.PopolniLista("Grupi", OpstSifrovnik.KakovSifrovnikString.ImePaSifra)
        Else
            lstGrupa.PopolniLista("Grupi")
        End If

        If TekParam.PodrComboPoIme.IndexOf("P") >= 0 Then
            lstPodg.PopolniLista("Podgrupi", OpstSifrovnik.KakovSifrovnikString.ImePaSifra)
        Else
            lstPodg.PopolniLista("Podgrupi")
        End If
        ' Both heights are set after filling, matching the 2.5 gap left under each list in
        ' NacrtajEkran.
        lstGrupa.Height = 100
        lstPodg.Height = 100

    End Sub

    ''' <summary>
    ''' Collects every filter and makes one positional call to IzvFin.IzvFriz, passing the fixed
    ''' first argument "G". Check lists are passed as strings built by DajCekiraniPoNovo. Combo
    ''' codes and the Paralelna_Baza parameter are trimmed, while text boxes are passed untrimmed.
    ''' The arguments are matched only by position, so adding or reordering a filter means updating
    ''' this call to match IzvFriz exactly.
    ''' </summary>
    Protected Overrides Sub IzvrsiPrikaz()
        Dim Grupa As String = lstGrupa.DajCekiraniPoNovo
        Dim Podg As String = lstPodg.DajCekiraniPoNovo
        Dim selprov As String = ""
        ' Reads the Paralelna_Baza parameter on every call, so a changed parameter takes effect on
        ' the next display without reopening the form.
        selprov = TekParam.ZemiStr("Paralelna_Baza").Trim
        Dim Tipdok As String = lstTipDok.DajCekiraniPoNovo
        Dim vidprodobj As String = lstVidProdObj.SelektiranaSifra.Trim

        ' Only txtDrugo5 is sent among the Drugo5 boxes. txtSifDrugo5 is declared but neither laid
        ' out nor passed.
        IzvFin.IzvFriz("G", txtOrgEd.Text, txtGOrgEd.Text, txtOd.Value, txtDo.Value, _
                        txtKupOd.Text, txtKupDo.Text, txtSifMestOd.Text, txtSifMestDo.Text, _
            lstSif_TipProdM.SelektiranaSifra.Trim, lstFrizGoleminaOd.SelektiranaSifra.Trim, lstFrizGoleminaDo.SelektiranaSifra.Trim, _
                        txtPod1.Text, txtPod2.Text, txtPod3.Text, txtPod4.Text, txtPod5.Text, txtPod6.Text, _
                        txtPod7.Text, txtPod11.Text, txtPod12.Text, txtSifReg.Text, txtGrad.Text, txtTipKomint.Text, selprov, Tipdok, txtSifraArt.Text, txtDrugo5.Text, txtSifZbiren.Text, txtDivizija.Text, vidprodobj, txtKom.Text, Grupa, Podg, txtDrugo1.Text, txtDrugo2.Text, txtDrugo3.Text, txtDrugo4.Text, txtDrugo6.Text, txtDrugo7.Text, txtBrandOd.Text)


    End Sub

    ''' <summary>
    ''' A non-empty subgroup code shorter than 6 characters clears the subgroup checks. For example,
    ''' "12" clears them, while a full code "123456" leaves any checked subgroups in place.
    ''' </summary>
    Private Sub txtPodg_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPodg.Validated
        If txtPodg.Text <> "" Then
            If Len(txtPodg.Text) < 6 Then lstPodg.Decekiraj()
        End If
    End Sub
    ''' <summary>
    ''' Any non-empty group code clears every check in lstGrupa, so the typed code and the checked
    ''' list are never both sent.
    ''' </summary>
    Private Sub txtGr_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtGr.Validated
        If txtGr.Text <> "" Then lstGrupa.Decekiraj()
    End Sub

    ''' <summary>
    ''' If at least one group is checked, the typed group code is cleared. selkliknato is always
    ''' True, so this is simply a test for DaliECekirano.
    ''' </summary>
    Private Sub lstGrupa_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstGrupa.Validated
        Dim selkliknato As Boolean = True
        If lstGrupa.DaliECekirano = selkliknato Then txtGr.Text = ""

    End Sub

    ''' <summary>
    ''' Same rule for subgroups: checking an entry clears txtPodg, even a full 6-character code that
    ''' txtPodg_Validated would have left alongside the checks.
    ''' </summary>
    Private Sub lstPodg_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstPodg.Validated
        Dim selkliknato As Boolean = True
        If lstPodg.DaliECekirano = selkliknato Then txtPodg.Text = ""
    End Sub

End Class

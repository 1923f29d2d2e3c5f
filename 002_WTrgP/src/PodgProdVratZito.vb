' Collects filter values for one of two reports and starts that report. KojIzv picks the report:
' "PV" gives the sold/returned layout and calls IzvKomerc.ProdVratZito; any other value, including
' a never-set Nothing (which compares unequal to "PV"), gives the smaller layout and calls
' IzvPlan.SporPvoNarac. NacrtajEkran builds the controls, DrugoLoad fills the lists and sets
' defaults, and the radio-button handlers show, hide or disable fields. IzvrsiPrikaz then reads
' every control, checked or hidden, and passes the values on. bBeseKom and lstObj hold the partner
' whose objects are currently loaded.
Imports WTrgP.Haracteristiki
Imports WTrgP.SQLgenerator
Imports WTrgP.UnvKomObj

''' <summary>
''' Parameter form built on PodgOpst by overriding its layout, load, height, title and run hooks.
''' NacrtajEkran and IzvrsiPrikaz both branch on sKojIzv, so the two reports share one class and
''' most of its controls.
''' </summary>
Public Class PodgProdVratZito
    Inherits PodgOpst

#Region "Declarations"
    Private GreskaProv As New ErrorProvider()
    Private WithEvents MojTabOsnoven As New OpstEdenTabPage("", TipoviEkrani.Podg)
    Private WithEvents MojTabDrFiltri As New OpstEdenTabPage("", TipoviEkrani.Podg)
    Private WithEvents MojTabTipDok As New OpstEdenTabPage("", TipoviEkrani.Podg)
    Private WithEvents MojTabPrv As New OpstEdenTabPage("", TipoviEkrani.Podg)

    ''' <summary>
    ''' Read once, when the form is created, from the "tipdokprodvrat" parameter and split on
    ''' commas. DrugoLoad uses these codes to pre-check the document-type list.
    ''' </summary>
    Private sTipDokProd() As String = Split(TekParam.ZemiStr("tipdokprodvrat"), ",")
    Private lblTipDokProd As New Label()
    Private lstTipDokProd As New OpstChkListBox()
    Private lblOrgEd As New Label()
    Private lblImeOrgEd As New Label()
    Private WithEvents txtOrgEd As New TugaSifra("OrgEd", 6, lblImeOrgEd, Nothing, True)
    Private lblGOrgEd As New Label()
    Private lblGImeOrgEd As New Label()
    Private WithEvents txtGOrgEd As New TugaSifra("GrOrg", 6, lblGImeOrgEd, True, Nothing, True)
    Private lblLstOE As New Label()
    Private lstOrgEd As New OpstChkListBox()
    Private lblArt As New Label()
    Private lblImeArt As New Label()
    Private WithEvents txtArtOd As New TugaSifra("KatArt", 6, lblImeArt, Nothing)
    Private lblArtDo As New Label()
    Private lblImeArtDo As New Label()
    Private WithEvents txtArtDo As New TugaSifra("KatArt", 6, lblImeArtDo, Nothing)
    Private lblSifra As New Label()
    Private lblImeSifra As New Label()
    Private lblImeSifraOd As New Label()
    Private WithEvents txtSifraOd As New TugaSifra("Komint", 6, lblImeSifraOd, Nothing)
    Private WithEvents txtSifraDo As New TugaSifra("Komint", 6, lblImeSifra, Nothing)
    Private WithEvents lstObj As New OpstSifComboBox(True, OpstSifrovnik.KakovSifrovnikString.SifraPaIme)
    Private lblSifra_Obj As New Label()
    ''' <summary>
    ''' Partner code whose objects are loaded in lstObj. txtSifraOd_Validated uses it to skip
    ''' reloading when the code is unchanged. It is reset to "" wherever lstObj is cleared, so the
    ''' next code entered always reloads.
    ''' </summary>
    Private bBeseKom As String
    Private lblGradovi As New Label()
    Private lstGradovi As New OpstChkListBox()
    Private lblOd As New Label()
    Private lblDo As New Label()
    Private WithEvents txtOd As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private WithEvents txtDo As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private chSite As New OpstCheckBox()
    Private lblch As New Label()
    Private lblBrand As New Label()
    Private lblImeBrand As New Label()
    Private WithEvents txtBrandOd As New TugaSifra("DrgPodel", 6, lblImeBrand, Nothing)
    Private lblGr As New Label()
    Private lblImeGr As New Label()
    Private WithEvents txtGr As New TugaSifra("Grupi", 3, lblImeGr, Nothing)
    Private lblPodg As New Label()
    Private lblImePodg As New Label()
    Private WithEvents txtPodg As New TugaSifra("Podgrupi", 6, lblImePodg, Nothing)
    Private lblPod1 As New Label()
    Private lblImePod1 As New Label()
    Private WithEvents txtPod1 As New TugaSifra("KDrugo1", 4, lblImePod1, Nothing, True)
    Private lblPod1Od As New Label()
    Private lblImePod1Od As New Label()
    Private WithEvents txtPod1Od As New TugaSifra("KDrugo1", 4, lblImePod1Od, Nothing, True)
    Private lblPod1Do As New Label()
    Private lblImePod1Do As New Label()
    Private WithEvents txtPod1Do As New TugaSifra("KDrugo1", 4, lblImePod1Do, Nothing, True)
    Private lblPod2 As New Label()
    Private lblImePod2 As New Label()
    Private WithEvents txtPod2 As New TugaSifra("KDrugo2", 4, lblImePod2, Nothing, True)
    Private lblPod3 As New Label()
    Private lblImePod3 As New Label()
    Private WithEvents txtPod3 As New TugaSifra("KDrugo3", 4, lblImePod3, Nothing, True)
    Private lblPod4 As New Label()
    Private lblImePod4 As New Label()
    Private WithEvents txtPod4 As New TugaSifra("KDrugo4", 4, lblImePod4, Nothing, True)
    Private lblPod5 As New Label()
    Private lblImePod5 As New Label()
    Private WithEvents txtPod5 As New TugaSifra("KDrugo5", 4, lblImePod5, Nothing, True)
    Private lblTipKup As New Label()
    Private lblImeKup As New Label()
    Private WithEvents txtTipKup As New TugaSifra("Gtipkup", 11, lblImeKup, True, Nothing)
    Private lblSifraTip As New Label()
    Private lblImeSifraTip As New Label()
    Private WithEvents txtSifraTip As New TugaSifra("TipKomint", 3, lblImeSifraTip, True, Nothing)
    Private lblLok As New Label
    Private WithEvents txtLok As New OpstTextBox()
    Private lblReg As New Label()
    Private lstReg As New OpstChkListBox()

    Private lblPodr As New Label()
    Private WithEvents lstPodr As New OpstListBox()

    Private lblKolicRazlO As New Label
    Private WithEvents chKolicRazlO As New OpstCheckBox()

    Private WithEvents optPoArtPoKup As New OpstRadioButton()
    Private WithEvents optPoKup As New OpstRadioButton()
    Private WithEvents optPoArt As New OpstRadioButton()
    Private WithEvents optPoKupPoPod As New OpstRadioButton()
    Private WithEvents optDnProiz As New OpstRadioButton()
    Private WithEvents optProizProdVrat As New OpstRadioButton()
    Private WithEvents optProizVrat As New OpstRadioButton()
    Private WithEvents optPoOE As New OpstRadioButton()
    Private WithEvents optPoArtOE As New OpstRadioButton()

    ''' <summary>
    ''' With a comma list and As New, VB gives each of the three names its own GroupBox instance.
    ''' </summary>
    Private grboxOrgEd, grboxOpt, grboxPod As New GroupBox()
    ''' <summary>
    ''' "PV" selects the sold/returned report. Every other value selects the second report in
    ''' ImeIzvestaj, NacrtajEkran and IzvrsiPrikaz.
    ''' </summary>
    Private sKojIzv As String

#End Region

    ''' <summary>
    ''' sKojIzv is still Nothing here. KojIzv must be given its value before the screen is drawn, or
    ''' the layout of one report ends up paired with the query of the other.
    ''' </summary>
    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost, True)
        InitializeComponent()
    End Sub
    ''' <summary>
    ''' Report title, chosen by the same sKojIzv test that picks the layout and the query.
    ''' </summary>
    Protected Overrides Function ImeIzvestaj() As String
        If sKojIzv = "PV" Then
            ImeIzvestaj = "IZVE[TAI ZA PRODADENO/VRATENO"
        Else
            ImeIzvestaj = "PREGLED NA PROIZVEDENI I NARA^ANI ARTIKLI"
        End If
    End Function
    ''' <summary>
    ''' Layout is built on the container last opened by NovContainer: first the left panel with its
    ''' tab set, then the right panel. Only "PV" gets the option group, the extra filter tab, the
    ''' range group and the partner, object, customer-type and region fields. lstTipDokProd is
    ''' placed once in either case: on the first tab for the second report, on the extra-filter tab
    ''' for "PV".
    ''' </summary>
    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("meni-toplist", 550, TekProm.fontTekNum, 9, 880)
        SetirajParamForma(TipoviMaski.Gusta)
        NovContainer(pnlLev)
        NovTabCelAnchorGore(MojTabCel, 390)

        NovTabEden("prazen", MojTabPrv, MojTabCel)

        NovContainer(MojTabPrv)

        If sKojIzv = "PV" Then
            NovGroupRadio(grboxOpt, MojTabPrv, "p-prodazba")
            DodPoleRadio("p-prod_artkup", optPoArtPoKup)
            DodPoleRadio("p-prod_kup", optPoKup)
            DodPoleRadio("p-prod_art", optPoArt)
            DodPoleRadio("p-prod_kuppod", optPoKupPoPod)
            DodPoleRadio("p-dnproiz", optDnProiz)
            DodPoleRadio("p-prprvr", optProizProdVrat)
            DodPoleRadio("p-proizv_vrat", optProizVrat)
            DodPoleRadio("p-po_orged", optPoOE)
            DodPoleRadio("p-po_art_orged", optPoArtOE)
            ' Default option. With no other choice, IzvrsiPrikaz sends report type "K".
            optPoKup.Checked = True
            ZavrsiGroupRadio(190)
        End If
        NovGroup(grboxOrgEd, MojTabPrv, "prazen")
        DodPoleOpis("p-gr_orged", 6, lblGOrgEd, txtGOrgEd, lblGImeOrgEd, 10)
        ZavrsiGroup(390)
        NovBezGroup()
        DodPoleMe("datum", 8, lblOd, txtOd)
        DodPoleMeDesnoTxt(1, 8, lblOd, txtDo)
        DodPoleMe("prazen", 10, lblch, chSite)
        ' The same slot holds the quantity-difference check box for "PV" and the document-type
        ' list otherwise.
        If sKojIzv = "PV" Then
            DodPoleMe("prazen", 16, lblKolicRazlO, chKolicRazlO)
        Else
            DodPoleMe("p-izlez", 16, lblTipDokProd, lstTipDokProd)
        End If
        ZavrsiNovBezGroup()

        If sKojIzv = "PV" Then
            NovTabEden("p-dr_filtri", MojTabDrFiltri, MojTabCel)
            NovContainer(MojTabDrFiltri)
            NovBezGroup()
            DodPoleMe("p-izlez", 16, lblTipDokProd, lstTipDokProd)
            NadoluTekMe(3)

            DodPoleOpisMe(AltIm.NajdiOpcImeMaska("meni-kdr1"), 6, lblPod1, txtPod1, lblImePod1, 10)

            DodPoleOpisMe(AltIm.NajdiOpcImeMaska("meni-kdr2"), 6, lblPod2, txtPod2, lblImePod2, 10)

            DodPoleOpisMe(AltIm.NajdiOpcImeMaska("meni-kdr3"), 6, lblPod3, txtPod3, lblImePod3, 10)

            DodPoleOpisMe(AltIm.NajdiOpcImeMaska("podelba4"), 6, lblPod4, txtPod4, lblImePod4, 10)
            DodPoleOpisMe(AltIm.NajdiOpcImeMaska("podelba5"), 6, lblPod5, txtPod5, lblImePod5, 10)

            DodPoleMe(AltIm.NajdiOpcImeMaska("p-grad"), 10, lblGradovi, lstGradovi)
            ZavrsiNovBezGroup()
        End If
        NovContainer(pnlDesen)
        If sKojIzv = "PV" Then
            NovGroup(grboxPod, pnlDesen, "podelba")
            DodPoleOpis(AltIm.NajdiOpcImeMaska("od"), 6, lblPod1Od, txtPod1Od, lblImePod1Od, 10)
            DodPoleOpis(AltIm.NajdiOpcImeMaska("do"), 6, lblPod1Do, txtPod1Do, lblImePod1Do, 10)
            ZavrsiGroup(390)
        End If
        NovBezGroup()
        If sKojIzv <> "PV" Then
            ' Small downward offset used only in the second report's layout, where the option
            ' group above is absent.
            NadoluTekMe(0.01)
        End If
        DodPoleMe("p-po_izbor", 10, lblLstOE, lstOrgEd)
        NadoluTekMe(1.9)
        DodPoleOpisMe("p-art_od", 6, lblArt, txtArtOd, lblImeArt, 15)
        DodPoleOpisMe("p-art_do", 6, lblArtDo, txtArtDo, lblImeArtDo, 15)
        DodPoleOpisMe("Grupa", 6, lblGr, txtGr, lblImeGr, 10)

        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("Podgrupa"), 6, lblPodg, txtPodg, lblImePodg, 10)

        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("brand"), 4, lblBrand, txtBrandOd, lblImeBrand, 10)
        If sKojIzv = "PV" Then
            DodPoleMe("meni-komint", 6, lblSifra, txtSifraOd)
            DodPoleMeDesnoTxt(1, 6, lblSifra, txtSifraDo)
            DodPoleMe("prazen", 30, lblImeSifraOd, lblImeSifraOd)
            DodPoleMe("m-obj", 20, lblSifra_Obj, lstObj)

            DodPoleOpisMe(AltIm.NajdiOpcImeMaska("p-tip_kup"), 11, lblTipKup, txtTipKup, lblImeKup, 10)

            DodPoleOpisMe("prazen", 4, lblSifraTip, txtSifraTip, lblImeSifraTip, 10)
        End If
        DodPoleMe("Lokacija", 10, lblLok, txtLok)
        If sKojIzv = "PV" Then
            DodPoleMe("m-region", 10, lblReg, lstReg)

            NadoluTekMe(2)
        End If

        DodPoleMe("p-podr", 10, lblPodr, lstPodr)
        ZavrsiNovBezGroup()

        DefContainer()
    End Sub
    ''' <summary>
    ''' Runs after the layout. It fills the code lists, sets defaults and hides the controls that
    ''' only certain options reveal: grboxPod, chKolicRazlO and the object picker.
    ''' </summary>
    Protected Overrides Sub DrugoLoad()
        Me.ActiveControl = txtGOrgEd
        chSite.Text = resTek.GetStrRob("p-check")
        ' Start date defaults to the value DatVre.PrvDatumGod derives from today. The end date is
        ' left as the control gives it.
        txtOd.Value = DatVre.PrvDatumGod(Now)


        lstOrgEd.Height = 80
        lstOrgEd.Width = 200
        lstOrgEd.PopolniLista("OrgEd")
        lstGradovi.Height = 80
        lstGradovi.Width = 200
        lstGradovi.PopolniLista("Grad")
        lstReg.Height = 80
        lstReg.Width = 200
        lstReg.PopolniLista("Gregion")
        ' Puts the partner name label under the partner code fields, at the same left edge as
        ' their caption.
        lblImeSifraOd.Left = lblSifra.Left

        PopolniListi()
        lstTipDokProd.Height = 110
        lstTipDokProd.Width = 200
        ' The list must be filled from the stored procedure before CekirajOdLista runs, because
        ' checking matches against items already present.
        lstTipDokProd.PopolLstOdProcedura("sp_PodigniMatTipDok", "sifra_za", "1")
        lstTipDokProd.CekirajOdLista(sTipDokProd)
        grboxPod.Visible = False
        chKolicRazlO.Text = resTek.GetStrRob("p-vrat_razlO")
        ' Placed 20 below the top of the option group and 10 to the right of its edge. It starts
        ' checked and hidden until optPoArtPoKup is chosen.
        chKolicRazlO.Top = grboxOpt.Top + 20
        chKolicRazlO.Left = grboxOpt.Left + grboxOpt.Width + 10
        chKolicRazlO.Checked = True
        chKolicRazlO.Visible = False

        lblSifra_Obj.Visible = False
        lstObj.Visible = False
        ' Brand field default is set by a shared helper rather than here.
        UnvFunkcii.PostaviDefSifBrand(txtBrandOd)

    End Sub
    ''' <summary>
    ''' Builds the three sort choices. Their order matters: IzvrsiPrikaz maps row 0 to PoSifra, row
    ''' 1 to PoIme and row 2 to PoVrednost, so reordering these Add calls changes which sort is
    ''' sent.
    ''' </summary>
    Private Sub PopolniListi()
        Dim list As New ArrayList
        lstPodr.Font = New Font(TekProm.fontTekNum, 9)
        With list
            .Add(New ArrListBox(resTek.GetStrRob("Sifra"), ""))
            .Add(New ArrListBox(resTek.GetStrRob("p-azbucen"), ""))
            .Add(New ArrListBox(resTek.GetStrRob("sto"), ""))
        End With

        With lstPodr
            .DataSource = list
            .DisplayMember = "getIme"
            .ValueMember = "getKod"
        End With
    End Sub
    ''' <summary>
    ''' After confirmation, focus returns to the org-unit group field, the same field DrugoLoad
    ''' focuses first.
    ''' </summary>
    Protected Overrides Sub NaknPoPotv()
        Me.ActiveControl = txtGOrgEd
    End Sub
    Protected Overrides Function TocnaVisina() As Integer
        Return (ZgolemenaVisina(2.9))
    End Function

    ''' <summary>
    ''' Gathers every filter. It stops with a message when no org units result, then maps the
    ''' checked option to a report code and calls one report routine. Hidden or disabled controls
    ''' are still read, so values entered earlier are still passed.
    ''' </summary>
    Protected Overrides Sub IzvrsiPrikaz()
        Dim orgv, datOd, datDo As String
        Dim TekIndex As Integer
        Dim gradovi, reg, sTipIzv As String
        Dim PodeduvanjeIzbrano As PodreduvanjeKomerc
        Dim NosiIzlez, KolProd As DaNe
        Dim GrOrgEd As BazaGrOrg
        Dim greskiPod As Greski = Nothing
        datOd = ""
        datDo = ""
        orgv = ""
        gradovi = ""
        reg = ""
        sTipIzv = "A"
        ' Read for both reports. The "PV" report also gets it even when the document-type list is
        ' hidden.
        Dim tipDokIzlez As String = lstTipDokProd.DajCekiraniPoNovo()
        NosiIzlez = DaNe.Da
        KolProd = DaNe.Da

        Dim Obj As String = ""
        ' An object code of "0" counts as no selection, the same as blank, so Obj stays "".
        If lstObj.SelektiranaSifra() <> "" AndAlso lstObj.SelektiranaSifra() <> "0" Then
            Obj = lstObj.SelektiranaSifra()
        End If

        ' A group code with a blank txtOrgEd loads the group and uses its org-unit string.
        ' Otherwise the checked units in lstOrgEd are used. If loading the group fails, orgv stays
        ' "" and the check below stops the run.
        If txtGOrgEd.Text.Trim <> "" And txtOrgEd.Text.Trim = "" Then
            GrOrgEd = New BazaGrOrg()
            If GrOrgEd.Podigni(txtGOrgEd.Text, PodigniOpcii.Postoecki, greskiPod) = True Then
                orgv = GrOrgEd.DajNizaOrgEd
            End If
        Else
            orgv = lstOrgEd.DajCekirani()
        End If

        If orgv.Trim = "" Then
            Msg.Por("VnOrgEd") : Exit Sub
        End If

        ' chKolicRazlO keeps its value while hidden. It starts checked and is checked again
        ' when optPoArtPoKup is deselected. So other options send KolProd = Da,
        ' except optPoArt, which forces Ne below.
        If chKolicRazlO.Checked = False Then KolProd = DaNe.Ne
        ' With optProizVrat only txtOd counts, and both bounds become that one day, matching the
        ' hidden txtDo. Otherwise dates are sent only when chSite is unchecked; when it is
        ' checked, both are empty strings.
        If optProizVrat.Checked = False Then
            If chSite.Checked = False Then
                datOd = Konv.ObjVoStr(txtOd.Value)
                datDo = Konv.ObjVoStr(txtDo.Value)
            End If
        Else
            datOd = Konv.ObjVoStr(txtOd.Value)
            datDo = datOd
        End If

        ' The sort comes from TopIndex, the first visible row, which is then selected. For
        ' example, a list scrolled so row 1 is on top sends PoIme.
        TekIndex = lstPodr.TopIndex
        lstPodr.SetSelected(TekIndex, True)
        If lstPodr.TopIndex = 0 Then
            PodeduvanjeIzbrano = PodreduvanjeKomerc.PoSifra
        ElseIf lstPodr.TopIndex = 1 Then
            PodeduvanjeIzbrano = PodreduvanjeKomerc.PoIme
        ElseIf lstPodr.TopIndex = 2 Then
            PodeduvanjeIzbrano = PodreduvanjeKomerc.PoVrednost
        End If
        gradovi = lstGradovi.DajCekirani()
        reg = lstReg.DajCekirani()
        ' Maps the checked option to a report code, for example optPoKupPoPod to "KP". optPoArt
        ' also turns off NosiIzlez and KolProd. If no option is checked, as in the second report's
        ' layout, sTipIzv stays "A", but that call does not take it.
        If optPoKup.Checked = True Then
            sTipIzv = "K"
        ElseIf optPoArt.Checked = True Then
            sTipIzv = "A"
            NosiIzlez = DaNe.Ne
            KolProd = DaNe.Ne
        ElseIf optPoKupPoPod.Checked = True Then
            sTipIzv = "KP"
        ElseIf optDnProiz.Checked = True Then
            sTipIzv = "DP"
        ElseIf optProizProdVrat.Checked = True Then
            sTipIzv = "PPV"
        ElseIf optProizVrat.Checked = True Then
            sTipIzv = "PRV"
        ElseIf optPoOE.Checked = True Then
            sTipIzv = "ORG"
        ElseIf optPoArtOE.Checked = True Then
            sTipIzv = "AOE"
        End If
        ' Each report gets a different argument set. Only "PV" receives partner, region, city,
        ' division, customer-type, option and object values.
        If sKojIzv = "PV" Then
            Call IzvKomerc.ProdVratZito(KadeIzv, "", orgv, datOd, datDo, txtArtOd.Text, txtArtDo.Text, txtBrandOd.Text, txtSifraOd.Text, txtSifraDo.Text, txtGr.Text, txtPodg.Text, txtLok.Text, gradovi, reg, txtPod1.Text, txtPod2.Text, txtPod3.Text, txtPod4.Text, txtPod5.Text, txtSifraTip.Text, txtTipKup.Text, sTipIzv, tipDokIzlez, PodeduvanjeIzbrano, NosiIzlez, KolProd, Obj)
        Else
            Call IzvPlan.SporPvoNarac(KadeIzv, orgv, datOd, datDo, txtArtOd.Text, txtArtDo.Text, txtBrandOd.Text, txtGr.Text, txtPodg.Text, txtLok.Text, tipDokIzlez, PodeduvanjeIzbrano)
        End If

    End Sub

    ''' <summary>
    ''' A non-blank upper article code is trimmed and normalized to 6 characters by
    ''' TekProm.SrediSifra. A blank code is left blank.
    ''' </summary>
    Private Sub txtArtDo_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles txtArtDo.Validating
        If txtArtDo.Text.Trim <> "" Then
            Me.txtArtDo.Text = TekProm.SrediSifra(txtArtDo.Text.Trim, 6)
        End If
    End Sub

    ''' <summary>
    ''' The division range group is visible only while optPoKupPoPod is checked. Its fields are
    ''' still read from the form otherwise.
    ''' </summary>
    Private Sub optPoKupPoPod_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles optPoKupPoPod.CheckedChanged
        If optPoKupPoPod.Checked = True Then
            grboxPod.Visible = True
        Else
            grboxPod.Visible = False
        End If
    End Sub

    ''' <summary>
    ''' Both branches check the box again, so leaving optPoArtPoKup resets the hidden value to
    ''' checked. Every other option therefore sends KolProd = Da unless it forces Ne.
    ''' </summary>
    Private Sub optPoArtPoKup_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles optPoArtPoKup.CheckedChanged
        If optPoArtPoKup.Checked = True Then
            chKolicRazlO.Visible = True
            chKolicRazlO.Checked = True
        Else
            chKolicRazlO.Checked = True
            chKolicRazlO.Visible = False
        End If
    End Sub

    ''' <summary>
    ''' While this option is checked, the document-type list and the partner code fields are hidden.
    ''' Unchecking shows them again.
    ''' </summary>
    Private Sub optProizProdVrat_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles optProizProdVrat.CheckedChanged
        If optProizProdVrat.Checked = True Then
            lstTipDokProd.Visible = False
            lblTipDokProd.Visible = False
            txtSifraOd.Visible = False
            txtSifraDo.Visible = False
            lblSifra.Visible = False
            lblSifra.Visible = False
            lblImeSifra.Visible = False
        Else
            lstTipDokProd.Visible = True
            lblTipDokProd.Visible = True
            txtSifraOd.Visible = True
            txtSifraDo.Visible = True
            lblSifra.Visible = True
            lblSifra.Visible = True
            lblImeSifra.Visible = True
        End If
    End Sub

    ''' <summary>
    ''' Also unchecks and hides chSite and hides txtDo, which makes IzvrsiPrikaz take the
    ''' single-date branch with txtOd as both bounds. Unchecking restores only visibility; chSite
    ''' stays unchecked.
    ''' </summary>
    Private Sub optProizVrat_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles optProizVrat.CheckedChanged
        If optProizVrat.Checked = True Then
            lstTipDokProd.Visible = False
            lblTipDokProd.Visible = False
            txtSifraOd.Visible = False
            txtSifraDo.Visible = False
            lblSifra.Visible = False
            lblSifra.Visible = False
            lblImeSifra.Visible = False
            chSite.Checked = False
            chSite.Visible = False
            txtDo.Visible = False
        Else
            lstTipDokProd.Visible = True
            lblTipDokProd.Visible = True
            txtSifraOd.Visible = True
            txtSifraDo.Visible = True
            lblSifra.Visible = True
            lblSifra.Visible = True
            lblImeSifra.Visible = True
            chSite.Visible = True
            txtDo.Visible = True
        End If
    End Sub

    ''' <summary>
    ''' Works only under optPoArt. A new partner code clears lstObj, copies the code into txtSifraDo
    ''' so the range covers that one partner, loads that partner's objects, and records the code in
    ''' bBeseKom. Re-validating the same code keeps the list. A blank code clears the list and
    ''' bBeseKom.
    ''' </summary>
    Private Sub txtSifraOd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifraOd.Validated
        If optPoArt.Checked = True Then
            Dim sifra As String
            sifra = txtSifraOd.Text.Trim
            If txtSifraOd.Text <> "" Then
                If bBeseKom <> sifra Then
                    lstObj.BrisiCelaLista()
                    If sifra <> "" Then
                        txtSifraDo.Text = sifra
                        UnvKomObj.KomObjZemi(sifra, lstObj)
                        bBeseKom = txtSifraOd.Text.Trim
                    End If
                End If
            Else
                bBeseKom = ""
                lstObj.BrisiCelaLista()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Under optPoArt, the object list is kept only while the range is a single partner. For
    ''' example, Od "000123" and Do "000123" keep it; changing Do to "000200", or Od being blank,
    ''' clears the list and bBeseKom.
    ''' </summary>
    Private Sub txtSifraDo_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifraDo.Validated
        If optPoArt.Checked = True Then
            If txtSifraDo.Text <> txtSifraOd.Text OrElse txtSifraOd.Text = "" Then
                bBeseKom = ""
                lstObj.BrisiCelaLista()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Shows the object picker only for optPoArt. Leaving the option clears the list and bBeseKom,
    ''' so choosing it again reloads objects on the next partner validation.
    ''' </summary>
    Private Sub optPoArt_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles optPoArt.CheckedChanged
        If optPoArt.Checked = True Then
            lblSifra_Obj.Visible = True
            lstObj.Visible = True
        Else
            lstObj.BrisiCelaLista()
            bBeseKom = ""
            lblSifra_Obj.Visible = False
            lstObj.Visible = False
        End If
    End Sub
    ''' <summary>
    ''' Selects the report. NacrtajEkran, ImeIzvestaj and IzvrsiPrikaz all read it, so it must be
    ''' set before the form is drawn.
    ''' </summary>
    Public Property KojIzv() As String
        Get
            Return sKojIzv
        End Get
        Set(ByVal b As String)
            sKojIzv = b
        End Set
    End Property

    ''' <summary>
    ''' Handles both org-unit options, so switching between them or away from them re-evaluates the
    ''' state. While either is checked, the extra-filter tab, customer type, partner type, regions
    ''' and the upper partner bound are disabled, and the partner caption switches to the supplier
    ''' text. Disabled controls keep their values for IzvrsiPrikaz.
    ''' </summary>
    Private Sub optPoOE_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles optPoArtOE.CheckedChanged, optPoOE.CheckedChanged
        If optPoOE.Checked = True OrElse optPoArtOE.Checked = True Then
            MojTabDrFiltri.Enabled = False
            txtTipKup.Enabled = False
            txtSifraTip.Enabled = False
            lstReg.Enabled = False
            txtSifraDo.Enabled = False
            lblSifra.Text = resTek.GetStrRob("m-dobavuvac")
        Else
            MojTabDrFiltri.Enabled = True
            txtTipKup.Enabled = True
            txtSifraTip.Enabled = True
            lstReg.Enabled = True
            txtSifraDo.Enabled = True
            lblSifra.Text = resTek.GetStrRob("meni-komint")
        End If
    End Sub
End Class

' A report filter screen: it builds labelled inputs for organisational units, dates, partners,
' articles, partner and article subdivisions, document types, cities, regions and ordering, then
' passes all their values to IzvKomerc.ProdPoKomObjArt. The constructor only creates controls.
' NacrtajEkran places them on the left-panel tabs and the right panel, and DrugoLoad fills the
' lists and sets defaults. IzvrsiPrikaz reads the controls at run time. The Validated handlers
' keep the single unit, the unit group and the unit checklist mutually exclusive. A date change
' clears both date-related check boxes.
Partial Public Class PodgProdKomObjArt

    ''' <summary>
    ''' A single error provider shared by txtIstTek and the seven txtDrugo boxes. The txtPod boxes
    ''' get Nothing instead, so only the former can show error icons through it.
    ''' </summary>
    Private GreskaProv As ErrorProvider = New ErrorProvider()
    ''' <summary>
    ''' Default document-type codes: the comma-separated TekParam.TipDokProd split into an array, so
    ''' "A,B" becomes {"A","B"}. DrugoLoad checks these codes in lstTipDokProd.
    ''' </summary>
    Private sTipDokProd() As String = Split(TekParam.TipDokProd, ",")
    Private PocnuvaSo As String = TekParam.ZemiStr("PodgPocnuvaSo")
    ''' <summary>
    ''' Trimmed so the "CALNOREL" comparison in DrugoLoad still matches when the parameter carries
    ''' padding spaces.
    ''' </summary>
    Private KojaFirma As String = TekParam.KojaFirma.Trim()
    Private bBeseKom As String

    ''' <summary>
    ''' Every control is created here, before InitializeComponent, because NacrtajEkran and
    ''' DrugoLoad work on these instances. Each TugaSifra receives a lookup key, a field width and
    ''' the label that DodPoleOpis later places beside it.
    ''' </summary>
    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost, True)

        Me.MojTabOsnoven = New OpstEdenTabPage("", TipoviEkrani.Podg)
        Me.MojTabPrv = New OpstEdenTabPage("", TipoviEkrani.Podg)
        Me.MojTabVtor = New OpstEdenTabPage("", TipoviEkrani.Podg)
        Me.MojTabTret = New OpstEdenTabPage("", TipoviEkrani.Podg)
        Me.MojTabPatnik = New OpstEdenTabPage("", TipoviEkrani.Podg)
        Me.MojTabBrand = New OpstEdenTabPage("", TipoviEkrani.Podg)
        Me.MojTabPodelba = New OpstEdenTabPage("", TipoviEkrani.Podg)
        Me.MojTabPodelbaArt = New OpstEdenTabPage("", TipoviEkrani.Podg)

        Me.lblOrgEd = New System.Windows.Forms.Label()
        lblImeOrgEd = New Label()
        Me.txtOrgEd = New TugaSifra("OrgEd", 6, lblImeOrgEd, Nothing)
        Me.lblGOrgEd = New System.Windows.Forms.Label()
        Me.lblGImeOrgEd = New Label()
        Me.txtGOrgEd = New TugaSifra("GrOrg", 6, lblGImeOrgEd, True, Nothing)
        Me.lblLstOE = New Label()
        Me.lstOrgEd = New OpstChkListBox()

        'gradovi
        Me.lblGradovi = New Label()
        Me.lstGradovi = New OpstChkListBox()

        Me.lblIstTek = New Label()
        ' One-character text box bound to GreskaProv. DrugoLoad sets its default to "I", and the
        ' CALNOREL rule can lock it.
        Me.txtIstTek = New StrTextBox(1, "TI", False, GreskaProv)
        Me.lblOpisIstTek = New Label()

        Me.lblTipDokProd = New Label()
        Me.lstTipDokProd = New OpstChkListBox()

        Me.lblOd = New Label()
        Me.lblDo = New Label()
        Me.txtOd = New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
        Me.txtDo = New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)

        Me.chSite = New OpstCheckBox()
        Me.lblch = New Label()

        Me.chDatVnes = New OpstCheckBox()

        Me.lblTipKup = New Label()
        Me.lblImeKup = New Label()
        Me.txtTipKup = New TugaSifra("Gtipkup", 11, lblImeKup, True, Nothing)

        Me.lblSifraTip = New Label()
        Me.lblImeSifraTip = New Label()
        Me.txtSifraTip = New TugaSifra("TipKomint", 3, lblImeSifraTip, True, Nothing)

        Me.lblPodr = New Label()
        Me.lstPodr = New OpstListBox()

        Me.lblArt = New Label()
        Me.lblImeArt = New Label()
        Me.txtArtOd = New TugaSifra("KatArt", 6, lblImeArt, Nothing)

        Me.lblArtDo = New Label()
        Me.lblImeArtDo = New Label()
        Me.txtArtDo = New TugaSifra("KatArt", 6, lblImeArtDo, Nothing)

        Me.lblKom = New Label()
        Me.lblImeKom = New Label()
        Me.txtKom = New TugaSifra("Komint", 6, lblImeKom, Nothing)

        Me.lblGr = New Label()
        Me.lblImeGr = New Label()
        Me.txtGr = New TugaSifra("Grupi", 3, lblImeGr, Nothing)

        Me.lblPodg = New Label()
        Me.lblImePodg = New Label()
        Me.txtPodg = New TugaSifra("Podgrupi", 6, lblImePodg, Nothing)

        Me.lblLok = New Label()
        Me.txtLok = New OpstTextBox()

        Me.lblSifra = New Label()
        Me.lblImeSifra = New Label()
        Me.lblImeSifraOd = New Label()
        ' The partner range uses two "Komint" boxes. NacrtajEkran gives only lblImeSifraOd a row
        ' of its own, and DrugoLoad aligns it with lblSifra.
        Me.txtSifraOd = New TugaSifra("Komint", 6, lblImeSifraOd, Nothing)
        Me.txtSifraDo = New TugaSifra("Komint", 6, lblImeSifra, Nothing)

        Me.lblBrands = New Label()
        Me.lblImeBrand = New Label()
        Me.txtBrandOd = New TugaSifra("DrgPodel", 4, lblImeBrand, Nothing, True)

        Me.lblPod1 = New Label()
        Me.lblImePod1 = New Label()
        Me.txtPod1 = New TugaSifra("KDrugo1", 4, lblImePod1, Nothing, True)

        Me.lblPod2 = New Label()
        Me.lblImePod2 = New Label()
        Me.txtPod2 = New TugaSifra("KDrugo2", 4, lblImePod2, Nothing, True)

        Me.lblPod3 = New Label()
        Me.lblImePod3 = New Label()
        Me.txtPod3 = New TugaSifra("KDrugo3", 4, lblImePod3, Nothing, True)

        Me.lblPod4 = New Label()
        Me.lblImePod4 = New Label()
        Me.txtPod4 = New TugaSifra("KDrugo4", 4, lblImePod4, Nothing, True)

        Me.lblPod5 = New Label()
        Me.lblImePod5 = New Label()
        Me.txtPod5 = New TugaSifra("KDrugo5", 4, lblImePod5, Nothing, True)

        Me.lblPod6 = New Label()
        Me.lblImePod6 = New Label()
        Me.txtPod6 = New TugaSifra("KDrugo6", 4, lblImePod6, Nothing, True)

        Me.lblPod7 = New Label()
        Me.lblImePod7 = New Label()
        Me.txtPod7 = New TugaSifra("KDrugo7", 4, lblImePod7, Nothing, True)

        Me.lblImeDr1 = New Label()
        Me.lblImeDr2 = New Label()
        Me.lblImeDr3 = New Label()
        Me.lblImeDr4 = New Label()
        Me.lblImeDr5 = New Label()
        Me.lblImeDr6 = New Label()
        Me.lblImeDr7 = New Label()

        Me.lblDr1 = New Label()
        Me.lblDr2 = New Label()
        Me.lblDr3 = New Label()
        Me.lblDr4 = New Label()
        Me.lblDr5 = New Label()
        Me.lblDr6 = New Label()
        Me.lblDr7 = New Label()
        ' These seven article-subdivision boxes are the only TugaSifra fields here that receive
        ' GreskaProv.
        Me.txtDrugo1 = New TugaSifra("Drugo1", 4, lblImeDr1, GreskaProv, True)
        Me.txtDrugo2 = New TugaSifra("Drugo2", 4, lblImeDr2, GreskaProv, True)
        Me.txtDrugo3 = New TugaSifra("Drugo3", 4, lblImeDr3, GreskaProv, True)
        Me.txtDrugo4 = New TugaSifra("Drugo4", 4, lblImeDr4, GreskaProv, True)
        Me.txtDrugo5 = New TugaSifra("Drugo5", 4, lblImeDr5, GreskaProv, True)
        Me.txtDrugo6 = New TugaSifra("Drugo6", 4, lblImeDr6, GreskaProv, True)
        Me.txtDrugo7 = New TugaSifra("Drugo7", 4, lblImeDr7, GreskaProv, True)

        Me.lblPatnik = New Label()
        Me.lblImePat = New Label()
        Me.txtPat = New TugaSifra("Patnici", 4, lblImePat, Nothing, True)
        Me.lblReg = New Label()
        Me.lstReg = New OpstChkListBox()

        ' NacrtajEkran uses grboxSelect, grboxPodKom and grboxPodArt as the framed groups of the
        ' first three tabs.
        grboxSelect = New System.Windows.Forms.GroupBox
        grboxKupObj = New System.Windows.Forms.GroupBox
        grboxKoiCeni = New System.Windows.Forms.GroupBox
        grboxDesno = New System.Windows.Forms.GroupBox
        grboxLevo = New System.Windows.Forms.GroupBox
        grboxPodKom = New System.Windows.Forms.GroupBox
        grboxPodArt = New System.Windows.Forms.GroupBox

        Me.InitializeComponent()
    End Sub

#Region "Override_na_maskata"
    ''' <summary>
    ''' The internal name is the user name plus a fixed suffix. For example, ImeNaUserot "U1" gives
    ''' "U1ProdKomObjArt".
    ''' </summary>
    Protected Overrides Function ImeInterno() As String
        Return ImeNaUserot & "ProdKomObjArt"
    End Function

    Protected Overrides Function ImeIzvestaj() As String
        Return ""
    End Function

    ''' <summary>
    ''' The layout is built by sequence: each NovContainer/NovTabEden/NovGroup opens a target, and
    ''' the DodPole calls after it place controls there until ZavrsiGroup or ZavrsiNovBezGroup.
    ''' Moving a call therefore moves the control to another tab or panel.
    ''' </summary>
    Protected Overrides Sub NacrtajEkran()
        ' Binds the shared error provider to this form, so its icons are shown on the form's
        ' controls.
        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("meni-toplist", 550, fontTekNum, 9, 880)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)

        NovContainer(pnlLev)
        ' Fixed-size tab control (410 by 421) that receives every tab added by the NovTabEden
        ' calls below.
        NovTabCelFixSir(MojTabCel, 410, 421, 0)
        NovTabEden("prazen", MojTabOsnoven, MojTabCel)
        NovContainer(MojTabOsnoven)

        NovGroup(grboxSelect, MojTabOsnoven, "prazen")
        DodPoleOpis("p-OE", 6, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)
        DodPoleOpis("p-gr_orged", 6, lblGOrgEd, txtGOrgEd, lblGImeOrgEd, 10)
        DodPole("p-OE", 10, lblLstOE, lstOrgEd)
        NadoluTekMe(3)

        DodPole("m-datdok", 8, lblOd, txtOd)
        ' txtDo is placed on the row anchored to lblOd, so the date range appears as one line.
        ' chDatVnes is placed the same way beside chSite.
        DodPoleDesnoTxt(1, 8, lblOd, txtDo)
        DodPole("prazen", 9, lblch, chSite)
        DodPoleDesnoTxt(1, 9, lblch, chDatVnes)

        DodPole("meni-komint", 6, lblSifra, txtSifraOd)
        DodPoleDesnoTxt(1, 6, lblSifra, txtSifraDo)
        ' lblImeSifraOd is passed as both label and field, so the looked-up partner name gets a
        ' full-width row of its own.
        DodPole("prazen", 30, lblImeSifraOd, lblImeSifraOd)

        ZavrsiGroup(390)

        '-----KARTICKA za PODELBA KOMINT-----
        NovTabEden("p-pod_kom", MojTabPodelba, MojTabCel)
        NovContainer(MojTabPodelba)

        NovGroup(grboxPodKom, MojTabPodelba, "p-pod_kom")

        ' The captions of these subdivision fields come from AltIm.NajdiOpcImeMaska, not from
        ' fixed resource keys.
        DodPoleOpis(AltIm.NajdiOpcImeMaska("meni-kdr1"), 4, lblPod1, txtPod1, lblImePod1, 10)
        DodPoleOpis(AltIm.NajdiOpcImeMaska("meni-kdr2"), 4, lblPod2, txtPod2, lblImePod2, 10)
        DodPoleOpis(AltIm.NajdiOpcImeMaska("meni-kdr3"), 4, lblPod3, txtPod3, lblImePod3, 10)
        DodPoleOpis(AltIm.NajdiOpcImeMaska("podelba4"), 4, lblPod4, txtPod4, lblImePod4, 10)
        DodPoleOpis(AltIm.NajdiOpcImeMaska("podelba5"), 4, lblPod5, txtPod5, lblImePod5, 10)
        DodPoleOpis(AltIm.NajdiOpcImeMaska("podelba6"), 4, lblPod6, txtPod6, lblImePod6, 10)
        DodPoleOpis(AltIm.NajdiOpcImeMaska("podelba7"), 4, lblPod7, txtPod7, lblImePod7, 10)
        ZavrsiGroup(390)

        '---------- KARTICKA ZA PODELBA ARTIKLI----
        NovTabEden("p-pod_art", MojTabPodelbaArt, MojTabCel)
        NovContainer(MojTabPodelbaArt)

        NovGroup(grboxPodArt, MojTabPodelbaArt, "p-pod_art")

        DodPoleOpis(AltIm.NajdiOpcImeMaska("p-pod_art1"), 4, lblDr1, txtDrugo1, lblImeDr1, 15)
        DodPoleOpis(AltIm.NajdiOpcImeMaska("p-pod_art2"), 4, lblDr2, txtDrugo2, lblImeDr2, 15)
        DodPoleOpis(AltIm.NajdiOpcImeMaska("p-pod_art3"), 4, lblDr3, txtDrugo3, lblImeDr3, 15)
        DodPoleOpis(AltIm.NajdiOpcImeMaska("p-pod_art4"), 4, lblDr4, txtDrugo4, lblImeDr4, 15)
        DodPoleOpis(AltIm.NajdiOpcImeMaska("p-pod_art5"), 4, lblDr5, txtDrugo5, lblImeDr5, 15)
        DodPoleOpis(AltIm.NajdiOpcImeMaska("p-pod_art6"), 4, lblDr6, txtDrugo6, lblImeDr6, 15)
        DodPoleOpis(AltIm.NajdiOpcImeMaska("p-pod_art7"), 4, lblDr7, txtDrugo7, lblImeDr7, 15)
        ZavrsiGroup(390)

        '--------------------TIPOVI ZA PROMENI ------   F A K T U R I ---
        NovTabEden("meni-TD", MojTabTret, MojTabCel)
        NovContainer(MojTabTret)
        NovBezGroup()
        DodPoleMe("p-izlez", 16, lblTipDokProd, lstTipDokProd)
        ZavrsiNovBezGroup()

        '--------------------PARTNERI  ------   L O K A C I J A 
        NovTabEden("p-dr_filtri", MojTabVtor, MojTabCel)
        NovContainer(MojTabVtor)
        NovBezGroup()
        DodPoleOpisMe("p-art_od", 6, lblArt, txtArtOd, lblImeArt, 15)
        DodPoleOpisMe("p-art_do", 6, lblArtDo, txtArtDo, lblImeArtDo, 15)
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("p-komint_kto"), 6, lblKom, txtKom, lblImeKom, 10)
        DodPoleOpisMe("Grupa", 6, lblGr, txtGr, lblImeGr, 10)
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("Podgrupa"), 6, lblPodg, txtPodg, lblImePodg, 10)
        DodPoleMe("Lokacija", 10, lblLok, txtLok)
        DodPoleOpisMe("prazen", 4, lblSifraTip, txtSifraTip, lblImeSifraTip, 10)
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("brand"), 4, lblBrands, txtBrandOd, lblImeBrand, 10)

        ZavrsiNovBezGroup()

        '------desen panel---'

        NovContainer(pnlDesen)
        NovBezGroup()
        NadoluTekMe(0.1)
        DodPoleMe(AltIm.NajdiOpcImeMaska("p-grad"), 10, lblGradovi, lstGradovi)
        NadoluTekMe(3)

        DodPoleMe("m-region", 12, lblReg, lstReg)
        NadoluTekMe(3)

        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("p-tip_kup"), 11, lblTipKup, txtTipKup, lblImeKup, 10)
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("p-komerc"), 6, lblPatnik, txtPat, lblImePat, 10)

        DodPoleOpisMe("prazen", 2, lblIstTek, txtIstTek, lblOpisIstTek, 10)
        DodPoleMe("p-podr", 12, lblPodr, lstPodr)
        ZavrsiNovBezGroup()
        ' DefContainer is called once, after the last panel is closed.
        DefContainer()

    End Sub

    ''' <summary>
    ''' PopolniListi must run before SetSelected(0, True), because lstPodr has no items until its
    ''' DataSource is set. Index 0 is the first entry added there, which IzvrsiPrikaz treats as
    ''' Podreduvanje.PoKomintent.
    ''' </summary>
    Protected Overrides Sub DrugoLoad()
        ActiveControl = txtOrgEd

        chSite.Text = resTek.GetStrRob("p-check")
        PopolniListi()
        lstPodr.SetSelected(0, True)
        lstOrgEd.Height = 100
        lstOrgEd.Width = 200
        lstOrgEd.PopolniLista("OrgEd")

        lstTipDokProd.Height = 150
        lstTipDokProd.Width = 200

        lstGradovi.Height = 100
        lstGradovi.Width = 200
        lstGradovi.PopolniLista("Grad")
        ' The list must be filled from sp_PodigniMatTipDok before CekirajOdLista runs. Otherwise
        ' the codes from sTipDokProd would have no items to check.
        lstTipDokProd.PopolLstOdProcedura("sp_PodigniMatTipDok", "sifra_za", "1")
        lstTipDokProd.CekirajOdLista(sTipDokProd)

        lblImeSifraOd.Left = lblSifra.Left
        lstReg.Height = 100
        lstReg.Width = 200
        lstReg.PopolniLista("Gregion")

        ' chDatVnes is moved to the left edge of txtDo so it lines up under the end date.
        chDatVnes.Left = txtDo.Left
        chDatVnes.Text = resTek.GetStrRob("p-po_datvnes")
        PostaviDefSifBrand(txtBrandOd)
        txtIstTek.Text = "I"
        lblOpisIstTek.Text = resTek.GetStrRob("p-ist_tek")

        ' For the CALNOREL firm, a user whose FiltPatnik privilege check returns "N" cannot edit
        ' the sales-person field or txtIstTek. txtIstTek then stays at its "I" default.
        If KojaFirma = "CALNOREL" AndAlso TekKorisnik.ProvPrivKoncept(Korisnik.PrivKoncept.FiltPatnik) = "N" Then
            txtPat.ReadOnly = True
            txtIstTek.ReadOnly = True
        End If

        grpKadePrikazi.Visible = False

        ' Runs last, after all controls are filled, and gives the input controls fixed Name
        ' strings.
        IminjataPostavi()
    End Sub

    ''' <summary>
    ''' Assigns fixed short Name strings to the input controls. It changes only Name, not contents
    ''' or layout.
    ''' </summary>
    Private Sub IminjataPostavi()
        txtOrgEd.Name = "tOrgEd"
        txtGOrgEd.Name = "tGOrgEd"
        txtArtOd.Name = "tArtOd"
        txtArtDo.Name = "tArtDo"
        txtLok.Name = "tLok"
        txtOd.Name = "dtOd"
        txtDo.Name = "dtDo"
        chSite.Name = "cSite"
        txtSifraOd.Name = "tSifraOd"
        txtSifraDo.Name = "tSifraDo"
        txtDrugo1.Name = "tDrugo1"
        txtDrugo2.Name = "tDrugo2"
        txtDrugo3.Name = "tDrugo3"
        txtDrugo4.Name = "tDrugo4"
        txtDrugo5.Name = "tDrugo5"
        txtDrugo6.Name = "tDrugo6"
        txtDrugo7.Name = "tDrugo7"
        txtPod1.Name = "tPod1"
        txtPod2.Name = "tPod2"
        txtPod3.Name = "tPod3"
        txtPod4.Name = "tPod4"
        txtPod5.Name = "tPod5"
        txtPod6.Name = "tPod6"
        txtPod7.Name = "tPod7"
        txtTipKup.Name = "tTipKup"
        txtKom.Name = "tKom"
        txtGr.Name = "tGr"
        txtPodg.Name = "tPodg"
        txtLok.Name = "tLok"
        txtSifraTip.Name = "tSifraTip"
        txtBrandOd.Name = "tBrandOd"
        txtPat.Name = "tPat"
        lstPodr.Name = "olbPodr"
        txtIstTek.Name = "tIstTek"
    End Sub
    Protected Overrides Function TocnaVisina() As Integer
        ' The screen height comes from ZgolemenaVisina with factor 2.9.
        Return ZgolemenaVisina(2.9)
    End Function
    Protected Overrides Sub NaknPoPotv()
        ' After confirmation, focus returns to the organisational-unit field, as on load.
        ActiveControl = txtOrgEd
    End Sub
    '-------------------------------
    Private Sub PopolniListi()
        Dim Podr As New ArrayList()
        lstPodr.Font = New System.Drawing.Font(fontTekNum, 9)

        With Podr
            .Add(New ArrListBox(resTek.GetStrRob("mp-Sifra_kup"), ""))
            .Add(New ArrListBox(resTek.GetStrRob("p-art"), ""))
        End With

        With lstPodr
            .DataSource = Podr
            .DisplayMember = "getIme"
            .ValueMember = "getKod"
        End With
    End Sub
    '-----------------------------------------------------
    Protected Overrides Sub IzvrsiPrikaz()
        Dim bPrikaz As Boolean = True
        Dim datod As String = ""
        Dim datdo As String = ""
        Dim Poles As Integer
        Dim PrikGradovi As String
        Dim PrikReg As String
        Dim PrikTipDok As String
        Dim TipVal As String = "D"
        Dim TipPodr As Podreduvanje = Podreduvanje.PoKomintent
        Dim BGr As BazaGrOrg
        Dim OrgEd, NizaOrgEd As String
        Dim bGrGr As Greski

        ' Each checklist returns its checked items as one string, which is passed on unchanged.
        PrikGradovi = lstGradovi.DajCekiraniPoNovo()
        PrikReg = lstReg.DajCekiraniPoNovo()
        PrikTipDok = lstTipDokProd.DajCekiraniPoNovo()

        ' Priority of the unit sources: a single unit wins, then a unit group expanded by
        ' BazaGrOrg.DajNizaOrgEd, then the units checked in lstOrgEd. For example, txtOrgEd " 12 "
        ' gives OrgEd "12" and NizaOrgEd "", while an empty single unit and empty group give OrgEd
        ' "" and the checked units.
        If txtOrgEd.Text.Trim <> "" Then
            OrgEd = txtOrgEd.Text.Trim
            NizaOrgEd = ""
        ElseIf txtGOrgEd.Text.Trim <> "" And txtOrgEd.Text.Trim = "" Then
            BGr = New BazaGrOrg
            If BGr.Podigni(txtGOrgEd.Text, PodigniOpcii.Postoecki, bGrGr) = True Then
                NizaOrgEd = BGr.DajNizaOrgEd
            End If
            OrgEd = ""
        Else
            OrgEd = ""
            NizaOrgEd = lstOrgEd.DajCekiraniPoNovo
        End If

        ' The ordering comes from lstPodr.TopIndex, and that item is selected again. Only value 1
        ' switches to Podreduvanje.PoSifra; any other value keeps PoKomintent.
        Poles = lstPodr.TopIndex
        lstPodr.SetSelected(Poles, True)
        If lstPodr.TopIndex = 1 Then
            TipPodr = Podreduvanje.PoSifra
        End If
        ' When chSite is checked, both dates stay "" and the call gets empty date bounds.
        ' Otherwise each DatumTextBox value is converted with Convert.ToString.
        If Not chSite.Checked Then
            datod = Convert.ToString(txtOd.Value)
            datdo = Convert.ToString(txtDo.Value)
        End If
        ' TipVal is "V" only when chDatVnes is checked; otherwise it keeps the default "D".
        If chDatVnes.Checked = True Then
            TipVal = "V"
        End If
        ' The first argument is always "G". Text fields are passed as typed, and only txtLok is
        ' trimmed.
        IzvKomerc.ProdPoKomObjArt("G", OrgEd, NizaOrgEd, _
                                  datod, datdo, txtArtOd.Text, txtArtDo.Text, _
                                  txtSifraOd.Text, txtSifraDo.Text, TipPodr, _
                                  txtKom.Text, txtGr.Text, txtPodg.Text, txtLok.Text.Trim, _
                                 txtTipKup.Text, _
                                  txtBrandOd.Text, txtPod1.Text, txtPod2.Text, _
                                  PrikGradovi, txtPat.Text, PrikTipDok, _
                                  txtPod3.Text, txtPod4.Text, txtPod5.Text, txtSifraTip.Text, _
                                  txtPod6.Text, txtPod7.Text, PrikReg, TipVal, _
                                  txtDrugo1.Text, txtDrugo2.Text, txtDrugo3.Text, _
                                txtDrugo4.Text, txtDrugo5.Text, txtDrugo6.Text, txtDrugo7.Text, txtIstTek.Text)

    End Sub
#End Region


    ''' <summary>
    ''' A non-empty single unit clears the group field and unchecks the list. An empty value leaves
    ''' the other two sources as they are.
    ''' </summary>
    Private Sub txtOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOrgEd.Validated
        If txtOrgEd.Text.Trim <> "" Then
            txtGOrgEd.Text = ""
            lstOrgEd.Decekiraj()
        End If
    End Sub

    ''' <summary>
    ''' A non-empty unit group clears the single unit and unchecks the list, mirroring the handler
    ''' above.
    ''' </summary>
    Private Sub txtGOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtGOrgEd.Validated
        If txtGOrgEd.Text.Trim <> "" Then
            txtOrgEd.Text = ""
            lstOrgEd.Decekiraj()
        End If
    End Sub
    Private Sub lstOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstOrgEd.Validated
        ' Checking at least one unit clears both text sources, so IzvrsiPrikaz falls through to
        ' the checked list.
        If lstOrgEd.DaliECekirano() = True Then
            txtOrgEd.Text = ""
            txtGOrgEd.Text = ""
        End If
    End Sub

    Private Sub txtPodg_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPodg.Validated
    End Sub


    ''' <summary>
    ''' Any change to either date unchecks chSite, so the entered range is applied again. It also
    ''' clears chDatVnes, so TipVal returns to "D" unless the box is checked again.
    ''' </summary>
    Private Sub txtOd_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOd.ValueChanged, _
                                                                                                txtDo.ValueChanged
        chSite.CheckState = CheckState.Unchecked
        chDatVnes.Checked = False
    End Sub

End Class

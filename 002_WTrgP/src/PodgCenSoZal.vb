''' <summary>
''' Builds a filter form for a stock report, fills it with defaults, and on run turns the user's
''' choices into flags and enum values that it passes to IzvMater.CenovnikSoZaliha. The base class
''' PodgOpst calls the overrides: NacrtajEkran lays out the controls, DrugoLoad sets their starting
''' state, and IzvrsiPrikaz runs the report. There are three ways to pick org units: one code, a
''' group code, or the checked list. The Validated handlers keep these exclusive by clearing the
''' other two. VidiKoiOE resolves them into the shared fields KoiOE and GrOrgEdNeNajden, and
''' IzvrsiPrikaz reads those fields immediately afterwards.
''' </summary>
Public Class PodgCenSoZal
    Inherits PodgOpst
    Sub New(ByVal AktMoznost As String)
        ' The first and third base arguments are fixed for this form; only AktMoznost comes from
        ' the caller.
        MyBase.New("", AktMoznost, True)
        InitializeComponent()
    End Sub
    ''' <summary>
    ''' Org-unit selection handed to the report. VidiKoiOE sets it to one code, a group's list, the
    ''' checked list items, or Nothing when the group lookup fails.
    ''' </summary>
    Private KoiOE As String
    ''' <summary>
    ''' VidiKoiOE resets this on every run, and it becomes True only when the group lookup fails;
    ''' IzvrsiPrikaz then returns without running the report.
    ''' </summary>
    Private GrOrgEdNeNajden As Boolean

    Protected Overrides Function ImeIzvestaj() As String
        Return "CENOVNIK NA ARTIKLI SO ZALIHA"
    End Function
    Protected Overrides Function ImeInterno() As String
        ' Prefixing the user name makes the key differ per user, e.g. user U1 gives "U1CenSoZal".
        Return ImeNaUserot & "CenSoZal"
    End Function
    '******************************* CRTANJE EKRAN *********************************
    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me

        OpstiPodatociForma("meni-zal_po_oe", _
        750, fontTekNum, 9, 880)
        SetirajParamForma(TipoviMaski.Gusta)
        NovContainer(pnlLev)
        NovBezGroup()
        NadoluTekMe(0.01)
        DodPoleMe("prazen", 17, lblNaDatum, chNaDatum)
        DodPoleOpisMe("p-OE", 6, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)
        DodPoleOpisMe("p-gr_orged", 6, lblGOrgEd, txtGOrgEd, lblGImeOrgEd, 10)
        DodPoleMe("datum", 10, lblDatum, txtDatum)
        DodPoleMe("prazen", 10, lblDanok, chDanok)
        ZavrsiNovBezGroup()
        NovGroupCheckBox(grboxKojaCena, pnlLev, "meni-cena")
        ' A price checkbox is added only when its configured heading is not blank, so an empty
        ' heading leaves that option off the screen.
        If Not TekParam.CenaNaslov1.ToString.Trim = "" Then
            DodPoleCheckBox("prazen", rbCenaNsl1)
        End If
        If Not TekParam.CenaNaslov2.ToString.Trim = "" Then
            DodPoleCheckBox("prazen", rbCenaNsl2)
        End If
        ZavrsiGroupCheckBox(190)
        NovGroupRadio(grboxKoiArt, pnlLev, "p-koi_art")
        DodPoleRadio("m-za_site", optSite)
        DodPoleRadio("p-nenula", optNeNula)
        DodPoleRadio("p-basnula", optNula)
        DodPoleRadio("p-poz", optPoz)
        DodPoleRadio("p-neg", optNeg)
        ZavrsiGroupRadio(190)
        NovGroupRadio(grboxOpt, pnlLev, "p-grp_po")
        DodPoleRadio("p-ne", optNe)
        DodPoleRadio("Grupa", optGr)
        DodPoleRadio("Podgrupa", optPodg)
        ZavrsiGroupRadio(190)
        NovContainer(pnlDesen)
        ' The right side is a tab control: the first tab holds the org-unit list and extra
        ' filters, and the second holds the article range and sub-article fields.
        NovTabCelAnchorGore(MojTabCel, 572)
        NovTabEden("prazen", MojTabOsnoven, MojTabCel)
        NovContainer(MojTabOsnoven)
        NovBezGroup()
        DodPoleMe("p-OE", 15, lblLstOE, lstOrgEd)
        NadoluTekMe(1.6)
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("brand"), 4, lblBrands, txtBrandOd, lblImeBrand, 10)
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("p-komint_dob"), 6, lblKom, txtKom, lblImeKom, 10)
        DodPoleMe("Lokacija", 10, lblLok, txtLok)
        DodPoleMe("prazen", 15, lblChLok, chLok)
        DodPoleOpisMe("Grupa", 6, lblGr, txtGr, lblImeGr, 10)
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("Podgrupa"), 6, lblPodg, txtPodg, lblImePodg, 10)
        DodPoleMe("p-podr", 10, lblPodr, lstPodr)
        ZavrsiNovBezGroup()
        NovTabEden("meni-art", MojTabPrv, MojTabCel)
        NovContainer(MojTabPrv)
        NovGroup(grboxSelect, "prazen")
        DodPoleOpis("p-art_od", 10, lblArtOd, txtArtOd, lblImeArtOd, 10)
        DodPoleOpis("p-art_do", 10, lblArtDo, txtArtDo, lblImeArtdo, 10)
        DodPoleOpis(AltIm.NajdiOpcImeMaska("p-pod_art1"), 4, lblDr1, txtDrugo1, lblImeDr1, 15)
        DodPoleOpis(AltIm.NajdiOpcImeMaska("p-pod_art2"), 4, lblDr2, txtDrugo2, lblImeDr2, 15)
        DodPoleOpis(AltIm.NajdiOpcImeMaska("p-pod_art3"), 4, lblDr3, txtDrugo3, lblImeDr3, 15)
        DodPoleOpis(AltIm.NajdiOpcImeMaska("p-pod_art4"), 4, lblDr4, txtDrugo4, lblImeDr4, 15)
        DodPoleOpis(AltIm.NajdiOpcImeMaska("p-pod_art5"), 4, lblDr5, txtDrugo5, lblImeDr5, 15)
        DodPoleOpis("zbbrand", 6, lblSifZbiren, txtSifZbiren, lblImeSifZbiren, 10)
        ZavrsiGroup(390)
        DefContainer()
    End Sub
    '********************* KRAJ NA CRTANJE EKRAN ************************************************

    '************************** INICIJALNI VREDNOSTI **********************************
    Protected Overrides Sub DrugoLoad()
        Me.ActiveControl = txtOrgEd
        optNeNula.Checked = True
        chDanok.Checked = True
        chDanok.Text = resTek.GetStrRob("mp-So_danok")
        chNaDatum.Text = resTek.GetStrRob("p-ceni_na_datum")
        ' The date picker and its label start hidden; chNaDatum_CheckStateChanged shows them when
        ' date mode is ticked.
        txtDatum.Visible = False
        lblDatum.Visible = False
        PopolniListi()
        chLok.Text = resTek.GetStrRob("p-kontra")
        rbCenaNsl1.Font = New Font(fontTek, 10)
        rbCenaNsl1.Text = TekParam.CenaNaslov1
        rbCenaNsl2.Font = New Font(fontTek, 10)
        rbCenaNsl2.Text = TekParam.CenaNaslov2
        ' chLok stays hidden until txtLok_Validated finds text in the location field.
        chLok.Visible = False
        grboxKojaCena.Top = grboxKojaCena.Top - 10
        lstOrgEd.PopolniLista("OrgEd")
        lstOrgEd.Height = 60
        ' Both price headings start ticked, so Nasl1 and Nasl2 are Da unless the user clears one.
        rbCenaNsl1.Checked = True
        rbCenaNsl2.Checked = True
        optNe.Checked = True
        ' Places the grouping box beside the stock box with a 10 pixel gap, e.g. Left 10 and Width
        ' 190 give Left 210.
        grboxOpt.Top = grboxKoiArt.Top
        grboxOpt.Left = grboxKoiArt.Left + grboxKoiArt.Width + 10
        IminjataPostavi()
    End Sub
    ''' <summary>
    ''' Replaces each control's Name with a short fixed key; any code that finds controls by Name
    ''' must use these keys, not the field names.
    ''' </summary>
    Private Sub IminjataPostavi()
        With Me
            txtOrgEd.Name = "tOrgEd"
            txtGOrgEd.Name = "tGOrgEd"
            chDanok.Name = "cDanok"
            optSite.Name = "oSite"
            optNeNula.Name = "oNeNula"
            optNula.Name = "oNula"
            optPoz.Name = "oPoz"
            optNeg.Name = "oNeg"
            txtArtOd.Name = "tArtOd"
            txtArtDo.Name = "tArtDo"
            txtPodg.Name = "tPodg"
            txtGr.Name = "tGr"
            txtKom.Name = "tKom"
            txtLok.Name = "tLok"
            chNaDatum.Name = "cNaDatum"
            txtBrandOd.Name = "tBrandOd"
            txtSifZbiren.Name = "tSifZbiren"
            txtDrugo1.Name = "tDrugo1"
            txtDrugo2.Name = "tDrugo2"
            txtDrugo3.Name = "tDrugo3"
            txtDrugo4.Name = "tDrugo4"
            txtDrugo5.Name = "tDrugo5"
            rbCenaNsl1.Name = "cCenaNsl1"
            rbCenaNsl2.Name = "cCenaNsl2"
            optNe.Name = "oNe"
            optGr.Name = "oGr"
            optPodg.Name = "oPodg"
        End With
    End Sub
    '************************ KRAJ NA INCIJALIZACIJA **********************************

    Protected Overrides Sub NaknPoPotv()
        Me.ActiveControl = txtGOrgEd
    End Sub
    Protected Overrides Function TocnaVisina() As Integer
        Return ZgolemenaVisina(2.9)
    End Function
    Private Sub PopolniListi()
        ' Item order matters: index 0 holds "artikli" and index 1 holds "ime", and IzvrsiPrikaz
        ' treats index 1 as ordering by name.
        Dim list As New ArrayList()
        lstPodr.Font = New Font(fontTekNum, 9)
        With list
            .Add(New ArrListBox(resTek.GetStrRob("Sifra"), "artikli"))
            .Add(New ArrListBox(resTek.GetStrRob("Ime"), "ime"))
        End With
        With lstPodr
            .DataSource = list
            .DisplayMember = "getIme"
            .ValueMember = "getKod"
        End With
    End Sub
    Protected Overrides Sub IzvrsiPrikaz()
        Const se = True
        Dim Podreduv As Podreduvanje = Podreduvanje.PoSifra
        Dim VoPredh As DaNe = DaNe.Ne
        Dim NeAktivni As DaNe = DaNe.Ne
        Dim PopOstanatiCeni As DaNe = DaNe.Da

        Dim nema As Boolean
        nema = lstOrgEd.DaliECekirano()

        Dim DatumPri, str1 As String
        Dim GrupiraPo As GrupirajPo = GrupirajPo.PoNisto

        Dim Nasl1 As DaNe = DaNe.Da
        Dim Nasl2 As DaNe = DaNe.Da
        ' PopOstanatiCeni starts as Da and becomes Ne only when chDanok is unticked; DrugoLoad
        ' ticks it by default.
        If chDanok.CheckState = CheckState.Unchecked Then
            PopOstanatiCeni = DaNe.Ne
        End If
        ' Only index 1 switches the order, so any other selection keeps PoSifra.
        If lstPodr.SelectedIndex = 1 Then
            Podreduv = Podreduvanje.PoIme
        End If
        If rbCenaNsl1.Checked = False Then
            Nasl1 = DaNe.Ne
        End If
        If rbCenaNsl2.Checked = False Then
            Nasl2 = DaNe.Ne
        End If
        Dim KoiZal As KojaZaliha
        ' The tests run in order, and if none of the first four options is checked the result
        ' falls through to Negativni, so optNeg needs no test of its own.
        If optSite.Checked = se Then
            KoiZal = KojaZaliha.Site
        ElseIf optNeNula.Checked = se Then
            KoiZal = KojaZaliha.NeNula
        ElseIf optPoz.Checked = se Then
            KoiZal = KojaZaliha.Pozitivni
        ElseIf optNula.Checked = se Then
            KoiZal = KojaZaliha.Nula
        Else
            KoiZal = KojaZaliha.Negativni
        End If
        ' With neither grouping option checked (optNe), GrupiraPo keeps PoNisto.
        If optGr.Checked = se Then
            GrupiraPo = GrupirajPo.PoGrupa
        ElseIf optPodg.Checked = se Then
            GrupiraPo = GrupirajPo.PoPodgrupa
        End If

        ' DatumPri always receives the picker's value, but str1 carries that same text only when
        ' date mode is ticked; otherwise the report gets an empty str1.
        If chNaDatum.Checked = False Then
            DatumPri = txtDatum.Value.ToString
            str1 = ""
        Else
            DatumPri = txtDatum.Value.ToString
            str1 = DatumPri
        End If
        ' VoPredh can be Da only when chLok is checked, and chLok is visible and checkable only
        ' while a location is entered.
        If chLok.CheckState = CheckState.Checked Then VoPredh = DaNe.Da
        ' Must run before the report call because it sets KoiOE and may cancel the run.
        VidiKoiOE()
        If GrOrgEdNeNajden Then
            Exit Sub
        End If
        ' Arguments are positional and must match the order of CenovnikSoZaliha's parameters; the
        ' text fields are passed untrimmed.
        IzvMater.CenovnikSoZaliha(KadeIzv, KoiOE, txtArtOd.Text, txtArtDo.Text, _
        txtGr.Text, txtPodg.Text, txtLok.Text, VoPredh, txtKom.Text, Podreduv, KoiZal, _
        PopOstanatiCeni, txtDrugo1.Text, txtDrugo2.Text, txtDrugo3.Text, txtDrugo4.Text, _
        txtDrugo5.Text, txtBrandOd.Text, txtSifZbiren.Text, str1, DatumPri, GrupiraPo, Nasl1, Nasl2)
    End Sub
    ''' <summary>
    ''' Priority is single code, then group, then list. E.g. txtOrgEd "05" gives KoiOE "05" even
    ''' when a group is also typed.
    ''' </summary>
    Private Sub VidiKoiOE()
        Const da = True
        GrOrgEdNeNajden = False
        If Not txtOrgEd.Text.Trim = "" Then
            KoiOE = txtOrgEd.Text.Trim
        ElseIf (Not txtGOrgEd.Text.Trim = "") And txtOrgEd.Text.Trim = "" Then
            Dim bazitaGrOrgEd As New BazaGrOrg
            Dim greMs As Greski
            ' Only a successful lookup of the group sets KoiOE; if it fails, KoiOE is cleared,
            ' the user is told and the report is not run.
            If bazitaGrOrgEd.Podigni(txtGOrgEd.Text, PodigniOpcii.Postoecki, greMs) = da Then
                KoiOE = bazitaGrOrgEd.DajNizaOrgEd
            Else
                KoiOE = Nothing
                GrOrgEdNeNajden = True
                MsgBox(resTek.GetStrRob("p-gr_orged"), MsgBoxStyle.Exclamation)
                Me.ActiveControl = txtGOrgEd
            End If
        Else
            ' Both text fields are blank, so the selection comes from the checked items of
            ' lstOrgEd.
            KoiOE = lstOrgEd.DajCekirani
        End If
    End Sub

    ''' <summary>
    ''' Typing a single org code clears the group field and unchecks the list, keeping the three
    ''' choices exclusive.
    ''' </summary>
    Private Sub txtOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOrgEd.Validated
        If Not txtOrgEd.Text.Trim = "" Then
            txtGOrgEd.Text = ""
            lstOrgEd.Decekiraj()
        End If
    End Sub
    ''' <summary>
    ''' A group code clears the single code and the list checks, for the same exclusivity.
    ''' </summary>
    Private Sub txtGOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtGOrgEd.Validated
        If Not txtGOrgEd.Text = "" Then
            txtOrgEd.Text = ""
            lstOrgEd.Decekiraj()
        End If
    End Sub
    Private Sub chNaDatum_CheckStateChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chNaDatum.CheckStateChanged
        ' Ticking date mode shows the date controls and the price box; unticking hides only the
        ' date controls.
        If chNaDatum.CheckState = CheckState.Checked Then
            txtDatum.Visible = True
            lblDatum.Visible = True
            grboxKojaCena.Visible = True
        Else
            txtDatum.Visible = False
            lblDatum.Visible = False
        End If
    End Sub

    Private Sub txtLok_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtLok.Validated
        ' Clearing the location hides chLok and unchecks it, so a stale tick cannot set VoPredh.
        If Not txtLok.Text.Trim = "" Then
            chLok.Visible = True
        Else
            chLok.Visible = False
            chLok.CheckState = CheckState.Unchecked
        End If
    End Sub
    Private Sub lstOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstOrgEd.Validated
        Const ima = True
        ' Checking any list item clears both text fields, so VidiKoiOE falls through to the list
        ' branch.
        If lstOrgEd.DaliECekirano = ima Then
            txtOrgEd.Text = ""
            txtGOrgEd.Text = ""
        End If
    End Sub
    Protected Overrides Function DefMeniLevo() As String()
        ' The returned array sets which left-menu entries appear and in what order, starting with
        ' the empty first entry.
        Dim Meni() As String = {"", "a-pregorg", "a-pregart", "a-kartart", "a-pregtipdok", _
             "a-analmatdok", "a-ispfakt", "a-kalk", "h-F8p", "h-F11", "h-F12"}
        Return Meni
    End Function
End Class

' Builds and runs the filter screen for the sales-in-period report, whose rows are grouped by the
' dimension picked in the right-hand radio group. NacrtajEkran lays out the tabs and fields.
' DrugoLoad then fills the lists and sets defaults, and IzvrsiPrikaz reads every filter and passes
' them by position to ProdGrpBy. The field KoiPrik carries the codes of the checked display items:
' ProveriCekirani stores them when the main tab is left, and the tab's Paint handler checks the
' matching items again once and then clears the field. Validated and ValueChanged handlers keep
' the three organisational-unit sources exclusive of one another, and they clear the all-dates box
' whenever a date is edited.
#Region "Imports"

Imports System.ComponentModel
Imports WTrgP.IzvKomerc
Imports WTrgP.BazaOrganizacGrupacija
Imports WTrgP.OrgGrupacija
Imports WTrgP.BazaOrganizac

#End Region

Public Class PodgProdGrpBy
    ''' <summary>
    ''' Its container is set to this form in NacrtajEkran, before any field can report an error
    ''' through it.
    ''' </summary>
    Private GreskaProv As New ErrorProvider

    Private cPrivFilt As PrivFilt
    ''' <summary>
    ''' When not blank, DrugoLoad copies this value into the upper article-code bound txtArtDo.
    ''' </summary>
    Private StoricMaxSifArt As String = TekParam.StoricMaxSifArt.Trim
    Private KojaFirma As String = TekParam.KojaFirma.Trim
    ''' <summary>
    ''' Comma-separated list of document types that DrugoLoad checks by default in lstTipDokProd
    ''' once the list is filled.
    ''' </summary>
    Private sTipDokProd() As String = Split(TekParam.TipDokProd, ",")
    Private PrikVredn As String = Zemi.PrikVredn
    Private MeniPC As String = Zemi.MeniOznPC

    Private ZapamtiCek() As String

    ''' <summary>
    ''' Comma-terminated display codes, for example "K,V,"; the Paint handler empties it after using
    ''' it, so it holds a value only between a save and the next repaint.
    ''' </summary>
    Private KoiPrik As String

    Public Sub New(ByVal AktMoznost As String) 'Zosnova = cel tekst standaren,o = opis,m = maska,p = prompt, s = sifra r= referenca
        MyBase.New("", AktMoznost, True)

        Me.InitializeComponent()

    End Sub

    Protected Overrides Function ImeIzvestaj() As String
        Return "PRODA@BA VO PERIOD"
    End Function

    Protected Overrides Function ImeInterno() As String
        ' The user-name prefix makes the internal name different for each user.
        Return ImeNaUserot & "ProdGrpBy"

    End Function

    ''' <summary>
    ''' Order matters here: each NovGroup or NovBezGroup opens a container that the following
    ''' DodPole calls fill until the matching Zavrsi call closes it, and each
    ''' NovTabEden/NovContainer pair sets which tab the next groups land on.
    ''' </summary>
    Protected Overrides Sub NacrtajEkran()

        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("meni-toplist", 550, fontTekNum, 9, 880)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)
        NovContainer(pnlLev)

        NovTabCelAnchorGore(MojTabCel, 390)

        NovTabEden("prazen", MojTabOsnoven, MojTabCel)   'napravi tab na ekranot
        NovContainer(MojTabOsnoven)

        NovGroup(grboxSelect, MojTabOsnoven, "prazen")
        DodPoleOpis("p-OE", 6, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)
        DodPoleOpis("p-gr_orged", 6, lblGOrgEd, txtGOrgEd, lblGImeOrgEd, 10)
        DodPole("m-datdok", 8, lblOd, txtOd)
        DodPoleDesnoTxt(1, 8, lblOd, txtDo)
        ' chSite gets its caption only in DrugoLoad. When checked, IzvrsiPrikaz sends empty date
        ' strings instead of the Od/Do values.
        DodPole("prazen", 9, lblch, chSite)

        ZavrsiGroup(390)

        NovGroup(grboxPrik, MojTabOsnoven, "prazen")
        DodPole("p-prik", 16, lblPrikazi, lstPrikazi)
        NadoluTekMe(2.4)
        ZavrsiGroup(390)

        NovGroupRadio(grboxKoiCeni, MojTabOsnoven, "meni-cena")
        DodPoleRadio("mp-So_danok", optSoDDV)
        DodPoleRadio("p-bez_ddv", optBezDDV)
        DodPoleRadio("p-bez_rab", optBezRab)
        DodPoleRadio("p-nps", optNPS)
        ZavrsiGroupRadio(190)    'zatvori container za grupata

        NovTabEden("podelba", MojTabPodelba, MojTabCel) 'napravi tab za ekranot
        NovContainer(MojTabPodelba)

        NovGroup(grboxPodKom, MojTabPodelba, "p-pod_kom")
        DodPoleOpis(AltIm.NajdiOpcImeMaska("meni-kdr1"), 4, lblPod1, txtPod1, lblImePod1, 10)
        DodPoleOpis(AltIm.NajdiOpcImeMaska("meni-kdr2"), 4, lblPod2, txtPod2, lblImePod2, 10)
        DodPoleOpis(AltIm.NajdiOpcImeMaska("meni-kdr3"), 4, lblPod3, txtPod3, lblImePod3, 10)
        DodPoleOpis(AltIm.NajdiOpcImeMaska("podelba4"), 4, lblPod4, txtPod4, lblImePod4, 10)
        DodPoleOpis(AltIm.NajdiOpcImeMaska("podelba5"), 4, lblPod5, txtPod5, lblImePod5, 10)
        DodPoleOpis(AltIm.NajdiOpcImeMaska("podelba6"), 4, lblPod6, txtPod6, lblImePod6, 10)
        DodPoleOpis(AltIm.NajdiOpcImeMaska("podelba7"), 4, lblPod7, txtPod7, lblImePod7, 10)
        ZavrsiGroup(390)    'zatvori container za grupata

        NovTabEden("p-dr_filtri", MojTabVtor, MojTabCel) 'napravi tab za ekranot
        NovContainer(MojTabVtor)

        NovBezGroup()
        DodPoleOpisMe("p-art_od", 6, lblArt, txtArtOd, lblImeArt, 15)
        DodPoleOpisMe("p-art_do", 6, lblArtDo, txtArtDo, lblImeArtDo, 15)
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("p-tip_kup"), 11, lblTipKup, txtTipKup, lblImeKup, 10)
        DodPoleOpisMe("m-nivo", 6, lblNivo, txtNivo, lblImeNivo, 10)
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("p-komint_kto"), 6, lblKom, txtKom, lblImeKom, 10)
        DodPoleOpisMe("Grupa", 6, lblGr, txtGr, lblImeGr, 10)
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("Podgrupa"), 6, lblPodg, txtPodg, lblImePodg, 10)
        DodPoleMe("Lokacija", 10, lblLok, txtLok)
        DodPoleOpisMe("prazen", 4, lblSifraTip, txtSifraTip, lblImeSifraTip, 10)
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("brand"), 4, lblBrands, txtBrandOd, lblImeBrand, 10)
        ZavrsiNovBezGroup()

        NovTabEden("p-dr_filtri", MojTabDok, MojTabCel) 'napravi tab za ekranot
        NovContainer(MojTabDok)

        NovBezGroup()
        DodPoleMe("meni-TD", 16, lblTipDokProd, lstTipDokProd)
        NadoluTekMe(4.6)

        DodPoleMe("m-region", 12, lblReg, lstReg)
        NadoluTekMe(1.2)
        DodPoleMe(AltIm.NajdiOpcImeMaska("p-grad"), 10, lblGradovi, lstGradovi)
        ZavrsiNovBezGroup()

        NovContainer(pnlDesen)
        NovGroupRadio(grboxLevo, pnlDesen, "p-red")   'napravi nov kontejner i group za grupata
        DodPoleRadio(AltIm.NajdiOpcImeMaska("meni-kdr1"), optLevoKD1)
        DodPoleRadio(AltIm.NajdiOpcImeMaska("meni-kdr2"), optLevoKD2)
        DodPoleRadio(AltIm.NajdiOpcImeMaska("meni-kdr3"), optLevoKD3)
        DodPoleRadio(AltIm.NajdiOpcImeMaska("podelba4"), optLevoKD4)
        DodPoleRadio(AltIm.NajdiOpcImeMaska("podelba5"), optLevoKD5)
        DodPoleRadio(AltIm.NajdiOpcImeMaska("podelba6"), optLevoKD6)
        DodPoleRadio(AltIm.NajdiOpcImeMaska("podelba7"), optLevoKD7)
        DodPoleRadio(AltIm.NajdiOpcImeMaska("p-grad"), optLevoGR)
        DodPoleRadio("m-region", optLevoRE)
        ' Added with an empty caption; DrugoLoad later copies the customer-type label text onto
        ' it.
        DodPoleRadio("prazen", optLevoTipKup)
        DodPoleRadio("m-nivo", optLevoNivo)
        DodPoleRadio("meni-OE", optLevoOE)
        ' Both travel-agent options share one base caption; DrugoLoad appends different suffixes
        ' so the two can be told apart.
        DodPoleRadio(AltIm.NajdiOpcImeMaska("p-komerc"), optLevoPatnikT)
        DodPoleRadio(AltIm.NajdiOpcImeMaska("p-komerc"), optLevoPatnikI)

        ZavrsiGroupRadio(190)

        NovBezGroup()
        DodPoleMe("p-OE", 10, lblLstOE, lstOrgEd)
        NadoluTekMe(1.2)

        DodPoleMe("p-podr", 12, lblPodr, lstPodr)

        DodPoleMe("prazen", 15, lblRazbij, chRazbij)
        DodPoleMe("meni-komint", 6, lblSifra, txtSifraOd)
        DodPoleMeDesnoTxt(1, 6, lblSifra, txtSifraDo)
        DodPoleMe("prazen", 30, lblImeSifraOd, lblImeSifraOd)
        ZavrsiNovBezGroup()
        DefContainer()

    End Sub

    Protected Overrides Sub DrugoLoad()

        Me.ActiveControl = txtOrgEd
        optLevoKD1.Checked = True
        optSoDDV.Checked = True
        ' Setting the value raises txtOd_ValueChanged, which unchecks chSite, so the all-dates box
        ' starts cleared.
        txtOd.Value = PrvDatumGod(DateAndTime.Now)
        chSite.Text = resTek.GetStrRob("p-check")
        If KojaFirma <> "CALNOREL" Then
            txtOd.Value = PrvDatumGod(DateAndTime.Now)
        End If

        PopolniListi()
        ' Index 0 is the by-code ordering; IzvrsiPrikaz reads this list by index, not by value.
        lstPodr.SetSelected(0, True)
        lstOrgEd.Height = 60
        lstOrgEd.Width = 200
        lstOrgEd.PopolniLista("OrgEd")
        If KojaFirma = "WELBEVIO" Then
            chRazbij.CheckState = CheckState.Checked
        End If
        chRazbij.Text = resTek.GetStrRob("p-razbij")
        lstGradovi.Height = 60
        lstGradovi.Width = 200
        lstGradovi.PopolniLista("Grad")
        lblImeSifraOd.Left = lblSifra.Left
        ' A blank parameter leaves the upper article bound empty.
        If StoricMaxSifArt <> "" Then
            txtArtDo.Text = StoricMaxSifArt
        End If

        lstReg.Height = 60
        lstReg.Width = 200
        lstReg.PopolniLista("Gregion")
        ' The radio was created with an empty caption, so it borrows the label text that
        ' DodPoleOpisMe built for the customer-type field.
        optLevoTipKup.Text = lblTipKup.Text
        IminjataPostavi()

        grboxDesno.Top = grboxLevo.Top
        grboxDesno.Left += grboxLevo.Width + 10
        ' Fills the document types from the stored procedure and then checks those named in the
        ' TekParam list.
        lstTipDokProd.PopolLstOdProcedura("sp_PodigniMatTipDok", "sifra_za", "1")
        lstTipDokProd.CekirajOdLista(sTipDokProd)
        lstTipDokProd.Height = 150
        lstTipDokProd.Width = 200
        grboxKoiCeni.Top -= 8
        optLevoPatnikT.Text = optLevoPatnikT.Text & resTek.GetString("p-tek")
        optLevoPatnikI.Text = optLevoPatnikI.Text & resTek.GetString("p-ist")

        ' PopolniLista must run before the SetItemChecked calls, because they address items by
        ' index.
        PopolniLista()
        ' With all four items the first three are quantity, brand and value. When the value item
        ' is left out, index 2 is the last item instead.
        lstPrikazi.SetItemChecked(0, True)
        lstPrikazi.SetItemChecked(1, True)
        lstPrikazi.SetItemChecked(2, True)
        ' Seeds KoiPrik from the default checks so the first Paint of the main tab keeps them.
        ProveriCekirani()

        ' Runs last, after the fields exist and are named, because RazresiPrivil works on the
        ' whole form.
        PostaviPrivFilt()
    End Sub

    ''' <summary>
    ''' Item order fixes the indexes used elsewhere: K=0, B=1, then V=2 when present, and T always
    ''' last.
    ''' </summary>
    Private Sub PopolniLista()
        Dim arrListBox As New ArrayList

        With arrListBox
            .Add(New ArrListBox(resTek.GetStrRob("p-kolicina"), "K"))
            If KojaFirma = "SOLROZO" Then
                .Add(New ArrListBox(resTek.GetStrRob("p-ssu"), "B"))
            Else
                .Add(New ArrListBox(resTek.GetStrRob("kolkubrand"), "B"))
            End If
            ' The value item is left out only when PrikVredn is "N" and MeniPC is "WRG" at the
            ' same time; either one differing keeps it.
            If PrikVredn <> "N" OrElse MeniPC <> "WRG" Then
                .Add(New ArrListBox(resTek.GetStrRob("sto"), "V"))
            End If
            .Add(New ArrListBox(resTek.GetStrRob("mp-bruto"), "T"))
        End With

        ' DataSource, DisplayMember and ValueMember make SelectedValue return the one-letter code
        ' that DajCekirani collects.
        With lstPrikazi
            .DataSource = arrListBox
            .DisplayMember = "getIme"
            .ValueMember = "getKod"
            .Height += 80
        End With
    End Sub

    Protected Overrides Sub DrugoLoadPoUserPref()
        PostaviDefSifBrand(txtBrandOd)
    End Sub

    ''' <summary>
    ''' Gives the controls fixed Name values, independent of the designer names, for any code that
    ''' finds controls by Name.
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
        txtNivo.Name = "tNivo"
        chRazbij.Name = "cRazbij"
        optSoDDV.Name = "oSoDDV"
        optBezDDV.Name = "oBezDDV"
        optNPS.Name = "oNPS"
        optLevoKD1.Name = "oLevoKD1"
        optLevoKD2.Name = "oLevoKD2"
        optLevoKD3.Name = "oLevoKD3"
        optLevoKD4.Name = "oLevoKD4"
        optLevoKD5.Name = "oLevoKD5"
        optLevoKD6.Name = "oLevoKD6"
        optLevoKD7.Name = "oLevoKD7"
        optLevoGR.Name = "oLevoGR"
        optLevoRE.Name = "oLevoRE"
        optLevoTipKup.Name = "oLevoTipKup"
        optLevoNivo.Name = "oLevoNivo"
        optLevoOE.Name = "oLevoOE"
        optLevoPatnikT.Name = "oLevoPatnikT"
        optLevoPatnikI.Name = "oLevoPatnikI"
        lstPodr.Name = "olbPodr"
        txtOd.Name = "dtOd"
        txtDo.Name = "dtDo"
        chSite.Name = "cSite"

    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        Return ZgolemenaVisina(2.9)

    End Function
    Protected Overrides Sub NaknPoPotv()
        Me.ActiveControl = txtOrgEd
    End Sub
    ''' <summary>
    ''' Both entries carry an empty code, so their order alone tells them apart: IzvrsiPrikaz treats
    ''' index 1 as ordering by name.
    ''' </summary>
    Private Sub PopolniListi()
        Dim arrListBox As New ArrayList
        lstPodr.Font = New System.Drawing.Font(fontTekNum, 9)

        With arrListBox
            .Add(New ArrListBox(resTek.GetStrRob("Sifra"), ""))
            .Add(New ArrListBox(resTek.GetStrRob("p-azbucen"), ""))
        End With

        With lstPodr
            .DataSource = arrListBox
            .DisplayMember = "getIme"
            .ValueMember = "getKod"
        End With
    End Sub

    Protected Overrides Sub IzvrsiPrikaz()

        Const CEKIRANO As Boolean = True
        Dim datod As String = ""
        Dim datdo As String = ""
        Dim BrojCekirani As Integer
        Dim sGradovi, [StoP] As String
        Dim KoiCeni As KojaCena
        Dim nivokomer As PodreduvanjeKomerc = PodreduvanjeKomerc.PoSifra
        Dim orgedgrupa As String = ""
        Dim orgedgrupanad As String = ""
        Dim KoiLevo As String
        Dim RazdeliPodelba As DaNe = DaNe.Ne             'definiranje na modalitetot za podelba na prikazot
        Dim TipDokProd As String

        sGradovi = lstGradovi.DajCekiraniPoNovo
        [StoP] = lstReg.DajCekiraniPoNovo
        TipDokProd = lstTipDokProd.DajCekiraniPoNovo

        ' Default price mode for the with-tax option; the option checks further down replace it.
        KoiCeni = KojaCena.Krajna

        BrojCekirani = lstPrikazi.KolkuImaCekirani

        KoiLevo = "D1"
        ' With no display item checked, the message is shown and no report is produced.
        If BrojCekirani < 1 Then
            Por("OdbPodatok")
            Exit Sub
        End If

        KoiPrik = DajCekirani(lstPrikazi)

        ' Radio buttons in one group allow one checked option, so the first match in this chain
        ' decides. If none matches, the grouping stays "D1".
        If optLevoKD2.Checked = CEKIRANO Then
            KoiLevo = "D2"
        ElseIf optLevoKD3.Checked = CEKIRANO Then
            KoiLevo = "D3"
        ElseIf optLevoKD4.Checked = CEKIRANO Then
            KoiLevo = "D4"
        ElseIf optLevoKD5.Checked = CEKIRANO Then
            KoiLevo = "D5"
        ElseIf optLevoKD6.Checked = CEKIRANO Then
            KoiLevo = "D6"
        ElseIf optLevoKD7.Checked = CEKIRANO Then
            KoiLevo = "D7"
        ElseIf optLevoGR.Checked = CEKIRANO Then
            KoiLevo = "GR"
        ElseIf optLevoRE.Checked = CEKIRANO Then
            KoiLevo = "RE"
        ElseIf optLevoTipKup.Checked = CEKIRANO Then
            KoiLevo = "TK"
        ElseIf optLevoNivo.Checked = CEKIRANO Then
            KoiLevo = "NI"
        ElseIf optLevoOE.Checked = CEKIRANO Then
            KoiLevo = "OE"
        ElseIf optLevoPatnikI.Checked = CEKIRANO Then
            KoiLevo = "PI"
        ElseIf optLevoPatnikT.Checked = CEKIRANO Then
            KoiLevo = "PT"
        End If

        ' A single unit typed in txtOrgEd takes precedence, then a unit group, and only then the
        ' checked units in lstOrgEd. When the group fails to load, orgedgrupanad stays empty.
        If txtOrgEd.Text.Trim <> "" Then
            orgedgrupa = txtOrgEd.Text.Trim
        ElseIf txtGOrgEd.Text.Trim <> "" And txtOrgEd.Text.Trim = "" Then
            Dim OrgGrup As BazaGrOrg
            Dim GrM As Greski
            OrgGrup = New BazaGrOrg
            If OrgGrup.Podigni(txtGOrgEd.Text, PodigniOpcii.Postoecki, GrM) = True Then
                orgedgrupanad = OrgGrup.DajNizaOrgEd
            End If
        Else
            orgedgrupanad = lstOrgEd.DajCekiraniPoNovo
        End If

        If lstPodr.SelectedIndex = 1 Then nivokomer = PodreduvanjeKomerc.PoIme

        If optBezDDV.Checked = CEKIRANO Then
            KoiCeni = KojaCena.SoRabat
        ElseIf optBezRab.Checked = CEKIRANO Then
            KoiCeni = KojaCena.Osnovna
        ElseIf optNPS.Checked = CEKIRANO Then
            KoiCeni = KojaCena.DeviznaNPS
        End If
        If chRazbij.CheckState = CheckState.Checked Then
            RazdeliPodelba = DaNe.Da
        End If

        ' Convert.ToString formats the dates with the current culture. When chSite is checked both
        ' stay empty strings.
        If chSite.Checked = False Then
            datod = Convert.ToString(txtOd.Value)
            datdo = Convert.ToString(txtDo.Value)
        End If

        ' The arguments are positional and must match ProdGrpBy's parameter order exactly; note
        ' that RazdeliPodelba sits between the second and third division codes, and the sixth and
        ' seventh come last.
        ProdGrpBy(KadeIzv,
        orgedgrupa,
        orgedgrupanad,
        datod,
        datdo,
        txtArtOd.Text,
        txtArtDo.Text,
        txtSifraOd.Text,
        txtSifraDo.Text,
        nivokomer,
        txtKom.Text,
        txtGr.Text,
        txtPodg.Text,
        txtLok.Text.Trim,
        txtTipKup.Text,
        txtBrandOd.Text,
        txtNivo.Text,
        txtPod1.Text,
        txtPod2.Text,
        RazdeliPodelba,
        txtPod3.Text,
        txtPod4.Text,
        txtPod5.Text,
        txtSifraTip.Text,
        [StoP],
        sGradovi,
        KoiLevo,
        KoiCeni,
        TipDokProd,
        KoiPrik,
        txtPod6.Text,
        txtPod7.Text)
    End Sub

    ''' <summary>
    ''' Typing a single unit clears the group code and the checked list, so IzvrsiPrikaz never sees
    ''' two unit sources at once.
    ''' </summary>
    Private Sub txtOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOrgEd.Validated
        If txtOrgEd.Text.Trim <> "" Then
            txtGOrgEd.Text = ""
            lstOrgEd.Decekiraj()
        End If
    End Sub
    Private Sub txtGOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtGOrgEd.Validated
        If txtGOrgEd.Text.Trim <> "" Then
            txtOrgEd.Text = ""
            lstOrgEd.Decekiraj()
        End If
    End Sub

    ''' <summary>
    ''' Checking units in the list clears both text fields, completing the three-way exclusion.
    ''' </summary>
    Private Sub lstOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstOrgEd.Validated
        Const POZ As Boolean = True
        If lstOrgEd.DaliECekirano = POZ Then
            txtOrgEd.Text = ""
            txtGOrgEd.Text = ""
        End If
    End Sub

    ''' <summary>
    ''' Editing either date means the user wants a range, so the all-dates option is cleared.
    ''' </summary>
    Private Sub txtOd_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOd.ValueChanged
        chSite.Checked = False
    End Sub
    Private Sub txtDo_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDo.ValueChanged
        chSite.Checked = False
    End Sub

    ''' <summary>
    ''' Selects each checked item in turn so that SelectedValue returns its code, which moves the
    ''' list's selection as a side effect. Example: with K and V checked the result is "K,V,"; with
    ''' nothing checked it is "".
    ''' </summary>
    Private Shared Function DajCekirani(ByVal lst As OpstChkListBox) As String
        Const POZ As Boolean = True
        Dim OznKor As String = ""
        Dim Cek As Integer = 0

        For Cek = 0 To lst.Items.Count - 1
            If lst.GetItemChecked(Cek) = POZ Then
                lst.SetSelected(Cek, True)
                OznKor &= lst.SelectedValue & ","
            End If
        Next
        Return OznKor

    End Function

    ''' <summary>
    ''' Saves the checked codes on leaving the main tab so that the Paint handler can restore them
    ''' when the tab is drawn again.
    ''' </summary>
    Private Sub MojTabOsnoven_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles MojTabOsnoven.Leave
        ProveriCekirani()

    End Sub
    Private Sub ProveriCekirani()
        Dim BrojCek As Integer


        BrojCek = lstPrikazi.KolkuImaCekirani
        ' Cleared first so that a list with nothing checked stores an empty string rather than
        ' older codes.
        KoiPrik = ""
        If BrojCek > 0 Then
            KoiPrik = DajCekirani(lstPrikazi)
        End If
    End Sub

    ''' <summary>
    ''' Re-checks the display items from the codes kept in KoiPrik, on the first repaint after they
    ''' were kept. InStr only matches correctly while every code is a single distinct letter.
    ''' </summary>
    Private Sub MojTabOsnoven_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles MojTabOsnoven.Paint
        If InStr(KoiPrik, "K") > 0 Then
            lstPrikazi.SetItemChecked(0, True)
        End If
        If InStr(KoiPrik, "B") > 0 Then
            lstPrikazi.SetItemChecked(1, True)
        End If

        If InStr(KoiPrik, "V") > 0 Then
            lstPrikazi.SetItemChecked(2, True)
        End If

        If InStr(KoiPrik, "T") > 0 Then
            ' The last index is used because T's position depends on whether the value item was
            ' added.
            lstPrikazi.SetItemChecked(lstPrikazi.Items.Count - 1, True)
        End If
        KoiPrik = ""

    End Sub
    ''' <summary>
    ''' The division fields and txtKom get their privilege names before PrivFilt is created, so
    ''' RazresiPrivil sees them when it processes the form for AktMoznost.
    ''' </summary>
    Private Sub PostaviPrivFilt()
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

End Class

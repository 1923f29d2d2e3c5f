' Builds a parameter screen whose controls collect report filters and pass them in one call to
' IzvKomerc.ProdGodPlan. The constructor creates every control, NacrtajEkran places them on tabs
' and a right-hand panel, DrugoLoad fills the lists and sets defaults, and IzvrsiPrikaz reads them
' back, checks the date range and makes the call. The PocnuvaSo setting is read once per instance;
' it decides whether two extra fields are laid out and whether txtPodg_Validated ticks
' chPocnuvaSo. Two Validated handlers keep the txtOrgEd and txtGOrgEd boxes mutually exclusive.
Imports WTrgP.DaNe
Imports System.Windows.Forms
Imports WTrgP.PodreduvanjeKomerc
Imports WTrgP.modPrv
Imports WTrgP.TekProm.TipoviMaski
Imports WTrgP.IzvKomerc
Imports WTrgP.UnvFunkcii


Public Class PodgProdPlan
    Inherits PodgOpst

    ''' <summary>
    ''' Shared by txtIstTek, txtKolkuMesta and the five Drugo boxes; it is bound to this form in
    ''' NacrtajEkran before any of them can report an error.
    ''' </summary>
    Dim GreskaProv As New ErrorProvider()

    ''' <summary>
    ''' Comma-separated list from TekParam, split once; DrugoLoad uses these codes to pre-check
    ''' items in lstTipDokProd after that list is filled.
    ''' </summary>
    Private sTipDokProd As String() = Split(TekParam.TipDokProd, ",")
    ''' <summary>
    ''' Compared only with "D": that value adds chPocnuvaSo and txtKolkuMesta to the layout and lets
    ''' txtPodg_Validated tick chPocnuvaSo.
    ''' </summary>
    Private PocnuvaSo As String = TekParam.ZemiStr("PodgPocnuvaSo")


    ''' <summary>
    ''' Every control must exist before InitializeComponent runs, because the base class lays them
    ''' out through NacrtajEkran.
    ''' </summary>
    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost, True)
        MojTabOsnoven = New OpstEdenTabPage("", TipoviEkrani.Podg)
        MojTabVtor = New OpstEdenTabPage("", TipoviEkrani.Podg)
        MojTabTret = New OpstEdenTabPage("", TipoviEkrani.Podg)
        MojTabPatnik = New OpstEdenTabPage("", TipoviEkrani.Podg)
        MojTabBrand = New OpstEdenTabPage("", TipoviEkrani.Podg)
        MojTabPodelba = New OpstEdenTabPage("", TipoviEkrani.Podg)
        lblOrgEd = New Label()
        lblImeOrgEd = New Label()
        txtOrgEd = New TugaSifra("OrgEd", 6, lblImeOrgEd, Nothing)
        lblGOrgEd = New Label()
        lblGImeOrgEd = New Label()
        txtGOrgEd = New TugaSifra("GrOrg", 6, lblGImeOrgEd, True, Nothing)
        lblLstOE = New Label()
        lstOrgEd = New OpstChkListBox()
        lblGradovi = New Label()
        lstGradovi = New OpstChkListBox()
        lblPat = New Label()
        lstPat = New OpstChkListBox()
        lblIstTek = New Label()
        txtIstTek = New StrTextBox(1, "TI", False, GreskaProv)
        lblOpisIstTek = New Label()
        lblTipDokProd = New Label()
        lstTipDokProd = New OpstChkListBox()
        lblOd = New Label()
        lblDo = New Label()
        txtOd = New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
        txtDo = New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
        lblch = New Label()
        chDatVnes = New OpstCheckBox()
        lblTipKup = New Label()
        lblImeKup = New Label()
        txtTipKup = New TugaSifra("Gtipkup", 11, lblImeKup, True, Nothing)
        lblSifraTip = New Label()
        lblImeSifraTip = New Label()
        txtSifraTip = New TugaSifra("TipKomint", 3, lblImeSifraTip, True, Nothing)
        lblPodr = New Label()
        lstPodr = New OpstListBox()
        lblArt = New Label()
        lblImeArt = New Label()
        txtArtOd = New TugaSifra("KatArt", 6, lblImeArt, Nothing)
        lblArtDo = New Label()
        lblImeArtDo = New Label()
        txtArtDo = New TugaSifra("KatArt", 6, lblImeArtDo, Nothing)
        lblKom = New Label()
        lblImeKom = New Label()
        txtKom = New TugaSifra("Komint", 6, lblImeKom, Nothing)
        lblGr = New Label()
        lblImeGr = New Label()
        txtGr = New TugaSifra("Grupi", 3, lblImeGr, Nothing)
        lblPodg = New Label()
        lblImePodg = New Label()
        txtPodg = New TugaSifra("Podgrupi", 6, lblImePodg, Nothing)
        lblKolkuMesta = New Label()
        txtKolkuMesta = New StrTextBox(1, "23456", False, GreskaProv)
        lblOpisKolkuMesta = New Label()
        lblPocnuvaSo = New Label()
        chPocnuvaSo = New OpstCheckBox()
        lblLok = New Label()
        txtLok = New OpstTextBox()
        lblSifra = New Label()
        lblImeSifra = New Label()
        lblImeSifraOd = New Label()
        txtSifraOd = New TugaSifra("Komint", 6, lblImeSifraOd, Nothing)
        txtSifraDo = New TugaSifra("Komint", 6, lblImeSifra, Nothing)
        lblBrands = New Label()
        lblImeBrand = New Label()
        txtBrandOd = New TugaSifra("DrgPodel", 4, lblImeBrand, Nothing, True)
        lblPod1 = New Label()
        lblImePod1 = New Label()
        txtPod1 = New TugaSifra("KDrugo1", 4, lblImePod1, Nothing, True)
        lblPod2 = New Label()
        lblImePod2 = New Label()
        txtPod2 = New TugaSifra("KDrugo2", 4, lblImePod2, Nothing, True)
        lblPod3 = New Label()
        lblImePod3 = New Label()
        txtPod3 = New TugaSifra("KDrugo3", 4, lblImePod3, Nothing, True)
        lblPod4 = New Label()
        lblImePod4 = New Label()
        txtPod4 = New TugaSifra("KDrugo4", 4, lblImePod4, Nothing, True)
        lblPod5 = New Label()
        lblImePod5 = New Label()
        txtPod5 = New TugaSifra("KDrugo5", 4, lblImePod5, Nothing, True)
        lblImeDr1 = New Label()
        lblImeDr2 = New Label()
        lblImeDr3 = New Label()
        lblImeDr4 = New Label()
        lblImeDr5 = New Label()
        lblDr1 = New Label()
        lblDr2 = New Label()
        lblDr3 = New Label()
        lblDr4 = New Label()
        lblDr5 = New Label()
        txtDrugo1 = New TugaSifra("Drugo1", 4, lblImeDr1, GreskaProv, True)
        txtDrugo2 = New TugaSifra("Drugo2", 4, lblImeDr2, GreskaProv, True)
        txtDrugo3 = New TugaSifra("Drugo3", 4, lblImeDr3, GreskaProv, True)
        txtDrugo4 = New TugaSifra("Drugo4", 4, lblImeDr4, GreskaProv, True)
        txtDrugo5 = New TugaSifra("Drugo5", 4, lblImeDr5, GreskaProv, True)
        lblReg = New Label()
        lstReg = New OpstChkListBox()
        lblStavki = New Label()
        chStavki = New OpstCheckBox()
        grboxSelect = New GroupBox()
        grboxPodKom = New GroupBox()
        grboxPodArt = New GroupBox()
        InitializeComponent()

    End Sub

    ''' <summary>
    ''' The returned text is used by the base class as the report title.
    ''' </summary>
    Protected Overrides Function ImeIzvestaj() As String

        Return "GODI[EN PLAN I OSTVARENA PRODA@BA"

    End Function

    ''' <summary>
    ''' Layout order matters: each NovTabEden/NovContainer pair opens a tab, and the DodPole calls
    ''' that follow place controls in it until the next container is opened. The left panel holds
    ''' the tabs; the right panel, opened last, holds the check lists.
    ''' </summary>
    Protected Overrides Sub NacrtajEkran()

        ' Lets the shared ErrorProvider draw its icons next to controls on this form.
        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("meni-toplist", 550, TekProm.fontTekNum, 9, 880)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)
        NovContainer(pnlLev)
        NovTabCelAnchorGore(MojTabCel, 380)
        NovTabEden("prazen", MojTabOsnoven, MojTabCel)
        NovContainer(MojTabOsnoven)


        NovGroup(grboxSelect, MojTabOsnoven, "prazen")
        DodPoleOpis("p-OE", 6, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)
        DodPoleOpis("p-gr_orged", 6, lblGOrgEd, txtGOrgEd, lblGImeOrgEd, 10)
        DodPole("m-datdok", 8, lblOd, txtOd)
        DodPoleDesnoTxt(1, 8, lblOd, txtDo)
        DodPole("prazen", 9, lblch, chDatVnes)
        DodPole("meni-komint", 6, lblSifra, txtSifraOd)
        DodPoleDesnoTxt(1, 6, lblSifra, txtSifraDo)
        DodPole("prazen", 30, lblImeSifraOd, lblImeSifraOd)

        ZavrsiGroup(390)

        NovBezGroup()
        DodPoleMe("prazen", 15, lblStavki, chStavki)

        ZavrsiNovBezGroup()
        NovTabEden("podelba", MojTabPodelba, MojTabCel)
        NovContainer(MojTabPodelba)
   

        NovGroup(grboxPodKom, MojTabPodelba, "p-pod_kom")
        DodPoleOpis(AltIm.NajdiOpcImeMaska("meni-kdr1"), 4, lblPod1, txtPod1, lblImePod1, 10)
        DodPoleOpis(AltIm.NajdiOpcImeMaska("meni-kdr2"), 4, lblPod2, txtPod2, lblImePod2, 10)
        DodPoleOpis(AltIm.NajdiOpcImeMaska("meni-kdr3"), 4, lblPod3, txtPod3, lblImePod3, 10)
        DodPoleOpis(AltIm.NajdiOpcImeMaska("podelba4"), 4, lblPod4, txtPod4, lblImePod4, 10)

        DodPoleOpis(AltIm.NajdiOpcImeMaska("podelba5"), 4, lblPod5, txtPod5, lblImePod5, 10)


        ZavrsiGroup(390)
        NovGroup(grboxPodArt, MojTabPodelba, "p-pod_art")

        DodPoleOpis(AltIm.NajdiOpcImeMaska("p-pod_art1"), 4, lblDr1, txtDrugo1, lblImeDr1, 15)
        DodPoleOpis(AltIm.NajdiOpcImeMaska("p-pod_art2"), 4, lblDr2, txtDrugo2, lblImeDr2, 15)
        DodPoleOpis(AltIm.NajdiOpcImeMaska("p-pod_art3"), 4, lblDr3, txtDrugo3, lblImeDr3, 15)
        DodPoleOpis(AltIm.NajdiOpcImeMaska("p-pod_art4"), 4, lblDr4, txtDrugo4, lblImeDr4, 15)

        DodPoleOpis(AltIm.NajdiOpcImeMaska("p-pod_art5"), 4, lblDr5, txtDrugo5, lblImeDr5, 15)
        ZavrsiGroup(390)

        NovTabEden("meni-TD", MojTabTret, MojTabCel)
        NovContainer(MojTabTret)
        NovBezGroup()
        DodPoleMe("p-izlez", 16, lblTipDokProd, lstTipDokProd)
        ZavrsiNovBezGroup()

        NovTabEden("p-dr_filtri", MojTabVtor, MojTabCel)
        NovContainer(MojTabVtor)

        NovBezGroup()
        DodPoleOpisMe("p-art_od", 6, lblArt, txtArtOd, lblImeArt, 15)
        DodPoleOpisMe("p-art_do", 6, lblArtDo, txtArtDo, lblImeArtDo, 15)
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("p-tip_kup"), 11, lblTipKup, txtTipKup, lblImeKup, 10)
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("p-komint_kto"), 6, lblKom, txtKom, lblImeKom, 10)
        DodPoleOpisMe("Grupa", 6, lblGr, txtGr, lblImeGr, 10)
        ' The checkbox and the digit-count field are laid out only when the setting is "D";
        ' otherwise chPocnuvaSo stays unchecked unless code sets it.
        If PocnuvaSo = "D" Then
            DodPoleMe("prazen", 10, lblPocnuvaSo, chPocnuvaSo)
        End If
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("Podgrupa"), 6, lblPodg, txtPodg, lblImePodg, 10)
        If PocnuvaSo = "D" Then

            DodPoleOpisMe("p-grp_po", 2, lblKolkuMesta, txtKolkuMesta, lblOpisKolkuMesta, 10)
        End If
        DodPoleMe("Lokacija", 10, lblLok, txtLok)
        DodPoleOpisMe("prazen", 4, lblSifraTip, txtSifraTip, lblImeSifraTip, 10)
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("brand"), 4, lblBrands, txtBrandOd, lblImeBrand, 10)
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("p-tip_kup"), 11, lblTipKup, txtTipKup, lblImeKup, 10)
        ZavrsiNovBezGroup()
        NovContainer(pnlDesen)
        NovBezGroup()
        ' Each NadoluTekMe call moves the next list down, keeping the stacked check lists from
        ' overlapping.
        NadoluTekMe(0.01)
        DodPoleMe("p-OE", 10, lblLstOE, lstOrgEd)
        NadoluTekMe(1.2)
        DodPoleMe(AltIm.NajdiOpcImeMaska("p-grad"), 10, lblGradovi, lstGradovi)
        NadoluTekMe(1.2)
        DodPoleMe("m-region", 12, lblReg, lstReg)
        NadoluTekMe(1.2)
        DodPoleMe("m-patnici", 12, lblPat, lstPat)
        NadoluTekMe(1.2)
        DodPoleOpisMe("prazen", 2, lblIstTek, txtIstTek, lblOpisIstTek, 10)
        DodPoleOpisMe("prazen", 4, lblSifraTip, txtSifraTip, lblImeSifraTip, 10)
        DodPoleMe("p-podr", 12, lblPodr, lstPodr)


        ZavrsiNovBezGroup()
        DefContainer()

    End Sub

    ''' <summary>
    ''' Runs on load. The start date defaults to the value DatVre.PrvDatumGod returns for the
    ''' current time; the end date is left as the control's default.
    ''' </summary>
    Protected Overrides Sub DrugoLoad()

        Me.ActiveControl = txtOrgEd
        txtOd.Value = DatVre.PrvDatumGod(Now)
        PopolniListi()
        lstOrgEd.Height = 60
        lstOrgEd.Width = 200
        lstOrgEd.PopolniLista("OrgEd")
        lstTipDokProd.Height = 150
        lstTipDokProd.Width = 200
        lstGradovi.Height = 60
        lstGradovi.Width = 200
        lstGradovi.PopolniLista("Grad")
        ' The list must be filled from the stored procedure before CekirajOdLista, or there would
        ' be no items to match the configured codes against.
        lstTipDokProd.PopolLstOdProcedura("sp_PodigniMatTipDok", "sifra_za", "1")
        lstTipDokProd.CekirajOdLista(sTipDokProd)
        lblImeSifraOd.Left = lblSifra.Left
        lstReg.Height = 60
        lstReg.Width = 200
        lstReg.PopolniLista("Gregion")
        lstPat.Height = 60
        lstPat.Width = 200
        lstPat.PopolniLista("Patnici")

        chDatVnes.Left = txtDo.Left
        chDatVnes.Text = resTek.GetStrRob("p-po_datvnes")
        chPocnuvaSo.Text = resTek.GetStrRob("p-pocnuva_so")

        ' Defaults here mirror the fallbacks in IzvrsiPrikaz: six digits, "I", and details
        ' checked.
        txtKolkuMesta.Text = "6"
        lblOpisKolkuMesta.Text = resTek.GetStrRob("p-kolku_mesta")
        PostaviDefSifBrand(txtBrandOd)

        txtIstTek.Text = "I"
        lblOpisIstTek.Text = resTek.GetStrRob("p-ist_tek")
        chStavki.CheckState = CheckState.Checked

        chStavki.Text = resTek.GetStrRob("p-stavki")
        ' Repeats the alignment from above, after the later label text and defaults have been set.
        lblImeSifraOd.Left = lblSifra.Left
    End Sub
    ''' <summary>
    ''' Form height comes from the base helper, with 2.9 as its factor.
    ''' </summary>
    Protected Overrides Function TocnaVisina() As Integer

        Return ZgolemenaVisina(2.9)

    End Function

    ''' <summary>
    ''' After a confirmed run, focus goes back to the first filter for the next query.
    ''' </summary>
    Protected Overrides Sub NaknPoPotv()

        Me.ActiveControl = txtOrgEd

    End Sub

    ''' <summary>
    ''' Fills the ordering list with two entries whose value members are both blank, so IzvrsiPrikaz
    ''' decides the order from SelectedIndex alone: 0 means PoSifra and 1 means PoIme.
    ''' </summary>
    Private Sub PopolniListi()
        Dim col As New ArrayList

        lstPodr.Font = New Font(TekProm.fontTekNum, 9)
        With col
            .Add(New ArrListBox(resTek.GetStrRob("Sifra"), ""))
            .Add(New ArrListBox(resTek.GetStrRob("p-azbucen"), ""))

        End With
        With lstPodr
            .DataSource = col
            .DisplayMember = "getIme"
            .ValueMember = "getKod"
        End With

    End Sub

    ''' <summary>
    ''' Gathers every filter and calls the report. The range may not span months: it stops with a
    ''' message unless both dates fall in the same month of the same year.
    ''' </summary>
    Protected Overrides Sub IzvrsiPrikaz()

        Dim DatumOd, DatumDo As String
        DatumOd = "" : DatumDo = ""
        Dim ChGradovi As String = lstGradovi.DajCekiraniPoNovo()
        Dim OrgEd, TipDatDokProd, ReferencaStavka As String
        Dim Podredi As PodreduvanjeKomerc
        Dim TipDokProd As String = lstTipDokProd.DajCekiraniPoNovo()
        ReferencaStavka = ""
        Dim ChRegion As String = lstReg.DajCekiraniPoNovo()

        Dim ChPatnici As String = lstPat.DajCekiraniPoNovo()
        Dim DatVnes As String = "D" ' default property vo procedura e datum na vnesot
        Dim PocnuvaSoo As DaNe = DaNe.Ne
        Dim KolkuMesta As String = "6"
        Dim Stavki As DaNe = DaNe.Da


        ' If neither entry is selected, Podredi keeps its default enum value.
        If lstPodr.SelectedIndex = 0 Then
            Podredi = PodreduvanjeKomerc.PoSifra
        ElseIf lstPodr.SelectedIndex = 1 Then
            Podredi = PodreduvanjeKomerc.PoIme
        End If

        ' Month and year are joined with no separator only to compare them; month 5 gives "5"
        ' followed by the four-digit year, so the same month in different years still differs.
        DatumOd = Month(txtOd.Value).ToString() & Year(txtOd.Value).ToString()
        DatumDo = Month(txtDo.Value).ToString() & Year(txtDo.Value).ToString()

        ' Same month and year skip the message and continue at the label; any other range shows
        ' the message and leaves without running the report.
        If DatumOd = DatumDo Then GoTo proveri

        Msg.Por("1Mesec")

        Exit Sub
        
proveri:
        ' A single org unit wins and leaves TipDatDokProd empty. Otherwise a group code is
        ' expanded into its units, and with neither box filled the checked units from lstOrgEd are
        ' used. TipDatDokProd carries that unit list into the report call; it stays unassigned if
        ' the group code is not found.
        If txtOrgEd.Text.Trim <> "" Then
            OrgEd = txtOrgEd.Text.Trim()
            TipDatDokProd = ""
        ElseIf txtGOrgEd.Text.Trim <> "" And txtOrgEd.Text.Trim = "" Then
            Dim sql As New BazaGrOrg()
            With sql
                If .Podigni(txtGOrgEd.Text, PodigniOpcii.Postoecki) = True Then

                    TipDatDokProd = .DajNizaOrgEd()

                End If
            End With
            OrgEd = ""
        Else
            OrgEd = ""
            TipDatDokProd = lstOrgEd.DajCekiraniPoNovo
        End If


        ' The month check is done, so the variables now take the full date values passed to the
        ' report.
        DatumOd = Convert.ToString(txtOd.Value)
        DatumDo = Convert.ToString(txtDo.Value)
        ' "D" is sent unless the box is checked, which sends "V".
        If chDatVnes.Checked = True Then
            DatVnes = "V"
        End If

        If chStavki.Checked = False Then
            Stavki = DaNe.Ne
        End If

        ' KolkuMesta is taken from the text box only when the option is on; otherwise the default
        ' "6" and DaNe.Ne are sent.
        If chPocnuvaSo.Checked = True Then
            PocnuvaSoo = DaNe.Da
            KolkuMesta = txtKolkuMesta.Text

        End If

        ' Arguments are positional, so any new filter must match the parameter order of
        ' IzvKomerc.ProdGodPlan exactly.
        IzvKomerc.ProdGodPlan(KadeIzv, OrgEd, TipDatDokProd, DatumOd, DatumDo, txtArtOd.Text, txtArtDo.Text, txtSifraOd.Text, txtSifraDo.Text, Podredi, txtKom.Text, txtGr.Text, txtPodg.Text, txtLok.Text, txtTipKup.Text, txtBrandOd.Text, txtPod1.Text, txtPod2.Text, TipDokProd, ChPatnici, ChGradovi, txtPod3.Text, txtPod4.Text, txtPod5.Text, txtSifraTip.Text, ChRegion, txtIstTek.Text, DatVnes, Stavki, txtDrugo1.Text, txtDrugo2.Text, txtDrugo3.Text, txtDrugo4.Text, txtDrugo5.Text, PocnuvaSoo, KolkuMesta)

    End Sub

    ''' <summary>
    ''' Typing a single org unit clears the group code, so at most one of the two boxes holds text
    ''' and the branch in IzvrsiPrikaz stays unambiguous.
    ''' </summary>
    Private Sub txtOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOrgEd.Validated

        If txtOrgEd.Text.Trim <> "" Then
            txtGOrgEd.Text = ""
        End If
    End Sub

    ''' <summary>
    ''' The reverse rule: entering a group code clears the single org unit.
    ''' </summary>
    Private Sub txtGOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtGOrgEd.Validated
        If txtGOrgEd.Text.Trim <> "" Then
            txtOrgEd.Text = ""
        End If
    End Sub


    ''' <summary>
    ''' A code shorter than six characters (for example "12", length 2) ticks chPocnuvaSo when the
    ''' setting is "D". Blank or full-length codes leave the box as it is, and this handler never
    ''' unticks it.
    ''' </summary>
    Private Sub txtPodg_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPodg.Validated

        If txtPodg.Text.Trim <> "" Then
            If Len(txtPodg.Text.Trim) < 6 Then
                If PocnuvaSo = "D" Then
                    chPocnuvaSo.Checked = True
                End If

            End If

        End If
    End Sub
End Class

''' <summary>
''' A parameter form for inventory-count (popis) reports, in which the string in sKojPopis, set
''' through KojPopis, selects one of the seven report kinds that ImeIzvestaj names. KojPopis has to
''' be set before NacrtajEkran runs, because NacrtajEkran decides from it which controls to lay out;
''' DrugoLoad then fills defaults, list contents and captions for the controls that were placed.
''' IzvrsiPrikaz checks the required inputs, turns check and radio states into DaNe flags and enum
''' values, and makes one IzvPopis call for the selected kind. The Validated handlers keep pairs of
''' inputs from being used together: the unit and the group of units, and the supplier code and the
''' checked supplier list. OrgEdKontrBr is state shared between txtOrgEd_Validated, which can set
''' it, and IzvrsiPrikaz, which reads it and resets it after a run.
''' </summary>
Public Class PodgPopis
    Inherits WTrgP.PodgOpst
    ''' <summary>
    ''' Passed into txtOrgEd, and attached to this form in NacrtajEkran before any field is laid
    ''' out.
    ''' </summary>
    Dim GreskaProv As New ErrorProvider

#Region "Declaration"
    ''' <summary>
    ''' Used only for the "KusVis" and "Zaliha" kinds: MojTabOsnoven holds the main filters and
    ''' MojTabPrv holds the free-text group.
    ''' </summary>
    Private WithEvents MojTabOsnoven As New OpstEdenTabPage("", TipoviEkrani.Podg)
    Private WithEvents MojTabPrv As New OpstEdenTabPage("", TipoviEkrani.Podg)

    Private lblOrgEd As New Label
    Private lblImeOrgEd As New Label
    Private WithEvents txtOrgEd As New TugaSifra("OrgEd", 6, lblImeOrgEd, GreskaProv, False)
    Private lblGrOrgEd As New Label
    Private lblImeGrOrgEd As New Label
    ''' <summary>
    ''' Group of units. For "KusVis" and "Zaliha", a value here clears txtOrgEd and a value in
    ''' txtOrgEd clears this, so only one of them reaches IzvrsiPrikaz.
    ''' </summary>
    Private WithEvents txtGrOrgEd As New TugaSifra("GrOrg", 6, lblImeGrOrgEd, True, Nothing)
    Private lblOd As New Label
    Private lblDo As New Label
    ''' <summary>
    ''' Changing either date unchecks chSite through txtOd_ValueChanged, so a date the user picks is
    ''' actually used.
    ''' </summary>
    Private WithEvents txtOd As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private WithEvents txtDo As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    ''' <summary>
    ''' When checked, IzvrsiPrikaz passes an empty OdDatum instead of txtOd's value. It is laid out
    ''' only for "Lista" and "Opst", and checked by default for "Opst".
    ''' </summary>
    Private chSite As New OpstCheckBox
    Private lblch As New Label
    Private chZbirno As New OpstCheckBox
    Private lblZbirno As New Label
    Private lblBrLista As New Label
    Private lblBrListaDo As New Label
    ''' <summary>
    ''' Start of a range of list numbers for "Art". A value of "0" in txtBrListaDo means only this
    ''' one list is printed.
    ''' </summary>
    Private WithEvents txtBrLista As New NumTextBox
    Private WithEvents txtBrListaDo As New NumTextBox
    Private lblSoCeni As New Label
    Private chSoCeni As New OpstCheckBox
    Private lblStavki As New Label
    ''' <summary>
    ''' Its CheckStateChanged handler shows or hides the sort list lstPodr.
    ''' </summary>
    Private WithEvents chStavki As New OpstCheckBox
    Private lblKusok As New Label
    Private lblVisok As New Label
    Private lblTocno As New Label
    Private lblSoDanok As New Label
    Private chKusok As New OpstCheckBox
    Private chVisok As New OpstCheckBox
    Private chTocno As New OpstCheckBox
    Private chSoDanok As New OpstCheckBox
    Private lblPodr As New Label
    ''' <summary>
    ''' Holds three sort entries whose position alone matters, because IzvrsiPrikaz maps index 0, 1
    ''' and 2 to PoSifra, PoIme and PoVrednost.
    ''' </summary>
    Private WithEvents lstPodr As New OpstListBox
    ''' <summary>
    ''' Price radios. optProsNab gives KojaCena.NNabCena, optPoslNab gives NabCena, and optKatal, or
    ''' no radio at all, leaves Osnovna.
    ''' </summary>
    Private WithEvents optKatal As New OpstRadioButton
    Private WithEvents optPoslNab As New OpstRadioButton
    Private WithEvents optProsNab As New OpstRadioButton
    Private grboxOpt As New GroupBox
    Private lblArtOd As New Label
    Private lblImeArtOd As New Label
    Private WithEvents txtArtOd As New TugaSifra("KatArt", 6, lblImeArtOd, Nothing)
    Private lblArtDo As New Label
    Private lblImeArtdo As New Label
    Private WithEvents txtArtDo As New TugaSifra("KatArt", 6, lblImeArtdo, Nothing)
    Private lblGr As New Label
    Private lblImeGr As New Label
    Private WithEvents txtGr As New TugaSifra("Grupi", 3, lblImeGr, Nothing)
    Private lblPodg As New Label
    Private lblImePodg As New Label
    Private WithEvents txtPodg As New TugaSifra("Podgrupi", 6, lblImePodg, Nothing)
    Private lblBrands As New Label
    Private lblImeBrand As New Label
    Private WithEvents txtBrand As New TugaSifra("DrgPodel", 4, lblImeBrand, Nothing, True)
    Private lblLok As New Label
    Private WithEvents txtLok As New OpstTextBox
    Private lblChLok As New Label
    Private WithEvents chLok As New OpstCheckBox
    Private lblPrikZBrand As New Label
    Private WithEvents chPrikZBrand As New OpstCheckBox
    Private lblDob As New Label
    ''' <summary>
    ''' Checked supplier list. IzvrsiPrikaz uses it only when txtDob is empty, and the Validated
    ''' handlers clear one when the other is filled.
    ''' </summary>
    Private WithEvents lstDob As New OpstChkListBox
    Private lblKFDob As New Label
    Private WithEvents chKFDob As New OpstCheckBox
    Private lblPrikGr As New Label
    Private WithEvents chPrikGr As New OpstCheckBox
    Private lblPrikPodg As New Label
    Private WithEvents chPodg As New OpstCheckBox
    Private grboxSelect As New GroupBox
    Private grboxArt As New GroupBox

    ''' <summary>
    ''' Report-kind key, compared as a literal string ("Opst", "Lista", "Art", "Zaliha", "KusVis",
    ''' "Manjak", "ArtVoPopis") throughout the form.
    ''' </summary>
    Private sKojPopis As String
    Private OvdeGreska As Greski

    ''' <summary>
    ''' Set to Da by txtOrgEd_Validated when a "KusVis" unit has DaliRokKontr "D", and reset to Ne
    ''' at the end of each completed IzvrsiPrikaz. Only together with chGrpPoArt does it turn on
    ''' bPoKontrolenBr.
    ''' </summary>
    Private OrgEdKontrBr As DaNe = DaNe.Ne
    Private lblGrpPoArt As New Label
    Private chGrpPoArt As New OpstCheckBox
    Private lblTekstDolu1 As New Label
    Private WithEvents txtTekstDolu1 As New OpstTextMultBox("D")
    Private lblTekstDolu2 As New Label
    Private WithEvents txtTekstDolu2 As New OpstTextMultBox("D")
    Private grboxTxt As New GroupBox

    Private WithEvents optNe As New OpstRadioButton
    Private WithEvents optGr As New OpstRadioButton
    Private WithEvents optPodg As New OpstRadioButton
    Private grboxGrpBy As New GroupBox
    Private lblPrikKontrSer As New Label
    Private WithEvents chPrikKontrSer As New OpstCheckBox
    Private lblDob2 As New Label
    Private lblImeDob As New Label
    Private WithEvents txtDob As New TugaSifra("Komint", 6, lblImeDob, Nothing)
    Private lblZakKusVis As New Label
    Private chZakKusVis As New OpstCheckBox
    ''' <summary>
    ''' Read once when the form is constructed. "D" adds the price radios and the to-date field for
    ''' "Zaliha" and "KusVis".
    ''' </summary>
    Private OstaviCeniPopisIzv As String = TekParam.ZemiStr("ostavi_ceni_popis_izv")

    Private lblKtoAnal As New Label
    Private lblImeKtoAnal As New Label
    ''' <summary>
    ''' Laid out only when TekParam.KontoVoKata is "D"; otherwise its empty text is what gets passed
    ''' to IzvPopis.
    ''' </summary>
    Private WithEvents txtKtoAnal As New TugaSifra("Anal", 10, lblImeKtoAnal, Nothing)

    Private lblPoStilovi As New Label
    Private chPoStilovi As New OpstCheckBox
    Private lblBrKopii As New Label
    ''' <summary>
    ''' Number of copies for "Art". It becomes "1" when validated as "0", and IzvrsiPrikaz forces
    ''' one copy when KadeIzv is "G".
    ''' </summary>
    Private WithEvents txtBrKopii As New NumTextBox("+")
    ''' <summary>
    ''' Unit code taken from Zemi.OgraniciSamoNaOrgedIzv. When it is non-empty, PopolniOrg locks the
    ''' unit fields to it.
    ''' </summary>
    Private bFixOe As String = ""

#End Region

    ''' <summary>
    ''' The first base-constructor argument is passed empty; AktMoznost goes through unchanged.
    ''' </summary>
    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)
        InitializeComponent()
    End Sub

#Region "PopIzvestaj"

    ''' <summary>
    ''' A kind not listed here falls out of the If chain, and the function then returns Nothing.
    ''' </summary>
    Protected Overrides Function ImeIzvestaj() As String
        If sKojPopis = "Opst" Then
            Return "PREGLED NA POPISI"
        ElseIf sKojPopis = "Lista" Then
            Return "LISTA NA POPISNI LISTI"
        ElseIf sKojPopis = "Art" Then
            Return "PREGLED NA ARTIKLI NA POPISNA LISTA"
        ElseIf sKojPopis = "Zaliha" Then
            Return "ZALIHA PO ZADADEN POPIS"
        ElseIf sKojPopis = "KusVis" Then
            Return "KUSOK/VI[OK PO ZADADEN POPIS"
        ElseIf sKojPopis = "Manjak" Then
            Return "PREGLED NA KUSOK/VI[OK PO SKALA NA CENI"
        ElseIf sKojPopis = "ArtVoPopis" Then
            Return "KARTICA NA ARTIKL PO POPISNI LISTI"
        End If
    End Function

    ''' <summary>
    ''' Layout is built with Nov…/Zavrsi… pairs, and each group is closed before the next one opens.
    ''' The left panel holds the unit and date plus the fields specific to the kind; the right panel
    ''' holds tabs for "KusVis" and "Zaliha" and a text group for "Art".
    ''' </summary>
    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me

        OpstiPodatociForma("meni-toplist", 550, TekProm.fontTekNum, 9, 880)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)

        NovContainer(pnlLev)
        NovBezGroup()
        NadoluTekMe(0.01)
        DodPoleOpisMe("p-OE", 6, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)
        DodPoleMe("m-datpopis", 8, lblOd, txtOd)
        ' For "Lista", txtDo sits beside txtOd, so that kind gets a date range on the left panel.
        If sKojPopis = "Lista" Then DodPoleMeDesnoTxt(1, 8, lblOd, txtDo)
        If sKojPopis = "ArtVoPopis" Then
            DodPoleOpisMe("p-art", 6, lblArtOd, txtArtOd, lblImeArtOd, 10)
        End If
        If sKojPopis = "Lista" Or sKojPopis = "Opst" Then DodPoleMe("prazen", 10, lblch, chSite)
        If sKojPopis = "Art" Then
            DodPoleMe("m-brpopl", 6, lblBrLista, txtBrLista)
            DodPoleMeDesno("", 6, lblBrListaDo, txtBrListaDo)
        End If
        ' For "Zaliha" and "KusVis", DrugoLoad checks this box by default.
        If sKojPopis = "Art" Or sKojPopis = "Zaliha" Or sKojPopis = "KusVis" Then DodPoleMe("prazen", 15, lblSoCeni, chSoCeni)
        If sKojPopis = "Art" Then
            DodPoleMe("prazen", 15, lblZbirno, chZbirno)
            chZbirno.Text = resTek.GetStrRob("p-zbirno")
            DodPoleMe("p-br_kopii", 3, lblBrKopii, txtBrKopii)
        End If
        ' The account filter appears only when accounts are kept in the catalogue, by
        ' TekParam.KontoVoKata = "D". The tax check box is placed for both kinds.
        If sKojPopis = "Zaliha" Or sKojPopis = "KusVis" Then
            If TekParam.KontoVoKata = "D" Then DodPoleOpisMe("m-kto", 8, lblKtoAnal, txtKtoAnal, lblImeKtoAnal, 20)
            DodPoleMe("prazen", 10, lblSoDanok, chSoDanok)
        End If
        ' chStavki is added here for "Zaliha" and in the second block below for "KusVis", so each
        ' kind places it exactly once.
        If sKojPopis = "Zaliha" Then
            DodPoleMe("prazen", 11, lblStavki, chStavki)
        End If
        If sKojPopis = "KusVis" Or sKojPopis = "Zaliha" Then
            If TekParam.DaliStil = "D" Then DodPoleMe("prazen", 10, lblPoStilovi, chPoStilovi)
        End If
        ZavrsiNovBezGroup()
        ' "KusVis" gets a second ungrouped block with the sort list and display options, followed
        ' by the three check boxes whose combination becomes StrPod.
        If sKojPopis = "KusVis" Then
            NovBezGroup()
            DodPoleMe("prazen", 11, lblStavki, chStavki)
            DodPoleMe("prazen", 15, lblPrikGr, chPrikGr)
            DodPoleMe("prazen", 15, lblPrikPodg, chPodg)
            DodPoleMe("p-podr", 11, lblPodr, lstPodr)
            DodPoleMe("prazen", 15, lblPrikKontrSer, chPrikKontrSer)
            DodPoleMe("prazen", 18, lblZakKusVis, chZakKusVis)
            ZavrsiNovBezGroup()
            NovGroupCheckBox(grboxSelect, pnlLev, "prazen")
            DodPoleCheckBox("p-kusok", chKusok)
            DodPoleCheckBox("p-visok", chVisok)
            DodPoleCheckBox("p-tocno", chTocno)
            ZavrsiGroupCheckBox(190)
        ElseIf sKojPopis = "Zaliha" Then
            NovGroupRadio(grboxGrpBy, pnlLev, "p-group_by")
            DodPoleRadio("p-ne", optNe)
            DodPoleRadio("Grupa", optGr)
            DodPoleRadio(AltIm.NajdiOpcImeMaska("Podgrupa"), optPodg)
            ZavrsiGroupRadio(190)
        End If

        NovContainer(pnlDesen)
        ' Only these two kinds use the tab control; the other kinds leave the right panel as set
        ' up further down.
        If sKojPopis = "KusVis" Or sKojPopis = "Zaliha" Then
            NovTabCelAnchorGore(MojTabCel, 565)
            NovTabEden("prazen", MojTabOsnoven, MojTabCel)
            NovContainer(MojTabOsnoven)
            ' Without this block the radios are never placed, optKatal stays unchecked, and
            ' PogProsNab keeps its Osnovna default.
            If OstaviCeniPopisIzv = "D" And (sKojPopis = "KusVis" Or sKojPopis = "Zaliha") Then
                NovGroupRadio(grboxOpt, MojTabOsnoven, "meni-cena")
                DodPoleRadio("p-katal_cena", optKatal)
                DodPoleRadio("p-pros_nabc", optPoslNab)
                DodPoleRadio("p-posl_nab_cena", optProsNab)
                optKatal.Checked = True
                ZavrsiGroupCheckBox(190)
            End If

            ' The article range, group, subgroup and brand filters exist only for "KusVis"; for
            ' other kinds their empty texts are never read.
            If sKojPopis = "KusVis" Then
                NovGroup(grboxArt, MojTabOsnoven, "meni-art")
                DodPoleOpis("p-art_od", 6, lblArtOd, txtArtOd, lblImeArtOd, 10)
                DodPoleOpis("p-art_do", 6, lblArtDo, txtArtDo, lblImeArtdo, 10)
                DodPole("prazen", 15, lblGrpPoArt, chGrpPoArt)
                DodPoleOpis("Grupa", 6, lblGr, txtGr, lblImeGr, 10)
                DodPoleOpis(AltIm.NajdiOpcImeMaska("Podgrupa"), 6, lblPodg, txtPodg, lblImePodg, 10)
                DodPoleOpis(AltIm.NajdiOpcImeMaska("brand"), 4, lblBrands, txtBrand, lblImeBrand, 10)
                ZavrsiGroup(390)
            End If

            NovBezGroup()
            DodPoleOpisMe("p-gr_orged", 6, lblGrOrgEd, txtGrOrgEd, lblImeGrOrgEd, 10)
            ' For "Zaliha" and "KusVis", DoDatum in IzvrsiPrikaz comes from txtDo, and this field
            ' is on screen only under the same parameter.
            If OstaviCeniPopisIzv = "D" And (sKojPopis = "KusVis" Or sKojPopis = "Zaliha") Then
                DodPoleMe("m-datdo", 8, lblDo, txtDo)
            End If

            DodPoleMe("Lokacija", 10, lblLok, txtLok)
            DodPoleMe("prazen", 15, lblChLok, chLok)
            DodPoleOpisMe("m-dobavuvac", 6, lblDob2, txtDob, lblImeDob, 10)

            DodPoleMe("prazen", 12, lblDob, lstDob)
            NadoluTekMe(2)
            DodPoleMe("prazen", 15, lblKFDob, chKFDob)
            ZavrsiNovBezGroup()
        End If

        ' "Art" puts the free-text group straight on the right panel, while the two tabbed kinds
        ' put it on a second tab page.
        If sKojPopis = "KusVis" Or sKojPopis = "Zaliha" Or sKojPopis = "Art" Then
            If sKojPopis = "Art" Then
                NovGroup(grboxTxt, pnlDesen, "p-slob_tekst")
            Else
                NovTabEden("p-slob_tekst", MojTabPrv, MojTabCel)
                NovContainer(MojTabPrv)
                NovGroup(grboxTxt, MojTabPrv, "p-slob_tekst")
            End If
            DodPole("prazen", 34, lblTekstDolu1, txtTekstDolu1)
            NadoluTekMe(5)
            DodPole("prazen", 34, lblTekstDolu2, txtTekstDolu2)
            NadoluTekMe(5)
            ZavrsiGroup(400)
        End If

        DefContainer()
    End Sub

    ''' <summary>
    ''' Runs after layout and sets defaults, so every control it touches must already exist, even
    ''' the ones that were not placed for this kind.
    ''' </summary>
    Protected Overrides Sub DrugoLoad()
        ' A fixed unit locks the unit fields and moves focus to the date; otherwise the unit is
        ' prefilled, except for "Lista", which starts empty.
        If Zemi.OgraniciSamoNaOrgedIzv.Trim <> "" Then
            bFixOe = Zemi.OgraniciSamoNaOrgedIzv.Trim
            PopolniOrg()
            Me.ActiveControl = txtOd
        Else
            If sKojPopis <> "Lista" Then
                ' Falls back to "1" when TekParam.DefOrg is empty.
                If TekParam.DefOrg <> "" Then txtOrgEd.Text = TekParam.DefOrg Else txtOrgEd.Text = "1"
            End If
            Me.ActiveControl = txtOrgEd
        End If


        If sKojPopis = "Opst" Then chSite.CheckState = CheckState.Checked

        chSite.Text = resTek.GetStrRob("p-check")
        ' Checking chStavki here changes its state, which fires chStavki_CheckStateChanged and
        ' makes lstPodr visible.
        If sKojPopis = "Zaliha" Or sKojPopis = "KusVis" Then
            chSoCeni.Text = resTek.GetStrRob("sto")
            chSoCeni.CheckState = CheckState.Checked
            chStavki.Text = resTek.GetStrRob("p-stavki")
            chStavki.CheckState = CheckState.Checked
        Else
            chSoCeni.Text = resTek.GetStrRob("meni-cena")
        End If
        ' The default is kusok and visok checked with tocno unchecked, which IzvrsiPrikaz turns
        ' into StrPod "KV".
        chKusok.CheckState = CheckState.Checked
        chVisok.CheckState = CheckState.Checked
        chSoDanok.Text = resTek.GetStrRob("p-cena_so_danok")
        chSoDanok.CheckState = CheckState.Checked

        PopolniListi()
        UnvFunkcii.PostaviDefSifBrand(txtBrand)

        chLok.Text = resTek.GetStrRob("p-kontra")
        ' Stays hidden until txtLok_Validated sees a non-empty location.
        chLok.Visible = False
        chPrikZBrand.Text = resTek.GetStrRob("p-prik") & " " & resTek.GetStrRob("zbbrand").ToLower
        lstDob.Height = 80
        lstDob.Width = 200
        ' Fills the supplier list from a stored procedure before the form is shown.
        lstDob.PopolLstOdProcedura("sp_DajDobavuvaci", "", "-1")
        chKFDob.Text = resTek.GetString("p-kontra")
        chPrikGr.Text = resTek.GetString("p-prik_gr")
        chPodg.Text = resTek.GetString("p-prik_podg")

        ' Places the check-box group just to the right of grpKadePrikazi, 10 pixels away.
        grboxSelect.Top = grpKadePrikazi.Top
        grboxSelect.Left = grpKadePrikazi.Left + grpKadePrikazi.Width + 10
        ' Stays hidden until txtOrgEd_Validated finds a unit with DaliRokKontr "D".
        lblGrpPoArt.Visible = False
        chGrpPoArt.Visible = False
        chGrpPoArt.Text = resTek.GetString("p-grp_po") + " " + resTek.GetString("p-art").ToLower
        txtTekstDolu1.Height = 150
        txtTekstDolu2.Height = 150
        txtTekstDolu1.Left = 5
        txtTekstDolu2.Left = 5
        txtTekstDolu1.Font = New System.Drawing.Font(TekProm.fontTek, 9)
        txtTekstDolu2.Font = New System.Drawing.Font(TekProm.fontTek, 9)
        ' Footer texts come from parameters where "*ENT" marks a line break. For example, "A*ENTB"
        ' becomes "A" and "B" on two lines.
        txtTekstDolu1.Text = Replace(TekParam.ZemiStr("TekstDolu_IzvPopis1").Trim, "*ENT", vbCrLf)
        txtTekstDolu2.Text = Replace(TekParam.ZemiStr("TekstDolu_IzvPopis2").Trim, "*ENT", vbCrLf)
        lblTekstDolu1.Visible = False
        lblTekstDolu2.Visible = False
        ' The default grouping is none, so GrupirajPo stays PoNisto.
        optNe.Checked = True
        chPrikKontrSer.Text = resTek.GetStrRob("p-bez_kontrser")
        chZakKusVis.Text = resTek.GetStrRob("zak-prop-izgled")
        chPoStilovi.Text = resTek.GetStrRob("p-po-stilovi")

        ' Places the range end just after the range start, 5 pixels apart.
        txtBrListaDo.Left = txtBrLista.Left + txtBrLista.Width + 5
        txtBrKopii.Text = "1"
    End Sub

    ''' <summary>
    ''' The validation handler is called directly so that "KusVis" still updates chGrpPoArt for the
    ''' fixed unit. The group is emptied and locked so only the single unit is ever used.
    ''' </summary>
    Private Sub PopolniOrg()
        txtOrgEd.Text = bFixOe
        txtOrgEd_Validated(Nothing, Nothing)
        txtOrgEd.ReadOnly = True
        txtGrOrgEd.Text = ""
        txtGrOrgEd.ReadOnly = True
    End Sub

    ''' <summary>
    ''' The entry codes are empty, so the order of the three Add calls is what defines the sort
    ''' mapping in IzvrsiPrikaz.
    ''' </summary>
    Private Sub PopolniListi()
        Dim MsLst As New ArrayList
        lstPodr.Font = New System.Drawing.Font(TekProm.fontTekNum, 9)
        With MsLst
            .Add(New ArrListBox(resTek.GetStrRob("Sifra"), ""))
            .Add(New ArrListBox(resTek.GetStrRob("p-azbucen"), ""))
            .Add(New ArrListBox(resTek.GetStrRob("sto"), ""))
        End With
        With lstPodr
            .DataSource = MsLst
            .DisplayMember = "getIme"
            .ValueMember = "getKod"
        End With

    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        Return ZgolemenaVisina(2.9)
    End Function

    ''' <summary>
    ''' After confirmation, focus returns to the first field the user can edit: the date when the
    ''' unit is fixed, the unit otherwise.
    ''' </summary>
    Protected Overrides Sub NaknPoPotv()
        If Zemi.OgraniciSamoNaOrgedIzv.Trim <> "" Then
            Me.ActiveControl = txtOd
        Else
            Me.ActiveControl = txtOrgEd
        End If
    End Sub

    ''' <summary>
    ''' Reads every control whether or not it was laid out for this kind, then returns early on
    ''' missing required input, before any report is made.
    ''' </summary>
    Protected Overrides Sub IzvrsiPrikaz()
        Dim OdDatum As String
        Dim i As Integer
        Dim DoDatum, PomSif, StrPod As String
        Dim PomInt As Integer
        ' If this ends up 0, the "Art" loops run no times.
        Dim PomBr As Integer = Konv.ObjVoInt(txtBrKopii.Text.Trim)
        Dim cnZagr As New SqlClient.SqlCommand
        Dim rr As SqlClient.SqlDataReader
        Dim SoCeni As DaNe = DaNe.Ne, SoDanok As DaNe
        Dim NizaGrOrgEd As String = ""
        Dim PogProsNab As KojaCena = KojaCena.Osnovna
        Dim bLokZ As DaNe = DaNe.Ne
        ' Supplier codes from the checked list; a non-empty txtDob replaces them later on.
        Dim DobSif As String = lstDob.DajCekiraniPoNovo
        Dim KFDob As DaNe = DaNe.Ne, SoPodg As DaNe = DaNe.Ne
        Dim bPrimPodg As DaNe = DaNe.Ne, bPrimGr As DaNe = DaNe.Ne
        Dim GrupirajPo As GrupirajPo = WTrgP.GrupirajPo.PoNisto
        Dim KontrSer As DaNe = DaNe.Ne
        Dim Podredi As PodreduvanjeKomerc
        Dim bPoKontrolenBr As DaNe = DaNe.Ne
        Dim CeliProm As String
        Dim brPodg As Integer
        Dim bZakKusVis As DaNe = DaNe.Ne
        Dim oBazaGrOrg As New BazaGrOrg
        Dim Greska As Greski
        Dim PoStilovi As DaNe = DaNe.Ne
        Dim SpecCeliIzv As DaNe = DaNe.Ne

        Dim bPoEvCena As DaNe = DaNe.Ne

        ' NizaGrOrgEd stays empty when no group is entered or the group fails to load.
        If Trim(txtGrOrgEd.Text) <> "" Then
            If oBazaGrOrg.Podigni(txtGrOrgEd.Text, PodigniOpcii.Postoecki, Greska) Then
                NizaGrOrgEd = oBazaGrOrg.DajNizaOrgEd
            End If
        End If

        ' Of the seven kinds, only "Art" and "Manjak" pass this filter and require a unit here.
        If sKojPopis <> "Lista" And sKojPopis <> "Opst" And sKojPopis <> "KusVis" And sKojPopis <> "Zaliha" And sKojPopis <> "ArtVoPopis" Then
            If Trim(txtOrgEd.Text) = "" Then
                Msg.Por("VnOrgEd")
                Return
            End If
        End If
        ' "Art" needs a non-zero list number, while "KusVis" and "Zaliha" accept either a unit or
        ' a group.
        If sKojPopis = "Art" Then
            If Konv.TxtVoInt(txtBrLista.Text.Trim) = 0 Then
                Msg.Por("VnBrPopLst")
                Return
            End If
        ElseIf sKojPopis = "KusVis" Or sKojPopis = "Zaliha" Then
            If Trim(txtOrgEd.Text) = "" And Trim(txtGrOrgEd.Text) = "" Then
                Msg.Por("VnOrgEd")
                Return
            End If
        End If


        ' With chSite checked, OdDatum is empty; DoDatum is taken from txtDo either way.
        If chSite.Checked = False Then
            OdDatum = txtOd.Value
            DoDatum = txtDo.Value
        Else
            OdDatum = ""
        End If
        DoDatum = Konv.ObjVoStr(txtDo.Value)

        If sKojPopis = "Opst" Then CeliProm = "Popis"
        ' Checking the price box also sets bPoEvCena, which only the "KusVis" call receives.
        If chSoCeni.CheckState = System.Windows.Forms.CheckState.Checked Then
            SoCeni = DaNe.Da
            bPoEvCena = DaNe.Da
        Else : SoCeni = DaNe.Ne
        End If
        If chStavki.CheckState = System.Windows.Forms.CheckState.Checked Then
            SoPodg = DaNe.Da
        Else : SoPodg = DaNe.Ne
        End If
        If chSoDanok.CheckState = System.Windows.Forms.CheckState.Checked Then
            SoDanok = DaNe.Da
        Else : SoDanok = DaNe.Ne
        End If
        If chLok.Checked = True Then bLokZ = DaNe.Da

        If chKFDob.Checked = True Then KFDob = DaNe.Da
        If chPodg.Checked = True Then bPrimPodg = DaNe.Da
        If chPrikGr.Checked = True Then bPrimGr = DaNe.Da
        If chZbirno.Checked = True Then SpecCeliIzv = DaNe.Da

        ' The list's TopIndex picks the order: 0 gives PoSifra, 1 gives PoIme, 2 gives PoVrednost.
        If KojPopis = "KusVis" Then
            brPodg = lstPodr.TopIndex
            lstPodr.SetSelected(brPodg, True)
            If lstPodr.TopIndex = 0 Then
                Podredi = WTrgP.PodreduvanjeKomerc.PoSifra
            ElseIf lstPodr.TopIndex = 1 Then
                Podredi = WTrgP.PodreduvanjeKomerc.PoIme
            ElseIf lstPodr.TopIndex = 2 Then
                Podredi = WTrgP.PodreduvanjeKomerc.PoVrednost
            End If
            If OrgEdKontrBr = DaNe.Da Then
                If chGrpPoArt.Checked = True Then
                    bPoKontrolenBr = DaNe.Da
                End If
            End If
        End If
        If chPoStilovi.Checked = True Then
            PoStilovi = DaNe.Da
        End If

        ' KadeIzv "G" forces a single copy, whatever txtBrKopii says.
        If KadeIzv = "G" Then PomBr = 1
        ' Builds StrPod from the three boxes. Only kusok gives "K", only visok "V", only tocno
        ' "T", visok with tocno "VT", and kusok with tocno "KT". None or all three give " ", and
        ' any other state, such as kusok with visok, gives "KV".
        If chKusok.CheckState = System.Windows.Forms.CheckState.Checked And _
                    chVisok.CheckState = System.Windows.Forms.CheckState.Unchecked And _
                    chTocno.CheckState = System.Windows.Forms.CheckState.Unchecked Then
            StrPod = "K"
        ElseIf chKusok.CheckState = System.Windows.Forms.CheckState.Unchecked And _
                    chVisok.CheckState = System.Windows.Forms.CheckState.Checked And _
                    chTocno.CheckState = System.Windows.Forms.CheckState.Unchecked Then
            StrPod = "V"
        ElseIf chKusok.CheckState = System.Windows.Forms.CheckState.Unchecked And _
                    chVisok.CheckState = System.Windows.Forms.CheckState.Unchecked And _
                    chTocno.CheckState = System.Windows.Forms.CheckState.Checked Then
            StrPod = "T"
        ElseIf chKusok.CheckState = System.Windows.Forms.CheckState.Unchecked And _
                    chVisok.CheckState = System.Windows.Forms.CheckState.Unchecked And _
                    chTocno.CheckState = System.Windows.Forms.CheckState.Unchecked Then
            StrPod = " "
        ElseIf chKusok.CheckState = System.Windows.Forms.CheckState.Checked And _
                    chVisok.CheckState = System.Windows.Forms.CheckState.Checked And _
                    chTocno.CheckState = System.Windows.Forms.CheckState.Checked Then
            StrPod = " "
        ElseIf chKusok.CheckState = System.Windows.Forms.CheckState.Unchecked And _
                    chVisok.CheckState = System.Windows.Forms.CheckState.Checked And _
                    chTocno.CheckState = System.Windows.Forms.CheckState.Checked Then
            StrPod = "VT"
        ElseIf chKusok.CheckState = System.Windows.Forms.CheckState.Checked And _
                    chVisok.CheckState = System.Windows.Forms.CheckState.Unchecked And _
                    chTocno.CheckState = System.Windows.Forms.CheckState.Checked Then
            StrPod = "KT"
        Else : StrPod = "KV"
        End If
        ' When neither purchase-price radio is checked, PogProsNab keeps Osnovna.
        If optProsNab.Checked = True Then
            PogProsNab = WTrgP.KojaCena.NNabCena
        ElseIf optPoslNab.Checked = True Then
            PogProsNab = WTrgP.KojaCena.NabCena
        End If

        If optGr.Checked = True Then
            GrupirajPo = WTrgP.GrupirajPo.PoGrupa
        ElseIf optPodg.Checked = True Then
            GrupirajPo = WTrgP.GrupirajPo.PoPodgrupa
        End If

        ' Counts the lists in the range. For example, 3 to 7 gives 7 - 3 + 1 = 5, and an end of
        ' "0" counts as one list.
        If txtBrListaDo.Text.Trim = "0" Then
            PomInt = 1
        Else
            PomInt = Konv.TxtVoInt(txtBrListaDo.Text.Trim) - Konv.TxtVoInt(txtBrLista.Text.Trim) + 1
        End If

        If chPrikKontrSer.Checked = True Then KontrSer = DaNe.Da
        ' A supplier code typed in txtDob wins over the checked list.
        If txtDob.Text <> "" Then DobSif = txtDob.Text

        If chZakKusVis.Checked = True Then
            bZakKusVis = DaNe.Da
        End If

        ' Exactly one IzvPopis call is made, chosen by sKojPopis; a kind not listed here does
        ' nothing.
        If sKojPopis = "Opst" Then
            IzvPopis.PregPopisi("E", txtOrgEd.Text.Trim, OdDatum)
        ElseIf sKojPopis = "Lista" Then
            IzvPopis.Lista(KadeIzv, txtOrgEd.Text.Trim, OdDatum, DoDatum)
        ElseIf sKojPopis = "Art" Then
            ' A single list number is printed PomBr times in a row.
            If txtBrListaDo.Text.Trim = "0" Then
                For i = 0 To PomBr - 1
                    IzvPopis.Art(KadeIzv, txtOrgEd.Text.Trim, OdDatum, txtBrLista.Text.Trim, SoCeni,
                            txtTekstDolu1.Text.Trim, txtTekstDolu2.Text.Trim, SpecCeliIzv)
                Next
            Else
                ' For a range, the stored procedure is asked for the list numbers of this unit and
                ' date between @Broj_Od and @Broj_Do. Only numbers it returns are printed.
                Dim pod() As String
                Try
                    With cnZagr
                        .Connection = Cn
                        .CommandType = Data.CommandType.StoredProcedure
                        .CommandText = "sp_Daj_BrojPopisniListi"
                        .Parameters.Clear()
                        .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Oe", Konv.ObjVoInt(txtOrgEd.Text.Trim)))
                        .Parameters.Add(New SqlClient.SqlParameter("@Datum", txtOd.Value))
                        .Parameters.Add(New SqlClient.SqlParameter("@Broj_Od", Konv.ObjVoInt(txtBrLista.Text.Trim)))
                        .Parameters.Add(New SqlClient.SqlParameter("@Broj_Do", Konv.ObjVoInt(txtBrListaDo.Text.Trim)))
                        rr = .ExecuteReader
                    End With

                    Dim i3 As Integer = 0
                    With rr
                        Do While .Read
                            ' The array grows by one slot per row. For example, rows 3 and 5 give
                            ' pod = {"3", "5"}.
                            ReDim Preserve pod(i3)
                            PomSif = .Item("Broj")
                            pod(i3) = PomSif
                            i3 = i3 + 1
                        Loop
                        .Close()
                    End With
                Catch ex As Exception
                    ' The inner Try swallows a failing Close, since rr may never have been
                    ' assigned. Any numbers read before the error remain in pod and are still
                    ' printed below.
                    Try
                        rr.Close()
                    Catch
                    End Try
                    MsgBox(ex.Message)
                End Try
                ' pod is Nothing when no row was read. Otherwise each returned list is printed
                ' PomBr times, in the order the procedure returned them.
                If pod Is Nothing Then
                    MsgBox("Nema popisni listi vo izbranata granica")
                Else
                    If pod.Length > 0 Then
                        For Each st As String In pod
                            For i = 0 To PomBr - 1
                                IzvPopis.Art(KadeIzv, txtOrgEd.Text.Trim, OdDatum, st, SoCeni,
                                    txtTekstDolu1.Text.Trim, txtTekstDolu2.Text.Trim, SpecCeliIzv)
                            Next
                        Next
                    End If
                End If

            End If
        ElseIf sKojPopis = "Zaliha" Then
            ' "Zaliha" gets the unit or group string, both dates, the price choice, location,
            ' supplier, grouping and footer texts.
            IzvPopis.Zaliha(KadeIzv, txtOrgEd.Text.Trim, OdDatum, SoCeni, SoDanok, _
                   txtKtoAnal.Text.Trim, NizaGrOrgEd, DoDatum, PogProsNab, _
                   txtLok.Text.Trim, bLokZ, DobSif, KFDob, SoPodg, txtTekstDolu1.Text.Trim, txtTekstDolu2.Text.Trim, GrupirajPo, PoStilovi)
        ElseIf sKojPopis = "KusVis" Then
            ' "KusVis" also gets StrPod, the sort order, the article, group, subgroup and brand
            ' filters, and the flags for the selected check boxes.
            IzvPopis.KusokVisok(KadeIzv, txtOrgEd.Text.Trim, OdDatum, SoCeni, StrPod,
                    SoPodg, Podredi, SoDanok, txtKtoAnal.Text.Trim, NizaGrOrgEd, DoDatum, bPoEvCena,
                    PogProsNab, txtArtOd.Text, txtArtDo.Text, txtGr.Text, txtPodg.Text, txtBrand.Text,
                    txtLok.Text.Trim, bLokZ, bPrimPodg, bPrimGr, DobSif, KFDob, bPoKontrolenBr,
                    txtTekstDolu1.Text.Trim, txtTekstDolu2.Text.Trim, KontrSer, bZakKusVis, PoStilovi)
        ElseIf sKojPopis = "Manjak" Then
            IzvPopis.Manjak(KadeIzv, txtOrgEd.Text.Trim, OdDatum)
        ElseIf sKojPopis = "ArtVoPopis" Then
            IzvPopis.ArtVoPopis(KadeIzv, txtOrgEd.Text.Trim, OdDatum, txtArtOd.Text.Trim)
        End If
        ' Reached only when none of the early returns above fired, so a run stopped by validation
        ' keeps the flag.
        OrgEdKontrBr = DaNe.Ne
    End Sub
    ''' <summary>
    ''' Has to be set before the screen is drawn; NacrtajEkran, DrugoLoad and IzvrsiPrikaz all
    ''' branch on this value.
    ''' </summary>
    Public Property KojPopis() As String
        Get
            Return sKojPopis
        End Get
        Set(ByVal Value As String)
            sKojPopis = Value
        End Set
    End Property

    ''' <summary>
    ''' An indeterminate state leaves the visibility of the sort list as it was.
    ''' </summary>
    Private Sub chStavki_CheckStateChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chStavki.CheckStateChanged
        If chStavki.CheckState = System.Windows.Forms.CheckState.Checked Then
            lstPodr.Visible = True
            lblPodr.Visible = True
        ElseIf chStavki.CheckState = System.Windows.Forms.CheckState.Unchecked Then
            lstPodr.Visible = False
            lblPodr.Visible = False
        End If
    End Sub

    Private Sub txtOd_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtOd.ValueChanged, txtDo.ValueChanged
        chSite.CheckState = System.Windows.Forms.CheckState.Unchecked
    End Sub

    ''' <summary>
    ''' Unless the unit is fixed, a unit entered for "KusVis" or "Zaliha" clears the group. For
    ''' "KusVis" the unit is also loaded, and its DaliRokKontr flag decides whether chGrpPoArt is
    ''' offered; if loading fails, nothing changes.
    ''' </summary>
    Private Sub txtOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOrgEd.Validated
        Dim oBazaOrgEd As BazaOrgEd
        If Zemi.OgraniciSamoNaOrgedIzv.Trim = "" And (sKojPopis = "KusVis" Or sKojPopis = "Zaliha") And Trim(txtOrgEd.Text) <> "" Then txtGrOrgEd.Text = ""


        If sKojPopis = "KusVis" Then
            If txtOrgEd.Text <> "" Then
                oBazaOrgEd = New BazaOrgEd
                If oBazaOrgEd.Podigni(txtOrgEd.Text, PodigniOpcii.Postoecki, OvdeGreska) Then
                    If oBazaOrgEd.DaliRokKontr.Trim = "D" Then
                        OrgEdKontrBr = DaNe.Da
                        lblGrpPoArt.Visible = True
                        chGrpPoArt.Visible = True
                    Else
                        chGrpPoArt.Checked = False
                        lblGrpPoArt.Visible = False
                        chGrpPoArt.Visible = False
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Mirror of txtOrgEd_Validated: a group entered for these two kinds clears the unit, unless
    ''' the unit is fixed.
    ''' </summary>
    Private Sub txtGrOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtGrOrgEd.Validated
        If Zemi.OgraniciSamoNaOrgedIzv.Trim = "" And (sKojPopis = "KusVis" Or sKojPopis = "Zaliha") And Trim(txtGrOrgEd.Text) <> "" Then
            txtOrgEd.Text = ""
        End If
    End Sub

    ''' <summary>
    ''' Clearing the location also unchecks chLok, so a hidden check box can never send bLokZ = Da.
    ''' </summary>
    Private Sub txtLok_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtLok.Validated
        If txtLok.Text.Trim <> "" Then
            chLok.Visible = True
        Else
            chLok.Checked = False
            chLok.Visible = False
        End If
    End Sub

    ''' <summary>
    ''' A typed supplier code clears every check in the supplier list.
    ''' </summary>
    Private Sub txtDob_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDob.Validated
        If txtDob.Text.Trim <> "" Then
            lstDob.Decekiraj()
        End If
    End Sub

    ''' <summary>
    ''' Any checked supplier clears the typed code, so only one supplier source is left filled.
    ''' </summary>
    Private Sub lstDob_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstDob.Validated
        If lstDob.DaliECekirano = True Then
            txtDob.Text = ""
        End If
    End Sub

    ''' <summary>
    ''' Only an exact "0" is replaced; any other text, including empty, stays as entered.
    ''' </summary>
    Private Sub txtBrKopii_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtBrKopii.Validated, lstDob.Validated
        If txtBrKopii.Text = "0" Then txtBrKopii.Text = "1"
    End Sub

    ''' <summary>
    ''' Returns the twelve menu keys, indices 0 to 11, that are shown in the left menu for this
    ''' form.
    ''' </summary>
    Protected Overrides Function DefMeniLevo() As String()
        Dim Moznosti(11) As String
        Moznosti(0) = "a-preg_popisi"
        Moznosti(1) = "a-lista_popis"
        Moznosti(2) = "a-art_popis"
        Moznosti(3) = "a-kusok_visok_popis"
        Moznosti(4) = "a-zaliha_popis"
        Moznosti(5) = "a-manjak_poceni"
        Moznosti(6) = "a-art_vo_popis"
        Moznosti(7) = "a-katart"
        Moznosti(8) = "a-kartart"
        Moznosti(9) = "a-tekzal"
        Moznosti(10) = "a-analmatdok"
        Moznosti(11) = "a-sostart"
        Return Moznosti
    End Function
#End Region

End Class

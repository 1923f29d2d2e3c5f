''' <summary>
''' Builds a parameter screen, derived from PodgOpst, for the report produced by
''' IzvKomerc.NaracZalMMO. NacrtajEkran lays out the left panel with an organizational-unit code box
''' and a group of three comparison check boxes. It lays out the right panel as a tab of article
''' filters. DrugoLoad then fills the ordering list and sets the defaults. When the report is
''' requested, IzvrsiPrikaz requires the unit code, turns the list position and check boxes into an
''' ordering and a comparison code, and passes them with the filter texts to IzvKomerc.NaracZalMMO.
''' </summary>
Public Class PodgNaracZalMMO
    Inherits PodgOpst

    ''' <summary>
    ''' Shared by the five txtDrugo boxes; NacrtajEkran sets its ContainerControl to the form first,
    ''' before the layout adds those boxes.
    ''' </summary>
    Private GreskaProv As New ErrorProvider
    Private WithEvents MojTabOsnoven As New OpstEdenTabPage("", TipoviEkrani.Podg)
    Private WithEvents MojTabPrv As New OpstEdenTabPage("", TipoviEkrani.Podg)
    Private WithEvents MojTabTreb As New OpstEdenTabPage("", TipoviEkrani.Podg)
    Private lblOrgEd As New Label
    Private lblImeOrgEd As New Label
    Private WithEvents txtOrgEd As New TugaSifra("OrgEd", 6, lblImeOrgEd, True)
    Private lblGOrgEd As New Label
    Private lblGImeOrgEd As New Label
    Private WithEvents txtGOrgEd As New TugaSifra("GrOrg", 6, lblGImeOrgEd, True)

    Private lblPodr As New Label
    Private WithEvents lstPodr As New OpstListBox

    ''' <summary>
    ''' In VB each name in a Dim list with As New gets its own instance, so these are four separate
    ''' radio buttons; DrugoLoad checks only optSite.
    ''' </summary>
    Private WithEvents optSite, optNeNula, optPoz, optNeg As New OpstRadioButton

    Private lblArtOd As New Label
    Private lblImeArtOd As New Label
    Private WithEvents txtArtOd As New TugaSifra("KatArt", 6, lblImeArtOd)
    Private lblArtDo As New Label
    Private lblImeArtdo As New Label
    Private WithEvents txtArtDo As New TugaSifra("KatArt", 6, lblImeArtdo)
    Private lblKom As New Label
    Private lblImeKom As New Label
    Private WithEvents txtKom As New TugaSifra("Komint", 6, lblImeKom)
    Private lblGr As New Label
    Private lblImeGr As New Label
    Private WithEvents txtGr As New TugaSifra("Grupi", 3, lblImeGr)
    Private lblPodg As New Label
    Private lblImePodg As New Label
    Private WithEvents txtPodg As New TugaSifra("Podgrupi", 6, lblImePodg)
    Private lblLok As New Label
    Private WithEvents txtLok As New OpstTextBox
    Private lblImeTar As New Label
    Private lblTar As New Label
    Private WithEvents txtTar As New TugaSifra("Tarifi", 3, lblImeTar, , True)
    Private lblBrands As New Label
    Private lblImeBrand As New Label
    Private WithEvents txtBrandOd As New TugaSifra("DrgPodel", 4, lblImeBrand, , True)
    Private lblSifZbiren As New Label
    Private lblImeSifZbiren As New Label
    Private WithEvents txtSifZbiren As New TugaSifra("DrgPodel1", 4, lblImeSifZbiren, , True)
    Private lblImeDr1, lblImeDr2, lblImeDr3, lblImeDr4, lblImeDr5 As New Label
    Private lblDr1, lblDr2, lblDr3, lblDr4, lblDr5 As New Label
    ''' <summary>
    ''' Unlike the other code boxes, these five also receive GreskaProv.
    ''' </summary>
    Dim WithEvents txtDrugo1 As New TugaSifra("Drugo1", 4, lblImeDr1, GreskaProv, True)
    Dim WithEvents txtDrugo2 As New TugaSifra("Drugo2", 4, lblImeDr2, GreskaProv, True)
    Dim WithEvents txtDrugo3 As New TugaSifra("Drugo3", 4, lblImeDr3, GreskaProv, True)
    Dim WithEvents txtDrugo4 As New TugaSifra("Drugo4", 4, lblImeDr4, GreskaProv, True)
    Dim WithEvents txtDrugo5 As New TugaSifra("Drugo5", 4, lblImeDr5, GreskaProv, True)

    ''' <summary>
    ''' Three separate check boxes whose combination IzvrsiPrikaz turns into the comparison code;
    ''' DrugoLoad ticks chPod and chEdnakvo by default.
    ''' </summary>
    Private chPod, chNad, chEdnakvo As New OpstCheckBox

    Private grboxOpt As New GroupBox
    Private grboxSelect As New GroupBox
    Private grboxKoiArt As New GroupBox
    Private WithEvents grboxOrgEd As New GroupBox

    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost, True)
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Report title handed back to the base class as a fixed string.
    ''' </summary>
    Protected Overrides Function ImeIzvestaj() As String
        Dim a As String
        a = "NARA^KA DO OPTIMALNA ZALIHA"
        Return a
    End Function

    Protected Overrides Function ImeInterno() As String
        ' Combines ImeNaUserot with a fixed suffix, so the result changes with ImeNaUserot.
        Return ImeNaUserot & "ZalMMO"
    End Function

    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me

        OpstiPodatociForma("meni-zal_po_oe", 750, fontTekNum, 9, 880)
        SetirajParamForma(TipoviMaski.Gusta)
        NovContainer(pnlLev)
        NovBezGroup()
        NadoluTekMe(0.5)
        DodPoleOpisMe("p-OE", 6, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)
        NadoluTekMe(1.6)
        ZavrsiNovBezGroup()
        ' ZavrsiGroupRadio(190) closes this group; DrugoLoad later extends the group's caption.
        NovGroupRadio(grboxOpt, pnlLev, "p-min")
        DodPoleCheckBox("p-pod", chPod)
        DodPoleCheckBox("p-nad", chNad)
        DodPoleCheckBox("p-ednakva", chEdnakvo)
        ZavrsiGroupRadio(190)
        NovContainer(pnlDesen)
        NovTabCelAnchorGore(MojTabCel, 570)
        NovTabEden("meni-art", MojTabPrv, MojTabCel)
        NovContainer(MojTabPrv)
        NovGroup(grboxSelect, "prazen")
        DodPoleOpis("p-art_od", 6, lblArtOd, txtArtOd, lblImeArtOd, 10)
        DodPoleOpis("p-art_do", 6, lblArtDo, txtArtDo, lblImeArtdo, 10)
        ' The captions of the five Drugo boxes come through NajdiOpcImeMaska rather than a fixed
        ' key, and their name labels are wider (15).
        DodPoleOpis(NajdiOpcImeMaska("p-pod_art1"), 4, lblDr1, txtDrugo1, lblImeDr1, 15)
        DodPoleOpis(NajdiOpcImeMaska("p-pod_art2"), 4, lblDr2, txtDrugo2, lblImeDr2, 15)

        DodPoleOpis(NajdiOpcImeMaska("p-pod_art3"), 4, lblDr3, txtDrugo3, lblImeDr3, 15)
        DodPoleOpis(NajdiOpcImeMaska("p-pod_art4"), 4, lblDr4, txtDrugo4, lblImeDr4, 15)
        DodPoleOpis(NajdiOpcImeMaska("p-pod_art5"), 4, lblDr5, txtDrugo5, lblImeDr5, 15)
        DodPoleOpis("zbbrand", 6, lblSifZbiren, txtSifZbiren, lblImeSifZbiren, 10)

        DodPoleOpis(NajdiOpcImeMaska("brand"), 4, lblBrands, txtBrandOd, lblImeBrand, 10)
        DodPoleOpis("komint", 6, lblKom, txtKom, lblImeKom, 10)
        DodPole("Lokacija", 10, lblLok, txtLok)
        DodPoleOpis("Grupa", 6, lblGr, txtGr, lblImeGr, 10)

        DodPoleOpis(NajdiOpcImeMaska("Podgrupa"), 6, lblPodg, txtPodg, lblImePodg, 10)
        DodPoleOpis("tarifa", 3, lblTar, txtTar, lblImeTar, 10)
        ' The ordering list is added empty; PopolniListi supplies its items during DrugoLoad.
        DodPole("p-podr", 10, lblPodr, lstPodr)

        ZavrsiGroup(390)
        DefContainer()

    End Sub

    Protected Overrides Sub DrugoLoad()
        ActiveControl = txtOrgEd
        optSite.Checked = True
        ' PopolniListi must run before SetSelected(1, True), because index 1 does not exist on an
        ' empty list. Index 1 is the name entry, so ordering by name is the default.
        PopolniListi()
        btnEkran.Checked = True
        lstPodr.SetSelected(1, True)
        chPod.Checked = True
        chEdnakvo.Checked = True

        ' The caption of the check-box group becomes its layout text plus the p-zaliha resource
        ' string.
        grboxOpt.Text &= " " & resTek.GetString("p-zaliha")
        IminjataPostavi()

    End Sub

    Protected Overrides Sub DrugoLoadPoUserPref()
        ' Hands the brand box to PostaviDefSifBrand in the user-preference stage of loading.
        PostaviDefSifBrand(txtBrandOd)
    End Sub

    ''' <summary>
    ''' Gives each filter control a fixed short Name, distinct from the others; DrugoLoad calls it
    ''' last.
    ''' </summary>
    Private Sub IminjataPostavi()
        txtOrgEd.Name = "tOrgEd"
        txtGOrgEd.Name = "tGOrgEd"
        optSite.Name = "oSite"
        optNeNula.Name = "oNeNula"
        optPoz.Name = "oPoz"
        optNeg.Name = "oNeg"
        txtArtOd.Name = "tArtOd"
        txtArtDo.Name = "tArtDo"
        txtPodg.Name = "tPodg"
        txtGr.Name = "tGr"
        txtKom.Name = "tKom"
        txtLok.Name = "tLok"
        txtTar.Name = "tTar"
        txtBrandOd.Name = "tBrandOd"
        txtSifZbiren.Name = "tSifZbiren"
        txtDrugo1.Name = "tDrugo1"
        txtDrugo2.Name = "tDrugo2"
        txtDrugo3.Name = "tDrugo3"
        txtDrugo4.Name = "tDrugo4"
        txtDrugo5.Name = "tDrugo5"
        lstPodr.Name = "olbPodr"
        chPod.Name = "cPod"
        chNad.Name = "cNad"
        chEdnakvo.Name = "cEdnakvo"

    End Sub

    Protected Overrides Sub NaknPoPotv()
        ' Puts focus back on the unit box, as DrugoLoad does on first load.
        ActiveControl = txtOrgEd
    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        Return ZgolemenaVisina(2.9)
    End Function


    ''' <summary>
    ''' Fills lstPodr with two entries whose position decides the ordering: index 0 carries code
    ''' artikli and index 1 code ime. IzvrsiPrikaz maps index 0 to PoSifra and index 1 to PoIme, so
    ''' the two lists must keep the same order.
    ''' </summary>
    Private Sub PopolniListi()
        Dim tArr As New ArrayList
        Dim tOlb As OpstListBox

        lstPodr.Font = New Font(fontTekNum, 9)
        With tArr
            .Add(New ArrListBox(resTek.GetStrRob("Sifra"), "artikli"))
            .Add(New ArrListBox(resTek.GetStrRob("Ime"), "ime"))
        End With
        tOlb = lstPodr
        With tOlb
            ' DisplayMember and ValueMember name the ArrListBox properties getIme and getKod,
            ' which supply the shown text and the code.
            .DataSource = tArr
            .DisplayMember = "getIme"
            .ValueMember = "getKod"
        End With
    End Sub

    Protected Overrides Sub IzvrsiPrikaz()
        Dim Pod As Podreduvanje
        Dim vkupPar As Integer
        Dim blagErr As Boolean = True
        Dim OrgEd As String
        Dim vid As String = ""
        OrgEd = ""


        ' The unit code is required: with an empty box Por reports VnOrgEd and no report runs.
        If txtOrgEd.Text = "" Then
            Por("VnOrgEd")
            Exit Sub
        End If
        OrgEd = txtOrgEd.Text

        ' The ordering is taken from TopIndex, the first visible item, not from the selection.
        ' That item is then selected, so the list shows the ordering used. TopIndex 0 gives
        ' PoSifra and 1 gives PoIme.
        vkupPar = lstPodr.TopIndex
        lstPodr.SetSelected(vkupPar, True)
        If lstPodr.TopIndex = 0 Then
            Pod = Podreduvanje.PoSifra
        ElseIf lstPodr.TopIndex = 1 Then
            Pod = Podreduvanje.PoIme
        End If

        ' blagErr is always True here, so each test only checks which boxes are ticked. The
        ' letters P, N and E follow chPod, chNad and chEdnakvo; for example, the defaults chPod
        ' and chEdnakvo give PE. All three ticked, or none ticked, match no branch, and vid stays
        ' empty.
        If chPod.Checked = blagErr And chNad.Checked = False And chEdnakvo.Checked = False Then
            vid = "P"
        ElseIf chPod.Checked = blagErr And chNad.Checked = blagErr And chEdnakvo.Checked = False Then
            vid = "PN"
        ElseIf chPod.Checked = blagErr And chNad.Checked = False And chEdnakvo.Checked = blagErr Then
            vid = "PE"
        ElseIf chPod.Checked = False And chNad.Checked = blagErr And chEdnakvo.Checked = False Then
            vid = "N"
        ElseIf chPod.Checked = False And chNad.Checked = blagErr And chEdnakvo.Checked = blagErr Then
            vid = "NE"
        ElseIf chPod.Checked = False And chNad.Checked = False And chEdnakvo.Checked = blagErr Then
            vid = "E"
        End If

        ' Only the collection code is trimmed; the other filter texts pass as typed, empty ones
        ' included.
        IzvKomerc.NaracZalMMO(KadeIzv, OrgEd, Pod, txtArtOd.Text, txtArtDo.Text,
                        txtKom.Text, txtGr.Text, txtPodg.Text, txtLok.Text, txtBrandOd.Text, txtSifZbiren.Text.Trim,
                        txtDrugo1.Text, txtDrugo2.Text, txtDrugo3.Text, txtDrugo4.Text, txtDrugo5.Text, vid)
    End Sub

    Protected Overrides Function DefMeniLevo() As String()
        ' s(8) allocates nine slots, indices 0 to 8. Entry 0 is empty, and the rest are a- and h-
        ' keys returned to the base class.
        Dim s(8) As String
        s(0) = ""
        s(1) = "a-optzal_oe"
        s(2) = "a-pregoptzal_oe"
        s(3) = "a-katart"
        s(4) = "a-pregart"
        s(5) = "a-orged"
        s(6) = "h-F8p"
        s(7) = "h-F11"
        s(8) = "h-F12"
        Return s
    End Function

End Class

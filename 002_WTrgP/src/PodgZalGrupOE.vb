' Builds a report-parameter form for stock held across a group of organisational units and turns
' the user's choices into one call to IzvMater.GrOrgEd. NacrtajEkran lays out the controls in a
' left and a right panel. DrugoLoad then fills the ordering and stock-filter lists, sets captions
' and sets defaults. IzvrsiPrikaz reads the controls, maps list positions and check states to enum
' values and passes them on. Validating and Validated handlers trim or normalise codes as they are
' entered and keep the group-code box, the unit list and the location checkbox consistent.
Imports System.Windows.Forms

Partial Public Class PodgZalGrupOE
    Inherits PodgOpst
    Dim VratiCekirano As String
    Dim GreskaProv As New ErrorProvider
    Dim ImaCekirani As Boolean = False

    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)
        'This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub

    Protected Overrides Function ImeIzvestaj() As String
        Return "ZALIHA NA GRUPA ORGANIZACIONI EDINICI"
    End Function

    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("meni-zal_po_oe", 550, "Tahoma", 9, 880)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)
        '-----GLAVNO-------
        '**************Prv Panel*****************
        NovContainer(pnlLev)
        NovGroupRadio(grboxKoiCeni, pnlLev, "meni-cena")
        DodPoleRadio("qwe", optSoDDV)
        DodPoleRadio("qwe", optBezDDV)
        DodPoleRadio("qwe", optNPS)
        ZavrsiGroupRadio(220)
        ' This makes KojaCena.Krajna the price type when the user changes nothing.
        optSoDDV.Checked = True
        NovBezGroup()
        DodPoleOpisMe("p-gr_orged", 6, lblGOrgEd, txtGOrgEd, lblGImeOrgEd, 10)


        DodPoleMe("p-OE", 15, lblOrgEd, lstOrgEd)
        DodPoleMe("p-podr", 15, lblPodr, lstPodr)
        NadoluTekMe(2.2)
        DodPoleMe("prazen", 15, lblstavki, chStavki)
        ZavrsiNovBezGroup()
        '**************Vtor Panel*****************
        NovContainer(pnlDesen)
        NovGroup(grboxSelect, "meni-art")
        DodPole("Sifra", 8, lblArt, txtArtOd)
        DodPoleDesnoTxt(1, 8, lblArt, txtArtDo)
        DodPole("prazen", 30, lblImeArt, lblImeArt)
        DodPole("p-koi_art", 15, lblListArt, lstArt)
        NadoluTekMe(1)

        ZavrsiGroup(380)

        NovGroupCheckBox(grboxPrikazi, pnlDesen, "prazen")
        DodPoleCheckBox("p-prik_pak", chPrikPakuv)
        DodPoleCheckBox("p-prik_tez", chPrikTezina)
        ZavrsiGroupCheckBox(190)

        NovBezGroup()
        DodPoleOpisMe("brand", 4, lblBrands, txtBrandOd, lblImeBrand, 10)
        DodPoleOpisMe("zbbrand", 6, lblSifZbiren, txtSifZbiren, lblImeSifZbiren, 10)
        DodPoleOpisMe("komint", 8, lblKto, txtKto, lblImeKto, 10)
        DodPoleOpisMe("Grupa", 6, lblGr, txtGr, lblImeGr, 10)
        DodPoleOpisMe("Podgrupa", 6, lblPodg, txtPodg, lblImePodg, 10)
        DodPoleMe("Lokacija", 10, lblLok, txtLok)
        DodPoleMe("prazen", 15, lblChLok, chLok)
        DodPoleMe("prazen", 17, lblUL, chUL)
        ZavrsiNovBezGroup()


        DefContainer()

    End Sub

    Protected Overrides Sub DrugoLoad()
        ' Focus starts on the group-code box, and NaknPoPotv puts it back there the same way.
        Me.ActiveControl = txtGOrgEd


        PopolniListi()
        PopolniArt()
        lstOrgEd.PopolniLista("OrgEd")
        ' Position 1 preselects the second stock filter, which IzvrsiPrikaz maps to
        ' KojaZaliha.NeNula.
        lstArt.SelectedIndex = 1
        lblImeArt.Left = lblArt.Left

        lstOrgEd.Height = 120

        ' lstPodr and its label move down together by 100 to leave room for lstOrgEd, which was
        ' enlarged just before.
        lstPodr.Top = lstPodr.Top + 100
        lblPodr.Top = lblPodr.Top + 100
        chStavki.CheckState = CheckState.Checked
        chStavki.Text = resTek.GetString("p-stavki")
        optSoDDV.Text = resTek.GetString("mp-So_danok")
        optBezDDV.Text = resTek.GetString("p-bez_ddv")
        optNPS.Text = resTek.GetString("p-nps")
        chUL.Text = resTek.GetString("p-prik_ul")

        chLok.Text = resTek.GetString("p-kontra")
        ' The checkbox stays hidden until txtLok_Validated finds a location entered.
        chLok.Visible = False
    End Sub

    Protected Overrides Sub NaknPoPotv()
        Me.ActiveControl = txtGOrgEd
    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        Return ZgolemenaVisina(1)
    End Function

    Private Sub PopolniListi()
        ' Each ArrListBox pairs a localised caption (getIme, shown) with a code (getKod, the
        ' value); IzvrsiPrikaz reads the list position, not the code.
        Dim Lista As New ArrayList

        lstPodr.Font = New Font("Tahoma", 9)
        With Lista
            .Add(New ArrListBox(resTek.GetString("meni-art"), "artikli"))
            .Add(New ArrListBox(resTek.GetString("Ime"), "ime"))

        End With
        With lstPodr
            .DataSource = Lista
            .DisplayMember = "getIme"
            .ValueMember = "getKod"
        End With
    End Sub
    Private Sub PopolniArt()

        ' Order matters: IzvrsiPrikaz maps positions 0 to 3 to Site, NeNula, Pozitivni and
        ' Negativni.
        Dim Lista As New ArrayList
        lstArt.Font = New Font("Tahoma", 9)
        With Lista
            .Add(New ArrListBox(resTek.GetString("m-za_site"), ""))
            .Add(New ArrListBox(resTek.GetString("p-nenula"), "Zaliha razli~na od 0"))
            .Add(New ArrListBox(resTek.GetString("p-poz"), "Pozitivna zaliha"))
            .Add(New ArrListBox(resTek.GetString("p-neg"), "Negativna zaliha"))
        End With
        With lstArt
            .DataSource = Lista
            .DisplayMember = "getIme"
            .ValueMember = "getKod"
        End With
    End Sub

    Protected Overrides Sub IzvrsiPrikaz()
        Dim pom As Boolean = True
        Dim indOrgEd, indArt As Integer
        Dim KoiArt As KojaZaliha
        Dim OrgED As String
        Dim KoiCeni As KojaCena
        Dim OrgEdPodr As GOrgEdPodred
        Dim PrikPak As DaNe = DaNe.Da
        Dim UL As DaNe = DaNe.Da
        Dim PismoPrikTez As DaNe = DaNe.Ne
        Dim SoStavki As DaNe = DaNe.Ne
        Dim PrikLok As DaNe = DaNe.Ne
        ' A group code takes precedence, and its units come from the BazaGrOrg record loaded by
        ' Podigni. The checked entries of lstOrgEd are used only when that box is empty, and with
        ' neither source OrgED is an empty string.
        If txtGOrgEd.Text.Trim <> "" Then
            Dim bGrOrg As New BazaGrOrg
            If bGrOrg.Podigni(txtGOrgEd.Text, PodigniOpcii.Postoecki, Nothing) _
                    = pom Then
                OrgED = bGrOrg.DajNizaOrgEd
            End If
        ElseIf txtGOrgEd.Text.Trim = "" And lstOrgEd.DajCekirani <> "" Then
            OrgED = lstOrgEd.DajCekirani
        Else : OrgED = ""
        End If
        ' The index read is TopIndex, the first visible row, and SetSelected then marks that row
        ' as selected. The branches below map it, e.g. a TopIndex of 1 gives PoIme for lstPodr and
        ' NeNula for lstArt.
        indOrgEd = lstPodr.TopIndex
        indArt = lstArt.TopIndex
        lstPodr.SetSelected(indOrgEd, True)
        lstArt.SetSelected(indArt, True)
        If lstPodr.TopIndex = 0 Then
            OrgEdPodr = GOrgEdPodred.PoSifra
        ElseIf lstPodr.TopIndex = 1 Then
            OrgEdPodr = GOrgEdPodred.PoIme
        ElseIf lstPodr.TopIndex = 2 Then
            OrgEdPodr = GOrgEdPodred.PoGrupa
        ElseIf lstPodr.TopIndex = 3 Then
            OrgEdPodr = GOrgEdPodred.PoPodgr
        ElseIf lstPodr.TopIndex = 4 Then
            OrgEdPodr = GOrgEdPodred.PoKonto
        End If
        If lstArt.TopIndex = 0 Then
            KoiArt = KojaZaliha.Site
        ElseIf lstArt.TopIndex = 1 Then
            KoiArt = KojaZaliha.NeNula
        ElseIf lstArt.TopIndex = 2 Then
            KoiArt = KojaZaliha.Pozitivni
        Else
            KoiArt = KojaZaliha.Negativni
        End If
        ' chStavki sets PrikPak here, while chPrikPakuv sets SoStavki further down.
        If chStavki.CheckState = CheckState.Checked Then
            PrikPak = DaNe.Da
        Else : PrikPak = DaNe.Ne
        End If
        ' pom is always True, so each test only asks whether that option button is checked; the
        ' first checked one in this order wins.
        If optSoDDV.Checked = pom Then
            KoiCeni = KojaCena.Krajna
        ElseIf optBezDDV.Checked = pom Then
            KoiCeni = KojaCena.Osnovna
        ElseIf optNPS.Checked = pom Then
            KoiCeni = KojaCena.DeviznaNPS
        End If

        If chUL.CheckState = CheckState.Checked Then
            UL = DaNe.Da
        Else
            UL = DaNe.Ne
        End If

        ' PrikLok keeps its default Ne unless chLok is checked, and chLok is shown only while a
        ' location is entered.
        If chLok.CheckState = CheckState.Checked Then
            PrikLok = DaNe.Da
        End If

        If chPrikPakuv.CheckState = CheckState.Checked Then
            SoStavki = DaNe.Da
        End If
        If chPrikTezina.CheckState = CheckState.Checked Then
            PismoPrikTez = DaNe.Da
        End If
        ' Arguments after PismoPrikTez are fixed literals, so only the leading ones vary with the
        ' form's controls.
        IzvMater.GrOrgEd(KadeIzv, OrgED, OrgEdPodr, KoiArt, _
           txtArtOd.Text.Trim, txtArtDo.Text.Trim, txtKto.Text.Trim, txtGr.Text.Trim, _
              txtPodg.Text.Trim, txtLok.Text.Trim, PrikPak, KoiCeni, _
               txtBrandOd.Text.Trim, txtSifZbiren.Text.Trim, UL, PrikLok, SoStavki, PismoPrikTez, _
               DaNe.Ne, DaNe.Da, "", "", "", "", "", DaNe.Ne, 3, DaNe.Ne, "", DaNe.Ne, DaNe.Ne, DaNe.Ne, "", "", DaNe.Da, "", "", _
               "", "", "", "", "", DaNe.Ne, DaNe.Ne, "", "", "", False, "", "", "", "", "")


    End Sub
    Private Sub txtArtOd_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles txtArtOd.Validating
        txtArtOd.Text = Trim(txtArtOd.Text)
    End Sub
    Private Sub txtArtDo_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles txtArtDo.Validating
        If txtArtDo.Text.Trim <> "" Then
            ' Only the upper article code is normalised, through TekProm.SrediSifra with a length
            ' of 6; txtArtOd is only trimmed.
            txtArtDo.Text = TekProm.SrediSifra(txtArtDo.Text.Trim, 6)
        End If
    End Sub
    Private Sub txtKto_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles txtKto.Validating
        txtKto.Text = Trim(txtKto.Text)
    End Sub
    Private Sub txtGr_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles txtGr.Validating
        txtGr.Text = Trim(txtGr.Text)
    End Sub
    Private Sub txtPodg_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles txtPodg.Validating
        txtPodg.Text = Trim(txtPodg.Text)
    End Sub
    Private Sub txtLok_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles txtLok.Validating
        txtLok.Text = Trim(txtLok.Text)
    End Sub
    Private Sub txtGOrgEd_Validated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtGOrgEd.Validated
        ' Entering a group code unchecks the units in lstOrgEd, since IzvrsiPrikaz ignores the
        ' list whenever a group code is present.
        If txtGOrgEd.Text.Trim <> "" Then lstOrgEd.Decekiraj()
    End Sub
    Private Sub txtLok_Validated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtLok.Validated
        ' Clearing the location also unchecks chLok, so a hidden box cannot leave PrikLok set to
        ' Da.
        If txtLok.Text.Trim <> "" Then
            chLok.Visible = True
        Else
            chLok.Visible = False
            chLok.CheckState = CheckState.Unchecked
        End If
    End Sub
    Protected Overrides Function DefMeniLevo() As String()
        Dim a() As String = {"", "a-pregorg", "a-pregart", _
             "a-kartart", "a-pregtipdok", "a-analmatdok", "a-ispfakt", _
              "a-kalk"}
        DefMeniLevo = a
    End Function
End Class

' Builds a parameter form for a report filtered by organisational unit or unit group, partner, a
' sales date range, an article range, group, subgroup, location, brand, brand group and five
' further article codes. The constructor creates every control, NacrtajEkran lays them out in a
' left and a right panel, and DrugoLoad fills in defaults and the sort list. IzvrsiPrikaz then
' reads the field texts and hands them, with KadeIzv, to IzvKomerc.OutOf. The change and
' validation handlers keep the date checkbox and the two organisational fields consistent while
' the user edits.
Imports System.Data.SqlClient
Imports CrystalDecisions.Shared
Imports CrystalDecisions.ReportSource
Imports WTrgP.UnvFunkcii
Imports WTrgP.IzvestajFunkcii
Imports WTrgP.Zemi


Public Class PodgOutOf

    ''' <summary>
    ''' Every control is created before InitializeComponent runs. Each TugaSifra receives a lookup
    ''' key, a field width and the label that shows the matching name, and some also receive
    ''' GreskaProv.
    ''' </summary>
    Public Sub New(ByVal AktMoznost As String)
        ' The base form receives an empty first argument and the option passed in.
        MyBase.New("", AktMoznost)

        lblOrgEd = New Label
        lblImeOrgEd = New Label
        txtOrgEd = New TugaSifra("OrgEd", 6, lblImeOrgEd, GreskaProv)

        lblGOrgEd = New Label
        lblGImeOrgEd = New Label
        txtGOrgEd = New TugaSifra("GrOrg", 6, lblGImeOrgEd, True, Nothing)

        lblOd = New Label
        lblDo = New Label
        ' Both date boxes use the OgranicuvanjaDatum.Nema setting.
        txtOd = New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
        txtDo = New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
        chSite = New OpstCheckBox

        lblArt = New Label
        lblImeArt = New Label
        txtArtOd = New TugaSifra("KatArt", 6, lblImeArt, Nothing)
        lblArtDo = New Label
        lblImeArtDo = New Label
        txtArtDo = New TugaSifra("KatArt", 6, lblImeArtDo, Nothing)

        lblKom = New Label
        lblImeKom = New Label
        txtKom = New TugaSifra("Komint", 6, lblImeKom, Nothing)
        lblGr = New Label
        lblImeGr = New Label
        txtGr = New TugaSifra("Grupi", 3, lblImeGr, Nothing)
        lblPodg = New Label
        lblImePodg = New Label
        txtPodg = New TugaSifra("Podgrupi", 6, lblImePodg, Nothing)
        lblLok = New Label
        txtLok = New OpstTextBox
        lblVred = New Label
        chVred = New OpstCheckBox

        lblBrand = New Label
        lblImeBrand = New Label
        txtBrandOd = New TugaSifra("DrgPodel", 4, lblImeBrand, Nothing, True)

        lblZbBrand = New Label
        lblImeZbBrand = New Label
        txtZbBrand = New TugaSifra("DRGPODEL1", 5, lblImeZbBrand, GreskaProv, True)

        lblSoPodzbirovi = New Label
        chSoPodZbirovi = New OpstCheckBox
        lblch = New Label
        lblch1 = New Label
        lblIzvDost = New Label

        grboxPodArt = New GroupBox
        grboxProsProd = New GroupBox

        lblImeDr1 = New Label
        lblImeDr2 = New Label
        lblImeDr3 = New Label
        lblImeDr4 = New Label
        lblImeDr5 = New Label
        lblDr1 = New Label
        lblDr2 = New Label
        lblDr3 = New Label
        lblDr4 = New Label
        lblDr5 = New Label
        txtDrugo1 = New TugaSifra("Drugo1", 4, lblImeDr1, GreskaProv, True)
        txtDrugo2 = New TugaSifra("Drugo2", 4, lblImeDr2, GreskaProv, True)
        txtDrugo3 = New TugaSifra("Drugo3", 4, lblImeDr3, GreskaProv, True)
        txtDrugo4 = New TugaSifra("Drugo4", 4, lblImeDr4, GreskaProv, True)
        txtDrugo5 = New TugaSifra("Drugo5", 4, lblImeDr5, GreskaProv, True)
        lblPodr = New Label
        lstPodr = New OpstListBox

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    ''' <summary>
    ''' The current user name is followed by "PromArt", so user name U gives "UPromArt".
    ''' </summary>
    Protected Overrides Function ImeInterno() As String
        Return ImeNaUserot & "PromArt"
    End Function

    Protected Overrides Function ImeIzvestaj() As String
        Return ""
    End Function

    Protected Overrides Function PregledKadeDef() As String
        Return "G"
    End Function

    ''' <summary>
    ''' The error provider is bound to the form first. The left panel gets the organisational unit,
    ''' unit group and partner outside any group box, then the sales-period group. The right panel
    ''' gets the five extra codes in a group, followed by the article range, group, subgroup,
    ''' location, brand and brand group. DefContainer closes the layout.
    ''' </summary>
    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("meni-prom_art", 550, fontTekNum, 9, 880)
        SetirajParamForma(TipoviMaski.Gusta)

        NovContainer(pnlLev)

        NovBezGroup()
        NadoluTekMe(0.01)
        DodPoleOpisMe("p-OE", 6, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)
        DodPoleOpisMe("p-gr_orged", 6, lblGOrgEd, txtGOrgEd, lblGImeOrgEd, 10)
        DodPoleOpisMe("p-kom_kto", 6, lblKom, txtKom, lblImeKom, 10)
        ZavrsiNovBezGroup()

        NovGroup(grboxProsProd, "p-prosprod")
        DodPole("m-datprod", 8, lblOd, txtOd)
        ' The to-date is placed on the same row as the from-date, to its right, and both share
        ' lblOd.
        DodPoleDesnoTxt(1, 8, lblOd, txtDo)
        ZavrsiGroup(390)

        NovContainer(pnlDesen)

        NovGroup(grboxPodArt, "p-pod_art")
        ' Captions for the five extra codes come from AltIm.NajdiOpcImeMaska, not from fixed
        ' resource keys.
        DodPoleOpis(AltIm.NajdiOpcImeMaska("p-pod_art1"), 4, lblDr1, txtDrugo1, lblImeDr1, 15)
        DodPoleOpis(AltIm.NajdiOpcImeMaska("p-pod_art2"), 4, lblDr2, txtDrugo2, lblImeDr2, 15)
        DodPoleOpis(AltIm.NajdiOpcImeMaska("p-pod_art3"), 4, lblDr3, txtDrugo3, lblImeDr3, 15)
        DodPoleOpis(AltIm.NajdiOpcImeMaska("p-pod_art4"), 4, lblDr4, txtDrugo4, lblImeDr4, 15)
        DodPoleOpis(AltIm.NajdiOpcImeMaska("p-pod_art5"), 4, lblDr5, txtDrugo5, lblImeDr5, 15)
        ZavrsiGroup(390)
        DodPoleOpisMe("p-art_od", 6, lblArt, txtArtOd, lblImeArt, 10)
        DodPoleOpisMe("p-art_do", 6, lblArtDo, txtArtDo, lblImeArtDo, 10)
        DodPoleOpisMe("Grupa", 6, lblGr, txtGr, lblImeGr, 10)
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("Podgrupa"), 6, lblPodg, txtPodg, lblImePodg, 10)
        DodPoleMe("Lokacija", 10, lblLok, txtLok)

        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("brand"), 4, lblBrand, txtBrandOd, lblImeBrand, 10)
        DodPoleOpisMe("zbbrand", 5, lblZbBrand, txtZbBrand, lblImeZbBrand, 20)

        DefContainer()
    End Sub

    Protected Overrides Sub DrugoLoad()
        Me.ActiveControl = txtOrgEd
        chSite.Text = resTek.GetStrRob("p-check")

        ' Only the from-date gets a default, the first date of the current year. The to-date is
        ' left as created.
        txtOd.Value = PrvDatumGod(Now)
        ' The first match wins. A report restriction fills the organisational unit and locks both
        ' organisational fields; otherwise DefOrg fills the unit, or DefGrOrg fills the group, or
        ' the unit falls back to "5".
        If OgraniciSamoNaOrgedIzv <> "" Then
            txtOrgEd.Text = OgraniciSamoNaOrgedIzv
            txtOrgEd.ReadOnly = True
            txtGOrgEd.ReadOnly = True
        ElseIf DefOrg <> "" Then : txtOrgEd.Text = DefOrg
        ElseIf DefGrOrg <> "" Then : txtGOrgEd.Text = DefGrOrg
        Else : txtOrgEd.Text = "5"
        End If

        chVred.CheckState = CheckState.Checked
        chVred.Text = resTek.GetStrRob("p-vrednosti")

        chSoPodZbirovi.Text = resTek.GetStrRob("p-so_podzb")
        ' The subtotal checkbox stays hidden, but IzvrsiPrikaz still reads its state.
        chSoPodZbirovi.Visible = False
        lblPodr.Height += 5
        PopolniListi()
        IminjataPostavi()
    End Sub

    ''' <summary>
    ''' The default brand code is set at the user-preferences stage of loading.
    ''' </summary>
    Protected Overrides Sub DrugoLoadPoUserPref()
        PostaviDefSifBrand(txtBrandOd)
    End Sub

    Private Sub IminjataPostavi()
        txtOrgEd.Name = "tOrgEd"
        txtGOrgEd.Name = "tGOrgEd"
        txtArtOd.Name = "tArtOd"
        txtArtDo.Name = "tArtDo"
        txtKom.Name = "tKom"
        txtGr.Name = "tGr"
        txtPodg.Name = "tPodg"
        txtLok.Name = "tLok"
        chVred.Name = "cVred"
        chSoPodZbirovi.Name = "cSoPodzbirovi"
    End Sub

    ''' <summary>
    ''' The sort list gets two entries: code with value "artikli" and name with value "ime". Each
    ''' entry shows getIme and is keyed by getKod.
    ''' </summary>
    Private Sub PopolniListi()
        Dim pod As New ArrayList
        lstPodr.Font = New Font(fontTekNum, 9)
        With pod
            .Add(New ArrListBox(resTek.GetStrRob("Sifra"), "artikli"))
            .Add(New ArrListBox(resTek.GetStrRob("Ime"), "ime"))
        End With
        With lstPodr
            .DataSource = pod
            .DisplayMember = "getIme"
            .ValueMember = "getKod"
        End With
    End Sub

    ''' <summary>
    ''' This variant lists serial number, partner and document date, and all three have the empty
    ''' string as value.
    ''' </summary>
    Private Sub PopolniListiSerBr()
        Dim pod As New ArrayList
        lstPodr.Font = New Font(fontTekNum, 9)
        With pod
            .Add(New ArrListBox(resTek.GetStrRob("p-serbr"), ""))
            .Add(New ArrListBox(resTek.GetStrRob("komint"), ""))
            .Add(New ArrListBox(resTek.GetStrRob("m-datdok"), ""))
        End With
        With lstPodr
            .DataSource = pod
            .DisplayMember = "getIme"
            .ValueMember = "getKod"
        End With
    End Sub

    Protected Overrides Sub NaknPoPotv()
        Me.ActiveControl = txtOrgEd
    End Sub

    ''' <summary>
    ''' The form height comes from ZgolemenaVisina with a factor of 2.9.
    ''' </summary>
    Protected Overloads Overrides Function TocnaVisina() As Integer
        Return ZgolemenaVisina(2.9)
    End Function

    Protected Overrides Sub IzvrsiPrikaz()

        Dim ro As DaNe
        Dim Od As String
        Dim Dvi2 As String
        Dim Podred As Podreduvanje = Podreduvanje.PoSifra
        Dim Rab As DaNe = DaNe.Da
        Dim KomMagP As DaNe
        Dim KomCen As DaNe
        Dim KomObj As DaNe = DaNe.Ne
        Dim Ddv1 As DaNe = DaNe.Ne
        Dim VedPod As DaNe
        Dim Primeno As DaNe
        Dim laserP As DaNe
        Dim BezBoja As DaNe
        Dim Boja As String
        Dim lImeArt As DaNe
        Dim lImeMesto As DaNe
        Dim lImeOE As DaNe
        Dim lImeMagaz As DaNe
        Dim KakovRep As KakovReport

        Dim NovaStrana As DaNe
        Dim OdF As DaNe


        Dim daklp As String
        Dim samoAD As DaNe

        Dim lImeIzv As DaNe
        Dim laezi As DaNe
        Dim lWat As DaNe

        Dim lsPodred As String

        Dim lPOE As DaNe
        Dim LposNab As DaNe

        Dim lkolic As DaNe
        Dim lFil As DaNe

        VedPod = DaNe.Da

        KakovRep = KakovReport.Standarden

        lPOE = DaNe.Da

        lImeIzv = DaNe.Ne
        lImeOE = DaNe.Ne
        lImeMagaz = DaNe.Ne
        laezi = DaNe.Ne
        lWat = DaNe.Ne
        lsPodred = "KL"

        lkolic = DaNe.Ne
        lFil = DaNe.Ne
        LposNab = DaNe.Ne

        ' With chSite unchecked, the date values are converted to strings. With it checked, Dvi2
        ' and daklp stay Nothing.
        If chSite.CheckState = CheckState.Unchecked Then
            Dvi2 = Convert.ToString(txtOd.Value)
            daklp = Convert.ToString(txtDo.Value)
        End If

        Dim lVrednost As DaNe

        If chVred.CheckState = CheckState.Checked Then
            lVrednost = DaNe.Da
        Else : lVrednost = DaNe.Ne
        End If

        If chSoPodZbirovi.CheckState = CheckState.Unchecked Then VedPod = DaNe.Ne

        ' Any non-blank unit group switches the report kind to PoArtikl.
        If Not txtGOrgEd.Text.Trim = "" Then KakovRep = KakovReport.PoArtikl
        ' Only field texts go to the report. The organisational unit is trimmed, but the group and
        ' all other fields are passed exactly as typed, in the order unit, group, dates, article
        ' range, partner, group, subgroup, location, brand, brand group and the five extra codes.
        IzvKomerc.OutOf(KadeIzv, txtOrgEd.Text.Trim, txtGOrgEd.Text, txtOd.Text, txtDo.Text, txtArtOd.Text, _
                                 txtArtDo.Text, txtKom.Text, txtGr.Text, txtPodg.Text, txtLok.Text, txtBrandOd.Text, _
                                 txtZbBrand.Text, txtDrugo1.Text, txtDrugo2.Text, txtDrugo3.Text, _
                                 txtDrugo4.Text, txtDrugo5.Text)
    End Sub

    ''' <summary>
    ''' Editing either date unchecks chSite, so a chosen range is never overridden by that checkbox.
    ''' </summary>
    Private Sub txtOd_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOd.ValueChanged
        chSite.CheckState = CheckState.Unchecked
    End Sub

    Private Sub txtDo_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDo.ValueChanged
        chSite.CheckState = CheckState.Unchecked
    End Sub

    ''' <summary>
    ''' These are the left-menu entries, and the first one is an empty key.
    ''' </summary>
    Protected Overrides Function DefMeniLevo() As String()
        Dim str() As String = New String() {"", "a-pregorg", "a-pregart", "a-kartart", "a-pregtipdok", "a-analmatdok", "a-ispfakt", "a-kalk"}
        Return str
    End Function

    ''' <summary>
    ''' Once a unit group passes validation, the unit field is cleared, so only one of the two
    ''' reaches the report. For example, entering group "10" empties the unit.
    ''' </summary>
    Private Sub txtGOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtGOrgEd.Validated
        If txtGOrgEd.Text.Trim <> "" Then txtOrgEd.Text = ""
    End Sub

End Class

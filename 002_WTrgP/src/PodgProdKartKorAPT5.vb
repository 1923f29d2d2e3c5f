''' <summary>
''' Gathers filter values for a per-card-user article report and passes them to
''' IzvKomerc.ArtTopListaPoKor. NacrtajEkran builds the left panel (the radio group, the OE, user,
''' date range, checkbox, partner, payment, list and items fields) and the right panel (partner,
''' article range, group and subgroup). DrugoLoad then sets defaults, fills the list and names the
''' controls. IzvrsiPrikaz reads every control when the report is run and maps the list and radio
''' choices onto enum values. The KojIzv text set by the caller becomes part of the internal report
''' name.
''' </summary>
Public Class PodgProdKartKorAPT5

    Private GreskaProv As New ErrorProvider
    Private KorSoOE As String = TekParam.ZemiStr("KorSoOE")
    Private lblOrgEd As New Label, lblImeOrgEd As New Label
    Private WithEvents txtOrgEd As New WTrgP.TugaSifra("OrgEd", 6, lblImeOrgEd, GreskaProv) 'golemina 6 zosto vo preduz pravilo je ili 2 ili 6
    Private lblKomint As New Label, lblImeKomint As New Label
    Private WithEvents txtKomint As New WTrgP.TugaSifra("Komint", 6, lblImeKomint, Nothing)
    Private lblDob As New Label, lblImeDob As New Label
    Private WithEvents txtDob As New WTrgP.TugaSifra("Komint", 6, lblImeDob, Nothing)
    Private lblOd As New Label, lblDo As New Label
    Private WithEvents txtOd As New WTrgP.DatumTextBox(WTrgP.DatumTextBox.OgranicuvanjaDatum.Nema)
    Private WithEvents txtDo As New WTrgP.DatumTextBox(WTrgP.DatumTextBox.OgranicuvanjaDatum.Nema)
    Private chSite As New OpstCheckBox
    Private lblCh As New Label, lblKor As New Label
    Private lblImeKor As New Label
    Private WithEvents txtKor As New WTrgP.TugaSifra("KartKor", TekParam.KartKor_Dolz_Sifra, lblImeKor, Nothing)
    Private lblTipKor As New Label, lblImeTipKor As New Label
    Private WithEvents txtTipKor As New WTrgP.TugaSifra("TipKartKor", 2, lblImeTipKor, Nothing)
    Private lblPodr As New Label
    Private WithEvents lstPodr As New WTrgP.OpstListBox
    Private lblNacin As New Label
    Private WithEvents txtNacin As New WTrgP.NumTextBox(WTrgP.NumTextBox.FormatirackiOpcii.NulaKakoBlank)
    Private lblArtOd As New Label, lblImeArtOd As New Label
    Private WithEvents txtArtOd As New WTrgP.TugaSifra("KatArt", 6, lblImeArtOd, Nothing)
    Private lblArtDo As New Label, lblImeArtdo As New Label
    Private WithEvents txtArtDo As New WTrgP.TugaSifra("KatArt", 6, lblImeArtdo, Nothing)
    Private lblGr As New Label, lblImeGr As New Label
    Private WithEvents txtGr As New WTrgP.TugaSifra("Grupi", 3, lblImeGr, Nothing)
    Private lblPodg As New Label, lblImePodg As New Label
    Private WithEvents txtPodg As New WTrgP.TugaSifra("Podgrupi", 6, lblImePodg, Nothing)
    Private lblStavki As New Label
    Private WithEvents chStavki As New WTrgP.OpstCheckBox
    Private sKojIzv As String
    Private OrgEdKart As String = TekParam.ZemiStr("OrgEdKart").Trim
    Private WithEvents rKorisnik As New WTrgP.OpstRadioButton
    Private WithEvents rArtikal As New WTrgP.OpstRadioButton
    Private grboxPrikazi As New System.Windows.Forms.GroupBox

    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost, True)

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    Protected Overrides Function ImeIzvestaj() As String
        Return ""
    End Function

    Protected Overrides Function ImeInterno() As String
        ' VB's & treats a Nothing string as empty, so if KojIzv is never set the name is just the
        ' user name followed by "ProdKartKorAPT5".
        Return ImeNaUserot & sKojIzv & "ProdKartKorAPT5"
    End Function

    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me

        OpstiPodatociForma("meni-kart_art", 380, tekprom.fontTekNum, 9, 880)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)

        NovContainer(pnlLev)
        NovGroupRadio(grboxPrikazi, pnlLev, "p-prikaz_po")
        DodPoleRadio("p-pokorisnik", rKorisnik)
        DodPoleRadio("p-poart", rArtikal)
        ZavrsiGroupRadio(300)
        NovBezGroup()

        NadoluTekMe(0.01F)
        DodPoleOpisMe("p-OE", 6, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)

        ' The user field's width follows the configured code length, less 2, so it matches the
        ' length given to txtKor.
        DodPoleOpisMe("p-korisnik", TekParam.KartKor_Dolz_Sifra - 2, lblKor, txtKor, lblImeKor, 10)

        DodPoleMe("datum-promet", 8, lblOd, txtOd)
        DodPoleMeDesnoTxt(1, 8, lblOd, txtDo)

        DodPoleMe("prazen", 10, lblCh, chSite)

        DodPoleOpisMe("komint", 6, lblKomint, txtKomint, lblImeKomint, 10)
        DodPoleMe("nacin-plak", 3, lblNacin, txtNacin)

        NadoluTekMe(1.0F)
        DodPoleMe("p-podr", 10, lblPodr, lstPodr)
        DodPoleMe("prazen", 15, lblStavki, chStavki)

        ZavrsiNovBezGroup()

        NovContainer(pnlDesen)
        NovBezGroup()
        NadoluTekMe(0.01F)
        ' The caption comes from AltIm.NajdiOpcImeMaska, so it can differ from the fixed resource
        ' keys used by the other fields.
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("p-komint_kto"), 6, lblDob, txtDob, lblImeDob, 10)
        DodPoleOpisMe("p-art_od", 10, lblArtOd, txtArtOd, lblImeArtOd, 10)
        DodPoleOpisMe("p-art_do", 10, lblArtDo, txtArtDo, lblImeArtdo, 10)
        DodPoleOpisMe("Grupa", 6, lblGr, txtGr, lblImeGr, 10)
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("Podgrupa"), 6, lblPodg, txtPodg, lblImePodg, 10)
        ZavrsiNovBezGroup()
        DefContainer()

    End Sub

    Protected Overrides Sub DrugoLoad()
        Me.ActiveControl = txtOrgEd
        ' Setting txtOd raises ValueChanged, which clears chSite. The line below clears it again,
        ' so the form opens with the date range active.
        txtOd.Value = DatVre.PrvDatumGod(Now)
        chSite.Text = resTek.GetStrRob("p-check")
        chSite.Checked = False
        chStavki.Checked = True
        chStavki.Text = resTek.GetStrRob("p-stavki")

        ' The list is filled before rKorisnik is checked. The per-user option therefore ends up
        ' selected by default, and IzvrsiPrikaz maps that to DaNe.Ne.
        PopolniLista()
        IminjataPostavi()
        rKorisnik.Checked = True

    End Sub

    Private Sub IminjataPostavi()
        ' Text and code fields get a "t" prefix, dates "d", the checkbox "c" and the radio buttons
        ' "o". txtTipKor and lstPodr are not placed by NacrtajEkran, but txtTipKor is still named
        ' here.
        txtOrgEd.Name = "tOrgEd"
        txtKor.Name = "tKor"
        txtKomint.Name = "tKomint"
        txtTipKor.Name = "tTipKor"
        txtNacin.Name = "tNacin"
        txtArtOd.Name = "tArtOd"
        txtArtDo.Name = "tArtDo"
        txtPodg.Name = "tPodg"
        txtGr.Name = "tGr"
        txtDob.Name = "tDob"

        txtOd.Name = "dOd"
        txtDo.Name = "dDo"
        chStavki.Name = "cStavki"
        rArtikal.Name = "oArtikal"
        rKorisnik.Name = "oKorisnik"
    End Sub

    Private Sub PopolniLista()
        Dim al As New ArrayList

        lstPodr.Font = New Font(tekprom.fontTekNum, 9)

        With al
            ' Order matters: entry 0 is quantity ("kolic") and entry 1 is value ("vredn").
            ' IzvrsiPrikaz relies on index 1 meaning value.
            .Add(New ArrListBox(resTek.GetStrRob("p-kolicina"), "kolic"))
            .Add(New ArrListBox(resTek.GetStrRob("p-vrednosti"), "vredn"))
        End With
        With lstPodr
            .DataSource = al
            ' getIme and getKod are member names on ArrListBox, used for the shown text and the
            ' stored code of each entry.
            .DisplayMember = "getIme"
            .ValueMember = "getKod"
        End With
    End Sub

    Protected Overrides Sub NaknPoPotv()
        Me.ActiveControl = txtOrgEd
    End Sub
    Protected Overrides Function TocnaVisina() As Integer
        Return 620
    End Function
    Protected Overrides Sub IzvrsiPrikaz()
        Dim bPrikazi As Boolean = True
        Dim Prikazi As DaNe, PrikaziPo As PodreduvanjeKomerc, sOd As String, sDo As String
        ' When chSite is checked, sOd and sDo stay Nothing and are passed that way, so no date
        ' range goes with the call.
        If chSite.Checked = False Then
            sOd = CStr(txtOd.Value)
            sDo = CStr(txtDo.Value)
        End If

        PrikaziPo = PodreduvanjeKomerc.PoKolic
        ' PoVrednost is chosen only when lstPodr.TopIndex equals 1; any other index leaves
        ' PoKolic. For example, TopIndex 0 gives PoKolic and TopIndex 1 gives PoVrednost.
        If lstPodr.TopIndex = 1 Then PrikaziPo = PodreduvanjeKomerc.PoVrednost

        Prikazi = DaNe.Da
        ' bPrikazi is always True, so this reads as "if per-user is checked". Per-user gives
        ' DaNe.Ne and per-article gives DaNe.Da.
        If rKorisnik.Checked = bPrikazi Then Prikazi = DaNe.Ne

        ' The code fields are passed as raw text, so a blank field goes through as an empty
        ' string. txtTipKor is not among the arguments.
        IzvKomerc.ArtTopListaPoKor(KadeIzv, txtOrgEd.Text, sOd, sDo, txtKomint.Text, txtDob.Text, txtNacin.Text, txtKor.Text, txtArtOd.Text, txtArtDo.Text, txtGr.Text, txtPodg.Text, PrikaziPo, chStavki.Checked, Prikazi)
    End Sub

    ''' <summary>
    ''' One handler serves both date boxes: any change to either date clears chSite, so an edited
    ''' range is actually used.
    ''' </summary>
    Private Sub txtOd_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOd.ValueChanged, txtDo.ValueChanged
        chSite.Checked = False
    End Sub


#Region " Properties "
    Public Property KojIzv() As String
        Get
            Return sKojIzv
        End Get
        Set(ByVal Value As String)
            sKojIzv = Value
        End Set
    End Property
#End Region
    ''' <summary>
    ''' Returns the resource keys of the side-menu entries that are shown alongside this form.
    ''' </summary>
    Protected Overrides Function DefMeniLevo() As String()
        Return New String() {"a-vnes_kor", "a-tipkartkor", "a-nivocenikartkor", "a-cenkartkor", _
        "a-pregl_kor", "a-dnizv_kor", "a-spec_kor", "a-kart_kor", "a-speckomint_kor", "a-kartprom", _
        "a-kartupl", "a-kartupl_kom", "a-promkomintska_grupno", "a-grpuplkor", "a-prom_kartkor", _
         "a-vnes_fakt_za_kom", "a-kart_preglfakt", "a-kart_preglkomint", "a-top_poart_kartkor", "a-prod_povreme"}
    End Function
End Class

''' <summary>
''' A parameter form, built on PodgOpst, that gathers filters and options and hands them to
''' IzvMatic.PregKorisniciRallaza. The constructor creates the custom input controls before
''' InitializeComponent runs. NacrtajEkran lays out the left panel, and DrugoLoad fills in defaults,
''' loads the sort list and renames controls. IzvrsiPrikaz then reads the controls into locals and
''' makes the call. The variant code held in sKojIzv, set through KojIzv, decides which checks run,
''' which sort entries appear and where focus starts. It must be set before DrugoLoad and
''' PopolniListi run for those to see it. The event handlers keep date ranges, their "all"
''' checkboxes and groups of exclusive checkboxes consistent.
''' </summary>
Public Class PodgKorisniciRallaza
    Inherits PodgOpst

    ''' <summary>
    ''' Shared by every input constructed with GreskaProv below. The inputs given Nothing report no
    ''' errors through it. NacrtajEkran attaches it to this form.
    ''' </summary>
    Private GreskaProv As New ErrorProvider

    ''' <summary>
    ''' Read once when the form is constructed. DrugoLoad compares it with "D", while IzvrsiPrikaz
    ''' reads the same parameter again into its own local.
    ''' </summary>
    Private KorSoOE As String = TekParam.ZemiStr("KorSoOE")

    ''' <summary>
    ''' Variant code. The code in this class compares it with "P", "K", "D", "KP", "PK", "PF" and
    ''' "DEP". It is also part of the string ImeInterno returns.
    ''' </summary>
    Private sKojIzv As String
    Private OrgEdKart As String = TekParam.ZemiStr("OrgEdKart").Trim
    Private TipDokKart As String = TekParam.ZemiStr("TipDokKart").Trim
    ''' <summary>
    ''' Not trimmed. DrugoLoad copies it into txtTipKor and locks that field, but only when it is
    ''' non-empty, sKojIzv is "P" and TipKlubKart is "C".
    ''' </summary>
    Private bDef_SifraTipKartKorJalvarex As String = TekParam.ZemiStr("TipKartKor_Jalvarex")
    ''' <summary>
    ''' Starts empty, so the lock on txtTipKor in DrugoLoad stays off unless a caller sets
    ''' TipKlubKart to "C".
    ''' </summary>
    Private sTipKlubKart As String = ""

    Public Property KojIzv() As String
        Get
            Return sKojIzv
        End Get
        Set(ByVal Value As String)
            sKojIzv = Value
        End Set
    End Property

    Public Property TipKlubKart() As String
        Get
            Return sTipKlubKart
        End Get
        Set(ByVal Value As String)
            sTipKlubKart = Value
        End Set
    End Property

    ''' <summary>
    ''' AktMoznost goes to the base constructor with an empty first argument and True. Each
    ''' TugaSifra gets a lookup key such as "OrgEd", "Komint" or "KartKor", a length and its label.
    ''' </summary>
    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost, True)

        txtOrgEd = New TugaSifra("OrgEd", 6, lblImeOrgEd, GreskaProv)
        txtGOrgEd = New TugaSifra("GrOrg", 6, lblGImeOrgEd, True, Nothing)
        txtKomint = New TugaSifra("Komint", 6, lblImeKomint, Nothing)
        txtKomintDo = New TugaSifra("Komint", 6, lblImeKomintDo, Nothing)
        txtBezKomint = New TugaSifra("Komint", 6, lblImeBezKomint, Nothing)
        txtAktiven = New StrTextBox(1, "DNS", False, GreskaProv)
        txtOd = New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
        txtDo = New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
        ' Both code fields take their length from TekParam.KartKor_Dolz_Sifra, the same value
        ' NacrtajEkran uses, minus 2, for the field width.
        txtKor = New TugaSifra("KartKor", TekParam.KartKor_Dolz_Sifra, lblImeKor, Nothing)
        txtKorDo = New TugaSifra("KartKor", TekParam.KartKor_Dolz_Sifra, lblImeKorDo, Nothing)
        txtTipKor = New TugaSifra("TipKartKor", 3, lblImeTipKor, Nothing)
        txtIznosOd = New NumTextBox(NumTextBox.FormatirackiOpcii.OstaviNula)
        ' Day and month fields. The Validated handlers below hold them to 1–31 and 1–12.
        txtDen = New NumTextBox("0+")
        txtDenDo = New NumTextBox("0+")
        txtMes = New NumTextBox("0+")
        txtMesDo = New NumTextBox("0+")
        txtPromOd = New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
        txtPromDo = New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
        txtPrOd = New NumTextBox(NumTextBox.FormatirackiOpcii.NulaKakoBlank)
        txtPrDo = New NumTextBox(NumTextBox.FormatirackiOpcii.NulaKakoBlank)
        txtZacOd = New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
        txtZacDo = New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
        txtIznos = New NumTextBox(NumTextBox.FormatirackiOpcii.NulaKakoBlank)
        txtIznos2 = New NumTextBox(NumTextBox.FormatirackiOpcii.NulaKakoBlank)
        txtIznos3 = New NumTextBox(NumTextBox.FormatirackiOpcii.NulaKakoBlank)
        txtDolgPred = New NumTextBox(NumTextBox.FormatirackiOpcii.NulaKakoBlank)
        txtTipDok = New TugaSifra("TipDok", 6, lblImeTipDok, Nothing)
        txtSpecif = New StrTextBox(1, "DN", False, GreskaProv)
        txtTuzen = New StrTextBox(1, "DNS", False, GreskaProv)
        txtNacin = New OpstTextBox()

        txtFiltKomint = New TugaSifra("Komint", 6, lblFiltImeKomint, Nothing)
        txtOrgEdProd = New TugaSifra("OrgEd", 6, lblImeOrgEdProd, GreskaProv)
        txtSifra_oe_Podigni = New TugaSifra("OrgEd", 6, lblImeOePodigni, GreskaProv)
        txtDatAktDo = New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)

        InitializeComponent()

    End Sub


    Protected Overrides Function ImeIzvestaj() As String
    End Function

    ''' <summary>
    ''' Joins modPrv.ImeNaUserot, the variant code and a fixed suffix. For example, if the first is
    ''' "X" and sKojIzv is "K", the result is "XKPodgKorisnici", so each variant gets its own
    ''' string.
    ''' </summary>
    Protected Overrides Function ImeInterno() As String

        Return modPrv.ImeNaUserot & sKojIzv & "PodgKorisnici"

    End Function

    Protected Overrides Sub NacrtajEkran()
        ' The error provider must know its container before the validating fields on this form can
        ' show errors.
        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("meni-kart_art", 380, TekProm.fontTekNum, 9, 880)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)
        NovContainer(Me.pnlLev)
        ' Radio group of three options plus a checkbox, closed with width 190 by ZavrsiGroupRadio.
        ' The optKorSoProm and optKorBezProm choices become SoPromet in IzvrsiPrikaz.
        NovGroupRadio(grboxKor, pnlLev, "p-korisnici")
        DodPoleRadio("site", optSiteKor)
        DodPoleRadio("p-so_promet", optKorSoProm)
        DodPoleRadio("p-bez_promet", optKorBezProm)

        DodPoleCheckBox("p-pec_etik", chPecEtik)

        optSite.Checked = True

        ZavrsiGroupRadio(190)
        NovBezGroup()
        NadoluTekMe(0.01)
        NadoluTekMe(0.3)
        ' Field width is the code length minus 2. For example, a length of 8 gives a width of 6.
        ' The resource words "od" and "do" are appended to the two labels just after.
        DodPoleOpisMe("p-korisnik", TekParam.KartKor_Dolz_Sifra - 2, lblKor, txtKor, lblImeKor, 10)
        DodPoleOpisMe("p-korisnik", TekParam.KartKor_Dolz_Sifra - 2, lblKorDo, txtKorDo, lblImeKorDo, 10)
        lblKor.Text += " " & modPrv.resTek.GetStrRob("od")
        lblKorDo.Text += " " & modPrv.resTek.GetStrRob("do")

        NadoluTekMe(0.3)
        DodPoleOpisMe("p-tip_kartkor", 3, lblTipKor, txtTipKor, lblImeTipKor, 10)
        ' Two date ranges, each followed by its own checkbox (chSiteP, chSiteZ). IzvrsiPrikaz
        ' reads a range only when its checkbox is cleared.
        DodPoleMe("o-datpromet", 8, lblPromOd, txtPromOd)
        DodPoleMeDesnoTxt(1, 8, lblPromOd, txtPromDo)
        DodPoleMe("prazen", 10, lblChP, chSiteP)
        DodPoleMe("p-dat_zacl", 8, lblZacOd, txtZacOd)
        DodPoleMeDesnoTxt(1, 8, lblZacOd, txtZacDo)
        DodPoleMe("prazen", 10, lblChZ, chSiteZ)
        DodPoleMe("p-podr", 10, lblPodr, lstPodr)

        ZavrsiNovBezGroup()
        ' The right panel gets two empty groups that only reserve vertical space (0.01 and 0.5).
        NovContainer(Me.pnlDesen)

        NovBezGroup()
        NadoluTekMe(0.01)

        ZavrsiNovBezGroup()

        NovBezGroup()
        NadoluTekMe(0.5)

        ZavrsiNovBezGroup()
        DefContainer()

    End Sub
    Protected Overrides Sub DrugoLoad()

        ' Initial focus goes to txtOrgEd only for variant "P" when KorSoOE is "D".
        If sKojIzv = "P" AndAlso KorSoOE = "D" Then
            Me.ActiveControl = txtOrgEd
        End If

        txtOd.Value = DatVre.PrvDatumGod(Now)

        txtZacOd.Value = DatVre.PrvDatumGod(Now)

        txtPromOd.Value = DatVre.PrvDatumGod(Now)

        chSite.Text = modPrv.resTek.GetStrRob("p-check")
        chSite.CheckState = CheckState.Unchecked

        chSiteZ.Text = modPrv.resTek.GetStrRob("p-check")
        ' txtZacOd has no ValueChanged handler here, so setting it above leaves chSiteZ alone.
        ' Checking chSiteZ makes the completion-date range inactive by default.
        chSiteZ.Checked = True

        chSiteP.Text = modPrv.resTek.GetStrRob("p-check")
        txtAktiven.Text = "S"

        chPocSost.Text = modPrv.resTek.GetStrRob("p-poc_sost")
        chPocSost.Checked = True

        chPrikMatBr.Text = modPrv.resTek.GetStrRob("p-prik_matbr")

        ' grboxSpecif is placed level with grpKadePrikazi, 10 pixels to its right. grboxSmUplati
        ' is placed the same way next to grboxOpt below.
        grboxSpecif.Top = Me.grpKadePrikazi.Top
        grboxSpecif.Left = Me.grpKadePrikazi.Left + Me.grpKadePrikazi.Width + 10

        optSiteKor.Checked = True
        txtDen.Text = "1"
        txtDenDo.Text = "31"
        txtMes.Text = Konv.ObjVoStr(DateTime.Today.Month)
        txtMesDo.Text = Konv.ObjVoStr(DateTime.Today.Month)

        grboxOpt.Top -= 10
        chDatSka.Checked = True
        chDatSka.Left += 15
        chSifKor.Left += 15
        chImeKor.Left += 15
        grboxSmUplati.Top = grboxOpt.Top
        grboxSmUplati.Left = grboxOpt.Left + grboxOpt.Width + 10

        ' Default amount thresholds. They stay hidden until chGrpByIzn is checked, whose handler
        ' shows all three.
        txtIznos.Text = "1000"
        txtIznos2.Text = "2000"
        txtIznos3.Text = "3000"
        txtIznos.Visible = False
        txtIznos2.Visible = False
        txtIznos3.Visible = False
        lblIznos2.Visible = False


        txtIznos.Left -= 120
        txtIznos2.Left -= 120
        txtIznos3.Left -= 120
        txtIznos2.Visible = False
        txtIznos3.Visible = False

        chGrpByIzn.Text = modPrv.resTek.GetStrRob("p-anal_poizn")
        chZaIspr.Text = modPrv.resTek.GetStrRob("p-zaispr")

        chPosUsl.Text = modPrv.resTek.GetStrRob("p-posl_usl")
        chStavki.Checked = True

        optKredKart.Checked = True

        chPrikAdr.Text = modPrv.resTek.GetStrRob("p-prik_adr")

        txtSpecif.Text = "D"

        ' Variant "K" turns SpecFiltPrasaj off on both code fields.
        If sKojIzv = "K" Then
            txtKor.SpecFiltPrasaj = False
            txtKorDo.SpecFiltPrasaj = False
        End If

        ' For club variant "C" under "P", the type is fixed to the configured value and the user
        ' cannot change it.
        If sKojIzv = "P" AndAlso sTipKlubKart = "C" AndAlso bDef_SifraTipKartKorJalvarex <> "" Then
            txtTipKor.Text = bDef_SifraTipKartKorJalvarex
            txtTipKor.Enabled = False
        End If

        optStandard.Checked = True

        chSiteAkt.Text = modPrv.resTek.GetStrRob("p-check")
        ' Setting txtDatAkt fires txtDatAkt_ValueChanged, which clears chSiteAkt. That is why
        ' chSiteAkt is checked on the next line and not before.
        txtDatAkt.Value = DatVre.PrvDatumGod(DateTime.Today)
        chSiteAkt.Checked = True
        txtTuzen.Text = "S"

        btnEkran.Checked = True

        ' PopolniListi reads sKojIzv to decide on the third entry. IminjataPostavi runs last,
        ' after all defaults are set.
        PopolniListi()

        IminjataPostavi()

    End Sub



    ''' <summary>
    ''' Gives controls short Name values whose prefix follows the control kind: t for text fields, o
    ''' for options, c for checkboxes, dt for dates and olb for the list. Controls not listed keep
    ''' their designer names.
    ''' </summary>
    Private Sub IminjataPostavi()

        optSiteKor.Name = "oSiteKor"
        optKorSoProm.Name = "oKorSoProm"
        optKorBezProm.Name = "oKorBezProm"

        txtAktiven.Name = "tAktiven"
        txtOrgEd.Name = "tOrgEd"
        txtGOrgEd.Name = "tGOrgEd"
        txtKor.Name = "tKor"
        txtKorDo.Name = "tKorDo"
        txtKomint.Name = "tKomint"
        chPocSost.Name = "cPocSost"
        chPrikMatBr.Name = "cPrikMatBr"
        txtTipKor.Name = "tTipKor"
        txtIznosOd.Name = "tIznosOd"
        txtDolgPred.Name = "tDolgPred"

        lstPodr.Name = "olbPodr"
        chSamoPodzb.Name = "cSamoPodzb"
        txtNacin.Name = "tNacin"
        txtPromOd.Name = "dtPromOd"
        txtPromDo.Name = "dtPromDo"
        txtZacOd.Name = "dtZacOd"
        txtZacDo.Name = "dtZacDo"
        chZaIspr.Name = "cZaIspr"
        optNe.Name = "oNe"
        optPoOrgEd.Name = "oPoOrgEd"
        optPoKom.Name = "oPoKom"
        optPoDen.Name = "oPoDen"
        chSmetki.Name = "cSmetki"
        chUplati.Name = "cUplati"
        chStavki.Name = "cStavki"
        chGrpByIzn.Name = "cGrpByIzn"
        txtIznos.Name = "tIznos"
        txtIznos2.Name = "tIznos2"
        txtIznos3.Name = "tIznos3"
        optSite.Name = "oSite"
        optSoTekProm.Name = "oSoTekProm"
        optSoSaldo.Name = "oSoSaldo"

        optKredKart.Name = "oKredKart"
        optKlubKart.Name = "oKlubKart"
        optKredKlub.Name = "oKredKlub"

        txtPrOd.Name = "tPrOd"
        txtPrDo.Name = "tPrDo"
        chPosUsl.Name = "cPosUsl"

        txtDen.Name = "tDen"
        txtDenDo.Name = "tDenDo"
        txtMes.Name = "tMes"
        txtMesDo.Name = "tMesDo"
        chPrikAdr.Name = "cPrikAdr"
        chDatSka.Name = "cDatSka"
        chSifKor.Name = "cSifKor"
        chImeKor.Name = "cImeKor"

        txtSpecif.Name = "tSpecif"
        txtOrgEdProd.Name = "tOrgEdProd"

        txtTuzen.Name = "tTuzen"
    End Sub


    ''' <summary>
    ''' Override the base class calls. It returns focus to the first code field, txtKor.
    ''' </summary>
    Protected Overrides Sub NaknPoPotv()
        Me.ActiveControl = txtKor
    End Sub

    ''' <summary>
    ''' Fills lstPodr with sort choices. The order is fixed because IzvrsiPrikaz maps index 0 to
    ''' PoSifra, 1 to PoIme and 2 to PoKomintent. The third entry is added only for variant "P".
    ''' </summary>
    Private Sub PopolniListi()

        Dim alListOption As New ArrayList  'Vo listata go cuvame Colekcijata

        lstPodr.Font = New System.Drawing.Font(TekProm.fontTekNum, 9)
        With alListOption
            .Add(New ArrListBox(modPrv.resTek.GetStrRob("Sifra"), ""))
            .Add(New ArrListBox(modPrv.resTek.GetStrRob("p-azbucen"), ""))
            If sKojIzv = "P" Then
                .Add(New ArrListBox(modPrv.resTek.GetStrRob("komint"), ""))
            End If
        End With

        ' The list shows each item's getIme and uses getKod as its value. Every code added above
        ' is an empty string.
        With lstPodr
            .DataSource = alListOption
            .DisplayMember = "getIme"
            .ValueMember = "getKod"
        End With


    End Sub

    ''' <summary>
    ''' Fixed form height of 620, returned to the base class.
    ''' </summary>
    Protected Overrides Function TocnaVisina() As Integer
        Return 620
    End Function

    ''' <summary>
    ''' Collects every option into locals that start at set defaults and are overwritten only by
    ''' checked controls. It validates per variant, may ask for confirmation on large code ranges,
    ''' and then calls the report routine once.
    ''' </summary>
    Protected Overrides Sub IzvrsiPrikaz()
        Dim bNorrelorPrvo As Boolean = True
        Dim DatOdKup As String
        Dim DatDoKup As String
        Dim DatOd As String
        Dim DatDo As String
        Dim DatZacOd As String
        Dim DatZacDo As String
        Dim GrupirajPo As GrupirajPo
        Dim KakovReport As KakovReport
        Dim DoSifra As String
        Dim SoPromet As DaNe

        Dim GrOpComp As DaNe
        Dim PoZbProm As DaNe
        Dim bProdolzi As Boolean
        Dim SoMatBroj, ImaZaIspr As DaNe
        Dim ImaCiklusPod As DaNe
        Dim SoAdresa, SoPecEtik, GrupiraiPoIznos As DaNe


        Dim VidoviKK As String 'K - obicni, 2 kreditni, L lojal

        Dim Dolenznica As DaNe

        Dim Den As String
        Dim DenDo As String
        Dim Mes As String
        Dim MesDo As String

        Dim PodrZaBroj As Integer
        Dim iTipPodr As Podreduvanje

        Dim PrOd, PrDo As String
        Dim PodrIzv As Podreduvanje

        GrupirajPo = GrupirajPo.PoLokacija
        GrOpComp = DaNe.Da
        PoZbProm = DaNe.Nisto


        Dim bOrgEdKor As String = TekParam.ZemiStr("KorSoOE")
        DoSifra = "X"

        SoMatBroj = DaNe.Ne
        SoPromet = DaNe.Nisto
        GrupiraiPoIznos = DaNe.Ne
        bProdolzi = True
        ImaZaIspr = DaNe.Ne
        Dolenznica = DaNe.Ne

        VidoviKK = "KR"
        SoAdresa = DaNe.Ne
        PodrIzv = Podreduvanje.PoDatDok

        SoPecEtik = DaNe.Da


        KakovReport = KakovReport.Standarden

        ' For variants outside this list, the sort order comes from lstPodr.TopIndex, and that row
        ' is selected. With the two-entry list used outside "P", only indexes 0 and 1 can map.
        If sKojIzv <> "D" AndAlso sKojIzv <> "K" AndAlso sKojIzv <> "KP" AndAlso sKojIzv <> "PK" _
        AndAlso sKojIzv <> "PF" AndAlso sKojIzv <> "DEP" Then
            PodrZaBroj = lstPodr.TopIndex
            lstPodr.SetSelected(PodrZaBroj, True)
            If lstPodr.TopIndex = 0 Then
                iTipPodr = Podreduvanje.PoSifra
            ElseIf lstPodr.TopIndex = 1 Then
                iTipPodr = Podreduvanje.PoIme
            ElseIf lstPodr.TopIndex = 2 Then 'komintenti
                iTipPodr = Podreduvanje.PoKomintent
            End If
        Else
            ' Variant "K" needs at least one of the two code fields, plus an org unit when KorSoOE
            ' is "D". Msg.Por shows the keyed message and the method returns without calling the
            ' report.
            If sKojIzv = "K" Then
                If txtKor.Text = "" AndAlso txtKorDo.Text = "" Then
                    Msg.Por("VnKor") : Exit Sub
                End If
                If bOrgEdKor = "D" AndAlso txtOrgEd.Text = "" Then
                    Msg.Por("VnOrgEd") : Exit Sub
                End If
            ElseIf sKojIzv = "PF" Then
                If txtOrgEd.Text = "" Then Msg.Por("VnOrgEd") : Exit Sub
                If txtTipDok.Text = "" Then Msg.Por("VnTipDok") : Exit Sub
            End If
        End If

        ' bNorrelorPrvo is never changed from True, so every "= bNorrelorPrvo" test below just means "is
        ' checked". In each ElseIf chain the first checked option wins.
        If optPoKom.Checked = bNorrelorPrvo Then
            GrupirajPo = GrupirajPo.PoKomint
        ElseIf optNe.Checked = bNorrelorPrvo Then
            GrupirajPo = GrupirajPo.PoNisto
        ElseIf optPoDen.Checked = bNorrelorPrvo Then
            GrupirajPo = GrupirajPo.PoDatum
        End If

        If optNe.Checked = bNorrelorPrvo AndAlso chStavki.Checked = False Then
            ImaCiklusPod = DaNe.Ne
        ElseIf optNe.Checked = bNorrelorPrvo AndAlso chStavki.Checked = bNorrelorPrvo Then
            ImaCiklusPod = DaNe.Da
        ElseIf chSamoPodzb.Checked = bNorrelorPrvo Then
            ImaCiklusPod = DaNe.Da
        End If

        If chPocSost.Checked = False Then GrOpComp = DaNe.Ne
        If chUplati.Checked = bNorrelorPrvo AndAlso chSmetki.Checked = False Then PoZbProm = DaNe.Ne
        If chUplati.Checked = False AndAlso chSmetki.Checked = bNorrelorPrvo Then PoZbProm = DaNe.Da

        If chZaIspr.Checked = bNorrelorPrvo Then ImaZaIspr = DaNe.Da


        If optKlubKart.Checked = bNorrelorPrvo Then
            VidoviKK = "KL"
        ElseIf optKredKlub.Checked = bNorrelorPrvo Then
            VidoviKK = "K2"
        End If

        If chPrikAdr.Checked = bNorrelorPrvo Then SoAdresa = DaNe.Da

        If chSifKor.Checked = bNorrelorPrvo Then
            PodrIzv = Podreduvanje.PoSifra
        ElseIf chImeKor.Checked = bNorrelorPrvo Then
            PodrIzv = Podreduvanje.PoIme
        End If

        If chPrikMatBr.Checked = bNorrelorPrvo Then SoMatBroj = DaNe.Da

        If optSoTekProm.Checked = bNorrelorPrvo Then
            DoSifra = "P"
        ElseIf optSoSaldo.Checked = bNorrelorPrvo Then
            DoSifra = "S"
        End If

        If optKorSoProm.Checked = bNorrelorPrvo Then
            SoPromet = DaNe.Da
        ElseIf optKorBezProm.Checked = bNorrelorPrvo Then
            SoPromet = DaNe.Ne
        End If

        If chGrpByIzn.Checked = bNorrelorPrvo Then GrupiraiPoIznos = DaNe.Da
        ' Day and month bounds are filled only when chPosUsl is checked. Otherwise Den through
        ' MesDo stay Nothing when passed on.
        If chPosUsl.Checked = bNorrelorPrvo Then
            Den = txtDen.Text
            DenDo = txtDenDo.Text
            Mes = txtMes.Text
            MesDo = txtMesDo.Text
        End If
        PrOd = txtPrOd.Text : PrDo = txtPrDo.Text

        If chSite.Checked = False Then
            DatOdKup = Convert.ToString(txtOd.Value)
            DatDoKup = Convert.ToString(txtDo.Value)
        End If

        ' Completion dates are read only when chSiteZ is cleared. If it stays checked, DatZacOd
        ' and DatZacDo go to the call as Nothing.
        If chSiteZ.Checked = False Then
            DatZacOd = txtZacOd.Value.ToString
            DatZacDo = txtZacDo.Value.ToString
        End If

        ' The same rule applies to the turnover range and chSiteP. Checking optSiteKor forces
        ' chSiteP on, so that option always sends Nothing here.
        If chSiteP.Checked = False Then
            DatOd = txtPromOd.Value.ToString
            DatDo = txtPromDo.Value.ToString
        End If

        ' Size of the requested code range for variant "K". For example, "100" to "149" gives 149
        ' − 100 + 1 = 50. An empty upper bound counts as 1.
        Dim VkBroj As Integer
        If sKojIzv = "K" Then
            If txtKorDo.Text.Trim = "" Then
                VkBroj = 1
            Else
                VkBroj = Konv.TxtVoInt(txtKorDo.Text.Trim) - Konv.TxtVoInt(txtKor.Text.Trim) + 1
            End If


            ' At 50 or more, Msg.Norrelor asks with key "p-brdok" and default DaNe.Ne. A False
            ' answer stops before the report is called.
            If VkBroj >= 50 Then bProdolzi = Msg.Norrelor("p-brdok", DaNe.Ne)
            If bProdolzi = False Then Exit Sub
        End If

        If optSkraten.Checked = bNorrelorPrvo Then KakovReport = KakovReport.Skraten

        ' Passes most field texts unchanged. The active-date range goes raw as chSiteAkt.Checked
        ' plus both txtDatAkt values, so that routine decides how to combine them.
        IzvMatic.PregKorisniciRallaza(KadeIzv, txtOrgEd.Text, txtGOrgEd.Text, txtKomint.Text, txtAktiven.Text _
                                    , iTipPodr, txtTipKor.Text, txtKor.Text, txtKorDo.Text, DatZacOd, DatZacDo, SoPromet, DatOd, _
                                    DatDo, Den, DenDo, Mes, MesDo, PrOd, PrDo, KakovReport, txtSifra_oe_Podigni.Text, chSiteAkt.Checked, txtDatAkt.Value, txtDatAktDo.Value, txtTuzen.Text)

    End Sub
    ''' <summary>
    ''' Editing either turnover date clears chSiteP, so the range just entered is the one
    ''' IzvrsiPrikaz reads.
    ''' </summary>
    Private Sub txtDatProm_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPromOd.ValueChanged, _
    txtPromDo.ValueChanged

        chSiteP.Checked = False

    End Sub

    ''' <summary>
    ''' Same rule for txtOd and txtDo with chSite.
    ''' </summary>
    Private Sub txtOd_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOd.ValueChanged, _
    txtDo.ValueChanged
        chSite.Checked = False

    End Sub

    ''' <summary>
    ''' An org unit and an org group exclude each other. Validating a non-empty one empties the
    ''' other, here and in the next handler.
    ''' </summary>
    Private Sub txtOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOrgEd.Validated
        If txtOrgEd.Text.Trim <> "" Then
            txtGOrgEd.Text = ""
        End If

    End Sub

    Private Sub txtGOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtGOrgEd.Validated
        If txtGOrgEd.Text.Trim <> "" Then
            txtOrgEd.Text = ""
        End If

    End Sub

    ''' <summary>
    ''' When optSiteKor is checked, the turnover range and its checkbox are hidden with chSiteP
    ''' forced on, so no turnover dates are applied. Any other option shows them again.
    ''' </summary>
    Private Sub optSiteKor_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles optSiteKor.CheckedChanged
        If optSiteKor.Checked = True Then
            chSiteP.Checked = True
            lblPromOd.Visible = False
            txtPromOd.Visible = False
            txtPromDo.Visible = False
            lblChP.Visible = False
            chSiteP.Visible = False
        Else
            lblPromOd.Visible = True
            txtPromOd.Visible = True
            txtPromDo.Visible = True
            lblChP.Visible = True
            chSiteP.Visible = True

        End If
    End Sub

    ''' <summary>
    ''' Runs when either month field validates and checks both. A value outside 1–12, such as "13"
    ''' or "0", becomes "1" in that field.
    ''' </summary>
    Private Sub txtMes_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtMes.Validated, txtMesDo.Validated
        If Konv.ObjVoInt(txtMes.Text) > 12 OrElse Konv.ObjVoInt(txtMes.Text) < 1 Then
            txtMes.Text = "1"
        End If
        If Konv.ObjVoInt(txtMesDo.Text) > 12 OrElse Konv.ObjVoInt(txtMesDo.Text) < 1 Then
            txtMesDo.Text = "1"
        End If
    End Sub

    ''' <summary>
    ''' Same for days with range 1–31. For example, "32" in txtDenDo becomes "1".
    ''' </summary>
    Private Sub txtDen_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDen.Validated, txtDenDo.Validated
        If Konv.ObjVoInt(txtDen.Text) > 31 OrElse Konv.ObjVoInt(txtDen.Text) < 1 Then
            txtDen.Text = "1"
        End If
        If Konv.ObjVoInt(txtDenDo.Text) > 31 OrElse Konv.ObjVoInt(txtDenDo.Text) < 1 Then
            txtDenDo.Text = "1"
        End If
    End Sub

    ''' <summary>
    ''' Amount thresholds follow the checkbox. chUplati is always cleared here, and
    ''' chUplati_CheckedChanged clears this box in turn, so the two are never both checked.
    ''' </summary>
    Private Sub chGrpByIzn_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chGrpByIzn.CheckedChanged
        txtIznos.Visible = chGrpByIzn.Checked
        txtIznos2.Visible = chGrpByIzn.Checked
        txtIznos3.Visible = chGrpByIzn.Checked
        chUplati.Checked = False
    End Sub

    Private Sub chUplati_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chUplati.CheckedChanged
        ' Clearing chGrpByIzn fires chGrpByIzn_CheckedChanged, which sets chUplati to False. That
        ' stops here because this handler acts only on a check.
        If chUplati.Checked = True Then chGrpByIzn.Checked = False
    End Sub

    ''' <summary>
    ''' Accepts 0–12. For example, 13 or −1 blanks the field, and a blank also fires the TextChanged
    ''' handler below.
    ''' </summary>
    Private Sub txtDolgPred_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDolgPred.Validated
        Dim Vo As Integer
        Vo = Konv.ObjVoInt(txtDolgPred.Text)
        If Vo < 0 OrElse Vo > 12 Then
            txtDolgPred.Text = ""
        End If
    End Sub

    Private Sub txtDolgPred_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDolgPred.TextChanged
        ' The label embeds the current text. For example, "6" yields the "p-dolgpred" word, 6,
        ' then the "p-meseci" word.
        lblDolgPred.Text = modPrv.resTek.GetStrRob("p-dolgpred") & " " & txtDolgPred.Text & " " & modPrv.resTek.GetStrRob("p-meseci")
    End Sub

    ''' <summary>
    ''' When optNe is checked, the three sort checkboxes and chStavki appear and chStavki is
    ''' checked, while chSamoPodzb is cleared and hidden. Unchecking optNe reverses visibility and
    ''' clears chStavki.
    ''' </summary>
    Private Sub optNe_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles optNe.CheckedChanged
        chDatSka.Visible = optNe.Checked
        chSifKor.Visible = optNe.Checked
        chImeKor.Visible = optNe.Checked
        If optNe.Checked = True Then
            chSamoPodzb.Checked = False
        End If
        chSamoPodzb.Visible = Not optNe.Checked

        chStavki.Checked = optNe.Checked
        chStavki.Visible = optNe.Checked

    End Sub

    ''' <summary>
    ''' Copies the trimmed filter into both code fields' SifKupKartFilt when the filter field
    ''' validates.
    ''' </summary>
    Private Sub txtFiltKomint_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtFiltKomint.Validated

        txtKor.SifKupKartFilt = txtFiltKomint.Text.Trim
        txtKorDo.SifKupKartFilt = txtFiltKomint.Text.Trim

    End Sub

    ''' <summary>
    ''' chDatSka, chSifKor and chImeKor exclude each other. Checking one clears the other two, and
    ''' clearing fires no further changes because each handler acts only on a check.
    ''' </summary>
    Private Sub chDatSka_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chDatSka.CheckedChanged
        If chDatSka.Checked = True Then
            chSifKor.Checked = False
            chImeKor.Checked = False
        End If
    End Sub

    Private Sub chSifKor_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chSifKor.CheckedChanged
        If chSifKor.Checked = True Then
            chDatSka.Checked = False
            chImeKor.Checked = False
        End If
    End Sub

    Private Sub chImeKor_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chImeKor.CheckedChanged
        If chImeKor.Checked = True Then
            chSifKor.Checked = False
            chDatSka.Checked = False
        End If
    End Sub

    ''' <summary>
    ''' As with the other ranges, changing either active date clears chSiteAkt.
    ''' </summary>
    Private Sub txtDatAkt_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDatAkt.ValueChanged, txtDatAktDo.ValueChanged
        chSiteAkt.Checked = False
    End Sub

    ''' <summary>
    ''' Menu entry keys for the left menu. Single-space entries appear between groups of keys.
    ''' </summary>
    Protected Overrides Function DefMeniLevo() As String()

        Return New String() {"a-vnes_kor", "a-tipkartkor", " ", "a-nivocenikartkor" _
                        , "a-cenkartkor", " ", "a-pregl_kor", "a-dnizv_kor" _
                        , "a-spec_kor", "a-kart_kor", "a-speckomint_kor" _
                        , "a-kart_preglfakt", "a-kart_preglkomint", " " _
                        , "a-kartprom", "a-kartupl", "a-kartupl_kom", "a-promkomintska_grupno", "a-grpuplkor" _
                        , "a-prom_kartkor", "a-vnes_fakt_za_kom", " " _
                        , "a-kartdepoz", "a-izvdepoz"}

    End Function

End Class

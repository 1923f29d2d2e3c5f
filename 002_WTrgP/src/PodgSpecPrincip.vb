' A report form that gathers filter values and passes them to IzvFin.SpecKomPoPrinc. The left
' panel holds two mutually exclusive codes (txtOrgEd, txtGOrgEd), a start date, a date range with
' an on/off check box, a txtKom code and a two-entry list. The right panel is a radio group that
' picks the grouping level. The constructor creates every control, NacrtajEkran lays them out,
' DrugoLoad sets the defaults, and IzvrsiPrikaz reads everything back into one call; the event
' handlers keep chSite and the two codes consistent while the user edits.
Partial Public Class PodgSpecPrincip
    Inherits WTrgP.PodgOpst

    ''' <summary>
    ''' Every control field is instantiated here, before InitializeComponent, because the layout and
    ''' load overrides below reference these fields and expect them to exist.
    ''' </summary>
    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost, True)

        GreskaProv = New ErrorProvider()

        lblOrgEd = New Label
        lblImeOrgEd = New Label

        txtOrgEd = New TugaSifra("OrgEd", 6, lblImeOrgEd, Nothing)
        lblGOrgEd = New Label
        lblGImeOrgEd = New Label

        txtGOrgEd = New TugaSifra("GrOrg", 6, lblGImeOrgEd, True, Nothing)

        lblOd = New Label
        lblDo = New Label
        txtOd = New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
        txtDo = New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)

        chSite = New OpstCheckBox
        lblch = New Label
        lblDatPoc = New Label
        txtDatPoc = New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
        lblKojaSpec = New Label
        lstKojaSpec = New OpstListBox()


        lblKom = New Label
        lblImeKom = New Label
        txtKom = New TugaSifra("Komint", 6, lblImeKom, Nothing)

        optBrand = New OpstRadioButton
        optPodg = New OpstRadioButton
        optGr = New OpstRadioButton
        optPod1 = New OpstRadioButton
        optPod2 = New OpstRadioButton
        optPod3 = New OpstRadioButton
        optPod4 = New OpstRadioButton
        optPod5 = New OpstRadioButton
        optArt = New OpstRadioButton
        optDob = New OpstRadioButton
        grboxOpt = New GroupBox

        'This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub

#Region "Overrides"
    Protected Overrides Function ImeInterno() As String
        Return modPrv.ImeNaUserot & "SpecPrincip"
    End Function

    Protected Overrides Function ImeIzvestaj() As String
        Return "SPECIFIKACIJA NA KOMINTENTI PO PRINCIPALI"
    End Function

    Protected Overrides Sub NacrtajEkran()

        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("prazen", 550, TekProm.fontTekNum, 9, 880)
        SetirajParamForma(TekProm.TipoviMaski.Sredna)

        NovContainer(pnlLev)

        NovBezGroup()

        NadoluTekMe(0.1F)
        DodPoleOpisMe("p-OE", 6, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)
        DodPoleOpisMe("p-gr_orged", 6, lblGOrgEd, txtGOrgEd, lblGImeOrgEd, 10)

        DodPoleMe("p-poc_od", 8, lblDatPoc, txtDatPoc)
        DodPoleMe("m-datdok", 8, lblOd, txtOd)
        ' txtDo goes on the same row as txtOd and reuses lblOd, so a single caption labels the
        ' whole range.
        DodPoleMeDesnoTxt(1, 8, lblOd, txtDo)
        DodPoleMe("prazen", 10, lblch, chSite)
        DodPoleOpisMe("komint", 6, lblKom, txtKom, lblImeKom, 10)
        DodPoleMe("p-prik", 15, lblKojaSpec, lstKojaSpec)
        ZavrsiNovBezGroup()

        ''kraj na levata strana
        NovContainer(pnlDesen)

        '''desna strana
        NovGroupRadio(grboxOpt, pnlDesen, "p-prikaz_po")
        ' The caption given to each radio button here is read back as artgr in IzvrsiPrikaz.
        ' Changing a caption or its lookup key therefore changes the value sent to the report.
        DodPoleRadio("p-art", optArt)
        DodPoleRadio("Grupa", optGr)
        DodPoleRadio(AltIm.NajdiOpcImeMaska("Podgrupa"), optPodg)
        DodPoleRadio(AltIm.NajdiOpcImeMaska("brand"), optBrand)
        DodPoleRadio(AltIm.NajdiOpcImeMaska("p-pod_art1"), optPod1)
        DodPoleRadio(AltIm.NajdiOpcImeMaska("p-pod_art2"), optPod2)
        DodPoleRadio(AltIm.NajdiOpcImeMaska("p-pod_art3"), optPod3)
        DodPoleRadio(AltIm.NajdiOpcImeMaska("p-pod_art4"), optPod4)
        DodPoleRadio(AltIm.NajdiOpcImeMaska("p-pod_art5"), optPod5)
        DodPoleRadio(AltIm.NajdiOpcImeMaska("p-komint_kto"), optDob)
        ZavrsiGroupRadio(190)
        DefContainer()

    End Sub

    Protected Overrides Sub DrugoLoad()
        Me.ActiveControl = txtOrgEd
        chSite.Text = modPrv.resTek.GetStrRob("p-check")
        ' chSite is set to checked only after both date assignments. If those assignments raise
        ' ValueChanged, the handlers that clear chSite run first and this line restores the
        ' default.
        txtOd.Value = DatVre.PrvDatumGod(Now)
        txtDatPoc.Value = DatVre.PrvDatumGod(Now)
        chSite.Checked = True

        lstKojaSpec.Height += 5

        ' Checking optArt matches the defaults in IzvrsiPrikaz, where TipKomb starts as "AR" and
        ' artgr as optArt's caption.
        optArt.Checked = True
        PopolniKojaSpec()
        IminjataPostavi()
    End Sub

    Private Sub IminjataPostavi()
        txtOrgEd.Name = "tOrgEd"
        txtGOrgEd.Name = "tGOrgEd"
        txtKom.Name = "tKom"
        lstKojaSpec.Name = "olbKojaSpec"
        optArt.Name = "oArt"
        optPodg.Name = "oPodg"
        optGr.Name = "oGr"
        optPod1.Name = "oPod1"
        optPod2.Name = "oPod2"
        optPod3.Name = "oPod3"
        optPod4.Name = "oPod4"
        optPod5.Name = "oPod5"
        optBrand.Name = "oBrand"
        optDob.Name = "oDob"

    End Sub

    ''' <summary>
    ''' The list is rebuilt from a new ArrayList on each call. IzvrsiPrikaz reads the choice by
    ''' position, not by value, because both entries have the code "".
    ''' </summary>
    Private Sub PopolniKojaSpec()
        Dim lkojaSpec As ArrayList = New ArrayList
        lstKojaSpec.Font = New Font(TekProm.fontTekNum, 9)
        lkojaSpec.Clear()

        With lkojaSpec
            ' The order of these Adds matters: the second entry is index 1, which IzvrsiPrikaz
            ' maps to KakovReport.PoUplati.
            .Add(New ArrListBox(modPrv.resTek.GetStrRob("p-napl_per"), ""))
            .Add(New ArrListBox(modPrv.resTek.GetStrRob("p-nenapl_dodat"), ""))
        End With
        With lstKojaSpec
            .DataSource = lkojaSpec
            ' These member names must match properties on ArrListBox, or binding cannot show or
            ' return entries.
            .DisplayMember = "getIme"
            .ValueMember = "getKod"
        End With
    End Sub

    Protected Overrides Sub NaknPoPotv()
        Me.ActiveControl = txtOrgEd
    End Sub

    Protected Overrides Function TocnaVisina() As Int32
        Return ZgolemenaVisina(2.2F)
    End Function

    Protected Overrides Sub IzvrsiPrikaz()
        Dim Cel As Boolean = True
        Dim od, do1, datpoc, artgr As String
        ' These defaults hold when no later branch overrides them: KakovReport.PoFakturi and type
        ' "AR", which is the optArt choice.
        Dim KakoGrupiram As KakovReport = KakovReport.PoFakturi
        Dim TipKomb As String = "AR"
        Dim OrgEd, GrOrgEd As String
        OrgEd = ""
        GrOrgEd = ""
        artgr = CType(optArt, RadioButton).Text.Trim
        ' A blank or whitespace-only code is passed as "", never as the untrimmed text.
        If (txtOrgEd.Text.Trim <> "") Then OrgEd = txtOrgEd.Text.Trim
        If (txtGOrgEd.Text.Trim <> "") Then GrOrgEd = txtGOrgEd.Text.Trim
        ' When chSite is checked, od and do1 are never assigned and reach the report as Nothing,
        ' so no date range is sent. datpoc is always sent.
        If chSite.Checked = False Then
            od = Convert.ToString(txtOd.Value)
            do1 = Convert.ToString(txtDo.Value)
        End If
        datpoc = Convert.ToString(txtDatPoc.Value)
        ' Any index other than 1 keeps PoFakturi, including 0 and -1 (no selection).
        If lstKojaSpec.SelectedIndex = 1 Then
            KakoGrupiram = KakovReport.PoUplati
        End If
        ' Cel is True, so each test just checks whether that button is checked. The first match
        ' wins; if none match (optArt checked), the "AR" defaults stay. Example: with optPod3
        ' checked, TipKomb becomes "D3" and artgr becomes optPod3's trimmed caption.
        If optPodg.Checked = Cel Then
            TipKomb = "PG"
            artgr = CType(optPodg, RadioButton).Text.Trim
        ElseIf optGr.Checked = Cel Then
            TipKomb = "GR"
            artgr = CType(optGr, RadioButton).Text.Trim
        ElseIf optBrand.Checked = Cel Then
            TipKomb = "BR"
            artgr = CType(optBrand, RadioButton).Text.Trim
        ElseIf optPod1.Checked = Cel Then
            TipKomb = "D1"
            artgr = CType(optPod1, RadioButton).Text.Trim
        ElseIf optPod2.Checked = Cel Then
            TipKomb = "D2"
            artgr = CType(optPod2, RadioButton).Text.Trim
        ElseIf optPod3.Checked = Cel Then
            TipKomb = "D3"
            artgr = CType(optPod3, RadioButton).Text.Trim
        ElseIf optPod4.Checked = Cel Then
            TipKomb = "D4"
            artgr = CType(optPod4, RadioButton).Text.Trim
        ElseIf optPod5.Checked = Cel Then
            TipKomb = "D5"
            artgr = CType(optPod5, RadioButton).Text.Trim
        ElseIf optDob.Checked = Cel Then
            TipKomb = "KT"
            artgr = CType(optDob, RadioButton).Text.Trim
        End If
        ' txtKom.Text is passed untrimmed, unlike the two organisational codes above.
        IzvFin.SpecKomPoPrinc(KadeIzv, OrgEd, GrOrgEd, datpoc, od, do1, txtKom.Text, TipKomb, KakoGrupiram, artgr)
    End Sub

    ''' <summary>
    ''' Editing either date means the user wants a range, so chSite is cleared. This makes
    ''' IzvrsiPrikaz send od and do1.
    ''' </summary>
    Private Sub txtOd_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOd.ValueChanged
        chSite.Checked = False
    End Sub

    Private Sub txtDo_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDo.ValueChanged
        chSite.Checked = False
    End Sub

    ''' <summary>
    ''' The two codes are mutually exclusive. Validating a non-empty txtOrgEd clears txtGOrgEd,
    ''' while validating an empty one leaves txtGOrgEd untouched. The handler below mirrors this.
    ''' </summary>
    Private Sub txtOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOrgEd.Validated
        If (txtOrgEd.Text.Trim <> "") Then txtGOrgEd.Text = "" Else Exit Sub
    End Sub

    Private Sub txtGOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtGOrgEd.Validated
        If (txtGOrgEd.Text.Trim <> "") Then txtOrgEd.Text = "" Else Exit Sub
    End Sub
#End Region

#Region "Meni"
    Protected Overrides Function DefMeniLevo() As String()

        ' An upper bound of 9 gives ten elements, indices 0 through 9. Index 0 is left as "".
        Dim LevMeni(9) As String

        LevMeni(0) = ""

        'queri za sumi/opisno
        LevMeni(1) = "a-specifkup"
        LevMeni(2) = "a-specifdob"

        'lista
        LevMeni(3) = "a-kartdob"
        LevMeni(4) = "a-kartkup"

        'preglednici
        LevMeni(5) = "a-pregkomint"

        'analitika
        LevMeni(6) = "a-analfindok"

        'azuriranje na podatoci
        LevMeni(7) = "h-F8p"
        LevMeni(8) = "h-F11"
        LevMeni(9) = "h-F12"

        Return LevMeni
    End Function

#End Region


End Class

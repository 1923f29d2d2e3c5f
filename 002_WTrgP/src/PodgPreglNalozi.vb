' Builds the parameter form for a report and turns its settings into one call to
' IzvNal.PregledNalozi. The constructor creates the controls, NacrtajEkran lays them out in the
' left panel, and DrugoLoad sets their default texts and values. IzvrsiPrikaz reads the controls
' into DaNe, IzvNal.KoiNalozi and GrupirajPo values and passes them on with the date range and the
' trimmed type code. Two handlers keep the controls consistent: editing either date unchecks
' chSite1, and choosing optSostKta hides the options that no longer apply and switches the output
' button.
Option Strict Off
Option Explicit On
Public Class PodgPreglNalozi

    ''' <summary>
    ''' Every control field is created before InitializeComponent, and txtTipNal is given
    ''' lblImeTipNal, the same label that DodPoleOpisMe later places beside it.
    ''' </summary>
    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)
        txtDatNalOd = New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
        txtDatNalDo = New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
        chSite1 = New WTrgP.OpstCheckBox
        lblch1 = New System.Windows.Forms.Label
        lblTipNal = New System.Windows.Forms.Label
        lblImeTipNal = New System.Windows.Forms.Label
        txtTipNal = New TugaSifra("TipNal", 6, lblImeTipNal, Nothing, True)
        lblSamoNesl = New System.Windows.Forms.Label
        chSamoNesl = New OpstCheckBox
        lblGrpTipNal = New System.Windows.Forms.Label
        chGrpTipNal = New OpstCheckBox
        lblstavki = New System.Windows.Forms.Label
        chStavki = New OpstCheckBox
        optSite = New WTrgP.OpstRadioButton
        optZatv = New WTrgP.OpstRadioButton
        optNezatv = New WTrgP.OpstRadioButton
        optSostKta = New OpstRadioButton
        grboxOpt = New System.Windows.Forms.GroupBox

        InitializeComponent()
    End Sub

    Protected Overrides Function ImeIzvestaj() As String
    End Function

    Protected Overrides Function ImeInterno() As String
        ImeInterno = ImeNaUserot & "PreglNalozi"
    End Function

    Protected Overrides Sub NacrtajEkran()

        GreskaProv.ContainerControl = Me

        OpstiPodatociForma("meni-brutobilans", 550, fontTekNum, 9, 880)
        SetirajParamForma(TipoviMaski.Sredna)

        ' Fields are placed top to bottom in call order; txtDatNalDo goes to the right of
        ' txtDatNalOd and shares the label lblDatNalOd.
        NovContainer(pnlLev)
        NovBezGroup()

        NadoluTekMe(0.1)
        DodPoleOpisMe("p-TN", 6, lblTipNal, txtTipNal, lblImeTipNal, 10)

        DodPoleMe("m-datnal", 8, lblDatNalOd, txtDatNalOd)
        DodPoleMeDesnoTxt(1, 8, lblDatNalOd, txtDatNalDo)

        DodPoleMe("prazen", 10, lblch1, chSite1)

        ZavrsiNovBezGroup()

        NovGroupRadio(grboxOpt, Me.pnlLev, "m-nalozi")

        DodPoleRadio("site", optSite)
        DodPoleRadio("p-zatv", optZatv)
        DodPoleRadio("p-otvoreni", optNezatv)
        NadoluTekMe(0.5)
        DodPoleRadio("sost_na_konta", optSostKta)
        ZavrsiGroupRadio(190)

        NovBezGroup()
        DodPoleMe("prazen", 14, lblSamoNesl, chSamoNesl)
        DodPoleMe("prazen", 18, lblGrpTipNal, chGrpTipNal)
        DodPoleMe("prazen", 12, lblstavki, chStavki)

        ZavrsiNovBezGroup()

        DefContainer()

    End Sub

    Protected Overrides Sub DrugoLoad()

        Me.ActiveControl = txtTipNal
        chSite1.Text = resTek.GetStrRob("p-check")
        'Prv datum vo godinata
        txtDatNalOd.Value = PrvDatumGod(Now)

        ' chSite1 is checked only after txtDatNalOd gets its start value, because the date boxes'
        ' ValueChanged handler unchecks chSite1.
        chSite1.CheckState = System.Windows.Forms.CheckState.Checked
        chSamoNesl.Text = resTek.GetStrRob("p-samo_nesl")

        optSite.Checked = True

        chStavki.Text = resTek.GetStrRob("p-stavki")
        chStavki.Checked = True
        ' Appends to whatever text chGrpTipNal already holds: the "p-grp_po" resource, a space,
        ' then the "p-TN" resource in lower case.
        chGrpTipNal.Text = chGrpTipNal.Text & resTek.GetStrRob("p-grp_po") & " " & LCase(resTek.GetStrRob("p-TN"))


        btnEkran.Checked = True

        IminjataPostavi()

    End Sub

    Private Sub IminjataPostavi()
        txtTipNal.Name = "tTipNal"
        txtDatNalOd.Name = "dDatNalOd"
        txtDatNalDo.Name = "dDatNalDo"
        optSite.Name = "oSite"
        optZatv.Name = "oZatv"
        optNezatv.Name = "oNezatv"
        chSamoNesl.Name = "cSamoNesl"
        chGrpTipNal.Name = "cGrpTipNal"

        chStavki.Name = "cStavki"

        optSostKta.Name = "oSostKta"

        btnEkran.Name = "bEkran"

        btnPreview.Name = "bPreview"
        btnPrint.Name = "bPrint"

    End Sub

    Protected Overrides Sub NaknPoPotv()
        Me.ActiveControl = txtTipNal
    End Sub

    Protected Overrides Function ImaDodOpc() As Boolean
        ImaDodOpc = False
    End Function

    Protected Overrides Function TocnaVisina() As Integer
        TocnaVisina = 580
    End Function

    Protected Overrides Sub IzvrsiPrikaz()
        Dim ima As Boolean = True
        Dim samoNesl As DaNe = DaNe.Ne
        Dim KoiNalog As IzvNal.KoiNalozi = IzvNal.KoiNalozi.Site
        Dim Grupiraj As GrupirajPo = GrupirajPo.PoNisto
        Dim sostKta As DaNe
        Dim stavki As DaNe = DaNe.Da
        Dim DatOd As String
        Dim DatDo As String
        sostKta = DaNe.Ne

        ' While chSite1 is checked, DatOd and DatDo are never assigned and reach PregledNalozi as
        ' Nothing instead of the values in the date boxes.
        If chSite1.Checked = False Then
            DatOd = CStr(txtDatNalOd.Value)
            DatDo = CStr(txtDatNalDo.Value)
        End If
        If chSamoNesl.Checked = ima Then samoNesl = DaNe.Da

        ' With optSite or optSostKta selected, KoiNalog keeps its default of Site. For example,
        ' choosing optSostKta sends KoiNalog as Site and sostKta as Da.
        If optZatv.Checked = ima Then
            KoiNalog = IzvNal.KoiNalozi.Zatvoreni
        ElseIf optNezatv.Checked = ima Then
            KoiNalog = IzvNal.KoiNalozi.Nezatvoreni
        End If

        If chStavki.Checked = False Then
            stavki = DaNe.Ne
        End If

        If chGrpTipNal.Checked = ima Then
            Grupiraj = GrupirajPo.PoDokument
        End If

        If optSostKta.Checked = ima Then
            sostKta = DaNe.Da
        End If

        ' Arguments go in a fixed order: the output target, then the type code, the dates and the
        ' flags. Type-code spaces are trimmed, so a blank entry is sent as an empty string.
        IzvNal.PregledNalozi(Me.KadeIzv, Me.txtTipNal.Text.Trim(), DatOd, DatDo, samoNesl, KoiNalog, stavki, Grupiraj, sostKta)

    End Sub


    ''' <summary>
    ''' One handler serves both date boxes, so a change to either end of the range switches chSite1
    ''' off.
    ''' </summary>
    Private Sub txtDatNalOd_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDatNalDo.ValueChanged, txtDatNalOd.ValueChanged
        chSite1.Checked = False
    End Sub

    Private Sub optSostKta_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles optSostKta.CheckedChanged
        Dim ima As Boolean = True
        ' Each option is visible only while optSostKta is unchecked.
        chSamoNesl.Visible = optSostKta.Checked = False
        chGrpTipNal.Visible = optSostKta.Checked = False
        chStavki.Visible = optSostKta.Checked = False
        lblTipNal.Visible = optSostKta.Checked = False
        lblImeTipNal.Visible = optSostKta.Checked = False

        ' Choosing optSostKta empties txtTipNal and unchecks chSite1, so the date range from the
        ' boxes is sent. Any other choice selects btnPreview rather than restoring the earlier
        ' output button.
        If optSostKta.Checked = ima Then
            txtTipNal.Text = ""
            chSite1.Checked = False
            btnEkran.Checked = True
        Else
            btnPreview.Checked = True
        End If

        txtTipNal.Visible = optSostKta.Checked = False
        chSite1.Visible = optSostKta.Checked = False

    End Sub

    Protected Overrides Function DefMeniLevo() As String()
        ' An upper bound of 11 gives twelve entries, indices 0 through 11.
        Dim izvestai(11) As String

        izvestai(0) = "a-gknal"
        izvestai(1) = ""
        izvestai(2) = "a-preglnalog"
        izvestai(3) = "a-kartanal"
        izvestai(4) = "a-kartsint"
        izvestai(5) = "a-pregl_nalozi"
        izvestai(6) = "a-brutobilans"
        izvestai(7) = ""
        izvestai(8) = "a-pregtipnal"
        izvestai(9) = "a-ktoan"
        izvestai(10) = "h-F8p"
        izvestai(11) = "h-F12"

        Return izvestai

    End Function


End Class

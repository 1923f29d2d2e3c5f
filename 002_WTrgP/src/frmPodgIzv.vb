' Three parameter screens, each built on PodgOpst, collect filter values and pass them to a report
' routine. Each screen lays out labels and input boxes in pnlLev inside NacrtajEkran and fills in
' defaults in DrugoLoad. NaknPoPotv puts focus back on the first field, and IzvrsiPrikaz passes
' the entered values on to IzvCD, IzvEdnost or IzvFin. In two of the screens, changing a date
' clears the chSite checkbox, and IzvrsiPrikaz passes that checkbox state or its effect along with
' the dates.
Imports System.Windows.Forms.MessageBox
Imports Bridano.MaticForms
Imports WTrgp.WCR

#Region "Finansisko"

#Region "Malo.PodgPrPoBrPotvrda"
''' <summary>
''' 09.06.2005
''' </summary>
''' <remarks></remarks>
Public Class PodgPrPoBrPotvrda : Inherits PodgOpst

    ''' <summary>
    ''' Calls the three-argument PodgOpst constructor with an empty first argument and False; the
    ''' other two screens use the two-argument form.
    ''' </summary>
    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost, False)
        InitializeComponent()
    End Sub

    Dim GreskaProv As New ErrorProvider
    Dim lblArt, lblImeArt, lblOd, lblDo, lblch As New Label
    ''' <summary>
    ''' Looks up codes in "KatArt" and shows the matching name in lblImeArt; it passes Nothing where
    ''' the other lookups pass GreskaProv.
    ''' </summary>
    Private WithEvents txtArt As New UI.BridanoSifra("KatArt", 6, lblImeArt, Nothing)
    Private WithEvents txtOd As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private WithEvents txtDo As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Dim chSite As New OpstCheckBox
    Dim lblBrDok As New Label
    Private WithEvents txtBrDokOd As New OpstTextBox
    Private WithEvents txtBrDokDo As New OpstTextBox
    Dim lblGarancBr As New Label
    Dim txtGarancBr As New OpstTextBox

    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("meni-anal_mat_dok", 550, TekProm.fontTekNum, 9, 880)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)
        NovContainer(pnlLev)
        NovBezGroup()
        NadoluTekMe(1)
        DodPoleMe("broj-potvrda", 7, lblBrDok, txtBrDokOd)
        ' lblBrDok is passed again here, so txtBrDokOd and txtBrDokDo share one label and act as a
        ' from/to pair.
        DodPoleMeDesnoTxt(1, 7, lblBrDok, txtBrDokDo)
        DodPoleMe("mp-garancija", 15, lblGarancBr, txtGarancBr)
        DodPoleOpisMe("p-art", 8, lblArt, txtArt, lblImeArt, 20)
        NadoluTekMe(1)
        DodPoleMe("m-datdok", 8, lblOd, txtOd)
        ' This line reuses lblOd in the same way, so txtOd and txtDo form one date range under one
        ' label.
        DodPoleMeDesnoTxt(1, 8, lblOd, txtDo)
        DodPoleMe("prazen", 9, lblch, chSite)
        ZavrsiNovBezGroup()
        NovContainer(pnlDesen)
        DefContainer()
    End Sub

    Protected Overrides Sub DrugoLoad()
        Me.ActiveControl = txtBrDokOd
        ' Only the start date gets a default; txtDo keeps the value it was created with.
        txtOd.Value = DatVre.PrvDatumGod(Now)
        chSite.Text = resTek.GetStrRob("p-check")
        ' chSite is checked after txtOd is assigned, because the ValueChanged handler below clears
        ' chSite whenever it runs.
        chSite.Checked = True
        grpKadePrikazi.Visible = False
    End Sub

    Protected Overrides Sub NaknPoPotv()
        Me.ActiveControl = txtBrDokOd

    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        Return 500
    End Function

    '22.11.03 implementacija od na.pod
    Protected Overrides Sub IzvrsiPrikaz()
        ' Both dates are passed even when chSite is checked. Every text value is trimmed, and the
        ' report kind is always "G".
        IzvCD.PreglPoBrPotvrda("G", txtBrDokOd.Text.Trim, txtBrDokDo.Text.Trim, txtOd.Value, txtDo.Value, chSite.Checked, txtArt.Text.Trim, txtGarancBr.Text.Trim)
    End Sub

    ''' <summary>
    ''' One handler serves both date boxes, so editing either bound clears chSite.
    ''' </summary>
    Private Sub txtOd_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOd.ValueChanged, txtDo.ValueChanged
        chSite.CheckState = CheckState.Unchecked
    End Sub

    Protected Overrides Function DefMeniLevo() As String()
        Return New String() {"", "a-evvoz", "a-analvoz", "a-kart-voz", "a-prod-vozila", "", "a-vozila", "a-preglvozila", "a-preg-po-brpotv"}
    End Function

    ''' <summary>
    ''' If the upper number is blank when the user enters it, it is filled from the lower number.
    ''' For example, entering "125" in txtBrDokOd and tabbing on leaves the range 125 to 125.
    ''' </summary>
    Private Sub txtBrDokDo_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtBrDokDo.Enter
        If txtBrDokDo.Text.Trim = "" Then txtBrDokDo.Text = txtBrDokOd.Text.Trim
    End Sub
End Class
#End Region

#Region "PodgProvPriem"
Public Class PodgProvPriem
    Inherits PodgOpst

    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    Dim GreskaProv As New ErrorProvider
    Dim lblOrgEd, lblImeOrgEd, lblSifraDok, lblImeDok As New Label
    Private WithEvents txtOrgEd As New UI.BridanoSifra("OrgEd", 6, lblImeOrgEd, GreskaProv)
    Private WithEvents txtSifraDok As New UI.BridanoSifra("TipDok", 6, lblImeDok, GreskaProv)
    Dim lblOd, lblDo As New Label
    Private WithEvents txtOd As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private WithEvents txtDo As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)

    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("meni-zal_po_oe", 750, TekProm.fontTekNum, 9, 880)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)
        NovContainer(pnlLev)
        NovBezGroup()
        ' A gap of 0.01 instead of 1 places the first field almost at the top of the panel.
        NadoluTekMe(0.01)
        DodPoleOpisMe("p-OE", 6, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)
        DodPoleOpisMe("m-TipDok", 6, lblSifraDok, txtSifraDok, lblImeDok, 10)
        DodPoleMe("datum", 8, lblOd, txtOd)
        DodPoleMeDesnoTxt(1, 8, lblOd, txtDo)
        ZavrsiNovBezGroup()
        NovContainer(pnlDesen)
        DefContainer()

    End Sub

    Protected Overrides Sub DrugoLoad()
        grpKadePrikazi.Visible = False
        btnEkran.Checked = True
        Me.ActiveControl = txtOrgEd
        ' The default window runs from three days ago up to today. If today is the 10th, the dates
        ' are the 7th through the 10th.
        txtOd.Value = Today.AddDays(-3)
        txtDo.Value = Today
    End Sub


    Protected Overrides Sub NaknPoPotv()
        Me.ActiveControl = txtOrgEd
    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        Return 500
    End Function

    Protected Overrides Sub IzvrsiPrikaz()
        ' Both codes are required and are checked in order. If both are blank, only the VnOrgEd
        ' message appears, and the report does not run.
        If txtOrgEd.Text.Trim = "" Then Msg.Por("VnOrgEd") : Exit Sub
        If txtSifraDok.Text.Trim = "" Then Msg.Por("VnTipDok") : Exit Sub

        ' Unlike the checks above, these values are passed untrimmed, so any spaces around the
        ' codes reach ProvPriem.
        IzvEdnost.ProvPriem("G", txtOrgEd.Text, txtSifraDok.Text, txtOd.Value, txtDo.Value)
    End Sub
End Class
#End Region

#End Region 'Finansiski

'21.10.2005
Public Class PodgProvBlag : Inherits PodgOpst
    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)
        'This call is required by the Windows Form Designer.
        InitializeComponent()
        'Add any initialization after the InitializeComponent() call
    End Sub

    Dim GreskaProv As New ErrorProvider
    Dim lblTipNal, lblImeTipNal As New Label
    Private WithEvents txtTipNal As New UI.BridanoSifra("TipNal", 6, lblImeTipNal, Nothing)
    Private WithEvents txtBrNalDo As New NumTextBox(NumTextBox.FormatirackiOpcii.NulaKakoBlank)
    Private WithEvents txtBrNalOd As New NumTextBox(NumTextBox.FormatirackiOpcii.NulaKakoBlank)
    Dim lblBrNalOd, lblBrNalDo As New Label
    Private WithEvents txtDatNalOd As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private WithEvents txtDatNalDo As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Dim lblDatNalOd, lblDatNalDo As New Label
    Dim lblch As New Label
    Dim chSite As New OpstCheckBox
    Dim lblOrgEd, lblImeOrgEd, lblchNesloz As New Label
    Private WithEvents txtOrgEd As New UI.BridanoSifra("OrgEd", 6, lblImeOrgEd, GreskaProv)
    Dim chNesloz As New OpstCheckBox
    Dim grboxNalog As New GroupBox
    ''' <summary>
    ''' Both values are read from TekParam on load and passed through to ProvKnizNalBlag unchanged.
    ''' </summary>
    Dim KnizBlagPoStavki, KasStavDetal As String

    Protected Overrides Function ImeIzvestaj() As String
        ' Returns an empty report name.
        ImeIzvestaj = ""
    End Function 'ImeIzvestaj

    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("meni-anal_mat_dok", 550, TekProm.fontTekNum, 9, 880)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)
        NovContainer(pnlLev)
        NovGroup(grboxNalog, pnlLev, "p-nalog")
        DodPoleOpis("p-TN", 6, lblTipNal, txtTipNal, lblImeTipNal, 10)
        DodPole("m-brnal", 6, lblBrNalOd, txtBrNalOd)
        DodPoleDesnoTxt(1, 6, lblBrNalOd, txtBrNalDo)
        DodPole("m-datnal", 8, lblDatNalOd, txtDatNalOd)
        DodPoleDesnoTxt(1, 8, lblDatNalOd, txtDatNalDo)
        DodPole("prazen", 12, lblch, chSite)
        DodPole("m-samonesloz", 12, lblchNesloz, chNesloz)
        ' Closes grboxNalog at width 390; the organisational-unit field added next is placed
        ' outside that group.
        ZavrsiGroup(390)
        NovBezGroup()
        DodPoleOpisMe("p-OE", 6, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)
        ZavrsiNovBezGroup()
        NovContainer(pnlDesen)
        DefContainer()
    End Sub

    Protected Overrides Sub DrugoLoad()

        Me.ActiveControl = txtTipNal
        chSite.Text = resTek.GetStrRob("p-check")
        ' chSite is never checked in this screen, and the ValueChanged handler below clears it
        ' whenever the start date changes.
        txtDatNalOd.Value = DatVre.PrvDatumGod(Now)
        KnizBlagPoStavki = TekParam.ZemiStr("KnizBlagPoStavki")
        KasStavDetal = TekParam.ZemiStr("KasStavDetal")


    End Sub

    Protected Overrides Sub NaknPoPotv()
        Me.ActiveControl = txtTipNal
    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        ' The height comes from ZgolemenaVisina(2) rather than the fixed 500 used by the other two
        ' screens.
        TocnaVisina = ZgolemenaVisina(2)
    End Function

    Protected Overrides Sub IzvrsiPrikaz()
        Dim foktret1, foktret2 As String
        ' When chSite is checked, foktret1 and foktret2 stay Nothing and are passed that way.
        ' Otherwise the dates are turned into strings by Convert.ToString, whose format follows
        ' the current culture.
        If chSite.Checked = False Then
            foktret1 = Convert.ToString(txtDatNalOd.Value)
            foktret2 = Convert.ToString(txtDatNalDo.Value)

        End If
        ' Output goes to KadeIzv. The other screens hard-code "G", and the first hides
        ' grpKadePrikazi.
        IzvFin.ProvKnizNalBlag(KadeIzv, foktret1, foktret2, txtTipNal.Text.Trim, txtBrNalOd.Text.Trim, txtBrNalDo.Text.Trim, txtOrgEd.Text, chNesloz.Checked, KasStavDetal, KnizBlagPoStavki)
    End Sub

    ''' <summary>
    ''' Each date has its own handler here, but both do the same as the shared handler in the first
    ''' screen.
    ''' </summary>
    Private Sub txtDatNalOd_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDatNalOd.ValueChanged
        chSite.CheckState = CheckState.Unchecked
    End Sub
    Private Sub txtDatNalDo_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDatNalDo.ValueChanged
        chSite.CheckState = CheckState.Unchecked
    End Sub

    Protected Overrides Function DefMeniLevo() As String()
        Return New String() {"", "a-kasa", "a-anal_kasovi", "a-blag_izv", "a-kasa_primi", "h-F8p", "h-F11", "h-F12"}
    End Function
End Class

' Sets up a report form, derived from PodgOpst, that collects an organisational unit code, a date
' range with a checkbox to ignore it, and a range of internal numbers, then passes them to
' IzvMater.AnalKnigaTrg. The constructor creates the controls and NacrtajEkran places them on
' pnlLev, so every control laid out there must already exist. DrugoLoad fills in the startup
' defaults. IzvrsiPrikaz reads the fields when the report is run. chSite and the two date boxes
' depend on each other: editing a date clears the checkbox.
Imports System.ComponentModel

Public Class PodgAnalKnigaTrg
    Inherits PodgOpst

    Private GreskaProv As ErrorProvider
    Private lblOrgEd, lblImeOrgEd As Label
    Private WithEvents txtOrgEd As TugaSifra
    Private lblOd, lblDo As Label
    Private WithEvents txtOd, txtDo As DatumTextBox
    Private lblCh As Label, chSite As OpstCheckBox
    Private lblIntBrOd, lblIntBrDo As Label
    Private WithEvents txtIntBrOd, txtIntBrDo As NumTextBox

    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)

        GreskaProv = New ErrorProvider

        lblOrgEd = New Label
        lblImeOrgEd = New Label
        ' lblImeOrgEd is given to the code field here and is also laid out beside it in
        ' NacrtajEkran, so both calls must use the same label instance.
        txtOrgEd = New TugaSifra("OrgEd", 6, lblImeOrgEd, Nothing)

        lblOd = New Label
        lblDo = New Label
        lblCh = New Label
        txtOd = New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
        txtDo = New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
        chSite = New OpstCheckBox()

        lblIntBrOd = New Label
        lblIntBrDo = New Label
        txtIntBrOd = New NumTextBox(NumTextBox.FormatirackiOpcii.NulaKakoBlank)
        txtIntBrDo = New NumTextBox(NumTextBox.FormatirackiOpcii.NulaKakoBlank)

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    Protected Overrides Function ImeIzvestaj() As String
        Return "ANALITIKA NA TRGOVSKA KNIGA"
    End Function

    Protected Overrides Sub NacrtajEkran()
        ' The error provider is attached to this form when the screen is drawn, not in the
        ' constructor.
        GreskaProv.ContainerControl = Me
        'Podesuvanja na forma
        OpstiPodatociForma("meni-anal_fin_dok", 550, fontTekNum, 9, 880)
        SetirajParamForma(TipoviMaski.Gusta)

        NovContainer(pnlLev)
        '----------------------
        NovBezGroup()
        NadoluTekMe(0.1)

        DodPoleOpisMe("p-OE", 6, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)

        DodPoleMe("m-datdok", 8, lblOd, txtOd)
        ' The end date is added with lblOd, the label of the start date, so the two boxes are
        ' placed as one range row.
        DodPoleMeDesnoTxt(1, 8, lblOd, txtDo)
        DodPoleMe("prazen", 10, lblCh, chSite)
        DodPoleMe("m-interen", 6, lblIntBrOd, txtIntBrOd)
        DodPoleMeDesnoTxt(1, 6, lblIntBrOd, txtIntBrDo)

        ZavrsiNovBezGroup()
        NovContainer(pnlDesen)
        DefContainer()
        '--------------------

    End Sub

    Protected Overrides Sub DrugoLoad()
        Me.ActiveControl = Me.txtOrgEd

        chSite.Text = resTek.GetStrRob("p-check")

        ' Only the start date gets a default, taken from the current time. The end date stays
        ' empty until the user types one.
        txtOd.Value = PrvDatumGod(Now)
    End Sub

    Protected Overrides Sub NaknPoPotv()
        Me.ActiveControl = Me.txtOrgEd
    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        TocnaVisina = ZgolemenaVisina(2.6)
    End Function

    Protected Overrides Sub IzvrsiPrikaz()
        Dim Od As String = ""
        Dim Do_ As String = ""

        ' When chSite is checked, both bounds stay empty strings, even if dates were typed. For
        ' example, with 01.01 to 31.03 entered and the box checked, the report receives "" and "".
        If Not chSite.Checked Then
            Od = Me.txtOd.Value
            Do_ = Me.txtDo.Value
        End If

        ' The unit code and the internal number bounds are passed as raw, untrimmed text. Only the
        ' dates depend on the checkbox.
        IzvMater.AnalKnigaTrg(KadeIzv, Me.txtOrgEd.Text, Od, Do_, Me.txtIntBrOd.Text, Me.txtIntBrDo.Text)
    End Sub


    ''' <summary>
    ''' One handler serves both date boxes. Any edit to either box unchecks chSite, so the typed
    ''' range is used on the next run.
    ''' </summary>
    Private Sub txtOd_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOd.ValueChanged, txtDo.ValueChanged
        chSite.Checked = False
    End Sub

    Protected Overrides Function DefMeniLevo() As String()
        DefMeniLevo = New String() {"a-trg_kniga", "a-trg_kniga_disk", "a-anal_knigatrg"}
    End Function

End Class

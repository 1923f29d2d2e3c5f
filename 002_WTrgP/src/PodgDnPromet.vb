''' <summary>
''' A report-parameter form built on PodgOpst that collects a date range and a choice between two
''' date options, then passes them to IzvFin.DnevenPromet. NacrtajEkran builds the layout through
''' paired base-class builder calls, DrugoLoad sets focus, the default option and control names, and
''' IzvrsiPrikaz reads the controls. IzvrsiPrikaz converts both date values to strings and sends a
''' DaNe flag that is Ne only when optPoDatDok is checked. The form's height is a fixed 500.
''' </summary>
Public Class PodgDnPromet
    Inherits PodgOpst

    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    Protected Overrides Function ImeIzvestaj() As String
        ImeIzvestaj = "DNEVEN PROMET"
    End Function

    Protected Overrides Function ImeInterno() As String
        ImeInterno = ImeNaUserot & "DnPromet"
    End Function

    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me

        ' The builder calls below come in open/close pairs, NovBezGroup with ZavrsiNovBezGroup and
        ' NovGroupRadio with ZavrsiGroupRadio, and DefContainer comes last.
        MyBase.OpstiPodatociForma("meni-kart_art", 380, TekProm.fontTekNum, 9, 880)

        MyBase.SetirajParamForma(TekProm.TipoviMaski.Mala)

        MyBase.NovContainer(pnlLev)

        MyBase.NovBezGroup()
        MyBase.NadoluTekMe(0.1)

        MyBase.DodPoleMe("datum", 8, lblOd, txtOd)
        ' txtDo sits to the right of txtOd and reuses lblOd, so one label covers both ends of the
        ' range.
        MyBase.DodPoleMeDesnoTxt(1, 8, lblOd, txtDo)

        MyBase.ZavrsiNovBezGroup()

        MyBase.NovGroupRadio(grboxOpt, pnlLev, "p-prikaz_po")

        MyBase.DodPoleRadio("m-datdok", optPoDatDok)
        MyBase.DodPoleRadio("p-dat_vnes", optPoDatVnes)

        MyBase.ZavrsiGroupRadio(190)

        MyBase.NovContainer(pnlDesen)

        MyBase.DefContainer()
    End Sub

    Protected Overrides Sub DrugoLoad()
        Me.ActiveControl = txtOd

        ' optPoDatVnes is the default, so SoProm stays Da unless the user picks optPoDatDok.
        optPoDatVnes.Checked = True

        IminjataPostavi()
    End Sub

    Private Sub IminjataPostavi()
        optPoDatDok.Name = "oPoDatDok"
        optPoDatVnes.Name = "oPoDatVnes"
    End Sub

    Protected Overrides Sub NaknPoPotv()
        Me.ActiveControl = txtOd
    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        TocnaVisina = 500
    End Function

    Protected Overrides Sub IzvrsiPrikaz()
        Const DaVoPop As Boolean = True
        Dim OdDatumPog As String, ODoDatum As String
        Dim SoProm As DaNe = DaNe.Da

        OdDatumPog = Convert.ToString(txtOd.Value)
        ODoDatum = Convert.ToString(txtDo.Value)

        ' Example: with optPoDatDok checked the test is True and SoProm becomes Ne. With
        ' optPoDatVnes checked, SoProm keeps its initial Da.
        If optPoDatDok.Checked = DaVoPop Then
            SoProm = DaNe.Ne
        End If

        IzvFin.DnevenPromet(KadeIzv, OdDatumPog, ODoDatum, SoProm)
    End Sub

    Private GreskaProv As New ErrorProvider

    Private lblOd As New Label

    Private WithEvents txtOd As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private WithEvents txtDo As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)

    Private WithEvents optPoDatDok As New OpstRadioButton
    Private WithEvents optPoDatVnes As New OpstRadioButton
    Private grboxOpt As New GroupBox
End Class

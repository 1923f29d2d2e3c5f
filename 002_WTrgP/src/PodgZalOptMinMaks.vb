''' <summary>
''' Collects a stock date, a group code for organizational units and an analysis period, then passes
''' them to IzvMater.ZalOptMinMaks with the mode "G". NacrtajEkran lays out the fields in the left
''' panel, DrugoLoad fills in default dates, and IzvrsiPrikaz checks the input before making that
''' call.
''' </summary>
Public Class PodgZalOptMinMaks
    Inherits PodgOpst


    Private GreskaProv As New ErrorProvider
    Private lblDatum As New Label
    Private WithEvents txtDatum As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private lblGOrgEd As New Label, lblGImeOrgEd As New Label
    Private WithEvents txtGOrgEd As New TugaSifra("GrOrg", 6, lblGImeOrgEd, True, GreskaProv, False)
    Private lblOd As New Label, lblDo As New Label
    Private WithEvents txtOd As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private WithEvents txtDo As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)


    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)
        'This call is required by the Windows Form Designer.
        InitializeComponent()
        'Add any initialization after the InitializeComponent() call
    End Sub


    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("meni-anal_fin_dok", 550, TekProm.fontTekNum, 9, 880)
        SetirajParamForma(TekProm.TipoviMaski.Mala)
        NovContainer(pnlLev)
        NovBezGroup()
        NadoluTekMe(0.1)
        DodPoleMe("m-datum_zaliha", 8, lblDatum, txtDatum)


        DodPoleOpisMe("p-gr_orged", 6, lblGOrgEd, txtGOrgEd, lblGImeOrgEd, 10)
        DodPoleMe("m-peroid_analiza", 8, lblOd, txtOd)
        DodPoleMeDesnoTxt(1, 8, lblOd, txtDo)

        ZavrsiNovBezGroup()


        NovContainer(pnlDesen)
        DefContainer()

    End Sub

    Protected Overrides Sub DrugoLoad()

        Me.ActiveControl = txtDatum
        ' The default stock date is the first day of next month, which is after today, so the
        ' check that the stock date is after today passes by default.
        txtDatum.Value = DatVre.PrvDatumMesec(Today.AddMonths(1))
        ' If today is 10 January 2025, the day before the month start is 31 December 2024, so the
        ' period starts on 1 January 2024.
        txtOd.Value = DatVre.PrvDatumGod(DatVre.PrvDatumMesec(Today).AddDays(-1))
        ' Last day of the previous month, so the default period runs from the start of that month's
        ' year to the end of last month.
        txtDo.Value = DatVre.PrvDatumMesec(Today).AddDays(-1)
        btnEkran.Checked = True
    End Sub

    Protected Overrides Sub NaknPoPotv()
        Me.ActiveControl = txtDatum
    End Sub

    Protected Overrides Sub IzvrsiPrikaz()


        If txtGOrgEd.Text.Trim = "" Then
            Msg.Por("MoraGOrgEd")
            Exit Sub
        End If

        ' Equal dates are rejected, so the period must cover at least two days.
        If txtOd.Value >= txtDo.Value Then
            Msg.Por("datod_pomal_datdo")
            Return
        End If


        ' Together these checks require start < end < stock date, end <= today and stock date >
        ' today.
        If txtDo.Value >= txtDatum.Value Then
            Msg.Por("datdo_pomal_datzal")
            Return
        End If

        If txtDo.Value > Today.Date Then
            Msg.Por("datdo_pomal_denes")
            Return
        End If

        If txtDatum.Value <= Today.Date Then
            Msg.Por("datzal_pogolem_denes")
            Return
        End If


        Dim Datum, Od, Do2 As String

        ' The displayed text of each date box is passed, not its Value, so the call gets dates in
        ' the box's display format.
        Datum = txtDatum.Text
        Od = txtOd.Text
        Do2 = txtDo.Text


        IzvMater.ZalOptMinMaks("G", Datum, txtGOrgEd.Text.Trim, Od, Do2)

    End Sub


End Class

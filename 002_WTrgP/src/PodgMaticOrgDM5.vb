' Collects two date ranges and a code from either txtOrgEd or txtGOrgEd, and passes them to
' IzvDM5.MaticOrgDM5. NacrtajEkran lays every field out in one ungrouped block on the left panel
' and leaves the right panel empty. DrugoLoad sets both ranges to 1/1/2000 through 31/12/2050. On
' run, a range whose "all" box is checked is sent as Nothing. A group code is expanded into a list
' through BazaGrOrg only when txtOrgEd is blank. The Validated handlers clear one code field
' whenever the other is validated with content.
Partial Public Class PodgMaticOrgDM5

    Private GreskaProv As New ErrorProvider
    Private lblOd As New Label
    Private lblDo As New Label
    Private WithEvents txtOd As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private WithEvents txtDo As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private chSite As New OpstCheckBox
    Private lblch As New Label
    Private lblOd_Kr As New Label
    Private lblDo_Kr As New Label
    Private WithEvents txtOd_Kr As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private WithEvents txtDo_Kr As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private chSite_Kr As New OpstCheckBox
    Private lblch_Kr As New Label
    Private lblOrgEd As New Label
    Private lblImeOrgEd As New Label
    Private WithEvents txtOrgEd As New TugaSifra("OrgEd", 6, lblImeOrgEd, Nothing)
    Private lblGOrgEd As New Label
    Private lblGImeOrgEd As New Label
    Private WithEvents txtGOrgEd As New TugaSifra("GrOrg", 6, lblGImeOrgEd, True, Nothing)

    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost, True)

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me
        Me.OpstiPodatociForma("prazen", 550, TekProm.fontTekNum, 9, 880)

        'ovde zapocnuva so crtanje
        SetirajParamForma(TekProm.TipoviMaski.Gusta)
        Me.NovContainer(Me.pnlLev)
        Me.NovBezGroup()
        Me.NadoluTekMe(0.01F)

        Me.DodPoleOpisMe(AltIm.NajdiOpcImeMaska("p-OE"), 6, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)

        Me.DodPoleOpisMe(AltIm.NajdiOpcImeMaska("p-gr_orged"), 6, lblGOrgEd, txtGOrgEd, lblGImeOrgEd, 10)

        Me.DodPoleMe(AltIm.NajdiOpcImeMaska("m-dat-otv"), 8, lblOd, txtOd)
        Me.DodPoleMeDesnoTxt(1, 8, lblOd, txtDo)

        Me.DodPoleMe("prazen", 10, lblch, chSite)

        Me.DodPoleMe(AltIm.NajdiOpcImeMaska("m-dat-zatv"), 8, lblOd_Kr, txtOd_Kr)
        Me.DodPoleMeDesnoTxt(1, 8, lblOd_Kr, txtDo_Kr)

        Me.DodPoleMe("prazen", 10, lblch_Kr, chSite_Kr)

        Me.ZavrsiNovBezGroup()

        Me.NovContainer(Me.pnlDesen)
        Me.DefContainer()
    End Sub

    Protected Overrides Sub DrugoLoad()
        MyBase.ActiveControl = txtOrgEd

        ' These wide defaults mean that, even with the "all" boxes unchecked, each range covers
        ' 2000 through 2050.
        Me.txtOd.Value = DatVre.NapraviDatumVreme("1/1/2000", "00:00:00")
        Me.txtDo.Value = DatVre.NapraviDatumVreme("31/12/2050", "00:00:00")
        chSite.Text = modPrv.resTek.GetStrRob("p-check")

        Me.txtOd_Kr.Value = DatVre.NapraviDatumVreme("1/1/2000", "00:00:00")
        Me.txtDo_Kr.Value = DatVre.NapraviDatumVreme("31/12/2050", "00:00:00")
        chSite_Kr.Text = modPrv.resTek.GetStrRob("p-check")

        grpKadePrikazi.Visible = False
    End Sub

    Protected Overrides Sub NaknPoPotv()
        MyBase.ActiveControl = txtOrgEd
    End Sub

    Protected Overrides Function TocnaVisina() As Integer

        Return ZgolemenaVisina(2.8F)

    End Function

    Protected Overrides Sub IzvrsiPrikaz()
        ' This is only the value Podigni must return for the group's list to be used, and it is
        ' always True.
        Dim sumpVlNepLim As Boolean = True

        ' These stay Nothing when the matching "all" box is checked and are passed that way. For
        ' example, with chSite checked and chSite_Kr clear, only the second range reaches
        ' MaticOrgDM5 as text.
        Dim vrOd, vrDo, vrOd_Kr, vrDo_Kr As String

        Dim dNizaOrgEd As String = ""

        If chSite.Checked = False Then
            vrOd = Me.txtOd.Value.ToString
            vrDo = Me.txtDo.Value.ToString
        End If

        If chSite_Kr.Checked = False Then
            vrOd_Kr = Me.txtOd_Kr.Value.ToString
            vrDo_Kr = Me.txtDo_Kr.Value.ToString
        End If

        ' The group is expanded only when no single code is entered. If both fields hold text,
        ' only txtOrgEd is used and dNizaOrgEd stays empty.
        If txtGOrgEd.Text <> "" And txtOrgEd.Text = "" Then

            Dim grOrg As New BazaGrOrg
            With grOrg
                ' Any result other than True leaves dNizaOrgEd empty, so the report then receives
                ' a blank code and an empty list.
                If .Podigni(txtGOrgEd.Text, PodigniOpcii.Postoecki) = sumpVlNepLim Then
                    dNizaOrgEd = .DajNizaOrgEd
                End If
            End With
        End If

        ' Given the check above, at most one of txtOrgEd.Text and dNizaOrgEd is non-empty here.
        IzvDM5.MaticOrgDM5("G", vrOd, vrDo, vrOd_Kr, vrDo_Kr, txtOrgEd.Text, dNizaOrgEd)

    End Sub

    ''' <summary>
    ''' This handler is shared by both ends of the first range, so editing either date clears
    ''' chSite. The next handler does the same for the second range.
    ''' </summary>
    Private Sub txtOd_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOd.ValueChanged, txtDo.ValueChanged
        chSite.Checked = False
    End Sub

    Private Sub txtOd_Kr_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOd_Kr.ValueChanged, txtDo_Kr.ValueChanged
        chSite_Kr.Checked = False
    End Sub

    ''' <summary>
    ''' With the handler below, this keeps the two code fields exclusive. Validating a non-blank
    ''' group clears the single code, and validating a non-blank single code clears the group. Input
    ''' that is blank or only spaces clears nothing.
    ''' </summary>
    Private Sub txtGOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtGOrgEd.Validated
        If txtGOrgEd.Text.Trim() <> "" Then
            txtOrgEd.Text = ""
        End If
    End Sub

    Private Sub txtOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOrgEd.Validated
        If txtOrgEd.Text.Trim() <> "" Then
            txtGOrgEd.Text = ""
        End If
    End Sub

End Class

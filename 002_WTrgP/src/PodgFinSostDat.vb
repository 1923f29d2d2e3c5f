''' <summary>
''' Gathers the filters for the FinSostDat financial report and passes them to IzvFin: an org unit
''' or org group, a document date range, a client code range and an account. The org unit and the
''' org group exclude each other. When either one is validated with a value, the Validated handlers
''' clear the other. The form is given extra height over its base size, and it sets no report title
''' of its own.
''' </summary>
Public Class PodgFinSostDat

    Private GreskaProv As New ErrorProvider

    Private lblOrgEd As New Label
    Private lblImeOrgEd As New Label
    Private WithEvents txtOrgEd As New TugaSifra("OrgEd", 6, lblImeOrgEd, GreskaProv)
    Private lblGOrgEd As New Label
    Private lblGImeOrgEd As New Label
    Private WithEvents txtGOrgEd As New TugaSifra("GrOrg", 6, lblGImeOrgEd, True, Nothing)

    Private lblOd As New Label
    Private WithEvents txtOd As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private WithEvents txtDo As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private lblKomint As New Label
    Private lblImeKomint As New Label
    Private lblImeKomintOd As New Label
    Private WithEvents txtKomintOd As New TugaSifra("Komint", 6, lblImeKomintOd, Nothing)
    Private WithEvents txtKomintDo As New TugaSifra("Komint", 6, lblImeKomint, Nothing)
    Private lblKto As New Label
    Private lblImeKto As New Label
    Private WithEvents txtKto As New TugaSifra("Anal", 10, lblImeKto, Nothing)

    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)
        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    Protected Overrides Function ImeIzvestaj() As String
        ImeIzvestaj = ""
    End Function

    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me

        OpstiPodatociForma("a-promtar", 550, TekProm.fontTekNum, 9, 880)

        SetirajParamForma(TekProm.TipoviMaski.Sredna)

        NovContainer(pnlLev)
        NovBezGroup()
        NadoluTekMe(1)

        DodPoleOpisMe("p-OE", 6, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)
        DodPoleOpisMe("p-gr_orged", 6, lblGOrgEd, txtGOrgEd, lblGImeOrgEd, 10)
        DodPoleMe("m-datdok", 8, lblOd, txtOd)
        DodPoleMeDesnoTxt(1, 8, lblOd, txtDo)
        DodPoleMe("meni-komint", 6, lblKomint, txtKomintOd)
        DodPoleMeDesnoTxt(1, 6, lblKomint, txtKomintDo)
        ' The client name label given to txtKomintOd gets its own wide row under the client range,
        ' instead of sitting beside the code.
        DodPoleMe("prazen", 30, lblImeKomintOd, lblImeKomintOd)

        DodPoleOpisMe("m-kto", 8, lblKto, txtKto, lblImeKto, 10)

        ZavrsiNovBezGroup()
        NovContainer(pnlDesen)
        DefContainer()
    End Sub

    Protected Overrides Sub DrugoLoad()
        Me.ActiveControl = txtOrgEd
    End Sub

    Protected Overrides Sub NaknPoPotv()
        Me.ActiveControl = txtOrgEd
    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        ' Enlarges the height the base form would use by the factor 2.9, which makes room for the
        ' extra rows of the medium-sized mask.
        Return ZgolemenaVisina(2.9)
    End Function

    Protected Overrides Sub IzvrsiPrikaz()
        ' Texts go out untrimmed, and the dates go out as the control values themselves, not as
        ' strings.
        IzvFin.FinSostDat(KadeIzv, txtOrgEd.Text, txtGOrgEd.Text, txtOd.Value, txtDo.Value, txtKomintOd.Text, txtKomintDo.Text, txtKto.Text)
    End Sub


    Private Sub txtOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOrgEd.Validated
        ' Only a non-blank unit clears the group, so leaving the unit empty keeps any group
        ' already entered.
        If txtOrgEd.Text.Trim <> "" Then
            txtGOrgEd.Text = ""
        End If
    End Sub

    Private Sub txtGOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtGOrgEd.Validated
        ' Unlike the unit check, this compares the text untrimmed, so a group field holding only
        ' spaces still clears the org unit.
        If txtGOrgEd.Text <> "" Then
            txtOrgEd.Text = ""
        End If
    End Sub

    Protected Overrides Function DefMeniLevo() As String()
    End Function
End Class

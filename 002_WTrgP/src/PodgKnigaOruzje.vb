''' <summary>
''' Collects the parameters for the IzvMater.KnigaNaOruzje report and runs it. NacrtajEkran lays out
''' a two-option radio group, an organisational-unit code and a group code, a from/to date pair with
''' a checkbox, and one further code field. DrugoLoad then sets the starting focus and the default
''' start date. Validation handlers keep only one of the two unit codes filled, and editing either
''' date clears the checkbox. IzvrsiPrikaz turns the radio choice into a VlezIzlez value, sends
''' blank dates when the checkbox is ticked, and passes everything on as text.
''' </summary>
Public Class PodgKnigaOruzje
    Inherits PodgOpst

    Private GreskaProv As New ErrorProvider

    Private lblOrgEd As New Label
    Private lblImeOrgEd As New Label
    Private WithEvents txtOrgEd As New TugaSifra("OrgEd", 6, lblImeOrgEd, GreskaProv)

    Private lblGOrgEd As New Label
    Private lblGImeOrgEd As New Label
    Private WithEvents txtGOrgEd As New TugaSifra("GrOrg", 6, lblGImeOrgEd, True, Nothing)

    Private lblOd As New Label
    Private lblDo As New Label
    Private WithEvents txtOd As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private WithEvents txtDo As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)

    Private chSite As New OpstCheckBox
    Private lblch As New Label

    Private lblImeDr1 As New Label
    Private lblDr1 As New Label
    Private WithEvents txtDrugo1 As New TugaSifra("Drugo1", 4, lblImeDr1, GreskaProv, True)

    Private grboxVlIzl As New GroupBox
    Private WithEvents optVlez As New OpstRadioButton
    Private WithEvents optIzlez As New OpstRadioButton


    'Constructor
    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub


    Protected Overrides Function ImeIzvestaj() As String
        Return ""
    End Function

    Protected Overrides Sub NacrtajEkran()

        GreskaProv.ContainerControl = Me

        OpstiPodatociForma("p-kniganasl", 550, TekProm.fontTekNum, 9, 880)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)

        NovContainer(pnlLev)

        NovGroupRadio(grboxVlIzl, pnlLev, "prazen")
        DodPoleRadio("p-vlez", optVlez)
        DodPoleRadio("p-izlez", optIzlez)
        ZavrsiGroupRadio(190)

        NovBezGroup()

        ' The two code fields are laid out one above the other, and the Validated handlers below
        ' let only one of them keep a value.
        DodPoleOpisMe("p-OE", 6, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)
        DodPoleOpisMe("p-gr_orged", 6, lblGOrgEd, txtGOrgEd, lblGImeOrgEd, 10)
        DodPoleMe("m-datdok", 8, lblOd, txtOd)
        ' The "to" date goes on the same row as the "from" date and reuses lblOd, so a single
        ' caption covers both boxes.
        DodPoleMeDesnoTxt(1, 8, lblOd, txtDo)
        DodPoleMe("prazen", 10, lblch, chSite)

        NadoluTekMe(0.5)

        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("p-pod_art1"), 4, lblDr1, txtDrugo1, lblImeDr1, 15)

        ZavrsiNovBezGroup()
        NovContainer(pnlDesen)
        DefContainer()
    End Sub

    Protected Overrides Sub DrugoLoad()

        ActiveControl = optVlez
        chSite.Text = resTek.GetStrRob("p-check")
        ' The start date defaults to the value PrvDatumGod returns for the current moment, and the
        ' end date is left as the control sets it.
        txtOd.Value = PrvDatumGod(Now)
    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        Return ZgolemenaVisina(2.5)
    End Function

    Protected Overrides Sub NaknPoPotv()
        ActiveControl = txtOrgEd
    End Sub

    Protected Overrides Sub IzvrsiPrikaz()

        Const pp As Boolean = True
        ' Vlez is the default, so it is sent unless optIzlez is checked, even when neither option
        ' is selected.
        Dim kade As VlezIzlez = VlezIzlez.Vlez
        Dim ddo, doo As String

        If optIzlez.Checked = pp Then
            kade = VlezIzlez.Izlez
        End If

        ' When the checkbox is ticked, both dates go to the report as empty strings, whatever the
        ' boxes hold.
        If chSite.Checked = False Then
            doo = Convert.ToString(txtOd.Value)
            ddo = Convert.ToString(txtDo.Value)
        Else
            doo = ""
            ddo = ""
        End If

        IzvMater.KnigaNaOruzje(KadeIzv, kade, txtOrgEd.Text, txtGOrgEd.Text, doo, ddo, txtDrugo1.Text)
    End Sub

    ''' <summary>
    ''' Changing either date unticks the checkbox, so dates typed after ticking it are not discarded
    ''' by IzvrsiPrikaz.
    ''' </summary>
    Private Sub txtOd_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOd.ValueChanged, txtDo.ValueChanged
        chSite.CheckState = CheckState.Unchecked
    End Sub

    Private Sub txtOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOrgEd.Validated
        If txtOrgEd.Text.Trim <> "" Then
            txtGOrgEd.Text = ""
        End If
    End Sub


    Private Sub txtGOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtGOrgEd.Validated

        ' Unlike the txtOrgEd handler this test does not trim, so a group code of only spaces
        ' still clears txtOrgEd.
        If txtGOrgEd.Text <> "" Then
            txtOrgEd.Text = ""
        End If

    End Sub
End Class

''' <summary>
''' Collects an organisational unit and a date range, then runs IzvMater.KnigaNaRestoran.
''' NacrtajEkran places the three fields in one group box. DrugoLoad defaults the start date through
''' PrvDatumMesec and focuses the unit field, and NaknPoPotv focuses it again.
''' </summary>
Public Class PodgKnigaRestoran
    Inherits PodgOpst

    Private GreskaProv As New ErrorProvider
    Private grpBox As New GroupBox
    Private lblOrgEd As New Label
    Private lblImeOrg As New Label
    Private WithEvents txtOrgEd As New TugaSifra("OrgEd", 6, lblImeOrg, GreskaProv, True)
    Private lblDatumOd As New Label
    Private lblDatumDo As New Label
    Private txtDatumOd As New DatumTextBox
    Private txtDatumDo As New DatumTextBox
    Private WithEvents chZaSiteDatumi As New OpstCheckBox

    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

    Protected Overrides Sub NacrtajEkran()

        GreskaProv.ContainerControl = Me

        OpstiPodatociForma("meni-art", 580, TekProm.fontTekNum, 9, 880)
        SetirajParamForma(TekProm.TipoviMaski.Mala)
        NovContainer(pnlLev)

        NadoluTekMe(0.01)
        NovGroup(grpBox)

        DodPoleOpis("m-oe", 6, lblOrgEd, txtOrgEd, lblImeOrg, 10)
        DodPole("m-datod", 8, lblDatumOd, txtDatumOd)
        DodPole("m-datdo", 8, lblDatumDo, txtDatumDo)

        NadoluTekMe(2)
        ZavrsiGroup(400)

        NovContainer(pnlDesen)
        DefContainer()
    End Sub

    Protected Overrides Sub DrugoLoad()

        txtDatumOd.Value = PrvDatumMesec(Today.Date)

        DefKontrola()
    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        ' The height is fixed at 620 rather than computed.
        Return 620
    End Function

    Private Sub DefKontrola()

        ActiveControl = txtOrgEd
    End Sub


    Protected Overrides Sub NaknPoPotv()
        DefKontrola()
    End Sub

    Protected Overrides Sub IzvrsiPrikaz()

        ' An empty unit code shows the VnOrgEd message and stops. The test is on the untrimmed
        ' text, so a code of only spaces passes it and reaches the report trimmed to empty.
        If txtOrgEd.Text = "" Then
            Por("VnOrgEd")
            Exit Sub
        End If

        ' The dates are passed as the controls' Value objects, with no string conversion here.
        IzvMater.KnigaNaRestoran(KadeIzv, txtOrgEd.Text.Trim, txtDatumOd.Value, txtDatumDo.Value)
    End Sub

End Class

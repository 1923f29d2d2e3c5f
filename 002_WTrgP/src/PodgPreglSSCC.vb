''' <summary>
''' Parameter form that gathers an org unit code, a date range, two checkboxes and a user filter,
''' and passes them to IzvMater.PreglSSCC when the base form calls IzvrsiPrikaz. NacrtajEkran builds
''' all the fields inside one group on the left panel. DrugoLoad ticks both checkboxes, focuses the
''' org unit field and aligns the checkboxes under the to-date box. The all-dates handler keeps the
''' date boxes disabled while that box is ticked. NaknPoPotv clears the code and user fields and
''' returns focus to the org unit field.
''' </summary>
Public Class PodgPreglSSCC
    Inherits PodgOpst

    Private GreskaProv As New ErrorProvider
    Private lblImeOrgEd, lblOrgEd, lblKor As New Label
    Private txtOrgEd As New TugaSifra("OrgEd", lblImeOrgEd, GreskaProv, True)
    Private txtKorisnik As New OpstTextBox
    Private lblDatumOd, lblDatumDo As New Label
    Private WithEvents txtDatumOd As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Standardno)
    Private WithEvents txtDatumDo As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Standardno)
    Private grpBox As New GroupBox
    Private WithEvents chZaSiteDatumi As New OpstCheckBox
    Private WithEvents chUpotreben As New OpstCheckBox


    Private sKojIzv As String = ""
#Region " Windows Form Designer generated code "

    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

#End Region
    Protected Overrides Sub NacrtajEkran()
        ' txtOrgEd was built with this ErrorProvider, so the provider is bound to the form before
        ' any field is added.
        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("meni-art", 550, fontTekNum, 9, 620)
        SetirajParamForma(TekProm.TipoviMaski.Mala)

        NovContainer(pnlLev)
        NovGroup(grpBox)
        DodPoleOpis("m-oe", 8, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)
        DodPole("datum-od", 8, lblDatumOd, txtDatumOd)
        DodPole("datum-do", 8, lblDatumDo, txtDatumDo)
        DodPoleCheckBox("p-check", chZaSiteDatumi)
        DodPoleCheckBox("m-upotreben", chUpotreben)
        DodPole("p-korisnik", 8, lblKor, txtKorisnik)

        NadoluTekMe(0.1)
        ZavrsiGroup(400)
        NovContainer(pnlDesen)
        DefContainer()

    End Sub
    Protected Overrides Sub DrugoLoad()
        chUpotreben.Checked = True
        chZaSiteDatumi.Checked = True
        grpKadePrikazi.Visible = True

        DefKontrola()
        ' Alignment is done here, after layout has set the positions: both checkboxes move to the
        ' to-date column and drop 5 pixels each.
        chZaSiteDatumi.Left = txtDatumDo.Left
        chZaSiteDatumi.Top += 5

        chUpotreben.Left = chZaSiteDatumi.Left
        chUpotreben.Top += 5
    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        Return 580
    End Function
    Private Sub DefKontrola()
        Me.ActiveControl = txtOrgEd
    End Sub
    Protected Overrides Sub NaknPoPotv()
        DefKontrola()
        txtOrgEd.Text = ""
        txtKorisnik.Text = ""
    End Sub

    Protected Overrides Sub IzvrsiPrikaz()
        ' Codes are trimmed. Both dates are sent even when chZaSiteDatumi is ticked, with the flag
        ' passed alongside them.
        IzvMater.PreglSSCC(KadeIzv, txtOrgEd.Text.Trim, txtDatumOd.Value, txtDatumDo.Value, chZaSiteDatumi.Checked, chUpotreben.Checked, txtKorisnik.Text.Trim)
    End Sub
    Private Sub chZaSiteDatumi_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chZaSiteDatumi.CheckedChanged
        If chZaSiteDatumi.Checked Then
            txtDatumOd.Enabled = False
            txtDatumDo.Enabled = False
        Else
            txtDatumOd.Enabled = True
            txtDatumDo.Enabled = True
        End If
    End Sub
    Public Property KojIzv() As String
        Get
            KojIzv = sKojIzv
        End Get
        Set(ByVal Value As String)
            sKojIzv = Value
        End Set
    End Property

End Class

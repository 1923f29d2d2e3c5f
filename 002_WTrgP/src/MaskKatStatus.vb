''' <summary>
''' Edit screen built on MaskOpst for one BazaKatStatus object. It uses the same pattern as the
''' other edit screens: a Kluc code field is built in the constructor from the object and the
''' navigation buttons, and NacrtajEkran lays out one group. DodeliOdObj fills the fields from the
''' object, and Validated handlers write edits back. OdPocetok resets the object with Odnovo,
''' refreshes the fields and returns focus to the code.
''' </summary>
Public Class MaskKatStatus
    Inherits MaskOpst
    Private GreskaProv As New ErrorProvider
    Private WithEvents txtIme As New StrTextBox(30, , , GreskaProv)
    Private lblSifra As New Label
    Private lblIme As New Label
    Private grboxOsn As New GroupBox
    Private lblMozeProdazba As New Label
    Private WithEvents txtMozeProdazba As New StrTextBox(1, "ND", True, GreskaProv)
    Private lblNivo_Cena As New Label
    Private WithEvents txtNivo_Cena As New OpstTextBox
    Private WithEvents txtSifra As Kluc
    Private sPoraka As String = ""

    Private WithEvents MoiKatStatus As BazaKatStatus

    Public Sub New(ByVal LokObj As BazaKatStatus, ByVal AktMoznost As String)
        MyBase.New(LokObj, AktMoznost)

        InitializeComponent()
        MoiKatStatus = LokObj

        ' Created after MoiKatStatus is set, since the Kluc receives the object. The code width of
        ' 3 matches the width given to DodPole.
        txtSifra = New Kluc("KatStatus", 3, MoiKatStatus, cmdNazad, cmdNapred, cmdPrv, cmdPosleden)

    End Sub


    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("meni-kdr1", 550, fontTekNum, 9)
        SetirajParamForma(TipoviMaski.Mala)
        NovGroup(grboxOsn)
        DodPole("Sifra", 3, lblSifra, txtSifra)
        DodPole("Ime", 30, lblIme, txtIme)
        DodPole("m-mozeprod", 2, lblMozeProdazba, txtMozeProdazba)
        DodPole("m-nivoceni", 5, lblNivo_Cena, txtNivo_Cena)
        ZavrsiGroup(624)
    End Sub

    Protected Overrides Sub DrugoLoad()
        ActiveControl = txtSifra
    End Sub

    Protected Overrides Sub OdPocetok()
        MoiKatStatus.Odnovo()
        MoiKatStatus_DodeliOdObj()
        ' Focus is moved only when the code field can take it; assigning ActiveControl to a hidden
        ' or disabled control would not work.
        If txtSifra.Visible And txtSifra.Enabled Then ActiveControl = txtSifra
    End Sub

    Private Sub MoiKatStatus_DodeliOdObj() Handles MoiKatStatus.DodeliOdObj
        With MoiKatStatus
            ' Sifra is assigned as it stands, with no SrediSifra padding, unlike the code on the
            ' KDrugo1 screen.
            txtSifra.Text = .Sifra
            txtIme.Text = .Ime
            txtMozeProdazba.Text = .MozeProdazba
            txtNivo_Cena.Text = .Nivo_Cena
        End With
    End Sub

    Private Sub txtIme_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtIme.Validated
        MoiKatStatus.Ime = txtIme.Text
    End Sub

    Private Sub txtMozeProdazba_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtMozeProdazba.Validated
        MoiKatStatus.MozeProdazba = txtMozeProdazba.Text
    End Sub

    Private Sub txtNivo_Cena_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtNivo_Cena.Validated
        ' Nivo_Cena takes the raw text from an OpstTextBox, so no numeric conversion happens here.
        MoiKatStatus.Nivo_Cena = txtNivo_Cena.Text
    End Sub
    Protected Overrides Function DefMeniLevo() As String()
        Return New String() {"a-komint"}
    End Function

End Class

''' <summary>
''' Edits one bank record held by MojaBanka, following the same flow as the account form. A Kluc on
''' "Banki" replaces txtSifra and is tied to the object and the navigation buttons. DodeliOdObj, and
''' OdPocetok after Odnovo, load the object's fields into the boxes. Validated handlers write the
''' name, account, note and tax-number boxes back to the object without trimming.
''' </summary>
Public Class MaskBanki

    Private WithEvents MojaBanka As WTrgP.BazaBanki
    Private sPoraka As String = ""

    Public Sub New(ByVal LokObj As BazaBanki, ByVal AktMoznost As String)
        MyBase.New(LokObj, AktMoznost)

        InitializeComponent()

        MojaBanka = LokObj

        ' Unlike MaskBankSmetki, this Kluc is constructed without the extra True argument.
        txtSifra = New Kluc("Banki", 6, MojaBanka, cmdNazad, cmdNapred, cmdPrv, cmdPosleden)
    End Sub
    Protected Overrides Sub NacrtajEkran()

        GreskaProv.ContainerControl = Me

        OpstiPodatociForma("meni-podgr", 550, TekProm.fontTekNum, 9)
        SetirajParamForma(TekProm.TipoviMaski.Mala)

		NovGroup(grboxOsn)
        DodPole("Sifra", 6, lblSifra, txtSifra)
        DodPole("Ime", 20, lblIme, txtIme)
        DodPole("m-ziro", 15, lblZiro, txtZiro)
        DodPole("p-zabel", 20, lblZabel, txtZabel)
        DodPole("m-ddvbroj", 12, lblDBr, txtDBr)
        ZavrsiGroup(624)

    End Sub

    Protected Overrides Sub DrugoLoad()

        Me.ActiveControl = Me.txtSifra

    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        Return 550
    End Function

    Protected Overrides Sub OdPocetok()
        MojaBanka.Odnovo()
        MojaBanka_DodeliOdObj()

		' Vo MojaBanka_DodeliOdObj se vklucuva postavuvanje vrednost 
		' za site VB controls spored kodot vo BazaBanki?

        If txtSifra.Visible And txtSifra.Enabled Then Me.ActiveControl = txtSifra
    End Sub

    Private Sub MojaBanka_DodeliOdObj() Handles MojaBanka.DodeliOdObj
        With MojaBanka
            ' The key box shows SifBan; no handler in this form writes it back to the object.
            txtSifra.Text = .SifBan
            txtIme.Text = .ImeBan
            txtZiro.Text = .Ziro
            txtZabel.Text = .Zabel
            txtDBr.Text = .DDVBroj
        End With
    End Sub

    Private Sub txtIme_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtIme.Validated
        MojaBanka.ImeBan = txtIme.Text
    End Sub

    Private Sub txtZiro_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtZiro.Validated
        MojaBanka.Ziro = txtZiro.Text
    End Sub

    Private Sub txtZabel_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtZabel.Validated
        MojaBanka.Zabel = txtZabel.Text
    End Sub

    Private Sub txtDBr_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDBr.Validated
        MojaBanka.DDVBroj = txtDBr.Text
    End Sub

    Protected Overrides Function DefMeniLevo() As String()
        Return New String() {"a-pregpgr", "a-grupi", "a-pregpgr", "h-F8p", "h-F11", "h-F12"}
    End Function
End Class

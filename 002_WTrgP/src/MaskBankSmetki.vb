''' <summary>
''' Edits one bank account record held by MojaBankSmetki. The constructor replaces txtSifra with a
''' Kluc tied to the object and the four navigation buttons. The DodeliOdObj event, and OdPocetok
''' after Odnovo, copy the object's fields into the text boxes. Each Validated handler writes one
''' box back to the object. txtSifra has no Validated handler in this form.
''' </summary>
Public Class MaskBankSmetki

    Private WithEvents MojaBankSmetki As WTrgP.BazaBankSmetki
    Private sPoraka As String = ""

    Public Sub New(ByVal LokObj As BazaBankSmetki, ByVal AktMoznost As String)
        MyBase.New(LokObj, AktMoznost)

        InitializeComponent()

        MojaBankSmetki = LokObj


        ' Created after InitializeComponent because it takes the navigation buttons that the call
        ' creates.
        txtSifra = New Kluc("BankSmetki", 1, MojaBankSmetki, True, cmdNazad, cmdNapred, cmdPrv, cmdPosleden)
    End Sub
    Protected Overrides Sub NacrtajEkran()

        GreskaProv.ContainerControl = Me

        OpstiPodatociForma("meni-podgr", 550, TekProm.fontTekNum, 9)
        SetirajParamForma(TekProm.TipoviMaski.Mala)


		NovGroup(grboxOsn)
        DodPole("m-sifra", 2, lblSifra, txtSifra)
        DodPole("m-banka", 30, lblBanka, txtBanka)
        DodPole("m-ziro", 30, lblSmetka, txtSmetka)
        DodPole("m-swift", 15, lblSwift, txtSwift)
        DodPole("p-iban", 30, lblIBAN, txtIBAN)
        ZavrsiGroup(624)

    End Sub

    Protected Overrides Sub DrugoLoad()
        ' Keeps the existing size but switches the Swift box to the numeric font family.
        txtSwift.Font = New Font(TekProm.fontTekNum, txtSwift.Font.Size)
        Me.ActiveControl = txtSifra
    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        Return 550
    End Function

    Protected Overrides Sub OdPocetok()
        MojaBankSmetki.Odnovo()
        MojaBankSmetki_DodeliOdObj()

        ' Focus moves to the key box only when it is both visible and enabled.
        If txtSifra.Visible And txtSifra.Enabled Then Me.ActiveControl = txtSifra
    End Sub

    Private Sub MojaBankSmetki_DodeliOdObj() Handles MojaBankSmetki.DodeliOdObj
        With MojaBankSmetki
            txtSifra.Text = .KojaSmetka
            txtBanka.Text = .Banka
            txtSmetka.Text = .Smetka
            txtSwift.Text = .Swift
            txtIBAN.Text = .IBAN
        End With
    End Sub

    Private Sub txtBanka_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtBanka.Validated
        MojaBankSmetki.Banka = txtBanka.Text
    End Sub

    Private Sub txtSmetka_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSmetka.Validated
        MojaBankSmetki.Smetka = txtSmetka.Text
    End Sub

    Private Sub txtSwift_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSwift.Validated
        MojaBankSmetki.Swift = txtSwift.Text
    End Sub

    Private Sub txtIBAN_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtIBAN.Validated
        ' Only the IBAN value is trimmed; the other fields are stored exactly as typed.
        MojaBankSmetki.IBAN = txtIBAN.Text.Trim
    End Sub

    Protected Overrides Function DefMeniLevo() As String()
        Return New String() {}
    End Function
End Class

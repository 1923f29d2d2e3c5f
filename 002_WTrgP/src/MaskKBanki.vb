' Edit screen built on MaskOpst for one BazaKBanki object, which the form keeps in MojBanki.
' NacrtajEkran lays out two groups: a customer code with a row number, then a bank code with two
' account fields. Each field writes its text into the object on Validated. The object's
' DodeliOdObj event copies stored values back into the fields, and OdPocetok also calls that
' handler directly after Odnovo. Both TugaSifra code fields are given length 6, the name label
' beside them and the shared ErrorProvider.
Partial Public Class MaskKBanki
    Inherits MaskOpst

    Private lblSifKom As New Label, lblImeKom As New Label
    Private lblSifBanka As New Label, lblBanka As New Label, lblImeBanka As New Label, _
            lblZiroSka As New Label, lblRbrBan As New Label, lblIBAN As New Label
    ''' <summary>
    ''' Shared by both TugaSifra fields and both StrTextBox fields; NacrtajEkran points it at this
    ''' form before any field is added.
    ''' </summary>
    Private GreskaProv As New ErrorProvider
    Private WithEvents txtSifKom As New TugaSifra("Komint", 6, lblImeKom, GreskaProv)
    Private WithEvents txtRbrBan As New NumTextBox(0)
    Private WithEvents txtSifBanka As New TugaSifra("Banki", 6, lblImeBanka, GreskaProv)
    Private WithEvents txtZiroSka As New StrTextBox(20, "", True, GreskaProv)
    Private WithEvents txtIBAN As New StrTextBox(20, "", True, GreskaProv)
    Private WithEvents MojBanki As BazaKBanki

    Private grboxOsn As New GroupBox, grboxDrPod As New GroupBox
    Private sPoraka As String = ""

    Public Sub New(ByVal LokObj As BazaKBanki, ByVal AktMoznost As String)
        MyBase.New(LokObj, AktMoznost)

        InitializeComponent()
        ' MojBanki is assigned only after the base constructor and InitializeComponent, so
        ' DodeliOdObj events start reaching this form from here on.
        MojBanki = LokObj
    End Sub

    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("meni-obj", 550, fontTekNum, 9)
        SetirajParamForma(TipoviMaski.Gusta)

        NovGroup(grboxOsn)
        DodPoleOpis("m-kupuvac", 6, lblSifKom, txtSifKom, lblImeKom, 30)
        DodPole("broj", 3, lblRbrBan, txtRbrBan)
        ZavrsiGroup(624)
        NovGroup(grboxDrPod)
        DodPoleOpis("m-banka", 6, lblBanka, txtSifBanka, lblImeBanka, 30)

        DodPole("m-ziro", 11, lblZiroSka, txtZiroSka)
        DodPole("p-iban", 15, lblIBAN, txtIBAN)
        ZavrsiGroup(624)

        ' Set after both groups are laid out, on the customer code and the bank code only.
        txtSifKom.DelOdKluc = True
        txtSifBanka.DelOdKluc = True
    End Sub

    Protected Overrides Sub DrugoLoad()
        ActiveControl = txtSifKom
    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        Return 600
    End Function

    Protected Overrides Sub OdPocetok()
        MojBanki.Odnovo()
        MoiKObj_DodeliOdObj()
        If txtSifKom.Visible And txtSifKom.Enabled Then ActiveControl = txtSifKom
    End Sub

    ''' <summary>
    ''' Only ZiroSka, Sifra_Ban and IBAN are copied back; the customer code and row number fields
    ''' keep whatever they already show.
    ''' </summary>
    Private Sub MoiKObj_DodeliOdObj() Handles MojBanki.DodeliOdObj
        With MojBanki
            txtZiroSka.Text = .ZiroSka
            txtSifBanka.Text = .Sifra_Ban
            txtIBAN.Text = .IBAN
        End With
    End Sub

    Private Sub txtSifKom_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifKom.Validated
        MojBanki.Sifra_Kup = txtSifKom.Text
    End Sub

    Private Sub txtSifBanka_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifBanka.Validated
        MojBanki.Sifra_Ban = txtSifBanka.Text
    End Sub

    Private Sub txtZiroSka_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtZiroSka.Validated
        MojBanki.ZiroSka = txtZiroSka.Text
    End Sub
    Private Sub txtRbrBan_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtRbrBan.Validated
        ' RbrBan and IBAN are trimmed before they are stored, while the other fields pass their
        ' text through unchanged.
        MojBanki.RbrBan = txtRbrBan.Text.Trim
    End Sub
    Private Sub txtIBAN_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtIBAN.Validated
        MojBanki.IBAN = txtIBAN.Text.Trim
    End Sub


    Protected Overrides Function DefMeniLevo() As String()
        Return New String() {"a-pregobj", "a-komint", "a-pregkomint", "a-kartkup", "a-kartdob", "h-F8p", "h-F11", "h-F12"}
    End Function
End Class

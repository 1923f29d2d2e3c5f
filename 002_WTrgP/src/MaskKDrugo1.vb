' Edit screen built on MaskOpst for one BazaKDrugo1 object, with a single group holding code,
' name, a one-character field and a price. The code field is a Kluc that the constructor creates
' only after the object is stored, handing it the object and the base form's four navigation
' buttons. Stored values reach the fields through the DodeliOdObj handler, and each edited field
' is written back on Validated. Konv converts the price in both directions.
Partial Public Class MaskKDrugo1
    Inherits MaskOpst

    Private GreskaProv As New ErrorProvider
    Private WithEvents txtIme As New StrTextBox(30, , , GreskaProv)
    Private lblSifra As New Label
    Private lblIme As New Label
    Private grboxOsn As New GroupBox
    Private lblKompr As New Label
    Private WithEvents txtKompr As New StrTextBox(1, "DN", True, Nothing)
    Private lblCena As New Label
    Private WithEvents txtCena As New NumTextBox
    Private WithEvents txtSifra As Kluc

    Private WithEvents MoiKDrugo1 As BazaKDrugo1

    Public Sub New(ByVal LokObj As BazaKDrugo1, ByVal AktMoznost As String)
        MyBase.New(LokObj, AktMoznost)

        InitializeComponent()
        MoiKDrugo1 = LokObj

        ' Must follow the MoiKDrugo1 assignment, because the Kluc receives the object itself. The
        ' 4 matches the width later passed to TekProm.SrediSifra.
        txtSifra = New Kluc("KDrugo1", 4, MoiKDrugo1, cmdNazad, cmdNapred, cmdPrv, cmdPosleden)
    End Sub


    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("meni-kdr1", 550, fontTekNum, 9)
        SetirajParamForma(TipoviMaski.Mala)
        NovGroup(grboxOsn)
        DodPole("Sifra", 5, lblSifra, txtSifra)
        DodPole("Ime", 30, lblIme, txtIme)
        DodPole("kompr-vo-izv", 2, lblKompr, txtKompr)
        ' These height changes come after DodPole, so they adjust the labels as DodPole left them.
        lblKompr.Height += 10
        DodPole("m-cena", 5, lblCena, txtCena)
        lblCena.Height += 10

        ' Na sekoja drzava ovoj podatok ne mora da se pocituva    19.09.06
        If TekParam.Drzava <> "SR" Then
            lblCena.Visible = False
            txtCena.Visible = False
        End If

        NadoluTek(1)
        ZavrsiGroup(624)
    End Sub

    Protected Overrides Sub DrugoLoad()
        ActiveControl = txtSifra
    End Sub

    Protected Overrides Sub OdPocetok()
        MoiKDrugo1.Odnovo()
        MoiKDrugo1_DodeliOdObj()
        If txtSifra.Visible And txtSifra.Enabled Then ActiveControl = txtSifra
    End Sub

    Private Sub MoiKDrugo1_DodeliOdObj() Handles MoiKDrugo1.DodeliOdObj
        With MoiKDrugo1
            ' Sifra is turned into a string and passed through SrediSifra with width 4 before
            ' display.
            txtSifra.Text = TekProm.SrediSifra(Convert.ToString(.Sifra), 4)
            txtIme.Text = .Ime
            txtKompr.Text = .Kompr
            txtCena.Text = Konv.ObjVoStr(.Cena)
        End With
    End Sub

    Private Sub txtIme_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtIme.Validated
        MoiKDrugo1.Ime = txtIme.Text
    End Sub

    Private Sub txtKompr_Validated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtKompr.Validated
        MoiKDrugo1.Kompr = txtKompr.Text
    End Sub
    Private Sub txtCena_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtCena.Validated
        ' Konv.TxtVoDec converts the typed text back into the decimal price, mirroring
        ' Konv.ObjVoStr in DodeliOdObj.
        MoiKDrugo1.Cena = Konv.TxtVoDec(txtCena.Text)
    End Sub


    Protected Overrides Function DefMeniLevo() As String()
        Return New String() {"a-komint"}
    End Function
End Class

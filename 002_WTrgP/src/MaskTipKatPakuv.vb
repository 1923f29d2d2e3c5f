''' <summary>
''' Edits a BazaTipKatPakuv object with three fields. Values are copied from the object into the
''' fields on DodeliOdObj and written back one field at a time in the Validated handlers. DrugoLoad
''' focuses the key field and preloads txtSifra_Pak with "2" and its description. The next
''' DodeliOdObj replaces that value with the object's own Sifra_Pak. CistPregled sends its request
''' to IzvMatic.PregTipKatPakuv with "G".
''' </summary>
Public Class MaskTipKatPakuv
    Inherits MaskOpst

    Private sPoraka As String = ""

    Private WithEvents MoiTipKatPakuv As BazaTipKatPakuv

    Sub New(ByVal LokObj As BazaTipKatPakuv, ByVal AktMoznost As String)
        MyBase.New(CType(LokObj, BazaOpstObj), AktMoznost)
        'This call is required by the Windows Form Designer.
        InitializeComponent()
        MoiTipKatPakuv = LokObj
        ' The key control takes a length argument of 3 here, against 4 in the card-type form.
        txtSifra = New Kluc("TipKatPakuv", 3, MoiTipKatPakuv, cmdNazad, cmdNapred, cmdPrv, cmdPosleden)
        'Add any initialization after the InitializeComponent() call
    End Sub

    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me

        OpstiPodatociForma("meni-tar", 550, TekProm.fontTekNum, 9)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)

        NovGroup(grboxOsn)
        DodPole("m-sifra", 3, lblSifra, txtSifra)
        DodPole("m-ime", 30, lblIme, txtIme)
        DodPoleOpis("m-tip", 4, lblSifra_Pak, txtSifra_Pak, lblOpis, 20)

        ZavrsiGroup(624)

    End Sub

    Protected Overrides Sub DrugoLoad()
        ActiveControl = txtSifra
        ' This default lasts only until DodeliOdObj copies the object's Sifra_Pak into the field.
        txtSifra_Pak.Text = "2"
        lblOpis.Text = resTek.GetStrRob("m-2paketi")

    End Sub

    Protected Overrides Sub OdPocetok()
        MoiTipKatPakuv.Odnovo()
        MoiTipKatPakuv_DodeliOdObj()
        If txtSifra.Visible And txtSifra.Enabled Then ActiveControl = txtSifra
    End Sub

    Private Sub MoiTipKatPakuv_DodeliOdObj() Handles MoiTipKatPakuv.DodeliOdObj
        With MoiTipKatPakuv
            txtSifra.Text = .Sifra_KatPak
            txtIme.Text = .ImeKatPak
            txtSifra_Pak.Text = Convert.ToString(.Sifra_Pak)
        End With
    End Sub

    Private Sub txtIme_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtIme.Validated
        ' Leading and trailing whitespace is removed before the name is stored.
        MoiTipKatPakuv.ImeKatPak = txtIme.Text.Trim().Trim()
    End Sub

    Private Sub txtSifra_Pak_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifra_Pak.Validated
        ' The text is trimmed, then converted with Konv.ObjVoInt before it is assigned to the
        ' numeric Sifra_Pak.
        MoiTipKatPakuv.Sifra_Pak = Konv.ObjVoInt(txtSifra_Pak.Text.Trim())
    End Sub

    Protected Overrides Function DefMeniLevo() As String()
        ' The upper bound is 2, so the array has three slots, one for each key below.
        Dim stavki(2) As String
        stavki(0) = "a-pregtar" : stavki(1) = "a-katart"
        stavki(2) = "a-pregart"

        DefMeniLevo = stavki
    End Function

    Protected Overrides Sub CistPregled()
        IzvMatic.PregTipKatPakuv("G")
    End Sub
End Class

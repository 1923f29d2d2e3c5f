''' <summary>
''' Edits a BazaTipKomint object through three fields: code, name and alternate name. DodeliOdObj
''' copies the object's values into the fields, and the Validated handlers write name changes back.
''' OdPocetok resets the object and then redisplays it. The form reports a fixed height through
''' TocnaVisina. Its side menu holds two empty keys.
''' </summary>
Public Class MaskTipKomint
    Inherits MaskOpst

    Private WithEvents MojTipKomint As BazaTipKomint

    Sub New(ByVal LokObj As BazaTipKomint, ByVal AktMoznost As String)
        ' LokObj goes to the base class directly, without the CType used in the sibling forms.
        MyBase.New(LokObj, AktMoznost)
        'This call is required by the Windows Form Designer.
        InitializeComponent()
        MojTipKomint = LokObj
        ' The key control has to be created after InitializeComponent, because it takes the
        ' designer's navigation buttons.
        txtSifra = New Kluc("TipKomint", 3, MojTipKomint, cmdNazad, cmdNapred, cmdPrv, cmdPosleden)
        'Add any initialization after the InitializeComponent() call
    End Sub

    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me

        OpstiPodatociForma("meni-podgr", 550, TekProm.fontTekNum, 9)
        SetirajParamForma(TekProm.TipoviMaski.Mala)

        NovGroup(grboxOsn)
        DodPole("m-kanalprod", 3, lblSifra, txtSifra)
        DodPole("m-opis", 35, lblIme, txtIme)
        DodPole("p-alt_ime", 35, lblAltIme, txtAltIme)

        ZavrsiGroup(624)

    End Sub

    Protected Overrides Sub DrugoLoad()
        ' Only the font family changes to TekProm.fontTekNum. The size is taken from the control's
        ' current font.
        txtAltIme.Font = New Font(TekProm.fontTekNum, txtAltIme.Font.Size)
        ActiveControl = txtSifra

    End Sub

    ''' <summary>
    ''' Returns the constant 550 no matter which fields were laid out.
    ''' </summary>
    Protected Overrides Function TocnaVisina() As Integer
        Return 550
    End Function

    Protected Overrides Sub OdPocetok()
        MojTipKomint.Odnovo()
        MojTipKomint_DodeliOdObj()
        If txtSifra.Visible And txtSifra.Enabled Then ActiveControl = txtSifra

    End Sub

    Private Sub MojTipKomint_DodeliOdObj() Handles MojTipKomint.DodeliOdObj
        With MojTipKomint
            txtSifra.Text = .Sifra_Tip
            txtIme.Text = .Ime_Tip
            txtAltIme.Text = .Alt_Ime_Tip
        End With

    End Sub

    Private Sub txtIme_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtIme.Validated
        MojTipKomint.Ime_Tip = txtIme.Text
    End Sub
    Private Sub txtAltIme_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtAltIme.Validated
        MojTipKomint.Alt_Ime_Tip = txtAltIme.Text
    End Sub


    Protected Overrides Function DefMeniLevo() As String()
        ' Both entries are empty strings, so DefMeniLevo returns two empty keys.
        Dim stavki(1) As String
        stavki(0) = "" : stavki(1) = ""
        DefMeniLevo = stavki
    End Function

End Class

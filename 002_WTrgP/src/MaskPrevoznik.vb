''' <summary>
''' A MaskOpst form for editing one BazaPrevoznik object, with data moving both ways between the
''' object and the text boxes. The constructor binds the object and replaces the code box with a
''' Kluc tied to the object and the four navigation buttons. NacrtajEkran lays out the fields in two
''' groups. When the object raises DodeliOdObj, each property is copied into its box. When a box
''' passes validation, its handler writes the text back to the matching property. OdPocetok calls
''' Odnovo on the object and then runs the fill handler directly, so the screen is refilled without
''' waiting for the event.
''' </summary>
Public Class MaskPrevoznik
    Inherits WTrgP.MaskOpst

    ''' <summary>
    ''' WithEvents is what lets MojPrevoznik_DodeliOdObj use its Handles clause. It holds the same
    ''' LokObj that the base constructor receives.
    ''' </summary>
    Private WithEvents MojPrevoznik As BazaPrevoznik
    Private sPoraka As String = ""

    Public Sub New(ByVal LokObj As BazaPrevoznik, ByVal AktMoznost As String)
        MyBase.New(LokObj, AktMoznost)
        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        MojPrevoznik = LokObj
        ' This must come after both InitializeComponent and the MojPrevoznik assignment. Earlier,
        ' the designer would overwrite the Kluc, or Kluc would receive Nothing instead of the
        ' record object.
        txtSifra = New Kluc("Prevoznik", 6, MojPrevoznik, cmdNazad, cmdNapred, cmdPrv, cmdPosleden)
    End Sub

    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = CType(Me, ContainerControl)
        OpstiPodatociForma("meni-podgr", 550, TekProm.fontTekNum, 9)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)
        NovGroup(grboxOsn)
        ' The Kluc built in the constructor, not the designer's box, is the control placed here.
        ' Its width of 6 matches the 6 given to Kluc.
        DodPole("Sifra", 6, lblSifra, txtSifra)
        DodPole("Ime", 30, lblIme, txtIme)
        DodPole("m-adresa", 30, lblAdresa, txtAdresa)
        DodPole("m-mesto", 15, lblSMesto, txtSMesto)
        DodPole("m-posta", 10, lblPosta, txtPosta)
        DodPole("m-tel", 15, lblTelefon, txtTelefon)
        DodPoleOpis("m-komint", 6, lblSifra_Kup, txtSifra_Kup, lblImeKup, 10)
        ZavrsiGroup(624)
        NovGroup(grboxDr)
        DodPoleOpis("m-kto", 7, lblKto, txtKto, lblImeKto, 30)
        DodPoleOpis("m-SifNal", 3, lblSifNal, txtSifNal, lblImeNal, 30)
        DodPoleOpis("m-SifOE", 3, lblSifOE, txtSifOE, lblImeOE, 30)
        DodPole("mp-voziloreg", 15, lblVozilo, txtVozilo)
        DodPole("regist", 15, lblRegistracija, txtRegistracija)
        DodPole("m-opis", 35, lblOpis, txtOpis)
        DodPole("vid-vozilo", 15, lblVidVozilo, txtVidVozilo)
        DodPole("broj", 15, lblIdentif_Br, txtIdentif_br)
        NadoluTekMe(1.0F)
        ZavrsiGroup(624)
    End Sub
    Protected Overrides Sub DrugoLoad()
        Me.ActiveControl = txtSifra
        ' The box accepts up to 100 characters. txtOpis_Validated trims the text before storing
        ' it, so leading and trailing spaces are never saved.
        txtOpis.MaxLength = 100
    End Sub
    ''' <summary>
    ''' This matches the 550 passed to OpstiPodatociForma in NacrtajEkran.
    ''' </summary>
    Protected Overrides Function TocnaVisina() As Integer
        Return 550
    End Function
    Protected Overrides Sub OdPocetok()
        MojPrevoznik.Odnovo()
        MojPrevoznik_DodeliOdObj()
        ' Focus moves to the code box only when it is both visible and enabled. Otherwise the
        ' current ActiveControl is left as it is.
        If txtSifra.Visible And txtSifra.Enabled Then Me.ActiveControl = txtSifra
    End Sub

#Region "destruktori"
    ''' <summary>
    ''' This also runs directly from OdPocetok. Only VidVozilo and IdentifBr are trimmed on display;
    ''' every other property is shown exactly as stored.
    ''' </summary>
    Private Sub MojPrevoznik_DodeliOdObj() Handles MojPrevoznik.DodeliOdObj
        With MojPrevoznik
            txtSifra.Text = .SifPrev
            txtIme.Text = .ImePrev
            txtAdresa.Text = .Adresa
            txtSMesto.Text = .SMesto
            txtPosta.Text = .Posta
            txtTelefon.Text = .Telefon
            txtSifra_Kup.Text = .Sifra_Kup
            txtKto.Text = .Kto
            txtSifNal.Text = .Sifra_Nal
            txtSifOE.Text = .Sifra_OE
            txtVozilo.Text = .Vozilo
            txtRegistracija.Text = .Registracija
            txtOpis.Text = .Opis
            txtVidVozilo.Text = .VidVozilo.Trim
            txtIdentif_br.Text = .IdentifBr.Trim
        End With
    End Sub

    '_____BazaPrevoznik________
    Private Sub txtIme_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtIme.Validated
        ' Validated fires only after Validating succeeds, so the object receives only text that
        ' passed validation. Fields in this region are stored untrimmed.
        MojPrevoznik.ImePrev = txtIme.Text
    End Sub
    Private Sub txtAdresa_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtAdresa.Validated
        MojPrevoznik.Adresa = txtAdresa.Text
    End Sub
    Private Sub txtSMesto_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSMesto.Validated
        MojPrevoznik.SMesto = txtSMesto.Text
    End Sub
    Private Sub txtPosta_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPosta.Validated
        MojPrevoznik.Posta = txtPosta.Text
    End Sub
    Private Sub txtTelefon_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtTelefon.Validated
        MojPrevoznik.Telefon = txtTelefon.Text
    End Sub
    Private Sub txtSifra_Kup_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifra_Kup.Validated
        MojPrevoznik.Sifra_Kup = txtSifra_Kup.Text
    End Sub
    Protected Overrides Function DefMeniLevo() As String()
        Return New String() {"a-pregpgr", "a-grupi", "a-pregpgr", "h-F8p", "h-F11", "h-F12"}
    End Function
#End Region
#Region "destruktori_Dr"
    Private Sub txtSifOE_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifOE.Validated
        MojPrevoznik.Sifra_OE = txtSifOE.Text
    End Sub
    Private Sub txtKto_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtKto.Validated
        MojPrevoznik.Kto = txtKto.Text
    End Sub
    Private Sub txtSifNal_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifNal.Validated
        MojPrevoznik.Sifra_Nal = txtSifNal.Text
    End Sub
    Private Sub txtVozilo_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtVozilo.Validated
        ' Fields in this region are trimmed before storing. For example, " AB 123 " is saved as
        ' "AB 123".
        MojPrevoznik.Vozilo = txtVozilo.Text.Trim()
    End Sub
    Private Sub txtRegistracija_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtRegistracija.Validated
        MojPrevoznik.Registracija = txtRegistracija.Text.Trim()
    End Sub
    Private Sub txtOpis_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOpis.Validated
        MojPrevoznik.Opis = txtOpis.Text.Trim()
    End Sub
    Private Sub txtVidVozilo_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtVidVozilo.Validated
        MojPrevoznik.VidVozilo = txtVidVozilo.Text.Trim()
    End Sub
    Private Sub txtIdentif_Br_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtIdentif_br.Validated
        MojPrevoznik.IdentifBr = txtIdentif_br.Text.Trim()
    End Sub
#End Region

End Class

' Edit screen for a BazaNadvKor object. It has a user name as key, a linked customer code, a
' password with confirmation, and an active flag with a from/to date range. The constructor binds
' the object and builds txtSifra as the key control with the navigation buttons. NacrtajEkran
' arranges the fields in two groups. The DodeliOdObj handler copies the object into the controls,
' and each Validated handler writes one control back, so the object changes only for fields the
' user leaves.
Option Explicit On 
Option Strict On

Public Class MaskNadvKor

    Private WithEvents MoiNadvKor As BazaNadvKor

    Dim sPoraka As String = ""

    Public Sub New(ByVal LokObj As BazaNadvKor, ByVal AktMoznost As String)
        MyBase.New(LokObj, AktMoznost)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        MoiNadvKor = LokObj

        'sifra
        txtSifra = New Kluc("NadvKor", 15, MoiNadvKor, cmdNazad, cmdNapred, cmdPrv, cmdPosleden)
    End Sub

    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("meni-marketi", 550, TekProm.fontTekNum, 9)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)

        NovGroup(grboxOsn)
        DodPole("p-korisnik", 15, lblImeKor, txtSifra)

        DodPole("m-komint", 6, lblSifra_Kup, txtSifra_Kup, lblImeKup, " ")
        DodPole("m-lozinka", 15, lblLozinka, txtLozinka)
        DodPole("m-potv_loz", 15, lblLozinka1, txtLozinka1)
        ZavrsiGroup(624)

        NovGroup(grboxAktiven)
        DodPole("m-aktiven", 2, lblAktiven, txtAktiven)
        DodPole("p-od_do", 8, lblAktiven_Od, txtAktiven_Od)
        DodPole("prazen", 8, lblAktiven_Do, txtAktiven_Do)
        NadoluTekMe(0.1F)
        ZavrsiGroup(624)
    End Sub

    Protected Overrides Sub DrugoLoad()
        Me.ActiveControl = txtSifra
        ' Both password boxes show asterisks instead of the typed characters.
        txtLozinka.PasswordChar = CChar("*")
        txtLozinka1.PasswordChar = CChar("*")
    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        Return 500
    End Function

    Protected Overrides Sub OdPocetok()
        MoiNadvKor.Odnovo()
        MoiNadvKor_DodeliOdObj()
        If txtSifra.Visible And txtSifra.Enabled Then Me.ActiveControl = txtSifra
    End Sub

    Private Sub MoiNadvKor_DodeliOdObj() Handles MoiNadvKor.DodeliOdObj
        With MoiNadvKor
            txtSifra.Text = .Imekor
            txtSifra_Kup.Text = .Sifra_Kup
            ' The password boxes are emptied every time the object is loaded, so a stored password
            ' is never shown. Lozinka and Lozinka1 are set only through their Validated handlers.
            txtLozinka.Text = ""
            txtLozinka1.Text = ""
            txtAktiven.Text = .Aktiven
            ' A date at or below DateTime.MinValue, or at or above DateTime.MaxValue, is shown as
            ' today. For example, an Aktiven_od equal to DateTime.MinValue puts today's date in
            ' the control, while any other value is shown as it is.
            txtAktiven_Od.Value = CDate(IIf(.Aktiven_od <= DateTime.MinValue Or .Aktiven_od >= DateTime.MaxValue, DateTime.Today, Convert.ToDateTime(.Aktiven_od)))
            txtAktiven_Do.Value = CDate(IIf(.Aktiven_do <= DateTime.MinValue Or .Aktiven_do >= DateTime.MaxValue, DateTime.Today, Convert.ToDateTime(.Aktiven_do)))
        End With
    End Sub

    Private Sub txtLozinka_Validated(ByVal sender As Object, ByVal e As EventArgs) Handles txtLozinka.Validated
        MoiNadvKor.Lozinka = txtLozinka.Text
    End Sub
    Private Sub txtLozinka1_Validated(ByVal sender As Object, ByVal e As EventArgs) Handles txtLozinka1.Validated
        MoiNadvKor.Lozinka1 = txtLozinka1.Text
    End Sub
    Private Sub txtAktiven_Validated(ByVal sender As Object, ByVal e As EventArgs) Handles txtAktiven.Validated
        MoiNadvKor.Aktiven = txtAktiven.Text
    End Sub

    Private Sub txtSifra_Kup_Validated(ByVal sender As Object, ByVal e As EventArgs) Handles txtSifra_Kup.Validated
        MoiNadvKor.Sifra_Kup = txtSifra_Kup.Text
    End Sub

    Private Sub txtAktiven_Od_Validated(ByVal sender As Object, ByVal e As EventArgs) Handles txtAktiven_Od.Validated
        ' Only the date part is stored, and the time of day from the control is dropped.
        MoiNadvKor.Aktiven_od = txtAktiven_Od.Value.Date
    End Sub
    Private Sub txtAktiven_Do_Validated(ByVal sender As Object, ByVal e As EventArgs) Handles txtAktiven_Do.Validated
        MoiNadvKor.Aktiven_do = txtAktiven_Do.Value.Date
    End Sub

    Protected Overrides Function DefMeniLevo() As String()

    End Function

End Class

' Edits a credit status record in a BazaKreditStatus object through a key box, a name and a
' one-character closed flag. The key box is a Kluc bound to the object and to the four navigation
' buttons, while the name and flag write back through their own Validated handlers. DodeliOdObj
' copies the object into all three fields, and OdPocetok resets the object and then repaints them.
Option Strict On
Public Class MaskKreditStatus
    Inherits MaskOpst

    Public Sub New(ByVal LokObj As BazaKreditStatus, ByVal AktMoznost As String)
        MyBase.New(LokObj, AktMoznost)

        'This call is required by the Windows Form Designer.
        InitializeComponent()


        'Add any initialization after the InitializeComponent() call


        MojStatusKredit = LokObj ' ovoj treba da ostane

        ' The Kluc gets MojStatusKredit as an argument, so it must be built after that assignment;
        ' built earlier, it would get Nothing.
        txtSifra = New Kluc("KreditStatus", 2, MojStatusKredit, cmdNazad, cmdNapred, cmdPrv, cmdPosleden)

    End Sub

#Region "                   Kontroli"

    'Zapocetok na sekcija
    Private GreskaProv As New System.Windows.Forms.ErrorProvider

    'Deklaracii kontroli
    Private WithEvents txtSifra As Kluc

    Private lblSifra As New System.Windows.Forms.Label

    Private lblIme As New System.Windows.Forms.Label
    Private lblDaliZatvoren As New System.Windows.Forms.Label

    Private WithEvents txtIme As New StrTextBox(30, "", False, GreskaProv)

    Private WithEvents txtDaliZatvoren As New StrTextBox(1, "DN", False, GreskaProv)


    Private grboxOsn As New System.Windows.Forms.GroupBox


#End Region

#Region "                      Konekcija so Biznis Objekt"

    Private WithEvents MojStatusKredit As BazaKreditStatus

#End Region

#Region "                  Iscrtaj Ekran  "


    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me


        Me.OpstiPodatociForma("", 550, TekProm.fontTekNum, 9)
        Me.SetirajParamForma(TekProm.TipoviMaski.Mala)

        '******** Kontroli *********

        Me.NovGroup(Me.grboxOsn)

        Me.DodPole("m-sifstat", 3, lblSifra, Me.txtSifra)

        Me.DodPole("m-imestat", 30, lblIme, Me.txtIme)

        Me.DodPole("m-zatvotv", 2, lblDaliZatvoren, Me.txtDaliZatvoren)

        Me.ZavrsiGroup(624)

    End Sub


    Protected Overrides Sub DrugoLoad()
        ' Focus moves to the key box only when it is both enabled and visible.
        If Me.txtSifra.Enabled And Me.txtSifra.Visible Then
            Me.ActiveControl = Me.txtSifra
        End If
    End Sub

#End Region

#Region "                         Na pocetok "

    Protected Overrides Sub OdPocetok()
        MojStatusKredit.Odnovo()
        ' The handler is called directly, so the fields show the reset object even if no event is
        ' raised.
        MojStatusKredit_DodeliOdObj()

        If Me.txtSifra.Visible And Me.txtSifra.Enabled Then
            Me.ActiveControl = Me.txtSifra
        End If

    End Sub


    Private Sub MojStatusKredit_DodeliOdObj() Handles MojStatusKredit.DodeliOdObj
        With MojStatusKredit
            ' Status_Kredit is shown through ToString; this form has no Validated handler for
            ' txtSifra, and the Kluc holds the object itself.
            txtSifra.Text = .Status_Kredit.ToString
            txtIme.Text = .ImeStatusKredit
            txtDaliZatvoren.Text = .DaliZatvoren
        End With
    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        Return 350
    End Function

#End Region

#Region " Validating"

    Private Sub txtIme_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtIme.Validated
        MojStatusKredit.ImeStatusKredit = txtIme.Text
    End Sub

    Private Sub txtdalizatvoren_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDaliZatvoren.Validated
        ' The flag text is stored as typed, with no conversion.
        MojStatusKredit.DaliZatvoren = txtDaliZatvoren.Text
    End Sub

#End Region

#Region " Cisti Pregled"
    Protected Overrides Sub CistPregled()
        IzvEdnost.PregKreditStatus("G")
    End Sub
#End Region

    Protected Overrides Function DefMeniLevo() As String()

    End Function
End Class

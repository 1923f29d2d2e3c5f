''' <summary>
''' Edits one BazaCRRKodovi record through a code field and three text fields for name, type and
''' level, built inside one group box. Record values reach the screen through
''' MojCRRKodovi_DodeliOdObj, which runs on the record's DodeliOdObj event and is also called
''' directly by OdPocetok after the record is reset. Each of the three text fields writes its text
''' back into the record once it passes validation. The code field has no Validated handler here, so
''' this form never writes the code back itself.
''' </summary>
Public Class MaskCRRKodovi
    Inherits MaskOpst


    Dim GreskaProv As New System.Windows.Forms.ErrorProvider
    Dim lblSifra As New System.Windows.Forms.Label
    Dim lblIme As New System.Windows.Forms.Label
    Dim lblTip As New System.Windows.Forms.Label
    Dim lblNivo As New System.Windows.Forms.Label
    Dim WithEvents txtIme As New StrTextBox(30, "", False, GreskaProv)
    Dim WithEvents txtTip As New StrTextBox(10, "", True, GreskaProv)
    Dim WithEvents txtNivo As New StrTextBox(10, "", True, GreskaProv)
    Dim WithEvents MojCRRKodovi As BazaCRRKodovi
    Dim WithEvents txtSifra As Kluc
    Dim grboxOsn As New GroupBox

    Public Sub New(ByVal LokObj As BazaCRRKodovi, _
                    ByVal AktMoznost As String)
        MyBase.New(LokObj, AktMoznost)
        'This call is required by the Windows Form Designer.
        InitializeComponent()
        'Add any initialization after the InitializeComponent() call
        MojCRRKodovi = LokObj
        ' Built here and not at its declaration because it needs the record object and the base
        ' form's four navigation buttons, which exist only after MyBase.New and
        ' InitializeComponent have run.
        txtSifra = New Kluc("CRRKodovi", 6, MojCRRKodovi, cmdNazad, cmdNapred, cmdPrv, cmdPosleden)

    End Sub

    Protected Overrides Sub NacrtajEkran()
        'Dodadeno za error provider
        GreskaProv.ContainerControl = Me
        'Operacii za osnovnata forma
        OpstiPodatociForma("", 550, TekProm.fontTekNum, 9)
        SetirajParamForma(TekProm.TipoviMaski.Sredna)


        'Operacii za osnovniot GroupBox
        NovGroup(grboxOsn)
        DodPole("m-sifcrr", 6, lblSifra, txtSifra)
        DodPole("m-imecrr", 20, lblIme, txtIme)
        DodPole("m-tipcrr", 10, lblTip, txtTip)
        DodPole("m-nivocrr", 10, lblNivo, txtNivo)

        ZavrsiGroup(624)

    End Sub
    Protected Overrides Sub DrugoLoad()
        'Postavuvam da MI go fokusira prviot kopce(ova pred ErrorProo
        'zatoa sto predhodno go setira naredniot kopce)
        Me.ActiveControl = txtSifra
    End Sub
    Protected Overrides Function TocnaVisina() As Integer
        ' Fixed height of 300 for this form.
        TocnaVisina = 300
    End Function

    Protected Overrides Sub OdPocetok()
        ' The record is reset first and then copied to the screen through the same handler the
        ' DodeliOdObj event uses, so the fields show the reset values.
        MojCRRKodovi.Odnovo()
        MojCRRKodovi_DodeliOdObj()
        ' Focus moves to the code field only when it is both visible and enabled.
        If txtSifra.Visible And txtSifra.Enabled Then Me.ActiveControl = txtSifra
    End Sub

    Private Sub MojCRRKodovi_DodeliOdObj() Handles MojCRRKodovi.DodeliOdObj
        With MojCRRKodovi
            txtSifra.Text = .SifCrr
            txtIme.Text = .ImeCrr
            txtTip.Text = .Tip_Crr
            txtNivo.Text = .Nivo_Crr
        End With
    End Sub
    ''' <summary>
    ''' Validated fires only after validation succeeds, so a field that fails validation leaves the
    ''' record's previous value unchanged.
    ''' </summary>
    Private Sub txtIme_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtIme.Validated
        MojCRRKodovi.ImeCrr = txtIme.Text
    End Sub
    Private Sub txtTip_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtTip.Validated
        MojCRRKodovi.Tip_Crr = txtTip.Text
    End Sub

    Private Sub txtNivo_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtNivo.Validated
        MojCRRKodovi.Nivo_Crr = txtNivo.Text
    End Sub


    Protected Overrides Sub CistPregled()
        ' Overview report for these codes, always called with "G" and two empty strings.
        IzvMatic.PregCrrKodovi("G", "", "")
    End Sub
End Class

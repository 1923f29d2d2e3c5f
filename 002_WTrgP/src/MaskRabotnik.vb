' Shows and edits one worker record held in a BazaRabotnik object, on top of the shared MaskOpst
' form behaviour. Data flows both ways. When the object raises DodeliOdObj, its values are copied
' into the text boxes. When each editable box is validated, its text is written back to the
' matching property. Which fields appear depends on the TekParam flags RabPovMoz and Zemjod,
' checked each time the screen is laid out.
Option Strict On
Option Explicit On 

Public Class MaskRabotnik
    Inherits WTrgP.MaskOpst
#Region "Deklaracii"
    Private WithEvents MoiRabotnik As BazaRabotnik
#End Region


    Public Sub New(ByVal LokObj As BazaRabotnik, ByVal AktMoznost As String)
        MyBase.New(LokObj, AktMoznost)
        ' The error provider must exist before txtIme, because txtIme is built with it for its own
        ' validation.
        GreskaProv = New Windows.Forms.ErrorProvider
        lblSifra = New System.Windows.Forms.Label
        lblIme = New System.Windows.Forms.Label
        lblDodIme = New System.Windows.Forms.Label
        txtIme = New StrTextBox(30, "", False, GreskaProv)
        grboxOsn = New System.Windows.Forms.GroupBox
        lblTelefon = New System.Windows.Forms.Label
        txtTelefon = New WTrgP.OpstTextBox
        lblAdresa = New System.Windows.Forms.Label
        txtAdresa = New StrTextBox(30, "", True, Nothing)
        lblTelefon_Mob = New System.Windows.Forms.Label
        txtTelefon_Mob = New StrTextBox(20, "", True, Nothing)
        lblEmail_Adr = New System.Windows.Forms.Label
        txtemail_adr = New StrTextBox(30, "", True, Nothing)
        lblRabMesto = New System.Windows.Forms.Label
        txtRabMesto = New StrTextBox(15, "", True, Nothing)
        lblOrgEd = New System.Windows.Forms.Label
        lblImeOrgEd = New System.Windows.Forms.Label
        txtOrgEd = New OpstTextbox
        InitializeComponent()
        MoiRabotnik = LokObj
        ' The key box is built only after MoiRabotnik is set, so it receives the live record
        ' object and the four navigation buttons rather than Nothing.
        txtSifra = New Kluc("Rabotnik", 4, MoiRabotnik, cmdNazad, cmdNapred, cmdPrv, cmdPosleden)
    End Sub

#Region "Nacrtaj"
    Protected Overrides Sub NacrtajEkran()
        ' Binding the error provider to this form lets its error icons appear on this form's
        ' controls.
        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("meni-rab", 550, "Tahoma", 9)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)

        NovGroup(grboxOsn)
        DodPole("m-sifrab", 4, lblSifra, txtSifra)
        DodPole("m-imerab", 38, lblIme, txtIme)
        NadoluTek(1.0)

        ' Address, mobile phone, work place and e-mail are laid out only when RabPovMoz is "D".
        ' Otherwise those boxes stay off the layout, though they are still filled from the record.
        If TekParam.RabPovMoz = "D" Then
            DodPole("m-adresa", 22, lblAdresa, txtAdresa)
        End If

        DodPole("p-telefon", 20, lblTelefon, txtTelefon)
        If TekParam.RabPovMoz = "D" Then
            DodPole("m-telmob", 20, lblTelefon_Mob, txtTelefon_Mob)
            DodPole("m-rabmesto", 15, lblRabMesto, txtRabMesto)
            DodPole("m-email", 25, lblEmail_Adr, txtemail_adr)
        End If

        ' With Zemjod set to "D", the organisational unit code, its name label and the work place
        ' are shown as disabled, read-only fields.
        If TekParam.Zemjod = "D" Then
            DodPoleOpis("p-OE", 5, lblOrgEd, txtOrgEd, lblImeOrgEd, 20)
            txtOrgEd.Enabled = False
            DodPole("m-rabmesto", 15, lblRabMesto, txtRabMesto)
            txtRabMesto.Enabled = False
        End If

        ZavrsiGroup(624)
    End Sub

    Protected Overrides Sub DrugoLoad()
        Me.ActiveControl = txtSifra
    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        Return 340
    End Function

#End Region
#Region "Algoritmi"

    ''' <summary>
    ''' Resets the record first and then copies it into the controls. This leaves the form showing
    ''' the reset state, not leftover text.
    ''' </summary>
    Protected Overrides Sub OdPocetok()
        MoiRabotnik.Odnovo()
        MoiRabotnik_DodeliOdObj()
        ' Focus moves to the key box only when it can take input. Setting ActiveControl on a
        ' hidden or disabled box would fail or have no effect.
        If txtSifra.Visible And txtSifra.Enabled Then Me.ActiveControl = txtSifra
        lblImeOrgEd.Text = ""
    End Sub

    ''' <summary>
    ''' Raised by the record object and also called directly from OdPocetok. The organisational unit
    ''' is filled only when Zemjod is "D". That box has no Validated handler here, so it is never
    ''' written back.
    ''' </summary>
    Private Sub MoiRabotnik_DodeliOdObj() Handles MoiRabotnik.DodeliOdObj
        With MoiRabotnik
            txtSifra.Text = .Sifra_Rab
            txtIme.Text = .ImeRab
            txtTelefon.Text = .Telefon
            txtAdresa.Text = .Adresa
            txtRabMesto.Text = .RabMesto
            txtTelefon_Mob.Text = .Telefon_Mob
            txtemail_adr.Text = .email_Adr
            If TekParam.Zemjod = "D" Then
                txtOrgEd.Text = .Sifra_Oe
                ' The name is only looked up for a non-empty code; an empty code clears the label.
                If .Sifra_Oe <> "" Then lblImeOrgEd.Text = BazaOrgEd.ImeDaj(.Sifra_Oe) Else lblImeOrgEd.Text = ""
            End If
        End With
    End Sub

    ''' <summary>
    ''' Each Validated handler copies one box back to the record. A value reaches the object only
    ''' once focus leaves its box and validation succeeds.
    ''' </summary>
    Private Sub txtIme_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtIme.Validated
        MoiRabotnik.ImeRab = txtIme.Text
    End Sub

    Private Sub txtTelefon_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtTelefon.Validated
        MoiRabotnik.Telefon = txtTelefon.Text
    End Sub

    Private Sub txtAdresa_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtAdresa.Validated
        MoiRabotnik.Adresa = txtAdresa.Text
    End Sub

    Private Sub txtRabMesto_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtRabMesto.Validated
        MoiRabotnik.RabMesto = txtRabMesto.Text
    End Sub

    Private Sub txtTelefon_Mob_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtTelefon_Mob.Validated
        MoiRabotnik.Telefon_Mob = txtTelefon_Mob.Text
    End Sub

    Private Sub txtemail_adr_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtemail_adr.Validated
        MoiRabotnik.email_Adr = txtemail_adr.Text
    End Sub

#End Region
End Class

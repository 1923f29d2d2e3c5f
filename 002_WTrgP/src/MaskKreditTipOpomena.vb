' Edits a credit reminder-type record in a BazaKreditTipOpomena object. The reminder form looks up
' the same code list under "KreditTipOpomena". A Kluc key box, bound to the object and the
' navigation buttons, carries the code, and only the name writes back through a Validated handler.
' DodeliOdObj copies both fields from the object, and OdPocetok resets the object and then
' repaints them.
Option Strict On



Public Class MaskKreditTipOpomena
    Inherits MaskOpst

    Public Sub New(ByVal LokObj As BazaKreditTipOpomena, ByVal AktMoznost As String)
        MyBase.New(LokObj, AktMoznost)

        'This call is required by the Windows Form Designer.
        InitializeComponent()


        'Add any initialization after the InitializeComponent() call


        MojKreditTipOpomena = LokObj ' ovoj treba da ostane
        ' The Kluc gets MojKreditTipOpomena as an argument, so it is built only after that
        ' assignment; before it, the field is Nothing.
        txtSifra = New Kluc("KreditTipOpomena", 2, MojKreditTipOpomena, cmdNazad, cmdNapred, cmdPrv, cmdPosleden)

    End Sub

#Region "         Konekcija so Biznis sloj"
    Private WithEvents MojKreditTipOpomena As BazaKreditTipOpomena
#End Region

#Region "                      Kontroli"

    'Zapocetok na sekcija
    Private GreskaProv As New System.Windows.Forms.ErrorProvider

    'Deklaracii kontroli
    Private WithEvents txtSifra As Kluc
    Private lblSifra As New System.Windows.Forms.Label

    Private lblIme As New System.Windows.Forms.Label
    Private WithEvents txtIme As New StrTextBox(30, "", False, GreskaProv)


    Private grboxOsn As New System.Windows.Forms.GroupBox

#End Region

#Region "                  Iscrtaj Ekran  "


    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me


        Me.OpstiPodatociForma("", 550, TekProm.fontTekNum, 9)
        Me.SetirajParamForma(TekProm.TipoviMaski.Mala)

        '******** Kontroli *********

        Me.NovGroup(Me.grboxOsn)

        Me.DodPole("m-tipopomena", 3, lblSifra, Me.txtSifra)

        Me.DodPole("m-imetipopomena", 30, lblIme, Me.txtIme)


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
        MojKreditTipOpomena.Odnovo()
        ' The handler is called directly after Odnovo, so the fields show the reset object.
        MojKreditTipOpomena_DodeliOdObj()

        If Me.txtSifra.Visible And Me.txtSifra.Enabled Then
            Me.ActiveControl = Me.txtSifra
        End If

    End Sub


    Private Sub MojKreditTipOpomena_DodeliOdObj() Handles MojKreditTipOpomena.DodeliOdObj
        With MojKreditTipOpomena
            ' Tip_Opomena is shown through ToString; the key box has no Validated handler in this
            ' form.
            txtSifra.Text = .Tip_Opomena.ToString
            txtIme.Text = .ImeTipOpomena
        End With
    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        Return 350
    End Function

#End Region

#Region " Validating"

    Private Sub txtIme_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtIme.Validated
        ' The name text goes to the object as typed, with no conversion.
        MojKreditTipOpomena.ImeTipOpomena = txtIme.Text
    End Sub

#End Region

#Region " Cisti Pregled"
    Protected Overrides Sub CistPregled()
        IzvEdnost.PregKreditTipOpomena("G")
    End Sub
#End Region


    Protected Overrides Function DefMeniLevo() As String()

    End Function
End Class

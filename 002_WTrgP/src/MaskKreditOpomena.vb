' Edits one credit reminder record held in a BazaKreditOpomena object. When the object raises
' DodeliOdObj, the handler copies every value into the controls. Each control's Validated handler
' writes its value back, so the object is the single store the form reads and writes. Entering the
' reminder-number box fills it from BazaKreditOpomena.SledenBroj, using the Sifra_OE and
' Broj_kredit values already written to the object, so those two fields must be validated first;
' the layout puts them before it. OdPocetok resets the object and then repaints the controls from
' it.
Option Strict On
Public Class MaskKreditOpomena
    Inherits MaskOpst

    Public Sub New(ByVal LokObj As BazaKreditOpomena, ByVal AktMoznost As String)
        ' Unlike the status and reminder-type forms, this form passes True as an extra argument to
        ' the base constructor.
        MyBase.New(LokObj, True, AktMoznost)

        'This call is required by the Windows Form Designer.
        InitializeComponent()


        'Add any initialization after the InitializeComponent() call
        MojaKreditOpomena = LokObj
    End Sub

#Region "                      Kontroli"

    'Zapocetok na sekcija
    Private GreskaProv As New System.Windows.Forms.ErrorProvider

    'Deklaracii kontroli
    Private lblSifOrg As New System.Windows.Forms.Label
    Private lblImeOrgEd As New System.Windows.Forms.Label
    ''' <summary>
    ''' The lookup box gets lblImeOrgEd and the shared error provider; DodPoleOpis lays out that
    ''' same label beside it.
    ''' </summary>
    Private WithEvents txtOrgEd As New TugaSifra("OrgEd", 3, lblImeOrgEd, GreskaProv, True)

    Private lblBrKredit As New System.Windows.Forms.Label
    Private WithEvents txtBrKredit As New NumTextBox

    Private lblBrOpomena As New System.Windows.Forms.Label
    Private WithEvents txtBrOpomena As New NumTextBox

    Private lblTip_Opomena As New System.Windows.Forms.Label
    Private lblIme As New System.Windows.Forms.Label
    ''' <summary>
    ''' The lookup box uses the name "KreditTipOpomena", the same name the reminder-type form gives
    ''' its Kluc, and is paired with lblIme.
    ''' </summary>
    Private WithEvents txtTip_Opomena As New TugaSifra("KreditTipOpomena", 2, lblIme, GreskaProv, True)

    Private lblKratok_Opis_Opomena As New System.Windows.Forms.Label
    Private WithEvents txtKratok_Opis_Opomena As New StrTextBox(50, "", True, Nothing)
    Private lblOpisOpomena As New System.Windows.Forms.Label
    Private WithEvents txtOpisOpomena As New OpstTextMultBox("")

    Private lblOpomena As New System.Windows.Forms.Label
    Private WithEvents txtDatOpomena As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)


    Private grboxOsn As New System.Windows.Forms.GroupBox

#End Region

#Region "         Konekcija so Biznis sloj"

    Private WithEvents MojaKreditOpomena As BazaKreditOpomena

#End Region

#Region "                  Iscrtaj Ekran  "


    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me


        Me.OpstiPodatociForma("meni-sostav", 570, TekProm.fontTekNum, 9, 790)

        Me.SetirajParamForma(TekProm.TipoviMaski.Gusta)


        '******** Kontroli *********

        Me.NovGroup(Me.grboxOsn)

        Me.DodPoleOpis("p-OE", 5, lblSifOrg, txtOrgEd, lblImeOrgEd, 30)

        Me.DodPole("m-brkredit", 5, lblBrKredit, txtBrKredit)

        Me.DodPole("opomena", 5, lblBrOpomena, txtBrOpomena)

        Me.ZavrsiGroup(624)

        ' Fields after this point sit outside the group box and are added with the Me variants of
        ' the layout helpers.
        Me.NovBezGroup()


        Me.DodPoleMe("m-datopomena", 8, lblOpomena, txtDatOpomena)

        Me.DodPoleOpisMe("m-tipopomena", 3, lblTip_Opomena, txtTip_Opomena, lblIme, 20)

        Me.DodPoleMe("m-kropisopomena", 30, lblKratok_Opis_Opomena, txtKratok_Opis_Opomena)

        Me.DodPoleMe("m-opisopomena", 30, lblOpisOpomena, txtOpisOpomena)


        Me.NadoluTek(1)
        Me.ZavrsiNovBezGroup()

        ' These three fields are flagged DelOdKluc; the first two are the inputs to SledenBroj and
        ' the third receives its result.
        txtOrgEd.DelOdKluc = True
        txtBrKredit.DelOdKluc = True
        txtBrOpomena.DelOdKluc = True
    End Sub

    Protected Overrides Sub DrugoLoad()
        Me.ActiveControl = txtOrgEd
        ' The height and tab stop of the multiline description box are set here, after
        ' NacrtajEkran has laid it out.
        txtOpisOpomena.Height = 60
        txtOpisOpomena.TabStop = True
    End Sub

#End Region
    Protected Overrides Sub OdPocetok()
        MojaKreditOpomena.Odnovo()

        ' The handler is called directly, so the controls show the reset values whether or not
        ' Odnovo raises the event.
        MojaKreditOpomena_DodeliOdObj()

        ' The casts read Visible and Enabled as Control members; And evaluates both before focus
        ' moves to the first key field.
        If CType(Me.txtOrgEd, Control).Visible And CType(Me.txtOrgEd, Control).Enabled Then
            Me.ActiveControl = Me.txtOrgEd
        End If

    End Sub
    Protected Overrides Function TocnaVisina() As Integer
        Return 450
    End Function

#Region "  Dodeli od obj"
    Private Sub MojaKreditOpomena_DodeliOdObj() Handles MojaKreditOpomena.DodeliOdObj
        With MojaKreditOpomena
            txtOrgEd.Text = .Sifra_OE
            ' Broj_kredit is shown through its own ToString, while the other values go through
            ' Konv.ObjVoStr.
            txtBrKredit.Text = .Broj_kredit.ToString
            txtBrOpomena.Text = Konv.ObjVoStr(.Broj_Opomena)
            txtDatOpomena.Value = .Datum_Opomena
            txtTip_Opomena.Text = Konv.ObjVoStr(.Tip_Opomena)
            txtKratok_Opis_Opomena.Text = Konv.ObjVoStr(.Kratok_Opis_Opomena)
            txtOpisOpomena.Text = Konv.ObjVoStr(.OpisOpomena)

        End With
    End Sub

#End Region
#Region "Validatint"

    Private Sub txtBrKredit_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtBrKredit.Validated
        ' Konv.ObjVoInt converts the text before it is stored, so the object holds a number and
        ' not the typed string.
        MojaKreditOpomena.Broj_kredit = Konv.ObjVoInt(txtBrKredit.Text)
    End Sub

    Private Sub txtOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOrgEd.Validated
        MojaKreditOpomena.Sifra_OE = txtOrgEd.Text
    End Sub

    Private Sub txtBrOpomena_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtBrOpomena.Validated
        MojaKreditOpomena.Broj_Opomena = Konv.ObjVoInt(txtBrOpomena.Text)
    End Sub

    Private Sub txtBrOpomena_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtBrOpomena.Enter
        ' This runs on every entry into the box and replaces whatever the box holds with the next
        ' number for the current Sifra_OE and Broj_kredit, read through cn; if those boxes were
        ' not validated yet, the object's earlier values are used.
        txtBrOpomena.Text = Konv.ObjVoStr(BazaKreditOpomena.SledenBroj(MojaKreditOpomena.Sifra_OE, MojaKreditOpomena.Broj_kredit, cn))

    End Sub

    Private Sub txtTip_Opomena_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtTip_Opomena.Validated
        MojaKreditOpomena.Tip_Opomena = txtTip_Opomena.Text
    End Sub

    Private Sub txtKratok_Opis_Opomena_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtKratok_Opis_Opomena.Validated
        MojaKreditOpomena.Kratok_Opis_Opomena = txtKratok_Opis_Opomena.Text
    End Sub
    Private Sub txtOpisOpomena_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOpisOpomena.Validated
        MojaKreditOpomena.OpisOpomena = txtOpisOpomena.Text
    End Sub

    Private Sub txtDatOpomena_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDatOpomena.Validated
        ' The date box passes its Value, not its Text, so the object gets the box's date value.
        MojaKreditOpomena.Datum_Opomena = txtDatOpomena.Value
    End Sub

#End Region

#Region " Cisti Pregled"
    Protected Overrides Sub CistPregled()
        IzvEdnost.PregKreditOpomena("G")
    End Sub
#End Region

End Class

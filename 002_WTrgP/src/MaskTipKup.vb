''' <summary>
''' Edits one BazaGTipKup record through a small form with a code field and a name field. The
''' constructor stores the object in a WithEvents field, so the object's DodeliOdObj event runs the
''' handler that copies ImeTipKup into the name box. The name box's Validated event writes the text
''' back. NacrtajEkran lays out both fields in one group, and OdPocetok resets the object, reloads
''' the fields and returns focus to the code field.
''' </summary>
Public Class MaskTipKup

    Private GreskaProv As New System.Windows.Forms.ErrorProvider
    Private WithEvents txtIme As New StrTextBox(40, "", False, GreskaProv)
    Private WithEvents txtSifra As Kluc
    Private WithEvents MojTipKup As BazaGTipKup
    Private lblSifra As New System.Windows.Forms.Label
    Private lblIme As New System.Windows.Forms.Label
    Private grboxOsn As New System.Windows.Forms.GroupBox

    Private sPoraka As String = ""

    Public Sub New(ByVal LokObj As BazaGTipKup, ByVal AktMoznost As String)
        MyBase.New(LokObj, AktMoznost)

        'This call is required by the Windows Form Designer.
        InitializeComponent()
        ' Assigning the WithEvents field attaches the DodeliOdObj handler, so this form handles no
        ' event the object raises before this line.
        MojTipKup = LokObj
        'Add any initialization after the InitializeComponent() call
        txtSifra = New Kluc("GTipKup", 11, MojTipKup, True, cmdNazad, cmdNapred, cmdPrv, cmdPosleden)
    End Sub

    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("m-tipkup", 550, TekProm.fontTekNum, 9)
        SetirajParamForma(TekProm.TipoviMaski.Mala)
        NovGroup(grboxOsn)
        DodPole("Sifra", 11, lblSifra, txtSifra)
        DodPole("Ime", 30, lblIme, txtIme)
        ZavrsiGroup(624)
    End Sub

    Protected Overrides Sub DrugoLoad()
        Me.ActiveControl = txtSifra
    End Sub

    Protected Overrides Sub OdPocetok()
        MojTipKup.Odnovo()
        MojTipKup_DodeliOdObj()
        If txtSifra.Visible And txtSifra.Enabled Then Me.ActiveControl = txtSifra
    End Sub

    Private Sub MojTipKup_DodeliOdObj() Handles MojTipKup.DodeliOdObj
        With MojTipKup
            txtIme.Text = .ImeTipKup
        End With
    End Sub

    Private Sub txtIme_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtIme.Validated
        MojTipKup.ImeTipKup = txtIme.Text
    End Sub

    Protected Overrides Function DefMeniLevo() As String()
        ' Dim Slika(2) declares upper bound 2, so the array holds exactly the three menu keys
        ' assigned on the next line.
        Dim Slika(2) As String
        Slika(0) = "a-pregtipkup" : Slika(1) = "a-komint" : Slika(2) = "a-pregkomint"
        Return Slika
    End Function
End Class

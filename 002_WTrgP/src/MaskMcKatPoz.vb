' Edits one catalogue position held in a BazaMCKatPoz object, using the same MaskOpst pattern. The
' DodeliOdObj handler copies the object's fields into the text boxes. Each box's Validated handler
' writes its value back to the object. The two bound fields are converted to Decimal, while the
' other fields stay as text.
Option Strict Off
Option Explicit On 
Imports VB = Microsoft.VisualBasic
Imports System.Windows.Forms

Public Class MaskMCKatPoz
    Inherits WTrgP.MaskOpst

    Private WithEvents MojMCKatPoz As WTrgP.BazaMCKatPoz

    Public Sub New(ByVal LokObj As BazaMCKatPoz, ByVal AktMoznost As String)
        MyBase.New(LokObj, AktMoznost)

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call.
        MojMCKatPoz = LokObj
        ' Unlike the machine form, this Kluc call passes no Boolean argument. The navigation
        ' buttons are wired in the same way.
        txtSifra = New Kluc("MCKatPozicija", 3, MojMCKatPoz, Me.cmdNazad, Me.cmdNapred, Me.cmdPrv, Me.cmdPosleden)
    End Sub

    Protected Overrides Sub NacrtajEkran()

        '*dodadeno
        GreskaProv.ContainerControl = Me

        OpstiPodatociForma("meni-OE", 550, TekProm.fontTekNum, 9)

        SetirajParamForma(TekProm.TipoviMaski.Gusta)
        NovGroup(Me.grboxOsn)
        DodPole("m-siframcpoz", 4, Me.lblSifra, Me.txtSifra)
        DodPole("m-imemcpoz", 30, Me.lblImeMCPoz, Me.txtImeMCPoz)
        DodPole("m-skrimepoz", 10, Me.lblSkrMCPoz, Me.txtSkrMCPoz)
        DodPoleOpis("m-tip", 2, Me.lblTip, Me.txtTip, Me.lblOpisTip, 20)
        DodPole("m-dozvvredc", 10, Me.lblDozvVredC, Me.txtDozvVredC)
        DodPole("m-dozvvredod", 10, Me.lblDozvVredOd, Me.txtDozvVredOd)
        DodPole("m-dozvvreddo", 10, Me.lblDozvVredDo, Me.txtDozvVredDo)
        ZavrsiGroup(624)

    End Sub

    Protected Overrides Sub DrugoLoad()
        ' Focus is set without the Visible/Enabled check that OdPocetok applies.
        Me.ActiveControl = Me.txtSifra

        ' The same PostaviFormat arguments are used for both bounds, so the lower and upper limits
        ' share one display and entry format.
        Me.txtDozvVredDo.PostaviFormat(2, 2, 9999999)
        Me.txtDozvVredOd.PostaviFormat(2, 2, 9999999)
        ' The description label next to the type field gets its fixed text from the resource key
        ' m-tipopis.
        lblOpisTip.Text = resTek.GetString("m-tipopis")

    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        Return 520
    End Function

    Protected Overrides Sub OdPocetok()
        MojMCKatPoz.Odnovo()
        MojMCKatPoz_DodeliOdObj()
        '*dodadeno
        If txtSifra.Visible And txtSifra.Enabled Then Me.ActiveControl = Me.txtSifra
    End Sub

    Private Sub MojMCKatPoz_DodeliOdObj() Handles MojMCKatPoz.DodeliOdObj
        With MojMCKatPoz
            ' The key is converted with Convert.ToString, while the remaining fields go through
            ' Konv.ObjVoStr.
            Me.txtSifra.Text = Convert.ToString(.Sif_MCPozicija)
            Me.txtImeMCPoz.Text = Konv.ObjVoStr(.ImeMCPozicija)
            Me.txtSkrMCPoz.Text = Konv.ObjVoStr(.SkrImeMCPozicija)
            Me.txtTip.Text = Konv.ObjVoStr(.Tip)
            Me.txtDozvVredC.Text = Konv.ObjVoStr(.DozvVredC)
            Me.txtDozvVredOd.Text = Konv.ObjVoStr(.DozvVredNOd)
            Me.txtDozvVredDo.Text = Konv.ObjVoStr(.DozvVredNDo)
        End With
    End Sub
    Private Sub txtImeMCPoz_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtImeMCPoz.Validated
        MojMCKatPoz.ImeMCPozicija = Me.txtImeMCPoz.Text
    End Sub
    Private Sub txtSkrMCPoz_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSkrMCPoz.Validated
        MojMCKatPoz.SkrImeMCPozicija = Me.txtSkrMCPoz.Text
    End Sub
    Private Sub txtTip_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtTip.Validated
        MojMCKatPoz.Tip = Me.txtTip.Text
    End Sub
    Private Sub txtDozvVredC_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDozvVredC.Validated
        MojMCKatPoz.DozvVredC = Me.txtDozvVredC.Text
    End Sub
    Private Sub txtDozvVredOd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDozvVredOd.Validated
        ' The bounds are stored through Konv.ObjVoDec, so the object receives a number rather than
        ' the raw text. DozvVredC, by contrast, is assigned as a string.
        MojMCKatPoz.DozvVredNOd = Konv.ObjVoDec(Me.txtDozvVredOd.Text)
    End Sub
    Private Sub txtDozvVredDo_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDozvVredDo.Validated
        MojMCKatPoz.DozvVredNDo = Konv.ObjVoDec(Me.txtDozvVredDo.Text)
    End Sub

    Protected Overrides Function DefMeniLevo() As String()
        ' Upper bound 0 gives a single entry.
        Dim defmeni(0) As String

        defmeni(0) = "a-pregorg"

        Return defmeni
    End Function
End Class

' A data-entry form for one BazaLokOrg record built on MaskOpst. The constructor keeps the object
' and creates a Kluc code box bound to it and to the base form's navigation buttons. DodeliOdObj
' fills the code, name and group boxes from the object, and each box's Validated handler writes
' back to it. OdPocetok clears the object with Odnovo and redisplays it.
Option Strict On
Option Explicit On 

Public Class MaskLokOrg
    Inherits WTrgP.MaskOpst

    Private WithEvents txtSifra As Kluc
    Private WithEvents txtIme As WTrgP.StrTextBox
    Private WithEvents MojLokOrg As BazaLokOrg
    Private WithEvents txtGrpLokOrg As WTrgP.StrTextBox
    Private GreskaProv As System.Windows.Forms.ErrorProvider
    Private lblSifra As System.Windows.Forms.Label
    Private lblIme As System.Windows.Forms.Label
    Private grboxOsn As System.Windows.Forms.GroupBox
    Private lblGrpLokOrg As System.Windows.Forms.Label
    Private sPoraka As String

    Public Sub New(ByVal LokObj As BazaLokOrg, ByVal AktMoznost As String)
        MyBase.New(LokObj, AktMoznost)
        GreskaProv = New System.Windows.Forms.ErrorProvider
        txtIme = New WTrgP.StrTextBox(100, "", False, GreskaProv)

        lblSifra = New System.Windows.Forms.Label
        lblIme = New System.Windows.Forms.Label

        Me.grboxOsn = New System.Windows.Forms.GroupBox

        Me.lblGrpLokOrg = New System.Windows.Forms.Label
        ' The group box takes 20 and no ErrorProvider, so it does not report errors to GreskaProv.
        txtGrpLokOrg = New StrTextBox(20, "", True, Nothing)
        sPoraka = ""

        InitializeComponent()
        Me.MojLokOrg = LokObj
        ' Unlike the other mask forms, this call passes no Boolean between the object and the
        ' buttons, so a different Kluc overload is used.
        txtSifra = New Kluc("LokOrg", 4, Me.MojLokOrg, Me.cmdNazad, Me.cmdNapred, Me.cmdPrv, Me.cmdPosleden)

    End Sub

    Protected Overloads Overrides Sub NacrtajEkran()

        GreskaProv.ContainerControl = Me

        OpstiPodatociForma("meni-gr", 550, TekProm.fontTekNum, 9)

        SetirajParamForma(TekProm.TipoviMaski.Mala)

        NovGroup(grboxOsn)
        ' Label captions are resolved by key through NajdiOpcImeMaska. The code field is given 4,
        ' matching the 4 passed to Kluc.
        DodPole(NajdiOpcImeMaska("m-sifra_lokorg"), 4, lblSifra, txtSifra)
        DodPole(NajdiOpcImeMaska("m-ime_lokorg"), 30, lblIme, txtIme)

        ' The group field is given 18, while its text box was created with 20.
        DodPole(NajdiOpcImeMaska("m-grp_lokorg"), 18, lblGrpLokOrg, txtGrpLokOrg)

        ZavrsiGroup(624)

    End Sub

    Protected Overloads Overrides Sub DrugoLoad()
        Me.ActiveControl = Me.txtSifra
    End Sub

    Protected Overloads Overrides Sub OdPocetok()

        MojLokOrg.Odnovo()

        MojLokOrg_DodeliOdObj()

        ' Focus is restored to the code box only when it is visible and enabled.
        If Me.txtSifra.Visible = True And Me.txtSifra.Enabled = True Then Me.ActiveControl = Me.txtSifra
    End Sub

    Private Sub MojLokOrg_DodeliOdObj() Handles MojLokOrg.DodeliOdObj
        With MojLokOrg
            Me.txtSifra.Text = Konv.ObjVoStr(.Sifra_LokOrg)
            Me.txtIme.Text = .ImeLokOrg
            Me.txtGrpLokOrg.Text = .GrpLokOrg
        End With

    End Sub

    Private Sub txtSifra_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifra.Validated

        ' A blank or zero code empties the box, returns focus to it and resets MojLokOrg. For
        ' example, "000" converts to 0 and is cleared.
        If Me.txtSifra.Text.Trim = "" OrElse Konv.ObjVoInt(Me.txtSifra.Text.Trim) = 0 Then
            Me.txtSifra.Text = ""
            Me.txtSifra.Focus()
            MojLokOrg.Odnovo()
            Me.txtSifra.SelectAll()
        End If

    End Sub

    Private Sub txtIme_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtIme.Validated
        MojLokOrg.ImeLokOrg = Me.txtIme.Text
    End Sub

    Private Sub txtGrpLokOrg_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtGrpLokOrg.Validated
        ' Copies the group text into the object when the box loses focus.
        MojLokOrg.GrpLokOrg = Me.txtGrpLokOrg.Text
    End Sub

    Protected Overloads Overrides Sub CistPregled()
        IzvMatic.PreglLokOrg("G")
    End Sub

    Protected Overloads Overrides Function DefMeniLevo() As String()
        Dim TekAkcii() As String

        ' Three action keys, indices 0 to 2.
        ReDim TekAkcii(2)
        TekAkcii(0) = "a-preggr"
        TekAkcii(1) = "a-podgr"
        TekAkcii(2) = "a-pregpgr"

        Return TekAkcii
    End Function

End Class

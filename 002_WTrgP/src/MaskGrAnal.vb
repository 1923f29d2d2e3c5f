' Edits one record held in a BazaGrAnal object through a form with a key box and four text boxes.
' When the object raises DodeliOdObj, its values are copied into the boxes. Each text box writes
' its value back to the object once it passes validation. OdPocetok calls Odnovo on the object and
' then refreshes the boxes directly.
Imports Bridano_OpstiSoobrForm


Partial Public Class MaskGrAnal

    ''' <summary>
    ''' Shared by all four StrTextBox fields, and bound to this form in NacrtajEkran.
    ''' </summary>
    Dim GreskaProv As New ErrorProvider
    Dim WithEvents txtSifra As Kluc

    Dim lblSifra As New Label, lblIme As New Label, lblIme2 As New Label, lblSIme As New Label, lblSIme2 As New Label
    Dim WithEvents txtIme As New StrTextBox(40, "", False, GreskaProv)
    Dim WithEvents txtIme2 As New StrTextBox(40, "", True, GreskaProv)
    Dim WithEvents txtSIme As New StrTextBox(40, "", True, GreskaProv)
    Dim WithEvents txtSIme2 As New StrTextBox(40, "", True, GreskaProv)
    Dim grboxOsn As New GroupBox
    Dim sPoraka As String = ""

    Private WithEvents MojGrAn As BazaGrAnal

    Public Sub New(ByVal LokObj As BazaGrAnal, ByVal AktMoznost As String)
        MyBase.New(LokObj, AktMoznost)

        InitializeComponent()

        MojGrAn = LokObj

        ' Built here rather than as a field initializer because it needs MojGrAn, which is only
        ' assigned on the line above, and the navigation buttons.
        txtSifra = New Kluc("GrAnal", 2, MojGrAn, cmdNazad, cmdNapred, cmdPrv, cmdPosleden)
    End Sub

    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me

        OpstiPodatociForma("meni-granal", 550, TekProm.fontTekNum, 9)

        SetirajParamForma(TekProm.TipoviMaski.Gusta)
        NovGroup(grboxOsn)
        DodPole("m-granal", 3, lblSifra, txtSifra)
        DodPole("Ime", 35, lblIme, txtIme)
        DodPole("prazen", 35, lblIme2, txtIme2)
        DodPole("m-strime", 35, lblSIme, txtSIme)
        DodPole("prazen", 35, lblSIme2, txtSIme2)

        ZavrsiGroup(624)
    End Sub

    Protected Overrides Sub DrugoLoad()
        Me.ActiveControl = txtSifra

        ' Both SIme boxes are switched to the number font at size fontGol after layout, overriding
        ' whatever font layout gave them.
        txtSIme.Font = New Font(TekProm.fontTekNum, TekProm.fontGol)
        txtSIme2.Font = New Font(TekProm.fontTekNum, TekProm.fontGol)
    End Sub


    Protected Overrides Sub OdPocetok()
        MojGrAn.Odnovo()
        MojGrAn_DodeliOdObj()
        ' Focus moves to the key box only when it can take focus, so a hidden or disabled key box
        ' is left alone.
        If txtSifra.Visible And txtSifra.Enabled Then Me.ActiveControl = txtSifra
    End Sub
    ''' <summary>
    ''' Runs whenever the object raises DodeliOdObj, and OdPocetok also calls it directly.
    ''' </summary>
    Private Sub MojGrAn_DodeliOdObj() Handles MojGrAn.DodeliOdObj
        Dim NNNN As BazaGrAnal

        NNNN = MojGrAn
        txtSifra.Text = NNNN.Kto_GrAn
        txtIme.Text = NNNN.ImeGrAn
        txtIme2.Text = NNNN.ImeGrAn2
        txtSIme.Text = NNNN.SImeGrAn
        txtSIme2.Text = NNNN.SImeGrAn2

        NNNN = Nothing
    End Sub

    ''' <summary>
    ''' Uses Validated rather than TextChanged, so the object receives the text only after the box
    ''' has passed its own validation.
    ''' </summary>
    Private Sub txtIme_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtIme.Validated
        MojGrAn.ImeGrAn = txtIme.Text
    End Sub

    Private Sub txtIme2_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtIme2.Validated
        MojGrAn.ImeGrAn2 = txtIme2.Text
    End Sub
    Private Sub txtSIme_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSIme.Validated
        MojGrAn.SImeGrAn = txtSIme.Text
    End Sub

    Private Sub txtSIme2_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSIme2.Validated
        MojGrAn.SImeGrAn2 = txtSIme2.Text
    End Sub

End Class

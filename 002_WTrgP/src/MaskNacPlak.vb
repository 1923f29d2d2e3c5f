' Edit screen for one BazaNacPlak record, with a code, a name and a fiscal-method field. The
' constructor keeps the object and builds the key field txtSifra from it, together with the four
' navigation buttons. NacrtajEkran then lays out the three fields. Values flow from the object to
' the text boxes in the DodeliOdObj handler, and back one field at a time as each box is
' validated.
Option Explicit On 
Option Strict On

Public Class MaskNacPlak

    Private WithEvents MoiNacPlak As BazaNacPlak

    Public Sub New(ByVal LokObj As BazaNacPlak, ByVal AktMoznost As String)
        MyBase.New(LokObj, AktMoznost)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        MoiNacPlak = LokObj
        MoiNacPlak.ImeTugaSifra = True

        'sifra
        txtSifra = New Kluc("NacPlak", MoiNacPlak, cmdNazad, cmdNapred, cmdPrv, cmdPosleden)

    End Sub

    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("meni-podgr", 550, TekProm.fontTekNum, 9)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)

        NovGroup(grboxOsn)
        DodPole("m-sifra", 4, lblSifra, txtSifra)
        DodPole("m-ime", 30, lblIme, txtIme)
        DodPole("m-fiscnac", 2, lblFisc_Nacin, txtFisc_Nacin, lblDodFisc_Nac, "m-pncdx")
        ZavrsiGroup(624)
    End Sub
    Protected Overrides Sub DrugoLoad()
        Me.ActiveControl = txtSifra
    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        Return 210
    End Function
    Protected Overrides Sub OdPocetok()
        ' The object is reset first, and then the boxes are filled by calling the handler
        ' directly. This way the screen shows the reset values before focus goes back to the key
        ' field.
        MoiNacPlak.Odnovo()
        MoiNacPlak_DodeliOdObj()
        If txtSifra.Visible And txtSifra.Enabled Then Me.ActiveControl = txtSifra
    End Sub
    Private Sub MoiNacPlak_DodeliOdObj() Handles MoiNacPlak.DodeliOdObj
        With MoiNacPlak
            txtSifra.Text = .Sifra_Nac
            txtIme.Text = .ImeNac
            txtFisc_Nacin.Text = .Fisc_Nacin
        End With
    End Sub
    Private Sub txtIme_Validated(ByVal sender As Object, ByVal e As EventArgs) Handles txtIme.Validated
        MoiNacPlak.ImeNac = txtIme.Text
    End Sub
    Private Sub txtFisc_Nacin_Validated(ByVal sender As Object, ByVal e As EventArgs) Handles txtFisc_Nacin.Validated
        MoiNacPlak.Fisc_Nacin = txtFisc_Nacin.Text
    End Sub
End Class

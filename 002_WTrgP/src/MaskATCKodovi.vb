''' <summary>
''' Edit form for a single ATC code record held in a BazaATCKodovi object. The constructor ties a
''' Kluc key box to that object and to the navigation buttons, and NacrtajEkran lays out the code
''' and name fields. The object's DodeliOdObj event copies its current values into the boxes. Edits
''' to the name flow back only through the Validated handler, and OdPocetok resets the object and
''' then repaints the fields.
''' </summary>
Public Class MaskATCKodovi

    Private GreskaProv As New ErrorProvider
    Private WithEvents txtImeATC As New OpstTextBox
    Private WithEvents txtSifATC As Kluc
    Private WithEvents MoiATCKodovi As BazaATCKodovi
    Private lblSifATC As New Label
    Private lblImeATC As New Label
    Private grboxOsn As New GroupBox

    Public Sub New(ByVal LokObj As BazaATCKodovi, ByVal AktMoznost As String)
        MyBase.New(LokObj, AktMoznost)
        InitializeComponent()
        MoiATCKodovi = LokObj

        ' The key box takes the navigation buttons made by InitializeComponent, so it has to be
        ' built after that call.
        txtSifATC = New Kluc("ATCKodovi", 10, MoiATCKodovi, True, cmdNazad, cmdNapred, cmdPrv, cmdPosleden)
        txtSifATC.RegExPattern = BazaATCKodovi.RegExPattern
    End Sub

    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me

        OpstiPodatociForma("m-ATCKodovi", 550, TekProm.fontTekNum, 9)
        SetirajParamForma(TekProm.TipoviMaski.Sredna)

        NovGroup(grboxOsn)

        DodPoleOpis("m-atckod", 10, lblSifATC, txtSifATC, lblImeATC, 30)
        DodPole("m-ImeATC", 300, lblImeATC, txtImeATC)

        NadoluTek(0.5)

        ZavrsiGroup(624)

    End Sub
    Protected Overrides Sub DrugoLoad()
        Me.ActiveControl = txtSifATC


    End Sub
    Protected Overrides Function TocnaVisina() As Integer

        Return 300
    End Function
    Protected Overrides Sub OdPocetok()
        MoiATCKodovi.Odnovo()
        MoiNalozi_DodeliOdObj()
        If txtSifATC.Visible And txtSifATC.Enabled Then
            Me.ActiveControl = txtSifATC
        End If
        ' SelectAll runs even when focus was not moved, so a shown code is ready to be overtyped.
        txtSifATC.SelectAll()

    End Sub
    Private Sub MoiNalozi_DodeliOdObj() Handles MoiATCKodovi.DodeliOdObj

        With MoiATCKodovi
            txtSifATC.Text = .Sifra_ATC.Trim
            txtImeATC.Text = .ImeATC.Trim
        End With

    End Sub
    Private Sub txtImeATC_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtImeATC.Validated
        ' The object only sees the new name once the box has been left and validated.
        MoiATCKodovi.ImeATC = txtImeATC.Text
    End Sub
End Class

''' <summary>
''' Edits a BazaUcesDenovi record through a key field and one numeric field, Uces. The key control
''' is built in the constructor from the object and the four navigation buttons. The object's
''' DodeliOdObj event fills both fields. Only Uces is written back, through its Validated handler.
''' </summary>
Public Class MaskUcesDenovi

    Private WithEvents MoiUDen As BazaUcesDenovi
    Private WithEvents txtSifra As Kluc

    Dim KojaFirma As String = TekParam.KojaFirma.Trim

    Dim GreskaProv As New ErrorProvider
    Dim lblSifra As New Label
    Dim grboxOsn As New GroupBox
    Dim lblUces As New Label
    Private WithEvents txtUces As New NumTextBox("0+")

    Dim sPoraka As String = ""

    Sub New(ByVal LokObj As BazaUcesDenovi, ByVal AktMoznost As String)
        MyBase.New(LokObj, AktMoznost)

        InitializeComponent()

        MoiUDen = LokObj

        ' Built here rather than as a field initializer because it needs MoiUDen and the
        ' navigation buttons, which exist only after InitializeComponent and the assignment above.
        txtSifra = New Kluc("UcesDenovi", 3, MoiUDen, cmdNazad, cmdNapred, _
                                cmdPrv, cmdPosleden)
    End Sub


    Protected Overrides Sub NacrtajEkran()


        GreskaProv.ContainerControl = Me

        OpstiPodatociForma("meni-kdr1", 550, TekProm.fontTekNum, 9)
        ' (meni, Width, font,fontsize)
        SetirajParamForma(TekProm.TipoviMaski.Mala)     'Mala maska

        NovGroup(grboxOsn)
        DodPole("p-br_den", 3, lblSifra, txtSifra)

        DodPole("mp-Uces", 5, lblUces, txtUces)

        ZavrsiGroup(624)
    End Sub


    Protected Overrides Sub DrugoLoad()
        Me.ActiveControl = txtSifra

    End Sub

    Protected Overrides Sub OdPocetok()

        MoiUDen.Odnovo()

        MoiUDen_DodeliOdObj()

        ' Focus is set only when the key field can take it.
        If txtSifra.Visible And txtSifra.Enabled Then Me.ActiveControl = txtSifra

    End Sub


    Private Sub MoiUDen_DodeliOdObj() Handles MoiUDen.DodeliOdObj

        With MoiUDen
            txtSifra.Text = Konv.ObjVoStr(.Sifra)
            txtUces.Text = .Uces
        End With
    End Sub

    Private Sub txtUces_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtUces.Validated
        MoiUDen.Uces = txtUces.Text
    End Sub

    Protected Overrides Function DefMeniLevo() As String()
        Return {"a-komint"}
    End Function


End Class

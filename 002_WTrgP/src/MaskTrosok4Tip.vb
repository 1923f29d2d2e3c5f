''' <summary>
''' Shows one BazaTrosok4Tip record as a form with a code box and a name box, laid out in
''' NacrtajEkran. The boxes are refilled from the object whenever it raises DodeliOdObj, and the
''' name is written back to the object once its box is validated. OdPocetok calls Odnovo on the
''' object and then refills the boxes itself, so the form reflects the object right after that call.
''' </summary>
Public Class MaskTrosok4Tip

    Public Sub New(ByVal LokObj As BazaTrosok4Tip, ByVal AktMoznost As String)
        MyBase.New(LokObj, AktMoznost)

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

        MojTrosok4Tip = LokObj
        ' txtSifra is replaced here, after InitializeComponent, by a Kluc built from the same
        ' object the form listens to and the four navigation buttons.
        txtSifra = New Kluc("Trosok4Tip", 4, MojTrosok4Tip, cmdNazad, cmdNapred, cmdPrv, cmdPosleden)
    End Sub

    Private WithEvents MojTrosok4Tip As BazaTrosok4Tip

    Protected Overrides Sub NacrtajEkran()

        GreskaProv.ContainerControl = Me

        OpstiPodatociForma(" ", 550, TekProm.fontTekNum, 9)

        SetirajParamForma(TipoviMaski.Mala)
        NovGroup(grboxOsn)
        DodPole("m-sifra", 4, lblSifra, txtSifra)

        DodPole(AltIm.NajdiOpcImeMaska("ime4tros"), 36, lblIme4Tros, txtIme4Tros)
        ZavrsiGroup(624)
    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        Return 560
    End Function

    Protected Overrides Sub DrugoLoad()
        Me.ActiveControl = txtSifra
    End Sub

    Protected Overrides Sub OdPocetok()
        MojTrosok4Tip.Odnovo()
        MojTrosok4Tip_DodeliOdObj()

        If txtSifra.Visible AndAlso txtSifra.Enabled Then Me.ActiveControl = txtSifra
    End Sub

    ''' <summary>
    ''' Runs both on the object's DodeliOdObj event and directly from OdPocetok.
    ''' </summary>
    Private Sub MojTrosok4Tip_DodeliOdObj() Handles MojTrosok4Tip.DodeliOdObj
        With MojTrosok4Tip
            txtSifra.Text = Convert.ToString(.Sifra_4Tros)
            txtIme4Tros.Text = .Ime4Tros
        End With
    End Sub

    Private Sub txtIme4Tros_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtIme4Tros.Validated
        MojTrosok4Tip.Ime4Tros = txtIme4Tros.Text
    End Sub
End Class

''' <summary>
''' Builds a screen where the user enters an article code and a color code, then hands both texts to
''' IzvMater.SostavArtPelveLin when the display is run. The base class drives it through the
''' overridden hooks: NacrtajEkran lays out the fields in the left panel, DrugoLoad and NaknPoPotv
''' put focus back on the article field, and IzvrsiPrikaz produces the output.
''' </summary>
Public Class PodgSostav

    ''' <summary>
    ''' The color field is given this provider, and NacrtajEkran binds it to this form.
    ''' </summary>
    Private GreskaProv As New ErrorProvider

    Private WithEvents MojTabOsnoven As New OpstEdenTabPage("", TipoviEkrani.Podg)
    Private WithEvents MojTabPrv As New OpstEdenTabPage("", TipoviEkrani.Podg)

    Dim lblArtOd As New Label, lblImeArtOd As New Label
    ''' <summary>
    ''' Gets Nothing where the color field gets GreskaProv.
    ''' </summary>
    Private WithEvents txtArtOd As New TugaSifra("KatArt", 6, lblImeArtOd, Nothing)
    Dim lblSifBoja As New Label, lblImeBoja As New Label
    Public WithEvents txtSifBoja As New TugaSifra("Boja", 4, lblImeBoja, GreskaProv)

    Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost, True)
        InitializeComponent()
    End Sub

    Protected Overrides Function ImeInterno() As String
        Return ImeNaUserot & "ZalPoPelveLin"
    End Function

    Protected Overrides Sub NacrtajEkran()

        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("meni-zal_po_oe", 750, TekProm.fontTekNum, 9, 880)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)

        NovContainer(pnlLev)
        NovBezGroup()

        NadoluTekMe(0.01)

        DodPoleOpisMe("p-art_od", 10, lblArtOd, txtArtOd, lblImeArtOd, 10)
        DodPoleOpisMe("boja", 5, lblSifBoja, txtSifBoja, lblImeBoja, 30)

        ZavrsiNovBezGroup()

        NovContainer(pnlDesen)
        NovBezGroup()


        DefContainer()

    End Sub

    Protected Overrides Sub DrugoLoad()
        Me.ActiveControl = txtArtOd
        IminjataPostavi()
    End Sub

    Protected Overrides Sub DrugoLoadPoUserPref()
    End Sub


    Private Sub IminjataPostavi()
        txtArtOd.Name = "tArtOd"
        txtSifBoja.Name = "tSifBoja"
    End Sub

    Protected Overrides Sub NaknPoPotv()
        Me.ActiveControl = txtArtOd
    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        Return ZgolemenaVisina(2.9)
    End Function

    Protected Overrides Sub IzvrsiPrikaz()
        ' Both field texts are passed exactly as typed, so an empty field is sent on unchanged.
        IzvMater.SostavArtPelveLin(KadeIzv, txtArtOd.Text, txtSifBoja.Text)
    End Sub


    Protected Overrides Function DefMeniLevo() As String()
        Return New String() {"", "a-pregorg", "a-pregart", "a-kartart", "a-pregtipdok", "a-analmatdok", "a-ispfakt", _
        "a-kalk", "h-F8p", "h-F11", "h-F12"}
    End Function

End Class

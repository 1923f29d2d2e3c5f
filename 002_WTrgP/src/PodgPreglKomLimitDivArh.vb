''' <summary>
''' Parameter screen for the archived customer limit report, built on the PodgOpst overrides.
''' NacrtajEkran places the customer code field with its name label, checked through GreskaProv, and
''' leaves the right panel to DefContainer. Each load and each confirmation returns focus to the
''' customer field, and each load also checks btnEkran. IzvrsiPrikaz passes KadeIzv, the untrimmed
''' customer code and the Value of txtDatumDO to IzvMater.PreglKomLimitArh.
''' </summary>
Public Class PodgPreglKomLimitDivArh
    Inherits WTrgP.PodgOpst

#Region "Deklaracii"
    Private GreskaProv As New ErrorProvider
    Private lblDatumOD As New Label
    Private lblDatumDO As New Label
    ''' <summary>
    ''' Both date boxes are built with OgranicuvanjaDatum.Nema; of the two, IzvrsiPrikaz reads only
    ''' txtDatumDO.
    ''' </summary>
    Private WithEvents txtDatumOd As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private WithEvents txtDatumDO As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private lblSifra_Kup As New Label
    Private lblImeKup As New Label
    Private WithEvents txtSifra_Kup As New TugaSifra("Komint", 6, lblImeKup, GreskaProv)
#End Region

    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)
        'This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub

    Protected Overrides Function DaliMozePrekin() As Boolean
        Return (True)
    End Function

    Protected Overrides Function ImeInterno() As String
        Return (modPrv.ImeNaUserot & "")
    End Function

    Protected Overrides Function ImeIzvestaj() As String
        Return ("")
    End Function

    Protected Overrides Sub NacrtajEkran()

        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("", 550, TekProm.fontTekNum, 9, 880)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)

        NovContainer(pnlLev)
        NovBezGroup()
        NadoluTekMe(1)
        DodPoleOpisMe("m-komint", 6, lblSifra_Kup, txtSifra_Kup, lblImeKup, 30)
        ZavrsiNovBezGroup()

        NovContainer(pnlDesen)
        DefContainer()
    End Sub

    Protected Overrides Sub DrugoLoad()
        Me.ActiveControl = txtSifra_Kup
        IminjataPostavi()
        btnEkran.Checked = True
    End Sub

    Private Sub IminjataPostavi()

    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        ' The base gets a fixed height of 400 here, not one derived from the layout.
        Return (400)
    End Function
    Protected Overrides Sub NaknPoPotv()
        Me.ActiveControl = txtSifra_Kup
    End Sub
    Protected Overrides Sub IzvrsiPrikaz()
        IzvMater.PreglKomLimitArh(KadeIzv, txtSifra_Kup.Text, txtDatumDO.Value)
    End Sub
    Protected Overrides Function DefMeniLevo() As String()

    End Function

End Class

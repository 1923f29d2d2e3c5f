''' <summary>
''' A parameter form with no input fields of its own: it lays out an empty left panel, preselects
''' screen output in DrugoLoad, keeps a fixed height of 400, and IzvrsiPrikaz calls
''' IzvMatic.PreglTipArtZal with only the output target KadeIzv.
''' </summary>
Public Class PodgTipArtZal
    Inherits WTrgP.PodgOpst
    Private GreskaProv As New ErrorProvider

    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    Protected Overrides Function ImeIzvestaj() As String
    End Function

    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("meni-art", 550, TekProm.fontTekNum, 9, 880)
        SetirajParamForma(TekProm.TipoviMaski.Mala)

        NovContainer(Me.pnlLev)

        NovBezGroup()
        Me.NadoluTekMe(0.01)
        ZavrsiNovBezGroup()
        DefContainer()
    End Sub

    Protected Overrides Sub DrugoLoad()
        btnEkran.Checked = True
    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        Return 400
    End Function

    Protected Overrides Sub NaknPoPotv()
    End Sub

    Protected Overrides Sub IzvrsiPrikaz()
        IzvMatic.PreglTipArtZal(KadeIzv)
    End Sub

End Class

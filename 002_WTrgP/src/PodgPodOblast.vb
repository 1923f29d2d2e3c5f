''' <summary>
''' A report-parameter form on PodgOpst with no input fields of its own. Drawing lays out an empty
''' block in the left panel, and loading preselects screen output. Showing the report hands only the
''' output target KadeIzv to IzvMatic.PregPodOblasti.
''' </summary>
Public Class PodgPodOblast : Inherits PodgOpst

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
        OpstiPodatociForma("meni-art", 550, fontTekNum, 9, 880)
        SetirajParamForma(TipoviMaski.Mala)
        NovContainer(pnlLev)
        NovBezGroup()
        NadoluTekMe(0.01)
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
        IzvMatic.PregPodOblasti(KadeIzv)
    End Sub
End Class

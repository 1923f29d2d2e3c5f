''' <summary>
''' Form built on PodgOpst that fills in its override hooks. NacrtajEkran lays out a left panel that
''' holds no input fields. DrugoLoad checks btnEkran. TocnaVisina fixes the height at 400.
''' IzvrsiPrikaz passes KadeIzv to IzvMatic.PreglLayOut.
''' </summary>
Public Class PodgLayOut
  Inherits PodgOpst

  Public Sub New(ByVal AktMoznost As String)

    MyBase.New("", AktMoznost)

    'This call is required by the Windows Form Designer.
    InitializeComponent()

    'Add any initialization after the InitializeComponent() call
  End Sub

#Region " Windows Form Designer generated code "

  Private GreskaProv As New ErrorProvider

#End Region

  Protected Overrides Function ImeIzvestaj() As String

  End Function

  Protected Overrides Sub NacrtajEkran()

    ' Setting ContainerControl to this form lets the ErrorProvider place its error icons beside
    ' this form's controls.
    GreskaProv.ContainerControl = Me
    OpstiPodatociForma("meni-art", 550, fontTekNum, 9, 880)
    SetirajParamForma(TekProm.TipoviMaski.Mala)

    NovContainer(pnlLev)
    NovBezGroup()

    NadoluTekMe(0.01)
    ZavrsiNovBezGroup()
    DefContainer()

  End Sub

  Protected Overrides Sub DrugoLoad()

    Me.btnEkran.Checked = True

  End Sub

  Protected Overrides Function TocnaVisina() As Integer

    Return 400

  End Function

  Protected Overrides Sub NaknPoPotv()
  End Sub
  Protected Overrides Sub IzvrsiPrikaz()
    IzvMatic.PreglLayOut(KadeIzv)
  End Sub

End Class

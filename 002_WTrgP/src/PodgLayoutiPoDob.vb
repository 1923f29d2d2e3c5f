''' <summary>
''' Form built on PodgOpst, whose constructor passes True as a third argument, that asks for one
''' value in txtDob. When display runs, that text goes to IzvDM5.LayoutiPoDob together with the
''' fixed code "G". Focus is put on txtDob on load and again in NaknPoPotv.
''' </summary>
Public Class PodgLayoutiPoDob
	Inherits PodgOpst

	Public Sub New(ByVal AktMoznost As String)

		MyBase.New("", AktMoznost, True)

		'This call is required by the Windows Form Designer.
		InitializeComponent()

		'Add any initialization after the InitializeComponent() call
	End Sub

#Region " Windows Form Designer generated code "

  Private GreskaProv As New ErrorProvider

#End Region

  Protected Overrides Function ImeIzvestaj() As String
    Return ""
  End Function

  Protected Overrides Sub NacrtajEkran()

    GreskaProv.ContainerControl = Me
    OpstiPodatociForma("meni-kart_art", 380, fontTekNum, 9, 880)
    SetirajParamForma(TekProm.TipoviMaski.Gusta)

    NovContainer(pnlLev)
    NovBezGroup()
    NadoluTekMe(0.01)
    ' Adds the txtDob entry with its labels lblDob and lblImeDob. Its caption comes from
    ' AltIm.NajdiOpcImeMaska rather than from text written here.
    DodPoleOpisMe(AltIm.NajdiOpcImeMaska("p-komint_kto"), 6, lblDob, txtDob, lblImeDob, 10)
    ZavrsiNovBezGroup()

    NovContainer(pnlDesen)
    ' grpKadePrikazi is hidden on this form, so the right panel does not show that group.
    grpKadePrikazi.Visible = False

    DefContainer()

  End Sub

  Protected Overrides Sub DrugoLoad()

    Me.ActiveControl = txtDob

  End Sub

  Protected Overrides Function TocnaVisina() As Integer

    Return 620

  End Function

  Protected Overrides Sub NaknPoPotv()
    Me.ActiveControl = txtDob
  End Sub
  Protected Overrides Sub IzvrsiPrikaz()
    IzvDM5.LayoutiPoDob("G", txtDob.Text)
  End Sub

  Protected Overrides Function DefMeniLevo() As String()

  End Function

End Class

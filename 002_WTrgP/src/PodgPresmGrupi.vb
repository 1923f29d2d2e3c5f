' A dialog built on PodgOpst that lays out one small panel holding a single ungrouped block,
' preselects btnEkran when loaded, and for display passes KadeIzv to IzvMatic.PreglPresmGrupi.
Partial Public Class PodgPresmGrupi

	Inherits PodgOpst

	Dim GreskaProv As New ErrorProvider

    Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)
        InitializeComponent()
    End Sub

	Protected Overrides Function ImeIzvestaj() As String

	End Function

	Protected Overrides Sub NacrtajEkran()
		' Binds the error provider to this form so its error markers appear beside this form's
		' controls.
		GreskaProv.ContainerControl = Me

        OpstiPodatociForma("meni-art", 550, TekProm.fontTekNum, 9, 880)
		SetirajParamForma(TekProm.TipoviMaski.Mala)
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
		IzvMatic.PreglPresmGrupi(KadeIzv)

    End Sub

End Class

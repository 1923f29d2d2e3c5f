' Builds an input form with three fields: txtOE and txtNar with description labels, and txtBroj
' without one. None of them is prefilled, since the constructor takes only AktMoznost.
' NacrtajEkran adds the fields in that order inside the left panel group before switching to the
' right panel. DrugoLoad widens the form by 150 and starts focus on txtOE.
Option Strict Off
Option Explicit On

Public Class NorrelorKojNar

    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)

        'Иницијализација на компонентата
        'Предуслов е претходно да бидат иницијализирани поврзаните контроли (лабела)
        Me.InitializeComponent()

    End Sub

    Protected Overrides Function ImeIzvestaj() As String
        Return ""
    End Function

    Protected Overrides Function TocnaVisina() As Integer
		Return 250
	End Function

	Protected Overrides Sub NacrtajEkran()
        Me.GreskaProv.ContainerControl = Me
        Me.OpstiPodatociForma("", 250, TekProm.fontTekNum, 9, 880)


        Me.SetirajParamForma(TekProm.TipoviMaski.Mala)

		Me.NovContainer(Me.pnlLev)
		Me.NovBezGroup()
        Me.NadoluTekMe(0.01)
        Me.DodPoleOpisMe("m-SifOE", 3, Me.lblOe, Me.txtOE, Me.lblImeOe, 30)
        Me.DodPoleOpisMe("m-SifNar", 3, Me.lblNar, Me.txtNar, Me.lblImeNar, 30)
        Me.DodPoleMe("m-brdok", 6, Me.lblBroj, Me.txtBroj)
		Me.ZavrsiNovBezGroup()

		Me.NovContainer(Me.pnlDesen)
		Me.DefContainer()
	End Sub

	Protected Overrides Sub DrugoLoad()
        Me.Width = Me.Width + 150
		Me.ActiveControl = Me.txtOE
	End Sub
End Class

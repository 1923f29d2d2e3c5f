' Builds a small input form with one txtKor field, filled at load time from the wSifKor value
' given to the constructor. NacrtajEkran lays out that single field in the left panel and then
' switches to the right panel. DrugoLoad runs afterwards: it copies the stored value in, widens
' the form and puts focus on txtKor.
Option Strict Off
Option Explicit On

Public Class NorrelorKojKor

    Private bSifKor As String = ""
    Public Sub New(ByVal AktMoznost As String, ByVal wSifKor As String)
        MyBase.New("", AktMoznost)
        'Иницијализација на компонентата
        'Предуслов е претходно да бидат иницијелизирани поврзаните контроли (лабела)
        Me.InitializeComponent()

        'Вистинска инциајализација
        bSifKor = wSifKor
    End Sub

    Protected Overrides Function ImeIzvestaj() As String
        Return ""
    End Function

    Protected Overrides Sub NacrtajEkran()
        Me.GreskaProv.ContainerControl = Me
        Me.OpstiPodatociForma("", 250, TekProm.fontTekNum, 9, 880)


        Me.SetirajParamForma(TekProm.TipoviMaski.Mala)

        Me.NovContainer(Me.pnlLev)
        Me.NovBezGroup()
        Me.NadoluTekMe(0.01)
        Me.DodPoleOpisMe("p-korisnik", 6, Me.lblKor, Me.txtKor, Me.lblImeKor, 20)

        Me.ZavrsiNovBezGroup()

        Me.NovContainer(Me.pnlDesen)
        Me.DefContainer()

    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        Return 320
    End Function

    Protected Overrides Sub DrugoLoad()
        Me.txtKor.Text = bSifKor
        ' The 300 is added to whatever width layout produced, so the final width depends on that
        ' layout.
        Me.Width = Me.Width + 300
        Me.ActiveControl = Me.txtKor
    End Sub

End Class

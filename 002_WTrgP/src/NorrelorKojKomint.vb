' Builds a small input form with a txtKomint field filled from the wSifKup argument and, only when
' the three-argument constructor is used, a txtDogBr field filled from wDogovorBr. The
' constructors only record these values. NacrtajEkran reads bDaliDogBr to decide whether to lay
' out the txtDogBr field. DrugoLoad then copies the stored values into the boxes and puts focus on
' txtKomint. Layout steps run in a fixed order: open the left panel, add fields, close the group,
' then switch to the right panel.
Option Strict Off
Option Explicit On

Public Class NorrelorKojKomint

    Private bSifKup As String = ""
    Private bDogovorBr As String = ""
    ''' <summary>
    ''' Only the three-argument constructor sets this True; the two-argument one leaves it False and
    ''' bDogovorBr empty.
    ''' </summary>
    Private bDaliDogBr As Boolean = False

    Public Sub New(ByVal AktMoznost As String, ByVal wSifKup As String)
        MyBase.New("", AktMoznost)
        'Иницијализација на компонентата
        'Предуслов е претходно да бидат иницијелизирани поврзаните контроли (лабела)
        Me.InitializeComponent()

        'Вистинска инциајализација
        bSifKup = wSifKup
        bDaliDogBr = False
        bDogovorBr = ""
    End Sub
    Public Sub New(ByVal AktMoznost As String, ByVal wSifKup As String, ByVal wDogovorBr As String)
        MyBase.New("", AktMoznost)
        'Иницијализација на компонентата
        'Предуслов е претходно да бидат иницијелизирани поврзаните контроли (лабела)
        Me.InitializeComponent()

        'Вистинска инциајализација
        bSifKup = wSifKup
        bDogovorBr = wDogovorBr
        bDaliDogBr = True
    End Sub

    Protected Overrides Function ImeIzvestaj() As String
        Return ""
    End Function
    Protected Overrides Function TocnaVisina() As Integer
        Return 400
    End Function

    Protected Overrides Sub NacrtajEkran()
        Me.GreskaProv.ContainerControl = Me
        Me.KonfSirinaLevPanel = 600
        Me.OpstiPodatociForma("", 250, TekProm.fontTekNum, 9, 880)


        Me.SetirajParamForma(TekProm.TipoviMaski.Mala)

		Me.NovContainer(Me.pnlLev)
		Me.NovBezGroup()
        Me.NadoluTekMe(0.01)
        Me.DodPoleOpisMe("komint", 6, Me.lblKomint, Me.txtKomint, Me.lblImeKomint, 10)
        If bDaliDogBr Then
            Me.DodPoleMe("p-dog_br", 10, Me.lblDogBr, Me.txtDogBr)
        End If
        Me.ZavrsiNovBezGroup()
        Me.NovContainer(Me.pnlDesen)
        Me.DefContainer()
    End Sub

	Protected Overrides Sub DrugoLoad()
        Me.txtKomint.Text = bSifKup
        Me.txtDogBr.Text = bDogovorBr
        Me.ActiveControl = Me.txtKomint
	End Sub
End Class

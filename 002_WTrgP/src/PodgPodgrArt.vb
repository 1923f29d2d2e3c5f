' A report-parameter form whose only input is a margin checkbox. The checkbox is placed and
' focused only when the SifAvtoDel parameter held in DaliAvto equals "D". Loading preselects
' screen output when TekParam.DM5 is "D" and sets the checkbox caption. Showing the report passes
' the output target and a DaNe flag to IzvMatic.PodgrArt.
Imports System.ComponentModel

Public Class PodgPodgrArt : Inherits PodgOpst

    Private GreskaProv As New ErrorProvider
    Private lblPrikMarza As New Label
    Private WithEvents chPrikMarza As New OpstCheckBox

    ''' <summary>
    ''' Read once when the instance is initialized. The form tests this value against "D" in three
    ''' places.
    ''' </summary>
    Private DaliAvto As String = TekParam.ZemiStr("SifAvtoDel")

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
        If DaliAvto = "D" Then
            DodPoleMe("prazen", 13, lblPrikMarza, chPrikMarza)
        End If
        ZavrsiNovBezGroup()
        NovContainer(pnlDesen)
        DefContainer()
    End Sub
    Protected Overrides Sub DrugoLoad()
        If DaliAvto = "D" Then Me.ActiveControl = chPrikMarza

        If TekParam.DM5 = "D" Then
            Me.btnEkran.Checked = True
        End If


        chPrikMarza.Text = resTek.GetStrRob("p-prik_marza")
    End Sub
    Protected Overrides Function TocnaVisina() As Integer
        Return 400
    End Function
    Protected Overrides Sub NaknPoPotv()
        If DaliAvto = "D" Then Me.ActiveControl = chPrikMarza
    End Sub
    Protected Overrides Sub IzvrsiPrikaz()
        ' Starts as Ne and becomes Da only when the box is checked. When SifAvtoDel is not "D",
        ' the box is never placed on the form.
        Dim PrMar As DaNe = DaNe.Ne
        If chPrikMarza.Checked Then PrMar = DaNe.Da

        IzvMatic.PodgrArt(KadeIzv, PrMar)
    End Sub
End Class

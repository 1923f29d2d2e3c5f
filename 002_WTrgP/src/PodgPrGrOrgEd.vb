''' <summary>
''' Runs one of three group overview reports chosen by the KojPreg string, which must be set before
''' the title or output is requested. ImeIzvestaj and IzvrsiPrikaz both test the same field, so a
''' new report code needs a branch in each.
''' </summary>
Public Class PodgPrGrOrgEd

#Region "Deklaracii"
    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("Tarifi", AktMoznost)
        'This call is required by the Windows Form Designer.
        InitializeComponent()
        'Add any initialization after the InitializeComponent() call
    End Sub
#End Region
    Protected Overrides Function ImeIzvestaj() As String
        If sKojPreg = "GOE" Then Return "Pregled na Grupi na Organizacioni Edinici"
        If sKojPreg = "GPAT" Then Return "Pregled na Grupi na patnici"
        If sKojPreg = "GKUP" Then Return "Pregled na Grupi na Komintenti"
        Return "Pregled na korisnici po grupi"
    End Function
    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("p-pr_gr_orged", 550, fontTekNum, 9, 880)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)

    End Sub
    Protected Overrides Sub DrugoLoad()
    End Sub
    Private Sub PopolniListi()
    End Sub

    Protected Overrides Sub IzvrsiPrikaz()
        ' GOE runs PregGrOrgEd and GPAT runs PregGrPat. Any other value, including an unset one,
        ' runs PregGrKor.
        If sKojPreg = "GOE" Then
            IzvMatic.PregGrOrgEd(KadeIzv)
        ElseIf sKojPreg = "GPAT" Then
            IzvMatic.PregGrPat(KadeIzv)
        Else : IzvMatic.PregGrKor(KadeIzv)
        End If
    End Sub


    Private sKojPreg As String
    Public Property KojPreg() As String
        Get
            Return sKojPreg
        End Get
        Set(ByVal Value As String)
            sKojPreg = Value
        End Set
    End Property
End Class

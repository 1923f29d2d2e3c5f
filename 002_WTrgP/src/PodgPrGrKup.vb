' Collects parameters for the komintent-group overview report and passes them to
' IzvMatic.PregGrKup. NacrtajEkran registers two checked lists and a radio group. DrugoLoad sizes,
' fills and stacks those controls and sets the defaults. IzvrsiPrikaz reads the selections.
Imports CrystalDecisions.CrystalReports.Engine
Public Class PodgPrGrKup

#Region "Deklaracii"
    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("Tarifi", AktMoznost)
        'This call is required by the Windows Form Designer.
        InitializeComponent()
        'Add any initialization after the InitializeComponent() call
    End Sub
#End Region
    Protected Overrides Function ImeIzvestaj() As String
        Return "Pregled na grupi na komintenti"
    End Function
    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("p-pr_gr_orged", 550, fontTekNum, 9, 880)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)
        DodPoleMe("p-gr_Diviz", 15, lblGrKup, lstGrKup)
        DodPoleMe("p-diviz", 15, lblDiviz, lstDiviz)
        NovGroupRadio(grboxOpt, Me, "p-prik_so")
        DodPoleRadio("p-naslov", optNaslov)
        DodPoleRadio("m-komint", optKomint)
        DodPoleRadio("meni-obj", optDiviz)
    End Sub
    Protected Overrides Sub DrugoLoad()
        Me.ActiveControl = lstGrKup
        lstGrKup.Height = 70
        lstGrKup.PopolniLista("GrKup")
        ' Both controls sit at 70 + 50 = 120, just below lstGrKup, so lstGrKup.Height must be set
        ' first.
        lblDiviz.Top = lstGrKup.Height + 50
        lstDiviz.Top = lstGrKup.Height + 50
        lstDiviz.Height = 70
        lstDiviz.PopolniLista("Divizii")
        ' This is computed from lstDiviz.Height alone: 70 + 150 = 220, which is 30 below
        ' lstDiviz's bottom edge at 190.
        grboxOpt.Top = lstDiviz.Height + 150
        optNaslov.Checked = True
        btnEkran.Checked = True
    End Sub
    Private Sub PopolniListi()

    End Sub
    Protected Overrides Function TocnaVisina() As Integer
        Return 580
    End Function
    Protected Overrides Sub IzvrsiPrikaz()
        Dim bit As Boolean = True
        Dim sGrKup As String, sKolona As String, sOpcija As String
        sGrKup = lstGrKup.DajCekiraniSoNavodnici
        sKolona = lstDiviz.DajCekiraniPoNovo
        ' The selected option becomes a one-letter code, N, K or D, which is passed as the last
        ' argument to PregGrKup.
        If optNaslov.Checked = bit Then
            sOpcija = "N"
        ElseIf optKomint.Checked = bit Then
            sOpcija = "K"
        ElseIf optDiviz.Checked = bit Then
            sOpcija = "D"
        End If
        IzvMatic.PregGrKup(KadeIzv, sGrKup, sKolona, sOpcija)
    End Sub

    Private sKojPreg As String
End Class

' Builds a parameter form for a report on groups, lets the user tick groups and divisions and pick
' one display option, then passes those choices to IzvMatic.PregGrArt. The base class drives the
' order: NacrtajEkran lays out the fields and radio group, DrugoLoad fills and positions the lists
' and sets defaults, and IzvrsiPrikaz reads the choices and runs the report.
Imports WTrgP.Pecati
Imports WTrgP.ApstraktniKlasi

Public Class PodgPrGrArt
    Private GreskaProv As New ErrorProvider()
    Private sKojPreg As String

    Sub New(ByVal AktMoznost As String)
        MyBase.New("Tarifi", AktMoznost)

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub
    Protected Overrides Function ImeIzvestaj() As String
        Return "Pregled na grupi na komintenti"
    End Function
    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("p-pr_gr_orged", 550, fontTekNum, 9, 880)

        SetirajParamForma(TipoviMaski.Gusta)
        DodPoleMe("m-grart", 15, lblGrArt, lstGrArt)
        DodPoleMe("p-diviz", 15, lblDiviz, lstDiviz)

        'radio
        NovGroupRadio(grboxOpt, Me, "p-prik_so")
        DodPoleRadio("p-naslov", optNaslov)
        DodPoleRadio("p-art", optKomint)
        DodPoleRadio("p-diviz", optDiviz)

    End Sub
    Protected Overrides Sub DrugoLoad()
        Me.ActiveControl = lstGrArt
        lstGrArt.Height = 70

        lstGrArt.PopolniLista("GrArt")

        ' The division list sits 50 below the group list's height, so with height 70 its top is
        ' 120; the option group goes 150 below, at 220.
        lblDiviz.Top = lstGrArt.Height + 50
        lstDiviz.Top = lstGrArt.Height + 50
        lstDiviz.Height = 70
        lstDiviz.PopolniLista("Divizii")
        grboxOpt.Top = lstDiviz.Height + 150

        ' These defaults ensure a display option and an output target are already chosen before
        ' IzvrsiPrikaz runs.
        optNaslov.Checked = True
        btnEkran.Checked = True
    End Sub

    Private Sub PopolniListi()

    End Sub
    Protected Overrides Function TocnaVisina() As Integer
        Return 580
    End Function
    Protected Overrides Sub IzvrsiPrikaz()
        Dim bKasir As Boolean = True

        Dim sGrupaD As String
        Dim sMagacin As String
        Dim sVidPres As String

        ' Group codes are read with quotes and division codes with a different method, so the two
        ' strings differ in format.
        sGrupaD = lstGrArt.DajCekiraniSoNavodnici()
        sMagacin = lstDiviz.DajCekiraniPoNovo()

        ' Because bKasir is always True, each test only checks which option is selected, and that
        ' option maps to a one-letter code.
        If optNaslov.Checked = bKasir Then
            sVidPres = "N"
        ElseIf optKomint.Checked = bKasir Then
            sVidPres = "K"
        ElseIf optDiviz.Checked = bKasir Then
            sVidPres = "D"
        End If


        IzvMatic.PregGrArt(KadeIzv, sGrupaD, sMagacin, sVidPres)
    End Sub

End Class

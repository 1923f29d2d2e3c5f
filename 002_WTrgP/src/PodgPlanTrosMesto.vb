''' <summary>
''' Builds a one-panel input form for year, sequence number, cost centre, division and
''' organisational unit, and then runs the plan-by-cost-centre view from those values. The base form
''' calls the overridden hooks: NacrtajEkran lays out the fields, DrugoLoad and NaknPoPotv put focus
''' on the year, and IzvrsiPrikaz checks the year before handing the trimmed texts to
''' IzvMater.PregledPlanTrosMesto.
''' </summary>
Public Class PodgPlanTrosMesto

    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)
        InitializeComponent()
    End Sub


    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("meni-prom_art", 550, TekProm.fontTekNum, 9, 880)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)

        NovContainer(Me.pnlLev)
        NovBezGroup()

        DodPoleMe("m-godina", 6, lblGodina, txtGodina)
        DodPoleMe("rbr-zetva", 4, lblRbr, txtRbr)
        DodPoleOpisMe("m-imetrosm", 4, lblTrosM, txtTrosM, lblImeTrosM, 15)
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("p-divizija"), 4, lblDiv, txtDiv, lblImeDiv, 15)
        DodPoleOpisMe("p-OE", 4, lblOrgEd, txtOrgEd, lblImeOrgEd, 15)

        ZavrsiNovBezGroup()
        NovContainer(Me.pnlDesen)
        DefContainer()
    End Sub


    Protected Overrides Sub DrugoLoad()
        Me.ActiveControl = txtGodina
        ' The year box takes at most four characters, which is enough for a year such as 2024.
        txtGodina.MaxLength = 4
    End Sub

    Protected Overrides Sub NaknPoPotv()
        Me.ActiveControl = txtGodina
    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        Return (450)
    End Function

    Protected Overrides Sub IzvrsiPrikaz()
        ' An empty year skips this check and is passed on as it is. A year such as 2009 shows the
        ' message and stops the run.
        If txtGodina.Text <> "" AndAlso Konv.ObjVoInt(txtGodina.Text) < 2010 Then
            Msg.Por("vnesete_validna_godina_2010")
            Exit Sub
        End If

        ' The "G" here matches the value that PregledKadeFors returns.
        IzvMater.PregledPlanTrosMesto("G", txtGodina.Text.Trim, txtRbr.Text.Trim, txtTrosM.Text.Trim, txtDiv.Text.Trim, txtOrgEd.Text.Trim)
    End Sub

    Protected Overrides Function PregledKadeFors() As String
        Return "G"
    End Function

    Protected Overrides Function ImaCrystal() As Boolean
        Return False
    End Function

End Class

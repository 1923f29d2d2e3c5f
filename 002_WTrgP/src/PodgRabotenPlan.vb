''' <summary>
''' A parameter form for a plan report covering an org unit, a date range and a group org unit.
''' DrugoLoad sets the defaults and renames two controls at run time. IzvrsiPrikaz sends the field
''' texts to IzvMater.PregledRabPlan with "E" as the first argument.
''' </summary>
Public Class PodgRabotenPlan
    Inherits WTrgP.PodgOpst

#Region " Windows Form Designer generated code "

    Public Sub New(ByVal AktMoznost As String)

        MyBase.New("", AktMoznost)

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub


#End Region

    Protected Overrides Sub NacrtajEkran()

        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("meni-anal_mat_dok", 550, TekProm.fontTekNum, 9, 880)

        SetirajParamForma(TekProm.TipoviMaski.Gusta)
        NovBezGroup()

        DodPoleOpisMe("a-orged-za-plan", 6, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)
        NadoluTekMe(0.5)
        DodPoleMe("m-datum-plan", 8, lblOd, txtOd)
        ' Places txtDo on the same row, to the right of txtOd, under the shared lblOd caption.
        DodPoleMeDesnoTxt(1, 8, lblOd, txtDo)
        NadoluTekMe(0.5)

        DodPoleOpisMe("m-gr_org_zaliha", 6, lblGOrgEd, txtGOrgEd, lblGImeOrgEd, 10)

        ZavrsiNovBezGroup()
        DefContainer()

    End Sub

    Protected Overrides Sub DrugoLoad()
        Me.ActiveControl = txtOrgEd
        txtOd.Value = Date.Today
        ' The default range runs from today to 30 days later, which is 31 calendar days counting
        ' both ends.
        txtDo.Value = Date.Today.AddDays(30)
        btnPreview.Checked = True
        IminjataPostavi()
        GreskaProv.SetIconAlignment(txtOrgEd, ErrorIconAlignment.MiddleLeft)
    End Sub

    Private Sub IminjataPostavi()
        ' Code that finds these controls by name must use the new names.
        txtOrgEd.Name = "tOrgEd"
        txtGOrgEd.Name = "tGOrgEd"
    End Sub

    Protected Overrides Sub NaknPoPotv()
        Me.ActiveControl = txtOrgEd
    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        Return 480
    End Function

    Protected Overrides Sub IzvrsiPrikaz()
        ' The dates are converted from the boxes' Text rather than from Value, and the group org
        ' unit passes through Konv.ObjVoStr.
        IzvMater.PregledRabPlan("E", txtOrgEd.Text, Konv.ObjVoStr(txtGOrgEd.Text), Konv.ObjVoDate(txtOd.Text), Konv.ObjVoDate(txtDo.Text))
    End Sub

    Protected Overrides Function DefMeniLevo() As String()
        ' Menu keys for the left side; the first entry is empty.
        Return New String() {"", "a-planproizdn", "a-kartart", "a-tekzal"}
    End Function

End Class

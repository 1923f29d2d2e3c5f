''' <summary>
''' A parameter form for the entry-count report, built on PodgOpst. NacrtajEkran lays out an
''' organisational-unit field with its name label, a from/to date pair on one row and a checkbox.
''' DrugoLoad then sets the defaults, and IzvrsiPrikaz passes the chosen range to
''' IzvMater.BrojVlezovi, or no range when the checkbox is ticked.
''' </summary>
Public Class PodgBrojVlezovi
    Inherits PodgOpst

    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost, True)
        Call InitializeComponent()
    End Sub
    Protected Overrides Function ImeIzvestaj() As String
    End Function
    Protected Overrides Function ImeInterno() As String
    End Function
    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me
        Call OpstiPodatociForma("meni-toplist", 550, TekProm.fontTekNum, 9, 880)
        Call SetirajParamForma(TekProm.TipoviMaski.Gusta)

        Call NovContainer(pnlLev)
        Call NovBezGroup()
        Call DodPoleOpisMe("p-OE", 6, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)

        Call DodPoleMe("m-datdok", 8, lblDatOd, txtDatOd)
        ' The end date goes on the same row as the start date, to the right of it, rather than on
        ' a new line.
        Call DodPoleMeDesnoTxt(1, 8, lblDatDo, txtDatDo)
        Call DodPoleMe("prazen", 9, lblch, chSite)
        Call ZavrsiNovBezGroup()
        Call NovContainer(pnlDesen)

        Call DefContainer()
    End Sub
    Protected Overrides Sub DrugoLoad()
        Me.ActiveControl = txtOrgEd
        ' The start date defaults to seven days before today; for example, if today is the 10th,
        ' the range starts on the 3rd.
        txtDatOd.Value = Today.AddDays(-7)
        chSite.Text = resTek.GetStrRob("p-check")
    End Sub

    Protected Overrides Sub NaknPoPotv()
        Me.ActiveControl = txtOrgEd
    End Sub
    Protected Overrides Sub IzvrsiPrikaz()
        Dim datOd, datDo As String
        ' When chSite is ticked, datOd and datDo stay Nothing, so the report gets no date limits.
        If Not chSite.Checked Then
            datOd = txtDatOd.Value
            datDo = txtDatDo.Value
        End If

        Call IzvMater.BrojVlezovi(KadeIzv, datOd, datDo, Nothing)

    End Sub

    Private Sub txtDat_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDatOd.ValueChanged, txtDatDo.ValueChanged
        ' Editing either date clears the checkbox, so the next report uses the edited range
        ' instead of ignoring it.
        chSite.CheckState = False
    End Sub
End Class

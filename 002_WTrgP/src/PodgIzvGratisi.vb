''' <summary>
''' Builds a report-parameter form on the PodgOpst base. NacrtajEkran lays out the txtOrgEd and
''' txtGrOrgEd code fields, a date range and the chPoKup checkbox, and DrugoLoad then fills in
''' defaults. IzvrsiPrikaz turns the checkbox into a "D"/"N" flag and hands everything to
''' IzvMater.IzvDadGrat together with the base form's KadeIzv.
''' </summary>
Public Class PodgIzvGratisi
    Inherits PodgOpst

    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    Protected Overrides Function ImeIzvestaj() As String
        Return ""
    End Function

    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me

        OpstiPodatociForma("a-promtar", 550, TekProm.fontTekNum, 9, 880)

        SetirajParamForma(TekProm.TipoviMaski.Gusta)
        NovContainer(pnlLev)
        NovBezGroup()
        NadoluTekMe(0.05)
        DodPoleOpisMe("p-OE", 6, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)
        DodPoleOpisMe("p-gr_orged", 10, lblGrOrgEd, txtGrOrgEd, lblImeGrOrgEd, 10)
        NadoluTekMe(1.6)
        DodPoleMe("m-datdok", 8, lblOd, txtOd)
        ' txtDo sits on the same row as txtOd and shares lblOd, so the date range has only one
        ' caption.
        DodPoleMeDesnoTxt(1, 8, lblOd, txtDo)
        DodPoleMe("prazen", 10, lblPoKup, chPoKup)
        ZavrsiNovBezGroup()

        NovContainer(pnlDesen)
        DefContainer()
    End Sub

    Protected Overrides Sub DrugoLoad()
        Me.ActiveControl = txtOrgEd
        chPoKup.Text = resTek.GetStrRob("p-prod_kup")
        ' The checkbox starts checked, so IzvrsiPrikaz sends "D" unless the user clears it.
        chPoKup.Checked = True

    End Sub

    Protected Overrides Sub NaknPoPotv()
        Me.ActiveControl = txtOrgEd
    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        Return ZgolemenaVisina(2.8)
    End Function

    Protected Overrides Sub IzvrsiPrikaz()
        Dim grorg As String = ""
        Dim pokup As String


        ' Any state other than checked, including indeterminate, maps to "N".
        If chPoKup.Checked = True Then
            pokup = "D"
        Else
            pokup = "N"
        End If

        IzvMater.IzvDadGrat(KadeIzv, txtOrgEd.Text, txtGrOrgEd.Text, txtOd.Value, txtDo.Value, pokup)

    End Sub

#Region " Objekti "

    Private Sub txtGrOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtGrOrgEd.Validated

        ' A non-blank group code clears txtOrgEd, so the field entered last wins and the unit
        ' filter is not sent alongside it. A blank group code leaves txtOrgEd untouched.
        If txtGrOrgEd.Text.Trim <> "" Then
            txtOrgEd.Text = ""
        End If
    End Sub
#End Region

End Class

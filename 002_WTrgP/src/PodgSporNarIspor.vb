' Builds and runs a report form, on top of PodgOpst, that takes a partner or partner group, order
' types and an optional date range. NacrtajEkran lays out the inputs and DrugoLoad fills in their
' starting values. IzvrsiPrikaz reads the choices and passes them with KadeIzv to
' IzvKomerc.SporNarIsporPoPat. The Validated handlers keep the partner and partner-group boxes
' from both holding a value. The date handlers clear the "all" checkbox so that edited dates are
' used.
Imports System.ComponentModel
Public Class PodgSporNarIspor
    Inherits PodgOpst

    Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost, False)
        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
    End Sub

    Protected Overrides Function ImeIzvestaj() As String
        Return ""
    End Function

    Protected Overrides Sub NacrtajEkran()

        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("meni-anal_mat_dok", 550, TekProm.fontTekNum, 9, 880)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)



        ' All input rows go into the left panel; the right panel is only opened as the container
        ' once the left group is closed.
        NovContainer(pnlLev)
        NovBezGroup()

        NadoluTekMe(0.01)

        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("m-patnik"), 6, lblPatnik, txtPat, lblImePat, 10)
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("p-gr_pat"), 5, lblGrPat, txtGrPat, lblImeGrPat, 10)

        NadoluTekMe(1)
        DodPoleMe("p-tipnar", 10, lblLstTipNar, lstTipNar)

        NadoluTekMe(2.2)
        DodPoleMe("datum", 8, lblOd, txtOd)
        ' txtDo sits to the right of txtOd and shares lblOd, so the range shows under one label.
        DodPoleMeDesnoTxt(1, 8, lblOd, txtDo)
        DodPoleMe("prazen", 12, lblch, chSite)

        ZavrsiNovBezGroup()
        NovContainer(pnlDesen)

        DefContainer()

    End Sub


    Protected Overrides Sub DrugoLoad()

        ActiveControl = txtPat

        ' Only the start date gets a default, the first date of the current year as PrvDatumGod
        ' returns it.
        txtOd.Value = PrvDatumGod(Now)

        chSite.Text = resTek.GetStrRob("p-check")
        ' Checking happens after the date is set, so even if setting txtOd.Value raises
        ' ValueChanged and unchecks the box, the form still opens checked.
        chSite.Checked = True
        lstTipNar.Height = 80
        lstTipNar.Width = 200
        lstTipNar.PopolniLista("TipNarac")
    End Sub

    Protected Overrides Sub NaknPoPotv()
        ActiveControl = txtPat
    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        Return ZgolemenaVisina(2.9)
    End Function

    Protected Overrides Sub IzvrsiPrikaz()
        Dim sOd As String
        Dim sDo As String
        Dim sKoiTipNar As String

        sKoiTipNar = lstTipNar.DajCekiraniPoNovo()
        ' CheckState 0 is Unchecked. Only then are the dates read; otherwise sOd and sDo stay
        ' Nothing and no range is passed.
        If Me.chSite.CheckState = 0 Then
            sOd = txtOd.Value
            sDo = txtDo.Value
        End If
        IzvKomerc.SporNarIsporPoPat(KadeIzv, sOd, sDo, txtPat.Text, txtGrPat.Text, sKoiTipNar)

    End Sub

    ''' <summary>
    ''' Any edit to either date unchecks chSite, so the chosen range takes effect without the user
    ''' clearing the box.
    ''' </summary>
    Private Sub txtOd_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtOd.ValueChanged, txtDo.ValueChanged
        chSite.CheckState = 0
    End Sub
    ''' <summary>
    ''' A non-empty partner clears the group. An empty entry leaves the group as it is, so at most
    ''' one of the two is filled after validation.
    ''' </summary>
    Private Sub txtPat_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPat.Validated
        If txtPat.Text <> "" Then
            txtGrPat.Text = ""
        End If
    End Sub

    Private Sub txtGrPat_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtGrPat.Validated
        If txtGrPat.Text <> "" Then
            txtPat.Text = ""
        End If
    End Sub

End Class

''' <summary>
''' Form that filters a report by organisational unit or group of units, date range, article range,
''' group, subgroup and brand. It passes these to IzvKomerc.ProdVratZitoProdZL with the fixed first
''' argument "G" and the KojIzv value given to the constructor. Checking chSite drops the date
''' bounds; changing either date clears that box again.
''' </summary>
Public Class PodgProdVratProdZL
    Dim GreskaProv As New ErrorProvider
    Dim sKojIzv As String

    Public Sub New(ByVal AktMoznost As String, ByVal KojIzv As String)
        MyBase.New("", AktMoznost, True)
        InitializeComponent()
        ' Only stored here; it is forwarded unchanged as the last report argument.
        sKojIzv = KojIzv
    End Sub

    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("meni-toplist", 550, TekProm.fontTekNum, 9, 880)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)
        NovContainer(pnlLev)
        NovBezGroup()

        DodPoleOpisMe("p-OE", 6, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)
        DodPoleOpisMe("p-gr_orged", 6, lblGOrgEd, txtGOrgEd, lblGImeOrgEd, 10)
        DodPoleMe("datum", 8, lblOd, txtOd)
        DodPoleMeDesnoTxt(1, 8, lblOd, txtDo)
        DodPoleMe("prazen", 10, lblch, chSite)
        DodPoleOpisMe("p-art_od", 6, lblArt, txtArtOd, lblImeArt, 15)
        DodPoleOpisMe("p-art_do", 6, lblArtDo, txtArtDo, lblImeArtDo, 15)
        DodPoleOpisMe("Grupa", 6, lblGr, txtGr, lblImeGr, 10)
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("Podgrupa"), 6, lblPodg, txtPodg, lblImePodg, 10)
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("brand"), 4, lblBrand, txtBrand, lblImeBrand, 10)

        ZavrsiNovBezGroup()
        DefContainer()
    End Sub

    Protected Overrides Sub DrugoLoad()
        Me.ActiveControl = txtOrgEd
        chSite.Text = resTek.GetStrRob("p-check")
        txtOd.Value = DatVre.PrvDatumGod(Now)
    End Sub

    Protected Overrides Sub NaknPoPotv()
        Me.ActiveControl = txtOrgEd
    End Sub
    Protected Overrides Function TocnaVisina() As Integer
        Return ZgolemenaVisina(2.9)
    End Function
    Protected Overrides Sub IzvrsiPrikaz()
        Dim sDatOd As String = ""
        Dim sDatDo As String = ""

        ' Both dates are sent only when chSite is unchecked; otherwise both stay empty strings.
        If chSite.Checked = False Then
            sDatOd = Konv.ObjVoStr(txtOd.Value)
            sDatDo = Konv.ObjVoStr(txtDo.Value)
        End If
        IzvKomerc.ProdVratZitoProdZL("G", txtOrgEd.Text, txtGOrgEd.Text, sDatOd, sDatDo, txtArtOd.Text, txtArtDo.Text, txtGr.Text, txtPodg.Text, txtBrand.Text.Trim, sKojIzv)
    End Sub

    ''' <summary>
    ''' Editing either date unchecks chSite, so the newly chosen dates take effect.
    ''' </summary>
    Private Sub txtOd_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOd.ValueChanged, txtDo.ValueChanged
        chSite.CheckState = CheckState.Unchecked
    End Sub

    Private Sub txtGOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtGOrgEd.Validated
        ' Entering a group of units clears the single unit, so the report gets only one of the two
        ' unit filters filled.
        If txtGOrgEd.Text.Trim <> "" Then txtOrgEd.Text = ""
    End Sub
End Class

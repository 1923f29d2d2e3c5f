' Builds a filter form on the PodgOpst base and hands the entered filters to IzvKomerc.Izlozenost.
' NacrtajEkran lays out the controls on two tabs, DrugoLoad fills and positions them, and
' IzvrsiPrikaz reads them. The two validation handlers keep the organisational-unit pair from both
' holding a value.
Option Strict On
Option Explicit On 


Partial Public Class PodgIzlozenostArt
    Inherits PodgOpst

    ''' <summary>
    ''' Field initializer, so it runs before the constructor body. A comma list such as "A,B"
    ''' becomes two entries, which DrugoLoad uses to pre-check matching items in lstTipDokProd.
    ''' </summary>
    Private sTipDokProd() As String = Split(TekParam.TipDokProd, ",")

    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost, True)
        InitializeComponent()
    End Sub

    Protected Overrides Function ImeInterno() As String
        ' The internal name is ImeNaUserot with the fixed suffix "ProdSporedba" appended.
        Return ImeNaUserot & "ProdSporedba"
    End Function

    Protected Overrides Function ImeIzvestaj() As String
        Return ""
    End Function

    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("meni-prom_art", 550, TekProm.fontTekNum, 9, 880)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)

        ' The first tab holds the general filters: organisational unit, dates, salesman, partner
        ' and article range. The "podelba" tab holds the seven grouped fields.
        NovContainer(pnlLev)
        NovTabCelAnchorGore(MojTabCel, 405)
        NovTabEden("prazen", MojTabOsnoven, MojTabCel)
        NovContainer(MojTabOsnoven)

        NovBezGroup()
        DodPoleOpisMe("p-OE", 6, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)
        DodPoleOpisMe("p-gr_orged", 6, lblGOrgEd, txtGOrgEd, lblGImeOrgEd, 10)

        DodPoleMe("m-datdok", 8, lblOd, txtOd)
        ' txtDo sits to the right of txtOd on the same row and shares lblOd, so the two form one
        ' date range.
        DodPoleMeDesnoTxt(1, 8, lblOd, txtDo)
        DodPoleMe("prazen", 10, lblCh, chSite)

        ' These captions come from AltIm.NajdiOpcImeMaska, while the neighbouring captions are
        ' fixed keys.
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("p-komerc"), 6, lblPatnik, txtPat, lblImePat, 10)
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("p-gr_pat"), 6, lblGrPat, txtGrPat, lblImeGrPat, 10)
        DodPoleOpisMe("komint", 6, lblKom, txtKom, lblImeKom, 10)

        DodPoleOpisMe("p-art_od", 6, lblArt, txtArtOd, lblImeArt, 10)
        DodPoleOpisMe("p-art_do", 6, lblArtDo, txtArtDo, lblImeArtDo, 10)
        ZavrsiNovBezGroup()

        NovTabEden("podelba", MojTabPrv, MojTabCel)
        NovContainer(MojTabPrv)
        NovGroup(grboxPodKom, MojTabPrv, "p-pod_kom")
        DodPoleOpis(AltIm.NajdiOpcImeMaska("meni-kdr1"), 4, lblPod1, txtPod1, lblImePod1, 10)
        DodPoleOpis(AltIm.NajdiOpcImeMaska("meni-kdr2"), 4, lblPod2, txtPod2, lblImePod2, 10)
        DodPoleOpis(AltIm.NajdiOpcImeMaska("meni-kdr3"), 4, lblPod3, txtPod3, lblImePod3, 10)
        DodPoleOpis(AltIm.NajdiOpcImeMaska("podelba4"), 4, lblPod4, txtPod4, lblImePod4, 10)
        DodPoleOpis(AltIm.NajdiOpcImeMaska("podelba5"), 4, lblPod5, txtPod5, lblImePod5, 10)
        DodPoleOpis(AltIm.NajdiOpcImeMaska("podelba6"), 4, lblPod6, txtPod6, lblImePod6, 10)
        DodPoleOpis(AltIm.NajdiOpcImeMaska("podelba7"), 4, lblPod7, txtPod7, lblImePod7, 10)
        ZavrsiGroup(390)
        NovContainer(pnlDesen)
        DefContainer()
    End Sub

    Private Sub txtOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOrgEd.Validated
        ' Typing a unit clears the group field, and the handler below does the reverse. After
        ' validation, at most one of the two still holds text.
        If Not txtOrgEd.Text = "" Then txtGOrgEd.Text = ""
    End Sub

    Private Sub txtGOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtGOrgEd.Validated
        If Not txtGOrgEd.Text = "" Then txtOrgEd.Text = ""
    End Sub

    Protected Overrides Sub DrugoLoad()
        Me.ActiveControl = txtOrgEd
        txtOd.Value = Date.Today
        chSite.Text = resTek.GetStrRob("p-check")
        ' The list must be filled from the stored procedure before CekirajOdLista runs, or there
        ' would be no items to check.
        lstTipDokProd.PopolLstOdProcedura("sp_PodigniMatTipDok", "sifra_za", "1")
        lstTipDokProd.CekirajOdLista(sTipDokProd)
        lstTipDokProd.Height = 120
        lstTipDokProd.Width = 200
        lstTipDokProd.Top += 50
        ' The label is aligned only after the list has moved down 50, so it follows the list's new
        ' position.
        lblTipDokProd.Top = lstTipDokProd.Top
        grboxPodKom.Top -= 20
        grboxPodArt.Top -= 30
        grboxPodArt.BringToFront()

        IminjataPostavi()
        btnEkran.Checked = True
    End Sub

    Private Sub IminjataPostavi()
        ' These renames happen after layout, so the layout calls already used the original control
        ' names.
        Me.txtOrgEd.Name = "tOrgEd" : Me.txtGOrgEd.Name = "tGOrgEd" : Me.txtKom.Name = "tKom"
        Me.txtPod1.Name = "tPod1" : Me.txtPod2.Name = "tPod2" : Me.txtPod3.Name = "tPod3"
        Me.txtPod4.Name = "tPod4" : Me.txtPod5.Name = "tPod5"
        Me.txtPod6.Name = "tPod6" : Me.txtPod7.Name = "tPod7"
        Me.txtPat.Name = "tPat"
        Me.txtTipKup.Name = "tTipKup" : Me.txtKom.Name = "tKom"
        Me.txtArtOd.Name = "tArtOd" : Me.txtArtDo.Name = "tArtDo"
    End Sub

    Protected Overrides Sub NaknPoPotv()
        Me.ActiveControl = txtOrgEd
    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        Return ZgolemenaVisina(2.9F)
    End Function

    Protected Overrides Sub IzvrsiPrikaz()
        Dim sTipDoks As String
        Dim sOd As String
        Dim sDo As String

        sTipDoks = lstTipDokProd.DajCekiraniPoNovo

        ' The range is sent only when chSite is unchecked (state 0). Checked or indeterminate
        ' states send empty strings for both bounds. Convert.ToString formats the dates using the
        ' current culture.
        If chSite.CheckState = 0 Then
            sOd = Convert.ToString(txtOd.Value)
            sDo = Convert.ToString(txtDo.Value)
        Else
            sOd = ""
            sDo = ""
        End If

        ' The arguments are positional, so adding or reordering a filter means keeping this order
        ' in step with the Izlozenost parameter list.
        IzvKomerc.Izlozenost(KadeIzv, txtOrgEd.Text, txtGOrgEd.Text, sOd, sDo, txtPat.Text, txtGrPat.Text, txtKom.Text, txtPod1.Text, txtPod2.Text, txtPod3.Text, txtPod4.Text, txtPod5.Text, txtPod6.Text, txtPod7.Text, txtArtOd.Text, txtArtDo.Text)
    End Sub

    Protected Overrides Function DefMeniLevo() As String()
        Dim sMeni() As String
        Return sMeni
    End Function
End Class

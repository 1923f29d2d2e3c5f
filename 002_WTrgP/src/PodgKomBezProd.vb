''' <summary>
''' Builds a report-parameter form, fills in its defaults, and passes every chosen filter to
''' IzvKomerc.KomBezProd when the report is run. NacrtajEkran lays out two tabs on the left panel
''' (main filters, then the customer and article division codes) and a right panel with brand, city,
''' region and the "komerc_od_raspr" check box. DrugoLoad sets default values, fills the city and
''' region lists, and sizes the group buttons. GrKupObj and GrArt are filled only by the two popups'
''' VratiPodatoci callbacks and are passed to the report as they stand, so they stay Nothing until a
''' popup returns a value. PrikGrKup is read once per instance and decides whether the panel holding
''' the two group buttons is built at all.
''' </summary>
Public Class PodgKomBezProd
    ''' <summary>
    ''' This field initializer runs before the constructor body, so the parameter is read and
    ''' trimmed once, when the form object is created.
    ''' </summary>
    Private PrikGrKup As String = TekParam.ZemiStr("PrikgrKup").Trim
    Private GrKupObj As String
    Private GrArt As String

    Public Sub New(ByVal AktMoznost As String)
        'Win Form Designer
        MyBase.New("", AktMoznost, True)
        InitializeComponent()
        'End Win Form...
    End Sub
    Protected Overrides Function ImeIzvestaj() As String
        Return "KOMINTENTI BEZ IZVR[ENA PRODA@BA"
    End Function
    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("meni-toplist", 550, TekProm.fontTekNum, 9, 880)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)

        'TabControl so 2 taba
        'Na 1-viot tab site promenlivi, a na 2-riot samo podesuvanja

        NovContainer(pnlLev)
        NovTabCelAnchorGore(MojTabCel, 385)
        NovTabEden("prazen", MojTabOsnoven, MojTabCel)
        NovContainer(MojTabOsnoven)

        NovGroup(grboxSelect, MojTabOsnoven, "prazen")
        DodPoleOpis("p-OE", 6, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)
        DodPole("m-datdok", 8, lblOd, txtOd)
        ' Puts txtDo on the same row as txtOd, to the right of it, under the shared label lblOd.
        DodPoleDesnoTxt(1, 8, lblOd, txtDo)
        DodPole("prazen", 9, lblch, chSite)
        DodPoleOpis(AltIm.NajdiOpcImeMaska("p-komerc"), 6, lblPatnik, txtPat, lblImePat, 10)

        DodPole("meni-komint", 6, lblSifra, txtSifraOd)
        DodPoleDesnoTxt(1, 6, lblSifra, txtSifraDo)
        ' lblImeSifraOd is passed as both the label and the field; DrugoLoad later aligns its Left
        ' with lblSifra.
        DodPole("prazen", 30, lblImeSifraOd, lblImeSifraOd)
        DodPole("m-aktiven", 2, lblAktKom, txtAktKom, lblDodAktKom, "m-dod-dane")

        ZavrsiGroup(390)

        NovBezGroup()
        DodPoleOpisMe("p-art_od", 6, lblArt, txtArtOd, lblImeArt, 15)
        DodPoleOpisMe("p-art_do", 6, lblArtDo, txtArtDo, lblImeArtDo, 15)
        DodPoleOpisMe("Grupa", 6, lblGr, txtGr, lblImeGr, 10)
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("Podgrupa"), 6, lblPodg, txtPodg, lblImePodg, 10)

        ZavrsiNovBezGroup()


        NovTabEden("podelba", MojTabPodelba, MojTabCel)
        NovContainer(MojTabPodelba)

        NovGroup(grboxPodKom, MojTabPodelba, "p-pod_kom")
        DodPoleOpis(AltIm.NajdiOpcImeMaska("meni-kdr1"), 4, lblPod1, txtPod1, lblImePod1, 10)
        DodPoleOpis(AltIm.NajdiOpcImeMaska("meni-kdr2"), 4, lblPod2, txtPod2, lblImePod2, 10)
        DodPoleOpis(AltIm.NajdiOpcImeMaska("meni-kdr3"), 4, lblPod3, txtPod3, lblImePod3, 10)
        DodPoleOpis(AltIm.NajdiOpcImeMaska("podelba4"), 4, lblPod4, txtPod4, lblImePod4, 10)
        DodPoleOpis(AltIm.NajdiOpcImeMaska("podelba5"), 4, lblPod5, txtPod5, lblImePod5, 10)
        ZavrsiGroup(390)

        NovGroup(grboxPodArt, MojTabPodelba, "p-pod_art")
        DodPoleOpis(AltIm.NajdiOpcImeMaska("p-pod_art1"), 4, lblDr1, txtDrugo1, lblImeDr1, 15)

        DodPoleOpis(AltIm.NajdiOpcImeMaska("p-pod_art2"), 4, lblDr2, txtDrugo2, lblImeDr2, 15)

        DodPoleOpis(AltIm.NajdiOpcImeMaska("p-pod_art3"), 4, lblDr3, txtDrugo3, lblImeDr3, 15)

        DodPoleOpis(AltIm.NajdiOpcImeMaska("p-pod_art4"), 4, lblDr4, txtDrugo4, lblImeDr4, 15)
        DodPoleOpis(AltIm.NajdiOpcImeMaska("p-pod_art5"), 4, lblDr5, txtDrugo5, lblImeDr5, 15)
        ZavrsiGroup(390)

        ' Called while the layout is built, after both tabs and before the right panel; it adds
        ' nothing unless PrikGrKup is "D".
        DodajPanelGrKupArt()

        NovContainer(pnlDesen)
        NovBezGroup()
        NadoluTekMe(0.01)
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("brand"), 4, lblBrands, txtBrandOd, lblImeBrand, 10)
        DodPoleOpisMe("zbbrand", 6, lblSifZbiren, txtSifZbiren, lblImeSifZbiren, 10)
        DodPoleMe(AltIm.NajdiOpcImeMaska("p-grad"), 10, lblGradovi, lstGradovi)
        NadoluTekMe(1.2)
        DodPoleMe("prazen", 18, lblKomKajPat, chKomKajPat)
        DodPoleMe("m-region", 12, lblReg, lstReg)

        NadoluTekMe(1.2)
        ZavrsiNovBezGroup()

        DefContainer()
    End Sub
    Private Sub DodajPanelGrKupArt()
        ' When the parameter is anything other than "D", the buttons and their panel are never
        ' placed on the form by this method.
        If PrikGrKup = "D" Then
            With Me.btnGrArt
                .Size = New System.Drawing.Size(35, 20)
                .Location = New System.Drawing.Point(5, 48)
            End With

            With Me.btnGrKup
                .Size = New System.Drawing.Size(35, 20)
                .Location = New System.Drawing.Point(4, 5)
            End With

            With Me.pnlGrArtKup
                .Size = New System.Drawing.Size(130, 90)
                .Location = New System.Drawing.Point(210, 440)

                ' The buttons become children of the panel, so the locations set above are
                ' relative to the panel and not to the form.
                .Controls.AddRange(New System.Windows.Forms.Control() {btnGrArt, btnGrKup})
                ' DrugoLoad assigns a different BackColor to this same panel, so the colour that
                ' shows is whichever assignment runs last.
                .BackColor = Color.FromArgb(214, 214, 231)
            End With

            Me.Controls.AddRange(New System.Windows.Forms.Control() {pnlGrArtKup})
        End If
    End Sub
    Protected Overrides Sub DrugoLoad()
        Me.ActiveControl = txtOrgEd
        chSite.Text = resTek.GetStrRob("p-check")
        ' If assigning Value raises ValueChanged, the handler below clears chSite, so the date
        ' range starts out in use.
        txtOd.Value = DatVre.PrvDatumGod(Now)
        lstGradovi.Height = 60
        lstGradovi.Width = 200
        lstGradovi.PopolniLista("Grad")
        lblImeSifraOd.Left = lblSifra.Left

        lstReg.Height = 60
        lstReg.Width = 200
        lstReg.PopolniLista("Gregion")
        ' The active-customer filter starts as "D".
        txtAktKom.Text = "D"

        btnGrKup.Text = resTek.GetStrRob("p-gr_Diviz")
        ' These sizes replace the 35x20 size given in DodajPanelGrKupArt.
        btnGrKup.Height = 40
        btnGrKup.Width = 110

        btnGrArt.Text = resTek.GetStrRob("m-grart")
        btnGrArt.Height = 40
        btnGrArt.Width = 110
        pnlGrArtKup.BackColor = Color.FromArgb(204, 232, 214)
        chKomKajPat.Text = resTek.GetStrRob("komerc_od_raspr")
    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        Return ZgolemenaVisina(2.9)
    End Function
    Protected Overrides Sub NaknPoPotv()
        Me.ActiveControl = txtOrgEd

    End Sub

    ''' <summary>
    ''' Gathers every filter into a single call to IzvKomerc.KomBezProd, together with KadeIzv.
    ''' </summary>
    Protected Overrides Sub IzvrsiPrikaz()
        Dim WPoUsl As Boolean = True
        Dim OdDatum As String
        Dim DoDatum As String
        OdDatum = ""
        DoDatum = ""
        Dim Gradovi As String = lstGradovi.DajCekiraniPoNovo
        Dim Reg As String = lstReg.DajCekiraniPoNovo
        Dim KajPat As DaNe = DaNe.Ne

        ' When chSite is checked, both dates stay empty strings and no date range is sent.
        ' Otherwise the values are converted with Convert.ToString, which uses the current
        ' culture's format.
        If chSite.Checked = False Then
            OdDatum = Convert.ToString(txtOd.Value)
            DoDatum = Convert.ToString(txtDo.Value)
        End If
        ' WPoUsl is always True, so this simply tests whether the box is checked.
        If chKomKajPat.Checked = WPoUsl Then
            KajPat = DaNe.Da
        End If
        ' Only the article range and txtPod2 are trimmed; every other text field is passed exactly
        ' as typed. GrKupObj and GrArt are Nothing if their popups never returned a value.
        IzvKomerc.KomBezProd(KadeIzv, _
                             txtOrgEd.Text, txtPat.Text, OdDatum, DoDatum, _
                             txtArtOd.Text.Trim, txtArtDo.Text.Trim, _
                             txtSifraOd.Text, txtSifraDo.Text, _
                             txtGr.Text, txtPodg.Text, _
                             txtBrandOd.Text, txtSifZbiren.Text, _
                             txtPod1.Text, txtPod2.Text.Trim, txtPod3.Text, txtPod4.Text, txtPod5.Text, _
                             txtDrugo1.Text, txtDrugo2.Text, txtDrugo3.Text, txtDrugo4.Text, txtDrugo5.Text, Reg, Gradovi, txtAktKom.Text, GrKupObj, GrArt, KajPat)
    End Sub

    ''' <summary>
    ''' Changing either date unchecks chSite, so that the edited range is actually applied when the
    ''' report runs.
    ''' </summary>
    Private Sub txtOd_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOd.ValueChanged
        chSite.CheckState = CheckState.Unchecked
    End Sub

    Private Sub txtDo_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDo.ValueChanged
        chSite.CheckState = CheckState.Unchecked
    End Sub

    ''' <summary>
    ''' Opens the customer-group popup; its choice arrives later through wPopUpKomint_VratiPodatoci.
    ''' </summary>
    Private Sub btnGrKup_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnGrKup.Click
        wPopUpKomint.Aktiviraj()
    End Sub

    ''' <summary>
    ''' The handler ignores its Grkup argument and reads the popup's GrKup property instead.
    ''' </summary>
    Private Sub wPopUpKomint_VratiPodatoci(ByVal Grkup As String) Handles wPopUpKomint.VratiPodatoci
        Me.GrKupObj = wPopUpKomint.GrKup
    End Sub

    Private Sub btnGrArt_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnGrArt.Click
        wPopUpArt.Aktiviraj()
    End Sub

    ''' <summary>
    ''' As with the customer popup, the value is read from wPopUpArt.GrArt, not from the event
    ''' argument, and kept until the next callback.
    ''' </summary>
    Private Sub wPopUpArt_VratiPodatoci(ByVal Grkup As String) Handles wPopUpArt.VratiPodatoci
        Me.GrArt = wPopUpArt.GrArt
    End Sub
End Class

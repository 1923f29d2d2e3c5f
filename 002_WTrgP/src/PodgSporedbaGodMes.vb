''' <summary>
''' A report-filter form built on PodgOpst that collects criteria for a sales comparison and hands
''' them to IzvKomerc.Sporedba_Prod_GodMes. NacrtajEkran lays out the fields on a left panel of tabs
''' and a right panel, DrugoLoad fills lists and sets defaults, and IminjataPostavi then renames the
''' controls. IzvrsiPrikaz reads the controls, checks the decimal count, fixes several codes and
''' makes a single positional call to the report. The two Validated handlers keep the organisational
''' unit and its group from both holding a value.
''' </summary>
Public Class PodgSporedbaGodMes
    Inherits PodgOpst
    ''' <summary>
    ''' Built once when the form is created by splitting the comma-separated TekParam.TipDokProd;
    ''' for example "10,20" gives {"10","20"}, and DrugoLoad checks these entries in lstTipDokProd.
    ''' </summary>
    Private sTipDokProd() As String = Split(TekParam.TipDokProd, ",")

    Public Sub New(ByVal AktMoznost As String)
        ' The base constructor runs before InitializeComponent, so the base receives an empty
        ' first argument, the caller's option and True before any designer control exists.
        MyBase.New("", AktMoznost, True)
        InitializeComponent()
    End Sub

    Protected Overrides Function ImeInterno() As String
        ' The name is the value of modPrv.ImeNaUserot followed by "ProdSporedba", so it changes
        ' with that prefix.
        Return modPrv.ImeNaUserot & "ProdSporedba"
    End Function

    Protected Overrides Function ImeIzvestaj() As String
        Return ""
    End Function

    ''' <summary>
    ''' Each NovContainer, NovGroup, NovGroupRadio or NovBezGroup call is closed by a matching
    ''' Zavrsi or DefContainer call, and the fields added in between are placed in the order
    ''' written, so moving a line changes its position or container.
    ''' </summary>
    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("meni-prom_art", 550, TekProm.fontTekNum, 9, 880)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)
        NovContainer(pnlLev)
        NovTabCelAnchorGore(MojTabCel, 405)
        NovTabEden("prazen", MojTabOsnoven, MojTabCel)
        NovContainer(MojTabOsnoven)
        NovBezGroup()

        DodPoleOpisMe("p-OE", 6, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)
        DodPoleOpisMe("p-gr_orged", 6, lblGOrgEd, txtGOrgEd, lblGImeOrgEd, 10)
        DodPoleMe("m-datdok", 8, lblOd, txtOd)
        ' txtDo is placed to the right of txtOd and shares lblOd, giving a from/to date pair on
        ' one row.
        DodPoleMeDesnoTxt(1, 8, lblOd, txtDo)
        ZavrsiNovBezGroup()
        ' The two radio buttons in this group decide the letter codes that IzvrsiPrikaz sends to
        ' the report.
        NovGroupRadio(grboxOpt, MojTabOsnoven, "p-prik")
        DodPoleRadio("m-komint", optKolic)
        DodPoleRadio("kolkubrand", optBrendKol)
        ZavrsiGroupRadio(190)
        NovBezGroup()
        NadoluTekMe(0.1)
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("p-divizija"), 3, lblDivizija, txtDivizija, lblImeDivizija, 20)
        ZavrsiNovBezGroup()
        NovTabEden("p-pod_kom", MojTabPrv, MojTabCel)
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
        NovTabEden("podelba", MojTabPodelba, MojTabCel)
        NovContainer(MojTabPodelba)
        NovGroup(grboxPodArt, MojTabPodelba, "")

        DodPoleOpis(AltIm.NajdiOpcImeMaska("p-pod_art1"), 4, lblDr1, txtDrugo1, lblImeDr1, 15)
        DodPoleOpis(AltIm.NajdiOpcImeMaska("p-pod_art2"), 4, lblDr2, txtDrugo2, lblImeDr2, 15)
        DodPoleOpis(AltIm.NajdiOpcImeMaska("p-pod_art3"), 4, lblDr3, txtDrugo3, lblImeDr3, 15)
        DodPoleOpis(AltIm.NajdiOpcImeMaska("p-pod_art4"), 4, lblDr4, txtDrugo4, lblImeDr4, 15)
        DodPoleOpis(AltIm.NajdiOpcImeMaska("p-pod_art5"), 4, lblDr5, txtDrugo5, lblImeDr5, 15)
        DodPoleOpis(AltIm.NajdiOpcImeMaska("p-pod_art6"), 4, lblDr6, txtDrugo6, lblImeDr6, 15)
        DodPoleOpis(AltIm.NajdiOpcImeMaska("p-pod_art7"), 4, lblDr7, txtDrugo7, lblImeDr7, 15)
        ZavrsiGroup(390)
        NovTabEden("meni-art", MojTabArt, MojTabCel)
        NovContainer(MojTabArt)
        NovGroup(grboxArt, MojTabArt, "meni-art")


        DodPoleOpis("p-art_od", 6, lblArt, txtArtOd, lblImeArt, 10)
        DodPoleOpis("p-art_do", 6, lblArtDo, txtArtDo, lblImeArtDo, 10)
        DodPoleOpis("Grupa", 6, lblGr, txtGr, lblImeGr, 10)
        DodPoleOpis(AltIm.NajdiOpcImeMaska("Podgrupa"), 6, lblPodg, txtPodg, lblImePodg, 10)
        DodPoleOpis(AltIm.NajdiOpcImeMaska("brand"), 4, lblBrand, txtBrand, lblImeBrand, 10)
        DodPoleOpis("zbbrand", 6, lblZBrand, txtZBrand, lblImeZBrand, 10)
        DodPole("Lokacija", 10, lblLok, txtLok)
        ZavrsiGroup(400)
        NovContainer(pnlDesen)
        NovBezGroup()
        NadoluTekMe(0.01)

        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("p-komerc"), 6, lblPatnik, txtPat, lblImePat, 10)
        DodPoleOpisMe("komint", 6, lblKom, txtKom, lblImeKom, 10)
        DodPoleOpisMe("m-dobavuvac", 6, lblDob, txtDob, lblImeDob, 10)
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("p-tip_kup"), 11, lblTipKup, txtTipKup, lblImeKup, 10)
        DodPoleOpisMe("m-nivo", 3, lblNivo, txtNivo, lblImeNivo, 10)
        NadoluTekMe(1.2)

        ZavrsiNovBezGroup()
        DefContainer()
    End Sub

    Protected Overrides Sub DrugoLoad()



        Me.ActiveControl = txtOrgEd

        chKontraKomint.Text = resTek.GetStrRob("p-kontra")

        ' Default for the count passed through Konv.TxtVoInt as a whole number to the report.
        txtKlkGodNazad.Text = "1"

        ' Default decimal count; IzvrsiPrikaz refuses any value below 0 or above 3.
        txtBrDec.Text = "1"
        txtOd.Value = PrvDatumGod(Date.Today)


        optKolic.Checked = True

        ' Items come from the stored procedure sp_PodigniMatTipDok with "sifra_za" and "1". The
        ' list must be filled before the entries from sTipDokProd can be checked, and IzvrsiPrikaz
        ' later reads whatever is checked.
        lstTipDokProd.PopolLstOdProcedura("sp_PodigniMatTipDok", "sifra_za", "1")
        lstTipDokProd.CekirajOdLista(sTipDokProd)
        lstTipDokProd.Height = 120
        lstTipDokProd.Width = 200

        lstGradovi.Height = 60
        lstGradovi.Width = 200
        lstGradovi.PopolniLista("Grad")
        lstReg.Height = 60
        lstReg.Width = 200
        lstReg.PopolniLista("Gregion")

        txtIstTek.Text = "T"
        lblOpisIstTek.Text = resTek.GetStrRob("p-ist_tek")

        optZArt.Checked = True
        ' grboxOpt already has its place from NacrtajEkran, so grboxGrpBy is set 10 pixels to its
        ' right at the same top.
        grboxGrpBy.Left = grboxOpt.Left + grboxOpt.Width + 10
        grboxGrpBy.Top = grboxOpt.Top

        ' Image.FromFile throws if the icon file is not in PatekaExe, which would stop the rest of
        ' this load code.
        chDijagram.Image = System.Drawing.Image.FromFile(PatekaExe & "99.ico")
        chDijagram.ImageAlign = System.Drawing.ContentAlignment.BottomLeft
        chDijagram.TextAlign = System.Drawing.ContentAlignment.BottomRight


        optSpored.Checked = True

        optMesecen.Text = resTek.GetStrRob("p-mesecen")

        optPoPod5.Text = resTek.GetStrRob("p-pod_art5")

        optSpored.Text = resTek.GetStrRob("p-pregl_sporedba")

        optPoGrad.Text = resTek.GetStrRob("p-po_grad")

        lblImeSifZa.Text = resTek.GetStrRob("p-kupdob")
        txtSifZa.Text = "1"
        ' Both groups move up after layout, and grboxPodArt is brought to the front so it is drawn
        ' over anything it now overlaps.
        grboxPodKom.Top -= 20
        grboxPodArt.Top -= 30
        grboxPodArt.BringToFront()


        optSporGrupi.Text = resTek.GetStrRob("pregl-sost-pogrupi")

        ' Runs after the defaults and texts above are set, and only the Name property changes.
        IminjataPostavi()

        btnEkran.Checked = True
    End Sub
    ''' <summary>
    ''' Sets the Name of the filter and option controls to short names starting with t for text
    ''' boxes, o for radio buttons and c for check boxes; text, values and placement stay as they
    ''' are.
    ''' </summary>
    Private Sub IminjataPostavi()
        txtOrgEd.Name = "tOrgEd"
        txtGOrgEd.Name = "tGOrgEd"
        txtArtOd.Name = "tArtOd"
        txtArtDo.Name = "tArtDo"
        txtKom.Name = "tKom"
        txtGr.Name = "tGr"
        txtPodg.Name = "tPodg"
        txtLok.Name = "tLok"
        optPakuv.Name = "oPakuv"

        txtPod1.Name = "tPod1"
        txtPod2.Name = "tPod2"
        txtPod3.Name = "tPod3"
        txtPod4.Name = "tPod4"
        txtPod5.Name = "tPod5"
        txtPod6.Name = "tPod6"
        txtPod7.Name = "tPod7"
        txtDrugo1.Name = "tDrugo1"
        txtDrugo2.Name = "tDrugo2"
        txtDrugo3.Name = "tDrugo3"
        txtDrugo4.Name = "tDrugo4"
        txtDrugo5.Name = "tDrugo5"
        txtDrugo6.Name = "tDrugo6"
        txtDrugo7.Name = "tDrugo7"
        txtBrand.Name = "tBrand"
        txtZBrand.Name = "tZBrand"
        txtPat.Name = "tPat"
        txtTipKup.Name = "tTipKup"
        txtIstTek.Name = "tIstTek"
        txtNivo.Name = "tNivo"

        optKolic.Name = "oKolic"
        optBrendKol.Name = "oBrendKol"
        optTezina.Name = "oTezina"
        optPakuv.Name = "oPakuv"
        optZPodg.Name = "oZPodg"
        optZBrend.Name = "oZBrend"
        optAPod1.Name = "oZGodina"
        optZMesec.Name = "oZMesec"
        optAPod45.Name = "oAPod45"
        optZDen.Name = "oZDen"
        txtBrDec.Name = "tBrDec"
        chDijagram.Name = "cDijagram"

        optSpored.Name = "oSpored"
        optMesecen.Name = "oMesecen"
        optPoPod5.Name = "oPoPod5"
        optPoGrad.Name = "oPoGrad"
        optSporGrupi.Name = "oSporGrupi"
        txtSifZa.Name = "tSifZa"
        txtKom.Name = "tKom"
        chKontraKomint.Name = "cKontraKomint"
        txtDivizija.Name = "tDivizija"
    End Sub


    Protected Overrides Sub NaknPoPotv()
        ' After a confirmation, focus goes back to the organisational unit field, the same
        ' starting field as in DrugoLoad.
        Me.ActiveControl = txtOrgEd
    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        ' The height is whatever ZgolemenaVisina returns for 2.9.
        Return ZgolemenaVisina(2.9)
    End Function

    ''' <summary>
    ''' Values are read from the controls at the moment of display. An out-of-range decimal count is
    ''' the only case that stops before the report call.
    ''' </summary>
    Protected Overrides Sub IzvrsiPrikaz()
        Dim TipDokPro As String
        Dim BrDec As Integer
        Dim DatumOd As String
        Dim DatumDo As String
        Dim DaliC As DaNe
        Dim GradStr As String
        Dim RegStr As String
        Dim KakovReport As KakovReport
        Dim DaliOEnabr As DaNe
        Dim PoTipGled As String
        Dim Alfa0_1 As String
        Dim Alfa0_2 As String

        TipDokPro = lstTipDokProd.DajCekiraniPoNovo

        KakovReport = WTrgP.KakovReport.PoArtikl

        RegStr = lstReg.DajCekiraniPoNovo
        GradStr = lstGradovi.DajCekiraniPoNovo
        ' These codes are fixed here and are not read from any control: DaliC is Da, PoTipGled is
        ' "S" and DaliOEnabr is Ne.
        DaliC = DaNe.Da
        Alfa0_1 = "K"
        Alfa0_2 = "K"
        BrDec = Konv.ObjVoInt(txtBrDec.Text)
        PoTipGled = "S"
        DaliOEnabr = DaNe.Ne
        ' For example, 4 or -1 shows the "BrDec0i3" message and returns without calling the
        ' report, while 0 to 3 go through.
        If BrDec > 3 OrElse BrDec < 0 Then
            Msg.Por("BrDec0i3")
            Exit Sub
        End If
        ' Both dates go to the report as the ToString text of the picker values, not as date
        ' values.
        DatumOd = txtOd.Value.ToString
        DatumDo = txtDo.Value.ToString
        ' Both codes start as "K". When the brand-quantity option is checked, both become "B";
        ' otherwise they stay "K".
        If optBrendKol.Checked = True Then
            Alfa0_1 = "B"
            Alfa0_2 = "B"
        End If
        ' Arguments are matched by position, so reordering any of them sends a value to the wrong
        ' parameter. Only the division text is trimmed, and the checked document types, towns and
        ' regions are passed as the strings built above.
        IzvKomerc.Sporedba_Prod_GodMes(KadeIzv, _
                   txtOrgEd.Text, txtGOrgEd.Text, _
                   DatumOd, DatumDo, txtArtOd.Text, _
                   txtArtDo.Text, txtKom.Text, txtGr.Text, _
                   txtPodg.Text, txtLok.Text, _
                   TipDokPro, txtBrand.Text, txtZBrand.Text, _
                   txtDrugo1.Text, _
                   txtDrugo2.Text, txtDrugo3.Text, txtDrugo4.Text, _
                   txtDrugo5.Text, txtDrugo6.Text, txtDrugo7.Text, _
                   txtPod1.Text, txtPod2.Text, _
                   txtPod3.Text, txtPod4.Text, txtPod5.Text, _
                   txtPod6.Text, txtPod7.Text, _
                   GradStr, RegStr, _
                   txtSifraTip.Text, _
                   txtTipKup.Text, txtPat.Text, txtIstTek.Text, _
                   txtNivo.Text, Konv.TxtVoInt(txtKlkGodNazad.Text), _
                   Alfa0_2, _
                   Alfa0_1, BrDec, DaliC, txtSifZa.Text, PoTipGled, txtDob.Text, DaliOEnabr, txtDivizija.Text.Trim)
    End Sub

    Private Sub txtOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOrgEd.Validated
        ' When a single organisational unit is entered, the group field is cleared.
        If txtOrgEd.Text <> "" Then txtGOrgEd.Text = ""


    End Sub

    Private Sub txtGOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtGOrgEd.Validated
        ' When a group is entered, the single unit field is cleared.
        If txtGOrgEd.Text <> "" Then txtOrgEd.Text = ""

    End Sub
    Protected Overrides Function DefMeniLevo() As String()
        ' Returns two empty strings for the left menu.
        DefMeniLevo = New String() {"", ""}
    End Function
End Class

' Builds the whole screen of a partial form class inside the NacrtajEkran override. It creates a
' tab control and fills five tabs, one of them only when SmProdGrupna is "D", keyed by the
' resource names poed-cena, akciski-ceni, grupna-promena, istorija and otv-akc-cen. Each tab is
' opened with NovTabEden and NovContainer, then filled through the DodPole family of calls.
' Positions are often rewritten right after a call, relative to controls already placed, so the
' order of statements matters. Five NasLstEd grids are built with the same PocniCrtanje,
' DodajKolona, DodajRedica, ZavrsiCrtanje, Pocni sequence, and each grid's column editors go into
' the same container as the grid.
#Region " Imports "

Imports WTrgP.TypeConverter

#End Region

Partial Public Class ObrSMCenArtProdTab
    Inherits WTrgP.ObrOpst

#Region " Windows Form Designer generated code "

    ''' <summary>
    ''' Runs top to bottom with no branching except two flag checks, so any control referenced for
    ''' positioning must already have been placed by an earlier statement.
    ''' </summary>
    Protected Overrides Sub NacrtajEkran()

        ' FontDataNum and FontDataNumAkc are built from the same face and size but as separate
        ' instances; FontDataNumAkc is used only for the editors of the akciski-ceni grid,
        ' FontDataNum and FontData are passed to every NasLstEd grid.
        Dim FontDataNum As New Font(TekProm.fontTekNum, 10)
        Dim FontData As New Font(TekProm.fontTek, 10)
        Dim FontDataNumAkc As New Font(TekProm.fontTekNum, 10)

        ' Read once here and reused further down as the preset value of txtYDefDatNabC, so that
        ' date box starts on the date returned by DatVre.DatumNaServerot(True).
        bDenesNaServerot = DatVre.DatumNaServerot(True)

        GreskaProv.ContainerControl = Me

        OpstiPodatociForma("meni-otvkniz", TocnaVisina(), TekProm.fontTekNum, 9, 1280)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)

        KonfPrvGoreY = 2

        NovContainer(pnlLev)
        ' The tab control is sized with a width argument of 1210, then narrowed to 1060 right
        ' after the first tab is added.
        NovTabCelFixSir(MojTabCel, 470, 1210, 0)

        '''''''''ARTIKLI'''''
        NovTabEden("poed-cena", MojTabOsnoven, MojTabCel)
        MojTabCel.Width = 1060

        NovContainer(MojTabOsnoven)

        ' Despite its name this font is created with FontStyle.Regular; the same instance is
        ' shared by the four bordered, right-aligned value displays for purchase price, margin,
        ' sale price and stock.
        Dim FontTekNum10b As New Font(TekProm.fontTekNum, 10, FontStyle.Regular)


        NovGroup(grWboxOsn)
        DodPoleOpis("p-art", 6, lblWArt, txtWArt, lblWImeArt, 30)
        NadoluTek(1)
        DodPole("odb-nab-cena-neto", 6, lblWTekNabCena, lbltxtWTekNabCena)
        lbltxtWTekNabCena.BorderStyle = BorderStyle.FixedSingle
        lbltxtWTekNabCena.TextAlign = ContentAlignment.MiddleRight
        lbltxtWTekNabCena.Font = FontTekNum10b

        ' The label is widened, made taller and moved after placement; the text box is then
        ' re-anchored to the label, so these three statements must stay in this order. Example:
        ' with the price display at Left 150 and Width 80, the label lands at 255 and the text box
        ' at 255 + 100 + 1 = 356.
        DodPoleDesno("zemi-nabc-od-dat", 10, lblWZemiVaznost, txtWZemiVaznost)
        lblWZemiVaznost.Width = 100

        lblWZemiVaznost.Height += 15
        lblWZemiVaznost.Left = lbltxtWTekNabCena.Left + lbltxtWTekNabCena.Width + 25
        txtWZemiVaznost.Left = lblWZemiVaznost.Left + lblWZemiVaznost.Width + 1

        ' The button's font grows by 3 points over the form font and its height by 30, and it is
        ' taken out of the tab order.
        DodPoleDesnoBezLbl(15, cmdNovCen_W, lblWTekNabCena, 50)
        With cmdNovCen_W
            .Font = New Font(.Font.Name, Me.Font.Size + 3)
            .Height += 30
            .Text = resTek.GetStrRob("nov-cenovnik")
            .TabStop = False
        End With

        ' The position given to the helper is overridden: the label is moved onto cmdNovCen_W's
        ' Top and Left and doubled in height plus 10 (a height of 20 becomes 50). Since
        ' cmdNovCen_W is hidden just below, the label takes the button's place on screen, so
        ' cmdNovCen_W must be positioned first.
        DodPoleDesnoBezLbl(8, lblTekOperac_W, lblWTekProdCena, 30)
        With lblTekOperac_W
            .Height = .Height * 2 + 10
            .Top = cmdNovCen_W.Top
            .Left = cmdNovCen_W.Left
            .Font = New Font(.Font.Name, Me.Font.Size + 3)
            .Text = ""
        End With
        cmdNovCen_W.Visible = False

        ' A second button, also kept out of the tab order, with 40 px of extra height.
        DodPoleDesnoBezLbl(12, cmdIstorNabC_W, lblWTekNabCena, 68)
        With cmdIstorNabC_W
            .Font = New Font(.Font.Name, Me.Font.Size + 3)
            .Height += 40
            .Text = resTek.GetStrRob("istor-nabc-art")
            .TabStop = False
        End With

        NadoluTek(0.4)
        DodPole("odb-marza-proc", 6, lblWTekMarzaProc, lbltxtWTekMarzaProc)
        lbltxtWTekMarzaProc.BorderStyle = BorderStyle.FixedSingle
        lbltxtWTekMarzaProc.TextAlign = ContentAlignment.MiddleRight
        lbltxtWTekMarzaProc.Font = FontTekNum10b

        ' optRedoven_W starts checked; optAkciski_W, added further down, is left unchecked.
        DodPoleDesnoTxt(1, 10, lblWTekMarzaProc, optRedoven_W)
        optRedoven_W.Text = resTek.GetStrRob("redoven")
        optRedoven_W.Checked = True

        DodPole("odb-prod-cena", 6, lblWTekProdCena, lbltxtWTekProdCena)
        lbltxtWTekProdCena.BorderStyle = BorderStyle.FixedSingle
        lbltxtWTekProdCena.TextAlign = ContentAlignment.MiddleRight
        lbltxtWTekProdCena.Font = FontTekNum10b

        ' Placed, shifted 30 px right and then hidden, so it takes no visible space on the screen
        ' as built here.
        DodLabelaDesno(1, 5, lbltxtWIDCen, "", 35)
        lbltxtWIDCen.Left += 30
        lbltxtWIDCen.Visible = False

        DodPoleDesnoTxt(1, 10, lblWTekProdCena, optAkciski_W)
        optAkciski_W.Text = resTek.GetStrRob("akciski")

        ' The label, id display and name are re-chained left to right after placement. Example:
        ' with optAkciski_W at Left 400 and Width 80, the label goes to 482, and with its width
        ' forced to 130 the id display goes to 482 + 130 + 1 = 613.
        DodPoleDesnoOpis("krt-akc-cen", 6, lblIdAkcCen_W, lbltxtIDAkcCen_W, lblImeAkcCen_W, 15)
        With lblIdAkcCen_W
            .Width = 130
            .Left = optAkciski_W.Left + optAkciski_W.Width + 2
        End With
        With lbltxtIDAkcCen_W
            .BorderStyle = BorderStyle.FixedSingle
            .Left = lblIdAkcCen_W.Left + lblIdAkcCen_W.Width + 1
            .Font = New Font(TekProm.fontTekNum, 11)
        End With
        With lblImeAkcCen_W
            .Left = lbltxtIDAkcCen_W.Left + lbltxtIDAkcCen_W.Width + 1
        End With

        NadoluTek(1)
        DodPole("vazi-od", 8, lblWVaziOd, txtWVaziOd)
        ' The DDV label gets " %" appended to its resolved text and AutoSize, then moves 30 px
        ' left while its value display moves 90 px left, pulling both closer to the date field
        ' beside them.
        DodPoleDesno("DDV", 5, lblWProcOsn, lbltxtWProcOsn)
        With lblWProcOsn
            .Left -= 30
            .Text &= " %"
            .AutoSize = True
        End With
        With lbltxtWProcOsn
            .Left -= 90
            .Font = New Font(TekProm.fontTekNum, 10)
        End With

        DodPole("vazi-do", 8, lblWVaziDo, txtWVaziDo)
        NadoluTek(1)
        ' Both branches create the same two fields with the same keys and widths; only their
        ' vertical order changes. When SMProdPrvoCena is "D" the new price sits above the new
        ' margin, otherwise below it. The 14-point fonts set afterwards apply in either case.
        If TekParam.SMProdPrvoCena = "D" Then
            DodPole("nova-prod-cena", 8, lblWNovaCenaProd, txtWNovaCenaProd)
            NadoluTek(1)
            DodPole("nova-marza-proc", 8, lblWNovaMarzaProc, txtWNovaMarzaProc)
        Else
            DodPole("nova-marza-proc", 8, lblWNovaMarzaProc, txtWNovaMarzaProc)
            NadoluTek(1)
            DodPole("nova-prod-cena", 8, lblWNovaCenaProd, txtWNovaCenaProd)
        End If

        txtWNovaCenaProd.Font = New Font(TekProm.fontTekNum, 14)
        txtWNovaMarzaProc.Font = New Font(TekProm.fontTekNum, 14)

        NadoluTek(1)
        DodPole("tek-zaliha", 8, lblWTekSost, lbltxtWTekSost)
        lbltxtWTekSost.BorderStyle = BorderStyle.FixedSingle
        lbltxtWTekSost.TextAlign = ContentAlignment.MiddleRight
        lbltxtWTekSost.Font = FontTekNum10b

        ' Placed 35 px to the right of the new-price box at the same Top, 570 by 100. The non-zero
        ' column widths below add up to 675, which is wider than the grid.
        lstCenDob_NNN = New NasLstEd("cendob_nnn", txtWNovaCenaProd.Left + txtWNovaCenaProd.Width + 35, txtWNovaCenaProd.Top, 570, 100, Nothing, False, FontDataNum, FontData)
        lstCenDob_NNN.BringToFront()

        ' The editor boxes get the numeric font before being bound as columns below.
        txtId_NNN.Font = FontDataNum
        txtVaziOd_NNN.Font = FontDataNum
        txtVaziDo_NNN.Font = FontDataNum
        txtRedAkc_NNN.Font = FontDataNum
        txtAktiven_NNN.Font = FontDataNum
        txtCenaNab_NNN.Font = FontDataNum
        txtCenaEff_NNN.Font = FontDataNum
        txtRabat1_NNN.Font = FontDataNum
        txtRabat2_NNN.Font = FontDataNum
        txtRabat3_NNN.Font = FontDataNum
        txtDodaj1_NNN.Font = FontDataNum
        txtDodaj2_NNN.Font = FontDataNum
        txtDodaj3_NNN.Font = FontDataNum

        ' Every column here is added with False and no handler, and every editor is taken out of
        ' the tab order right after its column is added. Columns cendobid, cenaeff and aktiven get
        ' a width of 0. Row deletion and column reordering are turned off only after
        ' ZavrsiCrtanje, and Pocni comes last.
        With lstCenDob_NNN
            .PocniCrtanje()
            .SpecFontKoloni = True
            .DodajKolona("cendobid", resTek.GetStrRob("id_id"), txtId_NNN, 0, False, Nothing)
            txtId_NNN.TabStop = False
            .DodajKolona("vaziod", resTek.GetStrRob("vazi-od"), txtVaziOd_NNN, 90, False, Nothing)
            txtVaziOd_NNN.TabStop = False
            .DodajKolona("vazido", resTek.GetStrRob("vazi-do"), txtVaziDo_NNN, 90, False, Nothing)
            txtVaziDo_NNN.TabStop = False
            .DodajKolona("cenanab", resTek.GetStrRob("fakt-cena-skr"), txtCenaNab_NNN, 80, False, Nothing)
            txtCenaNab_NNN.TabStop = False
            .DodajKolona("rabat1", resTek.GetStrRob("usl-nivo-1") & "%", txtRabat1_NNN, 65, False, Nothing)
            txtRabat1_NNN.TabStop = False
            .DodajKolona("dodaj1", resTek.GetStrRob("dod-nivo-dali"), txtDodaj1_NNN, 50, False, Nothing)
            txtDodaj1_NNN.TabStop = False
            .DodajKolona("rabat2", resTek.GetStrRob("usl-nivo-2") & "%", txtRabat2_NNN, 65, False, Nothing)
            txtRabat2_NNN.TabStop = False
            .DodajKolona("dodaj2", resTek.GetStrRob("dod-nivo-dali"), txtDodaj2_NNN, 50, False, Nothing)
            txtDodaj2_NNN.TabStop = False
            .DodajKolona("rabat3", resTek.GetStrRob("usl-nivo-3") & "%", txtRabat3_NNN, 65, False, Nothing)
            txtRabat3_NNN.TabStop = False
            .DodajKolona("dodaj3", resTek.GetStrRob("dod-nivo-dali"), txtDodaj3_NNN, 50, False, Nothing)
            txtDodaj3_NNN.TabStop = False
            .DodajKolona("cenaeff", resTek.GetStrRob("m-cena"), txtCenaEff_NNN, 0, False, Nothing)
            txtCenaEff_NNN.TabStop = False
            .DodajKolona("redakc", resTek.GetStrRob("krt-redakc"), txtRedAkc_NNN, 70, False, Nothing)
            txtRedAkc_NNN.TabStop = False
            .DodajKolona("aktiven", resTek.GetStrRob("m-aktiven"), txtAktiven_NNN, 0, False, Nothing)
            txtAktiven_NNN.TabStop = False
            .DodajRedica()
            .ZavrsiCrtanje()
            .MozeBrisenjeRed = False
            .MozePodreduvanjeKoloni = False
            .Pocni()
        End With

        ' The editor text boxes are parented to the same group as the grid; leaving one out of
        ' this list would leave that column's editor outside grWboxOsn.
        grWboxOsn.Controls.AddRange(New Control() {lstCenDob_NNN, txtId_NNN, txtCenaNab_NNN, _
               txtRabat1_NNN, txtDodaj1_NNN, txtRabat2_NNN, txtDodaj2_NNN, txtRabat3_NNN, txtDodaj3_NNN, _
               txtVaziOd_NNN, txtVaziDo_NNN, txtRedAkc_NNN, txtAktiven_NNN, txtCenaEff_NNN})

        ' Uses the same Left as lstCenDob_NNN but a Top 100 px higher and a height of 90, so it
        ' spans from 100 px to 10 px above the NNN grid and the two stack without overlapping. Its
        ' non-zero widths add up to 625.
        lstCenDob_DDD = New NasLstEd("cendob_ddd", txtWNovaCenaProd.Left + txtWNovaCenaProd.Width + 35, txtWNovaCenaProd.Top - 100, 570, 90, Nothing, False, FontDataNum, FontData)
        lstCenDob_DDD.BringToFront()

        txtId_DDD.Font = FontDataNum
        txtVaziOd_DDD.Font = FontDataNum
        txtVaziDo_DDD.Font = FontDataNum
        txtRedAkc_DDD.Font = FontDataNum
        txtAktiven_DDD.Font = FontDataNum
        txtRabat1_DDD.Font = FontDataNum
        txtRabat2_DDD.Font = FontDataNum
        txtRabat3_DDD.Font = FontDataNum

        txtPresm_DDD.Font = FontDataNum
        txtKaskadno_DDD.Font = FontDataNum

        ' Built in the same order as the NNN grid, but with presm and kaskadno columns in place of
        ' the purchase price, effective price and dodaj columns. rabat3 is widened to 115.
        With lstCenDob_DDD
            .PocniCrtanje()
            .SpecFontKoloni = True
            .DodajKolona("cendobid", resTek.GetStrRob("id_id"), txtId_DDD, 0, False, Nothing)
            txtId_DDD.TabStop = False
            .DodajKolona("vaziod", resTek.GetStrRob("vazi-od"), txtVaziOd_DDD, 90, False, Nothing)
            txtVaziOd_DDD.TabStop = False
            .DodajKolona("vazido", resTek.GetStrRob("vazi-do"), txtVaziDo_DDD, 90, False, Nothing)
            txtVaziDo_DDD.TabStop = False

            .DodajKolona("presm", resTek.GetStrRob("m-broj_presm_grupa"), txtPresm_DDD, 80, False, Nothing)
            txtPresm_DDD.TabStop = False
            .DodajKolona("rabat1", resTek.GetStrRob("usl-nivo-1") & "%", txtRabat1_DDD, 65, False, Nothing)
            txtRabat1_DDD.TabStop = False
            .DodajKolona("kaskadno", resTek.GetStrRob("kaskadno"), txtKaskadno_DDD, 50, False, Nothing)
            txtKaskadno_DDD.TabStop = False
            .DodajKolona("rabat2", resTek.GetStrRob("usl-nivo-2") & "%", txtRabat2_DDD, 65, False, Nothing)
            txtRabat2_DDD.TabStop = False
            .DodajKolona("rabat3", resTek.GetStrRob("usl-nivo-3") & "%", txtRabat3_DDD, 115, False, Nothing)
            txtRabat3_DDD.TabStop = False

            .DodajKolona("redakc", resTek.GetStrRob("krt-redakc"), txtRedAkc_DDD, 70, False, Nothing)
            txtRedAkc_DDD.TabStop = False
            .DodajKolona("aktiven", resTek.GetStrRob("m-aktiven"), txtAktiven_DDD, 0, False, Nothing)
            txtAktiven_DDD.TabStop = False
            .DodajRedica()
            .ZavrsiCrtanje()
            .MozeBrisenjeRed = False
            .MozePodreduvanjeKoloni = False
            .Pocni()
        End With

        grWboxOsn.Controls.AddRange(New Control() {lstCenDob_DDD, txtId_DDD, txtPresm_DDD, _
                txtRabat1_DDD, txtRabat2_DDD, txtRabat3_DDD, _
                txtVaziOd_DDD, txtVaziDo_DDD, txtKaskadno_DDD, _
                txtRedAkc_DDD, txtAktiven_DDD})

        ' Closes the first tab's group with 1100, wider than the 950 used by the history and
        ' open-list tabs.
        ZavrsiGroup(1100)
        '''''''AKCISKI CENOVNICI'''''''''''''''''

        NovTabEden("akciski-ceni", MojTabAkc, MojTabCel)

        NovContainer(MojTabAkc)

        NovBezGroup()

        ' The akciski-ceni tab uses NovBezGroup and the DodPoleMe variants instead of a group box.
        DodPoleMe("id-cenovnik", 6, lblYIdAkcCen, lbltxtYIdAkcCen)
        With lbltxtYIdAkcCen
            .BorderStyle = BorderStyle.FixedSingle
            .Font = New Font(TekProm.fontTekNum, 12)
        End With

        DodPoleMeDesno("prazen", 17, lblYOdberiAkcCen, cmdYOdberiAkcCen)
        With cmdYOdberiAkcCen
            .Left += 12
            .Height += 27
            .Text = resTek.GetStrRob("izbor-akc-cen")
            .TabStop = False
            .Font = New Font(.Font.Name, Me.Font.Size + 3)
        End With

        DodPoleMe("ime-cenovnik", 25, lblYImeAkcCen, lbltxtYImeAkcCen)
        lbltxtYImeAkcCen.BorderStyle = BorderStyle.FixedSingle

        ' Both validity dates and the default purchase-price date are disabled. The default date
        ' is preset to the server date read at the top of the method.
        DodPoleMe("vazi-od", 8, lblYVaziOd, txtYVaziOd)
        txtYVaziOd.Enabled = False
        DodPoleMe("vazi-do", 8, lblYVaziDo, txtYVaziDo)
        txtYVaziDo.Enabled = False


        DodPoleMeDesno("def-dat-nabc", 8, lblYDefDatNabC, txtYDefDatNabC)
        lblYDefDatNabC.Height += 10
        txtYDefDatNabC.Enabled = False
        txtYDefDatNabC.Value = bDenesNaServerot

        txtYSifArt.Font = FontDataNumAkc
        txtYNamalProc.Font = FontDataNumAkc
        txtYTekCena.Font = FontDataNumAkc
        txtYNovaCena.Font = FontDataNumAkc
        txtYTekNabCena.Font = FontDataNumAkc
        txtYMarzaSoAkc.Font = FontDataNumAkc


        ' A fixed-position grid, 930 by 330 at (12, 120). Unlike the first two grids it is built
        ' with True as its seventh argument.
        lstPerCenCeni = New NasLstEd("perceni", 12, 120, 930, 330, Nothing, True, FontDataNum, FontData)
        With lstPerCenCeni
            .PocniCrtanje()
            .SpecFontKoloni = True
            ' Only the art, datumnabc, namal and cena columns are added with False and an exit
            ' handler; datumnabc and namal also get an entry handler. The remaining columns are
            ' added with True and no handler. The last three columns have no caption and zero
            ' width.
            .DodajKolona("art", resTek.GetStrRob("p-art"), txtYSifArt, 65, False, AddressOf txtYSifArt_Izlez)
            .DodajKolona("imeart", resTek.GetStrRob("Ime"), txtYImeArt, 280, True, Nothing)
            .DodajKolona("datumnabc", resTek.GetStrRob("nabc-na"), txtYDatumNabC, 100, False, AddressOf txtYDatumNabC_Izlez, AddressOf txtYDatumNabC_Vlez)
            .DodajKolona("namal", resTek.GetStrRob("namal-proc"), txtYNamalProc, 70, False, AddressOf txtYNamalProc_Izlez, AddressOf txtYNamalProc_Vlez)
            .DodajKolona("tekcena", resTek.GetStrRob("tekcena"), txtYTekCena, 90, True, Nothing)
            .DodajKolona("cena", resTek.GetStrRob("novacena"), txtYNovaCena, 90, False, AddressOf txtYNovaCena_Izlez)
            .DodajKolona("teknabcena", resTek.GetStrRob("tek-nabcena"), txtYTekNabCena, 90, True, Nothing)
            .DodajKolona("marzasoakc", resTek.GetStrRob("marza-so-akc"), txtYMarzaSoAkc, 80, True, Nothing)
            .DodajKolona("id1", "", txtYId1, 0, True, Nothing)
            .DodajKolona("origart", "", txtSifArtOrigY, 0, True, Nothing)
            .DodajKolona("procosn", "", txtProcOsnY, 0, True, Nothing)
            .DodajRedica()
            .ZavrsiCrtanje()
            ' Each grid that has handlers registers its own callback: OdiVoNovRed here,
            ' OdiVoNovRedX and OdiVoNovRedCenDob on the later grids. The two grids on the first
            ' tab register none.
            .PostaviCallBackRutini(AddressOf OdiVoNovRed)
            .MozeBrisenjeRed = False
            ' DodajHandleri is called three times in the method, once while each of this grid,
            ' lstCenGrOrgX and lstCenDob is being built. Here it runs before Pocni, and the editor
            ' settings below run after it.
            DodajHandleri()
            .Pocni()
            txtYSifArt.MozePageUpDown = False
            ' The discount editor is formatted with 2, 2, 100, while the new price gets 0, 2 and a
            ' limit of 99999999999.
            txtYNamalProc.PostaviFormat(2, 2, 100)
            txtYNovaCena.PostaviFormat(0, 2, 99999999999D)
        End With

        ' Besides the column editors, txtYDatumNabC.DatumBox is added separately, so the date
        ' editor's inner control also sits on the tab.
        MojTabAkc.Controls.AddRange(New Control() {lstPerCenCeni, _
            txtYSifArt, txtYImeArt, txtYDatumNabC, txtYDatumNabC.DatumBox, txtYNamalProc, _
            txtYTekCena, txtYNovaCena, txtYTekNabCena, txtYMarzaSoAkc, _
            txtYId1, txtSifArtOrigY, txtProcOsnY})

        ZavrsiNovBezGroup()

        ' Only the NovTabEden call depends on SmProdGrupna. NovContainer(MojTabAnaliza) and
        ' everything after it on that container run whatever the flag's value.
        If SmProdGrupna = "D" Then _
            NovTabEden("grupna-promena", MojTabAnaliza, MojTabCel)
        NovContainer(MojTabAnaliza)

        NovGroup(grboxOsnX)
        ' The article code box keeps its size but switches to the fontTekLat face. The next
        ' field's caption comes from AltIm.NajdiOpcImeMaska rather than a fixed resource key.
        DodPoleOpis("p-art", 10, lblSifArtTocenX, txtSifArtTocenX, lblImeArtTocenX, 20)
        txtSifArtTocenX.Font = New Font(TekProm.fontTekLat, txtSifArtTocenX.Font.Size, FontStyle.Regular)
        DodPoleOpis(AltIm.NajdiOpcImeMaska("m-layout"), 4, lblSifra_LayOutX, txtSifra_LayOutX, lblImeLayOutX, 30)

        DodPole(AltIm.NajdiOpcImeMaska("Podgrupa"), 22, lblSifPodgX, lstSifPodgX)
        DodPoleDesnoBezLbl(12, cmdPrik2X, lblSifPodgX, 42)
        cmdPrik2X.Text = resTek.GetStrRob("p-prik")
        cmdPrik2X.TabStop = False

        ' Each of the two value boxes gets a postavi button beside it, kept out of the tab order.
        ' The margin pair is shifted 20 px right after placement, and its button is placed only
        ' after that shift.
        DodPole("set-zgol-nab", 5, lblSetZgolX, txtSetZgolX)
        DodPoleDesnoBezLbl(7, cmdSetZgolX, lblSetZgolX, 21)
        cmdSetZgolX.Text = resTek.GetStrRob("postavi")
        cmdSetZgolX.TabStop = False

        DodPoleDesno("set-marza", 5, lblSetMarzaX, txtSetMarzaX)
        lblSetMarzaX.Left += 20
        txtSetMarzaX.Left += 20
        DodPoleDesnoBezLbl(7, cmdSetMarzaX, lblSetMarzaX, 47)
        cmdSetMarzaX.Text = resTek.GetStrRob("postavi")
        cmdSetMarzaX.TabStop = False

        DodPole("vazi-od", 8, lblXVaziOd, txtXVaziOd)
        DodPole("vazi-do", 8, lblXVaziDo, txtXVaziDo)
        ZavrsiGroup(670)

        ' The radio group gets the same Top as grboxOsnX and is placed 10 px to its right.
        ' Example: with grboxOsnX at Left 12 and width 670, it starts at 692. The id and name
        ' fields inside are pulled 20 px left with auto-sized labels, and optAnalizaX starts
        ' checked.
        NovGroupRadio(grboxOptX, MojTabAnaliza, "prazen")
        DodPoleRadio("analiza", optAnalizaX)
        DodPoleRadio("redoven", optRedovenX)
        DodPoleRadio("akciski", optAkciskiX)
        DodPole("id-cenovnik", 6, lblXIdAkcCen, txtXIdAkcCen)
        txtXIdAkcCen.Left -= 20
        lblXIdAkcCen.AutoSize = True

        DodPole("ime-cenovnik", 25, lblXImeAkcCen, txtXImeAkcCen)
        txtXImeAkcCen.Left -= 20
        lblXImeAkcCen.AutoSize = True
        ZavrsiGroup(400)
        optAnalizaX.Checked = True
        grboxOptX.Top = grboxOsnX.Top
        grboxOptX.Left = grboxOsnX.Left + grboxOsnX.Width + 10

        ' 930 matches the width of the akciski-ceni grid.
        Dim Treba As Integer = 930

        ' Starts 2 px below the bottom edge of grboxOsnX, so the group's final height must be
        ' known before this line.
        lstCenGrOrgX = New NasLstEd("cengr", 12, grboxOsnX.Top + grboxOsnX.Height + 2, Treba, 260, Nothing, True, FontDataNum, FontData)

        txtSifArtX.Font = FontDataNum
        txtCenaX.Font = FontDataNum
        txtMarzaX.Font = FontDataNum
        txtZalihaX.Font = FontDataNum
        txtCenaRX.Font = FontDataNum
        txtMarzaStX.Font = FontDataNum
        txtNabStX.Font = FontDataNum
        txtNabRX.Font = FontDataNum
        txtZgolProcX.Font = FontDataNum
        txtProcOsnX.Font = FontDataNum

        ' Unlike the other grids, SpecFontKoloni is set after the first two columns are added, and
        ' MozePageUpDown on the code editor is set before the grid starts.
        With lstCenGrOrgX
            .PocniCrtanje()
            .DodajKolona("art", resTek.GetStrRob("p-art"), txtSifArtX, 60, True, Nothing)
            .DodajKolona("ime", resTek.GetStrRob("m-imeart"), txtImeArtX, 280, True, Nothing)
            .SpecFontKoloni = True
            txtSifArtX.MozePageUpDown = False
            .DodajKolona("zaliha", resTek.GetStrRob("p-zaliha"), txtZalihaX, 80, True, Nothing)
            .DodajKolona("teknabc", resTek.GetStrRob("tek-nabcena"), txtNabStX, 80, True, Nothing)
            ' Four columns are added with False and both an exit and an entry handler: increase
            ' percent, new purchase price, margin and new sale price. The other columns are added
            ' with True and no handler.
            .DodajKolona("zgolproc", resTek.GetStrRob("p-zgolproc"), txtZgolProcX, 70, False, AddressOf txtZgolProcX_Izlez, AddressOf txtZgolProcX_Vlez)
            .DodajKolona("novanabc", resTek.GetStrRob("nova-nabcena"), txtNabRX, 80, False, AddressOf txtNabRX_Izlez, AddressOf txtNabRX_Vlez)
            .DodajKolona("marzast", resTek.GetStrRob("m-prethmarza"), txtMarzaStX, 90, True, Nothing)
            .DodajKolona("cena", resTek.GetStrRob("tek-prodcena"), txtCenaX, 80, True, Nothing)
            .DodajKolona("marza", resTek.GetStrRob("marza"), txtMarzaX, 90, False, AddressOf txtMarzaX_Izlez, AddressOf txtMarzaX_Vlez)
            .DodajKolona("cenar", resTek.GetStrRob("nova-prodcena"), txtCenaRX, 90, False, AddressOf txtCenaRX_Izlez, AddressOf txtCenaRX_Vlez)
            .DodajKolona("procosn", "", txtProcOsnX, 0, True, Nothing)
            .DodajRedica()
            .ZavrsiCrtanje()
            .PostaviCallBackRutini(AddressOf OdiVoNovRedX)

            ' Purchase-price editors get 3 as the second format argument, sale-price and percent
            ' editors get 2; the percent editors also differ in the first argument, 2 instead of
            ' 0.
            txtNabStX.PostaviFormat(0, 3, 9999999999D)
            txtNabRX.PostaviFormat(0, 3, 9999999999D)
            txtCenaX.PostaviFormat(0, 2, 99999999999D)
            txtCenaRX.PostaviFormat(0, 2, 9999999999D)

            txtZgolProcX.PostaviFormat(2, 2, 9999999999D)
            txtMarzaStX.PostaviFormat(2, 2, 9999999999D)
            txtMarzaX.PostaviFormat(2, 2, 9999999999D)

            DodajHandleri()
            ' The only grid in the method built with row deletion switched on.
            .MozeBrisenjeRed = True
            .Pocni()
        End With

        MojTabAnaliza.Controls.AddRange(New Control() {lstCenGrOrgX, _
        txtSifArtX, txtImeArtX, txtCenaX, txtMarzaX, txtZalihaX, txtCenaRX, _
        txtMarzaStX, txtNabStX, txtZgolProcX, txtNabRX, txtProcOsnX})

        NovTabEden("istorija", MojTabPoed, MojTabCel)

        NovContainer(MojTabPoed)

        NovGroup(grboxOsn)
        DodPoleOpis("p-art", 6, lblArt, txtArt, lblImeArt, 30)
        ZavrsiGroup(950)

        NovBezGroup()

        ' Anchored 4 px below grboxOsn, so ZavrsiGroup(950) must run before this line to give the
        ' group its height.
        lstCenDob = New NasLstEd("cendob", 3, grboxOsn.Top + grboxOsn.Height + 4, 600, 140, Nothing, False, FontDataNum, FontData)

        txtId1.Font = FontDataNum
        txtIme1.Font = FontDataNum
        txtVaziOd1.Font = FontDataNum
        txtVaziDo1.Font = FontDataNum
        txtRedAkc1.Font = FontDataNum
        txtAktiven1.Font = FontDataNum
        txtCenaProd1.Font = FontDataNum
        txtCenId1.Font = FontDataNum

        With lstCenDob
            .PocniCrtanje()
            .SpecFontKoloni = True
            ' The first column, prazen, has no caption but a width of 100, which moves the data
            ' columns to the right.
            .DodajKolona("prazen", "", txtPrazen1, 100, False, Nothing)
            .DodajKolona("cendobid", resTek.GetStrRob("id_id"), txtId1, 60, False, Nothing)
            .DodajKolona("ime", resTek.GetStrRob("Ime"), txtIme1, 200, False, Nothing)
            .DodajKolona("CenaProd", resTek.GetStrRob("m-cena"), txtCenaProd1, 90, False, Nothing)
            .DodajKolona("vaziod", resTek.GetStrRob("vazi-od"), txtVaziOd1, 100, False, Nothing)
            .DodajKolona("vazido", resTek.GetStrRob("vazi-do"), txtVaziDo1, 100, False, Nothing)
            .DodajKolona("redakc", resTek.GetStrRob("krt-redakc"), txtRedAkc1, 50, False, Nothing)
            .DodajKolona("aktiven", resTek.GetStrRob("m-aktiven"), txtAktiven1, 80, False, Nothing)
            .DodajKolona("mojid", resTek.GetStrRob("id-cenovnik"), txtCenId1, 50, False, Nothing)
            .DodajRedica()
            .ZavrsiCrtanje()
            .PostaviCallBackRutini(AddressOf OdiVoNovRedCenDob)
            DodajHandleri()
            .MozeBrisenjeRed = False
            .MozePodreduvanjeKoloni = False
            .Pocni()
        End With

        MojTabPoed.Controls.AddRange(New Control() {lstCenDob, _
             txtPrazen1, txtId1, txtIme1, txtCenaProd1, _
             txtVaziOd1, txtVaziDo1, txtRedAkc1, txtAktiven1, txtCenId1})

        NovGroup(grboxTek)
        ' Moved after NovGroup to start 4 px under the grid. Example: with the grid at Top 60 and
        ' height 140, the group starts at 204.
        grboxTek.Top = lstCenDob.Top + lstCenDob.Height + 4
        DodPole("id_naziv", 5, lblIDCen, txtIDCen)
        txtIDCen.BorderStyle = BorderStyle.FixedSingle
        txtIDCen.Font = New Font(TekProm.fontTekLat, txtIDCen.Font.Size, FontStyle.Regular)

        DodPoleDesnoBezLbl(20, txtImeCen, lblIDCen, 22)

        DodPole("vazi-od", 8, lblVaziOd, txtVaziOd)
        DodPoleDesnoTxt(1, 10, lblVaziOd, optRedoven)
        optRedoven.Text = resTek.GetStrRob("redoven")
        DodPole("vazi-do", 8, lblVaziDo, txtVaziDo)
        DodPoleDesnoTxt(1, 10, lblVaziDo, optAkciski)
        optAkciski.Text = resTek.GetStrRob("akciski")

        ' The buttons are placed and then rearranged: cmdIstorNabC goes 25 px to the right of
        ' cmdNovCen on the same Top, and cmdEditCen and cmdBrowse are stacked each directly under
        ' the previous one. Each moved button uses the position of the one before it, so this
        ' order has to stay.
        DodPoleDesnoBezLbl(20, cmdNovCen, lblVaziDo, 45)
        With cmdNovCen
            .Top = txtImeCen.Top
            .Font = New Font(.Font.Name, Me.Font.Size + 3)
            .Height += 10
            .Text = resTek.GetStrRob("nov-cenovnik")
            .TabStop = False
        End With

        DodPoleDesnoBezLbl(12, cmdIstorNabC, lblVaziDo, 60)
        With cmdIstorNabC
            .Location = New Point(cmdNovCen.Left + cmdNovCen.Width + 25, cmdNovCen.Top)
            .Font = New Font(.Font.Name, Me.Font.Size + 3)
            .Height += 40
            .Text = resTek.GetStrRob("istor-nabc-art")
            .TabStop = False
        End With

        DodPoleDesnoBezLbl(20, cmdEditCen, lblVaziDo, 45)
        With cmdEditCen
            .Top = cmdNovCen.Top + cmdNovCen.Height
            .Height += 10
            .Font = New Font(.Font.Name, Me.Font.Size + 3)
            .Text = resTek.GetStrRob("izmena-cenovnik")
            .TabStop = False
        End With

        DodPoleDesnoBezLbl(20, cmdBrowse, lblVaziDo, 45)
        With cmdBrowse
            .Top = cmdEditCen.Top + cmdEditCen.Height
            .Height += 10
            .Font = New Font(.Font.Name, Me.Font.Size + 3)
            .Text = resTek.GetStrRob("listaj-cenovnik")
            .TabStop = False
        End With

        ' As on the first tab, the label takes the place of a button, here cmdEditCen's Top and
        ' Left. cmdNovCen and cmdEditCen are then hidden, so the label shows in the space
        ' cmdEditCen would occupy.
        DodPoleDesnoBezLbl(8, lblTekOperac, lblVaziDo, 68)
        With lblTekOperac
            .Height = .Height * 2 + 10
            .Top = cmdEditCen.Top
            .Left = cmdEditCen.Left
            .Font = New Font(.Font.Name, Me.Font.Size + 3)
            .Text = ""
        End With
        cmdNovCen.Visible = False
        cmdEditCen.Visible = False

        ' The active field and its label are created but hidden right away.
        DodPole("m-aktiven", 2, lblAktiven, chkAktiven)
        lblAktiven.Visible = False
        chkAktiven.Visible = False

        OdnovoGlava()

        ZavrsiGroup(950)

        NovGroup(grboxUslovi)
        DodPole("p-prod_cena", 10, lblCenaProd, txtCenaProd)
        DodPoleDesno("id-cenovnik", 5, lblCenID, txtCenID)
        ' The id label is widened to 125 and its text box re-anchored 3 px after it; grboxUslovi
        ' is then placed 3 px under grboxTek, using grboxTek's height as it stands after its
        ' ZavrsiGroup.
        lblCenID.Width = 125
        txtCenID.Left = lblCenID.Left + lblCenID.Width + 3

        ZavrsiGroup(950)
        grboxUslovi.Top = grboxTek.Top + grboxTek.Height + 3

        ''''''AKCISKI CENOVNICI''''''''''
        NovTabEden("otv-akc-cen", MojTabOtvAkc, MojTabCel)

        NovContainer(MojTabOtvAkc)

        NovGroup(grboxTek_OTV)

        DodPole("id-cenovnik", 6, lblIdAkcCen_OTV, lbltxtIdAkcCen_OTV)
        lbltxtIdAkcCen_OTV.Font = New Font(TekProm.fontTekNum, 12)


        DodPole("ime-cenovnik", 25, lblImeAkcCen_OTV, txtImeAkcCen_OTV)
        lblImeAkcCen_OTV.BorderStyle = BorderStyle.FixedSingle

        ' Both buttons on this tab are placed with the prazen label key, moved 20 px right, made
        ' 20 px taller, given a font 3 points larger and kept out of the tab order. The status
        ' label is placed 5 px to the right of the first button on the same Top.
        DodPoleDesno("prazen", 17, lblNovAkcCen_OTV, cmdNovAkcCen_OTV)
        With cmdNovAkcCen_OTV
            .Left += 20
            .Height += 20
            .Text = resTek.GetStrRob("nov-akc-cen")
            .TabStop = False
            .Font = New Font(.Font.Name, Me.Font.Size + 3)
        End With

        DodPoleDesnoBezLbl(8, lblTekOperac_OTV, lblImeAkcCen_OTV, 30)
        With lblTekOperac_OTV
            .Height = .Height * 2 + 10
            .Top = cmdNovAkcCen_OTV.Top
            .Left = cmdNovAkcCen_OTV.Left + cmdNovAkcCen_OTV.Width + 5
            .Font = New Font(.Font.Name, Me.Font.Size + 3)
            .Text = ""
        End With

        DodPole("vazi-od", 8, lblVaziOd_OTV, txtVaziOd_OTV)
        DodPole("vazi-do", 8, lblVaziDo_OTV, txtVaziDo_OTV)

        DodPoleDesno("prazen", 17, lblEditAkcCen_OTV, cmdEditAkcCen_OTV)
        With cmdEditAkcCen_OTV
            .Left += 20
            .Height += 20
            .Text = resTek.GetStrRob("edit-akc-cen")
            .TabStop = False
            .Font = New Font(.Font.Name, Me.Font.Size + 3)
        End With

        NadoluTek(1)


        ZavrsiGroup(950)

        ' Called with True only after every control on this tab exists; DefContainer then ends the
        ' container work for the screen.
        PostaviReadOnly_OTV(True)

        DefContainer()

    End Sub

#End Region

End Class

' Lays out the whole price-editing form in one pass, overriding the base form's NacrtajEkran: a
' fixed-width tab container gets the pages poed-cena, akciski-ceni, grupna-promena (only when
' SmProdGrupna is "D"), istorija and otv-akc-cen. Fields are placed by successive Dod* calls, so
' the order of the calls decides the order on screen; the SMProdPrvoCena branch only swaps two
' calls to swap two rows. Many controls are then positioned from another control's Left, Top,
' Width or Height, so a control's size must be final before anything is measured from it. Each of
' the five NasLstEd grids goes through the same sequence: PocniCrtanje, DodajKolona with a bound
' editor control per column, DodajRedica, ZavrsiCrtanje, options and callbacks, Pocni, and finally
' AddRange of the grid and its editors into a parent. Fonts built at the start and the server date
' read at the start are shared by later pages.
Partial Public Class ObrSMCenArtProdGen
    Inherits ObrOpst


    Protected Overrides Sub NacrtajEkran()

        Dim fontTekPoedX As New Font(TekProm.fontTekNum, 10)
        ' fontTekPoedY and fontTekStavX are handed to all five grids and fontTekPoedY to nearly
        ' every grid editor; fontTekStavY is used only by the editors of the akciski-ceni grid.
        Dim fontTekPoedY As New Font(TekProm.fontTekNum, 10)
        Dim fontTekStavX As New Font(TekProm.fontTek, 10)
        Dim fontTekStavY As New Font(TekProm.fontTekNum, 10)
        ' Read here, before any page is built, because the def-dat-nabc date box on the
        ' akciski-ceni page takes its initial Value from this variable.
        bDenesNaServerot = DatVre.DatumNaServerot(True)

        GreskaProv.ContainerControl = Me

        OpstiPodatociForma("meni-otvkniz", TocnaVisina(), TekProm.fontTekNum, 9, 1280)

        SetirajParamForma(TekProm.TipoviMaski.Gusta)
        KonfPrvGoreY = 2

        '----------------lev container 

        NovContainer(pnlLev)
        NovTabCelFixSir(MojTabCel, 470, 1210, 0)

        NovTabEden("poed-cena", MojTabOsnoven, MojTabCel)

        ' Replaces the 1210 width given when the tab container was created; this happens after the
        ' first page has already been added.
        CType(MojTabCel, Control).Width = 1060
        NovContainer(MojTabOsnoven)

        Dim FontTekLabelaX As New Font(TekProm.fontTekNum, 10, FontStyle.Regular)

        NovGroup(grWboxOsn)

        DodPoleOpis("p-art", 6, lblWArt, txtWArt, lblWImeArt, 30)
        NadoluTek(1)
        DodPole("odb-nab-cena-neto", 6, lblWTekNabCena, lbltxtWTekNabCena)
        ' The four read-only value labels on this page (net purchase price, margin, sales price,
        ' stock) all get this same border, right alignment and FontTekLabelaX styling.
        lbltxtWTekNabCena.BorderStyle = BorderStyle.FixedSingle
        lbltxtWTekNabCena.TextAlign = ContentAlignment.MiddleRight
        lbltxtWTekNabCena.Font = FontTekLabelaX


        DodPoleDesno("zemi-nabc-od-dat", 10, lblWZemiVaznost, txtWZemiVaznost)
        lblWZemiVaznost.Width = 100

        lblWZemiVaznost.Height += 15
        ' Example: with lbltxtWTekNabCena at Left 150 and Width 80, the label moves to 150 + 80 +
        ' 25 = 255 and, being 100 wide, the text box lands at 255 + 100 + 1 = 356.
        lblWZemiVaznost.Left = lbltxtWTekNabCena.Left + lbltxtWTekNabCena.Width + 25
        txtWZemiVaznost.Left = lblWZemiVaznost.Left + lblWZemiVaznost.Width + 1

        DodPoleDesnoBezLbl(15, cmdNovCen_W, lblWTekNabCena, 50)
        With cmdNovCen_W
            .Font = New Font(.Font.Name, Me.Font.Size + 3)
            .Height += 30
            .Text = resTek.GetStrRob("nov-cenovnik")
            .TabStop = False
        End With
        DodPoleDesnoBezLbl(8, lblTekOperac_W, lblWTekProdCena, 30)
        With lblTekOperac_W
            .Height = .Height * 2 + 14
            .Top = cmdNovCen_W.Top
            .Left = cmdNovCen_W.Left
            .Font = New Font(.Font.Name, Me.Font.Size + 3)
            .Text = ""
        End With

        ' Only hidden here, not removed; it keeps the position the status label copied from it.
        cmdNovCen_W.Visible = False

        DodPoleDesnoBezLbl(12, cmdIstorNabC_W, lblWTekNabCena, 68)
        With cmdIstorNabC_W
            .Font = New Font(.Font.Name, Me.Font.Size + 3)
            .Height += 40
            .Text = resTek.GetStrRob("istor-nabc-art")
            .TabStop = False
        End With

        DodPoleDesnoBezLbl(12, cmdPoOrgEd_W, lblWTekNabCena, 68)
        With cmdPoOrgEd_W
            ' Stacks this button directly under cmdIstorNabC_W, using that button's height after
            ' its +40; e.g. Top 100 and Height 60 give Top 160. Its own +40 comes after the
            ' Location is set, so it does not move it.
            .Location = New Point(cmdIstorNabC_W.Left, cmdIstorNabC_W.Top + cmdIstorNabC_W.Height)
            .Font = New Font(.Font.Name, Me.Font.Size + 3)
            .Height += 40
            .Text = resTek.GetStrRob("po-orged")
            .TabStop = False
        End With




        NadoluTek(0.4)

        DodPole("odb-marza-proc", 6, lblWTekMarzaProc, lbltxtWTekMarzaProc)
        lbltxtWTekMarzaProc.BorderStyle = BorderStyle.FixedSingle
        lbltxtWTekMarzaProc.TextAlign = ContentAlignment.MiddleRight
        lbltxtWTekMarzaProc.Font = FontTekLabelaX

        DodPoleDesnoTxt(1, 10, lblWTekMarzaProc, optRedoven_W)
        optRedoven_W.Text = resTek.GetStrRob("redoven")
        optRedoven_W.Checked = True

        DodPole("odb-prod-cena", 6, lblWTekProdCena, lbltxtWTekProdCena)
        lbltxtWTekProdCena.BorderStyle = BorderStyle.FixedSingle
        lbltxtWTekProdCena.TextAlign = ContentAlignment.MiddleRight
        lbltxtWTekProdCena.Font = FontTekLabelaX

        DodLabelaDesno(1, 5, lbltxtWIDCen, "", 35)
        lbltxtWIDCen.Left += 30
        ' Created and positioned but kept hidden.
        lbltxtWIDCen.Visible = False

        DodPoleDesnoTxt(1, 10, lblWTekProdCena, optAkciski_W)
        optAkciski_W.Text = resTek.GetStrRob("akciski")

        DodPoleDesnoOpis("krt-akc-cen", 6, lblIdAkcCen_W, lbltxtIDAkcCen_W, lblImeAkcCen_W, 15)

        ' The action-price id label, value and name form a chain: each Left is taken from the
        ' previous control's final Left + Width, so the 130 width must be set before the value
        ' label is positioned.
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

        NadoluTek()

        DodPole("vazi-od", 8, lblWVaziOd, txtWVaziOd)


        DodPoleDesno("DDV", 5, lblWProcOsn, lbltxtWProcOsn)
        With lblWProcOsn
            .Left -= 30
            ' The resource text gets " %" appended and AutoSize on, so the label's width follows
            ' the extended text; the value label is then pulled 90 pixels left independently.
            .Text &= " %"
            .AutoSize = True
        End With

        With lbltxtWProcOsn
            .Left -= 90
            .Font = New Font(TekProm.fontTekNum, 10)
        End With

        DodPole("vazi-do", 8, lblWVaziDo, txtWVaziDo)
        NadoluTek()

        If TekParam.SMProdPrvoCena = "D" Then
            DodPole("nova-prod-cena", 8, lblWNovaCenaProd, txtWNovaCenaProd)
            NadoluTek()
            DodPole("nova-marza-proc", 8, lblWNovaMarzaProc, txtWNovaMarzaProc)
        Else
            DodPole("nova-marza-proc", 8, lblWNovaMarzaProc, txtWNovaMarzaProc)
            NadoluTek()
            DodPole("nova-prod-cena", 8, lblWNovaCenaProd, txtWNovaCenaProd)

        End If
        txtWNovaCenaProd.Font = New Font(TekProm.fontTekNum, 14)
        txtWNovaMarzaProc.Font = New Font(TekProm.fontTekNum, 14)

        NadoluTek()

        DodPole("tek-zaliha", 8, lblWTekSost, lbltxtWTekSost)
        lbltxtWTekSost.BorderStyle = BorderStyle.FixedSingle
        lbltxtWTekSost.TextAlign = ContentAlignment.MiddleRight
        lbltxtWTekSost.Font = FontTekLabelaX

        '______________________________ Lista cenovnici __________________________

        lstCenDob_NNN = New NasLstEd("cendob_nnn", CType(((txtWNovaCenaProd.Left + txtWNovaCenaProd.Width) + 35), _
            Integer), txtWNovaCenaProd.Top, 570, 100, Nothing, False, fontTekPoedY, fontTekStavX)
        ' The NNN grid's X is the right edge of txtWNovaCenaProd plus 35 and its Y is that box's
        ' Top, so it sits beside the new-price field: with Left 200 and Width 100 it starts at X
        ' 335. Size is 570 by 100.
        lstCenDob_NNN.BringToFront()
        txtId_NNN.Font = fontTekPoedY
        txtVaziOd_NNN.Font = fontTekPoedY
        txtVaziDo_NNN.Font = fontTekPoedY
        txtRedAkc_NNN.Font = fontTekPoedY
        txtAktiven_NNN.Font = fontTekPoedY
        txtCenaNab_NNN.Font = fontTekPoedY
        txtCenaEff_NNN.Font = fontTekPoedY
        txtRabat1_NNN.Font = fontTekPoedY
        txtRabat2_NNN.Font = fontTekPoedY
        txtRabat3_NNN.Font = fontTekPoedY
        txtDodaj1_NNN.Font = fontTekPoedY
        txtDodaj2_NNN.Font = fontTekPoedY
        txtDodaj3_NNN.Font = fontTekPoedY

        With lstCenDob_NNN

            .PocniCrtanje()
            .SpecFontKoloni = True
            .DodajKolona("cendobid", resTek.GetStrRob("id_id"), txtId_NNN, 0, False)
            txtId_NNN.TabStop = False
            .DodajKolona("vaziod", resTek.GetStrRob("vazi-od"), txtVaziOd_NNN, 90, False)
            txtVaziOd_NNN.TabStop = False
            .DodajKolona("vazido", resTek.GetStrRob("vazi-do"), txtVaziDo_NNN, 90, False)
            txtVaziDo_NNN.TabStop = False
            .DodajKolona("cenanab", resTek.GetStrRob("fakt-cena-skr"), txtCenaNab_NNN, 80, False)
            txtCenaNab_NNN.TabStop = False
            .DodajKolona("rabat1", resTek.GetStrRob("usl-nivo-1") & "%", txtRabat1_NNN, 65, False)
            txtRabat1_NNN.TabStop = False
            .DodajKolona("dodaj1", resTek.GetStrRob("dod-nivo-dali"), txtDodaj1_NNN, 50, False)
            txtDodaj1_NNN.TabStop = False

            .DodajKolona("rabat2", resTek.GetStrRob("usl-nivo-2") & "%", txtRabat2_NNN, 65, False)
            txtRabat2_NNN.TabStop = False
            .DodajKolona("dodaj2", resTek.GetStrRob("dod-nivo-dali"), txtDodaj2_NNN, 50, False)
            txtDodaj2_NNN.TabStop = False

            .DodajKolona("rabat3", resTek.GetStrRob("usl-nivo-3") & "%", txtRabat3_NNN, 65, False)
            txtRabat3_NNN.TabStop = False
            .DodajKolona("dodaj3", resTek.GetStrRob("dod-nivo-dali"), txtDodaj3_NNN, 50, False)
            txtDodaj3_NNN.TabStop = False
            .DodajKolona("cenaeff", resTek.GetStrRob("m-cena"), txtCenaEff_NNN, 0, False)
            txtCenaEff_NNN.TabStop = False

            .DodajKolona("redakc", resTek.GetStrRob("krt-redakc"), txtRedAkc_NNN, 70, False)
            txtRedAkc_NNN.TabStop = False
            .DodajKolona("aktiven", resTek.GetStrRob("m-aktiven"), txtAktiven_NNN, 0, False)
            txtAktiven_NNN.TabStop = False

            ' In every grid DodajRedica comes after the last DodajKolona and before ZavrsiCrtanje.
            .DodajRedica()

            .ZavrsiCrtanje()
            ' Row deletion and column reordering are switched off before Pocni, as in the DDD and
            ' cendob grids.
            .MozeBrisenjeRed = False
            .MozePodreduvanjeKoloni = False
            .Pocni()
        End With

        grWboxOsn.Controls.AddRange(New Control() {lstCenDob_NNN, txtId_NNN, txtCenaNab_NNN, txtRabat1_NNN, txtDodaj1_NNN, _
            txtRabat2_NNN, txtDodaj2_NNN, _
            txtRabat3_NNN, _
            txtDodaj3_NNN, txtVaziOd_NNN, txtVaziDo_NNN, txtRedAkc_NNN, txtAktiven_NNN, txtCenaEff_NNN})

        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        lstCenDob_DDD = New NasLstEd("cendob_ddd", CType(((txtWNovaCenaProd.Left + txtWNovaCenaProd.Width) + 35), _
           Integer), CType((txtWNovaCenaProd.Top - 100), Integer), 570, 90, Nothing, False, fontTekPoedY, fontTekStavX)
        ' Same X as the NNN grid but 100 pixels higher and 90 tall, so its bottom edge ends 10
        ' pixels above the NNN grid's top; the two grids stack with a 10-pixel gap.
        lstCenDob_DDD.BringToFront()
        txtId_DDD.Font = fontTekPoedY
        txtVaziOd_DDD.Font = fontTekPoedY
        txtVaziDo_DDD.Font = fontTekPoedY
        txtRedAkc_DDD.Font = fontTekPoedY
        txtAktiven_DDD.Font = fontTekPoedY
        txtRabat1_DDD.Font = fontTekPoedY
        txtRabat2_DDD.Font = fontTekPoedY
        txtRabat3_DDD.Font = fontTekPoedY
        txtPresm_DDD.Font = fontTekPoedY
        txtKaskadno_DDD.Font = fontTekPoedY

        With lstCenDob_DDD
            .PocniCrtanje()
            .SpecFontKoloni = True
            .DodajKolona("cendobid", resTek.GetStrRob("id_id"), txtId_DDD, 0, False)
            txtId_DDD.TabStop = False
            .DodajKolona("vaziod", resTek.GetStrRob("vazi-od"), txtVaziOd_DDD, 90, False)
            txtVaziOd_DDD.TabStop = False
            .DodajKolona("vazido", resTek.GetStrRob("vazi-do"), txtVaziDo_DDD, 90, False)
            txtVaziDo_DDD.TabStop = False
            ' Unlike the NNN grid, this one has presm and kaskadno columns and no cenanab, dodaj
            ' or cenaeff columns; rabat3 is wider here (115 instead of 65).
            .DodajKolona("presm", resTek.GetStrRob("m-broj_presm_grupa"), txtPresm_DDD, 80, False)
            txtPresm_DDD.TabStop = False
            .DodajKolona("rabat1", resTek.GetStrRob("usl-nivo-1") & "%", txtRabat1_DDD, 65, False)
            txtRabat1_DDD.TabStop = False
            .DodajKolona("kaskadno", resTek.GetStrRob("kaskadno"), txtKaskadno_DDD, 50, False)
            txtKaskadno_DDD.TabStop = False

            .DodajKolona("rabat2", resTek.GetStrRob("usl-nivo-2") & "%", txtRabat2_DDD, 65, False)
            txtRabat2_DDD.TabStop = False

            .DodajKolona("rabat3", resTek.GetStrRob("usl-nivo-3") & "%", txtRabat3_DDD, 115, False)
            txtRabat3_DDD.TabStop = False

            .DodajKolona("redakc", resTek.GetStrRob("krt-redakc"), txtRedAkc_DDD, 70, False)
            txtRedAkc_DDD.TabStop = False
            .DodajKolona("aktiven", resTek.GetStrRob("m-aktiven"), txtAktiven_DDD, 0, False)
            txtAktiven_DDD.TabStop = False

            .DodajRedica()

            .ZavrsiCrtanje()
            .MozeBrisenjeRed = False
            .MozePodreduvanjeKoloni = False
            .Pocni()
        End With

        ' Added to the same group box as the NNN grid, so both grids and all their editors belong
        ' to grWboxOsn.
        grWboxOsn.Controls.AddRange(New Control() {lstCenDob_DDD, txtId_DDD, txtPresm_DDD, _
            txtRabat1_DDD, _
            txtRabat2_DDD, txtRabat3_DDD, txtVaziOd_DDD, _
            txtVaziDo_DDD, txtKaskadno_DDD, _
            txtRedAkc_DDD, txtAktiven_DDD})


        ZavrsiGroup(1100)


        ' Second page; it is built without a group box, between NovBezGroup and ZavrsiNovBezGroup.
        NovTabEden("akciski-ceni", MojTabAkc, MojTabCel)
        NovContainer(MojTabAkc)

        NovBezGroup()

        DodPoleMe("id-cenovnik", 6, lblYIdAkcCen, lbltxtYIdAkcCen)
        With lbltxtYIdAkcCen
            .BorderStyle = BorderStyle.FixedSingle
            .Font = New Font(TekProm.fontTekNum, 12)
        End With

        DodPoleMeDesno("prazen", 17, lblYOdberiAkcCen, cmdYOdberiAkcCen)
        With cmdYOdberiAkcCen
            ' The button is shifted 12 right and made 27 taller after DodPoleMeDesno has placed
            ' it.
            .Left += 12
            .Height += 27
            .Text = resTek.GetStrRob("izbor-akc-cen")
            .TabStop = False
            .Font = New Font(.Font.Name, Me.Font.Size + 3)
        End With
        DodPoleMe("ime-cenovnik", 25, lblYImeAkcCen, lbltxtYImeAkcCen)

        lbltxtYImeAkcCen.BorderStyle = BorderStyle.FixedSingle

        DodPoleMe("vazi-od", 8, lblYVaziOd, txtYVaziOd)
        txtYVaziOd.Enabled = False
        DodPoleMe("vazi-do", 8, lblYVaziDo, txtYVaziDo)
        txtYVaziDo.Enabled = False


        DodPoleMeDesno("def-dat-nabc", 8, lblYDefDatNabC, txtYDefDatNabC)

        lblYDefDatNabC.Height += 10
        txtYDefDatNabC.Enabled = False
        ' Uses the server date read at the start of the method.
        txtYDefDatNabC.Value = bDenesNaServerot
        txtYSifArt.Font = fontTekStavY
        txtYNamalProc.Font = fontTekStavY
        txtYTekCena.Font = fontTekStavY
        txtYNovaCena.Font = fontTekStavY
        txtYTekNabCena.Font = fontTekStavY
        txtYMarzaSoAkc.Font = fontTekStavY

        ' Unlike the NNN, DDD and cendob grids, this grid and the cengr grid pass True as the
        ' seventh constructor argument; its position is fixed at 12, 120 with size 930 by 330.
        lstPerCenCeni = New NasLstEd("perceni", 12, 120, 930, 330, Nothing, True, fontTekPoedY, fontTekStavX)


        With lstPerCenCeni
            .PocniCrtanje()

            .SpecFontKoloni = True
            ' In this grid every column passed False as the fifth argument gets an exit routine,
            ' and datumnabc and namal also get an entry routine; the columns passed True get none.
            .DodajKolona("art", resTek.GetStrRob("p-art"), txtYSifArt, 65, False, AddressOf Me.txtYSifArt_Izlez)
            .DodajKolona("imeart", resTek.GetStrRob("Ime"), txtYImeArt, 280, True)
            .DodajKolona("datumnabc", resTek.GetStrRob("nabc-na"), txtYDatumNabC, 100, False, AddressOf Me.txtYDatumNabC_Izlez, AddressOf Me.txtYDatumNabC_Vlez)
            .DodajKolona("namal", resTek.GetStrRob("namal-proc"), txtYNamalProc, 70, False, AddressOf Me.txtYNamalProc_Izlez, AddressOf Me.txtYNamalProc_Vlez)
            .DodajKolona("tekcena", resTek.GetStrRob("tekcena"), txtYTekCena, 90, True)
            .DodajKolona("cena", resTek.GetStrRob("novacena"), txtYNovaCena, 90, False, AddressOf Me.txtYNovaCena_Izlez)
            .DodajKolona("teknabcena", resTek.GetStrRob("tek-nabcena"), txtYTekNabCena, 90, True)
            .DodajKolona("marzasoakc", resTek.GetStrRob("marza-so-akc"), txtYMarzaSoAkc, 80, True)
            ' id1, origart and procosn carry empty headers and width 0.
            .DodajKolona("id1", "", txtYId1, 0, True)
            .DodajKolona("origart", "", txtSifArtOrigY, 0, True)
            .DodajKolona("procosn", "", txtProcOsnY, 0, True)

            .DodajRedica()
            .ZavrsiCrtanje()

            ' Row callback OdiVoNovRed is registered after ZavrsiCrtanje; the NNN and DDD grids
            ' get no such callback.
            .PostaviCallBackRutini(AddressOf Me.OdiVoNovRed)

            .MozeBrisenjeRed = False

            ' Called inside the With block before Pocni; the cengr and cendob grids make the same
            ' call at the same point.
            DodajHandleri()

            .Pocni()
            txtYSifArt.MozePageUpDown = False
            ' Formats are applied after Pocni; namal gets 100D as its last argument where the
            ' new-price column gets 99999999999D.
            txtYNamalProc.PostaviFormat(2, 2, 100D)
            txtYNovaCena.PostaviFormat(0, 2, 99999999999D)
        End With


        ' Besides the grid and its editors, txtYDatumNabC.DatumBox is added to the page as a
        ' separate control.
        MojTabAkc.Controls.AddRange(New Control() {lstPerCenCeni, txtYSifArt, txtYImeArt, txtYDatumNabC, txtYDatumNabC.DatumBox, txtYNamalProc, txtYTekCena, _
        txtYNovaCena, _
         txtYTekNabCena, txtYMarzaSoAkc, txtYId1, txtSifArtOrigY, txtProcOsnY})

        ZavrsiNovBezGroup()

        ' The page is only added when SmProdGrupna is "D", while the group, grids and controls
        ' below are built in either case.
        If SmProdGrupna = "D" Then NovTabEden("grupna-promena", MojTabAnaliza, MojTabCel)


        '________________________________________________________________________________________________________
        NovContainer(MojTabAnaliza)

        NovGroup(grboxOsnX)

        DodPoleOpis("p-art", 10, lblSifArtTocenX, txtSifArtTocenX, lblImeArtTocenX, 20)
        txtSifArtTocenX.Font = New Font(TekProm.fontTekLat, txtSifArtTocenX.Font.Size, FontStyle.Regular)

        ' The layout and subgroup labels come from AltIm.NajdiOpcImeMaska instead of a fixed
        ' resource key.
        DodPoleOpis(AltIm.NajdiOpcImeMaska("m-layout"), 4, lblSifra_LayOutX, txtSifra_LayOutX, lblImeLayOutX, 30)
        DodPole(AltIm.NajdiOpcImeMaska("Podgrupa"), 22, lblSifPodgX, lstSifPodgX)
        DodPoleDesnoBezLbl(12, cmdPrik2X, lblSifPodgX, 42)
        cmdPrik2X.Text = resTek.GetStrRob("p-prik")
        cmdPrik2X.TabStop = False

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

        ' Aligns the option group with the top of grboxOsnX and puts it 10 pixels to its right: a
        ' group at Left 10 and 670 wide puts grboxOptX at Left 690.
        grboxOptX.Top = grboxOsnX.Top
        grboxOptX.Left = grboxOsnX.Left + grboxOsnX.Width + 10


        Dim dwcenx As Integer = 930

        ' The cengr grid starts 2 pixels below grboxOsnX's bottom edge, so it must be created
        ' after ZavrsiGroup(670) has fixed that group's size.
        lstCenGrOrgX = New NasLstEd("cengr", 12, CType(((grboxOsnX.Top + grboxOsnX.Height) + 2), _
            Integer), dwcenx, 260, Nothing, True, fontTekPoedY, fontTekStavX)

        txtSifArtX.Font = fontTekPoedY
        txtCenaX.Font = fontTekPoedY
        txtMarzaX.Font = fontTekPoedY
        txtZalihaX.Font = fontTekPoedY

        txtCenaRX.Font = fontTekPoedY
        txtMarzaStX.Font = fontTekPoedY
        txtNabStX.Font = fontTekPoedY
        txtNabRX.Font = fontTekPoedY
        txtZgolProcX.Font = fontTekPoedY
        txtProcOsnX.Font = fontTekPoedY

        With lstCenGrOrgX
            .PocniCrtanje()

            .DodajKolona("art", resTek.GetStrRob("p-art"), txtSifArtX, 60, True)
            .DodajKolona("ime", resTek.GetStrRob("m-imeart"), txtImeArtX, 280, True)

            .SpecFontKoloni = True
            txtSifArtX.MozePageUpDown = False

            .DodajKolona("zaliha", resTek.GetStrRob("p-zaliha"), txtZalihaX, 80, True)
            .DodajKolona("teknabc", resTek.GetStrRob("tek-nabcena"), txtNabStX, 80, True)

            ' Only zgolproc, novanabc, marza and cenar are passed False and get entry and exit
            ' routines; the other columns are passed True and get none.
            .DodajKolona("zgolproc", resTek.GetStrRob("p-zgolproc"), txtZgolProcX, 70, False, AddressOf Me.txtZgolProcX_Izlez, AddressOf Me.txtZgolProcX_Vlez)
            .DodajKolona("novanabc", resTek.GetStrRob("nova-nabcena"), txtNabRX, 80, False, AddressOf Me.txtNabRX_Izlez, AddressOf Me.txtNabRX_Vlez)

            .DodajKolona("marzast", resTek.GetStrRob("m-prethmarza"), txtMarzaStX, 90, True)
            .DodajKolona("cena", resTek.GetStrRob("tek-prodcena"), txtCenaX, 80, True)


            .DodajKolona("marza", resTek.GetStrRob("marza"), txtMarzaX, 90, False, AddressOf Me.txtMarzaX_Izlez, AddressOf Me.txtMarzaX_Vlez)
            .DodajKolona("cenar", resTek.GetStrRob("nova-prodcena"), txtCenaRX, 90, False, AddressOf Me.txtCenaRX_Izlez, AddressOf Me.txtCenaRX_Vlez)
            .DodajKolona("procosn", "", txtProcOsnX, 0, True)
            .DodajRedica()

            .ZavrsiCrtanje()
            .PostaviCallBackRutini(AddressOf Me.OdiVoNovRedX)

            ' The teknabc and novanabc editors get (0, 3, …), the price editors (0, 2, …), and the
            ' zgolproc and margin editors (2, 2, …).
            txtNabStX.PostaviFormat(0, 3, 9999999999D)
            txtNabRX.PostaviFormat(0, 3, 9999999999D)

            txtCenaX.PostaviFormat(0, 2, 99999999999D)
            txtCenaRX.PostaviFormat(0, 2, 9999999999D)
            txtZgolProcX.PostaviFormat(2, 2, 9999999999D)
            txtMarzaStX.PostaviFormat(2, 2, 9999999999D)
            txtMarzaX.PostaviFormat(2, 2, 9999999999D)

            DodajHandleri()

            ' This is the only one of the five grids with row deletion enabled.
            .MozeBrisenjeRed = True
            .Pocni()

        End With

        MojTabAnaliza.Controls.AddRange(New Control() {lstCenGrOrgX, txtSifArtX, txtImeArtX, txtCenaX, txtMarzaX, txtZalihaX, txtCenaRX, txtMarzaStX, txtNabStX, txtZgolProcX, _
            txtNabRX, txtProcOsnX})

        '________________________________________________________________________________________________________

        NovTabEden("istorija", MojTabPoed, MojTabCel)

        NovContainer(MojTabPoed)
        NovGroup(grboxOsn)
        DodPoleOpis("p-art", 6, lblArt, txtArt, lblImeArt, 30)
        ZavrsiGroup(950)


        NovBezGroup()

        lstCenDob = New NasLstEd("cendob", 3, CType(((grboxOsn.Top + grboxOsn.Height) + 4), Integer), 600, 140, Nothing, False, fontTekPoedY, fontTekStavX)
        txtId1.Font = fontTekPoedY
        txtIme1.Font = fontTekPoedY
        txtVaziOd1.Font = fontTekPoedY
        txtVaziDo1.Font = fontTekPoedY
        txtRedAkc1.Font = fontTekPoedY
        txtAktiven1.Font = fontTekPoedY
        txtCenaProd1.Font = fontTekPoedY
        txtCenId1.Font = fontTekPoedY

        With lstCenDob
            .PocniCrtanje()
            .SpecFontKoloni = True
            ' A leading column with an empty header and width 100, bound to txtPrazen1.
            .DodajKolona("prazen", "", txtPrazen1, 100, False)
            .DodajKolona("cendobid", resTek.GetStrRob("id_id"), txtId1, 60, False)
            .DodajKolona("ime", resTek.GetStrRob("Ime"), txtIme1, 200, False)
            .DodajKolona("CenaProd", resTek.GetStrRob("m-cena"), txtCenaProd1, 90, False)
            .DodajKolona("vaziod", resTek.GetStrRob("vazi-od"), txtVaziOd1, 100, False)
            .DodajKolona("vazido", resTek.GetStrRob("vazi-do"), txtVaziDo1, 100, False)
            .DodajKolona("redakc", resTek.GetStrRob("krt-redakc"), txtRedAkc1, 50, False)
            .DodajKolona("aktiven", resTek.GetStrRob("m-aktiven"), txtAktiven1, 80, False)
            .DodajKolona("mojid", resTek.GetStrRob("id-cenovnik"), txtCenId1, 50, False)
            .DodajRedica()
            .ZavrsiCrtanje()

            ' Row callback for this grid is OdiVoNovRedCenDob.
            .PostaviCallBackRutini(AddressOf Me.OdiVoNovRedCenDob)

            DodajHandleri()

            .MozeBrisenjeRed = False
            .MozePodreduvanjeKoloni = False
            .Pocni()

        End With

        MojTabPoed.Controls.AddRange(New Control() {lstCenDob, txtPrazen1, txtId1, txtIme1, txtCenaProd1, txtVaziOd1, _
            txtVaziDo1, _
            txtRedAkc1, txtAktiven1, txtCenId1})

        NovGroup(grboxTek)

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

        DodPoleDesnoBezLbl(20, cmdNovCen, lblVaziDo, 45)
        ' The buttons are stacked from cmdNovCen: cmdIstorNabC sits 25 to its right on the same
        ' Top, cmdEditCen directly below it and cmdBrowse below cmdEditCen.
        cmdNovCen.Top = txtImeCen.Top

        With cmdNovCen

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
        cmdEditCen.Top = CType((cmdNovCen.Top + cmdNovCen.Height), Integer)
        With cmdEditCen

            .Height += 10
            .Font = New Font(.Font.Name, Me.Font.Size + 3)
            .Text = resTek.GetStrRob("izmena-cenovnik")
            .TabStop = False
        End With
        DodPoleDesnoBezLbl(20, cmdBrowse, lblVaziDo, 45)
        With cmdBrowse
            .Top = CType((cmdEditCen.Top + cmdEditCen.Height), Integer)
            .Height += 10
            .Font = New Font(.Font.Name, Me.Font.Size + 3)
            .Text = resTek.GetStrRob("listaj-cenovnik")
            .TabStop = False
        End With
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
        DodPole("m-aktiven", 2, lblAktiven, chkAktiven)
        ' The m-aktiven label and check box are created but both hidden.
        lblAktiven.Visible = False
        chkAktiven.Visible = False
        OdnovoGlava()
        ZavrsiGroup(950)

        NovGroup(grboxUslovi)

        DodPole("p-prod_cena", 10, lblCenaProd, txtCenaProd)
        DodPoleDesno("id-cenovnik", 5, lblCenID, txtCenID)
        lblCenID.Width = 125
        txtCenID.Left = lblCenID.Left + lblCenID.Width + 3

        ZavrsiGroup(950)
        ' Placed after ZavrsiGroup(950) so grboxTek's final height is used.
        grboxUslovi.Top = grboxTek.Top + grboxTek.Height + 3

        NovTabEden("otv-akc-cen", MojTabOtvAkc, MojTabCel)

        NovContainer(MojTabOtvAkc)

        NovGroup(grboxTek_OTV)


        DodPole("id-cenovnik", 6, lblIdAkcCen_OTV, lbltxtIdAkcCen_OTV)
        lbltxtIdAkcCen_OTV.Font = New Font(TekProm.fontTekNum, 12)
        DodPole("ime-cenovnik", 25, lblImeAkcCen_OTV, txtImeAkcCen_OTV)
        lblImeAkcCen_OTV.BorderStyle = BorderStyle.FixedSingle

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
            ' The status label sits 5 pixels right of cmdNovAkcCen_OTV on the same Top: a button
            ' at Left 300 and 120 wide puts it at 425.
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

        NadoluTek()

        ZavrsiGroup(950)

        ' Called only after every _OTV control on this page has been created.
        PostaviReadOnly_OTV(True)

        ' Last call of the method, after every tab page has been built.
        DefContainer()


    End Sub

End Class

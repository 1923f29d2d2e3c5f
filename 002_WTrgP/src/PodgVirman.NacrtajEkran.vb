' Builds the layout of the PodgVirman form: the form-level settings, then a tab strip MojTabCel
' with pages MojTabPrv, MojTabIOS, MojTabOsnoven, MojTabProba, MojTabVtor and MojTabIzv, then
' pnlDesen. Each section opens a target with NovContainer, NovGroup, NovGroupRadio or NovBezGroup,
' adds label/control pairs through the DodPole helpers, and closes it before the next one opens,
' so the order of calls decides where every control lands. The KomBanSif flag picks the bank
' controls in every section. The MojTabIOS page also gets an editable grid, MojList, built column
' by column.
Partial Public Class PodgVirman
    Inherits PodgOpst


    Protected Overrides Sub NacrtajEkran()
        ' Set before any field is added below, so every control created afterwards already has
        ' this form as the ContainerControl of GreskaProv.
        GreskaProv.ContainerControl = Me
        Dim i As Integer
        ' Used only as the last font argument when MojList is created further down.
        Dim font1 As New Drawing.Font(TekProm.fontTekNum, 10)

        OpstiPodatociForma("prazen", 570, TekProm.fontTekNum, 9, 880)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)
        With Me.Controls
            ' These three controls go straight onto the form, outside the tab pages that are built
            ' next.
            .AddRange(New Control() {cmdXML, chSamoSave, chBrisi})
        End With
        NovContainer(pnlLev)
        NovTabCelAnchorGore(MojTabCel, 505)
        ' Each NovTabEden call adds a page to MojTabCel, and the NovContainer call after it makes
        ' that page the target for the following fields. Swapping the two calls would put the
        ' fields on the wrong page.
        NovTabEden("p-po_dok", MojTabPrv, MojTabCel)
        NovContainer(MojTabPrv)

        NovBezGroup()
        DodPoleOpisMe("p-nalogodavac", 6, lblNalog1, txtNalog1, lblImeNalog1, 10)
        ' When KomBanSif is "D", one list control (lstBan1) is shown. Otherwise two controls,
        ' optBankaA1 and optBankaA2, share lblBankaA. The same split repeats in every bank section
        ' below.
        If KomBanSif <> "D" Then
            DodPoleMe("prazen", 12, lblBankaA, optBankaA1)
            DodPoleMeDesnoTxt(1, 12, lblBankaA, optBankaA2)
        Else
            DodPoleMe("m-banka", 30, lblSifra_Ban1, lstBan1)
        End If
        NadoluTekMe(0.5!)
        ZavrsiNovBezGroup()

        NovGroup(grboxZaProcedura, MojTabPrv, "prazen")
        DodPoleOpis("p-OE", 3, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)
        DodPoleOpis("m-SifDok", 3, lblSifDok, txtSifDok, lblImeDok, 20)
        DodPole("m-brdok", 6, lblBrDokOd, txtBrDokOd)
        ' Reuses lblBrDokOd, so txtBrDokOd and txtBrDokDo sit under one label. The later
        ' DodPoleDesnoTxt calls pair their controls with a label in the same way.
        DodPoleDesnoTxt(1, 6, lblBrDokOd, txtBrDokDo)
        DodPoleOpis("m-nivo", 6, lblNivo, txtNivo, lblImeNivo, 10)
        DodPole("datum", 8, lblDatOd, txtDatOd)
        DodPoleDesnoTxt(1, 8, lblDatOd, txtDatDo)
        ' Added directly to the group rather than through a DodPole helper, so no helper positions
        ' it here.
        grboxZaProcedura.Controls.Add(lblOpisDok)
        ZavrsiGroup(790)


        NovBezGroup()
        NadoluTekMe(0.5!)
        DodPoleMe("p-dat_upl", 8, lblDatum1, txtDatum1)
        DodPoleMe("p-ne_datum", 8, lblIsklDatum1, chIsklDatum1)
        DodPoleMeDesnoTxt(1, 8, lblIsklDatum1, chIsklDatVal1)
        DodPoleMe("m-mesto", 15, lblMesto1, txtMesto1)
        DodPoleMe("p-sifra_nacin", 3, lblSifra1, txtSifra1)
        DodPoleMeDesnoTxt(1, 2, lblSifra1, txtNacin1)
        DodPoleMe("prazen", 15, lblstampac, lstStampac)
        ZavrsiNovBezGroup()

        NovTabEden("p-po_ios", MojTabIOS, MojTabCel)
        NovContainer(MojTabIOS)

        NovGroup(grboxOsn)
        DodPoleOpis("p-nalogodavac", 6, lblNalIOS, txtNalIOS, lblImeNalIOS, 10)
        If KomBanSif <> "D" Then
            DodPole("prazen", 12, lblBanNalIOS, optBanNalIOS1)
            DodPoleDesnoTxt(1, 12, lblBanNalIOS, optBanNalIOS2)
        Else
            DodPole("m-banka", 25, lblSif_BanNalIOS, lstBanNalIOS)
        End If
        DodPoleOpis("p-primac", 6, lblSifra_kup, txtSifra_kup, lblImeKup, 30)
        If KomBanSif <> "D" Then
            DodPole("prazen", 12, lblBanKupIOS, optBanKupIOS1)
            DodPoleDesnoTxt(1, 12, lblBanKupIOS, optBanKupIOS2)
        Else
            DodPole("m-banka", 25, lblSifra_BanKupIOS, lstBanKupIOS)
        End If
        DodPole("p-kup_dob", 2, lblKupDob, txtKupDob)
        DodPoleDesnoOpis("m-oe", 3, lblSifOe, txtSifOE, lblImeOrg, 30)
        DodPole("m-kto", 8, lblKto, txtKto)
        DodPoleDesnoTxt(1, 8, lblKto, txtKto2)

        DodPoleDesnoOpis("p-gr_orged", 6, lblSifGOe, txtSifGOe, lblImeGOrg, 30)
        DodPole("mp-zaklucno-so", 8, lblDatumDo, txtDatumDo)
        ' The three controls on this row are placed with DodPoleDesnoBezLbl against lblDatumDo.
        ' Each button gets its caption from the resource strings after it is placed.
        DodPoleDesnoBezLbl(9, cmdRaspr, lblDatumDo, 23)
        cmdRaspr.Text = modPrv.resTek.GetStrRob("cmd-predlozi")
        DodPoleDesnoBezLbl(14, cmdOznDoDat, lblDatumDo, 35)
        cmdOznDoDat.Text = modPrv.resTek.GetStrRob("m-markdodat")
        DodPoleDesnoBezLbl(8, txtOznDoDat, lblDatumDo, 50)
        ZavrsiGroup(624)
        ' Widens the group by 60 after ZavrsiGroup(624) has finished it, so the helper's width
        ' does not limit the extra controls on the lblDatumDo row.
        grboxOsn.Width = grboxOsn.Width + 60

        NovBezGroup()

        Dim FontPlus As New Drawing.Font(TekProm.fontTekNum, 10)
        Dim FontTDat As New Drawing.Font(TekProm.fontTekNum, 10)
        Dim FontOstanato As New Drawing.Font(TekProm.fontTekNum, 9)
        ' The item area is positioned by hand rather than by the helpers: pnlStavki sits at y 160
        ' on MojTabIOS with height 358.
        pnlStavki.Location = New Point(2, 160)
        pnlStavki.Size = New Size(830, 358)
        ' MojList starts at y 65 with height 218 and so ends at 283. Placing pnlDodPod at y 285
        ' puts the totals strip just under the list, inside pnlStavki.
        pnlDodPod.Location = New Point(2, 285)
        pnlDodPod.Size = New Size(820, 30)
        chPosebniV.Location = New Point(10, 10)
        chPosebniV.Size = New Size(240, 17)
        ' lblsDolzi covers x 585 to 685, and lblsPobaruva starts at 694, leaving a 9-pixel gap
        ' between the two yellow, right-aligned total boxes.
        lblsDolzi.Location = New Point(585, 10)
        lblsDolzi.Size = New Size(100, 17)
        lblsDolzi.BorderStyle = BorderStyle.FixedSingle
        lblsDolzi.BackColor = System.Drawing.Color.Yellow
        lblsDolzi.TextAlign = ContentAlignment.MiddleRight

        lblsPobaruva.Location = New Point(694, 10)
        lblsPobaruva.Size = New Size(100, 17)
        lblsPobaruva.BorderStyle = BorderStyle.FixedSingle
        lblsPobaruva.BackColor = System.Drawing.Color.Yellow
        lblsPobaruva.TextAlign = ContentAlignment.MiddleRight
        pnlDodPod.Controls.AddRange(New Control() {chPosebniV, lblsDolzi, lblsPobaruva})
        ' These editors share one 10-point font, FontPlus.
        txtBrojDok.Font = FontPlus
        txtOeDokBroj.Font = FontPlus
        txtDatum.Font = FontPlus
        txtDatDosp.Font = FontPlus
        txtOtvIznos.Font = FontPlus
        txtPlus.Font = FontPlus
        txtDolzi.Font = FontPlus
        txtPobaruva.Font = FontPlus

        ' The grid is created with FontTDat and font1 and is configured between PocniCrtanje and
        ' ZavrsiCrtanje.
        MojList = New NasLstEd("Mojlist", 2, 65, 820, 218, Nothing, True, FontTDat, font1)
        MojList.TabIndex = 0
        MojList.MozeBrisenjeRed = True
        MojList.PocniCrtanje()
        MojList.SpecFontKoloni = True
        ' Each DodajKolona call binds a column key to the editor control that edits that column.
        ' The 20-pixel "plus" column matches the one-character limit set on txtPlus below.
        MojList.DodajKolona("plus", "", txtPlus, 20, False, Nothing)
        MojList.DodajKolona("brojdok", modPrv.resTek.GetStrRob("m-brdok"), txtBrojDok, 120, True, Nothing)
        MojList.DodajKolona("oedokbroj", modPrv.resTek.GetStrRob("m-intbr"), txtOeDokBroj, 100, True, Nothing)
        MojList.DodajKolona("otviznos", modPrv.resTek.GetStrRob("m-nezatvizn"), txtOtvIznos, 105, True, Nothing)
        MojList.DodajKolona("datum", modPrv.resTek.GetStrRob("datum"), txtDatPoIOS, 100, True, Nothing)
        MojList.DodajKolona("datdosp", modPrv.resTek.GetStrRob("m-datdosp"), txtDatDosp, 100, True, Nothing)
        MojList.DodajKolona("dolzi", modPrv.resTek.GetStrRob("m-dolzi"), txtDolzi, 110, True, Nothing)
        MojList.DodajKolona("pobaruva", modPrv.resTek.GetStrRob("m-pobar"), txtPobaruva, 110, True, Nothing)

        ' These five columns get width 0 and an empty caption, so they carry values (dp, sifoe,
        ' sifdok, brdok, anid) without taking visible space.
        MojList.DodajKolona("dp", "", txtDP, 0, True, Nothing)
        MojList.DodajKolona("sifoe", "", txtOe, 0, True, Nothing)
        MojList.DodajKolona("sifdok", "", txtDok, 0, True, Nothing)
        MojList.DodajKolona("brdok", "", txtBroj, 0, True, Nothing)
        MojList.DodajKolona("anid", "", txtAnID, 0, True, Nothing)
        MojList.DodajRedica()
        MojList.ZavrsiCrtanje()
        ' OdiVoNovRedIOS is handed to the grid as its callback, after the columns and the first
        ' row exist.
        MojList.PostaviCallBackRutini(AddressOf OdiVoNovRedIOS)
        ' The editor controls, including the DatumBox of both date editors, go into pnlStavki next
        ' to MojList, so they share its coordinate space.
        pnlStavki.Controls.AddRange(New Control() {MojList,
            txtPlus, txtBrojDok, txtOeDokBroj, txtOtvIznos,
            txtDatPoIOS, txtDatPoIOS.DatumBox, txtDatDosp, txtDatDosp.DatumBox,
            txtDolzi, txtPobaruva, txtOe, txtDok, txtBroj, txtAnID, pnlDodPod})
        MojTabIOS.Controls.AddRange(New Control() {pnlStavki})

        ZavrsiNovBezGroup()
        ' Handlers are attached before MojList.Pocni, so the grid starts with its events already
        ' wired.
        DodajHandleri()
        MojList.Pocni()
        ' Limits the "plus" column editor to one character.
        txtPlus.MaxLength = 1

        NovGroup(grboxSifNacIOS, MojTabIOS, "prazen")
        DodPole("p-cel", 20, lblCel_IOS, txtCel_IOS)
        DodPole("p-pov_nal", 20, lblPovik_IOS, txtPovik_IOS)
        DodPole("p-sifra_nacin", 3, lblSifra_IOS, txtSifra_IOS)
        DodPoleDesnoTxt(1, 2, lblSifra_IOS, txtNacin_IOS)
        DodPole("p-ne_datum", 8, lblIsklDatum_IOS, chIsklDatum_IOS)
        DodPoleDesnoTxt(1, 2, lblIsklDatum_IOS, txtDatum_IOS)
        ZavrsiGroup(390)

        NovTabEden("pp-obrazec", MojTabOsnoven, MojTabCel)
        NovContainer(MojTabOsnoven)

        NovGroupRadio(grboxKojVirman, MojTabOsnoven, "prazen")
        DodPoleRadio("pp10", opt10)
        DodPoleRadio("pp30", opt30)
        DodPoleRadio("pp40", opt40)
        DodPoleRadio("pp50", opt50)

        ' opt30 is the default choice in the grboxKojVirman radio group.
        opt30.Checked = True
        ZavrsiGroupRadio(190)

        ' lblVirID starts with the "prazen" text at width 100.
        DodLabelaMeDesno(1, 6, lblVirID, "prazen", 100)

        NovBezGroup()
        DodPoleOpisMe("p-nalogodavac", 6, lblNalog, txtNalog, lblImeNalog, 10)
        If KomBanSif <> "D" Then
            DodPoleMe("prazen", 12, lblBanka, optBanka1)
            DodPoleMeDesnoTxt(1, 12, lblBanka, optBanka2)
        Else
            DodPoleMe("m-banka", 30, lblSifra_Ban, lstBan)
        End If
        DodPoleOpisMe("p-primac", 6, lblPrimac, txtPrimac, lblImePrimac, 10)
        DodPoleMeDesno("spec-primac", 20, lblSpecImePrimac, txtSpecImePrimac)
        ' After DodPoleMeDesno places the pair, Top is overwritten with fixed rows (50, 80, 110
        ' for the three spec pairs) and Left is shifted by 130. TabStop is turned off, so tabbing
        ' skips these fields.
        lblSpecImePrimac.Top = 50
        lblSpecImePrimac.Left += 130

        txtSpecImePrimac.Top = 50
        txtSpecImePrimac.Left += 130
        txtSpecImePrimac.TabStop = False

        DodPoleMeDesno("spec-smetka", 20, lblSpecSmetka, txtSpecSmetka)
        lblSpecSmetka.Top = 80
        lblSpecSmetka.Left += 130
        txtSpecSmetka.Top = 80
        txtSpecSmetka.Left += 130
        txtSpecSmetka.TabStop = False

        If KomBanSif <> "D" Then
            DodPoleMe("prazen", 12, lblPBanka, optPBanka1)
            DodPoleMeDesnoTxt(1, 12, lblPBanka, optPBanka2)
        Else
            DodPoleMe("m-banka", 30, lblPSifra_Ban, lstPBan)
        End If
        DodPoleMeDesno("spec-banka", 20, lblSpecBanka, txtSpecBanka)
        lblSpecBanka.Top = 110
        lblSpecBanka.Left += 130
        txtSpecBanka.Top = 110
        txtSpecBanka.Left += 130
        txtSpecBanka.TabStop = False


        DodPoleMe("m-iznos", 16, lblIznos, txtIznos)
        DodPoleMe("p-pov_nal", 9, lblPovNal, txtPovNal)
        DodPoleMeDesnoTxt(1, 9, lblPovNal, txtPovPrim)
        DodPoleMe("p-cel", 20, lblCel, txtCel)
        DodPoleMe("p-dat_rok_val", 8, lblDatum, txtDatum)
        ' Three controls share lblDatum: txtDatum, txtRok (width 3) and txtDatVal, with offsets 1
        ' and 2.
        DodPoleMeDesnoTxt(1, 3, lblDatum, txtRok)
        DodPoleMeDesnoTxt(2, 8, lblDatum, txtDatVal)
        DodPoleMe("p-ne_datum", 8, lblIsklDatum, chIsklDatum)
        DodPoleMeDesnoTxt(1, 8, lblIsklDatum, chIsklDatVal)
        DodPoleMe("m-mesto", 15, lblMesto, txtMesto)
        DodPoleMe("p-sifra-nac-prior", 3, lblSifra, txtSifra)
        DodPoleMeDesnoTxt(1, 2, lblSifra, txtNacin)
        DodPoleMeDesnoTxt(2, 3, lblSifra, txtPrioritet)
        ' txtPrioritet starts with the text "50" unless other code changes it.
        txtPrioritet.Text = "50"
        NadoluTekMe(0.3!)
        DodPoleMe("p-br_kopii", 3, lblBrKopii, txtBrKopii)
        ZavrsiNovBezGroup()

        NovGroup(grboxPP40, MojTabOsnoven, "prazen")
        DodPole("p-primac", 15, lblImePrim, txtImePrim)
        DodPole("p-br_lk", 12, lblBrLK, txtBrLK)
        ZavrsiGroup(350)

        NovGroup(grboxPP50, MojTabOsnoven, "prazen")
        DodPole("p-upl_sma", 3, lblUpl, txtUpla)
        DodPoleDesnoTxt(1, 3, lblUpl, txtUplb)
        DodPoleDesnoTxt(2, 5, lblUpl, txtUplc)
        DodPole("p-bug_sma", 7, lblBug, txtBuga)
        DodPoleDesnoTxt(1, 3, lblBug, txtBugb)
        DodPoleDesnoTxt(2, 3, lblBug, txtBugc)
        DodPole("p-prih_sma", 5, lblPrih, txtPriha)
        DodPoleDesnoTxt(1, 3, lblPrih, txtPrihb)

        ZavrsiGroup(350)

        NovTabEden("p-koordinati", MojTabProba, MojTabCel)
        NovContainer(MojTabProba)
        MojTabProba.Controls.Add(grd_Data)

        NovTabEden("p-nalogodavac", MojTabVtor, MojTabCel)
        NovContainer(MojTabVtor)
        MojTabVtor.Controls.Add(grd_Pret)

        NovTabEden("cmd-preg", MojTabIzv, MojTabCel)
        NovContainer(MojTabIzv)

        NovBezGroup()
        DodPoleMe("prazen", 12, lblKoiVirm, lstKoiVirm)
        DodPoleOpisMe("p-nalogodavac", 6, lblINalog, txtINalog, lblIImeNalog, 10)

        If KomBanSif <> "D" Then
            DodPoleMe("prazen", 12, lblBanNalIzv, optBanNalIzv1)
            DodPoleMeDesnoTxt(1, 12, lblBanNalIzv, optBanNalIzv2)
        Else
            DodPoleMe("m-banka", 30, lblSif_BanNalIzv, lstBanNalIzv)
        End If
        DodPoleOpisMe("p-primac", 6, lblIPrimac, txtIPrimac, lblIImePrimac, 10)

        If KomBanSif <> "D" Then
            DodPoleMe("prazen", 12, lblBanKupIzv, optBanKupIzv1)
            DodPoleMeDesnoTxt(1, 12, lblBanKupIzv, optBanKupIzv2)
        Else
            DodPoleMe("m-banka", 30, lblSifra_BanKupIzv, lstBanKupIzv)
        End If


        DodPoleMe("m-iznos", 6, lblIIznos, txtIznosOd)
        DodPoleMeDesnoTxt(1, 6, lblIIznos, txtIznosDo)

        ZavrsiNovBezGroup()

        NovGroup(grboxDatum, MojTabIzv, "datum")
        DodPole("p-pec", 8, lblDatPec, txtDatPecOd)
        DodPoleDesnoTxt(1, 8, lblDatPec, txtDatPecDo)

        ' lblChSite is passed to all four checkbox rows in grboxDatum, so one label object is
        ' reused each time.
        DodPole("prazen", 10, lblChSite, chPecSite)

        DodPole("p-upl", 8, lblDatUpl, txtDatUplOd)
        DodPoleDesnoTxt(1, 8, lblDatUpl, txtDatUplDo)
        DodPole("prazen", 10, lblChSite, chUplSite)

        DodPole("m-val", 8, lblDatVal, txtDatValOd)
        DodPoleDesnoTxt(1, 8, lblDatVal, txtDatValDo)
        DodPole("prazen", 10, lblChSite, chValSite)

        DodPole("m-dok", 8, lblDatDok, txtDatDokOd)
        DodPoleDesnoTxt(1, 8, lblDatDok, txtDatDokDo)
        DodPole("prazen", 10, lblChSite, chDokSite)
        ZavrsiGroup(390)

        NovGroup(grboxDok, MojTabIzv, "prazen")
        DodPoleOpis("p-OE", 3, lblIOrgEd, txtIOrgEd, lblIImeOrgEd, 10)
        DodPoleOpis("m-SifDok", 3, lblISifDok, txtISifDok, lblIImeDok, 20)
        DodPole("m-brdok", 6, lblIBrDokOd, txtIBrDokOd)
        ZavrsiGroup(390)

        NovGroup(grboxID, MojTabIzv, "prazen")
        DodPole("p-od_do", 5, lblID, txtIDOd)
        DodPoleDesnoTxt(1, 5, lblID, txtIDDo)
        ZavrsiGroup(390)


        ' The export section is built only when acExpVir exists. An empty acExpVir still adds the
        ' optGrZbKomint field.
        If acExpVir IsNot Nothing Then
            DodPoleMe("m-grzbkom", 3, lblGrZbKomint, optGrZbKomint)

            ' Walks acExpVir from 0 to its upper bound. "TUT", "KOM" and "STO" each add their
            ' matching button. Any other value adds nothing, and a repeated code passes the same
            ' button to DodButtonMe again.
            For i = 0 To UBound(acExpVir, 1)
                If acExpVir(i) = "TUT" Then
                    DodButtonMe("p-exptut", 15, cmdExportTut)
                ElseIf acExpVir(i) = "KOM" Then
                    DodButtonMe("p-expkom", 15, cmdExportKom)
                ElseIf acExpVir(i) = "STO" Then
                    DodButtonMe("p-expsto", 15, cmdExportSto)
                End If
            Next
        End If

        ' pnlDesen is opened as a container after the tab strip is complete.
        NovContainer(pnlDesen)

        ' DefContainer is called last, after every section above has been built.
        DefContainer()
    End Sub
End Class

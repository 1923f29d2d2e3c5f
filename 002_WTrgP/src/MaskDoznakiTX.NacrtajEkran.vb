' Builds the layout of a multi-tab entry screen: a tab control with a main tab of ungrouped
' fields, two tabs of grouped fields and a coordinates tab holding a grid. For each tab,
' NovTabEden creates it and NovContainer makes it the target. Field calls are then bracketed by
' NovBezGroup/ZavrsiNovBezGroup or NovGroup/ZavrsiGroup, and each bracket must be closed before
' the next opens. Once a group is closed, its controls are moved by fixed pixel offsets and their
' captions are loaded through resTek.GetStrRob. MozeKopceNavig is overridden to return False for
' this screen.
Partial Public Class MaskDoznakiTX
    Inherits MaskOpst

    Protected Overrides Sub NacrtajEkran()
        ' GreskaProv is pointed at this form before any field exists, so every control added below
        ' belongs to the container it is bound to.
        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("meni-brand", 655, TekProm.fontTekNum, 9, 620)
        SetirajParamForma(TekProm.TipoviMaski.Sredna)
        NovTabCel(MojTabCel, 585)
        NovTabEden("prazen", MojTabOsn, MojTabCel)

        NovContainer(MojTabOsn)
        NovBezGroup()

        ' Every row from here to ZavrsiNovBezGroup lands on MojTabOsn, the tab that NovContainer
        ' selected above.
        DodPoleMe("prazen", 5, lblSifra, txtBrDozn)
        DodPoleOpisMe("prazen", 5, lblKom, txtKom, lblImeKom, 10)
        DodPoleMe("m-banka", 25, lblSifra_Ban, lstBan)
        DodPoleOpisMe("prazen", 5, lblKom2, txtKom2, lblImeKom2, 10)
        DodPoleMe("m-banka", 25, lblPSifra_Ban, lstPBan)
        DodPoleMe("prazen", 10, lblNacPlak, txtNacPlak)
        DodPoleMe("prazen", 3, lblNalOpis, txtNalOpis)
        ' txtNacSif and txtNalBroj are tied by label to the lblNacPlak and lblNalOpis rows, even
        ' though both of those rows were added before either call.
        DodPoleMeDesnoTxt(1, 8, lblNacPlak, txtNacSif)
        DodPoleMeDesnoTxt(1, 10, lblNalOpis, txtNalBroj)
        DodPoleMe("prazen", 33, lblVoKorist, txtVoKorist)
        DodPoleMeDesnoTxt(1, 4, lblVoKorist, txtVoKoristSif)
        DodPoleMe("prazen", 32, lblKojaBanka, txtKojaBanka)
        DodPoleMeDesnoTxt(1, 10, lblKojaBanka, txtKojaBankaSif)
        DodPoleOpisMe("prazen", 3, lblVal, txtVal, lblImeVal, 5)
        DodPoleMeDesnoTxt(2, 8, lblVal, txtDatVal)

        ' Five identical item rows follow, each sharing lblStavki. In each row the first argument
        ' to DodPoleMeDesnoTxt counts 1, 2 and 3 for the code, number, description and amount
        ' fields, whose widths are 4, 4, 24 and 7.
        DodPoleMe("prazen", 4, lblStavki, txtSifOsn1)
        DodPoleMeDesnoTxt(1, 4, lblStavki, txtBrOsn1)
        DodPoleMeDesnoTxt(2, 24, lblStavki, txtOpisTr1)
        DodPoleMeDesnoTxt(3, 7, lblStavki, txtIzn1)

        DodPoleMe("prazen", 4, lblStavki, txtSifOsn2)
        DodPoleMeDesnoTxt(1, 4, lblStavki, txtBrOsn2)
        DodPoleMeDesnoTxt(2, 24, lblStavki, txtOpisTr2)
        DodPoleMeDesnoTxt(3, 7, lblStavki, txtIzn2)

        DodPoleMe("prazen", 4, lblStavki, txtSifOsn3)
        DodPoleMeDesnoTxt(1, 4, lblStavki, txtBrOsn3)
        DodPoleMeDesnoTxt(2, 24, lblStavki, txtOpisTr3)
        DodPoleMeDesnoTxt(3, 7, lblStavki, txtIzn3)

        DodPoleMe("prazen", 4, lblStavki, txtSifOsn4)
        DodPoleMeDesnoTxt(1, 4, lblStavki, txtBrOsn4)
        DodPoleMeDesnoTxt(2, 24, lblStavki, txtOpisTr4)
        DodPoleMeDesnoTxt(3, 7, lblStavki, txtIzn4)

        DodPoleMe("prazen", 4, lblStavki, txtSifOsn5)
        DodPoleMeDesnoTxt(1, 4, lblStavki, txtBrOsn5)
        DodPoleMeDesnoTxt(2, 24, lblStavki, txtOpisTr5)
        DodPoleMeDesnoTxt(3, 7, lblStavki, txtIzn5)

        ' Three check boxes share the lblTrosNaBanki row. Only here is a trailing argument passed,
        ' 60 and 120, to space the second and third boxes along the row.
        DodPoleMe("prazen", 1, lblTrosNaBanki, chTrosNaBankiN)
        DodPoleMeDesnoTxt(1, 1, lblTrosNaBanki, chTrosNaBankiK, 60)
        DodPoleMeDesnoTxt(1, 1, lblTrosNaBanki, chTrosNaBankiP, 120)

        DodPoleMe("prazen", 25, lblStavki, txtZabeleska)
        DodPoleMe("prazen", 4, lblPecDatVal, chPecDatVal)
        DodPoleMe("dat-mst-pop", 30, lblMesto1450, txtMesto1450)
        DodPoleMe("prazen", 9, lblKir, chKir)

        ZavrsiNovBezGroup()
        ' These four labels are added straight to MojTabOsn rather than through the field helpers,
        ' so no row is reserved for them.
        Me.MojTabOsn.Controls.AddRange(New System.Windows.Forms.Control() {Me.lblIznos, Me.lblIznos2, Me.lblMatBr, Me.lblMatBr2})

        NovTabEden("prazen", MojTabPrv, MojTabCel)
        NovContainer(MojTabPrv)
        '-------------------------------------------------------
        NovGroup(grbox1, MojTabPrv, "p-nalogodavac")
        DodPole("p-kontakt", 10, lblKontakt, txtPodFirma)
        DodPoleDesnoTxt(1, 10, lblKontakt, txtKontakt)
        ZavrsiGroup(410)
        ' After the text box is moved 15 pixels left it can overlap its neighbour, and
        ' BringToFront keeps it drawn on top.
        txtPodFirma.Left -= 15
        txtPodFirma.BringToFront()
        txtKontakt.Left -= 20
        ' Groups on this tab are pulled upward by amounts that grow from 15 to 310 toward the
        ' bottom of the tab. Each value suits only this exact sequence of groups.
        grbox1.Top -= 15
        '------------------------------------------------
        NovGroup(grbox3, MojTabPrv, "prazen")
        DodPole("mesto-datum", 10, lblMesto, txtMesto)
        DodPoleDesnoTxt(1, 8, lblMesto, txtDatum)
        ZavrsiGroup(410)
        txtMesto.Left -= 15
        txtMesto.BringToFront()
        grbox3.Top -= 25
        '------------------------------------------------
        NovGroup(grbox4, MojTabPrv, "prazen")
        DodPole("br-akreditiv", 10, lblBrAkr, txtBrAkr)
        ZavrsiGroup(410)
        ' grbox4 copies grbox3.Top after grbox3 has already been shifted by 25. If grbox3 sits at
        ' Left 8 with Width 410, grbox4 starts at Left 428, a 10-pixel gap to its right.
        grbox4.Top = grbox3.Top
        grbox4.Left = grbox3.Left + grbox3.Width + 10
        '------------------------------------------------
        NovGroup(grbox5, MojTabPrv, "prazen")
        DodPole("rok-vo", 8, lblDatRokDo, txtDatRokDo)
        DodPoleDesnoTxt(1, 10, lblDatRokDo, txtMestoRokDo)
        ZavrsiGroup(410)
        txtMestoRokDo.Left -= 15
        grbox5.Top -= 75
        '------------------------------------------------
        NovGroup(grbox6, MojTabPrv, "prazen")
        DodPole("den-od-ispor-stoka", 8, lblRok, txtRok)
        ZavrsiGroup(410)
        grbox6.Top = grbox5.Top
        ' grbox6, grbox9, grbox13 and grbox15 all take grbox4.Left, forming a right-hand column.
        ' That is why grbox4 must be placed before any of them.
        grbox6.Left = grbox4.Left
        '------------------------------------------------
        NovGroup(grbox7, MojTabPrv, "otv-akr")
        ' The field helpers get the "prazen" caption key here, so the real check box texts are
        ' assigned once the group is closed.
        DodPole("prazen", 10, lblChAkr, chOtp)
        DodPoleDesnoTxt(1, 10, lblChAkr, chNeOtp)
        DodPole("prazen", 10, lblChAkr, chPren)
        DodPoleDesnoTxt(1, 10, lblChAkr, chNePren)
        DodPole("prazen", 10, lblChAkr, chKonf)
        DodPoleDesnoTxt(1, 10, lblChAkr, chNeKonf)
        ZavrsiGroup(410)
        chOtp.Text = resTek.GetStrRob("p-otp")
        chNeOtp.Text = resTek.GetStrRob("p-neotp")
        chPren.Text = resTek.GetStrRob("p-pren")
        chNePren.Text = resTek.GetStrRob("p-nepren")
        chKonf.Text = resTek.GetStrRob("p-konf")
        chNeKonf.Text = resTek.GetStrRob("p-nekonf")
        grbox7.Top -= 120
        '------------------------------------------------
        NovGroup(grbox9, MojTabPrv, "prazen")
        DodPole("posl-dat-ispor", 10, lblDatIspor, txtDatIspor)
        ZavrsiGroup(410)
        grbox9.Top = grbox7.Top
        grbox9.Left = grbox4.Left
        '------------------------------------------------
        NovGroup(grbox11, MojTabPrv, "akr-e-platliv")
        DodPole("prazen", 10, lblChAkr11, chPoVid)
        DodPoleDesnoTxt(1, 15, lblChAkr11, chSoNeg)
        DodPole("prazen", 10, lblChAkr11, chOdlPlak)
        DodPoleDesnoTxt(1, 4, lblChAkr11, txtOdlPlakDen)
        DodPoleDesnoTxt(1, 30, lblChAkr11, txtOdlPlakOpis)
        DodPole("prazen", 10, lblChAkr11, chSoKomb)
        DodPoleDesnoTxt(1, 30, lblChAkr11, txtSoKombOpis)
        ' This group is closed with 820 instead of 410, the same value used for the groups on this
        ' tab that span both columns.
        ZavrsiGroup(820)
        chPoVid.Text = resTek.GetStrRob("p-povid")
        chSoNeg.Text = resTek.GetStrRob("p-soneg")
        chOdlPlak.Text = resTek.GetStrRob("p-odloz")
        chSoKomb.Text = resTek.GetStrRob("komb")
        txtOdlPlakDen.BringToFront()
        txtOdlPlakOpis.BringToFront()
        txtOdlPlakDen.Left += 30
        txtSoKombOpis.Left -= 100
        txtOdlPlakOpis.Left = txtSoKombOpis.Left
        grbox11.Top -= 175
        '------------------------------------------------
        NovGroup(grbox12, MojTabPrv, "prazen")
        DodPole("mesto-priem-tov", 10, lblMestoPriem, txtMestoPriem)
        DodPoleDesnoTxt(1, 10, lblMestoPriem, txtMestoTov)
        DodPole("mesto-istov-dest", 10, lblMestoIstov, txtMestoIstov)
        DodPoleDesnoTxt(1, 10, lblMestoIstov, txtPrevozDo)
        ZavrsiGroup(410)
        grbox12.Top -= 185
        '------------------------------------------------
        NovGroup(grbox13, MojTabPrv, "prazen")
        DodPole("prazen", 10, lblOtstap, chOtstap)
        DodPole("proc-otstap", 4, lblOtstapProc, txtOtstapProc)
        ZavrsiGroup(410)
        chOtstap.Text = resTek.GetStrRob("so-otstap")
        grbox13.Top = grbox12.Top
        grbox13.Left = grbox4.Left
        '------------------------------------------------
        NovGroup(grbox14, MojTabPrv, "del-ispor")
        DodPole("prazen", 8, lblU, optDSDozv)
        DodPoleDesnoTxt(1, 10, lblU, optDSNedozv)
        ZavrsiGroup(410)
        optDSDozv.Text = resTek.GetStrRob("p-dozv")
        optDSNedozv.Text = resTek.GetStrRob("p-nedozv")
        grbox14.Top -= 265
        '------------------------------------------------
        NovGroup(grbox15, MojTabPrv, "pretovar")
        DodPole("prazen", 8, lblU, optPRDozv)
        DodPoleDesnoTxt(1, 10, lblU, optPRNedozv)
        ZavrsiGroup(410)
        optPRDozv.Text = resTek.GetStrRob("p-dozv")
        optPRNedozv.Text = resTek.GetStrRob("p-nedozv")
        grbox15.Top = grbox14.Top
        grbox15.Left = grbox4.Left

        '------------------------------------------------
        NovGroup(grbox16, MojTabPrv, "prez-dok")
        DodPole("prazen", 55, lblU, txtPrezDok)
        ZavrsiGroup(820)
        Me.txtPrezDok.Height += 25
        grbox16.Top -= 310
        grbox16.Height += 10
        '----------
        NovBezGroup()
        DodPoleMe("dat-mst-pop", 25, lblU, chPecPrvaStr1451)
        ' Both print check boxes are placed by hand beside grbox1 and are removed from the tab
        ' sequence. Keyboard navigation therefore moves between the grouped fields without
        ' stopping on them.
        chPecPrvaStr1451.TabStop = False
        chPecPrvaStr1451.Top = grbox1.Top
        chPecPrvaStr1451.Left = grbox1.Left + grbox1.Width + 10

        chPecPrvaStr1451.Text = resTek.GetStrRob("pec-prva-str-1451")
        DodPoleMe("prazen", 25, lblU, chPecAkrBanka1451)
        chPecAkrBanka1451.Text = resTek.GetStrRob("pec-akrbanka-1451")
        chPecAkrBanka1451.TabStop = False
        ' The second check box is stacked directly under the first by adding the first box's
        ' height to its Top, and it shares the first box's Left.
        chPecAkrBanka1451.Top = chPecPrvaStr1451.Top + chPecPrvaStr1451.Height
        chPecAkrBanka1451.Left = chPecPrvaStr1451.Left
        ZavrsiNovBezGroup()

        NovTabEden("prazen", MojTabVtor, MojTabCel)
        NovContainer(MojTabVtor)
        '-------------------------------------------------------
        NovGroup(grbox17, MojTabVtor, "opis-stoki-uslugi")
        DodPole("prazen", 55, lblU, txtStrJaz)
        ' NadoluTekMe takes a fractional argument: 0.3 here, 0.01 in the next groups and 0.1
        ' before the last ungrouped row.
        NadoluTekMe(0.3F)
        DodPole("prazen", 10, lblU, chProf)
        DodPoleDesnoTxt(1, 10, lblU, chDog)
        DodPoleDesnoTxt(2, 7, lblU, chDrugo)
        ' The three DodPoleDesnoTxt calls at positions 4, 5 and 6 continue the check box row. They
        ' hold the free-text, number and date fields that go with chDrugo.
        DodPoleDesnoTxt(3, 8, lblU, txtDrugo)
        DodPoleDesnoTxt(4, 8, lblU, txtDrugoBr)
        DodPoleDesnoTxt(5, 8, lblU, txtDrugoDatum)
        DodPole("par-mesto-incoterms", 10, lblFOB, txtFOB)
        DodPoleDesnoTxt(1, 10, lblFOB, txtCF)
        DodPoleDesnoTxt(2, 10, lblFOB, txtCIF)
        ZavrsiGroup(820)
        txtStrJaz.Height += 15
        chProf.Text = resTek.GetStrRob("m-AProf")
        chDog.Text = resTek.GetStrRob("dogovor")
        chDrugo.Text = resTek.GetStrRob("dr-br-datum")
        ' chDrugo is moved 20 pixels right and brought to front, so it still shows where it now
        ' overlaps the next field.
        chDrugo.Left += 20
        chDrugo.BringToFront()
        grbox17.Top -= 15
        grbox17.Height += 10
        '-------------------------------------------
        NovGroup(grbox18, MojTabVtor, "prov-tros")
        DodPole("prazen", 10, lblU, optNal)
        DodPoleDesnoTxt(1, 10, lblU, optKor)
        DodPole("prazen", 14, lblU, optDrugoProv)
        DodPoleDesnoTxt(1, 30, lblU, txtDrugoProvOpis)
        ZavrsiGroup(820)
        grbox18.Top -= 10
        optNal.Text = resTek.GetStrRob("p-nalogodavac")
        optKor.Text = resTek.GetStrRob("p-korisnik")
        optDrugoProv.Text = resTek.GetStrRob("p-drugo")
        ' Moving the description box 100 pixels left closes the gap after optDSprov, the same
        ' correction applied to txtSoKombOpis on the previous tab.
        txtDrugoProvOpis.Left -= 100
        '-------------------------------------------
        NovGroup(grbox19, MojTabVtor, "p-zabel")
        DodPole("prazen", 55, lblU, txtPosZabel)
        NadoluTekMe(0.01F)
        ' These last two groups are closed with 830 rather than 820.
        ZavrsiGroup(830)
        txtPosZabel.Height += 15
        grbox19.Top -= 10
        grbox19.Height += 10
        '-------------------------------------------
        NovGroup(grbox20, MojTabVtor, "bank-obezb")
        DodPole("prazen", 55, lblU, txtBankObezb)
        NadoluTekMe(0.01F)
        ZavrsiGroup(830)
        txtBankObezb.Height += 15
        grbox20.Top -= 5
        grbox20.Height += 10
        NovBezGroup()
        NadoluTekMe(0.1F)
        DodPoleMe("dat-mst-pop", 30, lblMesto1451, txtMesto1451)
        ZavrsiNovBezGroup()

        NovTabEden("p-koordinati", MojTabKoord, MojTabCel)
        NovContainer(MojTabKoord)
        ' The coordinates tab holds nothing but grd_Data, added straight to its Controls
        ' collection after NovContainer.
        Me.MojTabKoord.Controls.Add(Me.grd_Data)

    End Sub

    ''' <summary>
    ''' This screen reports False whenever the base class asks through MozeKopceNavig, with no
    ''' condition attached.
    ''' </summary>
    Protected Overrides Function MozeKopceNavig() As Boolean
        Return False
    End Function

#Region " Sopstveni Tabovi "

#End Region

#Region " Sopstvena pomocna polinja "

#End Region

End Class

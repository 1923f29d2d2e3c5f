''' <summary>
''' A single parameter form for several warehouse reports, chosen by the KojIzv string and kept in
''' sKojIzv, which the layout, load, focus, height, paint and run methods all branch on.
''' NacrtajEkran adds the fields that report kind needs to the left and right panels. DrugoLoad then
''' sets captions, defaults, visibility and positions, and renames controls through IminjataPostavi.
''' IzvrsiPrikaz turns checkboxes and radio buttons into DaNe, enum or code-string values and calls
''' one IzvWHM or IzvMater routine, or builds a PecEtikGS1, for that kind. Change handlers keep
''' linked inputs consistent.
''' </summary>
Public Class PodgWHM
    Inherits WTrgP.PodgOpst
    ''' <summary>
    ''' Holds the report kind. It is unset until the KojIzv property is assigned, and VB treats an
    ''' unset string as equal to "", so an unset or unknown kind matches none of the kind branches
    ''' except the not-KRIT test in NacrtajEkran.
    ''' </summary>
    Private sKojIzv As String  'kaj kored teb da napravime

    '   KojIzv g kaze for koj izvestaj e, koj provider mu treba	
    '---------------------------------------------------------------------
    Protected Overrides Function ImeInterno() As String
        ' Joins the user name, the report kind and a fixed suffix, so each report kind gets its
        ' own name per user. For example, user part "U" and kind "SOST" give "USOSTPodgWHM".
        Return ImeNaUserot & sKojIzv & "PodgWHM"
    End Function
    '---------------------------------------------------------------------
    Public Sub New(ByVal AktMoznost As String)
        '   isto 2 parametri
        MyBase.New("", AktMoznost, True)
        InitializeComponent()
    End Sub
    ''' <summary>
    ''' Builds the layout in two passes. The left panel gets an ungrouped block of fields plus radio
    ''' groups for the kind. The right panel gets extra fields only for SOST, KRIT,
    ''' SPOR_LANVENEX_MAGSTAVR, and for MAG when GS1-128 masks are enabled. DefContainer closes the
    ''' layout after both panels are built.
    ''' </summary>
    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("prazen", 550, fontTekNum, 9, 880)
        SetirajParamForma(TipoviMaski.Gusta)
        NovContainer(pnlLev)
        NovBezGroup()

        ' Runs for every kind except KRIT, including an unset kind. chZbirno starts checked, so
        ' IzvrsiPrikaz passes Zbirno "D" unless the user clears it. chWHM10 starts from
        ' TekParam.WHMNov10, and its change handler shows or hides chIzvExpiryDate.
        If sKojIzv <> "KRIT" Then
            DodPoleMe("prazen", 10, lblWHM10, Me.chWHM10)
            Me.chWHM10.Text = resTek.GetStrRob("nov-sistem")
            Me.chWHM10.Checked = TekParam.WHMNov10
            DodPoleMe("prazen", 16, lblZbirno, Me.chZbirno)    ' kekovo e poleto vo chBox-ot
            Me.chZbirno.Text = resTek.GetStrRob("zbirnobsscc")
            Me.chZbirno.Checked = True
        End If

        If sKojIzv = "SOST" Then
            DodPoleMe("prazen", 17, lblNaDatum, Me.chNaDatum)    ' kekovo e poleto vo chBox-ot
            DodPoleMe("datum", 10, lblDatum, Me.txtDatum)    ' kekovo e poleto vo txtBox-ot
            ' Defaults to ten days after today. DrugoLoad hides this field until chNaDatum is
            ' checked; its value then becomes cNaDatum in IzvrsiPrikaz.
            Me.txtDatum.Value = System.DateTime.Today.AddDays(10)
            DodPoleOpisMe("p-OE", 3, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)
            DodPoleOpisMe("p-art", 6, lblSifArt, txtSifArt, lblImeArt, 20)
            ' Upper article code. With txtSifArt it forms a range that is visible only in
            ' price-on-date mode, and unchecking chNaDatum clears it.
            DodPoleOpisMe("p-art_do", 6, lblSifArtDo, txtSifArtDo, lblImeArtDo, 20)
            DodPoleMe("p-lot", 10, lblLot, txtLot)
            DodPoleMe("m-rok", 5, lblRok, txtRokOd)
            ' Pairs txtRokDo with the same label lblRok used by txtRokOd. Both trimmed values go
            ' to the report as the lower and upper expiry bounds.
            DodPoleMeDesnoTxt(1, 5, lblRok, txtRokDo)
            DodPoleMe("Lokacija", 10, lblLok, txtLok)
            DodPoleOpisMe("status", 4, lblStatus, txtStatus, lblImeStatus, 20)
            DodPoleOpisMe("sscc_oznaka", 15, lblSSCC, txtSSCC, lblImeSSCC, 15)
            ZavrsiNovBezGroup()

            ' The grouping choice is turned into iPoKoja in IzvrsiPrikaz. DrugoLoad later moves
            ' grboxKoiArt to sit beside this box.
            Me.NovGroupRadio(grboxGrp, pnlLev, "p-grp_po")
            DodPoleRadio("p-art", optPoArt)                ' prevzemen
            DodPoleRadio("Lokacija", optPoLokac)
            DodPoleRadio("Grupa", optPoGrupa)
            DodPoleRadio("Podgrupa", optPoPodg)
            DodPoleRadio(AltIm.NajdiOpcImeMaska("p-komint_kto"), optPoKto)
            DodPoleRadio(AltIm.NajdiOpcImeMaska("p-divizija"), optPoDiv)
            ZavrsiGroupRadio(190)

            ' Sets which stock rows are shown; IzvrsiPrikaz maps the choice to iKoiArt. The
            ' default optNeNula is set in DrugoLoad.
            Me.NovGroupRadio(grboxKoiArt, pnlLev, "p-prik")
            DodPoleRadio("m-za_site", optSite)
            DodPoleRadio("p-nenula", optNeNula)
            DodPoleRadio("p-basnula", optNula)
            DodPoleRadio("p-poz", optPoz)
            DodPoleRadio("p-neg", optNeg)
            ZavrsiGroupRadio(190)

        ElseIf sKojIzv = "KRIT" Then
            DodPoleOpisMe("p-OE", 3, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)
            NadoluTekMe(2)
            DodPoleMe("paketi", 6, lblMinPaketi, txtMinPaketi)
            ' Formats the parameter with "0.##", so 7.25 shows as "7.25" and 12.50 as "12.5". If
            ' the parameter is zero, the field reads "0", and the next check replaces it with
            ' "10".
            txtMinPaketi.Text = TekParam.ZemiDec("wms_minzal_def").ToString("0.##")

            If TxtVoDec(txtMinPaketi.Text) = 0 Then
                txtMinPaketi.Text = "10"
            End If
            ' Appends " < " after DodPoleMe has set the label caption, so the suffix follows
            ' whatever caption was assigned.
            lblMinPaketi.Text = lblMinPaketi.Text & " < "
            ZavrsiNovBezGroup()

        ElseIf sKojIzv = "MAG" OrElse sKojIzv = "PROM" Then
            ' MAG and PROM share these fields, and only MAG gets chPecCeni. IzvrsiPrikaz reads
            ' chIdentifKart only in the MAG branch.
            DodPoleMe("prazen", 18, lblIdentifKart, chIdentifKart)
            DodPoleOpisMe("p-OE", 3, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)
            DodPoleOpisMe("m-SifDok", 6, lblSifraDok, txtSifraDok, lblImeDok, 10)
            DodPoleMe("m-brdok", 6, lblBrDok, txtBrDok)
            If sKojIzv = "MAG" Then
                DodPoleMe("prazen", 18, lblPecCeni, chPecCeni)
            End If
            ZavrsiNovBezGroup()

        ElseIf sKojIzv = "KART" Then
            DodPoleOpisMe("p-art", 6, lblSifArt, txtSifArt, lblImeArt, 20)
            DodPoleMe("p-lot", 10, lblLot, txtLot)
            DodPoleMe("m-datdok", 8, lblOd, txtOd)
            DodPoleMeDesnoTxt(1, 8, lblOd, txtDo)
            ' Ends ten days after today. DrugoLoad starts txtOd at the first day of the year.
            ' Editing either date unchecks chSite through txtOd_ValueChanged, so the range is
            ' applied.
            Me.txtDo.Value = System.DateTime.Today.AddDays(10)
            DodPoleMe("prazen", 10, lblch, chSite)
            DodPoleOpisMe("p-OE", 3, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)
            ' txtOrgEd and txtGOrgEd clear each other in their Validated handlers, so KartArtLot
            ' normally receives only one of them filled.
            DodPoleOpisMe("p-gr_orged", 6, lblGOrgEd, Me.txtGOrgEd, lblGImeOrgEd, 10)
            DodPoleOpisMe("komint", 6, lblKomint, txtKomint, lblImeKomint, 10)
            DodPoleMe("m-rok", 5, lblRok, txtRokOd)
            DodPoleMeDesnoTxt(1, 5, lblRok, txtRokDo)
            DodPoleMe("Lokacija", 10, lblLok, txtLok)
            DodPoleOpisMe("status", 4, lblStatus, txtStatus, lblImeStatus, 20)
            DodPoleOpisMe("SSCC", 15, lblSSCC, txtSSCC, lblImeSSCC, 15)
            ZavrsiNovBezGroup()

        ElseIf sKojIzv = "SPOR" Then
            DodPoleOpisMe("orged-wms", 3, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)
            ' The material org unit field is laid out only when WHMNov10 is on. IzvrsiPrikaz still
            ' passes txtOrgEdMat.Text in either case.
            If TekParam.WHMNov10 Then
                DodPoleOpisMe("orged-mat", 3, lblOrgEdMat, txtOrgEdMat, lblImeOrgEdMat, 10)
            End If
            ' DrugoLoad fills this list, OnPaint restores its remembered checks for SPOR, and
            ' IzvrsiPrikaz reads the checked types through DajCekiraniPoNovo.
            DodPoleMe("p-izlez", 16, lblTipDok, lstTipDok)
            NadoluTekMe(3)
            DodPoleMe("m-brdok", 5, lblBrDok, txtBrDok)
            DodPoleMe("m-datdok", 8, lblOd, txtOd)
            DodPoleMeDesnoTxt(1, 8, lblOd, txtDo)
            DodPoleMe("prazen", 10, lblch, chSite)
            DodPoleOpisMe("p-art", 6, lblSifArt, txtSifArt, lblImeArt, 20)
            DodPoleMe("prazen", 10, lblSamoRazl, chSamoRazl)
            DodPoleMe("prazen", 10, lblPoArt, chPoArt)
            ZavrsiNovBezGroup()

        ElseIf sKojIzv = "ASCL" Then
            DodPoleOpisMe("p-OE", 3, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)
            DodPoleOpisMe("p-tip_scanlista", 2, lblScLista, txtScLista, lblImeScLista, 15)
            DodPoleMe("m-brdok", 5, lblBrDok, txtBrDok)
            ' Document number range. For ASCL, IzvrsiPrikaz also moves the end date forward by one
            ' day.
            DodPoleMeDesnoTxt(1, 5, lblBrDok, txtBrDokDo)
            DodPoleMe("m-datdok", 8, lblOd, txtOd)
            DodPoleMeDesnoTxt(1, 8, lblOd, txtDo)
            ZavrsiNovBezGroup()

        ElseIf sKojIzv = "SPOR_ZAL" Then
            DodPoleOpisMe("p-OE", 3, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)
            ' Only an end date is laid out, placed beside the lblOd label. IzvrsiPrikaz reads
            ' txtDo for this kind without checking chSite.
            DodPoleMe("m-datdo", 8, lblOd, txtDo)
            DodPoleOpisMe("p-art", 6, lblSifArt, txtSifArt, lblImeArt, 20)
            DodPoleMe("prazen", 20, lblSamoArtSoMag, chSamoArtSoMag)
            ZavrsiNovBezGroup()

        ElseIf sKojIzv = "SPOR_LANVENEX_MAGSTAVR" Then

            ' Adds both org unit fields, the org unit group and the article classification
            ' filters. All of them are passed positionally to SporLanvenexMagStavr.
            DodPoleOpisMe("orged-wms", 3, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)
            DodPoleOpisMe("orged-mat", 3, lblOrgEdMat, txtOrgEdMat, lblImeOrgEdMat, 10)
            DodPoleOpisMe("p-gr_orged", 6, lblGOrgEd, txtGOrgEd, lblGImeOrgEd, 10)
            DodPoleOpisMe("p-art", 6, lblSifArt, txtSifArt, lblImeArt, 20)
            DodPoleOpisMe("Grupa", 6, lblGr, txtGr, lblImeGr, 10)
            DodPoleOpisMe(AltIm.NajdiOpcImeMaska("Podgrupa"), 6, lblPodg, txtPodg, lblImePodg, 10)
            DodPoleOpisMe(AltIm.NajdiOpcImeMaska("p-komint_kto"), 6, lblKom, txtKom, lblImeKom, 10)
            DodPoleMe(AltIm.NajdiOpcImeMaska("p-divizija"), 18, lblDivizija, lstDivizija)
            DodPoleOpisMe(AltIm.NajdiOpcImeMaska("brend"), 6, lblBrend, txtBrend, lblImeBrend, 10)
            DodPoleMe("prazen", 10, lblPoArt, chPoArt)

            ' Reuses grboxKoiArt and optSite, optNeNula and optNula from SOST with other captions.
            ' IzvrsiPrikaz maps them to "E", "R" and "S" instead of KojaZaliha values.
            Me.NovGroupRadio(grboxKoiArt, pnlLev, "p-prik")
            DodPoleRadio("p-zal-ist", optSite)
            DodPoleRadio("p-zal-razl", optNeNula)
            DodPoleRadio("p-zal-celo", optNula)
            ZavrsiGroupRadio(190)
        End If

        NovContainer(pnlDesen)
        If sKojIzv = "SOST" Then
            NovBezGroup()
            ' DrugoLoad shows this checkbox only when WHMNov10 is on. Checking it locks grouping
            ' to by-article through its change handler.
            DodPoleMe("prazen", 10, lblIzvExpiryDate, Me.chIzvExpiryDate)
            Me.chIzvExpiryDate.Text = resTek.GetStrRob("izvExpiryDate")
            DodPoleMe("p-br_den", 6, lblRzD, txtRzD)
            NadoluTekMe(1)

            DodPoleOpisMe("Grupa", 6, lblGr, txtGr, lblImeGr, 10)
            DodPoleOpisMe(AltIm.NajdiOpcImeMaska("Podgrupa"), 6, lblPodg, txtPodg, lblImePodg, 10)
            DodPoleOpisMe(AltIm.NajdiOpcImeMaska("p-komint_kto"), 6, lblKom, txtKom, lblImeKom, 10)
            DodPoleMe(AltIm.NajdiOpcImeMaska("p-divizija"), 18, lblDivizija, lstDivizija)
            ZavrsiNovBezGroup()
        ElseIf sKojIzv = "KRIT" Then
            NovBezGroup()
            NadoluTekMe(1)
            DodPoleOpisMe(AltIm.NajdiOpcImeMaska("p-komint_kto"), 6, lblKom, txtKom, lblImeKom, 10)
            DodPoleMe(AltIm.NajdiOpcImeMaska("p-divizija"), 18, lblDivizija, lstDivizija)

            ZavrsiNovBezGroup()
        ElseIf sKojIzv = "SPOR_LANVENEX_MAGSTAVR" Then
            ' Seven extra article attribute filters, txtDrugo1 to txtDrugo7, whose captions come
            ' from AltIm. Their values go to the report in this order.
            NovGroup(grboxPodel, "prazen")
            DodPoleOpis(AltIm.NajdiOpcImeMaska("p-pod_art1"), 4, lblDr1, txtDrugo1, lblImeDr1, 15)
            DodPoleOpis(AltIm.NajdiOpcImeMaska("p-pod_art2"), 4, lblDr2, txtDrugo2, lblImeDr2, 15)
            DodPoleOpis(AltIm.NajdiOpcImeMaska("p-pod_art3"), 4, lblDr3, txtDrugo3, lblImeDr3, 15)
            DodPoleOpis(AltIm.NajdiOpcImeMaska("p-pod_art4"), 4, lblDr4, txtDrugo4, lblImeDr4, 15)
            DodPoleOpis(AltIm.NajdiOpcImeMaska("p-pod_art5"), 4, lblDr5, txtDrugo5, lblImeDr5, 15)
            DodPoleOpis(AltIm.NajdiOpcImeMaska("p-pod_art6"), 4, lblDr6, txtDrugo6, lblImeDr6, 15)
            DodPoleOpis(AltIm.NajdiOpcImeMaska("p-pod_art7"), 4, lblDr7, txtDrugo7, lblImeDr7, 15)
            ZavrsiGroup(390)

            ' The grouping group for this kind sits on the right panel and adds a no-grouping
            ' option, brand, and the seven attribute options, but no location option. IzvrsiPrikaz
            ' maps each option to a short code.
            Me.NovGroupRadio(grboxGrupiraj, pnlDesen, "p-grp_po")
            Me.DodPoleRadio("p-ne", optPoNisto)
            DodPoleRadio("p-art", optPoArt)
            DodPoleRadio("Grupa", optPoGrupa)
            DodPoleRadio("Podgrupa", optPoPodg)
            DodPoleRadio(AltIm.NajdiOpcImeMaska("p-komint_kto"), optPoKto)
            DodPoleRadio(AltIm.NajdiOpcImeMaska("p-divizija"), optPoDiv)
            DodPoleRadio(AltIm.NajdiOpcImeMaska("brend"), optPoBrend)
            DodPoleRadio(AltIm.NajdiOpcImeMaska("p-pod_art1"), optPoDr1)
            DodPoleRadio(AltIm.NajdiOpcImeMaska("p-pod_art2"), optPoDr2)
            DodPoleRadio(AltIm.NajdiOpcImeMaska("p-pod_art3"), optPoDr3)
            DodPoleRadio(AltIm.NajdiOpcImeMaska("p-pod_art4"), optPoDr4)
            DodPoleRadio(AltIm.NajdiOpcImeMaska("p-pod_art5"), optPoDr5)
            DodPoleRadio(AltIm.NajdiOpcImeMaska("p-pod_art6"), optPoDr6)
            DodPoleRadio(AltIm.NajdiOpcImeMaska("p-pod_art7"), optPoDr7)
            ZavrsiGroupRadio(190)

        ElseIf sKojIzv = "MAG" Then
            'za Etiketi
            If TekParam.PosebniMaski = PosebniMaskiMozni.GS1_128 Then ' GS1-128
                ' Built only under GS1-128 masks. chPecEtikEAN128, chKolicPoDok, txtBrEtik and
                ' txtStavka feed the label-printing path in IzvrsiPrikaz.
                NovGroup(grboxPecEtik, "prazen")
                DodPole("prazen", 17, lblPecEtik, chPecEtikEAN128)
                DodPole("prazen", 17, lblKolicPoDok, chKolicPoDok)
                DodPole("p-br_lab", 4, lblBrEtik, txtBrEtik)
                DodPole("rbr", 4, lblStavka, txtStavka)
                ZavrsiGroup(390)
            End If

        End If
        DefContainer()
    End Sub

    ''' <summary>
    ''' Sets defaults and captions on all controls, including those the current kind did not lay
    ''' out. It then applies visibility, the SPOR_LANVENEX_MAGSTAVR overrides, and finally the
    ''' renaming.
    ''' </summary>
    Protected Overrides Sub DrugoLoad()
        Const bDa As Boolean = True
        ' Prefills the org unit from the parameter unless the parameter equals "S".
        If TekParam.WHM_Def_Org <> "S" Then
            txtOrgEd.Text = TekParam.WHM_Def_Org
        End If

        If sKojIzv = "KART" Then
            ' KART opens on the article field and every other kind opens on the org unit.
            ' NaknPoPotv repeats the same choice.
            Me.ActiveControl = txtSifArt
        Else
            Me.ActiveControl = txtOrgEd
        End If
        ' These defaults hold for every report. SPOR_LANVENEX_MAGSTAVR changes grouping to none
        ' further down.
        optPoArt.Checked = True
        optNeNula.Checked = True
        ' Sets the start date to the first day of the current year. If that changes the value,
        ' txtOd_ValueChanged unchecks chSite.
        Me.txtOd.Value = DatVre.PrvDatumGod(Now)
        Me.chSite.Text = resTek.GetStrRob("p-check")
        Me.chPoArt.Text = resTek.GetStrRob("p-po_art")
        Me.chSamoRazl.Text = resTek.GetStrRob("p-samo_razl")
        Me.txtScLista.Text = "2"
        Me.lblImeScLista.Text = resTek.GetStrRob("p-lblopiskniga")
        Me.btnEkran.Checked = True

        ' The list is sized and filled on every load, although only SPOR lays it out.
        lstTipDok.Height = 100
        lstTipDok.Width = 200
        lstTipDok.PopolniLista("TipDok")
        ' Raises grboxGrp by 5 and puts grboxKoiArt on the same top, 10 to its right. For example,
        ' Left 10 and Width 190 give grboxKoiArt a Left of 210.
        grboxGrp.Top = grboxGrp.Top - 5
        grboxKoiArt.Top = grboxGrp.Top
        grboxKoiArt.Left = grboxGrp.Left + grboxGrp.Width + 10
        ' The price-on-date date and the upper article code start hidden, and
        ' chNaDatum_CheckedChanged toggles them.
        Me.txtDatum.Visible = False
        Me.lblDatum.Visible = False
        Me.chNaDatum.Text = resTek.GetStrRob("p-ceni_na_datum")
        Me.lblSifArtDo.Visible = False
        Me.txtSifArtDo.Visible = False
        Me.lblImeArtDo.Visible = False
        Me.chSamoArtSoMag.Text = resTek.GetStrRob("samoartsomag")
        Me.chIdentifKart.Text = resTek.GetStrRob("p-identif_kart")
        Me.chPecCeni.Text = resTek.GetStrRob("p-so_ceni")

        chIzvExpiryDate.Font = New Font(fontTekNum, 9)
        ' "+= +50" simply widens the checkbox by 50.
        chIzvExpiryDate.Width += +50


        ' The expiry report controls follow WHMNov10. chWHM10 and chNaDatum can later hide
        ' chIzvExpiryDate again.
        If TekParam.WHMNov10 = bDa Then
            txtRzD.Visible = True
            lblRzD.Visible = True
            Me.chIzvExpiryDate.Visible = True
        Else
            chIzvExpiryDate.Visible = False
            txtRzD.Visible = False
            lblRzD.Visible = False
        End If
        Me.chPecEtikEAN128.Text = resTek.GetStrRob("p-pec_etik")
        Me.chKolicPoDok.Text = resTek.GetStrRob("p-kol_po_dok")

        ' Overrides the shared defaults to no grouping and uses the p-po_lok caption for chPoArt.
        ' It stacks grboxGrupiraj 5 below grboxPodel; for example, Top 20 and Height 300 give a
        ' Top of 325. grboxKoiArt goes 5 below chPoArt, aligned with txtBrend.
        If sKojIzv = "SPOR_LANVENEX_MAGSTAVR" Then
            optPoNisto.Checked = True
            optNeNula.Checked = True
            chPoArt.Text = resTek.GetStrRob("p-po_lok")
            grboxGrupiraj.Top = grboxPodel.Top + 5 + grboxPodel.Height
            grboxGrupiraj.Left = grboxPodel.Left
            grboxKoiArt.Top = chPoArt.Top + 5 + chPoArt.Height
            grboxKoiArt.Left = txtBrend.Left
        End If

        ' Renaming is the last load step, after focus and captions have been set.
        IminjataPostavi()

    End Sub
    ''' <summary>
    ''' Assigns fixed Name strings to these controls. Controls not listed keep their designer names.
    ''' </summary>
    Private Sub IminjataPostavi()

        txtOrgEd.Name = "tOrgEd"
        txtGOrgEd.Name = "tGOrgEd" '   OEG go vodi radi grupacii
        optSite.Name = "oSite"
        optNeNula.Name = "oNeNula"
        optPoz.Name = "oPoz"
        optNeg.Name = "oNeg"
        optNula.Name = "oNula"
        txtLok.Name = "tLok"
        txtSifArt.Name = "tSifArt"
        txtSifArtDo.Name = "tSifArtDo"
        txtSifraDok.Name = "tSifraDok"
        txtOd.Name = "tOd"
        txtDo.Name = "tDo"
        txtLot.Name = "tLot"
        txtStatus.Name = "tStatus"
        txtScLista.Name = "tScLista"
        chPoArt.Name = "cPoArt"
        optPoArt.Name = "oPoArt"
        optPoLokac.Name = "oPoLokac"
        optPoGrupa.Name = "oPoGrupa"
        optPoPodg.Name = "oPoPodg"
        optPoKto.Name = "oPoKto"
        optPoDiv.Name = "oPoDiv"
        lstTipDok.Name = "chlTipDok"
        chSamoRazl.Name = "cSamoRazl"
        txtGr.Name = "tGr"
        txtPodg.Name = "tPodg"
        chNaDatum.Name = "cNaDatum"
        chSamoArtSoMag.Name = "cSamoArtSoMag"
        chIdentifKart.Name = "cIdentifKart"
        chPecCeni.Name = "cPecCeni"
        txtSSCC.Name = "tSSCC"
    End Sub

    ''' <summary>
    ''' Sets focus again after confirmation, using the same rule as DrugoLoad.
    ''' </summary>
    Protected Overrides Sub NaknPoPotv()
        If sKojIzv = "KART" Then
            Me.ActiveControl = txtSifArt
        Else
            Me.ActiveControl = txtOrgEd
        End If
    End Sub
    ''' <summary>
    ''' KRIT has a short layout, so it uses a fixed height of 500. Other kinds use
    ''' ZgolemenaVisina(2.8) plus 10.
    ''' </summary>
    Protected Overrides Function TocnaVisina() As Integer
        If sKojIzv = "KRIT" Then
            Return 500
        Else
            Return ZgolemenaVisina(2.8) + 10
        End If
    End Function
    ''' <summary>
    ''' Reads all controls into local values whatever the kind, then calls exactly the one routine
    ''' that matches sKojIzv. An unrecognized kind calls nothing.
    ''' </summary>
    Protected Overrides Sub IzvrsiPrikaz()
        Const P As Boolean = True
        Dim DatumOd, DatumDo, sDatum As String
        Dim iPoKoja As GrupirajPo = GrupirajPo.PoArtkl
        Dim iKoiArt As KojaZaliha = KojaZaliha.Site
        Dim KojTipDok As String
        Dim PoArt As DaNe = DaNe.Ne
        Dim Zbirno As String
        Dim SamoRazl As DaNe
        Dim cNaDatum As String
        Dim ArtSoMag As DaNe = DaNe.Ne
        ' The unshifted end date. Only ASCL uses it, alongside the shifted DatumDo.
        Dim sDatumCeni As String = Convert.ToString(txtDo.Value)
        Dim PecCeni As DaNe = DaNe.Ne
        Dim KolicPoDok As DaNe = DaNe.Ne

        ' Evaluated for every kind, but only SPOR passes it on.
        KojTipDok = lstTipDok.DajCekiraniPoNovo
        SamoRazl = DaNe.Ne
        cNaDatum = ""
        ArtSoMag = DaNe.Ne
        PecCeni = DaNe.Ne
        KolicPoDok = DaNe.Ne
        ' Zbirno starts as "D" and becomes "N" only when chZbirno is unchecked.
        Zbirno = "D"

        ' optPoArt has no branch because PoArtkl is already the default. optPoNisto, optPoBrend
        ' and optPoDr1 to optPoDr7 are read only in the SPOR_LANVENEX_MAGSTAVR branch.
        If optPoLokac.Checked = True Then
            iPoKoja = GrupirajPo.PoLokacija
        ElseIf optPoGrupa.Checked = True Then
            iPoKoja = GrupirajPo.PoGrupa
        ElseIf optPoPodg.Checked = True Then
            iPoKoja = GrupirajPo.PoPodgrupa
        ElseIf optPoKto.Checked = True Then
            iPoKoja = GrupirajPo.PoKonto
        ElseIf optPoDiv.Checked = True Then
            iPoKoja = GrupirajPo.PoDivizii
        End If

        ' Stock selection starts at KojaZaliha.Site, which covers optSite. The first checked
        ' option in this order wins.
        If Me.optNeNula.Checked = True Then
            iKoiArt = KojaZaliha.NeNula
        ElseIf Me.optPoz.Checked = True Then
            iKoiArt = KojaZaliha.Pozitivni
        ElseIf Me.optNeg.Checked = True Then
            iKoiArt = KojaZaliha.Negativni
        ElseIf Me.optNula.Checked = True Then
            iKoiArt = KojaZaliha.Nula
        End If

        ' With chSite checked, no date bounds are set. For ASCL the upper bound is the day after
        ' the chosen end day, so ending on day N passes day N+1.
        If Me.chSite.Checked = False Then
            DatumOd = Convert.ToString(Me.txtOd.Value)
            If sKojIzv = "ASCL" Then
                DatumDo = Convert.ToString(DateAdd(DateInterval.Day, 1, txtDo.Value))
            Else
                DatumDo = Convert.ToString(Me.txtDo.Value)
            End If
        End If

        If chZbirno.Checked = False Then Zbirno = "N"

        ' P is True, so each checked box switches its DaNe flag to Da. A checked chNaDatum makes
        ' cNaDatum the string form of txtDatum's value; otherwise it stays "".
        If chPoArt.Checked = P Then PoArt = DaNe.Da
        If chSamoRazl.Checked = P Then SamoRazl = DaNe.Da
        If chNaDatum.Checked = P Then cNaDatum = txtDatum.Value.ToString
        If chSamoArtSoMag.Checked = P Then ArtSoMag = DaNe.Da
        If chPecCeni.Checked = P Then PecCeni = DaNe.Da
        If chKolicPoDok.Checked = P Then KolicPoDok = DaNe.Da

        If sKojIzv = "SOST" Then
            ' grupirajPo nema veze so generalizacijata
            IzvWHM.SostPoLot(KadeIzv, txtLot.Text.Trim, txtOrgEd.Text, txtSifArt.Text, txtLok.Text.Trim, _
            txtRokOd.Text.Trim, txtRokDo.Text.Trim, txtStatus.Text, iPoKoja, iKoiArt, _
            txtGr.Text, txtPodg.Text, cNaDatum, txtSifArtDo.Text, chWHM10.Checked, False, _
            txtKom.Text.Trim, lstDivizija.SelektiranaSifra().Trim, Me.chIzvExpiryDate.Checked, Me.txtRzD.Text, Zbirno.ToString, "")

        ElseIf sKojIzv = "KRIT" Then
            ' The threshold text is converted with TxtVoDec when the report runs, so any edits the
            ' user made to the default are used.
            IzvWHM.WMSKritZal(KadeIzv, txtOrgEd.Text, TxtVoDec(txtMinPaketi.Text), txtKom.Text.Trim, _
            lstDivizija.SelektiranaSifra().Trim)

        ElseIf sKojIzv = "MAG" Then
            'za faktura se koristi, vo dok izvrstuvame i ostanatoto za 1500
            If chIdentifKart.Checked = P Then
                ' Identification card output comes first, then GS1 label printing, then the plain
                ' document review. The two change handlers keep chIdentifKart and chPecCeni from
                ' both being checked.
                IzvMater.KontrListPriem(KadeIzv, txtOrgEd.Text, txtSifraDok.Text, txtBrDok.Text, _
                TipObrazec.Faktura, False, _
                1, "", DaNe.Da)
            ElseIf chPecEtikEAN128.Checked = P Then
                ' Tries a fixed absolute file first and falls back to the label definition under
                ' PatekaExe.
                Dim sXmlPat As String = "C:\ib\Etiketi\GS128.xml"
                Dim Etik As PecEtikGS1
                If Not System.IO.File.Exists(sXmlPat) Then
                    sXmlPat = PatekaExe & "Etiketi\GS1\GS128.xml"
                End If
                ' Label count and item number go through ObjVoInt. Building the PecEtikGS1 object,
                ' with this form as its first argument, is the whole action of this path.
                Etik = New PecEtikGS1(Me, txtOrgEd.Text.Trim, txtSifraDok.Text.Trim, txtBrDok.Text.Trim, KolicPoDok, ObjVoInt(txtBrEtik.Text), sXmlPat, ObjVoInt(txtStavka.Text.Trim))
            Else
                ' MAG passes DaNe.Ne and the chPecCeni flag. PROM passes DaNe.Da and never prints
                ' prices.
                IzvWHM.PreglMaterDok(KadeIzv, txtOrgEd.Text, txtBrDok.Text, txtSifraDok.Text, DaNe.Ne, _
                PecCeni)
            End If

        ElseIf sKojIzv = "PROM" Then
            IzvWHM.PreglMaterDok(KadeIzv, txtOrgEd.Text, txtBrDok.Text, txtSifraDok.Text, DaNe.Da, DaNe.Ne)

        ElseIf sKojIzv = "KART" Then
            IzvWHM.KartArtLot(KadeIzv, txtSifArt.Text, txtOrgEd.Text, txtGOrgEd.Text, _
                    DatumOd, DatumDo, txtLot.Text.Trim, txtLok.Text.Trim, _
                    txtRokOd.Text.Trim, txtRokDo.Text.Trim, txtStatus.Text, txtKomint.Text, _
                    txtSSCC.Text.Trim)

        ElseIf sKojIzv = "SPOR" Then
            IzvWHM.SporMagMater(KadeIzv, txtOrgEd.Text, txtSifArt.Text, DatumOd, DatumDo, KojTipDok, _
            PoArt, txtBrDok.Text, SamoRazl, txtOrgEdMat.Text)

        ElseIf sKojIzv = "SPOR_ZAL" Then
            ' Always takes txtDo, because this layout has only an end date and no chSite.
            DatumDo = Convert.ToString(txtDo.Value)
            IzvWHM.SporZalMagMater(KadeIzv, txtOrgEd.Text, txtSifArt.Text, DatumDo, ArtSoMag)

        ElseIf sKojIzv = "ASCL" Then
            IzvWHM.AnalSkanLista(KadeIzv, txtOrgEd.Text, DatumOd, DatumDo, txtScLista.Text, _
                    sDatumCeni, txtBrDok.Text, txtBrDokDo.Text)

        ElseIf sKojIzv = "SPOR_LANVENEX_MAGSTAVR" Then
            ' Maps the right-panel grouping options to codes. The first checked option in this
            ' order wins, and " " means no grouping; for example, optPoGrupa gives "GRP" and
            ' optPoDr3 gives "D3".
            Dim sPoKoja As String = " "
            If optPoNisto.Checked Then
                sPoKoja = " "
            ElseIf optPoArt.Checked Then
                sPoKoja = "A"
            ElseIf optPoGrupa.Checked Then
                sPoKoja = "GRP"
            ElseIf optPoPodg.Checked Then
                sPoKoja = "POD"
            ElseIf optPoKto.Checked Then
                sPoKoja = "KTO"
            ElseIf optPoDiv.Checked Then
                sPoKoja = "DIV"
            ElseIf optPoBrend.Checked Then
                sPoKoja = "B"
            ElseIf optPoDr1.Checked Then
                sPoKoja = "D1"
            ElseIf optPoDr2.Checked Then
                sPoKoja = "D2"
            ElseIf optPoDr3.Checked Then
                sPoKoja = "D3"
            ElseIf optPoDr4.Checked Then
                sPoKoja = "D4"
            ElseIf optPoDr5.Checked Then
                sPoKoja = "D5"
            ElseIf optPoDr6.Checked Then
                sPoKoja = "D6"
            ElseIf optPoDr7.Checked Then
                sPoKoja = "D7"
            End If

            ' Defaults to "S". optSite gives "E", optNeNula "R" and optNula "S", matching the
            ' three captions set in NacrtajEkran.
            Dim sKojaZaliha As String = "S"
            If optSite.Checked Then
                sKojaZaliha = "E"
            ElseIf optNeNula.Checked Then
                sKojaZaliha = "R"
            ElseIf optNula.Checked Then
                sKojaZaliha = "S"
            End If

            ' chPoArt carries the p-po_lok caption for this kind, and it is passed as "D" or "N".
            Dim sPoArt As String = "N"
            If chPoArt.Checked Then
                sPoArt = "D"
            End If

            IzvWHM.SporLanvenexMagStavr(KadeIzv, txtOrgEd.Text, txtOrgEdMat.Text, _
            txtGOrgEd.Text, txtSifArt.Text, txtGr.Text, txtPodg.Text, txtKom.Text, lstDivizija.SelektiranaSifra().Trim, txtBrend.Text, _
            txtDrugo1.Text, txtDrugo2.Text, txtDrugo3.Text, txtDrugo4.Text, _
            txtDrugo5.Text, txtDrugo6.Text, txtDrugo7.Text, sPoKoja, sKojaZaliha, sPoArt)

        End If
    End Sub
    ''' <summary>
    ''' Editing either date unchecks chSite, so the chosen range takes effect.
    ''' </summary>
    Private Sub txtOd_ValueChanged(ByVal sender As Object, ByVal e As EventArgs) Handles txtOd.ValueChanged, txtDo.ValueChanged
        Me.chSite.Checked = False
    End Sub

    ''' <summary>
    ''' A non-blank org unit clears the org unit group. With the next handler, whichever field is
    ''' validated last with a value wins.
    ''' </summary>
    Private Sub txtOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOrgEd.Validated
        If txtOrgEd.Text.Trim <> "" Then
            txtGOrgEd.Text = ""
        End If
    End Sub
    Private Sub txtGOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtGOrgEd.Validated
        If txtGOrgEd.Text.Trim <> "" Then
            txtOrgEd.Text = ""
        End If
    End Sub
    ''' <summary>
    ''' Price-on-date mode shows the date and the upper article code and hides lot and expiry.
    ''' Checking clears lot and expiry and drops the expiry report. Unchecking clears the upper code
    ''' and restores chIzvExpiryDate according to WHMNov10. The article label switches between
    ''' p-art_od and p-art through GetString.
    ''' </summary>
    Private Sub chNaDatum_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chNaDatum.CheckedChanged
        Const P As Boolean = True
        Me.txtDatum.Visible = Me.chNaDatum.Checked
        Me.lblDatum.Visible = Me.chNaDatum.Checked
        Me.lblSifArtDo.Visible = Me.chNaDatum.Checked
        Me.txtSifArtDo.Visible = Me.chNaDatum.Checked
        Me.lblImeArtDo.Visible = Me.chNaDatum.Checked
        Me.lblLot.Visible = Not Me.chNaDatum.Checked
        Me.txtLot.Visible = Not Me.chNaDatum.Checked
        Me.lblRok.Visible = Not Me.chNaDatum.Checked
        Me.txtRokOd.Visible = Not Me.chNaDatum.Checked
        Me.txtRokDo.Visible = Not Me.chNaDatum.Checked
        If Me.chNaDatum.Checked = P Then
            Me.lblSifArt.Text = resTek.GetString("p-art_od")
            txtLot.Text = ""
            txtRokOd.Text = ""
            txtRokDo.Text = ""
            chIzvExpiryDate.Checked = False
            Me.chIzvExpiryDate.Visible = False
        Else
            Me.lblSifArt.Text = resTek.GetString("p-art")

            txtSifArtDo.Text = ""
            Me.chIzvExpiryDate.Visible = TekParam.WHMNov10
        End If
    End Sub
    ''' <summary>
    ''' Returns the same thirteen menu keys for every report kind.
    ''' </summary>
    Protected Overrides Function DefMeniLevo() As String()
        Return New String() {"a-magstavr", "a-magstatus", "a-mag_priemizlez", _
            "a-mag_promlokstatus", "a-mag_sost", "a-mag_kartart", "a-mag_sporedba", "a-anal_scan_lista", "a-mag_etiketi", _
            "a-pecetik_slob", _
            "a-katstatus", "a-tippakuv", "a-katpakuv"}
    End Function
#Region "Propertys"
    ''' <summary>
    ''' Must be set before the form is drawn, because NacrtajEkran and DrugoLoad branch on it. The
    ''' values handled are SOST, KRIT, MAG, PROM, KART, SPOR, ASCL, SPOR_ZAL and
    ''' SPOR_LANVENEX_MAGSTAVR.
    ''' </summary>
    Public Property KojIzv() As String
        Get
            Return sKojIzv
        End Get
        Set(ByVal Value As String)
            sKojIzv = Value
        End Set
    End Property
    ''' <summary>
    ''' For SPOR, restores the remembered document-type checks on each paint, before the base
    ''' painting.
    ''' </summary>
    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
        If sKojIzv = "SPOR" Then lstTipDok.CekirajPoZapameteno()
        MyBase.OnPaint(e)
    End Sub
    ''' <summary>
    ''' Checking the identification card also checks btnPreview, and in MAG it unchecks printed
    ''' prices. chPecCeni_CheckedChanged does the reverse. Setting a box to False does not clear the
    ''' other one, so the two handlers do not loop.
    ''' </summary>
    Private Sub chIdentifKart_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chIdentifKart.CheckedChanged
        Const Da As Boolean = True
        If Me.chIdentifKart.Checked = Da Then btnPreview.Checked = Da
        'IdentifikacionaKartica za WHM, nema smisla so pecatenje na cena
        If sKojIzv = "MAG" AndAlso Me.chIdentifKart.Checked = Da Then
            Me.chPecCeni.Checked = False
        End If
    End Sub

    Private Sub chPecCeni_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chPecCeni.CheckedChanged
        Const Da As Boolean = True
        If Me.chPecCeni.Checked = Da Then
            Me.chIdentifKart.Checked = False
        End If
    End Sub

    ''' <summary>
    ''' The expiry report checkbox is offered only when chWHM10 is checked and chNaDatum is not.
    ''' Hiding it also unchecks it, which runs chIzvExpiryDate_CheckedChanged and re-enables the
    ''' grouping options.
    ''' </summary>
    Private Sub chWHM10_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chWHM10.CheckedChanged
        Const Da As Boolean = True
        ' i dokolkutight nema novi cenovnici chNaDatum.checked ne treba da se vi gi i ovie merki
        If Me.chWHM10.Checked = Da AndAlso Not Me.chNaDatum.Checked Then
            chIzvExpiryDate.Visible = True
        Else
            chIzvExpiryDate.Checked = False
            Me.chIzvExpiryDate.Visible = False
        End If
    End Sub

    ''' <summary>
    ''' While expiry output is checked, grouping is forced to by-article and the other SOST grouping
    ''' options are disabled. Unchecking re-enables them but keeps the current selection.
    ''' </summary>
    Private Sub chIzvExpiryDate_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chIzvExpiryDate.CheckedChanged
        Const Da As Boolean = True

        If Me.chIzvExpiryDate.Checked = Da Then
            optPoArt.Checked = True
            optPoDiv.Enabled = False
            optPoGrupa.Enabled = False
            optPoPodg.Enabled = False
            optPoKto.Enabled = False
            optPoLokac.Enabled = False
        Else
            optPoDiv.Enabled = True
            optPoGrupa.Enabled = True
            optPoPodg.Enabled = True
            optPoKto.Enabled = True
            optPoLokac.Enabled = True
        End If
    End Sub

#End Region


End Class

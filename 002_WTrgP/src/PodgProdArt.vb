''' <summary>
''' Collects report parameters for six report variants chosen by the code in sKojIzv (PPer, PArt,
''' SFakt, DnIzv, IzvProm, SofMag). KojIzv should hold the intended code before the overridden steps
''' run, because the title, layout, defaults and report call all branch on it. NacrtajEkran lays out
''' fields for the variant. DrugoLoad then fills the lists, sets defaults and shifts some positions.
''' IzvrsiPrikaz turns control state into filters and DaNe flags and passes them to one of three
''' IzvMater routines. Controls are shared across variants, so hidden controls still carry their
''' DrugoLoad defaults into that call.
''' </summary>
Public Class PodgProdArt
    Inherits PodgOpst

    ''' <summary>
    ''' Holds TekParam.TipDokProd split at each comma, so a value with no comma gives a one-element
    ''' array. Like the other field initializers, it runs after MyBase.New returns and before the
    ''' rest of the constructor body.
    ''' </summary>
    Dim sTipDokProd() As String = Split(TekParam.TipDokProd, ",")

    ''' <summary>
    ''' Read once per form instance from the parameter store under the key DajTezAmb, with
    ''' surrounding spaces removed.
    ''' </summary>
    Dim DajTezAmb As String = TekParam.ZemiStr("DajTezAmb").Trim()

    ''' <summary>
    ''' Variant code set through KojIzv. Codes outside the six handled ones fall into the Else
    ''' branches: no title, the DnIzv-style layout, and the DnIzvDistrPP call.
    ''' </summary>
    Dim sKojIzv As String

    ''' <summary>
    ''' These controls are created in code. NacrtajEkran places them only for some variants, but
    ''' DrugoLoad, IzvrsiPrikaz and the event handlers use them in every variant, so each one must
    ''' exist whatever the variant.
    ''' </summary>
    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)

        lblDajTezAmb = New System.Windows.Forms.Label
        chDajTezAmb = New OpstCheckBox

        lblSifNal = New System.Windows.Forms.Label
        lblImeNal = New System.Windows.Forms.Label
        ' txtSifNal is linked to lblImeNal and GreskaProv, so lblImeNal is created on the line
        ' before it.
        txtSifNal = New TugaSifra("TipNal", 3, lblImeNal, GreskaProv)
        lblBrNalOd = New System.Windows.Forms.Label
        txtBrNalOd = New NumTextBox(NumTextBox.FormatirackiOpcii.NulaKakoBlank)

        lblPrikPren = New System.Windows.Forms.Label
        chPrikPren = New OpstCheckBox

        lblPoArt = New System.Windows.Forms.Label
        chPoArt = New OpstCheckBox


        lblPodg1 = New System.Windows.Forms.Label
        lstPodg = New OpstChkListBox
        lblGrupa1 = New System.Windows.Forms.Label
        lstGrupa = New OpstChkListBox

        lblPrevoznik = New System.Windows.Forms.Label
        lblImePrev = New System.Windows.Forms.Label
        ' Linked to lblImePrev, created just above. It is passed Nothing where txtSifNal gets
        ' GreskaProv.
        txtPrev = New TugaSifra("Prevoznik", 6, lblImePrev, Nothing, True)

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub 'New


    ''' <summary>
    ''' Builds a key per user and per variant. For example, a user name ABC with variant PArt gives
    ''' ABCPArtProdArt.
    ''' </summary>
    Protected Overrides Function ImeInterno() As String
        Return modPrv.ImeNaUserot & Me.sKojIzv & "ProdArt"

    End Function

    ''' <summary>
    ''' Returns the report title for the current variant code. Any other code returns Nothing.
    ''' </summary>
    Protected Overrides Function ImeIzvestaj() As String

        If Me.sKojIzv = "PPer" Then
            Return "IZVE[TAJ ZA DDV I PRODA@BA"

        ElseIf Me.sKojIzv = "PArt" Then
            Return "PRODA@BA PO F-RI I ZBIRNA PRODA@BA NA MAGACIN"

        ElseIf Me.sKojIzv = "SFakt" Then
            Return "SPISOK NA FAKTURI"

        ElseIf Me.sKojIzv = "DnIzv" Then
            Return "DNEVEN IZVE[TAJ ZA [OFER"

        ElseIf Me.sKojIzv = "IzvProm" Then
            Return "LAGER LISTA"

        ElseIf Me.sKojIzv = "SofMag" Then
            Return "PRODA@BA [OFERI/DISTRIBUTERI/DRUGI"

        Else
            Return Nothing

        End If
    End Function


    ''' <summary>
    ''' Uses three layouts. PPer, PArt and SFakt get tabs for the main fields, document types and
    ''' divisions, plus a right panel. SofMag gets one left column with two radio groups. Every
    ''' other code, including DnIzv and IzvProm, gets a left column that includes the packaging
    ''' range.
    ''' </summary>
    Protected Overrides Sub NacrtajEkran()

        ' Attaches the error provider to this form so it can mark the fields added below.
        GreskaProv.ContainerControl = Me


        OpstiPodatociForma("meni-prom_art", 730, TekProm.fontTekNum, 9, 880)

        SetirajParamForma(TekProm.TipoviMaski.Gusta)

        NovContainer(pnlLev)


        ' This branch builds the tab container that the later NovTabEden calls add their pages to.
        If Me.sKojIzv = "PPer" Or Me.sKojIzv = "PArt" Or Me.sKojIzv = "SFakt" Then
            NovTabCelAnchorGore(MojTabCel, 385)
            NovTabEden("prazen", MojTabOsnoven, MojTabCel)
            NovContainer(MojTabOsnoven)

            NovBezGroup()


            NadoluTekMe(0.01)

            DodPoleOpisMe("p-OE", 6, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)
            DodPoleOpisMe("p-gr_orged", 6, lblGOrgEd, txtGOrgEd, lblGImeOrgEd, 10)

            'Ovie 2 (m-datdok, 8, lblOd, txOd) treba da ostanat vo istiot red, ne se greska namerno e napraveno
            DodPoleMe("m-datdok", 8, lblOd, txtOd)
            DodPoleMeDesnoTxt(1, 8, lblOd, txtDo)

            DodPoleMe("prazen", 10, lblch, chSite)

            DodPoleOpisMe("komint", 6, lblKom, txtKom, lblImeKom, 10)

            'ako ima i SoStavki zadaj gi
            If Me.sKojIzv = "PPer" Then
                ' Only PPer shows chSoStavki. Other variants keep the Checked state that DrugoLoad
                ' sets, so Tipoven stays Da for them.
                DodPoleMe("prazen", 12, lblSoStavki, chSoStavki)
            End If

            ZavrsiNovBezGroup()
            ' PArt shows two radio groups here: one with optProd, optZameneti and chZbiren, and
            ' one with optKolic, optPakuv and optHL.
            If Me.sKojIzv = "PArt" Then
                NovGroupRadio(grboxOptZam, MojTabOsnoven, "p-prik")
                DodPoleRadio("p-prodazba", optProd)
                DodPoleRadio("p-zam_artikli", optZameneti)
                DodPoleCheckBox("p-zbirno", chZbiren)
                ZavrsiGroupRadio(190)

                'groupBox za vidot na priakzuvanje
                NovGroupRadio(grboxOpt, MojTabOsnoven, "p-prik")
                DodPoleRadio("p-kolicina", optKolic)
                DodPoleRadio("p-pak", optPakuv)
                DodPoleRadio("p-HL", optHL)
                ZavrsiGroupRadio(190)
            End If

            ' Every variant except PArt gets lstPodr here. SFakt also gets the three checkboxes
            ' created in the constructor.
            If Me.sKojIzv <> "PArt" Then
                NovBezGroup()
                DodPoleMe("p-podr", 15, lblPodr, lstPodr)
                If Me.sKojIzv = "SFakt" Then
                    NadoluTekMe(1)
                    DodPoleMe("prazen", 18, lblDajTezAmb, chDajTezAmb)
                    DodPoleMe("prazen", 18, lblPrikPren, chPrikPren)
                    DodPoleMe("prazen", 18, lblPoArt, chPoArt)
                End If
                ZavrsiNovBezGroup()
            End If

            NovTabEden("meni-TD", MojTabPrv, MojTabCel)
            NovContainer(MojTabPrv)
            NovBezGroup()
            DodPoleMe("p-izlez", 16, lblTipDokProd, lstTipDokProd)
            ZavrsiNovBezGroup()


            NovTabEden("podelba", MojTabPodelba, MojTabCel)
            NovContainer(MojTabPodelba)

            NovGroup(grboxPodKom, MojTabPodelba, "p-pod_kom")
            DodPoleOpis(AltIm.NajdiOpcImeMaska("meni-kdr1"), 4, lblPod1, txtPod1, lblImePod1, 10)
            DodPoleOpis(AltIm.NajdiOpcImeMaska("meni-kdr2"), 4, lblPod2, txtPod2, lblImePod2, 10)
            DodPoleOpis(AltIm.NajdiOpcImeMaska("meni-kdr3"), 4, lblPod3, txtPod3, lblImePod3, 10)
            DodPoleOpis(AltIm.NajdiOpcImeMaska("podelba4"), 4, lblPod4, txtPod4, lblImePod4, 10)
            DodPoleOpis(AltIm.NajdiOpcImeMaska("podelba5"), 4, lblPod5, txtPod5, lblImePod5, 10)
            DodPoleOpis(AltIm.NajdiOpcImeMaska("podelba6"), 4, lblPod6, txtPod6, lblImePod6, 10)
            DodPoleOpis(AltIm.NajdiOpcImeMaska("podelba7"), 4, lblPod7, txtPod7, lblImePod7, 10)
            ZavrsiGroup(390)


            NovGroup(grboxPodArt, MojTabPodelba, "p-pod_art")
            DodPoleOpis(AltIm.NajdiOpcImeMaska("p-pod_art1"), 4, lblDr1, txtDrugo1, lblImeDr1, 15)
            DodPoleOpis(AltIm.NajdiOpcImeMaska("p-pod_art2"), 4, lblDr2, txtDrugo2, lblImeDr2, 15)
            DodPoleOpis(AltIm.NajdiOpcImeMaska("p-pod_art3"), 4, lblDr3, txtDrugo3, lblImeDr3, 15)
            DodPoleOpis(AltIm.NajdiOpcImeMaska("p-pod_art4"), 4, lblDr4, txtDrugo4, lblImeDr4, 15)
            DodPoleOpis(AltIm.NajdiOpcImeMaska("p-pod_art5"), 4, lblDr5, txtDrugo5, lblImeDr5, 15)
            ' Only SFakt shows the sixth and seventh article divisions. ProdPeriodPP still
            ' receives txtDrugo6 and txtDrugo7 for PPer and PArt.
            If Me.sKojIzv = "SFakt" Then
                DodPoleOpis(AltIm.NajdiOpcImeMaska("p-pod_art6"), 4, lblDr6, txtDrugo6, lblImeDr6, 15)
                DodPoleOpis(AltIm.NajdiOpcImeMaska("p-pod_art7"), 4, lblDr7, txtDrugo7, lblImeDr7, 15)
            End If
            ZavrsiGroup(390)

            NovContainer(pnlDesen)

            ' SFakt gets no article, brand or location group. Its txtArtOd, txtArtDo, txtBrand,
            ' txtZBrand and txtLok are still passed to ProdPeriodPP without being shown.
            If Me.sKojIzv <> "SFakt" Then
                NovGroup(grboxArt, pnlDesen, "meni-art")

                DodPoleOpis("p-art_od", 6, lblArt, txtArtOd, lblImeArt, 10)
                DodPoleOpis("p-art_do", 6, lblArtDo, txtArtDo, lblImeArtDo, 10)
                DodPoleOpis(AltIm.NajdiOpcImeMaska("brand"), 4, lblBrand, txtBrand, lblImeBrand, 10)
                DodPoleOpis("zbbrand", 6, lblZBrand, txtZBrand, lblImeZBrand, 10)
                DodPole("Lokacija", 10, lblLok, txtLok)

                ZavrsiGroup(400)
            End If

            NovBezGroup()
            If Me.sKojIzv = "SFakt" Then
                NadoluTekMe(0.01)
            End If

            DodPoleOpisMe(AltIm.NajdiOpcImeMaska("p-komerc"), 6, lblPatnik, txtPat, lblImePat, 10)
            DodPoleOpisMe("prazen", 2, lblIstTek, txtIstTek, lblOpisIstTek, 10)
            DodPoleOpisMe(AltIm.NajdiOpcImeMaska("p-tip_kup"), 11, lblTipKup, txtTipKup, lblImeKup, 10)
            DodPoleOpisMe("prazen", 4, lblSifraTip, txtSifraTip, lblImeSifraTip, 10)
            DodPoleOpisMe("m-nivo", 3, lblNivo, txtNivo, lblImeNivo, 10)
            DodPoleMe(AltIm.NajdiOpcImeMaska("p-grad"), 10, lblGradovi, lstGradovi)
            NadoluTekMe(1.2)
            DodPoleMe("m-region", 12, lblReg, lstReg)
            NadoluTekMe(1.2)
            DodPoleOpisMe("p-TN", 5, lblSifNal, txtSifNal, lblImeNal, 10)
            DodPoleMe("m-brnal", 6, lblBrNalOd, txtBrNalOd)

            DodPoleMe(AltIm.NajdiOpcImeMaska("Grupa"), 17, lblGrupa1, lstGrupa)
            NadoluTekMe(2)
            DodPoleMe(AltIm.NajdiOpcImeMaska("Podgrupa"), 17, lblPodg1, lstPodg)
            NadoluTekMe(2)
            ZavrsiNovBezGroup()
        ElseIf Me.sKojIzv = "SofMag" Then

            NovBezGroup()

            NadoluTekMe(0.01)
            DodPoleOpisMe("p-OE", 6, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)
            DodPoleOpisMe("p-magacini", 6, lblMagOe, txtmagOe, lblImeMagOe, 10)

            'Ovie 2 (m-datdok, 8, lblOd, txOd) treba da ostanat vo istiot red, ne se greska namerno e napraveno
            DodPoleMe("m-datdok", 8, lblOd, txtOd)
            DodPoleMeDesnoTxt(1, 8, lblOd, txtDo)

            DodPoleMe("prazen", 10, lblch, chSite)

            DodPoleOpisMe("p-art_od", 6, lblArt, txtArtOd, lblImeArt, 10)
            DodPoleOpisMe("p-art_do", 6, lblArtDo, txtArtDo, lblImeArtDo, 10)

            ZavrsiNovBezGroup()


            NovGroupRadio(grboxOpt, pnlLev, "p-prik")
            DodPoleRadio("p-kolicina", optKolic)
            DodPoleRadio("p-pak", optPakuv)
            ZavrsiGroupRadio(190)

            NovGroupRadio(grboxGrpBy, pnlLev, "p-group_by")
            ' Both radios use the same caption key. DrugoLoad appends the two field orders so the
            ' captions differ.
            DodPoleRadio("p-zbbrand", optZBT)
            DodPoleRadio("p-zbbrand", optZTB)
            ZavrsiGroupRadio(190)

            NovBezGroup()
            DodPoleMe("p-podr", 10, lblPodr, lstPodr)


            ZavrsiNovBezGroup()

            NovTabEden("podelba", MojTabPodelba, MojTabCel)
            NovContainer(MojTabPodelba)

            NovGroup(grboxKom, pnlDesen, "p-pod_kom")

            DodPoleOpis(AltIm.NajdiOpcImeMaska("meni-kdr1"), 4, lblPod1, txtPod1, lblImePod1, 10)
            DodPoleOpis(AltIm.NajdiOpcImeMaska("meni-kdr2"), 4, lblPod2, txtPod2, lblImePod2, 10)
            DodPoleOpis(AltIm.NajdiOpcImeMaska("meni-kdr3"), 4, lblPod3, txtPod3, lblImePod3, 10)
            DodPoleOpis(AltIm.NajdiOpcImeMaska("podelba4"), 4, lblPod4, txtPod4, lblImePod4, 10)
            DodPoleOpis(AltIm.NajdiOpcImeMaska("podelba5"), 4, lblPod5, txtPod5, lblImePod5, 10)
            DodPoleOpis(AltIm.NajdiOpcImeMaska("podelba6"), 4, lblPod6, txtPod6, lblImePod6, 10)
            DodPoleOpis(AltIm.NajdiOpcImeMaska("podelba7"), 4, lblPod7, txtPod7, lblImePod7, 10)
            ZavrsiGroup(379)
        Else
            ' Reached by DnIzv, IzvProm and any code not matched above.
            NovBezGroup()
            NadoluTekMe(0.01)

            DodPoleOpisMe("p-OE", 6, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)


            ' DnIzv has no organisational-unit group field, so txtGOrgEd is passed to DnIzvDistrPP
            ' without being shown.
            If Me.sKojIzv <> "DnIzv" Then
                DodPoleOpisMe("p-gr_orged", 6, lblGOrgEd, txtGOrgEd, lblGImeOrgEd, 10)
            End If
            'Ovie 2 (m-datdok, 8, lblOd, txOd) treba da ostanat vo istiot red, ne se greska namerno e napraveno
            DodPoleMe("m-datdok", 8, lblOd, txtOd)
            DodPoleMeDesnoTxt(1, 8, lblOd, txtDo)

            DodPoleMe("prazen", 10, lblch, chSite)

            DodPoleOpisMe("p-art_od", 6, lblArt, txtArtOd, lblImeArt, 10)
            DodPoleOpisMe("p-art_do", 6, lblArtDo, txtArtDo, lblImeArtDo, 10)
            DodPoleOpisMe("p-amb_od", 6, lblAmbOd, txtAmbOd, lblImeAmbOd, 10)
            DodPoleOpisMe("p-amb_do", 6, lblAmbDo, txtAmbDo, lblImeAmbDo, 10)


            ZavrsiNovBezGroup()

            ' Only DnIzv gets this pair. Its choice sets the gotovina flag in IzvrsiPrikaz.
            If Me.sKojIzv = "DnIzv" Then
                NovGroupRadio(grboxGot, pnlLev, "m-gotovina")
                DodPoleRadio("p-po_dok", optGotPoDok)
                DodPoleRadio("p-po_presm", optGotPoPresm)
                ZavrsiGroupRadio(190)
            End If

            NovGroupRadio(grboxOpt, pnlLev, "p-prik")
            DodPoleRadio("p-kolicina", optKolic)
            DodPoleRadio("p-pak", optPakuv)

            ' Only IzvProm shows chSamoArtSoPriem. It sits inside the radio group box but is a
            ' checkbox, independent of the radios.
            If Me.sKojIzv = "IzvProm" Then
                DodPoleCheckBox("p-samoart_sopriem", chSamoArtSoPriem)
            End If
            ZavrsiGroupRadio(190)

            NovBezGroup()

            ' Only DnIzv shows the carrier field. Its text goes to DnIzvDistrPP as txtPrev.Text.
            If Me.sKojIzv = "DnIzv" Then
                DodPoleOpisMe("prevoznik", 6, lblPrevoznik, txtPrev, lblImePrev, 10)
            End If
            DodPoleMe("p-podr", 10, lblPodr, lstPodr)


            ZavrsiNovBezGroup()
        End If


        ' These fields are added after the last group is closed. DrugoLoad later moves all six
        ' controls up by 31 pixels.
        If Me.sKojIzv = "IzvProm" Then

            DodPoleOpisMe("Grupa", 6, lblGr, txtGr, lblImeGr, 10)
            DodPoleOpisMe(AltIm.NajdiOpcImeMaska("Podgrupa"), 6, lblPodg, txtPodg, lblImePodg, 10)

        End If

        ' Finishes the layout once all containers and groups have been built.
        DefContainer()
    End Sub 'NacrtajEkran

    ''' <summary>
    ''' Runs after the layout. It sets focus and radio defaults per variant, fills the lists, then
    ''' nudges positions. Defaults are set even on controls the variant does not show, because
    ''' IzvrsiPrikaz reads all of them.
    ''' </summary>
    Protected Overrides Sub DrugoLoad()
        ' Both branches focus txtOrgEd. Only SofMag also preselects quantity here.
        If Me.sKojIzv <> "SofMag" Then
            Me.ActiveControl = txtOrgEd
        Else
            Me.ActiveControl = txtOrgEd
            optKolic.Checked = True
        End If
        If (Me.sKojIzv = "DnIzv") Then
            optPakuv.Checked = True
        ElseIf (Me.sKojIzv = "IzvProm") Then
            optKolic.Checked = True
        End If

        chSite.Text = resTek.GetStrRob("p-check")
        chSoStavki.Text = resTek.GetStrRob("p-stavki")
        ' Checked by default, so Tipoven is Da unless a PPer user clears the box.
        chSoStavki.CheckState = CheckState.Checked

        With lblPodr
            .Height = .Height + 5
        End With

        ' Both branches load document types from the same stored procedure: PArt passes "1,3" and
        ' the others pass "1".
        If Me.sKojIzv = "PArt" Then
            optKolic.Checked = True
            lstTipDokProd.PopolLstSoDelim("sp_PodigniMatTipDok", "sifra_za", "1,3")

        Else
            lstTipDokProd.PopolLstOdProcedura("sp_PodigniMatTipDok", "sifra_za", "1")
        End If
        lstTipDokProd.Height = 340
        lstTipDokProd.Width = 200

        ' DnIzv leaves txtOd unchanged. Every other variant starts it at DatVre.PrvDatumGod(Now).
        If Me.sKojIzv <> "DnIzv" Then
            txtOd.Value = DatVre.PrvDatumGod(Now)
        End If

        lstGradovi.Height = 60
        lstGradovi.Width = 200
        lstGradovi.PopolniLista("Grad")

        lstReg.Height = 60
        lstReg.Width = 200
        lstReg.PopolniLista("Gregion")

        ' Defaults the field to "T" and shows the p-ist_tek text beside it.
        txtIstTek.Text = "T"
        lblOpisIstTek.Text = resTek.GetStrRob("p-ist_tek")

        ' With optZBT preselected, ZbirnaPoPodelbi stays Da unless the user picks optZTB.
        optZBT.Checked = True

        ' For a caption C, optZBT becomes C/brand/tezina and optZTB becomes C/tezina/brand, using
        ' the resource texts for those keys.
        With optZBT
            .Text = .Text & "/" & resTek.GetStrRob("brand") & "/" & resTek.GetStrRob("tezina")
        End With

        With optZTB
            .Text = .Text & "/" & resTek.GetStrRob("tezina") & "/" & resTek.GetStrRob("brand")
        End With

        ' These three defaults make IzvrsiPrikaz send Prod = Da and gotovina = Da. They also send
        ' SamoArtSoPriem = Da, even for DnIzv, where that checkbox is hidden.
        optProd.Checked = True

        optGotPoDok.Checked = True
        chSamoArtSoPriem.Checked = True

        chDajTezAmb.Text = resTek.GetStrRob("vredn-plastamb")
        chPrikPren.Text = resTek.GetStrRob("p-vkl_pren")

        ' Raises the two division groups by 15 and 35 pixels from where NacrtajEkran placed them.
        With grboxPodKom
            .Top = .Top - 15
        End With
        With grboxPodArt
            .Top = .Top - 35
        End With
        chPoArt.Text = resTek.GetStrRob("p-po_art")

        ' A G anywhere in PodrComboPoIme fills the group list with ImePaSifra entries, and a P
        ' does the same for subgroups. For example, "GP" switches both lists and "" switches
        ' neither.
        If TekParam.PodrComboPoIme.IndexOf("G") >= 0 Then
            lstGrupa.PopolniLista("Grupi", OpstSifrovnik.KakovSifrovnikString.ImePaSifra)
        Else
            lstGrupa.PopolniLista("Grupi")
        End If

        If TekParam.PodrComboPoIme.IndexOf("P") >= 0 Then
            lstPodg.PopolniLista("Podgrupi", OpstSifrovnik.KakovSifrovnikString.ImePaSifra)
        Else
            lstPodg.PopolniLista("Podgrupi")
        End If
        lstGrupa.Height = 80
        lstPodg.Height = 80

        ' Fills lstPodr. IzvrsiPrikaz depends on the order of these entries.
        PopolniListi()

        IminjataPostavi()

        ' Moves the carrier field and its label up 4 pixels. BringToFront keeps the label drawn
        ' above any control it now overlaps.
        With txtPrev
            .Top = .Top - 4
        End With
        With lblPrevoznik
            .Top = .Top - 4
            .BringToFront()
        End With


        ' Pulls the IzvProm group and subgroup fields, added after the last group closed, up by 31
        ' pixels.
        If Me.sKojIzv = "IzvProm" Then
            With lblGr
                .Top = .Top - 31
            End With
            With txtGr
                .Top = .Top - 31
            End With
            With lblImeGr
                .Top = .Top - 31
            End With

            With lblPodg
                .Top = .Top - 31
            End With
            With txtPodg
                .Top = .Top - 31
            End With
            With lblImePodg
                .Top = .Top - 31
            End With


        End If

    End Sub 'DrugoLoad


    ''' <summary>
    ''' Gives controls short, fixed Names, each prefixed by the kind of control (t, c, o, olb). All
    ''' the assigned Names are distinct.
    ''' </summary>
    Private Sub IminjataPostavi()
        txtOrgEd.Name = "tOrgEd"
        txtGOrgEd.Name = "tGOrgEd"
        txtArtOd.Name = "tArtOd"
        txtArtDo.Name = "tArtDo"
        txtAmbOd.Name = "tAmbOd"
        txtAmbDo.Name = "tAmbDo"
        txtKom.Name = "tKom"
        txtGr.Name = "tGr"
        txtPodg.Name = "tPodg"
        txtLok.Name = "tLok"
        chSoStavki.Name = "cSoStavki"
        lstPodr.Name = "olbPodr"
        txtSofOe.Name = "tSofOe"
        txtmagOe.Name = "tMagOe"
        optKolic.Name = "oKolic"
        optPakuv.Name = "oPakuv"
        txtPod1.Name = "tPod1"
        txtPod2.Name = "tPod2"
        txtPod3.Name = "tPod3"
        txtPod4.Name = "tPod4"
        txtPod5.Name = "tPod5"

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

        chZbiren.Name = "cZbiren"
        optZBT.Name = "oZBT"
        optZTB.Name = "oZTB"
        optProd.Name = "oProd"
        optZameneti.Name = "oZameneti"

        optGotPoDok.Name = "oGotPoDok"
        optGotPoPresm.Name = "oGotPoPresm"

        chSamoArtSoPriem.Name = "cSamoArtSoPriem"


        chPrikPren.Name = "cPrikPren"

        txtBrNalOd.Name = "tBrNalOd"
        txtSifNal.Name = "tSifNal"
    End Sub

    ''' <summary>
    ''' Builds the lstPodr entries as ArrListBox items, shown through getIme with getKod as the
    ''' value. IzvrsiPrikaz decides the sort from the entry's position, not from getKod.
    ''' </summary>
    Private Sub PopolniListi()
        Dim peretci As New ArrayList

        lstPodr.Font = New System.Drawing.Font(TekProm.fontTekNum, 9)

        ' For PPer, DnIzv and SofMag, position 0 is code and position 1 is name.
        If Me.sKojIzv = "PPer" Or Me.sKojIzv = "DnIzv" Or Me.sKojIzv = "SofMag" Then
            With peretci
                .Add(New ArrListBox(resTek.GetStrRob("Sifra"), "artikli"))
                .Add(New ArrListBox(resTek.GetStrRob("Ime"), "ime"))
            End With
        ElseIf Me.sKojIzv = "IzvProm" Then
            With peretci
                .Add(New ArrListBox(resTek.GetStrRob("Sifra"), "artikli"))
                .Add(New ArrListBox(resTek.GetStrRob("Ime"), "ime"))
                .Add(New ArrListBox(resTek.GetStrRob("brand"), ""))
            End With
        Else
            With peretci
                .Add(New ArrListBox(resTek.GetStrRob("p-OE"), ""))
                .Add(New ArrListBox(resTek.GetStrRob("m-brdok"), ""))
                .Add(New ArrListBox(resTek.GetStrRob("m-datdok"), ""))
            End With
        End If


        With lstPodr
            .DataSource = peretci
            .DisplayMember = "getIme"
            .ValueMember = "getKod"
        End With

    End Sub

    ''' <summary>
    ''' Returns focus to txtOrgEd in every variant.
    ''' </summary>
    Protected Overrides Sub NaknPoPotv()

        If Me.sKojIzv <> "SofMag" Then
            Me.ActiveControl = txtOrgEd
        Else
            Me.ActiveControl = txtOrgEd

        End If

    End Sub

    ''' <summary>
    ''' Passes 3.3 to the base helper ZgolemenaVisina.
    ''' </summary>
    Protected Overrides Function TocnaVisina() As Integer

        Return ZgolemenaVisina(3.3)

    End Function 'TocnaVisina

#Region "PrintOptions"

    ''' <summary>
    ''' Starts every filter and flag at a fixed default and changes it only when the matching
    ''' control is set. It then calls ProdPeriodPP, SofMagPP or DnIzvDistrPP, depending on the
    ''' variant.
    ''' </summary>
    Protected Overrides Sub IzvrsiPrikaz()

        ' Both stay Nothing when chSite is checked, so the report gets no date bounds in that
        ' case.
        Dim DatumOd, DatumDo As String


        Dim Podredeno As Podreduvanje = Podreduvanje.PoSifra
        Dim kriteriumPodreduvanjeArt As PodreduvanjeArtikli = PodreduvanjeArtikli.PoSifra
        Dim kakov As KakovReport

        Dim Tipoven As DaNe = DaNe.Da
        ' Collects the ticked document types as one string from DajCekiraniPoNovo.
        Dim kriteriumTipDok As String = lstTipDokProd.DajCekiraniPoNovo()


        kakov = KakovReport.PoArtikl
        Dim lokacija As String
        lokacija = lstReg.DajCekiraniPoNovo()

        Dim grad As String = lstGradovi.DajCekiraniPoNovo()

        Dim ZaSekoePodelba As DaNe = DaNe.Ne
        Dim Pregled As DaNe = DaNe.Da
        Dim Bezkontent As DaNe = DaNe.Ne
        Dim ZbirnaPoPodelbi As DaNe = DaNe.Da
        Dim Prod As DaNe = DaNe.Da
        Dim gotovina As DaNe = DaNe.Da
        Dim SamoArtSoPriem As DaNe = DaNe.Ne
        Dim PrikPaketimbroj As DaNe = DaNe.Ne
        Dim PoArtikl As DaNe = DaNe.Ne

        Dim kodGrupa As String = lstGrupa.DajCekiraniPoNovo()
        Dim kodPodg As String = lstPodg.DajCekiraniPoNovo()

        ' Maps lstPodr.TopIndex to a sort order, by the entry positions set in PopolniListi. For
        ' example, with PPer, index 1 gives PoIme and anything else keeps PoSifra.
        If Me.sKojIzv = "PPer" Or Me.sKojIzv = "DnIzv" Or Me.sKojIzv = "SofMag" Then
            If lstPodr.TopIndex = 1 Then
                Podredeno = Podreduvanje.PoIme
            End If
        ElseIf Me.sKojIzv = "IzvProm" Then
            ' IzvProm uses the article sort: 1 gives PoIme, 2 gives PoBrend, and 0 keeps PoSifra.
            If lstPodr.TopIndex = 1 Then
                kriteriumPodreduvanjeArt = PodreduvanjeArtikli.PoIme
            ElseIf lstPodr.TopIndex = 2 Then
                kriteriumPodreduvanjeArt = PodreduvanjeArtikli.PoBrend

            End If
        Else
            ' PArt and SFakt: 0 gives PoKonto, 1 gives Nema, and 2 or more gives PoDatDok.
            If lstPodr.TopIndex = 0 Then
                Podredeno = Podreduvanje.PoKonto
            ElseIf lstPodr.TopIndex = 1 Then
                Podredeno = Podreduvanje.Nema
            Else
                Podredeno = Podreduvanje.PoDatDok

            End If
        End If

        If chSite.CheckState = CheckState.Unchecked Then
            DatumOd = Convert.ToString(txtOd.Value)
            DatumDo = Convert.ToString(txtDo.Value)
        End If

        If chSoStavki.Checked = False Then
            Tipoven = DaNe.Ne
        End If


        ' Report kind defaults to PoArtikl. PArt switches it to PoKomintent and SFakt to
        ' PoFakturi. IzvProm keeps PoArtikl but sets ZaSekoePodelba.
        If Me.sKojIzv = "PArt" Then
            kakov = KakovReport.PoKomintent
        ElseIf Me.sKojIzv = "SFakt" Then
            kakov = KakovReport.PoFakturi
        ElseIf Me.sKojIzv = "IzvProm" Then
            ZaSekoePodelba = DaNe.Da
        End If

        ' Overrides the kind chosen for the variant. For example, SFakt with chDajTezAmb ticked
        ' sends PoArtArt instead of PoFakturi.
        If chDajTezAmb.Checked = True Then
            kakov = KakovReport.PoArtArt
        End If

        ' Pregled starts as Da. Packaging sets it to Ne and HL sets it to Nisto. The options sit
        ' in one radio group, so only one of these can apply.
        If optPakuv.Checked = True Then
            Pregled = DaNe.Ne
        End If

        If chZbiren.Checked = True Then
            Bezkontent = DaNe.Da
        End If
        If optZTB.Checked = True Then
            ZbirnaPoPodelbi = DaNe.Ne
        End If
        If optZameneti.Checked = True Then
            Prod = DaNe.Ne
        End If
        If optGotPoPresm.Checked = True Then
            gotovina = DaNe.Ne
        End If
        If chSamoArtSoPriem.Checked = True Then
            SamoArtSoPriem = DaNe.Da
        End If

        If chPrikPren.Checked = True Then
            PrikPaketimbroj = DaNe.Da
        End If

        If chPoArt.Checked = True Then
            PoArtikl = DaNe.Da
        End If

        If optHL.Checked = True Then
            Pregled = DaNe.Nisto
        End If

        ' The three tabbed variants share ProdPeriodPP. Values from fields the variant does not
        ' show are passed too.
        If Me.sKojIzv = "PPer" Or Me.sKojIzv = "PArt" Or Me.sKojIzv = "SFakt" Then
            IzvMater.ProdPeriodPP(KadeIzv, Me.txtOrgEd.Text, Me.txtGOrgEd.Text, DatumOd, DatumDo, txtArtOd.Text, txtArtDo.Text, txtKom.Text, Podredeno, kodGrupa, Tipoven, kodPodg, txtLok.Text, kriteriumTipDok, kakov, txtBrand.Text, txtZBrand.Text, txtDrugo1.Text, txtDrugo2.Text, txtDrugo3.Text, txtDrugo4.Text, txtDrugo5.Text, txtPod1.Text, txtPod2.Text, txtPod3.Text, txtPod4.Text, txtPod5.Text, txtPod6.Text, txtPod7.Text, grad, lokacija, txtSifraTip.Text, txtTipKup.Text, txtPat.Text, txtIstTek.Text, txtNivo.Text, Pregled, Bezkontent, Prod, txtDrugo6.Text, txtDrugo7.Text, PrikPaketimbroj, txtSifNal.Text, txtBrNalOd.Text, PoArtikl)

        ElseIf Me.sKojIzv = "SofMag" Then
            ' SofMag sends the warehouse field instead of the group field, along with
            ' ZbirnaPoPodelbi.
            IzvMater.SofMagPP(KadeIzv, txtOrgEd.Text, txtmagOe.Text, DatumOd, DatumDo, txtArtOd.Text, txtArtDo.Text, Podredeno, Pregled, ZbirnaPoPodelbi, txtPod1.Text, txtPod2.Text, txtPod3.Text, txtPod4.Text, txtPod5.Text, txtPod6.Text, txtPod7.Text)
        Else
            ' Reached by DnIzv, IzvProm and any other code.
            IzvMater.DnIzvDistrPP(KadeIzv, txtOrgEd.Text, txtGOrgEd.Text, DatumOd, DatumDo, txtArtOd.Text, txtArtDo.Text, Podredeno, ZaSekoePodelba, txtAmbOd.Text, txtAmbDo.Text, Pregled, kriteriumPodreduvanjeArt, gotovina, SamoArtSoPriem, txtPrev.Text, txtGr.Text, txtPodg.Text)

        End If


    End Sub

    ''' <summary>
    ''' Editing either date unticks chSite, so the next IzvrsiPrikaz sends the dates instead of
    ''' Nothing.
    ''' </summary>
    Private Sub txtOd_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtOd.ValueChanged, txtDo.ValueChanged

        chSite.CheckState = CheckState.Unchecked

    End Sub

    ''' <summary>
    ''' Keeps the organisational unit exclusive with its alternative. With SofMag, a non-empty
    ''' txtOrgEd clears txtmagOe; otherwise it clears txtGOrgEd. The two handlers below clear
    ''' txtOrgEd in the other direction.
    ''' </summary>
    Private Sub txtOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOrgEd.Validated
        If Me.sKojIzv = "SofMag" Then
            If txtOrgEd.Text <> "" Then
                txtmagOe.Text = ""
            End If
        Else
            If txtOrgEd.Text <> "" Then
                txtGOrgEd.Text = ""
            End If
        End If
    End Sub

    ''' <summary>
    ''' A non-empty group entry empties txtOrgEd, so only one of the two filters reaches the report.
    ''' </summary>
    Private Sub txtGOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtGOrgEd.Validated
        If txtGOrgEd.Text <> "" Then
            txtOrgEd.Text = ""
        End If
    End Sub

    ''' <summary>
    ''' A non-empty warehouse entry empties txtOrgEd, the SofMag counterpart of the handler above.
    ''' </summary>
    Private Sub txtmagOe_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtmagOe.Validated
        If txtmagOe.Text <> "" Then
            txtOrgEd.Text = ""
        End If
    End Sub


    ''' <summary>
    ''' When ticked, clears and hides the group and subgroup lists, so IzvrsiPrikaz sends no group
    ''' filter with PoArtArt. Unticking shows the lists again but does not restore the cleared
    ''' ticks.
    ''' </summary>
    Private Sub chDajTezAmb_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chDajTezAmb.CheckedChanged
        If chDajTezAmb.Checked = True Then
            lblGrupa1.Visible = False
            lblPodg1.Visible = False
            lstPodg.Decekiraj()
            lstPodg.Visible = False


            lstGrupa.Decekiraj()
            lstGrupa.Visible = False

        Else
            lblGrupa1.Visible = True
            lblPodg1.Visible = True
            lstPodg.Visible = True
            lstGrupa.Visible = True
        End If
    End Sub

    ''' <summary>
    ''' Only in SFakt, ticking chPoArt hides the sort list and its label. lstPodr.TopIndex is still
    ''' read in IzvrsiPrikaz.
    ''' </summary>
    Private Sub chPoArt_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chPoArt.CheckedChanged
        If Me.sKojIzv = "SFakt" Then
            lblPodr.Visible = Not chPoArt.Checked
            lstPodr.Visible = Not chPoArt.Checked
        End If
    End Sub

#End Region

    ''' <summary>
    ''' Selects the report variant. Every branch in this class compares against the stored code.
    ''' </summary>
    Public Property KojIzv() As String
        Get
            Return Me.sKojIzv
        End Get
        Set(ByVal Value As String)
            Me.sKojIzv = Value
        End Set
    End Property

    ''' <summary>
    ''' Returns eight left-menu keys, the first of which is empty.
    ''' </summary>
    Protected Overrides Function DefMeniLevo() As String()
        Dim peretci() As String
        peretci = New String() {"", "a-dnizvdistr_PP", "a-izvprom_PP", "a-prod_per_art", "a-prod_sofmag", "h-F8p", "h-F11", "h-F12"}
        Return (peretci)
    End Function

End Class

' Builds a report filter form and turns the user's choices into one call to IzvMater.AAnalMatArt.
' NacrtajEkran lays out the fields on a left panel and in a set of tabs. DrugoLoad then fills in
' captions, defaults and control names, and applies privilege filtering. Before display,
' IzvrsiPredPrikaz resolves the allowed organisational units. IzvrsiPrikaz then converts check
' boxes, text codes and list selections into report arguments. The Validated and ValueChanged
' handlers keep pairs of fields consistent while the user edits.
Imports WTrgP.UnvFunkcii
Public Class PodgAnalMatArt
    Dim cPrivFilt As PrivFilt
    ''' <summary>
    ''' Read once per form instance from the stored parameters. When it equals "S", NacrtajEkran
    ''' creates txtSpremac with a description label instead of the plain txtSpremil, and
    ''' IzvrsiPrikaz reads the preparer from whichever of the two was created.
    ''' </summary>
    Dim Spremil_Dokr As String = TekParam.ZemiStr("Spremil_Dokr").Trim

    Sub New(ByVal AktMoznost As String)
        ' Passes an empty first argument and the current option to the base form before the
        ' designer controls are initialised.
        MyBase.New("", AktMoznost)
        InitializeComponent()
    End Sub
    Protected Overrides Function ImeIzvestaj() As String
    End Function 'ImeIzvestaj
    Protected Overrides Function ImeInterno() As String
        ' Combines modPrv.ImeNaUserot with a fixed suffix, so each value of ImeNaUserot yields its
        ' own internal name.
        Return modPrv.ImeNaUserot & "AnalMatArt"
    End Function
    Protected Overrides Function PregledKadeDef() As String
        ' Gives the same "G" code that IzvrsiPrikaz passes as the first argument of AAnalMatArt.
        Return "G"
    End Function

    Protected Overrides Sub NacrtajEkran()

        ' The error provider must know its container before any field is added, so that validation
        ' errors attach to this form.
        GreskaProv.ContainerControl = Me

        OpstiPodatociForma("meni-anal_mat_dok", 550, TekProm.fontTekNum, 9, 880)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)

        NovContainer(pnlLev)
        NovBezGroup()
        NadoluTekMe(0.01)
        ' Article, org unit, group, date, document and order type fields go into one ungrouped
        ' column on the left panel.
        DodPoleOpisMe("p-art_od", 6, lblArt, txtArtOd, lblImeArt, 10)

        DodPoleOpisMe("p-OE", 6, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)
        DodPoleOpisMe("p-gr_orged", 6, lblGOrgEd, txtGOrgEd, lblGImeOrgEd, 10)
        DodPoleMe("m-datdok", 8, lblOd, txtOd)
        ' Reuses lblOd as the caption, so the from/to date pair shares one label; the document
        ' number and order fields below follow the same pattern.
        DodPoleMeDesnoTxt(1, 8, lblOd, txtDo)
        DodPoleMe("prazen", 9, lblch, chSite)
        ' chDatVnes sits beside chSite; DrugoLoad later aligns it under txtDo.
        DodPoleMeDesnoTxt(1, 9, lblch, chDatVnes)
        DodPoleOpisMe("p-TD", 6, lblTipDok, txtTipDok, lblImeTipDok, 10)
        DodPoleOpisMe("p-TN", 6, lblTipNal, txtTipNal, lblImeTipNal, 10)
        DodPoleOpisMe("p-VlIz", 2, lblVlIz, txtVlIz, lblOpisVlIz, 15)
        ZavrsiNovBezGroup()

        NovContainer(pnlDesen)
        ' The right panel holds one tab control with five tabs: basic filters, article divisions,
        ' client divisions, order fields and other filters.
        NovTabCelAnchorGore(MojTabCel, 570)
        NovTabEden("prazen", MojTabOsnoven, MojTabCel)
        NovContainer(MojTabOsnoven)
        NovGroup(grboxDesnoDrugo, MojTabOsnoven, "prazen")
        DodPole("m-brdok", 6, lblBrDok, txtBrDokOd)
        DodPoleDesnoTxt(1, 6, lblBrDok, txtBrDokDo)

        DodPoleOpis("komint", 6, lblKomint, txtKomint, lblImeKomint, 10)
        DodPole("m-obj", 18, lblSifra_Obj, lstObj)

        DodPoleOpis("p-org_ed_pren", 6, lblPrOrgEd, txtPrOrgEd, lblPrImeOrgEd, 10)
        DodPoleOpis(AltIm.NajdiOpcImeMaska("m-patnik"), 6, lblPatnik, txtPat, lblImePat, 10)
        DodPoleOpis(AltIm.NajdiOpcImeMaska("p-prodmst"), 6, lblSifMst, txtSifMest, lblImeMst, 15)
        DodPole("prazen", 15, lblChTipKup, chTipKup)
        DodPole("p-TipKom", 12, lblTipKomint, lstTipKomint)
        DodPole("prazen", 18, lblSamoFisc, chSamoFisc)
        DodPole("prazen", 18, lblSamoNeFisc, chSamoNeFisc)
        ZavrsiGroup(400)

        NovGroup(grboxPoArtikli, MojTabOsnoven, "p-po_art")

        DodPoleOpis(AltIm.NajdiOpcImeMaska("p-komint_dob"), 6, lblKom, txtKom, lblImeKom, 10)
        DodPoleOpis("Grupa", 6, lblGr, txtGr, lblImeGr, 10)
        DodPoleOpis(AltIm.NajdiOpcImeMaska("Podgrupa"), 6, lblPodg, txtPodg, lblImePodg, 10)
        DodPole("Lokacija", 10, lblLok, txtLok)
        DodPoleOpis(AltIm.NajdiOpcImeMaska("brend"), 6, lblBrend, txtBrend, lblImeBrend, 10)
        DodPole("prazen", 10, lblChArt, chArt)
        DodPole("prazen", 10, lblUsl, chUsl)
        ZavrsiGroup(400)

        NovTabEden("p-pod_art", MojTabPodelba, MojTabCel)
        NovContainer(MojTabPodelba)
        NovGroup(grboxPodArt, "prazen")
        DodPoleOpis(AltIm.NajdiOpcImeMaska("p-pod_art1"), 4, lblDr1, txtDrugo1, lblImeDr1, 15)
        DodPoleOpis(AltIm.NajdiOpcImeMaska("p-pod_art2"), 4, lblDr2, txtDrugo2, lblImeDr2, 15)
        DodPoleOpis(AltIm.NajdiOpcImeMaska("p-pod_art3"), 4, lblDr3, txtDrugo3, lblImeDr3, 15)
        DodPoleOpis(AltIm.NajdiOpcImeMaska("p-pod_art4"), 4, lblDr4, txtDrugo4, lblImeDr4, 15)
        DodPoleOpis(AltIm.NajdiOpcImeMaska("p-pod_art5"), 4, lblDr5, txtDrugo5, lblImeDr5, 15)
        DodPoleOpis(AltIm.NajdiOpcImeMaska("p-pod_art6"), 4, lblDr6, txtDrugo6, lblImeDr6, 15)
        DodPoleOpis(AltIm.NajdiOpcImeMaska("p-pod_art7"), 4, lblDr7, txtDrugo7, lblImeDr7, 15)

        ZavrsiGroup(390)

        NovTabEden("p-pod_kom", MojTabKDrugo, MojTabCel)
        NovContainer(MojTabKDrugo)
        NovBezGroup()
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("meni-kdr1"), 4, lblPod1, txtPod1, lblImePod1, 10)
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("meni-kdr2"), 4, lblPod2, txtPod2, lblImePod2, 10)
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("meni-kdr3"), 4, lblPod3, txtPod3, lblImePod3, 10)
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("podelba4"), 4, lblPod4, txtPod4, lblImePod4, 10)
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("podelba5"), 4, lblPod5, txtPod5, lblImePod5, 10)
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("podelba6"), 4, lblPod6, txtPod6, lblImePod6, 10)
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("podelba7"), 4, lblPod7, txtPod7, lblImePod7, 10)
        ZavrsiNovBezGroup()

        NovTabEden("p-nalog", MojTabPrv, MojTabCel)
        NovContainer(MojTabPrv)

        NovGroup(grboxPodr, MojTabPrv, "prazen")
        DodPole("m-brnal", 8, lblBrNalOd, txtBrNalOd)
        DodPoleDesnoTxt(1, 8, lblBrNalOd, txtBrNalDo)
        DodPole("m-datnal", 8, lblDatNalOd, txtDatNalOd)
        DodPoleDesnoTxt(1, 8, lblDatNalOd, txtDatNalDo)
        DodPole("prazen", 12, lblch1, chSite1)
        ZavrsiGroup(450)

        NovTabEden("p-dr_filtri", MojTabIznos, MojTabCel)
        NovContainer(MojTabIznos)
        NovBezGroup()

        DodPoleOpisMe("m-kto_anal", 8, lblKto, txtKto, lblImeKto, 10)
        DodPoleMe("p-dog_br", 10, lblDogBr, txtDogBr)
        DodPoleMe("p-operator", 8, lblOperator, txtOperator)

        DodPoleMe(AltIm.NajdiOpcImeMaska("p-grad"), 12, lblGradovi, lstGradovi)
        NadoluTekMe(2)
        DodPoleOpisMe("m-nivo", 6, lblNivo, txtNivo, lblImeNivo, 10)
        DodPoleMe("prazen", 15, lblKFNivo, chKFNivo)
        ' Only one of txtSpremac or txtSpremil is added to the layout, depending on the stored
        ' parameter, so code that reads the preparer must check the same flag.
        If Spremil_Dokr = "S" Then
            DodPoleOpisMe("mp-spremil", 6, lblSpremac, txtSpremac, lblOpisSpremac, 10)

        Else
            DodPoleMe("mp-spremil", 6, lblSpremil, txtSpremil)

        End If

        DodPoleOpisMe("prevoznik", 6, lblPrev, txtPrev, lblImePrev, 10)

        DodPoleMe("prazen", 15, lblNemaKomint, chNemaKomint)
        DodPoleMe("prazen", 15, lblNemaPatnik, chNemaPatnik)
        DodPoleOpisMe("m-region", 4, lblRegion, txtRegion, lblImeRegion, 10)
        ZavrsiNovBezGroup()
        ' Closes the last container so the layout built above takes effect.
        DefContainer()

    End Sub
    Protected Overrides Sub DrugoLoad()
        Me.ActiveControl = txtArtOd
        chSite.Text = resTek.GetStrRob("p-check")
        lblOpisVlIz.Text = resTek.GetStrRob("p-lblvliz")
        chSite1.Text = resTek.GetStrRob("p-check")
        ' The dates are assigned before chSite1 is checked, because the ValueChanged handler
        ' clears chSite1. In the reverse order, the order-date filter would start unchecked.
        Me.txtDatNalOd.Value = DatVre.PrvDatumGod(Now)
        Me.txtOd.Value = DatVre.PrvDatumGod(Now)
        ' A CheckState of 1 is Checked, so the order date range is ignored by default until the
        ' user changes a date.
        Me.chSite1.CheckState() = 1I
        chTipKup.Text = resTek.GetStrRob("p-kontra")
        PopolniListi()

        ' A forced org unit restriction wins and locks both org fields. Otherwise the default org
        ' unit is used, then the default group. If none of these is set, org unit "1" is used.
        If Zemi.OgraniciSamoNaOrgedIzv <> "" Then
            Me.txtOrgEd.Text = Zemi.OgraniciSamoNaOrgedIzv
            Me.txtOrgEd.ReadOnly = True
            Me.txtGOrgEd.ReadOnly = True
        ElseIf TekParam.DefOrg <> "" Then
            Me.txtOrgEd.Text = TekParam.DefOrg
        ElseIf TekParam.DefGrOrg <> "" Then
            Me.txtGOrgEd.Text = TekParam.DefGrOrg
        Else
            Me.txtOrgEd.Text = "1"
        End If
        ' chArt is moved onto the same row as chUsl, just below the brand field. Both start
        ' checked, which IzvrsiPrikaz reads as "all".
        chUsl.Top = txtBrend.Top + 20
        chArt.Left = lblUsl.Left
        chArt.BringToFront()
        chArt.Top = chUsl.Top
        chArt.Checked = True
        chUsl.Checked = True
        chArt.Text = resTek.GetStrRob("meni-art")
        chUsl.Text = resTek.GetStrRob("p-usl")
        chSamoFisc.Text = resTek.GetStrRob("p-samo_fisc")
        chSamoNeFisc.Text = resTek.GetStrRob("p-samo_nefisc")
        chKFNivo.Text = resTek.GetStrRob("p-kontra")
        ' These two check boxes stay hidden until the level field or the transfer org field gets
        ' text (see txtNivo_Validated and Proveri).
        chKFNivo.Visible = False
        chTipKup.Visible = False
        grboxOpcii.Top = grpKadePrikazi.Top - 85
        grboxOpcii.Left = grpKadePrikazi.Left + grpKadePrikazi.Width + 10
        grboxDesnoDrugo.Top -= 5
        grboxPoArtikli.Top -= 5
        chNemaKomint.Text = resTek.GetStrRob("p-bez_komint")
        chNemaPatnik.Text = resTek.GetStrRob("p-bez_patnik")
        chDatVnes.Left = txtDo.Left
        chDatVnes.Text = resTek.GetStrRob("p-po_datvnes")
        lstGradovi.Height = 80
        lstGradovi.Width = 200
        lstGradovi.PopolniLista("Grad")
        ' "S" is the default direction; IzvrsiPrikaz maps it to VlezIzlez.Site.
        txtVlIz.Text = "S"
        ' The renaming runs before PostaviPrivFilt, so the fixed names are already in place when
        ' cPrivFilt.RazresiPrivil receives the form.
        IminjataPostavi()
        PostaviPrivFilt()
        grpKadePrikazi.Visible = False
    End Sub

    ''' <summary>
    ''' Gives each filter control a short fixed Name that does not depend on its field name.
    ''' </summary>
    Private Sub IminjataPostavi()
        txtOrgEd.Name = "tOrgEd"
        txtGOrgEd.Name = "tGOrgEd"
        txtTipDok.Name = "tTipDok"
        txtVlIz.Name = "tVlIz"
        txtTipNal.Name = "tTipNal"
        txtBrNalOd.Name = "tBrNalOd"
        txtBrNalDo.Name = "tBrNalDo"
        txtBrDokOd.Name = "tBrDokOd"
        txtBrDokDo.Name = "tBrDokDo"
        txtKomint.Name = "tKomint"
        txtPrOrgEd.Name = "tPrOrgEd"
        chSamoFisc.Name = "cSamoFisc"
        chSamoNeFisc.Name = "cSamoNeFisc"
        txtPat.Name = "tPat"
        txtArtOd.Name = "tArtOd"
        txtDrugo1.Name = "tDrugo1"
        txtDrugo2.Name = "tDrugo2"
        txtDrugo3.Name = "tDrugo3"
        txtDrugo4.Name = "tDrugo4"
        txtDrugo5.Name = "tDrugo5"
        txtKom.Name = "tKom"
        txtGr.Name = "tGr"
        txtPodg.Name = "tPodg"
        txtNivo.Name = "tNivo"
        txtSifMest.Name = "tSifMest"
        txtLok.Name = "tLok"
        chNemaKomint.Name = "cNemaKomint"
        chNemaPatnik.Name = "cNemaPatnik"
        chArt.Name = "cArt"
        chUsl.Name = "cUsl"
        lstTipKomint.Name = "olbTipKomint"
        btnEkran.Name = "bEkran"
        btnPreview.Name = "bPreview"
        btnPrint.Name = "bPrint"
        txtOd.Name = "dtOd"
        txtDo.Name = "dtDo"
        txtSpremil.Name = "tSpremil"
        txtPrev.Name = "tPrev"
        txtKto.Name = "tKto"
        txtPod1.Name = "tPod1"
        txtPod2.Name = "tPod2"
        txtPod3.Name = "tPod3"
        txtPod4.Name = "tPod4"
        txtPod5.Name = "tPod5"
        txtPod6.Name = "tPod6"
        txtPod7.Name = "tPod7"
        txtRegion.Name = "tRegion"
    End Sub

    Protected Overrides Sub NaknPoPotv()
        ' Returns focus to the first article field after confirmation, as DrugoLoad does on load.
        Me.ActiveControl = txtArtOd
    End Sub
    Protected Overrides Function TocnaVisina() As Integer
        Return ZgolemenaVisina(2.9)
    End Function
    Private Sub PopolniListi()

        Dim alKom As New ArrayList
        ' Item 0 has an empty code and is the initial selection, so by default the client type
        ' filter is off.
        lstTipKomint.Font = New Font(TekProm.fontTekNum, 9)


        With alKom
            .Add(New ArrListBox(resTek.GetStrRob("m-za_site"), ""))
            .Add(New ArrListBox(resTek.GetStrRob("m-kupuvac"), "Kupuva~"))
            .Add(New ArrListBox(resTek.GetStrRob("m-dobavuvac"), "Dobavuva~"))
            .Add(New ArrListBox(resTek.GetStrRob("m-prenosnica"), "Prenosnica"))
        End With

        With lstTipKomint
            ' DisplayMember and ValueMember name the ArrListBox properties that give each item's
            ' caption and code.
            .DataSource = alKom
            .DisplayMember = "getIme"
            .ValueMember = "getKod"
        End With
        lstTipKomint.BorderStyle = BorderStyle.FixedSingle
        lstTipKomint.SelectedIndex = 0
    End Sub

    Protected Overrides Function IzvrsiPredPrikaz() As Boolean
        Dim XOrgEd() As String
        ' DajOrgEdPrivil fills XOrgEd from the org unit, the group and the transfer org unit. The
        ' result is stored as the set of org units the report is limited to, and display always
        ' continues because the function returns True.
        UnvFunkcii.DajOrgEdPrivil(XOrgEd, txtOrgEd.Text, txtGOrgEd.Text, "", txtPrOrgEd.Text, "", "")
        IzvestajotESoOrgEd = True
        SakamIzvZaOrgEd = XOrgEd
        Return True
    End Function
    Protected Overrides Sub IzvrsiPrikaz()

        ' Poteg is compared with each Checked value, so a condition holds only for a checked box.
        Dim Poteg As Boolean = True
        Dim KFNivo As DaNe = DaNe.Ne
        Dim BezTDNP As DaNe = DaNe.Ne
        Dim SamoFisc As DaNe = DaNe.Ne
        Dim SamoNeFisc As DaNe = DaNe.Ne
        Dim TipMU As MaterUsl
        Dim BezKomitent As DaNe = DaNe.Ne
        Dim BezPatnikk As DaNe = DaNe.Ne
        Dim Sporedba As String = "D"
        ' Taken before any other step, as the cities currently ticked in lstGradovi.
        Dim Gradovi As String = lstGradovi.DajCekiraniPoNovo
        Dim Grupiraj As GrupirajPo = GrupirajPo.PoDokument
        Dim BezLoko As DaNe = DaNe.Ne
        Dim GOrgEd, NizaOrgEd, nizaNA As String
        '25-08-2010
        Dim Spremil As String
        Spremil = txtSpremil.Text
        If Spremil_Dokr = "S" Then
            Spremil = txtSpremac.Text
        End If
        '***
        Dim tVlIzlVlez As VlezIzlez
        Dim Objekt As String = ""
        ' Both an empty code and "0" mean that no object is selected, and Objekt stays empty.
        If lstObj.SelektiranaSifra <> "" AndAlso lstObj.SelektiranaSifra <> "0" Then
            Objekt = lstObj.SelektiranaSifra
        End If

        If chTipKup.Checked = Poteg Then
            BezTDNP = DaNe.Da
        End If
        If chNemaKomint.Checked = Poteg Then
            BezKomitent = DaNe.Da
            ' When "no client" is ticked, any client code typed earlier is cleared before it can
            ' reach the report call. The traveller field below is cleared the same way.
            txtKomint.Text = ""
        End If
        If chNemaPatnik.Checked = Poteg Then
            BezPatnikk = DaNe.Da
            txtPat.Text = ""
        End If
        If chDatVnes.Checked = Poteg Then
            ' "D" compares by the document date and "V" by the entry date.
            Sporedba = "V"
        End If
        ' Articles alone give Materijali and services alone give Uslugi. Both checked or both
        ' unchecked give Site. For example, chArt=1 and chUsl=1 fall through to Site.
        If chArt.CheckState = 1 AndAlso chUsl.CheckState = 0 Then
            TipMU = MaterUsl.Materijali
        ElseIf chArt.CheckState = 0 AndAlso chUsl.CheckState = 1 Then
            TipMU = MaterUsl.Uslugi
        Else
            TipMU = MaterUsl.Site
        End If
        If txtVlIz.Text = "V" Then
            tVlIzlVlez = VlezIzlez.Vlez
        ElseIf txtVlIz.Text = "I" Then
            tVlIzlVlez = VlezIzlez.Izlez
        ElseIf txtVlIz.Text = "S" Then
            tVlIzlVlez = VlezIzlez.Site
        End If

        Dim Datum1 As String
        Dim Datum2 As String
        ' When the "all" box is checked, Datum1 and Datum2 stay Nothing, and the report gets no
        ' document date range. The order dates follow the same rule with chSite1.
        If chSite.CheckState = 0 Then
            Datum1 = Convert.ToString(txtOd.Value)
            Datum2 = Convert.ToString(txtDo.Value)
        End If
        Dim DNOd As String
        Dim DNDo As String
        If chSite1.CheckState = 0 Then
            DNOd = Convert.ToString(txtDatNalOd.Value)
            DNDo = Convert.ToString(txtDatNalDo.Value)
        End If
        ' The item at TopIndex is selected, and TopIndex itself picks the code. Index 0 gives an
        ' empty string, index 4 gives "9", and any other index is passed as its number in text, so
        ' index 2 gives "2". The ArrListBox codes are not used here.
        Dim komi As Integer = lstTipKomint.TopIndex
        lstTipKomint.SetSelected(komi, True)
        Dim tKomint As String
        If lstTipKomint.TopIndex = 0 Then
            tKomint = ""
        ElseIf lstTipKomint.TopIndex = 4 Then
            tKomint = "9"
        Else
            tKomint = lstTipKomint.TopIndex
        End If
        ' An org unit takes precedence. If a group alone is filled, its member list is loaded and
        ' the label is built as code plus name, for example "5 Name". If both are empty, all three
        ' values stay Nothing.
        If txtOrgEd.Text.Trim <> "" Then
            GOrgEd = txtOrgEd.Text.Trim
            NizaOrgEd = ""
            nizaNa = ""
        ElseIf txtGOrgEd.Text.Trim <> "" And txtOrgEd.Text.Trim = "" Then
            Dim BazaGO As New BazaGrOrg
            Dim oGreski As Greski
            ' NizaOrgEd is set only if the group record loads as existing; otherwise it stays
            ' Nothing while nizaNa is still filled.
            If BazaGO.Podigni(txtGOrgEd.Text, PodigniOpcii.Postoecki, oGreski) = Poteg Then
                NizaOrgEd = BazaGO.DajNizaOrgEd
            End If
            nizaNa = txtGOrgEd.Text.Trim & " " & lblGImeOrgEd.Text.Trim
            GOrgEd = ""
        End If
        ' The fiscal-only and non-fiscal-only flags are set independently, so both can be Da at
        ' once.
        If chSamoFisc.Checked = Poteg Then
            SamoFisc = DaNe.Da
        End If
        If chSamoNeFisc.Checked = Poteg Then
            SamoNeFisc = DaNe.Da
        End If
        If chKFNivo.CheckState = 1 Then
            KFNivo = DaNe.Da
        End If
        ' The three DaNe.Ne values and the seven zeros are fixed and are not taken from any
        ' control on this form.
        IzvMater.AAnalMatArt("G", txtTipNal.Text.Trim, txtTipDok.Text.Trim, GOrgEd, txtPrOrgEd.Text, txtBrNalOd.Text, txtBrNalDo.Text, txtBrDokOd.Text, txtBrDokDo.Text, Datum1, Datum2, DNOd, DNDo, txtKomint.Text, tVlIzlVlez, tKomint, txtArtOd.Text, txtKom.Text, txtGr.Text, txtPodg.Text, txtLok.Text.Trim, TipMU, NizaOrgEd, nizaNa, SamoFisc, txtNivo.Text, KFNivo, txtPat.Text, txtSifMest.Text, txtDrugo1.Text, txtDrugo2.Text, txtDrugo3.Text, txtDrugo4.Text, txtDrugo5.Text, txtDrugo6.Text, txtDrugo7.Text, BezKomitent, BezPatnikk, txtOperator.Text, Objekt, Sporedba, Gradovi, Spremil, txtPrev.Text, DaNe.Ne, DaNe.Ne, DaNe.Ne, 0, 0, 0, 0, 0, 0, 0, txtKto.Text, txtPod1.Text, txtPod2.Text, txtPod3.Text, txtPod4.Text, txtPod5.Text, txtPod6.Text, txtPod7.Text, txtBrend.Text, txtDogBr.Text.Trim, txtRegion.Text)

    End Sub
    Private Sub txtOd_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOd.ValueChanged, txtDo.ValueChanged
        ' Editing either document date sets CheckState to 0 (unchecked), so the range entered is
        ' actually applied.
        chSite.CheckState() = 0
    End Sub
    Private Sub txtDatNalOd_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDatNalOd.ValueChanged, txtDatNalDo.ValueChanged
        chSite1.CheckState() = 0
    End Sub
    ''' <summary>
    ''' The group and org unit fields exclude each other: a non-empty value in one clears the other
    ''' when validated.
    ''' </summary>
    Private Sub txtGOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtGOrgEd.Validated
        If txtGOrgEd.Text.Trim <> "" Then
            txtOrgEd.Text = ""
        End If
    End Sub
    Private Sub txtOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOrgEd.Validated
        If txtOrgEd.Text.Trim <> "" Then
            txtGOrgEd.Text = ""
        End If
    End Sub
    ''' <summary>
    ''' The level-related check box is shown only while a level is entered. Clearing the level also
    ''' unchecks it, so a hidden box never adds the KFNivo flag.
    ''' </summary>
    Private Sub txtNivo_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtNivo.Validated
        If txtNivo.Text.Trim <> "" Then
            chKFNivo.Visible = True
        Else
            chKFNivo.CheckState = 0
            chKFNivo.Visible = False
        End If
    End Sub
    ''' <summary>
    ''' Shows ch when txt has non-blank text. Otherwise it unchecks and hides ch, the same rule as
    ''' txtNivo_Validated.
    ''' </summary>
    Private Function Proveri(ByVal txt As System.Windows.Forms.TextBox, ByVal ch As OpstCheckBox) As String
        If txt.Text.Trim <> "" Then
            ch.Visible = True
        Else
            ch.CheckState = 0
            ch.Visible = False
        End If
    End Function
    Private Sub txtPrOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPrOrgEd.Validated
        ' chTipKup is shown only with a transfer org unit, and only then can it set BezTDNP.
        Proveri(txtPrOrgEd, chTipKup)
    End Sub

    ''' <summary>
    ''' Ticking "no client" empties the client code. txtKomint_Validated does the reverse and
    ''' unticks the box once a code is typed. The traveller pair below follows the same rule.
    ''' </summary>
    Private Sub chNemaKomint_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles chNemaKomint.Validated
        Dim Poteg As Boolean = True
        If chNemaKomint.Checked = Poteg Then
            txtKomint.Text = ""
        End If
    End Sub

    Private Sub chNemaPatnik_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles chNemaPatnik.Validated
        Dim Poteg As Boolean = True
        If chNemaPatnik.Checked = Poteg Then
            txtPat.Text = ""
        End If
    End Sub
    ''' <summary>
    ''' Holds the last client code used to fill lstObj. It starts as Nothing, which VB compares
    ''' equal to "", so a first validation with an empty field leaves the list untouched.
    ''' </summary>
    Dim bBeseKom As String
    Private Sub txtKomint_Validated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtKomint.Validated
        If txtKomint.Text <> "" Then
            chNemaKomint.Checked = False
        End If
        Dim brKomint As String = txtKomint.Text.Trim
        ' The object list is rebuilt only when the trimmed code changes. Entering "123" after a
        ' blank field clears the list and reloads it for 123. Validating "123" again does nothing,
        ' and clearing the field empties the list without reloading it.
        If bBeseKom <> brKomint Then
            lstObj.BrisiCelaLista()
            If brKomint <> "" Then
                UnvKomObj.KomObjZemi(brKomint, lstObj)
            End If
            bBeseKom = brKomint
        End If
    End Sub

    Private Sub txtPatnik_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPat.Validated
        If txtPat.Text <> "" Then
            chNemaPatnik.Checked = False
        End If
    End Sub

    Private Sub PostaviPrivFilt()
        ' Each division, client division and txtKom field is given a privilege name before
        ' RazresiPrivil is called with the form and the current option.
        txtDrugo1.PrivFiltIme = PrivFilt.IminjaPrivil.PodelArt1
        txtDrugo2.PrivFiltIme = PrivFilt.IminjaPrivil.PodelArt2
        txtDrugo3.PrivFiltIme = PrivFilt.IminjaPrivil.PodelArt3
        txtDrugo4.PrivFiltIme = PrivFilt.IminjaPrivil.PodelArt4
        txtDrugo5.PrivFiltIme = PrivFilt.IminjaPrivil.PodelArt5
        txtPod1.PrivFiltIme = PrivFilt.IminjaPrivil.PodelKup1
        txtPod2.PrivFiltIme = PrivFilt.IminjaPrivil.PodelKup2
        txtPod3.PrivFiltIme = PrivFilt.IminjaPrivil.PodelKup3
        txtPod4.PrivFiltIme = PrivFilt.IminjaPrivil.PodelKup4
        txtPod5.PrivFiltIme = PrivFilt.IminjaPrivil.PodelKup5
        txtPod6.PrivFiltIme = PrivFilt.IminjaPrivil.PodelKup6
        txtPod7.PrivFiltIme = PrivFilt.IminjaPrivil.PodelKup7
        txtKom.PrivFiltIme = PrivFilt.IminjaPrivil.Kto
        cPrivFilt = New PrivFilt
        cPrivFilt.RazresiPrivil(Me, AktMoznost)
    End Sub
    Protected Overrides Function DefMeniLevo() As String()
        ' arr(11) holds twelve entries, indexed 0 to 11, and the empty strings at 0, 3 and 7 are
        ' returned as they are.
        Dim arr(11) As String
        arr(0) = ""
        arr(1) = "a-ispfakt"
        arr(2) = "a-kalk"
        arr(3) = ""
        arr(4) = "a-anal_devfakt"
        arr(5) = "a-anal_devkalk"
        arr(6) = "a-anal_naracki"
        arr(7) = ""
        arr(8) = "a-kartart"
        arr(9) = "h-F8p"
        arr(10) = "h-F11"
        arr(11) = "h-F12"
        Return arr
    End Function
End Class

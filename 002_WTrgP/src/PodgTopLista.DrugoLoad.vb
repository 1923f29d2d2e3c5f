' Prepares a report-filter form when it loads: default values, labels, list contents, layout and
' visibility, chosen by the report kind in sKojTop, the KojaFirma value and the current user's
' privileges. DrugoLoad runs as one long ordered sequence: it fills the lists, places group boxes
' relative to each other, applies privilege restrictions, builds the parallel-database list, and
' only then wires the radio-button handlers. DodajPanelGrKupArt separately groups btnGrArt and
' btnGrKup into pnlGrArtKup when PrikGrKup is "D". DrugoLoad also sets those buttons' sizes and
' the panel's colour, so whichever of the two runs later decides those values.
Imports WTrgP.UnvFunkcii

Partial Public Class PodgTopLista
    Inherits PodgOpst

    ''' <summary>
    ''' Only when PrikGrKup is exactly "D" are the two buttons sized, positioned inside pnlGrArtKup
    ''' and the panel added to the form; otherwise the panel is never added here. The chkBezPromet
    ''' caption is set in either case.
    ''' </summary>
    Private Sub DodajPanelGrKupArt()
        If PrikGrKup = "D" Then
            btnGrArt.Size = New System.Drawing.Size(35, 20)
            btnGrArt.Location = New System.Drawing.Point(5, 48)
            btnGrKup.Size = New System.Drawing.Size(35, 20)
            btnGrKup.Location = New System.Drawing.Point(4, 5)
            With pnlGrArtKup
                .Size = New System.Drawing.Size(130, 90)
                .Location = New System.Drawing.Point(210, 440)
                .Controls.AddRange(New Control() {btnGrArt, btnGrKup})
                ' DrugoLoad later assigns a different BackColor and sets both buttons to 110 by
                ' 40, so these values hold only if this method runs after it.
                .BackColor = Color.FromArgb(214, 214, 231)
            End With
            Me.Controls.AddRange(New Control() {pnlGrArtKup})
        End If
        chkBezPromet.Text = resTek.GetStrRob("p-bez_promet")
    End Sub

    Protected Overrides Sub DrugoLoad()
        Dim i As Integer

        Dim ImaParen As Boolean = True

        Me.ActiveControl = txtOrgEd
        ' A non-empty OgraniciSamoNaOrgedIzv fixes the org-unit filter to that value and makes
        ' both org-unit text boxes read-only; an empty one leaves them editable, with the default
        ' taken from TekParam.DefOrg through Konv.ObjVoStr.
        If Not Zemi.OgraniciSamoNaOrgedIzv = "" Then
            Me.txtOrgEd.Text = Zemi.OgraniciSamoNaOrgedIzv
            Me.txtOrgEd.ReadOnly = True
            Me.txtGOrgEd.ReadOnly = True
        Else
            Me.txtOrgEd.Text = Konv.ObjVoStr(TekParam.DefOrg)
        End If

        optKup.Checked = True
        optUl.Text = resTek.GetStrRob("kolkubrand")
        ' For OptimZal, chSite is unchecked as well as hidden, so a hidden checked state cannot
        ' carry into the report, and txtKoef starts at "1".
        If sKojTop = "OptimZal" Then
            chSite.Checked = False
            chSite.Visible = False
            lblOpisDenovi.Text = resTek.GetStrRob("p-denovi")
            txtKoef.Text = "1"
        Else
            chSite.Text = resTek.GetStrRob("p-check")
        End If
        txtDenovi.Text = "10"
        txtZapisi.Text = "100000"
        chStandKol.CheckState = CheckState.Checked

        PopolniListi()

        ' SetSelected throws ArgumentOutOfRangeException if lstPodr has fewer than five items, so
        ' PopolniListi must have filled it first with at least that many. For ProdPoKup and
        ' BrandTopPoMes the second item is selected instead of the fifth.
        If sKojTop <> "ProdPoKup" And sKojTop <> "BrandTopPoMes" Then
            lstPodr.SetSelected(4, True)
        Else
            lstPodr.SetSelected(1, True)
            chStavki.Text = resTek.GetStrRob("p-stavki")
        End If


        With lstPodr
            .Height = .Height + 5
        End With

        With lstOrgEd
            .Height = 60
            .Width = 200
            .PopolniLista("OrgEd")
        End With

        With lstTipKup
            .Height = 60
            .Width = 200
            .PopolniLista("Gtipkup")
        End With

        chPoMes.Text = resTek.GetStrRob("p-po_meseci")
        If sKojTop = "ProdPoKup" Then
            chPrikKolic.Text = resTek.GetString("p-prik_kolic")
            chPrikBKolic.Text = resTek.GetStrRob("p-prik_ul")
        End If
        chPoOrgEd.Text = resTek.GetStrRob("p-po_orged")
        chNovaStrana.Text = resTek.GetStrRob("p-kupuv_str")
        chSubBrand.Text = resTek.GetStrRob("p-sub_brand")
        If KojaFirma = "MIA" Then
            chRazbij.Checked = True
        End If
        ' For this KojaFirma value several display options are preset, and chStandKol, which was
        ' checked just above, is cleared again.
        If KojaFirma = "CALNOREL" Then
            chDatVnes.Checked = True
            chPrikRazlCena.Checked = True
            chStandKol.Checked = False
            chSoPodgr.Checked = True
            chPoEdMera.Checked = True
            chPrikTezina.Checked = True
        Else
            ' CALNOREL keeps the from date the form starts with; every other company gets
            ' DatVre.PrvDatumGod(Now).
            txtOd.Value = DatVre.PrvDatumGod(Now)
        End If
        chRazbij.Text = resTek.GetStrRob("p-razbij")
        chDijagram.Text = resTek.GetStrRob("p-dijagram")
        ' The icon path is plain concatenation, so PatekaExe must already end with a path
        ' separator. FromFile throws if 99.ico is missing, which aborts the rest of this load.
        chDijagram.Image = System.Drawing.Image.FromFile(PatekaExe & "99.ico")
        chDijagram.ImageAlign = ContentAlignment.BottomLeft
        chDijagram.TextAlign = ContentAlignment.BottomRight
        chDijagram.Top = 330
        chDijagram.Left = 20
        chSiteArt.Top = 350
        chSiteArt.Left = 20
        If sKojTop = "TopVrednost" Or sKojTop = "TopKupuvac" Or sKojTop = "TopOrgEd" Then
            chNabavki.Text = resTek.GetStrRob("p-nabavki")
            grboxTekZal.Text = UCase(grboxTekZal.Text)
        End If
        If sKojTop = "ProdPoKup" Then
            chNabavki.Text = resTek.GetStrRob("p-nabavki")
        End If
        If sKojTop = "TopVrednost" Then
            chTekZal.Text = resTek.GetStrRob("p-prik_tekzal")
            chPrikProd.Visible = False
            chSoVred.Checked = True
            chPrikDobav.Visible = False

            With lstBrand
                .PopolniLista("DrgPodel")
                .Height = 50
                .Width = 200
                .Visible = False
            End With
            lblBrand.Visible = False
            chPoEdMera.Text = resTek.GetStrRob("p-rekap_poedmera")
        End If
        lblDijagram.Visible = False
        ' Except for OptimZal and PayVsTurn, grboxKoiCeni sits on the same top edge as
        ' grboxKupObj, 10 pixels to its right.
        If sKojTop <> "OptimZal" And sKojTop <> "PayVsTurn" Then
            grboxKoiCeni.Top = grboxKupObj.Top
            grboxKoiCeni.Left = grboxKupObj.Left + grboxKupObj.Width + 10
        End If
        ' Document-type lists are filled only for these report kinds: purchase types use sifra_za
        ' "2" and sales types use "1", then each list is pre-checked from sTipDokNab or
        ' sTipDokProd. OptimZal fills only the sales list, from the two codes "1" and "3". Other
        ' kinds leave both lists unfilled, although they are still sized below.
        If sKojTop = "TopVrednost" Or sKojTop = "BrandTopLista" _
            Or sKojTop = "TopKupuvac" _
            Or sKojTop = "BrandTopPoMes" _
            Or sKojTop = "BrandTopPod2" Or sKojTop = "AnalObrt" _
            Or sKojTop = "TopOrgEd" Or sKojTop = "ProdPoKup" Then
            With lstGradovi
                .Height = 60
                .Width = 200
                .PopolniLista("Grad")
            End With
            lstTipDokNab.PopolLstOdProcedura("sp_PodigniMatTipDok", "sifra_za", "2")
            lstTipDokProd.PopolLstOdProcedura("sp_PodigniMatTipDok", "sifra_za", "1")
            lstTipDokNab.CekirajOdLista(sTipDokNab)
            lstTipDokProd.CekirajOdLista(sTipDokProd)
        ElseIf sKojTop = "OptimZal" Then
            lstTipDokProd.PopLst1Od2Uslovi("sp_PodigniMatTipDok", "sifra_za", "1", "3")
            lstTipDokProd.CekirajOdLista(sTipDokProd)
        End If
        lstTipDokNab.Height = 150
        lstTipDokNab.Width = 200
        lstTipDokProd.Height = 150
        lstTipDokProd.Width = 200
        ' TopOrgEd gets a third document-type list, lstTipDokKalo, loaded from the same sifra_za
        ' "1" source as the sales list, and its label gains a " 2" suffix.
        If sKojTop = "TopOrgEd" Then
            With lstPat
                .Height = 100
                .Width = 200
                .PopolniLista("Patnici")
            End With
            chPrikRazlCena.Text = resTek.GetStrRob("m-razlceni")
            chPrikTezina.Text = resTek.GetStrRob("p-prik_tez")
            chPrikLitri.Text = resTek.GetStrRob("prik-litri")
            lblTipDokKalo.Text = lblTipDokKalo.Text & " 2"
            lstTipDokKalo.PopolLstOdProcedura("sp_PodigniMatTipDok", "sifra_za", "1")
            lstTipDokKalo.Height = 150
            lstTipDokKalo.Width = 200
        ElseIf sKojTop = "TopVrednost" OrElse sKojTop = "TopKupuvac" Then
            With lstPat
                .Height = 100
                .Width = 200
                .PopolniLista("Patnici")
            End With
        End If
        ' For TopKupuvac, grboxTopOrgEd is moved down 80 pixels first, and grboxKolVredn is then
        ' aligned to its new top edge, 5 pixels to its right; reversing these steps would align it
        ' to the old position.
        If sKojTop = "TopKupuvac" Then
            grboxTopOrgEd.Top = grboxTopOrgEd.Top + 80
            grboxKolVredn.Top = grboxTopOrgEd.Top
            grboxKolVredn.Left = grboxTopOrgEd.Left + grboxTopOrgEd.Width + 5
        End If
        ' optProdazna is checked and then both price options are hidden, so the user cannot change
        ' the selection from this form.
        optProdazna.Checked = True
        optNabavna.Visible = False
        optProdazna.Visible = False
        lblImeSifraOd.Left = lblSifra.Left
        lstObj.Height = 400
        lstObj.Visible = True

        grboxPrikazi.Top = 5
        grboxPrikazi.Left = 220

        ' A non-empty StoricMaxSifArt becomes the default upper bound for the article range; when
        ' it is empty, txtArtDo keeps its previous text.
        If StoricMaxSifArt <> "" Then
            txtArtDo.Text = StoricMaxSifArt
        End If

        With lstReg
            .Height = 100
            .Width = 200
            lstReg.PopolniLista("Gregion")
        End With
        txtIstTek.Text = "I"
        lblOpisIstTek.Text = resTek.GetStrRob("p-ist_tek")
        chPocnuvaSo.Text = resTek.GetStrRob("p-pocnuva_so")
        txtKolkuMesta.Text = "6"
        lblOpisKolkuMesta.Text = resTek.GetStrRob("p-kolku_mesta")
        chDatVnes.Left = txtDo.Left
        chDatVnes.Text = resTek.GetStrRob("p-po_datvnes")
        chVklOProd.Text = resTek.GetStrRob("p-vkl_nulaprod")
        ' Without the purchase-price privilege, the price-difference option is cleared as well as
        ' hidden, so a checked default (CALNOREL sets one) cannot take effect.
        If TekKorisnik.ProvPrivKoncept(Korisnik.PrivKoncept.NabavniCeni) = "N" Then
            chPrikRazlCena.Checked = False
            chPrikRazlCena.Visible = False
        End If
        ' Only CALNOREL applies the agent-filter privilege. Everything that chooses or edits the agent
        ' is hidden or locked.
        If KojaFirma = "CALNOREL" AndAlso TekKorisnik.ProvPrivKoncept(Korisnik.PrivKoncept.FiltPatnik) = "N" Then
            lstPat.Visible = False
            lblPat.Visible = False
            optPoPat.Checked = False
            optPoPat.Visible = False
            txtPat.ReadOnly = True
            optPoGrPat.Checked = False
            optPoGrPat.Visible = False
            optPoPrevoz.Checked = False
            optPoPrevoz.Visible = False
            optPoProdM.Checked = False
            optPoProdM.Visible = False
            txtIstTek.ReadOnly = True
        End If
        chSiteArt.Text = resTek.GetStrRob("p-site_art")
        chPoGodini.Text = resTek.GetStrRob("p-prik_pogod")
        ' These boxes are stacked from grboxPoMes. grboxKojPeriod goes at its right,
        ' grboxKojaKolic 5 pixels below that, and grboxTopPoMes 5 pixels below grboxKojaKolic.
        ' Each step reads the position set by the step before, so the order matters.
        grboxKojPeriod.Top = grboxPoMes.Top
        grboxKojPeriod.Left = grboxPoMes.Left + grboxPoMes.Width + 10
        grboxKojaKolic.Left = grboxPoMes.Left + grboxPoMes.Width + 10
        grboxKojaKolic.Top = grboxKojPeriod.Top + grboxKojPeriod.Height + 5
        grboxTopPoMes.Top = grboxKojaKolic.Top + grboxKojaKolic.Height + 5
        grboxTopPoMes.Left = grboxKojaKolic.Left
        ' Each letter in PodrComboPoIme switches one list to ImePaSifra display: "G" for groups
        ' and "P" for subgroups. For example, "GP" switches both, and an empty string switches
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
        lstGrupa.Height = 100
        lstPodg.Height = 100

        If KirLatGrPodg = "L" Then
            lstPodg.Font = New System.Drawing.Font(TekProm.fontTekNum, 9, FontStyle.Regular)
            lstGrupa.Font = New System.Drawing.Font(TekProm.fontTekNum, 9, FontStyle.Regular)
        End If

        ' All seven chKPod check boxes get the same caption and start hidden.
        chKPod1.Text = resTek.GetStrRob("p-kontra")
        chKPod2.Text = resTek.GetStrRob("p-kontra")
        chKPod3.Text = resTek.GetStrRob("p-kontra")
        chKPod4.Text = resTek.GetStrRob("p-kontra")
        chKPod5.Text = resTek.GetStrRob("p-kontra")
        chKPod6.Text = resTek.GetStrRob("p-kontra")
        chKPod7.Text = resTek.GetStrRob("p-kontra")
        chKPod1.Visible = False
        chKPod2.Visible = False
        chKPod3.Visible = False
        chKPod4.Visible = False
        chKPod5.Visible = False
        chKPod6.Visible = False
        chKPod7.Visible = False

        UnvFunkcii.DajFirParal(BaziParal, FirmiParal, DaliKup, DaliArt)
        ' The loop indexes FirmiParal, DaliKup and DaliArt with the same i as BaziParal, so they
        ' must be at least as long as BaziParal. A database is offered only if its flags match the
        ' report kind: a DaliArt of "D" for TopVrednost or BrandTopPoMes, a DaliKup of "D" for
        ' TopKupuvac, and both for ProdPoKup.
        If Not BaziParal Is Nothing Then
            Dim ArrFirPar As ArrayList
            Dim ImaDozvFirmi As Boolean = False
            MojTabParalBaza.Visible = True
            lstFirParal.Height = 80
            ArrFirPar = New ArrayList
            lstFirParal.Font = New System.Drawing.Font(TekProm.fontTekNum, 9)
            For i = 0 To UBound(BaziParal)
                ' AndAlso binds tighter than OrElse, so this reads as (TopVrednost and DaliArt
                ' "D") or (BrandTopPoMes and DaliArt "D").
                If sKojTop = "TopVrednost" AndAlso DaliArt(i) = "D" _
                    OrElse sKojTop = "BrandTopPoMes" AndAlso DaliArt(i) = "D" Then
                    ArrFirPar.Add(New ArrListBox(FirmiParal(i), BaziParal(i)))
                    ImaDozvFirmi = True
                ElseIf sKojTop = "TopKupuvac" AndAlso DaliKup(i) = "D" Then
                    ArrFirPar.Add(New ArrListBox(FirmiParal(i), BaziParal(i)))
                    ImaDozvFirmi = True
                ElseIf sKojTop = "ProdPoKup" AndAlso DaliKup(i) = "D" AndAlso DaliArt(i) = "D" Then
                    ArrFirPar.Add(New ArrListBox(FirmiParal(i), BaziParal(i)))
                    ImaDozvFirmi = True
                End If
            Next
            ' ImaParen is always True, so the list is bound only when at least one database passed
            ' the filter; if none did, lstFirParal is left unbound even though MojTabParalBaza is
            ' shown.
            If ImaDozvFirmi = ImaParen Then
                With lstFirParal
                    .DataSource = ArrFirPar
                    .DisplayMember = "getIme"
                    .ValueMember = "getKod"
                End With
            End If
        End If


        chPoBrendRov.Visible = False
        chPoPatRov.Visible = False
        btnGrKup.Text = resTek.GetStrRob("p-gr_Diviz")
        btnGrKup.Height = 40
        btnGrKup.Width = 110
        btnGrArt.Text = resTek.GetStrRob("m-grart")
        btnGrArt.Height = 40
        btnGrArt.Width = 110

        chArtBezProd.Text = resTek.GetStrRob("art-bez-prod")
        chZalDat.Text = resTek.GetStrRob("zalnadat")

        ' lblPoGodini is narrowed by 2 before chPoMes is moved, so the shift uses the narrowed
        ' width. For example, a width of 50 becomes 48 and chPoMes moves 178 pixels left. lblPoMes
        ' moves by chPoMes.Width plus 130, which is usually a different amount.
        chPoGodini.Left = chPoGodini.Left - 170
        lblPoGodini.Left = lblPoGodini.Left - 170
        lblPoGodini.Width = lblPoGodini.Width - 2
        If sKojTop <> "ProdPoKup" Then
            chPoMes.Left = chPoMes.Left - (lblPoGodini.Width + 130)
            lblPoMes.Left = lblPoMes.Left - (chPoMes.Width + 130)
        End If
        IminjataPostavi()
        PostaviPrivFilt()
        pnlGrArtKup.BackColor = Color.FromArgb(204, 232, 214)
        chSamoAkt.Text = resTek.GetStrRob("p-samo-aktivni")
        chPrethBaza.Text = resTek.GetStrRob("p-preth_baza")
        chKomKomerc.Text = resTek.GetStrRob("p-komkomerc")

        With MojTabCelD
            .Top = .Top + 20
        End With
        ' chDajFinOdobr is placed 5 pixels below lstTipDokProd, so this must stay after that
        ' list's height is set to 150.
        If sKojTop = "TopVrednost" OrElse sKojTop = "TopKupuvac" OrElse sKojTop = "BrandTopPoMes" Then
            With chDajFinOdobr
                .Top = lstTipDokProd.Top + lstTipDokProd.Height + 5
                .Left = lblDajFinOdobr.Left
                .Text = resTek.GetStrRob("p-vkluci_fin_odobr")
            End With
        End If


        ' The handlers are attached last, so the Checked changes made earlier in this method do
        ' not reach rdb_CheckedChanged through these subscriptions.
        DodajHandleriRadio()

    End Sub

    ''' <summary>
    ''' Each call adds another subscription, so calling this twice would make rdb_CheckedChanged run
    ''' twice for each change on these six options.
    ''' </summary>
    Private Sub DodajHandleriRadio()
        AddHandler optPoOrgEd.CheckedChanged, AddressOf Me.rdb_CheckedChanged
        AddHandler optPoPat.CheckedChanged, AddressOf Me.rdb_CheckedChanged
        AddHandler optPoKomint.CheckedChanged, AddressOf Me.rdb_CheckedChanged
        AddHandler optPoPrevoz.CheckedChanged, AddressOf Me.rdb_CheckedChanged
        AddHandler optPoProdM.CheckedChanged, AddressOf Me.rdb_CheckedChanged
        AddHandler optPoLok.CheckedChanged, AddressOf Me.rdb_CheckedChanged
    End Sub
End Class

' Builds the customer data-entry form as a set of tabs: basic data, other data, contacts,
' divisions, banks and, only when TekParam.DM5 is "D", a commercial-terms tab. Each tab is a
' container filled between NovGroup/ZavrsiGroup or NovBezGroup/ZavrsiNovBezGroup calls, and fields
' are added with the DodPole family in the order they are written. Company keys (KojaFirma),
' PosebniMaski and many "D"/"N" flags decide which fields appear and on which tab. Several
' controls are shared by mutually exclusive branches, so one text box can get a different label or
' tab depending on the settings. The local flags sMoze and bLimit carry decisions from the first
' tab to later steps.
Imports System.Drawing.Printing
Imports System.Data.SqlClient

Imports WTrgP.WTPrnLabeli

Partial Public Class MaskKomint
    Inherits MaskOpst

    Protected Overrides Sub NacrtajEkran()

        ' Label key for the "can deliver" field; it keeps this default unless the general branch
        ' below switches it, and it is read again on the second tab.
        Dim sMoze As String = "mp-moze-ispor"
        ' Set to True once the debt-limit field has been placed, so the check after the first
        ' tab's main branch does not add it a second time.
        Dim bLimit As Boolean
        Dim sLimit As String

        Dim fontVel1 As System.Drawing.Font
        Dim fontVel2 As System.Drawing.Font

        sLimit = TekParam.ZemiStr("komint_limit")
        bLimit = False

        ' Set before any StrTextBox below receives Me.GreskaProv in its constructor.
        Me.GreskaProv.ContainerControl = Me

        ' fontVel1 is reused for the delivery-place fields and the bank list; fontVel2 is used
        ' only by the bank list.
        fontVel1 = New System.Drawing.Font(TekProm.fontTekNum, 10)
        fontVel2 = New System.Drawing.Font(TekProm.fontTek, 9)

        ' A zero length falls back to 15, so the contract-number box created next never gets a
        ' zero width.
        If Me.DolzDogBr = 0 Then
            Me.DolzDogBr = 15
        End If

        ' Created here, before any branch places it, because up to four alternative places below
        ' put it on the form with different labels.
        Me.txtDogovorBroj = New StrTextBox(Me.DolzDogBr, "", True)

        Me.OpstiPodatociForma("meni-komint", TocnaVisina(), TekProm.fontTekNum, 9, 720)

        Me.SetirajParamForma(TekProm.TipoviMaski.Gusta)

        ' Telnevex gets a shorter tab area, 385 instead of 505. bDodajVisMaskKom is added in both
        ' cases.
        If TekParam.PosebniMaski = PosebniMaskiMozni.Telnevex Then
            Me.NovTabCelAnchorGore(Me.MojTabCel, 385 + bDodajVisMaskKom)
        Else
            Me.NovTabCelAnchorGore(Me.MojTabCel, 505 + bDodajVisMaskKom)
        End If
        Me.NovTabEden("p-osn_pod", Me.MojTabOsnPod, Me.MojTabCel)
        Me.NovContainer(Me.MojTabOsnPod)

        KonfPrvGoreY = 5

        ' Start of the first tab's top group; its width grows by 50 and it is closed with
        ' ZavrsiGroup(624).
        Me.NovGroup(grboxOsn)

        grboxOsn.Width = grboxOsn.Width + 50

        ' With TekGrSys "D", a region code with a description label is placed above the customer
        ' code.
        If TekParam.TekGrSys = "D" Then
            DodPoleOpis("m-region", 6, lblTekReg, Me.txtTekReg, Me.lblImeTekReg, 20)
            Me.txtTekReg.TekSys = True
        End If

        Me.DodPole("Sifra", 6, lblSifra, Me.txtSifra)
        Me.DodPole("Ime", 37, lblImeKup, Me.txtIme)
        Me.DodPole("m-imeanal2", 37, lblImeKup2, Me.txtIme2)

        Me.DodPole("m-adresa", 37, lblAdresa, Me.txtAdresa)

        Me.DodPole("m-posta", 5, lblPosta, Me.txtPosta)
        Me.DodPoleDesno("m-mesto", 15, lblMesto, Me.txtMesto)
        Me.DodPole("m-zemja", 9, lblZemja, Me.txtZemja)
        ' When bDetaliKup is "D", the owner field moves to the contacts tab together with the
        ' other owner details.
        If bDetaliKup <> "D" Then
            Me.DodPoleDesno("m-sopstv", 15, lblSopstv, Me.txtSopstvenik)
        End If

        Me.ZavrsiGroup(624)

        Me.NovGroup(grboxKraj)
        grboxKraj.Width = grboxKraj.Width + 50

        ' The template-customer field and its copy button are shown for DM5 or UpMal; the button
        ' starts hidden.
        If (TekParam.DM5 = "D") OrElse (TekParam.UpMal = True) Then
            Me.DodPoleOpis(AltIm.NajdiOpcImeMaska("kup-sablon"), 6, Me.lblKupSabl, Me.txtKupSabl, Me.lblImeKupSabl, 17)
            Me.lblImeKupSabl.AutoSize = False
            Me.DodPoleDesnoBezLbl(14, Me.cmdKopirajSabl, Me.lblKupSabl, 18)
            ' Sets the button's right edge 10 pixels inside the 624 group width; a 100-pixel
            ' button ends up with Left = 514.
            Me.cmdKopirajSabl.Left = 624 - Me.cmdKopirajSabl.Width - 10

            Me.cmdKopirajSabl.Text = resTek.GetStrRob("prevzemi-od-ref-kom")
            Me.cmdKopirajSabl.Visible = False
        End If

        ' OTKUP gets personal-entity, EMBG and ID fields here. Every other case gets tax and
        ' registration numbers, and their label keys come from RegBrKomKS and DM5.
        If TekParam.PosebniMaski = PosebniMaskiMozni.OTKUP Then
            Me.DodPole("priv-lice", 2, lblPriv_Lice, Me.txtPriv_Lice, lblDodPriv_Lice, "priv-lice-opis")
            Me.DodLabela("priv-lice-opis-dolu", lblDodPriv_LiceDolu)

            Me.DodPole("embg", 13, lblDanocen, Me.txtDanocen)
            Me.DodPole("m-lk", 13, lblMatBr, Me.txtMatBr)
        Else
            If (TekParam.RegBrKomKS = "D") Then
                Me.DodPole("nrb", 13, lblDanocen, Me.txtDanocen)
            Else
                If (TekParam.DM5 = "D") Then
                    Me.DodPole("m-ddvbroj-fix", 13, lblDanocen, Me.txtDanocen)
                Else
                    Me.DodPole("m-ddvbroj", 13, lblDanocen, Me.txtDanocen)
                End If
            End If

            If (TekParam.DM5 <> "D") Then
                Me.DodPoleDesno("mp-garancija", 25, lblGarancija, Me.txtGarancija)
            End If

            ' With RegBrKomKS "D", txtMatBr takes the fiscal-number label and txtSopstvMat the VAT
            ' label. On the contacts tab, txtSopstvMat is then skipped.
            If (TekParam.RegBrKomKS = "D") Then
                Me.DodPole("nrfiskal", 13, lblMatBr, Me.txtMatBr)
                Me.DodPoleDesno("m-ddvbroj", 13, lblSopstvMat, Me.txtSopstvMat)
            Else
                If (TekParam.DM5 = "D") Then
                    Me.DodPoleDesno("matic-br", 13, Me.lblMatBr, Me.txtMatBr)
                Else
                    Me.DodPole(AltIm.NajdiOpcImeMaska("m-matic"), 13, Me.lblMatBr, Me.txtMatBr)
                End If
            End If
        End If

        ' With MaskaKomKontakt "D", the phone, and for DM5 the whole contact set, sits on this
        ' tab; the contacts tab later places only what is left.
        If Me.MaskaKomKontakt = "D" Then
            Me.DodPole("m-kontakt", 13, lblKontakt, Me.txtKontakt)
            If TekParam.DM5 = "D" Then
                Me.DodPoleDesno("p-telefon", 14, lblTel, Me.txtTel)
                Me.DodPole("m-tel", 13, lblTel1, Me.txtTel1)
                Me.DodPoleDesno("m-fax", 20, lblFax, Me.txtFax)
                Me.DodPole("m-mail", 13, lblEMail, Me.txtEMail)
                Me.DodPoleDesno("m-web", 16, lblWeb, Me.txtWeb)
            Else
                Me.DodPoleDesno("m-tel", 14, lblTel, Me.txtTel)
            End If
        End If

        ' Bank name and account fields appear unless kom_banki_sifr is "D"; DM5 shows them either
        ' way. The bank tab repeats this same condition for the second pair.
        If TekParam.ZemiStr("kom_banki_sifr") <> "D" OrElse TekParam.DM5 = "D" Then
            Me.DodPole("m-banka", 13, lblBanka, Me.txtBanka)
            Me.DodPoleDesno("m-ziro", 16, lblZiro, Me.txtZiro)
        End If

        ' DM5-only block: cooperation dates as a from/to pair, manager and referent codes with
        ' description labels, and the price-type date.
        If TekParam.DM5 = "D" Then
            Me.DodPole(AltIm.NajdiOpcImeMaska("datum-sorabotka"), 10, Me.lblDatKomPoc, Me.txtDatKomPoc)
            Me.DodPoleDesnoTxt(1, 10, Me.lblDatKomPoc, Me.txtDatKomKr)

            ' Each code box gets its own SifKupKartFilt value, "M2" for the manager field and "R2"
            ' for the referent field.
            Me.DodPoleOpis(AltIm.NajdiOpcImeMaska("man-kom"), 3, Me.lblPatMan, Me.txtPatMan, Me.lblImePatMan, 20) : Me.txtPatMan.SifKupKartFilt = "M2"
            Me.DodPoleOpis(AltIm.NajdiOpcImeMaska("ref-kom"), 3, Me.lblPatRef, Me.txtPatRef, Me.lblImePatRef, 20) : Me.txtPatRef.SifKupKartFilt = "R2"

            Me.DodPoleOpis(AltIm.NajdiOpcImeMaska("tipc-datum"), 2, Me.lblTipCenaDatum, Me.txtTipCenaDatum, Me.lblImeTipCenaDatum, 15)
            Me.lblImeTipCenaDatum.Text = resTek.GetStrRob("dat-nar-priem")
        End If

        ' Three-way split: Telnevex, OTKUP, or everyone else. Each branch creates txtMozeIsporaka
        ' itself, so the box exists before the second tab can place it.
        If TekParam.PosebniMaski = PosebniMaskiMozni.Telnevex Then
            Me.DodPole("m-kanalprod", 35, lblKanalProd, Me.lstKanalProd)
            Me.DodPole("m-vidprodobj", 35, lblSifVPJ, Me.lstSifVPJ)
            Me.DodPole("m-region", 13, lblRegion, Me.lstRegion)

            Me.DodPoleDesno(AltIm.NajdiOpcImeMaska("p-grad"), 13, lblGrad, Me.lstGrad)

            ' Telnevex and OTKUP always build the box with "NDBF" and leave it enabled.
            Me.txtMozeIsporaka = New StrTextBox(1, "NDBF", True, Me.GreskaProv)

        ElseIf TekParam.PosebniMaski = PosebniMaskiMozni.OTKUP Then
            Me.DodPole("m-region", 13, lblRegion, Me.lstRegion)
            Me.DodPole(AltIm.NajdiOpcImeMaska("p-grad"), 13, lblGrad, Me.lstGrad)

            ' For OTKUP, the contract number and cadastral parcel fields live on this tab; the
            ' second-tab contract block is skipped for OTKUP.
            Me.DodPole("p-dog_br", 12, lblDogovorBroj, Me.txtDogovorBroj)
            Me.DodPole("kat-parcela", 30, Me.lblBrIzjava, Me.txtBrIzjava)

            Me.txtMozeIsporaka = New StrTextBox(1, "NDBF", True, Me.GreskaProv)

        Else
            If (TekParam.DM5 <> "D") Then
                Me.DodPole(AltIm.NajdiOpcImeMaska("p-tip_kup"), 15, lblTipKup, Me.lstTipKup)
            End If
            ' The limit field goes to the right of the customer-type field, shifted 20 pixels,
            ' with a right-aligned, widened label.
            If (sLimit = "D") Then
                Me.DodPoleDesno("limit-dolzi", 8, lblLimitDolzi, Me.txtLimitDolzi) : Me.txtLimitDolzi.Left = Me.txtLimitDolzi.Left + 20
                Me.lblLimitDolzi.Width = Me.lblLimitDolzi.Width + 20 : Me.lblLimitDolzi.TextAlign = ContentAlignment.MiddleRight
                bLimit = True
            End If

            ' PodelbiPrvEkran sets how many division lists sit on this tab; the divisions tab
            ' places the rest. With a value of 2, lists 1 and 2 appear here and lists 3 to 7 go to
            ' the divisions tab.
            If PodelbiPrvEkran >= 1 Then
                Me.DodPole(AltIm.NajdiOpcImeMaska("meni-kdr1"), 15, lblPodel1, Me.lstKDrugo1)
            End If

            If PodelbiPrvEkran >= 2 Then
                Me.DodPoleDesno(AltIm.NajdiOpcImeMaska("meni-kdr2"), 15, Me.lblPodel2, Me.lstKDrugo2) : Me.lblPodel2.TextAlign = ContentAlignment.MiddleRight
            End If

            If PodelbiPrvEkran >= 3 Then
                Me.DodPole(AltIm.NajdiOpcImeMaska("meni-kdr3"), 15, Me.lblPodel3, Me.lstKDrugo3)
            End If

            If (TekParam.DM5 <> "D") Then
                If (TekParam.TekRegSys <> "D") Then
                    If (KojaFirma = "ELBELIA") Then
                        ' ELBELIA reuses lstRegion and lstKDrugo4 for its own relation lists, so
                        ' the label keys differ while the controls stay the same.
                        Me.DodPole(AltIm.NajdiOpcImeMaska("p-rel_pecivo"), 13, lblRegion, Me.lstRegion)
                        Me.DodPoleDesno(AltIm.NajdiOpcImeMaska("p-rel_leb"), 15, Me.lblPodel4, Me.lstKDrugo4)
                        Me.DodPole(AltIm.NajdiOpcImeMaska("p-grad"), 13, lblGrad, Me.lstGrad)
                    Else
                        ' When MaskaKomMojaSka is "N", the city goes to the right of the region.
                        ' Otherwise each gets its own row, and the account-choice field below
                        ' fills the right side.
                        If (MaskaKomMojaSka = "N") Then
                            Me.DodPole("m-region", 13, lblRegion, Me.lstRegion) : Me.lblImeReg.AutoSize = False
                            Me.DodPoleDesno(AltIm.NajdiOpcImeMaska("p-grad"), 13, lblGrad, Me.lstGrad)
                        Else
                            Me.DodPole("m-region", 13, lblRegion, Me.lstRegion)
                            Me.DodPole(AltIm.NajdiOpcImeMaska("p-grad"), 13, lblGrad, Me.lstGrad)
                        End If

                    End If
                End If
            End If

            ' SOLROZO gets no account-choice field. It also gets the delivery box without the
            ' level list.
            If TekParam.KojaFirma <> "SOLROZO" Then
                If (MaskaKomMojaSka <> "N") Then
                    Me.DodPoleDesnoOpis("m-kojasmetka", 2, Me.lblKojaSmetka, Me.txtKojaSmetka, Me.lblKojaSmetkaOpis, 10) : Me.lblKojaSmetkaOpis.AutoSize = False : Me.lblKojaSmetkaOpis.Width = 125
                End If
            End If

            If TekParam.DM5 <> "D" Then
                If (TekParam.ZemiStr("KojaCenaKom_Dali") = "N") Then
                    If (TekParam.ZemiStr("RabatKom_Dali") <> "N") Then
                        ' The discount field's label key and the force-discount checkbox depend on
                        ' RabatArtDali: D, K or A give the "fors" variant, W gives "flex", and any
                        ' other value gives the plain field without a checkbox.
                        If (RabatKomFors <> "N") AndAlso (TekParam.RabatArtDali = "D" OrElse TekParam.RabatArtDali = "K" OrElse TekParam.RabatArtDali = "A") Then
                            Me.DodPole("mp-Uces-fors", 5, lblUces, Me.txtUces)
                            Me.DodPoleDesnoBezLbl(5, Me.chkForsRabat, lblForsRabat, 25)
                        ElseIf (RabatKomFors <> "N") AndAlso TekParam.RabatArtDali = "W" Then
                            Me.DodPole("mp-Uces-flex", 5, lblUces, Me.txtUces)
                            Me.DodPoleDesnoBezLbl(5, Me.chkForsRabat, lblForsRabat, 25)
                        Else
                            Me.DodPole("mp-Uces", 5, lblUces, Me.txtUces)
                        End If
                    End If
                Else
                    ' When KojaCenaKom_Dali is not "N", the price-type field takes the row's first
                    ' slot. The discount then moves right, and the checkbox offset grows from 25
                    ' to 45.
                    Me.DodPole("mp-KojaCena", 2, Me.lblKojaCena, Me.txtKojaCena)
                    If (TekParam.ZemiStr("RabatKom_Dali") <> "N") Then
                        If (RabatKomFors <> "N") AndAlso (TekParam.RabatArtDali = "D" OrElse TekParam.RabatArtDali = "K" OrElse TekParam.RabatArtDali = "A") Then
                            Me.DodPoleDesno("mp-Uces-fors", 5, lblUces, Me.txtUces)
                            Me.DodPoleDesnoBezLbl(5, Me.chkForsRabat, lblForsRabat, 45)
                        ElseIf (RabatKomFors <> "N") AndAlso TekParam.RabatArtDali = "W" Then
                            Me.DodPoleDesno("mp-Uces-flex", 5, lblUces, Me.txtUces)
                            Me.DodPoleDesnoBezLbl(5, Me.chkForsRabat, lblForsRabat, 45)
                        Else
                            Me.DodPoleDesno("mp-Uces", 5, lblUces, Me.txtUces)
                        End If
                    End If
                End If
            End If

            If TekParam.DM5 <> "D" Then
                Dim sPatnikOpc As String

                sPatnikOpc = AltIm.NajdiOpcImeMaska("m-patnik")
                ' With patnik_e_komerc "D" after trimming, both salesman fields use the "p-komerc"
                ' label key instead of the resolved one.
                If TekParam.ZemiStr("patnik_e_komerc").Trim = "D" Then
                    sPatnikOpc = "p-komerc"
                End If
                Me.DodPoleOpis(sPatnikOpc, 3, Me.lblPatnici, Me.txtPatnici, Me.lblImePatnici, 9)
                Me.DodPoleDesnoOpis(sPatnikOpc, 3, Me.lblPatnici2, Me.txtPatnici2, Me.lblImePatnici2, 9)

                Me.DodPole("m-rok", 4, lblRok, Me.txtRok)
                If KomKasaDali <> "N" Then
                    Me.DodPoleDesno("p-kasa", 5, lblKasa, Me.txtKasa)
                End If

                ' With RokPlakGot "D", the visits controls are reused here as a payment-term
                ' field; the second tab then skips its visits field.
                If (RokPlakGot = "D") Then
                    Me.DodPole("rok-plak-got", 4, Me.lblBrPoseti, Me.txtBrPoseti)
                End If
            End If

            ' Automatic blocking builds the box with "NDBF" and disables it for input, and it also
            ' switches the label key. Without it, the box is built with "ND".
            If bAvtBlokKomint = "D" Then
                Me.txtMozeIsporaka = New StrTextBox(1, "NDBF", True, Me.GreskaProv) : sMoze = "mp-moze-ispor-avt" : txtMozeIsporaka.Enabled = False
            Else
                Me.txtMozeIsporaka = New StrTextBox(1, "ND", True, Me.GreskaProv) : sMoze = "mp-moze-ispor"
            End If


            ' Level and delivery go on this tab only when PodelbiPrvEkran is below 3 (SOLROZO gets
            ' only the delivery box). At 3 or more, they move to the second tab.
            If TekParam.DM5 <> "D" Then
                If TekParam.KojaFirma = "SOLROZO" Then
                    Me.DodPole(sMoze, 2, Me.lblMozeIsporaka, Me.txtMozeIsporaka)
                Else
                    If PodelbiPrvEkran < 3 Then
                        Me.DodPole("mp-nivo", 10, lblNivo, Me.lstNivo)
                        Me.DodPoleDesno(sMoze, 2, Me.lblMozeIsporaka, Me.txtMozeIsporaka)
                    End If
                End If

            End If

        End If

        ' Picks up the limit field for Telnevex, OTKUP or DM5, where the general branch did not
        ' place it. With sLimit "D" in the general branch, bLimit is already True and this is
        ' skipped.
        If (sLimit = "D") AndAlso (bLimit = False) Then
            Me.DodPole("limit-dolzi", 10, lblLimitDolzi, Me.txtLimitDolzi)
            bLimit = True
        End If

        ' Contract and annex go on the first tab only when special discounts (D or P) are off.
        ' With D or P, the second tab places them next to the discount fields.
        If MaskaKomDogAneks = "D" Then
            If DaliKomSpecRabat <> "D" AndAlso DaliKomSpecRabat <> "P" Then
                Me.DodPole("p-dog_br", 12, lblDogovorBroj, txtDogovorBroj)
                Me.DodPoleDesno("aneks1", 12, lblAneks1, txtAneks1)
            End If
        End If


        ' With KtoTrosKup "D", txtSopstvMesto is used as the cost account field here and is
        ' skipped on the contacts tab.
        If TekParam.KtoTrosKup = "D" Then
            Me.DodPole("kto-za-trosok", 15, Me.lblSopstvMesto, Me.txtSopstvMesto)
        End If

        Me.ZavrsiGroup(624)

        ' Telnevex alone places lstKomintPat at a fixed point outside any group, with its own
        ' width of 190.
        If (TekParam.KomintPat = "D") Then
            If TekParam.PosebniMaski = PosebniMaskiMozni.Telnevex Then
                Me.NovBezGroup()
                Me.lstKomintPat.Location = New System.Drawing.Point(170, 437) : lstKomintPat.Width = 190
                Me.Controls.Add(Me.lstKomintPat)
                Me.ZavrsiNovBezGroup()

            End If
        End If

        ' With DM5, the NovTabEden calls for this tab and the next ones are skipped, but
        ' NovContainer and the group calls still run with the same tab objects.
        If TekParam.DM5 <> "D" Then
            Me.NovTabEden("p-dr_podat", Me.MojTabVtor, Me.MojTabCel)
        End If

        Me.NovContainer(Me.MojTabVtor)

        Me.NovGroup(Me.grboxDrPod)

        ' Complements the RokPlakGot use of the visits controls on the first tab, so they get one
        ' label or the other, never both.
        If RokPlakGot <> "D" Then
            Me.DodPole("m-br_poseti", 3, Me.lblBrPoseti, Me.txtBrPoseti)
        End If
        Me.DodPoleDesno("m-dir_distr", 2, lblDirDistr, Me.txtDirDistr, lblDodDirDistr, "m-dod-dane")
        Me.DodPole(AltIm.NajdiOpcImeMaska("m-zema_od"), 10, Me.lblZemaOd, Me.txtZemaOd)

        Me.DodPoleDesno("m2", 5, Me.lblM2, Me.txtM2)
        Me.DodPole("p-zabel", 30, Me.lblZabel, Me.txtZabel)

        Me.DodPole("m-aktiven", 2, Me.lblAktiven, Me.txtAktiven, lblDodAktiven, "m-dod-dane")

        Me.DodPole("p-br_prodM", 3, Me.lblBrProdM, Me.txtBrProdM)

        ' bBrojObjekti only swaps the label key; the control stays txtAktBrProdM.
        If bBrojObjekti = "D" Then
            Me.DodPoleDesno("broj-objekti", 3, Me.lblAktBrProdM, Me.txtAktBrProdM)
        Else
            Me.DodPoleDesno("p-akt_br_prodM", 3, Me.lblAktBrProdM, Me.txtAktBrProdM)
        End If
        ' Non-OTKUP customers get the personal-entity field here; OTKUP already placed it on the
        ' first tab.
        If TekParam.PosebniMaski <> PosebniMaskiMozni.OTKUP Then
            Me.DodPole("priv-lice", 2, lblPriv_Lice, Me.txtPriv_Lice, lblDodPriv_Lice, "priv-lice-opis")
            Me.DodLabela("priv-lice-opis-dolu", lblDodPriv_LiceDolu)
        End If


        ' Company-specific contract and discount layouts. SOLROZO and OTKUP get none, CALNOREL
        ' gets three contract/annex rows plus both discounts, and BULL gets only the two
        ' discounts.
        If TekParam.KojaFirma <> "SOLROZO" AndAlso TekParam.PosebniMaski <> PosebniMaskiMozni.OTKUP Then
            If TekParam.KojaFirma = "CALNOREL" Then
                Me.DodPole("dog-friz", 20, lblDogovorBroj, Me.txtDogovorBroj)
                Me.DodPole("dog-br-sor", 38, Me.lblBrIzjava, Me.txtBrIzjava)
                Me.DodPole("aneks1", 38, Me.lblAneks1, Me.txtAneks1)
                Me.DodPole("aneks2", 38, Me.lblAneks2, Me.txtAneks2)
                Me.DodPole("m-godrabat", 6, Me.lblGodRabat, Me.txtGodRabat)
                Me.DodPoleDesno("m-specrabat", 6, Me.lblSpecRabat, Me.txtSpecRabat)
                Me.NadoluTek(1)
            Else
                If TekParam.KojaFirma = "BULL" Then
                    Me.DodPole("m-specrabat", 6, Me.lblSpecRabat, Me.txtSpecRabat)
                    Me.DodPoleDesno("m-godrabat", 6, Me.lblGodRabat, Me.txtGodRabat)
                Else
                    If (DaliKomSpecRabat = "D" OrElse DaliKomSpecRabat = "P") Then
                        Me.NadoluTek(0.5F)
                        Me.DodPole("p-dog_br", 12, lblDogovorBroj, Me.txtDogovorBroj)
                        Me.DodPoleDesno("aneks1", 12, lblAneks1, Me.txtAneks1)
                        Me.DodPole("m-specrabat", 6, Me.lblSpecRabat, Me.txtSpecRabat)
                        Me.DodPoleDesno("m-godrabat", 6, Me.lblGodRabat, Me.txtGodRabat)
                    Else
                        ' The plain contract number (width 15) appears only if MaskaKomDogAneks
                        ' did not already put it on the first tab.
                        If MaskaKomDogAneks <> "D" Then
                            Me.DodPole("p-dog_br", 15, lblDogovorBroj, Me.txtDogovorBroj)
                        End If
                    End If
                End If
            End If
        End If

        Me.DodPole("m-rokdobav", 4, lblRok_Dobav, Me.txtRok_Dobav)
        Me.DodPoleDesno("m-prioritet", 5, lblPrioritet, Me.txtPrioritet)

        ' The control is sized for 3 characters, but input is capped at 2.
        Me.DodPole("m-skroznaka", 3, lblSkrOznaka, Me.txtSkrOznaka) : Me.txtSkrOznaka.MaxLength = 2


        Me.DodPoleDesnoOpis("m-kto", 7, Me.lblKtoAnal, Me.txtKtoAnal, Me.lblImeKtoAnal, 20)
        ' Second place for level and delivery, used when PodelbiPrvEkran is 3 or more. The
        ' delivery label is the sMoze key chosen on the first tab.
        If PodelbiPrvEkran >= 3 AndAlso (TekParam.KojaFirma <> "SOLROZO" OrElse TekParam.DM5 = "D") Then
            Me.DodPole("mp-nivo", 10, lblNivo, Me.lstNivo)
            Me.DodPoleDesno(sMoze, 2, Me.lblMozeIsporaka, Me.txtMozeIsporaka)
        End If


        Me.DodPole("m-priemponar", 2, lblPriemPoNar, txtPriemPoNar, lblDodPriemPoNar, "m-dod-dane")

        Me.ZavrsiGroup(624)
        If TekParam.DM5 <> "D" Then
            Me.NovTabEden("p-kontakt", Me.MojTabKontakt, Me.MojTabCel)
        End If
        Me.NovContainer(Me.MojTabKontakt)

        Me.NovGroup(grboxVtorTab)

        ' With bDetaliKup "D", the owner block sits at the top of the contacts tab. Mesto and the
        ' registration number are added only when the first tab did not already use those
        ' controls.
        If bDetaliKup = "D" Then
            Me.DodPole("m-sopstv", 15, lblSopstv, Me.txtSopstvenik)
            Me.DodPole("m-adresa-sopstv", 37, Me.lblSopstvAdr, Me.txtSopstvAdr)
            If TekParam.KtoTrosKup <> "D" Then
                Me.DodPole("m-mesto-sopstv", 15, Me.lblSopstvMesto, Me.txtSopstvMesto)
            End If

            If TekParam.RegBrKomKS <> "D" Then
                Me.DodPole("m-maticen-sopstv", 11, lblSopstvMat, Me.txtSopstvMat)
            End If

            Me.DodPoleDesno("m-lk", 15, lblLK, Me.txtLK)
            Me.NadoluTek(1)
        End If

        ' Without DM5, where contacts were on the first tab, this places what is left. With
        ' MaskaKomKontakt "D", only the second phone comes here; otherwise both phones sit side by
        ' side.
        If TekParam.DM5 <> "D" Then
            If Me.MaskaKomKontakt = "D" Then
                Me.DodPole("m-tel", 16, Me.lblTel1, Me.txtTel1)
            Else
                Me.DodPole("m-tel", 16, Me.lblTel, Me.txtTel) : Me.DodPoleDesnoTxt(1, 16, lblTel, txtTel1)
            End If
        End If

        If TekParam.DM5 <> "D" Then
            Me.DodPole("m-fax", 20, Me.lblFax, Me.txtFax)
            Me.DodPole("m-mail", 13, Me.lblEMail, Me.txtEMail)
            ' The second and third e-mail boxes follow on the same row as the first and share its
            ' label.
            Me.DodPoleDesnoTxt(1, 13, Me.lblEMail, Me.txtEMail2)
            Me.DodPoleDesnoTxt(2, 13, Me.lblEMail, Me.txtEMail3)
        End If

        If TekParam.DM5 <> "D" Then
            If Me.MaskaKomKontakt = "D" Then
                Me.DodPole("m-web", 16, Me.lblWeb, Me.txtWeb)
            Else
                Me.DodPole("m-kontakt", 15, lblKontakt, Me.txtKontakt)
                Me.DodPoleDesno("m-web", 16, Me.lblWeb, Me.txtWeb)
            End If
        End If

        Me.NadoluTek(1)

        Me.DodPole("m-gln", 20, Me.lblGLN, Me.txtGLN)
        Me.DodPole("p-alt_ime", 37, Me.lblAltIme, Me.txtAltIme)
        Me.DodPole("p-alt_adr", 37, Me.lblAltAdresa, Me.txtAltAdresa)

        Me.DodPole("alt-mesto", 15, Me.lblIspMesto, Me.txtIspMesto)
        Me.DodPoleDesno("alt-zemja", 13, Me.lblIspZemja, Me.txtIspZemja)
        ' Both delivery-place fields get the 10-point numeric font instead of the default.
        Me.txtIspMesto.Font = fontVel1
        Me.txtIspZemja.Font = fontVel1

        ' This group closes at 705, wider than the 624 used by the other groups.
        Me.ZavrsiGroup(705)

        Me.DodPoleMe("prazen", 60, Me.lblMemoKup, Me.txtMemoKup)

        ' The memo box takes the hidden label's position, so the 190-pixel box fills the space
        ' reserved for the "prazen" label row.
        Me.txtMemoKup.Location = Me.lblMemoKup.Location
        Me.txtMemoKup.Height = 190

        Me.txtMemoKup.TabStop = True : Me.txtMemoKup.Font = New System.Drawing.Font(TekProm.fontTekLat, 10)

        Me.lblMemoKup.SendToBack()

        Me.lblMemoKup.Visible = False

        ' Moves the layout cursor past the tall memo box so later controls do not overlap it.
        Me.NadoluTek(6)

        If TekParam.DM5 <> "D" Then
            Me.NovTabEden("podelba", Me.MojTabPodelba, Me.MojTabCel)
        End If
        Me.NovContainer(Me.MojTabPodelba)

        Me.NovGroup(grboxPodelba)

        ' Mirror of the first-tab checks: a list goes here only when PodelbiPrvEkran is too low to
        ' have placed it on the first tab. Lists 4 to 7 use thresholds 4 to 7.
        If PodelbiPrvEkran <= 0 Then
            Me.DodPole(AltIm.NajdiOpcImeMaska("meni-kdr1"), 15, lblPodel1, Me.lstKDrugo1)
        End If

        If PodelbiPrvEkran < 2 Then
            Me.DodPole(AltIm.NajdiOpcImeMaska("meni-kdr2"), 15, Me.lblPodel2, Me.lstKDrugo2)
        End If

        If PodelbiPrvEkran < 3 Then
            Me.DodPole(AltIm.NajdiOpcImeMaska("meni-kdr3"), 15, Me.lblPodel3, Me.lstKDrugo3)
        End If

        ' ELBELIA shows lstKDrugo4 on the first tab under the p-rel_leb label, so this tab skips
        ' it for that company.
        If KojaFirma <> "ELBELIA" Then
            If PodelbiPrvEkran < 4 Then
                Me.DodPole(AltIm.NajdiOpcImeMaska("podelba4"), 15, Me.lblPodel4, Me.lstKDrugo4)
            End If
        End If


        If PodelbiPrvEkran < 5 Then
            Me.DodPole(AltIm.NajdiOpcImeMaska("podelba5"), 15, Me.lblPodel5, Me.lstKDrugo5)
        End If

        If PodelbiPrvEkran < 6 Then
            Me.DodPole(AltIm.NajdiOpcImeMaska("podelba6"), 15, Me.lblPodel6, Me.lstKDrugo6)
        End If

        If PodelbiPrvEkran < 7 Then
            Me.DodPole(AltIm.NajdiOpcImeMaska("podelba7"), 15, Me.lblPodel7, Me.lstKDrugo7)
        End If

        ' Divisions 11 and 12 are added only with NoviKomintPodel "D", whatever the
        ' PodelbiPrvEkran value.
        If NoviKomintPodel = "D" Then
            Me.DodPole(AltIm.NajdiOpcImeMaska("podelba11"), 15, Me.lblPodel11, Me.lstKDrugo11)
            Me.DodPole(AltIm.NajdiOpcImeMaska("podelba12"), 15, Me.lblPodel12, Me.lstKDrugo12)
        End If

        ' Telnevex already placed the sales channel and unit lists on the first tab, so here it
        ' gets only the group button.
        If TekParam.PosebniMaski = PosebniMaskiMozni.Telnevex Then
            If PrikGrKup = "D" Then
                Me.DodPole("prazen", 15, lblLista, Me.cmdGrKup)
                Me.cmdGrKup.Text = resTek.GetStrRob("p-gr_Diviz") : Me.cmdGrKup.TabStop = False
            End If
        Else
            Me.DodPole("m-kanalprod", 35, lblKanalProd, Me.lstKanalProd)
            Me.DodPole("m-vidprodobj", 35, lblSifVPJ, Me.lstSifVPJ)

            If PrikGrKup = "D" Then
                Me.DodPole("prazen", 15, lblLista, Me.cmdGrKup)
                Me.cmdGrKup.Text = resTek.GetStrRob("p-gr_Diviz")
                Me.cmdGrKup.TabStop = False
            End If
        End If

        ' Either TolerDenaDosp or PrikTolerDenaKom being "D" shows the tolerance-days field.
        If TolerDenaDosp = "D" OrElse PrikTolerDenaKom = "D" Then
            Me.DodPole("tolerdenadosp", 3, lblTolerDenaDosp, txtTolerDenaDosp)
        End If

        ' The customer picture is drawn inside the divisions group, before the group is closed.
        If MoiKomintenti.DigniSlikaDali Then
            Me.NacrtajSlika()
        End If

        Me.ZavrsiGroup(624)

        If TekParam.DM5 <> "D" Then
            Me.NovTabEden("m-banka", Me.MojTabBanki, Me.MojTabCel)
        End If

        Me.NovContainer(Me.MojTabBanki)

        Me.NovBezGroup()

        ' The bank grid is sized 510 by 300 and uses fontVel1 and fontVel2. Its five column widths
        ' (65+160+145+140+140) add up to 650, wider than the grid.
        Me.lstBanki = New NasLstEd("lpop", 12, 20, 510, 300, Nothing, True, fontVel1, fontVel2)
        With lstBanki
            ' Columns and the first row must be added between PocniCrtanje and ZavrsiCrtanje; the
            ' row callback and handlers are attached before Pocni starts the grid.
            .PocniCrtanje()
            ' Each column is bound to an editor text box of this form. The code and IBAN boxes are
            ' passed as OpstTextBox.
            .DodajKolona("Sifra", resTek.GetStrRob("Sifra"), CType(Me.txtSifBan, OpstTextBox), 65)
            .DodajKolona("Ime", resTek.GetStrRob("p-ime_banka"), Me.txtImeBan, 160, True)
            .DodajKolona("m-ziro", resTek.GetStrRob("m-ziro"), Me.txtSmetka, 145)
            .DodajKolona("p-korisnik", resTek.GetStrRob("p-korisnik"), Me.txtImeKor, 140)
            .DodajKolona("p-iban", resTek.GetStrRob("p-iban"), CType(Me.txtIBAN, OpstTextBox), 140)
            .DodajRedica()
            .ZavrsiCrtanje()
            .PostaviCallBackRutini(AddressOf OdiVoNovRed)

            Me.DodajHandleri()

            .Pocni()
        End With

        lstBanki.MozeBrisenjeRed = True

        ' The column editor boxes are added to the tab next to the grid, so they belong to the
        ' same container.
        Me.MojTabBanki.Controls.AddRange(New System.Windows.Forms.Control() {lstBanki, txtSifBan, txtImeBan, txtSmetka, txtImeKor, txtIBAN})

        If TekParam.ZemiStr("kom_banki_sifr") <> "D" OrElse TekParam.DM5 = "D" Then
            ' The second bank/account pair goes 12 steps below, under the same kom_banki_sifr/DM5
            ' condition as the first pair on the first tab.
            Me.NadoluTekMe(12)
            Me.DodPoleMe("m-banka2", 16, Me.lblBanka2, Me.txtBanka2)
            Me.DodPoleMeDesno("m-ziro2", 16, lblZiro2, Me.txtZiro2)
        End If

        Me.ZavrsiNovBezGroup()

        ' DM5 alone gets the commercial-terms tab, holding only the contract-terms button.
        If TekParam.DM5 = "D" Then
            Me.NovTabEden("komerc-usl", Me.MojTabDM5, Me.MojTabCel)
            Me.NovContainer(Me.MojTabDM5)

            Me.NovBezGroup()
            ' Three single steps down push the button away from the top edge.
            Me.NadoluTekMe(1) : Me.NadoluTekMe(1) : Me.NadoluTekMe(1)
            Me.DodPoleMe("prazen", 15, Me.lblLista, Me.cmdKomercUsl)

            With cmdKomercUsl
                .Text = resTek.GetStrRob("dog-komerc-usl")
                ' The button is moved 200 pixels right, coloured light green and made twice its
                ' default height.
                .Left = .Left + 200
                .BackColor = Color.LightGreen
                .Height = .Height * 2
            End With


            Me.ZavrsiNovBezGroup()

        End If

    End Sub


End Class

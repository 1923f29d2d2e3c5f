' Lays out the mask form at run time in one pass. For every tab it chooses which control pairs
' appear and where, based on TekParam settings and many flag strings such as "D", "N", "1" and
' "2". Tabs are opened with NovTabEden and NovContainer. Fields are added through the DodPole
' family inside NovGroup/ZavrsiGroup or NovBezGroup/ZavrsiNovBezGroup brackets, and many rows are
' then nudged by direct Left, Top and Width edits. The same control often serves several captions,
' and paired conditions on different tabs decide which tab a field lands on, most visibly for the
' podel1..7 lists (split by PodelbiPrvEkran) and the alternate-name fields. The barcode grid
' lstBarKod and the optional OEM and packaging controls are built as NasLstEd lists and added to
' the form below MojTabCel; lstKarakt is built at the same point but added to the karakt tab.
Partial Public Class MaskArt
    Inherits MaskOpst

#Region " Windows Form Designer generated code "

    ''' <summary>
    ''' Builds everything in a single sequential pass. Many lines adjust Left, Top or Width with +=
    ''' or -=, and those edits only make sense against the values the preceding helper call just
    ''' assigned. Moving a call or a block therefore shifts the offsets of the controls after it.
    ''' </summary>
    Protected Overrides Sub NacrtajEkran()
        ' One 10-point font instance is shared by lstBarKod, lstKarakt and lstOEM (as both font
        ' arguments), and by lstDivizija when bPrikGrDiv is "D".
        Dim f9 As New Font(TekProm.fontTekNum, 10)

        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("meni-art", TocnaVisina(), TekProm.fontTekNum, 9, 550)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)
        ' The tab control height is 385 plus bDodajVisMaskArt. lstBarKod is later placed at
        ' MojTabCel.Top + MojTabCel.Height + 3, so changing this height moves the barcode grid by
        ' the same amount.
        NovTabCelAnchorGore(MojTabCel, 385 + bDodajVisMaskArt)
        NovTabEden("p-osn_pod", MojTabOsnPod, MojTabCel)
        NovContainer(MojTabOsnPod)
        KonfPrvGoreY = 5
        PreinacciKontroli()
        '***************** Grupa osnovni *********************
        NovGroup(grboxOsn)

        ' Width passed for the code field in the p-sif_ime row: 15 by default, 8 when DM5 is "D".
        ' DM5 also sets KirZaradiPrebar on txtSifra.
        Dim MaxSirSifArt As Integer = 15
        If TekParam.DM5 = "D" Then MaxSirSifArt = 8
        If TekParam.DM5 = "D" Then txtSifra.KirZaradiPrebar = True

        ' With TekGrPgrSys = "D", group and subgroup text fields open the first group. The
        ' lstSifPodg list in the podelba group is then hidden, in the branch where
        ' PodgrupiKakoTugaSifra is not "D".
        If TekParam.TekGrPgrSys = "D" Then
            DodPoleOpis("Grupa", 6, lblTekGr, txtTekGr, lblImeTekGr, 20)
            txtTekGr.TekSys = True

            DodPoleOpis("Podgrupa", 6, lblTekPGr, txtTekPGr, lblImeTekPGr, 20)
            txtTekPGr.TekSys = True
        End If

        DodPole("p-sif_ime", MaxSirSifArt, lblSifra, txtSifra)
        ' txtIme joins the code row through DodPoleDesnoTxt with index 1 against lblSifra. The
        ' same index pattern (1, then 2) builds the min/max/opt and dimension triplets further
        ' down.
        DodPoleDesnoTxt(1, 30, lblSifra, txtIme)

        If bTextilOptim = "D" Then DodPole("originalno-ime", 30, lblPDA_Ime, txtPDA_Ime)

        ' The extended DM5/UpMalArt block. The identical condition guards the later txtKolkuDrg
        ' row, which copies txtKolicEtalon.Left from this block, so the two conditions must change
        ' together.
        If TekParam.DM5 = "D" OrElse TekParam.UpMalArt Then
            DodPole("kratko-ime", 25, lblImeArt2, txtImeArt2)
            txtImeArt2.MaxLength = MaxSirKratkoImeDM

            DodPoleDesno("kolic-spor-cena", 5, lblKolicEtalon, txtKolicEtalon)
            ' After DodPoleDesno, the editor moves 175 px right and the auto-sized caption 159 px
            ' right. For example, an editor at Left 300 ends at 475 and a caption at 250 ends at
            ' 409.
            txtKolicEtalon.Left += 175 : lblKolicEtalon.AutoSize = True : lblKolicEtalon.Left += 159

            ' txtKategArt accepts one character and uses the Latin font set. lblKategArtDod gets
            ' its text and a 9-point regular font after DodPoleOpis has run.
            DodPoleOpis(AltIm.NajdiOpcImeMaska("kateg-art"), 2, lblKategArt, txtKategArt, lblKategArtDod, 10)
            txtKategArt.MaxLength = 1 : txtKategArt.FontLatinSet()
            lblKategArtDod.Text = resTek.GetStrRob("poed_zb_var")
            lblKategArtDod.Font = New Font(lblKategArtDod.Font.Name, 9, FontStyle.Regular)

            txtArtSabl.KirZaradiPrebar = True
            DodPoleDesnoOpis(AltIm.NajdiOpcImeMaska("art-sablon"), 6, lblArtSabl, txtArtSabl, lblImeArtSabl, 20)
            ' The SifKupKartFilt filter is set per field: "ZB" here, "M2" for txtPatMan and "R2"
            ' for txtPatRef.
            txtArtSabl.SifKupKartFilt = "ZB" : txtArtSabl.Font = New Font(TekProm.fontTek, 10)
            ' Left += 25 with Width -= 25 trims the caption from the left while its right edge
            ' (Left + Width) stays fixed. For example, Left 10 and Width 100 become Left 35 and
            ' Width 75, and the right edge stays at 110. lblEdM, lblPodTipUsl and lblCarProcKata
            ' use the same pair.
            lblArtSabl.Left += 25 : lblArtSabl.Width -= 25
        End If

        '*********** Ime na artikalot na drug jazik  (novo 11.10.2005) ****************
        If TekParam.PosebniMaski = PosebniMaskiMozni.Telnevex OrElse TekParam.PosebniMaski = PosebniMaskiMozni.IXVORO OrElse bAltIme12_PrvEkran = "D" OrElse bAltIme12_PrvEkran = "A" Then
            ' The width is AltImeSir when it is positive and 45 otherwise, so 0 or a negative
            ' value falls back to 45. The second-tab p-alt_ime row excludes Telnevex, IXVORO and
            ' bAltIme12_PrvEkran "D"/"A", the same cases that reach this row.
            DodPole(AltIm.NajdiOpcImeMaska("p-alt_ime"), IIf(AltImeSir > 0, AltImeSir, 45), lblAltIme, txtAltIme)
        End If

        ' bAltIme12_PrvEkran "D" or "B" puts the second alternate name on this tab, and the
        ' second-tab txtAltIme2 row excludes "D" and "B". With DaliStil = "D" this slot shows
        ' p-stil instead of txtAltIme2.
        If bAltIme12_PrvEkran = "D" OrElse bAltIme12_PrvEkran = "B" Then
            If TekParam.DaliStil = "D" Then
                DodPoleOpis("p-stil", 5, lblStil, txtStil, lblImeStil, 20)
                lblImeStil.Font = TekProm.FontMaskiUnicode
            Else
                ' The caption is PrefixNeKod plus the literal bAltIme2_Opis, not a resource key.
                ' The same prefix marks the other literal captions such as C-4, C-6, LAN and the
                ' price titles.
                DodPole(EkranOpst.PrefixNeKod & bAltIme2_Opis, IIf(AltIme2Sir > 0, AltIme2Sir, 45), lblAltIme2, txtAltIme2)
            End If
        End If

        If TekParam.Ime2Boja = "D" Then DodPole("boja", 7, lblImeArt2, txtImeArt2)

        If TekParam.PosebniMaski = PosebniMaskiMozni.Telnevex Then DodPole("m-SifKatHier", 35, lblSifHier, lstSifHier)

        ' Values of bAltSifImePrvEkr: "D" and "2" put the alternate code and name here, "2" also
        ' adds the numbered second alternate name, and "1" places only sifra-web in the edm row.
        ' The Dr.podatoci alternate-code row is skipped for all three values.
        If bAltSifImePrvEkr = "D" OrElse bAltSifImePrvEkr = "2" Then
            DodPole(AltIm.NajdiOpcImeMaska("altsifra-ime"), 12, lblAltSifra, txtAltSifra)
            ' txtAltIme is moved to 5 px past txtAltSifra's right edge, whatever DodPoleDesnoTxt
            ' assigned. For example, txtAltSifra at Left 120 with Width 90 puts txtAltIme at 215.
            DodPoleDesnoTxt(1, 35, lblAltSifra, txtAltIme) : txtAltIme.Left = txtAltSifra.Left + txtAltSifra.Width + 5

            If bAltSifImePrvEkr = "2" Then
                DodPole(AltIm.NajdiOpcImeMaska("p-alt_ime"), 30, lblAltIme2, txtAltIme2)
                ' The " 2" suffix is added to the caption DodPole produced. The second-tab
                ' txtAltIme2 row appends the same suffix, so both places label the field alike.
                lblAltIme2.Text &= " 2"
                If TekParam.ItiDali = "D" Then
                    ' The button is sized through DodPoleDesnoBezLbl and then pinned 2 px right of
                    ' txtAltIme2. TabStop False leaves it out of keyboard tabbing.
                    DodPoleDesnoBezLbl(15, cmdPromRefBroj, lblAltIme2, 20)
                    With cmdPromRefBroj
                        .Left = txtAltIme2.Left + txtAltIme2.Width + 2
                        .Text = resTek.GetStrRob("prom-ref-broj")
                        .TabStop = False
                    End With
                End If
            End If
        End If

        DodPole("tarifa", 15, lblSifTar, lstSifTar)

        ' The unit field is the list lstEdMera for DM5 (width 6) and for EdMSifri or UpMalArt
        ' (width 10), and the text box txtEdM (width 5) otherwise.
        If TekParam.DM5 = "D" Then
            DodPoleDesno("edm", 6, lblEdM, lstEdMera)
        ElseIf EdMSifri = "D" OrElse TekParam.UpMalArt Then
            DodPoleDesno("edm", 10, lblEdM, lstEdMera)
        Else
            DodPoleDesno("edm", 5, lblEdM, txtEdM)
        End If
        ' Runs after whichever of the three edm branches ran, since all of them use lblEdM.
        lblEdM.Left += 25 : lblEdM.Width -= 25

        If TekParam.DM5 = "D" OrElse TekParam.UpMalArt Then
            ' txtKolkuDrg is aligned under txtKolicEtalon, which the same DM5/UpMalArt condition
            ' placed above, and its auto-sized caption sits 97 px to its left. For example,
            ' txtKolicEtalon.Left 475 gives lblKolkuDrg.Left 378.
            DodPoleDesno("sodrz-spor", 5, lblKolkuDrg, txtKolkuDrg) : txtKolkuDrg.Left = txtKolicEtalon.Left : lblKolkuDrg.AutoSize = True : lblKolkuDrg.Left = txtKolkuDrg.Left - 97
        Else
            If bAltSifImePrvEkr = "1" Then
                DodPoleDesno("sifra-web", 6, lblAltSifra, txtAltSifra)
                ' The caption moves 200 right and loses 40 px of width, and the text box is then
                ' put 2 px past the caption's new right edge.
                lblAltSifra.Left += 200 : lblAltSifra.Width -= 40 : txtAltSifra.Left = lblAltSifra.Left + lblAltSifra.Width + 2
            ElseIf bPrikMkProiz <> "N" AndAlso ResNasi.Kultura = "MK" Then
                DodPoleDesno("makproiz", 2, lblMakProiz, txtMakProiz)
                lblMakProiz.Left += 212 : lblMakProiz.Width -= 10 : txtMakProiz.Left += 200
            End If
        End If

        If bOptimMaskArt = "1" Then '2004 - zatoa go napravi optimum na ekran (da izgleda optimalno)
            DodPoleDesno("Lokacija", 7, lblLokac, txtLokac)
            ' The location pair is laid out explicitly from txtEdM: the caption sits 10 px past
            ' txtEdM's right edge at width 65, and the box 3 px past the caption at width 75. For
            ' example, txtEdM at Left 300 with Width 50 gives lblLokac.Left 360 and txtLokac.Left
            ' 428.
            lblLokac.Width = 65 : lblLokac.Left = txtEdM.Left + txtEdM.Width + 10 : txtLokac.Left = lblLokac.Left + lblLokac.Width + 3
            txtLokac.Width = 75
        End If

        ' Any bMatUslKajP1 value other than "D" puts matusl here. "D" moves it beside the first
        ' podelba list, but only when PodelbiPrvEkran >= 1 and neither KonvZelezo "D" nor
        ' Kgr_AltKolic "P" applies.
        If bMatUslKajP1 <> "D" Then
            DodPole("matusl", 2, lblMatUsl, txtMatUsl)
            If ImeArt2TretTab = "1" Then
                DodPoleDesno("m-imeanal2", 25, lblImeArt2, txtImeArt2)
                ' lblImeArt2 is forced onto the matusl row (same Top), 100 px past txtMatUsl, at
                ' width 45. txtImeArt2 starts exactly where the caption ends.
                lblImeArt2.Width = 45 : lblImeArt2.Top = lblMatUsl.Top : lblImeArt2.Left = txtMatUsl.Left + txtMatUsl.Width + 100
                txtImeArt2.Left = lblImeArt2.Left + 45
            End If

            ' Every statement after Then on this single-line If, including the TextAlign change,
            ' depends on the condition.
            If bTextilOptim = "D" OrElse TekParam.KatalBrSys = "D" Then DodPoleDesno(EkranOpst.PrefixNeKod & bAltIme2_Opis, 15, lblAltIme2, txtAltIme2) : lblAltIme2.TextAlign = ContentAlignment.MiddleRight
        End If

        If TekParam.DM5 = "D" OrElse TekParam.UpMalArt Then
            If Not TekParam.UpMalArt Then
                DodPoleDesnoOpis(AltIm.NajdiOpcImeMaska("podtip-usl"), 2, lblPodTipUsl, txtPodTipUsl, lblImePodTipUsl, 14)
                txtPodTipUsl.FontLatinSet()
            End If
            ' The caption text and Latin font are set for both DM5 and UpMalArt, although the
            ' podtip-usl field itself is added only when UpMalArt is false.
            lblImePodTipUsl.Text = resTek.GetStrRob("8_art_9_foto") : UnvFont.FontLatSet(lblImePodTipUsl)
            lblPodTipUsl.Left += 25 : lblPodTipUsl.Width -= 25
        Else
            ' Order of precedence in the non-DM5 path: AptFondIntegr (sifra-fond-opc into
            ' txtAltIme), then DaliAmbVoArt, then bCarProcKata, then bKataCarBr (only when
            ' ImeArt2TretTab is not "1"), then Telnevex, then Fiori.
            If TekParam.AptFondIntegr Then
                DodPoleDesno("sifra-fond-opc", 7, lblAltIme, txtAltIme)
            Else
                ' Under DaliAmbVoArt the customs field takes its own row and m-ambal follows.
                ' bCarProcKata wins over bKataCarBr when both are "D".
                If TekParam.DaliAmbVoArt = "D" Then
                    If bCarProcKata = "D" Then
                        DodPoleDesno("car-stapka", 4, lblCarProcKata, txtCarProcKata)
                    ElseIf bKataCarBr = "D" Then
                        DodPoleOpis("m-car_broj", 10, lblCarBr, txtCarBr, lblImeCarBr, 20)
                    End If
                    DodPoleDesnoOpis("m-ambal", 6, lblSifAmb, txtSifAmb, lblImeAmb, 20)

                ElseIf bCarProcKata = "D" Then
                    DodPoleDesno("car-stapka", 4, lblCarProcKata, txtCarProcKata)
                    lblCarProcKata.Left += 25 : lblCarProcKata.Width -= 25
                ElseIf bKataCarBr = "D" AndAlso ImeArt2TretTab <> "1" Then
                    ' ImeArt2TretTab "1" excludes this branch, because that value adds m-car_broj
                    ' on the podelba tab instead.
                    DodPoleDesnoOpis("m-car_broj", 10, lblCarBr, txtCarBr, lblImeCarBr, 20)
                    lblCarBr.Left -= 5 : lblCarBr.Width += 5
                ElseIf TekParam.PosebniMaski = PosebniMaskiMozni.Telnevex Then
                    DodPoleDesno("Lokacija", 7, lblLokac, txtLokac)
                ElseIf TekParam.PosebniMaski = PosebniMaskiMozni.Fiori Then
                    DodPole(AltIm.NajdiOpcImeMaska("p-pod_art5"), 25, lblPodel5, lstDrugo5)
                End If
            End If
        End If
        ZavrsiGroup(700)

        '@@@@@@@@@ vtor del @@@@@@@@@@

        '***************** Grupa PODELBI ******************************
        NovGroup(grboxDrPod)
        '@@@
        Dim maxvisina As Integer = 30

        ' maxvisina is the width for the first-tab podelba lists. It stays 30 for Fiori and
        ' IXVORO; otherwise it is 15 with bNarPrvPanel or bTextilOptim and 21 without.
        If TekParam.PosebniMaski <> PosebniMaskiMozni.Fiori AndAlso TekParam.PosebniMaski <> PosebniMaskiMozni.IXVORO Then
            If bNarPrvPanel = "D" Then
                maxvisina = 15
            ElseIf bTextilOptim = "D" Then
                maxvisina = 15
            Else
                maxvisina = 21
            End If
        End If

        If TekParam.PodgrupiKakoTugaSifra = "D" Then
            ' With PodgrupiKakoTugaSifra "D" the subgroup is a code box with a description caption
            ' 5 px taller. Otherwise it is the lstSifPodg list at width maxvisina.
            DodPoleOpis(AltIm.NajdiOpcImeMaska("Podgrupa"), 6, lblSifPodg, txtSifPodg, lblImePodg, 25) : lblImePodg.Height += 5
            ' Both font assignments belong to the single-line If. The Unicode font applies when
            ' DM5 is "D" or P_KirLatGrupi is "L".
            If TekParam.DM5 = "D" OrElse TekParam.P_KirLatGrupi = "L" Then txtSifPodg.Font = TekProm.FontMaskiUnicode : lblImePodg.Font = TekProm.FontMaskiUnicode

        Else
            DodPole(AltIm.NajdiOpcImeMaska("Podgrupa"), maxvisina, lblSifPodg, lstSifPodg)
            If TekParam.DM5 = "D" OrElse TekParam.P_KirLatGrupi = "L" Then lstSifPodg.Font = TekProm.FontMaskiUnicode
            ' The list is still placed and then hidden, and NadoluTek(-0.5) takes back part of the
            ' vertical space. The TekGrPgrSys text fields at the top of the first group take over
            ' its role.
            If TekParam.TekGrPgrSys = "D" Then lblSifPodg.Visible = False : lstSifPodg.Visible = False : NadoluTek(-0.5)
        End If

        If TekParam.PosebniMaski <> PosebniMaskiMozni.Fiori AndAlso TekParam.PosebniMaski <> PosebniMaskiMozni.IXVORO AndAlso TekParam.PosebniMaski <> PosebniMaskiMozni.OTKUP Then
            If bNarPrvPanel = "D" Then
                ' With bNarPrvPanel "D" the automatic-order field goes on this tab, and the
                ' podelba-tab za-avtnar row is skipped for that value.
                DodPoleDesno("za-avtnar", 2, lblAvtNar, txtAvtNar, lblDodAvtNar, "dod-avt-skr") : lblAvtNar.AutoSize = True : lblAvtNar.Left += 25
            Else
                If bArtDiviz <> "N" AndAlso TekParam.DM5 <> "D" AndAlso Not TekParam.UpMalArt Then
                    ' The caption shifts 86 right and narrows by 79, so its right edge moves 7 px
                    ' right. SendToBack puts it behind sibling controls in z-order.
                    DodPoleDesno(AltIm.NajdiOpcImeMaska("skr-diviz"), 18, lblDivizija, lstDivizija) : lblDivizija.Left += 86 : lblDivizija.Width -= 79 : lblDivizija.AutoSize = True : lblDivizija.SendToBack()
                End If
            End If
        End If
        ' f9 is applied to lstDivizija whether or not the divizija row above was added.
        If bPrikGrDiv = "D" Then lstDivizija.Font = f9
        If TekParam.PosebniMaski = PosebniMaskiMozni.Selviria Then
            DodPole(AltIm.NajdiOpcImeMaska("p-pod_art7"), maxvisina, lblPodel7, lstDrugo7)
        End If
        ' KonvZelezo "D" or Kgr_AltKolic "P" takes podel1 (width 18) and txtKoef. Because the
        ' PodelbiPrvEkran >= 1 test is an ElseIf, podel1 is not placed a second time through it,
        ' but the PodelbiPrvEkran >= 2..7 rows below still run.
        If TekParam.KonvZelezo = "D" OrElse TekParam.Kgr_AltKolic = "P" Then
            DodPole(AltIm.NajdiOpcImeMaska("p-pod_art1"), 18, lblPodel1, lstDrugo1)
            If TekParam.Kgr_AltKolic = "P" Then
                DodPole(AltIm.NajdiOpcImeMaska("p-pod_art2"), 18, lblPodel2, lstDrugo2)
                ' Both txtKoef captions (kgr_parce here, kgr_metar in the other branch) use
                ' PostaviFormat(0, 4, 1000). The Dr.podatoci p-koef row excludes KonvZelezo "D"
                ' and Kgr_AltKolic "P", so txtKoef is not placed there as well.
                DodPole("kgr_parce", 8, lblKoef, txtKoef) : txtKoef.PostaviFormat(0, 4, 1000)
            Else
                NadoluTek(0.7)
                DodPole("kgr_metar", 8, lblKoef, txtKoef) : txtKoef.PostaviFormat(0, 4, 1000)
            End If
            If TekParam.KonvZelezo = "D" Then
                DodPoleDesno("kgr_metar_off", 8, lblProcAlkoh, txtProcAlkoh)
                ' txtProcAlkoh accepts negatives here and gets PostaviFormat(0, 3, 100). The same
                ' control is placed as proc-alkoh further down when bDaliProcAlkoh is "D".
                txtProcAlkoh.MozeNeg = True : txtProcAlkoh.PostaviFormat(0, 3, 100)
                lblProcAlkoh.Left += 50 : lblProcAlkoh.Width -= 45

            End If
            If TekParam.Kgr_AltKolic = "P" Then
                DodPole("metri-parce", 7, lblKolkuDrg, txtKolkuDrg)
            Else
                DodPole("cmetri-edm", 7, lblKolkuDrg, txtKolkuDrg)
                NadoluTek(0.7)
            End If
        ElseIf PodelbiPrvEkran >= 1 Then ' kgr povekje podelbi na prv ekran
            ' podel1 comes here when PodelbiPrvEkran >= 1. The podelba tab adds podel1 only when
            ' PodelbiPrvEkran <= 0, so the threshold moves the list between tabs.
            DodPole(AltIm.NajdiOpcImeMaska("p-pod_art1"), maxvisina, lblPodel1, lstDrugo1)
            If bMatUslKajP1 = "D" Then
                DodPoleDesno("matusl", 2, lblMatUsl, txtMatUsl) : lblMatUsl.Left += 210 : lblMatUsl.AutoSize = True : txtMatUsl.Left += 200
            End If
        End If

        ' Lists 2..7 follow the threshold rule, apart from the extra conditions on each row: list
        ' n goes on this tab when PodelbiPrvEkran >= n and on a later tab when it is < n. For
        ' example, PodelbiPrvEkran = 3 puts podel1..3 here, podel4..6 on the podelba tab and
        ' podel7 on the karakt tab.
        If PodelbiPrvEkran >= 2 Then
            ' bTextilOptim2 "D" adds the even-numbered lists 2, 4 and 6 with DodPoleDesno and a
            ' right-aligned caption instead of DodPole.
            If bTextilOptim2 = "D" Then
                DodPoleDesno(AltIm.NajdiOpcImeMaska("p-pod_art2"), maxvisina, lblPodel2, lstDrugo2)
                lblPodel2.TextAlign = ContentAlignment.MiddleRight
            Else
                DodPole(AltIm.NajdiOpcImeMaska("p-pod_art2"), maxvisina, lblPodel2, lstDrugo2)
            End If
        End If
        If PodelbiPrvEkran >= 3 Then DodPole(AltIm.NajdiOpcImeMaska("p-pod_art3"), maxvisina, lblPodel3, lstDrugo3)
        If PodelbiPrvEkran >= 4 Then
            If bTextilOptim2 = "D" Then
                DodPoleDesno(AltIm.NajdiOpcImeMaska("p-pod_art4"), maxvisina, lblPodel4, lstDrugo4)
                lblPodel4.TextAlign = ContentAlignment.MiddleRight
            Else
                DodPole(AltIm.NajdiOpcImeMaska("p-pod_art4"), maxvisina, lblPodel4, lstDrugo4)
            End If
        End If
        If PodelbiPrvEkran >= 5 Then DodPole(AltIm.NajdiOpcImeMaska("p-pod_art5"), maxvisina, lblPodel5, lstDrugo5)
        If PodelbiPrvEkran >= 6 Then
            If bTextilOptim2 = "D" Then
                DodPoleDesno(AltIm.NajdiOpcImeMaska("p-pod_art6"), maxvisina, lblPodel6, lstDrugo6)
                lblPodel6.TextAlign = ContentAlignment.MiddleRight
            Else
                DodPole(AltIm.NajdiOpcImeMaska("p-pod_art6"), maxvisina, lblPodel6, lstDrugo6)
            End If
        End If
        If PodelbiPrvEkran >= 7 Then DodPole(AltIm.NajdiOpcImeMaska("p-pod_art7"), maxvisina, lblPodel7, lstDrugo7)

        ' bTextilOptim2 takes precedence over bTextilOptim for str-katalog and also right-aligns
        ' the caption and makes it 4 px taller.
        If bTextilOptim2 = "D" Then
            DodPoleDesno("str-katalog", 6, lblBrivalin, txtBrivalin)
            lblBrivalin.TextAlign = ContentAlignment.MiddleRight : lblBrivalin.Height += 4
        ElseIf bTextilOptim = "D" Then
            DodPole("str-katalog", 6, lblBrivalin, txtBrivalin)
        End If

        ' The sost min/max/opt triplet comes here when bOptKolPrvEkran is "D" or PosebniMaski is
        ' IXVORO, unless bSokrijOptKol is "D". In all other cases the Else path handles the
        ' supplier field, and the Dr.podatoci tab may carry the triplet.
        If (bOptKolPrvEkran = "D" OrElse TekParam.PosebniMaski = PosebniMaskiMozni.IXVORO) Then
            If bSokrijOptKol <> "D" Then
                DodPole("sost", 10, lblSost, txtMinS)
                DodPoleDesnoTxt(1, 10, lblSost, txtMaxS)
                DodPoleDesnoTxt(2, 10, lblSost, txtOptS)
            End If
        Else
            '@ sifra komintent
            If TekParam.DM5 <> "D" AndAlso Not TekParam.UpMalArt AndAlso bTextilOptim <> "D" Then
                ' The supplier field is added here only outside DM5, UpMalArt and bTextilOptim.
                ' DM5 and UpMalArt add it on the komerc-usl tab, and bTextilOptim on the
                ' karakt-plus tab.
                DodPoleOpis(AltIm.NajdiOpcImeMaska("p-komint_dob"), 6, lblSifKom, txtSifKom, lblImeKom, 15)

                '@ da pokazuva na lot na maska ili na detalen ekran
                If TekParam.PosebniMaski <> PosebniMaskiMozni.Telnevex AndAlso Not TekParam.UpMal AndAlso TekParam.PosebniMaski <> PosebniMaskiMozni.CalsaRio AndAlso TekParam.ZemiStr("gar_mes_art") <> "D" Then       'DodPole zatoa sto stavam na drugi tab - pogledni prethodnata PARAMETRI
                    If (TekParam.RokKontr = "K" OrElse TekParam.RokKontr = "R" OrElse TekParam.RokKontr = "2" OrElse TekParam.SerBrDali = "D") AndAlso bSerIliBar <> "D" Then
                        If (bDaliSodrziEd = "D" OrElse bDaliSodrziEd = "K") AndAlso bBlokSodrziEd <> "D" Then
                            DodPoleDesno("rok-tra-den", 4, lblRokTraDen, txtRokTraDen)
                        End If
                    ElseIf TekParam.ZemiStr("gar_mes_art") = "R" Then
                        DodPoleDesno("rok-tra-den", 4, lblRokTraDen, txtRokTraDen)
                    End If
                End If
            End If
        End If

        If TekParam.DM5 = "D" OrElse TekParam.UpMalArt Then
            If TekParam.DM5 = "D" Then DodPoleOpis(AltIm.NajdiOpcImeMaska("tipart-zazal"), 4, lblTipArtZal, txtTipArtZal, lblImeTipArtZal, 20)

            DodPole(AltIm.NajdiOpcImeMaska("brand"), 20, lblSifBrand, lstSifBrand)
            DodPoleOpis(AltIm.NajdiOpcImeMaska("man-art"), 3, lblPatMan, txtPatMan, lblImePatMan, 10) : lblImePatMan.AutoSize = False : txtPatMan.SifKupKartFilt = "M2" : lblImePatMan.Height += 9 : lblImePatMan.Top -= 4
            DodPoleDesnoOpis(AltIm.NajdiOpcImeMaska("ref-art"), 3, lblPatRef, txtPatRef, lblImePatRef, 20) : lblImePatRef.AutoSize = False : lblImePatRef.Height += 9 : lblImePatRef.Top -= 4 : txtPatRef.SifKupKartFilt = "R2"

            DodPole(AltIm.NajdiOpcImeMaska("dat-art-vlist"), 10, lblDatArtPoc, txtDatArtPoc) : DodPoleDesnoTxt(1, 10, lblDatArtPoc, txtDatArtKr)
            DodPole(AltIm.NajdiOpcImeMaska("dat-art-mozenar"), 10, lblDatArtMozeNar, txtDatArtMozeNarPoc) : DodPoleDesnoTxt(1, 10, lblDatArtMozeNar, txtDatArtMozeNarKr)
            DodPole(AltIm.NajdiOpcImeMaska("dat-art-mozepriem"), 10, lblDatArtMozePriem, txtDatArtMozePriemPoc) : DodPoleDesnoTxt(1, 10, lblDatArtMozePriem, txtDatArtMozePriemKr)

            DodPole(AltIm.NajdiOpcImeMaska("sezonski"), 2, lblSezonski, chkSezonski) : DodPoleDesno("promotiven", 2, lblPromotiven, chkPromotiven) : lblPromotiven.Left -= 100 : chkPromotiven.Left -= 100
            DodPoleDesno(AltIm.NajdiOpcImeMaska("status-izlistan"), 2, lblStatusArt, chkStatusArt) : lblStatusArt.Left += 100 : chkStatusArt.Left += 100

            NadoluTek(1)
        End If

        If TekParam.PosebniMaski = PosebniMaskiMozni.CalsaRio Then DodPole("Lokacija", 7, lblLokac, txtLokac)

        ' stlokac is the caption key for the location rows in the next block and for the
        ' karakt-plus location row. AptFondIntegr switches it to poz-lista.
        Dim stlokac As String = "Lokacija"
        If TekParam.AptFondIntegr Then stlokac = "poz-lista"

        ' Skipped for one KojaFirma value and for the DM5, UpMalArt, UpMal and bTextilOptim
        ' layouts. bTextilOptim adds its location on the karakt-plus tab instead.
        If TekParam.KojaFirma <> "SOLROZO" AndAlso TekParam.DM5 <> "D" AndAlso Not TekParam.UpMalArt AndAlso Not TekParam.UpMal AndAlso bTextilOptim <> "D" Then
            If bArtPaleti = "D" OrElse TekParam.KonvZelezo = "D" OrElse bLokacDesno = "D" Then
                DodPoleDesno(stlokac, 7, lblLokac, txtLokac)
                ' The text box moves 125 right and the caption is fixed 65 px to its left at width
                ' 63, which leaves a 2 px gap. BringToFront raises the caption in z-order.
                txtLokac.Left += 125 : lblLokac.Left = txtLokac.Left - 65 : lblLokac.Width = 63
                lblLokac.BringToFront()

                '*****************************************************************
            ElseIf TekParam.PosebniMaski = PosebniMaskiMozni.CalsaRio Then

                '*****************************************************************
            ElseIf TekParam.PosebniMaski = PosebniMaskiMozni.OTKUP Then
                ' OTKUP gets the location on a row of its own. The CalsaRio branch above has no
                ' body: CalsaRio already added Lokacija before this block, and matching it here
                ' keeps the later branches from adding txtLokac again.
                DodPole(stlokac, 7, lblLokac, txtLokac)

            ElseIf TekParam.ZemiStr("art_marza") = "N" Then
                ' With art_marza "N" no marza row is added. AptFondIntegr gets a 2-wide location
                ' with description plus spec-lek, bLokacDesno "X" gets no location, and any other
                ' value gets the plain location row.
                If TekParam.AptFondIntegr Then
                    DodPoleOpis(stlokac, 2, lblLokac, txtLokac, lblLokacOpis, 6)
                    DodPoleDesnoOpis("spec-lek", 2, lblVoPDA, txtVoPDA, lblOpisVoPDA, 15)
                    lblOpisVoPDA.Text = resTek.GetStrRob("m-dn")
                ElseIf bLokacDesno = "X" Then
                Else
                    DodPole(stlokac, 7, lblLokac, txtLokac)
                End If

                If TekParam.PosebniMaski = PosebniMaskiMozni.IMPULS Then
                    ' IMPULS gets gar-mes here. The gar-mes branches in the block below skip
                    ' IMPULS, so this is the only place IMPULS receives gar-mes.
                    If TekParam.ZemiStr("gar_mes_art") = "D" Then DodPoleDesno("gar-mes", 4, lblRokTraDen, txtRokTraDen)

                End If
            Else
                ' Any art_marza other than "N" adds marza with the location beside it. On the next
                ' single-line If, both statements before Else run for AptFondIntegr.
                DodPole("marza", 6, lblMarza, txtMarza)
                '2004 centar DB2
                If TekParam.AptFondIntegr Then DodPoleOpis(stlokac, 2, lblLokac, txtLokac, lblLokacOpis, 6) : DodPoleDesno("spec-lek", 2, lblVoPDA, txtVoPDA) Else DodPoleDesno(stlokac, 7, lblLokac, txtLokac)
            End If
        End If

        If TekParam.AptFondIntegr Then
            ' lblLokacOpis gets its text here. For AptFondIntegr, the location block above created
            ' its row on both the art_marza "N" path and the other path.
            lblLokacOpis.Text = resTek.GetStrRob("p-poz-n-neg-lista")
            DodPoleOpis("m-atckod", 10, lblSifra_ATC, txtSifra_ATC, lblImeATC, 30)
            ' recept-mora reuses lblPodel4/lstDrugo4. The podelba-tab podel4 row excludes
            ' AptFondIntegr.
            DodPoleDesno(AltIm.NajdiOpcImeMaska("recept-mora"), 15, lblPodel4, lstDrugo4)
        End If

        If TekParam.PosebniMaski <> PosebniMaskiMozni.Telnevex AndAlso TekParam.PosebniMaski <> PosebniMaskiMozni.CalsaRio AndAlso TekParam.PosebniMaski <> PosebniMaskiMozni.OTKUP Then
            ' @ zakoment vcera Sep 07, da ne go zema routo dno i rok kontroli
            If TekParam.RokKontr = "K" OrElse TekParam.RokKontr = "R" OrElse TekParam.RokKontr = "2" OrElse TekParam.SerBrDali = "D" Then
                Dim stSerBr As String = "evid-kontr-br"
                If TekParam.SerBrDali = "D" Then stSerBr = "evid-ser-br"
                ' DodPole always runs in this branch. Only the caption override for bSerBrDali2
                ' "D" is conditional, because the If starts after the colon. stSerBr is
                ' evid-ser-br when SerBrDali is "D" and evid-kontr-br otherwise.
                DodPole(stSerBr, 2, lblRokKontrDali, txtRokKontrDali, lblDodRokKontrDali, "m-dod-dane") : If bSerBrDali2 = "D" Then lblDodRokKontrDali.Text = resTek.GetStrRob("m-dod-da2serne")

                If TekParam.PosebniMaski <> PosebniMaskiMozni.IMPULS Then
                    ' The first matching flag wins among SodrziEd, gar-mes and rok-tra-den.
                    ' rok-tra-den is then still skipped for UpMal.
                    If (bDaliSodrziEd = "D" OrElse bDaliSodrziEd = "K") AndAlso bBlokSodrziEd <> "D" Then
                        DodPoleDesno(AltIm.NajdiOpcImeMaska("SodrziEd"), 7, lblSodrziEd, txtSodrziEd)
                    ElseIf TekParam.ZemiStr("gar_mes_art") = "D" Then
                        DodPoleDesno("gar-mes", 4, lblRokTraDen, txtRokTraDen)
                    Else
                        If Not TekParam.UpMal Then DodPoleDesno("rok-tra-den", 4, lblRokTraDen, txtRokTraDen)
                    End If
                End If

            ElseIf bDaliSodrziEd = "D" AndAlso bBlokSodrziEd <> "D" Then
                ' Without RokKontr K/R/2 or SerBrDali, SodrziEd needs bDaliSodrziEd exactly "D";
                ' unlike the branch above, "K" is not accepted here.
                DodPole(AltIm.NajdiOpcImeMaska("SodrziEd"), 7, lblSodrziEd, txtSodrziEd)
            ElseIf TekParam.ZemiStr("gar_mes_art") = "D" Then
                If TekParam.PosebniMaski = PosebniMaskiMozni.IMPULS Then
                Else
                    DodPole("gar-mes", 4, lblRokTraDen, txtRokTraDen)
                End If
            End If
        End If

        If bDaliProcAlkoh = "D" Then
            ' With bDaliProcAlkoh "D", dalisurov goes beside proc-alkoh. dalisurov (or samo-sur
            ' for "M") gets its own row only when proc-alkoh is absent, and bParcVoArt is reached
            ' only if none of these apply.
            DodPole("proc-alkoh", 7, lblProcAlkoh, txtProcAlkoh) : If bDaliSurov = "D" Then DodPoleDesno("dalisurov", 2, lblDaliSurov, txtDaliSurov, lblDodDaliSurov, "m-dod-surov")

        ElseIf bDaliSurov = "D" Then
            DodPole("dalisurov", 2, lblDaliSurov, txtDaliSurov, lblDodDaliSurov, "m-dod-surov")

        ElseIf bDaliSurov = "M" Then
            DodPole("samo-sur", 2, lblDaliSurov, txtDaliSurov, lblDodDaliSurov, "m-dod-dane")

        ElseIf bParcVoArt = "D" Then
            If TekParam.PosebniMaski = PosebniMaskiMozni.IMPULS Then
                DodPoleDesno("parc-vo-art", 3, lblParcVoArt, txtParcVoArt)
            Else
                DodPole("parc-vo-art", 3, lblParcVoArt, txtParcVoArt)
            End If
        End If

        ' Both the Ogranicuvanja("SB") call and the placement belong to the single-line If.
        ' txtRokKontrDali is the same box used for the evid-kontr-br row above.
        If bSerIliBar = "D" Then txtRokKontrDali.Ogranicuvanja("SB") : DodPoleDesno("ser-ili-bar", 2, lblRokKontrDali, txtRokKontrDali)


        If TekParam.DaliPelveLin = "D" Then
            DodPoleOpis("m-velicskala", 6, lblSifra_VelSkala, txtSifra_VelSkala, lblIme_VelSkala, 5)
            ' txtForsBoja is placed relative to txtForsVelic through DodPoleDesnoTxtOdPreth, and
            ' the description caption then moves 40 px right. The next line raises the pair in
            ' z-order.
            DodPoleDesno("m-dalivelicboja", 2, lblForsVelic, txtForsVelic, lblDodForsVelic, "m-dod-dane") : DodPoleDesnoTxtOdPreth(2, lblForsVelic, txtForsBoja, txtForsVelic) : lblDodForsVelic.Left += 40
            lblForsVelic.BringToFront() : txtForsVelic.BringToFront()
        End If

        '------------
        If TekParam.DM5 <> "D" AndAlso Not TekParam.UpMalArt AndAlso bTextilOptim <> "D" Then  'dodadeno 29.12.2004
            ' Telnevex gets komercijalno, min-kol-nar, the pallet row and kom-vo-transp with no
            ' further flags. The other layouts, except Fiori, IXVORO and OTKUP, depend on
            ' KonvZelezo and bPakuv_ArtMask.
            If TekParam.PosebniMaski = PosebniMaskiMozni.Telnevex Then
                DodPole("komercijalno", 7, lblImakomerc, txtImakomerc)
                DodPoleDesno("min-kol-nar", 7, lblMultiFaktor, txtMultiFaktor)
                DodPole(AltIm.NajdiOpcImeMaska("komerc-vopaleti"), 7, lblImaPaleti, txtImaPaleti)
                DodPoleDesno("kom-vo-transp", 7, lblImabroevi, txtImabroevi)

            ElseIf TekParam.PosebniMaski <> PosebniMaskiMozni.Fiori AndAlso TekParam.PosebniMaski <> PosebniMaskiMozni.IXVORO AndAlso TekParam.PosebniMaski <> PosebniMaskiMozni.OTKUP Then
                If TekParam.KonvZelezo = "D" Then
                    DodPole(AltIm.NajdiOpcImeMaska("komercijalno"), 7, lblImakomerc, txtImakomerc)
                    DodPoleDesno("Lokacija", 7, lblLokac, txtLokac)
                ElseIf bPakuv_ArtMask <> "N" Then
                    DodPole(AltIm.NajdiOpcImeMaska("komercijalno"), 7, lblImakomerc, txtImakomerc)
                    If TekParam.AptFondIntegr Then
                        DodPoleDesnoOpis("ort-pomag", 2, lblPDA_Ime, txtPDA_Ime, lblOpisPDA_Ime, 15)
                        lblOpisPDA_Ime.Text = resTek.GetStrRob("m-dn")
                    ElseIf bArtTransp <> "N" Then
                        DodPoleDesno(AltIm.NajdiOpcImeMaska("transportno"), 7, lblImabroevi, txtImabroevi)
                    End If
                    ' Without AptFondIntegr the next row is picked in this order: bArtPaleti (with
                    ' min-kol-nar beside it when bMultiFaktorDali is "D"), then bMultiFaktorDali
                    ' alone, then VolumArtMask "D" for p-volumen.
                    If Not TekParam.AptFondIntegr Then
                        If bArtPaleti = "D" Then
                            DodPole(AltIm.NajdiOpcImeMaska("vopaleti"), 7, lblImaPaleti, txtImaPaleti)
                            If bMultiFaktorDali = "D" Then DodPoleDesno("min-kol-nar", 7, lblMultiFaktor, txtMultiFaktor)
                        ElseIf bMultiFaktorDali = "D" Then
                            DodPole("min-kol-nar", 7, lblMultiFaktor, txtMultiFaktor)
                        ElseIf VolumArtMask = "D" Then
                            DodPole("p-volumen", 8, lblVolumen, txtVolumen)
                        End If
                    End If
                End If
            End If
        End If

        ' bREgNarDo reuses the DM5 date and checkbox controls under other captions:
        ' txtDatArtMozeNarKr becomes datum-izlistan and chkSezonski becomes regularen.
        If bREgNarDo = "D" Then
            DodPole("datum-izlistan", 10, lblDatArtMozeNar, txtDatArtMozeNarKr)

            DodPoleDesno("regularen", 2, lblSezonski, chkSezonski)

            If bOptimMaskArt = "1" Then
                ' chkPromotiven is laid out from chkSezonski. Its caption starts 20 px past the
                ' checkbox's right edge and is 50 px narrower, and the checkbox follows 4 px after
                ' the caption.
                DodPoleDesno("oneshot", 2, lblPromotiven, chkPromotiven) : lblPromotiven.Left = chkSezonski.Left + chkSezonski.Width + 20 : lblPromotiven.Width -= 50 : chkPromotiven.Left = lblPromotiven.Left + lblPromotiven.Width + 4
            End If
        End If

        If TekParam.DM5 <> "D" AndAlso Not TekParam.UpMalArt Then
            If TekParam.PosebniMaski = PosebniMaskiMozni.Telnevex Then
                ' AdjLabelTez runs right after the weight row is added and before txtBruto is
                ' placed after txtTezina.
                DodPole("tez-neto-bruto", 6, lblTezina, txtTezina) : AdjLabelTez()
                DodPoleDesnoTxtOdPreth(6, lblTezina, txtBruto, txtTezina)
                DodPoleDesno(AltIm.NajdiOpcImeMaska("brand"), 13, lblSifBrand, lstSifBrand)

            ElseIf TekParam.PosebniMaski = PosebniMaskiMozni.CalsaRio Then

                ' CalsaRio adds podel2, podel3 and podel1 in that order at width 25. The podelba
                ' tab skips its podel1-3 block for CalsaRio.
                DodPole(AltIm.NajdiOpcImeMaska("p-pod_art2"), 25, lblPodel2, lstDrugo2)
                DodPole(AltIm.NajdiOpcImeMaska("p-pod_art3"), 25, lblPodel3, lstDrugo3)
                DodPole(AltIm.NajdiOpcImeMaska("p-pod_art1"), 25, lblPodel1, lstDrugo1)
            ElseIf TekParam.PosebniMaski = PosebniMaskiMozni.IXVORO Then

                DodPole("mp-neto", 6, lblTezina, txtTezina) : DodPoleDesno("mp-bruto", 6, lblBruto, txtBruto)
                DodPole(AltIm.NajdiOpcImeMaska("p-pod_art1"), 25, lblPodel1, lstDrugo1)
                DodPoleDesno("lin-kalap", 12, lblPDA_Ime, txtPDA_Ime)
            ElseIf TekParam.PosebniMaski = PosebniMaskiMozni.OTKUP Then

            Else
                ' For KojaFirma "Multi" the brand row is left out. Every other value in this path
                ' adds it at width 13.
                If KojaFirma = "Multi" Then 'Ako ima komponenti, brend e u stotici
                Else : DodPole(AltIm.NajdiOpcImeMaska("brand"), 13, lblSifBrand, lstSifBrand) : End If
                ' The weight row needs a non-Fiori layout and bArtTez other than "N". The
                ' kolkubrand, PDA and aktiven fields are nested inside it, so bArtTez "N" removes
                ' them as well.
                If TekParam.PosebniMaski <> PosebniMaskiMozni.Fiori AndAlso bArtTez <> "N" Then
                    DodPoleDesno("tez-neto-bruto", 6, lblTezina, txtTezina) : AdjLabelTez()
                    DodPoleDesnoTxtOdPreth(6, lblTezina, txtBruto, txtTezina)
                    If TekParam.PosebniMaski <> PosebniMaskiMozni.IMPULS AndAlso bPrikBrendKol <> "N" Then DodPole(AltIm.NajdiOpcImeMaska("kolkubrand"), 7, lblKolkuDrg, txtKolkuDrg)

                    If bPrikPDA <> "N" AndAlso Not TekParam.AptFondIntegr Then
                        ' art_aktiven "A" shows m-aktiven here instead of the PDA field. Value "D"
                        ' shows it on its own row further down.
                        If TekParam.ZemiStr("art_aktiven") = "A" Then
                            DodPoleDesno("m-aktiven", 2, lblAktiven, txtAktiven, lblDodAktiven, "m-dod-dane")
                        Else
                            If bPrikPDA = "S" Then
                                ' The prod-so-sifra caption is made 25 px taller than the default.
                                DodPoleDesno("prod-so-sifra", 2, lblVoPDA, txtVoPDA) : lblVoPDA.Height += 25
                            Else
                                DodPoleDesno("m-vopda", 2, lblVoPDA, txtVoPDA)
                            End If
                            ' Unless bEliminirajIskl is "D", chkIskluci is placed after txtVoPDA
                            ' and gets its text from the iskluci key; both statements depend on
                            ' the If.
                            If bEliminirajIskl <> "D" Then DodPoleDesnoTxtOdPreth(12, lblVoPDA, chkIskluci, txtVoPDA) : chkIskluci.Text = resTek.GetStrRob("iskluci")
                        End If
                    End If
                End If
            End If
        End If

        If PrikManager = "D" Then DodPoleOpis(AltIm.NajdiOpcImeMaska("man-art"), 3, lblPatMan, txtPatMan, lblImePatMan, 10) : lblImePatMan.AutoSize = False
        If TekParam.PosebniMaski = PosebniMaskiMozni.IMPULS Then
            DodPole("p-alt_ime", 35, lblAltIme, txtAltIme)
            DodPole(AltIm.NajdiOpcImeMaska("p-pod_art1"), 25, lblPodel1, lstDrugo1)
            DodPole(AltIm.NajdiOpcImeMaska("p-pod_art3"), 25, lblPodel3, lstDrugo3)
        End If
        If RokTraMes = "D" Then
            DodPole("rok-tra-mes", 4, lblRokTraDen, txtRokTraDen)
            ' Every statement after Then runs only with PakNarSys "D": the caption gets a "... "
            ' prefix, moves 60 px left and auto-sizes.
            If TekParam.PakNarSys = "D" Then DodPoleDesnoOpis("od-denot-na-otvaranje", 2, lblVoPDA, txtVoPDA, lblOpisVoPDA, 15) : lblOpisVoPDA.Text = resTek.GetStrRob("m-dn") : lblVoPDA.Text = "... " & lblVoPDA.Text : lblVoPDA.Left -= 60 : lblVoPDA.AutoSize = True
        End If

        If TekParam.ZemiStr("art_aktiven") = "D" Then
            ' m-aktiven row for art_aktiven "D". With Selviria, po-dezeni takes the slot beside it
            ' and mp-Uces is not placed here.
            DodPole("m-aktiven", 2, lblAktiven, txtAktiven, lblDodAktiven, "m-dod-dane")
            If TekParam.PosebniMaski = PosebniMaskiMozni.Selviria Then
                DodPoleDesno("po-dezeni", 2, lblVoPDA, txtVoPDA)
            ElseIf TekParam.ZemiStr("art_uces") = "D" Then
                DodPoleDesno("mp-Uces", 6, lblUces, txtUces)
            End If

            If TekParam.PosebniMaski = PosebniMaskiMozni.Telnevex Then DodPoleDesno("rok-tra-den", 4, lblRokTraDen, txtRokTraDen)
        ElseIf TekParam.ZemiStr("art_uces") = "D" Then
            ' Without art_aktiven "D", mp-Uces gets a row of its own instead of sitting beside
            ' m-aktiven.
            DodPole("mp-Uces", 6, lblUces, txtUces)
        End If

        If bCena6Art = "D" Then DodPoleDesno(EkranOpst.PrefixNeKod & "C-6", 7, lblPCena6, txtPCena6)

        If TekParam.AptFondIntegr Then
            ' AptFondIntegr reuses the SodrziEd, Koef, PCena5 and PCena6 controls here. lblKoef
            ' and lblPCena6 are pulled 40 px left after placement and then auto-size.
            DodPole("m-brvopakuv", 4, lblSodrziEd, txtSodrziEd) : lblSodrziEd.Height += 5
            DodPoleDesno("lenti-vopakuv", 4, lblKoef, txtKoef) : lblKoef.Location = New Point(lblKoef.Location.X - 40, lblKoef.Location.Y) : lblKoef.AutoSize = True
            ' Every statement after the second Then, including the lblPCena6 move, runs only when
            ' the trimmed moze_dozvbr setting is not "N".
            DodPole("m-dozvpakuv", 4, lblPCena5, txtPCena5) : If TekParam.ZemiStr("moze_dozvbr").Trim <> "N" Then DodPoleDesno("m-dozvbr", 4, lblPCena6, txtPCena6) : lblPCena6.Location = New Point(lblPCena6.Location.X - 40, lblPCena6.Location.Y) : lblPCena6.AutoSize = True
        End If

        ' ToUpper makes the test case-insensitive, so both "d" and "D" add p-neto-gotov.
        If NetoGotovVoCena6.ToUpper = "D" Then DodPole("p-neto-gotov", 4, lblPCena6, txtPCena6) : lblPCena6.AutoSize = True
        ' Records whether the price blocks below set up txtPresmNabCena. The FakturnaSifrovnik
        ' block reads it so that it does not add the field a second time.
        Dim bPrikazanFakNabCena1 As Boolean = False


        ' Price captions use a font of KonfDefTockiFont + 1 + bZgol_Font_Ceni points; for example,
        ' 9 + 1 + 0 gives 10. dogcena is skipped when bKrijCKata is "D" or "A" and for OTKUP and
        ' IXVORO.
        If TekParam.AptFondIntegr Then
            DodPole("ref-cena", 7, lblSpecena, txtSpecena) : lblSpecena.Font = New Font(TekProm.fontTek, KonfDefTockiFont + 1 + bZgol_Font_Ceni)
        ElseIf bKrijCKata <> "D" AndAlso bKrijCKata <> "A" AndAlso _
            TekParam.PosebniMaski <> PosebniMaskiMozni.OTKUP AndAlso TekParam.PosebniMaski <> PosebniMaskiMozni.IXVORO Then

            ' For one KojaFirma value without CigFirma, the first price is captioned ceni1-5, and
            ' four more price boxes are added beside it without captions further down.
            If TekParam.KojaFirma = "CALNOREL" AndAlso TekParam.CigFirma <> "D" Then
                DodPole("ceni1-5", 7, lblDogcena, txtDogcena) : lblDogcena.Font = New Font(TekProm.fontTek, KonfDefTockiFont + 1 + bZgol_Font_Ceni)
            ElseIf TekParam.CenaNaslov1 <> "" Then
                ' A non-empty CenaNaslov1 replaces the dogcena resource caption with PrefixNeKod
                ' plus that literal title.
                DodPole(EkranOpst.PrefixNeKod & TekParam.CenaNaslov1, 7, lblDogcena, txtDogcena) : lblDogcena.Font = New Font(TekProm.fontTek, KonfDefTockiFont + 1 + bZgol_Font_Ceni)
            Else
                DodPole("dogcena", 7, lblDogcena, txtDogcena)
            End If
        End If

        If TekParam.PosebniMaski <> PosebniMaskiMozni.Telnevex AndAlso TekParam.PosebniMaski <> PosebniMaskiMozni.IXVORO AndAlso TekParam.PosebniMaski <> PosebniMaskiMozni.OTKUP Then
            ' AptFondIntegr puts posl-nabc-so-ddv in txtPresmNabCena, sets the placement flag and
            ' moves the caption 40 px left.
            If TekParam.AptFondIntegr Then
                bPrikazanFakNabCena1 = True
                DodPoleDesno("posl-nabc-so-ddv", 7, lblPresmNabCena, txtPresmNabCena) : lblPresmNabCena.Location = New Point(lblPresmNabCena.Location.X - 40, lblPresmNabCena.Location.Y) : lblPresmNabCena.AutoSize = True

            ElseIf bKrijCKata = "D" OrElse bKrijCKata = "M" Then
                ' With bKrijCKata "D" or "M" only KonvZelezo gets a price box here (txtGotcena
                ' under CenaNaslov3). Otherwise this block adds no price fields.
                If TekParam.KonvZelezo = "D" Then
                    DodPoleDesno(EkranOpst.PrefixNeKod & TekParam.CenaNaslov3, 7, lblGotcena, txtGotcena) : lblGotcena.Font = New Font(TekProm.fontTek, KonfDefTockiFont + 1 + bZgol_Font_Ceni)

                End If

            ElseIf TekParam.KojaFirma = "CALNOREL" AndAlso TekParam.CigFirma <> "D" Then
                ' CALNOREL places four prices without labels at offsets 23, 34, 43 and 52 from
                ' lblDogcena. All four share the font created for lblMalcena.
                DodPoleDesnoBezLbl(7, txtMalcena, lblDogcena, 23) : lblMalcena.Font = New Font(TekProm.fontTek, KonfDefTockiFont + 1 + bZgol_Font_Ceni)
                DodPoleDesnoBezLbl(7, txtGotcena, lblDogcena, 34) : lblGotcena.Font = lblMalcena.Font
                DodPoleDesnoBezLbl(7, txtPCena4, lblDogcena, 43) : lblPCena4.Font = lblMalcena.Font
                DodPoleDesnoBezLbl(7, txtPCena5, lblDogcena, 52) : lblPCena5.Font = lblMalcena.Font
            ElseIf bKrijCKata = "A" Then
                ' For bKrijCKata "A" the purchase price needs CenaNabSifrovnik "D". The flag is
                ' set even when DM5 or UpMalArt skips the DodPole call, and that also stops the
                ' later FakturnaSifrovnik fallback from adding the field.
                If TekParam.CenaNabSifrovnik = "D" Then
                    bPrikazanFakNabCena1 = True
                    If TekParam.DM5 <> "D" AndAlso Not TekParam.UpMalArt Then DodPole(EkranOpst.PrefixNeKod & ResNasi.CenaNabSifr, 7, lblPresmNabCena, txtPresmNabCena)
                    lblPresmNabCena.Font = New Font(TekProm.fontTek, KonfDefTockiFont + 1 + bZgol_Font_Ceni)
                End If
            ElseIf TekParam.CenaNaslov2 <> "" Then
                DodPoleDesno(EkranOpst.PrefixNeKod & TekParam.CenaNaslov2, 7, lblMalcena, txtMalcena) : lblMalcena.Font = New Font(TekProm.fontTek, KonfDefTockiFont + 1 + bZgol_Font_Ceni)
                ' CenaNaslov3 is nested under CenaNaslov2, so a third title appears only when the
                ' second is non-empty.
                If TekParam.CenaNaslov3 <> "" Then
                    DodPole(EkranOpst.PrefixNeKod & TekParam.CenaNaslov3, 7, lblGotcena, txtGotcena) : lblGotcena.Font = New Font(TekProm.fontTek, KonfDefTockiFont + 1 + bZgol_Font_Ceni)
                    ' CigFirma "D" fills the rest of the row with akciza-kgr. Otherwise the
                    ' purchase-price, special-price or lok-kons-mag choice below applies.
                    If TekParam.CigFirma = "D" Then 'znaci kata = CIGARI
                        DodPoleDesno("akciza-kgr", 7, lblPCena5, txtPCena5)
                    Else
                        ' With FakturnaSifrovnik "D" the purchase price is not added here. It is
                        ' left to the block after this chain, which checks bPrikazanFakNabCena1.
                        If TekParam.CenaNabSifrovnik = "D" AndAlso TekParam.FakturnaSifrovnik <> "D" Then
                            DodPoleDesno(EkranOpst.PrefixNeKod & ResNasi.CenaNabSifr, 7, lblPresmNabCena, txtPresmNabCena) : lblPresmNabCena.Font = New Font(TekProm.fontTek, KonfDefTockiFont + 1 + bZgol_Font_Ceni)
                            bPrikazanFakNabCena1 = True
                            If TekParam.SpeCenaSifrovnik = "D" Then DodPole(EkranOpst.PrefixNeKod & TekParam.CenaNaslovSpe, 7, lblSpecena, txtSpecena) : lblSpecena.Font = New Font(TekProm.fontTek, KonfDefTockiFont + 1 + bZgol_Font_Ceni)
                        ElseIf TekParam.SpeCenaSifrovnik = "D" Then
                            DodPoleDesno(EkranOpst.PrefixNeKod & TekParam.CenaNaslovSpe, 7, lblSpecena, txtSpecena) : lblSpecena.Font = New Font(TekProm.fontTek, KonfDefTockiFont + 1 + bZgol_Font_Ceni)
                        ElseIf TekParam.PosebniMaski = PosebniMaskiMozni.Pellaria Then
                            DodPole("lok-kons-mag", 13, lblAltSifra, txtAltSifra)
                        End If
                    End If
                ElseIf TekParam.CenaNabSifrovnik = "D" Then
                    DodPole(EkranOpst.PrefixNeKod & ResNasi.CenaNabSifr, 7, lblPresmNabCena, txtPresmNabCena) : lblPresmNabCena.Font = New Font(TekProm.fontTek, KonfDefTockiFont + 1 + bZgol_Font_Ceni)
                    bPrikazanFakNabCena1 = True
                    If TekParam.SpeCenaSifrovnik = "D" Then DodPoleDesno(EkranOpst.PrefixNeKod & TekParam.CenaNaslovSpe, 7, lblSpecena, txtSpecena) : lblSpecena.Font = New Font(TekProm.fontTek, KonfDefTockiFont + 1 + bZgol_Font_Ceni)
                ElseIf TekParam.SpeCenaSifrovnik = "D" Then
                    DodPole(EkranOpst.PrefixNeKod & TekParam.CenaNaslovSpe, 7, lblSpecena, txtSpecena) : lblSpecena.Font = New Font(TekProm.fontTek, KonfDefTockiFont + 1 + bZgol_Font_Ceni)
                End If
            Else
                ' Default layout: gotcena beside the first price unless bKrijCKata is "E", then
                ' the purchase price on its own row for CenaNabSifrovnik "D".
                If bKrijCKata <> "E" Then DodPoleDesno("gotcena", 7, lblGotcena, txtGotcena)
                If TekParam.CenaNabSifrovnik = "D" Then
                    bPrikazanFakNabCena1 = True
                    DodPole(EkranOpst.PrefixNeKod & ResNasi.CenaNabSifr, 7, lblPresmNabCena, txtPresmNabCena) : lblPresmNabCena.Font = New Font(TekProm.fontTek, KonfDefTockiFont + 1 + bZgol_Font_Ceni)
                End If
            End If
        End If
        ' Runs whether or not any branch placed txtPresmNabCena. The box is disabled unless
        ' bEditNabCSifr is "D".
        If bEditNabCSifr <> "D" Then txtPresmNabCena.Enabled = False
        If TekParam.FakturnaSifrovnik = "D" Then
            ' The caption comes from the cena_naslov_fakt setting instead of a resource key.
            DodPole(EkranOpst.PrefixNeKod & TekParam.ZemiStr("cena_naslov_fakt"), 7, lblFakturna, txtFakturna) : lblFakturna.Font = New Font(TekProm.fontTek, KonfDefTockiFont + 1 + bZgol_Font_Ceni)

            ' bDodCeni456 is read one character per price. Position 0 "D" adds C-4 and position 1
            ' adds C-5; position 2 adds C-6 only when position 1 is also "D". So "DDN" gives C-4
            ' and C-5, "NDD" gives C-5 and C-6, and "DND" gives only C-4. The <> "" test guards
            ' Substring(0, 1).
            If bDodCeni456 <> "" AndAlso bDodCeni456.Substring(0, 1) = "D" Then
                DodPoleDesno(EkranOpst.PrefixNeKod & "C-4", 7, lblPCena4, txtPCena4)
            ElseIf TekParam.CenaNabSifrovnik = "D" AndAlso Not bPrikazanFakNabCena1 Then
                ' Fallback: when no branch above set up the purchase price and C-4 is not taking
                ' the slot, it goes beside the invoice price here and the flag is set.
                DodPoleDesno(EkranOpst.PrefixNeKod & ResNasi.CenaNabSifr, 7, lblPresmNabCena, txtPresmNabCena) : lblPresmNabCena.Font = New Font(TekProm.fontTek, KonfDefTockiFont + 1 + bZgol_Font_Ceni)
                bPrikazanFakNabCena1 = True
            End If
        ElseIf bDodCeni456 <> "" AndAlso bDodCeni456.Substring(0, 1) = "D" Then
            If bTextilOptim2 = "D" Then
                DodPoleDesno(EkranOpst.PrefixNeKod & "C-4", 7, lblPCena4, txtPCena4)
            Else
                DodPole(EkranOpst.PrefixNeKod & "C-4", 7, lblPCena4, txtPCena4)
            End If
        End If

        ' All four statements after Then depend on bFondSpec. lblSpecena is widened by 15 and
        ' moved 15 left, which keeps its right edge.
        If bFondSpec = "D" Then DodPole("ref-tend", 2, lblRefTend, txtRefTend) : DodPoleDesno("ref-nabc", 7, lblSpecena, txtSpecena) : lblSpecena.Width += 15 : lblSpecena.Left -= 15

        ' The Length checks keep Substring(1, 1) and Substring(2, 1) from running on strings
        ' shorter than 2 or 3 characters.
        If bDodCeni456.Length >= 2 AndAlso bDodCeni456.Substring(1, 1) = "D" Then
            DodPole(EkranOpst.PrefixNeKod & "C-5", 7, lblPCena5, txtPCena5)

            If bDodCeni456.Length >= 3 AndAlso bDodCeni456.Substring(2, 1) = "D" Then
                DodPoleDesno(EkranOpst.PrefixNeKod & "C-6", 7, lblPCena6, txtPCena6)
            End If
        End If

        ' txtPCena4 is placed at offset 47 here, even when the CALNOREL branch above already
        ' placed it at 43.
        If TekParam.ItiDali = "D" AndAlso Korisnik.SpecGlavenUser Then DodPoleDesnoBezLbl(7, txtPCena4, lblDogcena, 47)    'daj razmak od 47-23

        ' chkDozvoliRabat is captioned m-dozv-rabat for RabatArtDali "D", "K" or "A" and
        ' flex-rabat for "W". Any other value leaves the checkbox out.
        If TekParam.RabatArtDali = "D" OrElse TekParam.RabatArtDali = "K" OrElse TekParam.RabatArtDali = "A" Then
            DodPole("m-dozv-rabat", 12, lblDozvoliRabat, chkDozvoliRabat)
        ElseIf TekParam.RabatArtDali = "W" Then
            DodPole("flex-rabat", 12, lblDozvoliRabat, chkDozvoliRabat)
        End If

        If Not TekParam.OEMDali Then
            If TekParam.SifAvtoDel = "D" OrElse OrgNezavisCenKat = "D" Then
                ' p-prod_cena needs both OrgNezavisCenKat and OrgNezavis to be "D". p-zaliha needs
                ' only SifAvtoDel or OrgNezavisCenKat, and gets the " (Org ...)" suffix only with
                ' OrgNezavisCenKat.
                If OrgNezavisCenKat = "D" AndAlso TekParam.OrgNezavis = "D" Then
                    DodPole("p-prod_cena", 7, lblProdCena, txtProdCena)
                    lblProdCena.Text &= " (Org " & TekParam.DefOrg & ")"
                End If
                ' The stock row passes lbltxtZaliha where the other rows pass an input control.
                DodPole("p-zaliha", 7, lblZaliha, lbltxtZaliha)
                If OrgNezavisCenKat = "D" Then lblZaliha.Text &= " (Org " & TekParam.DefOrg & ")"
            End If
        End If

        If TekParam.PosebniMaski = PosebniMaskiMozni.Fiori Then
            ' Fiori and IXVORO put txtDeklArt on this tab with fixed heights 55 and 65 and TabStop
            ' on. The Dr.podatoci m-opis row excludes both layouts.
            DodPole("m-opis", 35, lblDeklArt, txtDeklArt) : txtDeklArt.Height = 55 : txtDeklArt.TabStop = True
            NadoluTek(1.2)
            DodPole(AltIm.NajdiOpcImeMaska("p-pod_art1"), 20, lblPodel1, lstDrugo1)
            DodPole(AltIm.NajdiOpcImeMaska("p-pod_art2"), 20, lblPodel2, lstDrugo2)
        ElseIf TekParam.PosebniMaski = PosebniMaskiMozni.IXVORO Then
            DodPole("m-opis", 30, lblDeklArt, txtDeklArt) : txtDeklArt.Height = 65 : txtDeklArt.TabStop = True
            NadoluTek(1.9)
        End If

        '--------------- OPCIONALNO VO ODRE\. DEJTSVO ----------------

        If TekParam.PosebniMaski = PosebniMaskiMozni.Weld Then
            ' Weld adds podel7 here. The karakt-tab podel7 row excludes Weld and Selviria.
            DodPole(AltIm.NajdiOpcImeMaska("p-pod_art7"), 25, lblPodel7, lstDrugo7)
        End If
        ' UpMal without UpMalArt reuses the date-range, blok-pop and price-group controls that the
        ' DM5/UpMalArt layouts place elsewhere.
        If Not TekParam.UpMalArt AndAlso TekParam.UpMal Then
            DodPole("sifart-kaj-dob", 9, lblAltSifra, txtAltSifra)
            DodPoleDesno("m-broj_presm_grupa", 3, lblPresmGrupa, txtPresmGrupa) : lblPresmGrupa.Height += 9

            DodPole(AltIm.NajdiOpcImeMaska("dat-art-vlist"), 10, lblDatArtPoc, txtDatArtPoc) : DodPoleDesnoTxt(1, 10, lblDatArtPoc, txtDatArtKr)
            DodPole(AltIm.NajdiOpcImeMaska("dat-art-mozenar"), 10, lblDatArtMozeNar, txtDatArtMozeNarPoc) : DodPoleDesnoTxt(1, 10, lblDatArtMozeNar, txtDatArtMozeNarKr)
            DodPole(AltIm.NajdiOpcImeMaska("dat-art-mozepriem"), 10, lblDatArtMozePriem, txtDatArtMozePriemPoc) : DodPoleDesnoTxt(1, 10, lblDatArtMozePriem, txtDatArtMozePriemKr)

            DodPole(AltIm.NajdiOpcImeMaska("blok-pop"), 2, lblBlokadaPop, chkBlokadaPop) : lblBlokadaPop.AutoSize = True

            ' lblGrupa_Marza is fixed 18 px right of chkBlokadaPop at width 110. txtGrupa_Marza
            ' follows 2 px after it and the description 1 px after the box, so chkBlokadaPop.Left
            ' 200 puts them at 218 and 330.
            DodPoleDesno("m-grpmarza", 6, lblGrupa_Marza, txtGrupa_Marza, lblImeGrpMarza, "") : lblGrupa_Marza.Left = chkBlokadaPop.Left + 18 : lblGrupa_Marza.Width = 110
            txtGrupa_Marza.Left = lblGrupa_Marza.Left + lblGrupa_Marza.Width + 2 : lblImeGrpMarza.Left = txtGrupa_Marza.Left + txtGrupa_Marza.Width + 1
        End If

        ZavrsiGroup(700)
        '@@@@

        Dim pomdog As Integer = 0 : Dim sirbarkod As String = "barkod" : Dim godaida As Integer = 1

        ' bAvtoDel "D" sets pomdog and godaida to 140. This moves the barcode grid 140 px left and
        ' widens it by 2 × 140 + 140, and the caption key becomes vozila.
        If bAvtoDel = "D" Then
            pomdog = 140 : sirbarkod = "vozila" : godaida = 140
        End If
        ' dodvis moves the grid left by 50 for bTrebaBarKodPakuv and by another 50 for NomSoPak
        ' "D"/"P" or ArtOpisBar, which also add zash 50 to the width. TrebaZaKolicVoAbarKod
        ' instead moves the grid 50 right and adds 50 to godaida.
        Dim dodvis As Integer = 0
        If bTrebaBarKodPakuv = "D" Then dodvis = 50

        NovBezGroup()

        Dim zash As Integer = 0
        If TekParam.NomSoPak = "D" OrElse TekParam.NomSoPak = "P" OrElse TekParam.ArtOpisBar = "D" Then
            dodvis += 50 : zash = 50
        ElseIf TekParam.TrebaZaKolicVoAbarKod = "D" Then
            dodvis -= 50 : godaida += 50
        End If

        ' Left is 227 − dodvis − pomdog and width is 210 + 2·pomdog + godaida + zash; Top sits 3
        ' px below MojTabCel. Worked values: the defaults give Left 227 and width 211; NomSoPak
        ' "D" gives 177 and 261; bAvtoDel "D" alone gives 87 and 630; TrebaZaKolicVoAbarKod "D"
        ' gives 277 and 261.
        lstBarKod = New NasLstEd(sirbarkod, 227 - dodvis - pomdog, MojTabCel.Top + MojTabCel.Height + 3, 210 + (2 * pomdog) + godaida + zash, 110 + bDodajVisBarArt, Nothing, True, f9, f9)
        ' lstKarakt is created with a provisional rectangle (50, 100, 300 × 200). It is added to
        ' MojTabKarakt only later, where its Top and Height are trimmed.
        lstKarakt = New NasLstEd(sirbarkod, 50, 100, 300, 200, Nothing, True, f9, f9)
        '******************************
        With lstBarKod
            ' Every NasLstEd here is built in one order: PocniCrtanje, the DodajKolona calls,
            ' DodajRedica, ZavrsiCrtanje, PostaviCallBackRutini(OdiVoNovRed) and Pocni. lstBarKod
            ' also calls DodajHandleri before Pocni.
            .PocniCrtanje()
            ' Columns are chosen by priority: NomSoPak D/P, then ArtOpisBar, then AvtoDelPL, then
            ' the default. The Controls.AddRange chain below uses the same priority and adds
            ' exactly the editors bound in the matching branch, so the two chains must stay in
            ' step.
            If TekParam.NomSoPak = "D" OrElse TekParam.NomSoPak = "P" Then
                .DodajKolona("barkod", resTek.GetStrRob(sirbarkod), txtBarKod, 120, False, Nothing)
                If TekParam.NomSoPak = "D" Then
                    .DodajKolona("zakolic", resTek.GetStrRob("m-zakolku"), txtZaKolicBK, 70, False, Nothing)
                    .DodajKolona("cenapak", resTek.GetStrRob("cena-lot-matrix"), txtNomCenaPak, 80, False, Nothing)
                    .DodajKolona("opispak", resTek.GetStrRob("m-opis"), txtNomOpisPak, 170, False, Nothing)
                Else
                    .DodajKolona("zakolic", resTek.GetStrRob("m-zakolku"), txtZaKolicBK, 85, False, Nothing)
                End If
            ElseIf TekParam.ArtOpisBar = "D" Then
                .DodajKolona("barkod", resTek.GetStrRob(sirbarkod), txtBarKod, 180, False, Nothing)
                .DodajKolona("opispak", resTek.GetStrRob("m-opis"), txtNomOpisPak, 150, False, Nothing)
            ElseIf TekParam.AvtoDelPL Then
                ' AvtoDelPL reuses the zakolic and cenapak column keys under the m-godina and
                ' god-do captions with the GodOd_Izlez and GodDo_Izlez callbacks. txtDrugo2BK gets
                ' txtDrugo2BK_Vlez.
                .DodajKolona("brandbk", "M", txtBarBrand, 30, False, Nothing)
                .DodajKolona("imebrandbk", resTek.GetStrRob("brend"), lblBarBrandIme, 75, True, Nothing)
                .DodajKolona("drg2bk", resTek.GetStrRob("model"), txtDrugo2BK, 50, False, Nothing, AddressOf txtDrugo2BK_Vlez)
                .DodajKolona("imedrg2bk", resTek.GetStrRob("Ime"), lblImeDrgBK, 100, True, Nothing)
                .DodajKolona("barkod", "cm3/gor_BARKOD", txtBarKod, 110, False, Nothing)
                .DodajKolona("opispak", "Motor", txtNomOpisPak, 80, False, Nothing)
                .DodajKolona("zakolic", resTek.GetStrRob("m-godina"), txtZaKolicBK, 67, False, AddressOf GodOd_Izlez)
                .DodajKolona("cenapak", resTek.GetStrRob("god-do"), txtNomCenaPak, 67, False, AddressOf GodDo_Izlez)
            Else
                .DodajKolona("barkod", resTek.GetStrRob(sirbarkod), txtBarKod, 150 + 2 * pomdog, False, Nothing)
                If bAvtoDel = "D" Then
                    .DodajKolona("drg2bk", resTek.GetStrRob("brand"), txtDrugo2BK, 40, False, Nothing)
                    .DodajKolona("imedrg2bk", resTek.GetStrRob("Ime"), lblImeDrgBK, 100, True, Nothing)
                Else
                    ' Outside bAvtoDel the drg2bk and imedrg2bk columns still exist at width 1,
                    ' and zakolic drops to width 0 without TrebaZaKolicVoAbarKod. Their editors
                    ' therefore stay bound to the list in the default layout and are added to the
                    ' form below.
                    .DodajKolona("drg2bk", resTek.GetStrRob("brand"), txtDrugo2BK, 1, True, Nothing)
                    .DodajKolona("imedrg2bk", resTek.GetStrRob("Ime"), lblImeDrgBK, 1, True, Nothing)
                End If
                If TekParam.TrebaZaKolicVoAbarKod = "D" Then
                    .DodajKolona("zakolic", resTek.GetStrRob("p-kolicina"), txtZaKolicBK, 50, False, Nothing)
                Else
                    .DodajKolona("zakolic", resTek.GetStrRob("p-kolicina"), txtZaKolicBK, 0, True, Nothing)
                End If
            End If
            .DodajRedica() : .ZavrsiCrtanje() : .PostaviCallBackRutini(AddressOf OdiVoNovRed)
            DodajHandleri()
            .Pocni()
        End With
        With lstKarakt
            .PocniCrtanje()
            .DodajKolona("Sifra_Karakt", resTek.GetStrRob("m-sifraviddog"), txtSifra_Karakt, 0, True, Nothing)
            .DodajKolona("Ime_Karakt", resTek.GetStrRob("Ime"), txtImeKarakt, 150, True, Nothing)
            .DodajKolona("Karakt", resTek.GetStrRob("p-karakt"), txtKarakt, 300, False, Nothing)
            .DodajRedica() : .ZavrsiCrtanje() : .PostaviCallBackRutini(AddressOf OdiVoNovRed) : .Pocni()
        End With
        ' The barcode box accepts 50 characters with bAvtoDel "D" and 25 otherwise.
        If bAvtoDel = "D" Then txtBarKod.MaxLength = 50 Else txtBarKod.MaxLength = 25

        ' Column widths for AvtoDelPL are adjusted only after the list has been built and started.
        If TekParam.AvtoDelPL Then SetSiriniAvtoDelPL()

        If TekParam.NomSoPak = "D" Then
            Me.Controls.AddRange(New Control() {lstBarKod, txtBarKod, txtZaKolicBK, txtNomCenaPak, txtNomOpisPak})
        ElseIf TekParam.NomSoPak = "P" Then
            Me.Controls.AddRange(New Control() {lstBarKod, txtBarKod, txtZaKolicBK})
        ElseIf TekParam.ArtOpisBar = "D" Then
            Me.Controls.AddRange(New Control() {lstBarKod, txtBarKod, txtNomOpisPak})
        ElseIf TekParam.AvtoDelPL Then
            Me.Controls.AddRange(New Control() {lstBarKod, txtBarBrand, lblBarBrandIme, txtBarKod, txtDrugo2BK, lblImeDrgBK, txtZaKolicBK, txtNomOpisPak, txtNomCenaPak})
        Else

            Me.Controls.AddRange(New Control() {lstBarKod, txtBarKod, txtDrugo2BK, lblImeDrgBK, txtZaKolicBK})
        End If
        If bDeklArt_Osn = "D" Then
            ' With bDeklArt_Osn "D", txtDeklArt sits 5 px right of the barcode grid with the same
            ' Top and Height and width 280, and the F4 hint label goes 2 px below it. The
            ' Dr.podatoci m-opis row is skipped for this value.
            With txtDeklArt : .Height = lstBarKod.Height : .Width = 280 : .TabStop = True : .Top = lstBarKod.Top : .Left = lstBarKod.Left + lstBarKod.Width + 5 : End With
            Me.Controls.Add(txtDeklArt)
            With lblOpisCopyDekl
                .Location = New Point(txtDeklArt.Left + 3, txtDeklArt.Top + txtDeklArt.Height + 2)
                .Text = "F4 - copy text"
                .AutoSize = True
            End With
            Me.Controls.Add(lblOpisCopyDekl)
        End If

        If TekParam.OEMDali Then
            ' The OEM list goes 10 px right of the barcode grid at the same Top, with height 110 +
            ' bDodajVisBarArt.
            lstOEM = New NasLstEd("oem", lstBarKod.Left + lstBarKod.Width + 10, lstBarKod.Top, 250, 110 + bDodajVisBarArt, Nothing, True, f9, f9)
            With lstOEM
                .PocniCrtanje()
                .DodajKolona("oem", resTek.GetStrRob("oem-broj"), txtOEM, 200, False, Nothing)
                .DodajRedica() : .ZavrsiCrtanje() : .PostaviCallBackRutini(AddressOf OdiVoNovRed) : .Pocni()
            End With
            Me.Controls.AddRange(New Control() {lstOEM, txtOEM})
        End If
        If bTrebaBarKodPakuv = "D" Then
            ' The packaging caption (140 × 20) goes 10 px right of the grid at its Top, and the
            ' 180 × 20 box follows 10 px after the caption's right edge.
            With lblNomPakuv : .Location = New Point(lstBarKod.Left + lstBarKod.Width + 10, lstBarKod.Top) : .Size = New Size(140, 20) : .Text = resTek.GetStrRob("m-barkod-pakuv") : End With
            With txtNomPakuv : .Location = New Point(lblNomPakuv.Left + lblNomPakuv.Width + 10, lstBarKod.Top) : .Size = New Size(180, 20) : End With
            Me.Controls.AddRange(New Control() {lblNomPakuv, txtNomPakuv})
        End If
        '@ Ovie 2 linii za pomestuvanje na barkodovite
        If TekParam.PosebniMaski = PosebniMaskiMozni.Telnevex AndAlso TekParam.KatPriorVidObj = "D" Then
            ' Telnevex places the list at fixed coordinates (470, 437) with width 140 and adds it
            ' straight to the form, outside any group.
            lstKatPriorVidObj.Location = New Point(470, 437) : lstKatPriorVidObj.Width = 140 : Me.Controls.Add(lstKatPriorVidObj)
        End If
        '@ Dodadeno 28.12.2003

        NacrtajSlika()
        ' Font overrides for txtIme: Telnevex uses fontTekLatYU. With P_KirLatImeArt "L" the font
        ' follows Zemi.JazikEkr, so "HR" gets fontTekLatYU and any other value gets fontTekNum,
        ' and lblImeKom changes the same way.
        If TekParam.PosebniMaski = PosebniMaskiMozni.Telnevex Then
            txtIme.Font = New Font(TekProm.fontTekLatYU, txtIme.Font.Size)
        ElseIf TekParam.P_KirLatImeArt = "L" Then
            If Zemi.JazikEkr = "HR" Then
                txtIme.Font = New Font(TekProm.fontTekLatYU, txtIme.Font.Size) : lblImeKom.Font = New Font(TekProm.fontTekLatYU, lblImeKom.Font.Size)
            Else
                txtIme.Font = New Font(TekProm.fontTekNum, txtIme.Font.Size) : lblImeKom.Font = New Font(TekProm.fontTekNum, lblImeKom.Font.Size)
            End If
        End If
        ZavrsiNovBezGroup()
        '#VtorTabPocetok



        '#****************************
        If TekParam.DM5 <> "D" Then NovTabEden("podelba", MojTabPodelba, MojTabCel)
        ' NovTabEden for podelba, on the line above, is skipped for DM5, but NovContainer and the
        ' podelba group still run.
        NovContainer(MojTabPodelba)
        '>>>>>>>>>>> PODELBA  <<<<<<<<<<<<<<<<<<<<<<<<
        NovGroup(grboxPodelba)

        ' On the podelba tab, podel1 needs PodelbiPrvEkran <= 0 and podel2 needs PodelbiPrvEkran <
        ' 2, and neither applies with Kgr_AltKolic "P". IXVORO and KonvZelezo get only podel2
        ' here, IMPULS gets podel2 through its own branch, and CalsaRio skips podel1-3.
        If TekParam.PosebniMaski <> PosebniMaskiMozni.CalsaRio Then
            If TekParam.PosebniMaski <> PosebniMaskiMozni.Fiori AndAlso TekParam.PosebniMaski <> PosebniMaskiMozni.IMPULS Then
                If TekParam.PosebniMaski = PosebniMaskiMozni.IXVORO OrElse TekParam.KonvZelezo = "D" Then
                    DodPole(AltIm.NajdiOpcImeMaska("p-pod_art2"), 25, lblPodel2, lstDrugo2)
                ElseIf TekParam.Kgr_AltKolic <> "P" Then
                    If PodelbiPrvEkran <= 0 Then DodPole(AltIm.NajdiOpcImeMaska("p-pod_art1"), 25, lblPodel1, lstDrugo1)
                    If PodelbiPrvEkran < 2 Then DodPole(AltIm.NajdiOpcImeMaska("p-pod_art2"), 25, lblPodel2, lstDrugo2)
                End If
            End If

            If TekParam.PosebniMaski = PosebniMaskiMozni.IMPULS Then
                DodPole(AltIm.NajdiOpcImeMaska("p-pod_art2"), 25, lblPodel2, lstDrugo2)
            ElseIf PodelbiPrvEkran < 3 Then
                DodPole(AltIm.NajdiOpcImeMaska("p-pod_art3"), 25, lblPodel3, lstDrugo3)
            End If
        End If
        ' podel4 is omitted for AptFondIntegr, which used lstDrugo4 for recept-mora on the first
        ' tab. podel5 is omitted for Fiori.
        If Not TekParam.AptFondIntegr AndAlso PodelbiPrvEkran < 4 Then DodPole(AltIm.NajdiOpcImeMaska("p-pod_art4"), 25, lblPodel4, lstDrugo4)
        If TekParam.PosebniMaski <> PosebniMaskiMozni.Fiori AndAlso PodelbiPrvEkran < 5 Then DodPole(AltIm.NajdiOpcImeMaska("p-pod_art5"), 25, lblPodel5, lstDrugo5)
        If PodelbiPrvEkran < 6 Then DodPole(AltIm.NajdiOpcImeMaska("p-pod_art6"), 25, lblPodel6, lstDrugo6)

        ' m-SifKatHier is placed here except for Telnevex, which put lstSifHier on the first tab,
        ' and for bOptimMaskArt "1".
        If TekParam.PosebniMaski <> PosebniMaskiMozni.Telnevex AndAlso bOptimMaskArt <> "1" Then DodPole("m-SifKatHier", 35, lblSifHier, lstSifHier)
        If TekParam.KontoVoKata = "D" Then DodPoleOpis("m-kto", 6, lblKtoAnal, txtKtoAnal, lblImeKtoAnal, 20)

        ' ImeArt2TretTab "1" adds m-car_broj here. The first-tab bKataCarBr branch that tests
        ' ImeArt2TretTab excludes that value.
        If bKataCarBr = "D" AndAlso ImeArt2TretTab = "1" Then
            DodPoleOpis("m-car_broj", 10, lblCarBr, txtCarBr, lblImeCarBr, 20)
        End If

        ' za-avtnar comes here unless bNarPrvPanel is "D", which puts it on the first tab.
        If TekParam.DM5 <> "D" AndAlso Not TekParam.UpMalArt AndAlso bNarPrvPanel <> "D" Then DodPole("za-avtnar", 2, lblAvtNar, txtAvtNar, lblDodAvtNar, "dod-za-avtnar")

        '@@@@
        ZavrsiGroup(624)
        '****************
        If TekParam.PosebniMaski <> PosebniMaskiMozni.Telnevex AndAlso TekParam.KatPriorVidObj = "D" Then
            NovBezGroup()
            ' Non-Telnevex layouts place lstKatPriorVidObj through the group helper. Telnevex puts
            ' it on the form at a fixed point under the barcodes.
            DodPoleMe("m-karakt-za", 15, lblKatPriorVidObj, lstKatPriorVidObj)
        End If

        '********************************************************

        If TekParam.DM5 = "D" OrElse TekParam.UpMalArt Then NovTabEden("logist-pod", MojTabDrugiPod, MojTabCel) Else If bOptimMaskArt <> "1" Then NovTabEden("p-dr_podat", MojTabDrugiPod, MojTabCel)

        ' The line above creates this tab as logist-pod for DM5/UpMalArt, or as p-dr_podat when
        ' bOptimMaskArt is not "1". NovContainer runs in every case.
        NovContainer(MojTabDrugiPod)
        '>>>>>>>>>>> Dr.podatoci  <<<<<<<<<<<<<<<<<<<<<<<<
        If bAvtoDel = "D" Then
            ' For bAvtoDel "D" the group opens with no condition, fabr-broj goes into it unless
            ' OEMDali is set, and it is closed here only when bDevFraJazik is non-empty.
            NovGroup(grboxAltSif)

            If Not TekParam.OEMDali Then DodPole("fabr-broj", 30, lblImeArt2, txtImeArt2)
            If bDevFraJazik <> "" Then ZavrsiGroup(624)
        Else
            ' Otherwise the group opens only when bAltSifImePrvEkr is not "2", the same test that
            ' guards the ZavrsiGroup(624) after the alternate-name rows.
            If bAltSifImePrvEkr <> "2" Then NovGroup(grboxAltSif)
        End If

        '@
        If TekParam.DM5 = "D" OrElse TekParam.UpMalArt Then
            ' DM5/UpMalArt logistics rows. txtTipEtik gets MaxLength 1 and the Latin font set, as
            ' it does on the karakt tab.
            DodPoleOpis(AltIm.NajdiOpcImeMaska("layout-unit"), 4, lblLayOutUnit, txtLayOutUnit, lblImeLayOutUnit, 20) : lblImeLayOutUnit.Font = TekProm.FontMaskiUnicode
            DodPole(AltIm.NajdiOpcImeMaska("tip-etik"), 2, lblTipEtik, txtTipEtik) : txtTipEtik.MaxLength = 1 : txtTipEtik.FontLatinSet()
            NadoluTek(0.5)
            DodPole(AltIm.NajdiOpcImeMaska("ed-komercijalno"), 7, lblImakomerc, txtImakomerc)
            DodPole(AltIm.NajdiOpcImeMaska("ed-transportno"), 7, lblImabroevi, txtImabroevi)
            DodPole(AltIm.NajdiOpcImeMaska("vopaleti"), 7, lblImaPaleti, txtImaPaleti)
            DodPole(AltIm.NajdiOpcImeMaska("kolic-zanar"), 7, lblKolicZaNar, txtKolicZaNar)
            ' txtMultiFaktor is replaced with a new NumTextBox("+0") before it is placed. The
            ' earlier min-kol-nar placements all require DM5 not "D" and UpMalArt false, so none
            ' of them runs together with this branch.
            txtMultiFaktor = New NumTextBox("+0") : DodPoleDesno("min-kol-nar", 7, lblMultiFaktor, txtMultiFaktor)
            DodPole("tez-neto-bruto", 7, lblTezina, txtTezina) : AdjLabelTez() : DodPoleDesnoTxt(1, 7, lblTezina, txtBruto)

            ' Depth, width and height are a triplet built with indices 1 and 2. The karakt tab
            ' adds the same three boxes for the non-DM5 layouts.
            DodPole("dlab-sir-vis", 7, lblDimenzii, txtDolzina) : DodPoleDesnoTxt(1, 7, lblDimenzii, txtSirina) : DodPoleDesnoTxt(2, 7, lblDimenzii, txtVisina)

            NadoluTek(0.5)
            DodPole(AltIm.NajdiOpcImeMaska("priv-label"), 2, lblPrivLabel, chkPrivLabel)
            DodPole(AltIm.NajdiOpcImeMaska("izvor-nab"), 2, lblIzvorNab, txtIzvorNab, lblIzvorNabOpis, "izvor-nab-opis") : txtIzvorNab.FontLatinSet()
            DodPole("car-stapka", 4, lblCarProcKata, txtCarProcKata)
            DodPole(AltIm.NajdiOpcImeMaska("sevodi-nazal"), 2, lblSeVodiNaZal, chkSeVodiNaZal)
            DodPoleDesno("rok-tra-mes", 4, lblRokTraDen, txtRokTraDen) : lblRokTraDen.Height += 7
        ElseIf ImeArt2TretTab = "D" Then
            DodPole("m-imeanal2", 30, lblImeArt2, txtImeArt2)
        End If

        '@
        If bAltSifImePrvEkr <> "D" AndAlso bAltSifImePrvEkr <> "2" AndAlso bAltSifImePrvEkr <> "1" AndAlso TekParam.DM5 <> "D" AndAlso Not TekParam.UpMalArt AndAlso Not TekParam.UpMal Then
            '@ alternativa sifra
            DodPole("altsifra", 13, lblAltSifra, txtAltSifra)
            ' m-alt_edm is added beside the alternate code only when the AltEdmMaskArt setting is
            ' "D".
            If TekParam.ZemiStr("AltEdmMaskArt") = "D" Then DodPoleDesno("m-alt_edm", 5, lblAltEdM, txtAltEdM)
        End If

        '* alternativa ime
        If TekParam.PosebniMaski <> PosebniMaskiMozni.Telnevex AndAlso TekParam.PosebniMaski <> PosebniMaskiMozni.IXVORO AndAlso TekParam.PosebniMaski <> PosebniMaskiMozni.IMPULS AndAlso TekParam.DM5 <> "D" AndAlso Not TekParam.UpMalArt AndAlso Not TekParam.AptFondIntegr AndAlso bAltSifImePrvEkr <> "D" AndAlso bAltSifImePrvEkr <> "2" AndAlso TekParam.DM5 <> "D" AndAlso bAltIme12_PrvEkran <> "D" AndAlso bAltIme12_PrvEkran <> "A" Then DodPole(AltIm.NajdiOpcImeMaska("p-alt_ime"), 35, lblAltIme, txtAltIme)

        '* alternativa ime2
        If TekParam.DM5 <> "D" AndAlso Not TekParam.UpMalArt AndAlso bTextilOptim <> "D" AndAlso TekParam.KatalBrSys <> "D" AndAlso bAltSifImePrvEkr <> "2" AndAlso bAltIme12_PrvEkran <> "D" AndAlso bAltIme12_PrvEkran <> "B" AndAlso TekParam.Ime2Boja <> "D" Then DodPole(AltIm.NajdiOpcImeMaska("p-alt_ime"), 30, lblAltIme2, txtAltIme2) : lblAltIme2.Text &= " 2"

        ' Closes grboxAltSif under the same test that opened it. The two long single-line
        ' conditions above keep txtAltIme and txtAltIme2 off this tab for the bAltIme12_PrvEkran
        ' and bAltSifImePrvEkr values that put them on the first tab.
        If bAltSifImePrvEkr <> "2" Then ZavrsiGroup(624)

        '@@@@ aktivnost, spec rabat, status na artikalot
        If Not TekParam.UpMal AndAlso bPrik_SpecRabatMask <> "N" Then

            ' The group opens and closes when UpMal is false and bPrik_SpecRabatMask is not "N".
            ' The fields inside also require DM5 not "D" and UpMalArt false, so for DM5 the group
            ' is opened and closed with no fields.
            NovGroup(grboxSpecRabat)
        End If

        If TekParam.DM5 <> "D" AndAlso Not TekParam.UpMalArt AndAlso Not TekParam.UpMal AndAlso bPrik_SpecRabatMask <> "N" Then
            DodPole("m-specrabat", 10, lblSpecRabat, txtSpecRabat)
            DodPole("m-specrab-od-do", 10, lblSpecRabatDat, txtSpecRabatOd)
            ' The special-discount end date has no caption of its own. It sits at offset 30 from
            ' lblSpecRabatDat, which captions the start date.
            DodPoleDesnoBezLbl(10, txtSpecRabatDo, lblSpecRabatDat, 30)

        End If

        '* Kolic rabat

        If TekParam.DM5 <> "D" AndAlso Not TekParam.UpMalArt AndAlso Not TekParam.UpMal AndAlso bPrik_SpecRabatMask <> "N" AndAlso TekParam.KolicRabat_Raspr = "D" Then
            ' kolic-rabat additionally needs KolicRabat_Raspr "D".
            DodPole("kolic-rabat", 2, lblPopustM, txtPopustM, lblDod_PopustM, "dod-kolicrab")
        End If

        '@@@@  
        If Not TekParam.UpMal AndAlso bPrik_SpecRabatMask <> "N" Then
            ZavrsiGroup(624)
        End If
        '@@@@
        NovBezGroup()
        ' This is the mirror of the first-tab sost row. It is placed here only when
        ' bOptKolPrvEkran and IXVORO did not put it there, and it stays hidden with
        ' bSokrijOptKol.
        If TekParam.DM5 <> "D" AndAlso Not TekParam.UpMalArt AndAlso Not TekParam.UpMal AndAlso TekParam.PosebniMaski <> PosebniMaskiMozni.IXVORO AndAlso bOptKolPrvEkran <> "D" AndAlso bSokrijOptKol <> "D" Then
            DodPoleMe("sost", 10, lblSost, txtMinS)
            DodPoleMeDesnoTxt(1, 10, lblSost, txtMaxS)
            DodPoleMeDesnoTxt(2, 10, lblSost, txtOptS)
            NadoluTekMe(0.5)

        End If

        If VolumArtMask <> "D" AndAlso TekParam.DM5 <> "D" AndAlso Not TekParam.UpMalArt Then DodPoleMe("p-volumen", 8, lblVolumen, txtVolumen, lblDodVolumen, "")

        ' p-koef is added here only when the first-tab KonvZelezo/Kgr_AltKolic block and the
        ' AptFondIntegr lenti-vopakuv row did not take txtKoef, and bKoef_Mask is not "N".
        If TekParam.KonvZelezo <> "D" AndAlso Not TekParam.AptFondIntegr AndAlso TekParam.Kgr_AltKolic <> "P" AndAlso TekParam.DM5 <> "D" AndAlso Not TekParam.UpMalArt AndAlso Not TekParam.UpMal AndAlso bKoef_Mask <> "N" Then DodPoleMeDesno("p-koef", 8, lblKoef, txtKoef)
        If TekParam.DM5 <> "D" AndAlso Not TekParam.UpMalArt AndAlso Not TekParam.UpMal AndAlso bKalo_Mask <> "N" Then
            ' bAkcizArtMask "D" captions txtProcKalo as akciza-edm instead of the resolved
            ' p-prockalo-poeniag caption.
            If bAkcizArtMask = "D" Then
                DodPoleMe("akciza-edm", 8, lblProcKalo, txtProcKalo)
            Else
                DodPoleMe(AltIm.NajdiOpcImeMaska("p-prockalo-poeniag"), 8, lblProcKalo, txtProcKalo)
            End If
        End If
        ' m-grdepamb is added for bDaliDepozAmb "D" or "T".
        If bDaliDepozAmb = "D" OrElse bDaliDepozAmb = "T" Then DodPoleMe("m-grdepamb", 2, lblSif_Depoz_Amb, txtSif_Depoz_Amb)


        If TekParam.DM5 <> "D" AndAlso Not TekParam.UpMalArt AndAlso TekParam.PosebniMaski <> PosebniMaskiMozni.Fiori AndAlso TekParam.PosebniMaski <> PosebniMaskiMozni.IXVORO AndAlso bDeklArt_Osn <> "D" Then
            ' m-opis gets height 85 here, and with VolumArtMask "D" it is then moved 200 px down.
            DodPoleMe("m-opis", 40, lblDeklArt, txtDeklArt) : txtDeklArt.Height = 85

            If VolumArtMask = "D" Then
                txtDeklArt.Top += 200
            End If
        End If
        ZavrsiNovBezGroup()
        '@@@@
        '@verovatno vo drug tab
        If TekParam.DM5 <> "D" AndAlso Not TekParam.UpMalArt AndAlso bOptimMaskArt <> "1" Then NovTabEden("p-karakt", MojTabKarakt, MojTabCel)
        NovContainer(MojTabKarakt)
        NovGroup(grboxKarakt)

        If TekParam.PosebniMaski <> PosebniMaskiMozni.Weld AndAlso TekParam.PosebniMaski <> PosebniMaskiMozni.Selviria Then
            ' podel7 goes here only when PodelbiPrvEkran < 7, to match the PodelbiPrvEkran >= 7
            ' test on the first tab. Weld and Selviria place podel7 on the first tab
            ' unconditionally and are excluded here.
            If PodelbiPrvEkran < 7 Then DodPole(AltIm.NajdiOpcImeMaska("p-pod_art7"), 25, lblPodel7, lstDrugo7)
            If PrikGrKup = "D" Then
                DodPole("prazen", 15, lblLista, cmdGrKup) : cmdGrKup.Text = resTek.GetStrRob("p-gr_obj") : cmdGrKup.TabStop = False
            End If
        End If

        '------------- Karakteristiki
        ZavrsiGroup(630)
        ' lstKarakt and its three editors are added to the karakt tab directly, outside the group
        ' helpers.
        MojTabKarakt.Controls.AddRange(New Control() {lstKarakt, txtSifra_Karakt, txtImeKarakt, txtKarakt})

        lblImeBrand.AutoSize = False
        lblImeTar.AutoSize = False

        If TekParam.DM5 <> "D" AndAlso Not TekParam.UpMalArt Then
            ' The provisional Top 100 and Height 200 become 43 and 125, which puts the dimensions
            ' row below at 43 + 125 + 4 = 172.
            With lstKarakt : .Top -= 57 : .Height -= 75 : End With

            DodPoleMe("dlab-sir-vis", 7, lblDimenzii, txtDolzina) : DodPoleMeDesnoTxt(1, 7, lblDimenzii, txtSirina) : DodPoleMeDesnoTxt(2, 7, lblDimenzii, txtVisina) : lblDimenzii.Top = lstKarakt.Top + lstKarakt.Height + 4
            ' Tab order places the three karakt editors just before txtDolzina: a
            ' txtDolzina.TabIndex of 10 gives 9, 8 and 7. A result below 0 makes the TabIndex
            ' setter throw, and the empty Catch swallows it, leaving the remaining assignments
            ' undone.
            Try : txtKarakt.TabIndex = txtDolzina.TabIndex - 1 : txtImeKarakt.TabIndex = txtKarakt.TabIndex - 1 : txtSifra_Karakt.TabIndex = txtImeKarakt.TabIndex - 1 : Catch ex As Exception : End Try
            txtDolzina.Top = lblDimenzii.Top : txtSirina.Top = lblDimenzii.Top : txtVisina.Top = lblDimenzii.Top

            If VolumArtMask <> "D" Then

                ' The volumen row stacks 4 px under txtDolzina and tip-etik 4 px under txtVolumen.
                ' Each row follows the bottom edge of the one above, so a height change shifts
                ' every row after it.
                DodPoleMe("p-volumen", 8, lblVolumen, txtVolumen, lblDodVolumen, "") : lblVolumen.Text &= " (cm3)" : lblVolumen.Top = txtDolzina.Top + txtDolzina.Height + 4 : lblDodVolumen.Top = lblVolumen.Top : txtVolumen.Top = lblVolumen.Top

                DodPoleMe("tip-etik", 2, lblTipEtik, txtTipEtik) : lblTipEtik.Top = txtVolumen.Top + txtVolumen.Height + 4 : With txtTipEtik : .MaxLength = 1 : .FontLatinSet() : .Top = lblTipEtik.Top : End With
            End If


            If TekParam.UpMal Then
                ' The UpMal rows continue the 4 px stacking from txtTipEtik: zemja, tip-etalon,
                ' kolic-etalon, then rok-tra-den. When the VolumArtMask block was skipped,
                ' txtTipEtik.Top is whatever earlier placement left it at.
                DodPoleOpisMe("zemja-poteklo", 3, lblZemja, txtZemja, lblImeZemja, 15) : lblZemja.Top = txtTipEtik.Top + txtTipEtik.Height + 4 : lblImeZemja.Top = lblZemja.Top : txtZemja.Top = lblZemja.Top
                DodPoleMe("tip-etalon", 2, lblTipEtalon, txtTipEtalon, lblImeTipEtalon, "opis-tip-etalon") : lblTipEtalon.Top = txtZemja.Top + txtZemja.Height + 4
                lblImeTipEtalon.Top = lblTipEtalon.Top : txtTipEtalon.Top = lblTipEtalon.Top
                DodPoleMe("kolic-etalon", 4, lblKolicEtalon, txtKolicEtalon) : lblKolicEtalon.Top = txtTipEtalon.Top + txtTipEtalon.Height + 4 : txtKolicEtalon.Top = lblKolicEtalon.Top

                DodPoleMe("rok-tra-den", 4, lblRokTraDen, txtRokTraDen) : lblRokTraDen.Top = txtKolicEtalon.Top + txtKolicEtalon.Height + 4 : txtRokTraDen.Top = lblRokTraDen.Top

            End If

        End If


        '@@@@
        If bAvtoDel = "D" OrElse bKrijCKata = "P" Then
            ' For bAvtoDel "D" or bKrijCKata "P": txtDogcena is disabled unless RelaxAuto is set,
            ' and txtMalcena is enabled only for bAutoMalCena "D". txtGotcena and txtPCena4-6 are
            ' disabled unconditionally.
            If Not TekParam.RelaxAuto Then txtDogcena.Enabled = False
            If bAutoMalCena = "D" Then
                txtMalcena.Enabled = True
            Else
                txtMalcena.Enabled = False
            End If
            txtGotcena.Enabled = False : txtPCena4.Enabled = False : txtPCena5.Enabled = False : txtPCena6.Enabled = False
        End If

        ' Baranje za komercijaliana usluga
        If TekParam.DM5 = "D" OrElse TekParam.UpMalArt Then
            ' The komerc-usl tab exists only for DM5 or UpMalArt. An empty
            ' NovBezGroup/ZavrsiNovBezGroup pair runs before its group.
            NovTabEden("komerc-usl", MojTabDM5, MojTabCel)
            NovContainer(MojTabDM5)
            NovBezGroup() : ZavrsiNovBezGroup()

            NovGroup(grBoxKomUsl)
            DodPoleOpis(AltIm.NajdiOpcImeMaska("p-komint_dob"), 6, lblSifKom, txtSifKom, lblImeKom, 15)

            DodPole(EkranOpst.PrefixNeKod & "LAN", 9, lblAltSifra, txtAltSifra)
            DodPole("ime-kaj-dob", 35, lblAltIme, txtAltIme) : NadoluTek(0.5)
            DodPole("m-broj_presm_grupa", 3, lblPresmGrupa, txtPresmGrupa) : NadoluTek(0.3)
            ' Both txtFakturna here and txtGotcena (Rabat%) below are shown disabled on this tab.
            DodPole(EkranOpst.PrefixNeKod & "Fakturna c.bez PDV", 7, lblFakturna, txtFakturna) : txtFakturna.Enabled = False
            DodPoleDesno("prazen", 20, lblLista, cmdNabC)
            Dim clr As Color =
            BackColor
            ' Each of the four side buttons grows by duzvoisine (16 px) and uses a 12-point font.
            ' cmdNabC is pinned at Top 140, and each following button starts at the previous one's
            ' bottom edge, so a cmdNabC height of 39 puts cmdKomercUsl at 179.
            Dim duzvoisine As Integer = 16
            Dim fontzgolemuvanje As Integer = 12
            With cmdNabC : .Text = resTek.GetStrRob("nab-c-usl") : .Height += duzvoisine : .Top = 140 : .FlatStyle() = Windows.Forms.FlatStyle.Popup : .Font = New Font(TekProm.fontTekNum, fontzgolemuvanje, FontStyle.Regular) : .TabStop = False : End With
            DodPole(EkranOpst.PrefixNeKod & "Rabat%", 7, lblGotcena, txtGotcena) : txtGotcena.Enabled = False
            DodPoleDesno("prazen", 20, lblLista, cmdKomercUsl)
            With cmdKomercUsl : .Text = resTek.GetStrRob("dog-komerc-usl") : .Top = cmdNabC.Top + cmdNabC.Height : .Height += duzvoisine : .FlatStyle() = Windows.Forms.FlatStyle.Popup : .Font = New Font(TekProm.fontTekNum, fontzgolemuvanje, FontStyle.Regular) : .TabStop = False : End With
            NadoluTek(1)
            DodPole(AltIm.NajdiOpcImeMaska("blok-pop"), 2, lblBlokadaPop, chkBlokadaPop)
            DodPoleDesno("prazen", 20, lblLista, cmdProdC)
            With cmdProdC : .Text = resTek.GetStrRob("prod-c-usl") : .Top = cmdKomercUsl.Top + cmdKomercUsl.Height : .Height += duzvoisine : .FlatStyle() = Windows.Forms.FlatStyle.Popup : .Font = New Font(TekProm.fontTekNum, fontzgolemuvanje, FontStyle.Regular) : .TabStop = False : End With
            DodPoleDesno("prazen", 20, lblLista, cmdIstorNabC)
            With cmdIstorNabC : .Text = resTek.GetStrRob("istor-nabc-art") : .Top = cmdProdC.Top + cmdProdC.Height : .Height += duzvoisine : .FlatStyle() = Windows.Forms.FlatStyle.Popup : .Font = New Font(TekProm.fontTekNum, fontzgolemuvanje, FontStyle.Regular) : .TabStop = False : End With
            NadoluTek(0.5)
            If TekParam.DM5 = "D" Then
                ' fakt-cena-uvoz is added for DM5 only. UpMalArt gets the two group fields below
                ' instead.
                DodPole("fakt-cena-uvoz", 7, lblSpecena, txtSpecena)
            End If
            If TekParam.UpMalArt Then
                DodPole("m-grpgrporg", 6, lblGrupa_GrOrg, txtGrupa_GrOrg, lblImeGrp, "")

                DodPole("m-grpmarza", 6, lblGrupa_Marza, txtGrupa_Marza, lblImeGrpMarza, "")

            End If

            ZavrsiGroup(700)
        End If

        '@@@@@@@@@@ dodatni karakteristiki @@@@@@@@@@@@@
        If TekParam.DM5 <> "D" AndAlso Not TekParam.UpMalArt AndAlso bOptimMaskArt <> "1" Then NovTabEden("p-karakt-plus", MojTabKarakt2, MojTabCel)
        ' The line above creates the karakt-plus tab only outside DM5/UpMalArt and bOptimMaskArt
        ' "1". NovContainer and the rows below run regardless.
        NovContainer(MojTabKarakt2)
        NovBezGroup()
        ' bTextilOptim adds zemja-poteklo, the supplier, the location and the
        ' komercijalno/transportno rows on this tab. These are rows its earlier conditions leave
        ' out elsewhere.
        If bTextilOptim = "D" Then
            DodPoleOpisMe("zemja-poteklo", 3, lblZemja, txtZemja, lblImeZemja, 15)
            DodPoleOpisMe(AltIm.NajdiOpcImeMaska("p-komint_dob"), 6, lblSifKom, txtSifKom, lblImeKom, 15)
            NadoluTekMe(1)
            DodPoleMe(stlokac, 7, lblLokac, txtLokac)
            DodPoleMe(AltIm.NajdiOpcImeMaska("komercijalno"), 7, lblImakomerc, txtImakomerc)
            DodPoleMeDesno(AltIm.NajdiOpcImeMaska("transportno"), 7, lblImabroevi, txtImabroevi) : NadoluTekMe(1)
        End If
        ' Several rows here can be hidden one by one: bPoteklo_Skrij, bLogist_Skrij, bProizv_Skrij
        ' and bAmbal_Skrij set to "D" each hide their row. p-dni-ispor-dob has no such flag.
        If bPoteklo_Skrij <> "D" Then DodPoleMe("vid-poteklo", 2, lblPoteklo, txtPoteklo, lblOpisPoteklo, "V_zivot_poteklo")
        DodPoleMe("p-dni-ispor-dob", 4, lblDenIsp, txtDenIsp) : NadoluTekMe(0.5)
        If TekParam.WHMNov10 Then DodPoleMe("denovi-rok-isporka-wms", 4, lblDenZaRokIspor, txtDenZaRokIspor)
        If bTextilOptim <> "D" AndAlso bBrivalinPrik <> "N" Then

            ' With bTextilOptim = "D" the brivalin field is placed on the first tab instead.
            DodPoleMe("proizvodna_brivalin", 6, lblBrivalin, txtBrivalin)
        End If
        If bPrikPDA_Ime = "O" Then DodPoleMe("p-ozn_obr", 20, lblPDA_Ime, txtPDA_Ime)
        If bLogist_Skrij <> "D" Then
            ' Package and pallet dimensions are separate triplets built with the same index
            ' pattern as the article dimensions, using the ...Pak and ...Pal boxes.
            DodPoleMe("dlab-sir-vis-pak", 7, lblDimenziiPak, txtDolzinaPak) : DodPoleMeDesnoTxt(1, 7, lblDimenziiPak, txtSirinaPak) : DodPoleMeDesnoTxt(2, 7, lblDimenziiPak, txtVisinaPak)
            DodPoleMe("dlab-sir-vis-pal", 7, lblDimenziiPal, txtDolzinaPal) : DodPoleMeDesnoTxt(1, 7, lblDimenziiPal, txtSirinaPal) : DodPoleMeDesnoTxt(2, 7, lblDimenziiPal, txtVisinaPal)
        End If
        If bProizv_Skrij <> "D" Then DodPoleOpisMe("p-proizv", 6, lblProiz, txtProizvoditel, lblImeProiz, 15)
        If bAmbal_Skrij <> "D" Then DodPoleMe("m-ambal", 9, lblAmbalaza, txtAmbalaza)
        ZavrsiNovBezGroup()
    End Sub

#End Region

End Class

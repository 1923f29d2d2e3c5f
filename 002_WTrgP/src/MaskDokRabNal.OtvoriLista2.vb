' Builds and lays out the second item grid of this form, whose rows are consumed ("T") or produced
' items depending on bTrosIliProiz. OtvoriLista2 sizes the panel, sets fonts, adds a caption label
' and two tax checkboxes, then defines the columns of lstStavki2. Each column pairs a key with an
' edit control, a width and a flag, chosen from TekParam settings and form-level flags. Columns of
' width 0 stay hidden but still hold values, which PrikDodPolinja2 reads by key into the summary
' box that NacrtajDodStavki2 lays out. PostaviNumParam sets the numeric formats of the packaging
' and quantity editors and fills form-level format fields.
Partial Public Class MaskDokRabNal
    Inherits WTrgP.MaskOpst

    '-------------------------------- Dodatno ---------------------------------------

    Private Sub OtvoriLista2(ByVal VoPanel As System.Windows.Forms.Panel)
        ' All three fonts share size 12; text fields get the fontTek family and numeric fields the
        ' fontTekNum family.
        Dim fontSize As Integer = 12
        Dim fontTekSt As New Font(TekProm.fontTek, fontSize)
        Dim fontListaS As New Font(TekProm.fontTek, fontSize)
        Dim fontNum As New Font(TekProm.fontTekNum, fontSize)

        ' The panel starts at y=225 and is 20 pixels narrower than the form; the list inside it is
        ' 25 narrower, which leaves a small right margin.
        With VoPanel
            .Location = New System.Drawing.Point(0, 225)
            .Size = New Size(SirinaForma - 20, 310)
        End With

        txtSifArt2.Font = fontNum
        txtImeArt2.Font = fontListaS
        txtEdM2.Font = fontListaS
        txtKolic2.Font = fontNum
        txtCena2.Font = fontNum
        txtPCena2.Font = fontNum
        txtPakuv2.Font = fontNum
        txtVodecki.Font = fontListaS
        txtKaloProc.Font = fontNum
        txtLot.Font = fontNum
        txtPloviKontrSer.Font = fontNum
        txtSifBoja.Font = fontNum
        lblImeBoja.Font = fontListaS
        txtSifVel.Font = fontNum
        lblImeVel.Font = fontNum
        txtPloviRokRed.Font = fontNum
        txtPloviLokac.Font = fontNum
        txtAltKolic.Font = fontNum

        ' When P_KirLatImeArt is "L", the article name switches to the numeric font family at the
        ' same size, overriding the assignment above, so it has to come after it.
        If TekParam.P_KirLatImeArt = "L" Then
            txtImeArt2.Font = New Font(TekProm.fontTekNum, txtImeArt2.Font.Size)
        End If

        ' A new label is created and added on each call; "T" selects the consumed caption and any
        ' other value the produced one.
        Dim lblTrosIliProiz As New Label
        If bTrosIliProiz = "T" Then
            lblTrosIliProiz.Text = resTek.GetStrRob("mp-potroseno")
        Else
            lblTrosIliProiz.Text = resTek.GetStrRob("mp-proizvedeno")
        End If
        lblTrosIliProiz.Location = New System.Drawing.Point(6, 10)
        lblTrosIliProiz.AutoSize = True
        lblTrosIliProiz.Font = fontNum
        VoPanel.Controls.Add(lblTrosIliProiz)

        ' TabStop False keeps both tax checkboxes out of keyboard tab navigation.
        chkSoDanokTros.Text = resTek.GetStrRob("mp-So_danok")
        chkSoDanokTros.Location = New Point(530, 5)
        chkSoDanokTros.Size = New Size(100, 15)
        chkSoDanokTros.TabStop = False
        VoPanel.Controls.Add(chkSoDanokTros)

        chkMagSoDanokTros.Text = resTek.GetStrRob("mp-So_magdanok")
        chkMagSoDanokTros.Location = New Point(650, 5)
        chkMagSoDanokTros.Size = New Size(120, 15)
        chkMagSoDanokTros.TabStop = False
        VoPanel.Controls.Add(chkMagSoDanokTros)

        ' The first matching branch sets the width of the article code column, and SifAvtoDel "D"
        ' wins at 160 whatever ArtSir is. For example, ArtSir 12 gives 120, ArtSir 7 gives 80, and
        ' ArtSir 5 gives 70, or 90 when AlfaKatartPoc is "68".
        Dim wSirArtSif As Integer
        If TekParam.SifAvtoDel = "D" Then
            wSirArtSif = 160
        ElseIf TekParam.ArtSir > 14 Then
            wSirArtSif = 150
        ElseIf TekParam.ArtSir > 10 Then
            wSirArtSif = 120
        ElseIf TekParam.ArtSir > 7 OrElse TekParam.AlfaKatartPoc = "68" Then
            wSirArtSif = 90
        ElseIf TekParam.ArtSir > 6 Then
            wSirArtSif = 80
        Else
            wSirArtSif = 70
        End If

        ' The list sits at (2,35) with width SirinaForma-25 and height 200; NacrtajDodStavki2
        ' places its group box at Top+205 and so depends on this height.
        lstStavki2 = New NasLstEd(resTek.GetStrRob("meni-art"), 2, 35, SirinaForma - 25, 200, Nothing, True, fontTekSt, fontListaS)
        lstStavki2.MozeBrisenjeRed = True
        With lstStavki2
            ' Column definitions run from here to ZavrsiCrtanje, and the DodajKolona keys are what
            ' Pole takes later.
            .PocniCrtanje()
            .SpecFontKoloni = True
            ' The fifth argument is False for the columns typed into here (code, quantity, price)
            ' and True for derived or hidden ones; the last argument is the exit handler of that
            ' column's editor, or Nothing.
            .DodajKolona("sifart", resMat.GetStrRob("mt-sifra_art"), txtSifArt2, wSirArtSif, False, AddressOf txtSifArt2_Izlez)
            .DodajKolona("imeart", resMat.GetStrRob("mt-imeart"), txtImeArt2, 300, True, Nothing)
            .DodajKolona("edm", resMat.GetStrRob("mt-edmera"), txtEdM2, 52, True, Nothing)

            ' Colour and size columns get widths 55 and 75, with code editing enabled, only when
            ' DaliPelveLin is "D"; otherwise width 0 hides all four.
            Dim bDaliPelveLin As Boolean = False
            If TekParam.DaliPelveLin = "D" Then
                bDaliPelveLin = True
            End If

            ' IIf returns Object, so Konv.ObjVoInt converts the chosen width back to Integer.
            .DodajKolona("boja", resMat.GetStrRob("boja"), txtSifBoja, Konv.ObjVoInt(IIf(bDaliPelveLin, 55, 0)), Not bDaliPelveLin, AddressOf txtSifBoja_Izlez)
            .DodajKolona("imeboja", resMat.GetStrRob("m-ime"), lblImeBoja, Konv.ObjVoInt(IIf(bDaliPelveLin, 75, 0)), True, Nothing)
            .DodajKolona("vel", resMat.GetStrRob("m-velicina"), txtSifVel, Konv.ObjVoInt(IIf(bDaliPelveLin, 55, 0)), Not bDaliPelveLin, AddressOf txtSifVel_Izlez)
            .DodajKolona("imevel", resMat.GetStrRob("m-ime"), lblImeVel, Konv.ObjVoInt(IIf(bDaliPelveLin, 75, 0)), True, Nothing)
            .DodajKolona("altkolic", resMat.GetStrRob("mt-broevi"), txtAltKolic, 0, True, Nothing)

            ' With PakuvMaska "D" the packaging column takes the configured width KonfSirPakuv and
            ' flag False; any other value gives width 1 and flag True. The flag variable is reused
            ' for the kaloproc and lot columns below.
            Dim wSirPakuv As Integer
            Dim bPrevzemiSirPakuvRodit As Boolean
            If PakuvMaska = "D" Then
                wSirPakuv = KonfSirPakuv
                bPrevzemiSirPakuvRodit = False
            Else
                wSirPakuv = 1
                bPrevzemiSirPakuvRodit = True
            End If
            .DodajKolona("pakuv", resMat.GetStrRob("mt-pakuv"), txtPakuv2, wSirPakuv, bPrevzemiSirPakuvRodit, AddressOf txtPakuv2_Izlez)
            Dim strKolic As String
            ' The net-quantity caption and the 40-wide kaloproc column below share the same
            ' condition, which holds only in consumption mode with ProizKaloTrosokDali "D".
            ' PrikDodPolinja2 later passes this percent to PrikNetoCenaBrutoKolic together with
            ' price and quantity.
            If ProizKaloTrosokDali = "D" AndAlso bTrosIliProiz = "T" Then
                strKolic = resMat.GetStrRob("mt-kolic-neto")
            Else
                strKolic = resMat.GetStrRob("mt-kolic")
            End If
            .DodajKolona("kolic", strKolic, txtKolic2, 80, False, AddressOf txtKolic2_Izlez)

            ' Overwrites the flag left from the packaging column, so kaloproc gets its own
            ' setting.
            Dim wSirKoefProc As Integer
            If ProizKaloTrosokDali = "D" AndAlso bTrosIliProiz = "T" Then
                wSirKoefProc = 40
                bPrevzemiSirPakuvRodit = False
            Else
                wSirKoefProc = 0
                bPrevzemiSirPakuvRodit = True
            End If
            .DodajKolona("kaloproc", resMat.GetStrRob("mt-kaloproc"), txtKaloProc, wSirKoefProc, bPrevzemiSirPakuvRodit, AddressOf txtKaloProc_Izlez)

            .DodajKolona("cena", resMat.GetStrRob("mt-cena"), txtCena2, 85, False, AddressOf txtCena2_Izlez)
            .DodajKolona("pcena", resMat.GetStrRob("mt-pcena"), txtPCena2, 85, True, Nothing)

            ' wSirLot is form-level state and is raised in place by 65 for the GS1-128 form with
            ' barcode format "LKL".
            If bTrosIliProiz = "T" Then
                If TekParam.PosebniMaski = PosebniMaskiMozni.GS1_128 AndAlso TekParam.FormaBarGS1.FormaBarKod = "LKL" Then
                    wSirLot += 65
                End If
                bPrevzemiSirPakuvRodit = False
                ' The lot flag turns True when WHM10 is on with a start date after Konv.DefDatum
                ' and VnesLotIzlWHM10 is not "D"; otherwise it stays False.
                If TekParam.WHMNov10 AndAlso TekParam.PocDatWHM10 > Konv.DefDatum AndAlso VnesLotIzlWHM10 <> "D" Then
                    bPrevzemiSirPakuvRodit = True
                End If
                .DodajKolona("lot", "Lot", txtLot, wSirLot, bPrevzemiSirPakuvRodit, Nothing)
                ' RabnTrosVodecki "N" hides this column (width 0, flag True); any other value
                ' shows it 40 wide with flag False.
                If RabnTrosVodecki = "N" Then
                    .DodajKolona("vodecki", resMat.GetStrRob("nosecki"), txtVodecki, 0, True, Nothing)
                Else
                    .DodajKolona("vodecki", resMat.GetStrRob("nosecki"), txtVodecki, 40, False, Nothing)
                End If
            Else
                ' In production mode both lot and vodecki are hidden.
                .DodajKolona("lot", "Lot", txtLot, 0, True, Nothing)
                .DodajKolona("vodecki", resMat.GetStrRob("nosecki"), txtVodecki, 0, True, Nothing)
            End If

            'nevidlivi vo list kolony
            .DodajKolona("ptar", "", txtSifTar2, 0, True, Nothing)
            ' These hidden columns still carry per-row values; PrikDodPolinja2 reads ptar, posn,
            ' zaliha and tekcena back through Pole.
            .DodajKolona("posn", "", txtPOsn2, 0, True, Nothing)
            .DodajKolona("zaliha", "", txtPloviTekSost2, 0, True, Nothing)
            .DodajKolona("tekcena", "", txtPloviTekCena2, 0, True, Nothing)

            'KONTROLNA SERIJA =  LOT
            Dim strLotIliOznPrikaz As String
            Dim bZabHtmlLotOzn As Boolean
            ' Shown only in production mode with LotVoZPrerab "D" or WHMNov10. wSirKontr is
            ' form-level state grown in place: by 60 for GS1-128 "LKL", and by 18 more with a
            ' switch to the lot caption when ProizLotFormatRL is "D". wPredlLotBrRN "D" sets the
            ' flag True.
            If bTrosIliProiz = "P" AndAlso ((LotVoZPrerab = "D") OrElse TekParam.WHMNov10) Then
                strLotIliOznPrikaz = resMat.GetStrRob("mt-ozn")
                If TekParam.PosebniMaski = PosebniMaskiMozni.GS1_128 AndAlso TekParam.FormaBarGS1.FormaBarKod = "LKL" Then
                    wSirKontr += 60
                End If
                If ProizLotFormatRL = "D" Then
                    wSirKontr += 18
                    strLotIliOznPrikaz = resMat.GetStrRob("mt-lot")
                End If
                bZabHtmlLotOzn = False
                If wPredlLotBrRN = "D" Then     'PREDLOZI LOT = BROJ NA RN
                    bZabHtmlLotOzn = True
                End If
                .DodajKolona("kontrser", strLotIliOznPrikaz, txtPloviKontrSer, wSirKontr, bZabHtmlLotOzn, AddressOf txtLot_Izlez)
            Else
                .DodajKolona("kontrser", "", txtPloviKontrSer, 0, True, Nothing)
            End If

            'Trosenje - ROK NA REDUKCIJA
            Dim wSirRokRed As Integer = 0
            Dim bZabRedukcija As Boolean = True
            ' The expiry column is 80 wide only with WHM10 active and ProizLotFormatRL "D". Its
            ' flag is then False, except in consumption mode when VnesLotIzlWHM10 is not "D"; in
            ' production mode it stays False.
            If TekParam.WHMNov10 AndAlso TekParam.PocDatWHM10 > Konv.DefDatum AndAlso ProizLotFormatRL = "D" Then
                wSirRokRed = 80
                bZabRedukcija = False
                If bTrosIliProiz = "T" AndAlso VnesLotIzlWHM10 <> "D" Then
                    bZabRedukcija = True
                End If
            End If
            .DodajKolona("rokred", resMat.GetStrRob("rokred"), txtPloviRokRed, wSirRokRed, bZabRedukcija, AddressOf txtRok_Izlez)

            'Trosenje - LOKACIJA
            wSirRokRed = 0
            bZabRedukcija = True
            If TekParam.WHMNov10 AndAlso TekParam.PocDatWHM10 > Konv.DefDatum Then
                wSirRokRed = 80
                bZabRedukcija = False
                If bTrosIliProiz = "T" AndAlso VnesLotIzlWHM10 <> "D" Then
                    bZabRedukcija = True
                Else
                    If bTrosIliProiz = "P" Then
                        bZabRedukcija = False
                    End If
                End If
            End If
            .DodajKolona("lokac", resMat.GetStrRob("mt-lokacija"), txtPloviLokac, wSirRokRed, bZabRedukcija, AddressOf txtLokac_Izlez)

            'Trosenje - STATUS
            wSirRokRed = 0
            bZabRedukcija = True
            If TekParam.Whm = "D" Then
                wSirRokRed = 40
                bZabRedukcija = False
                If bTrosIliProiz = "T" AndAlso VnesLotIzlWHM10 <> "D" Then
                    bZabRedukcija = True
                End If
            End If
            .DodajKolona("sts", resMat.GetStrRob("katstatus"), txtPloviKatSts, wSirRokRed, bZabRedukcija, Nothing)
            .DodajKolona("imests", resMat.GetStrRob("m-ime"), txtPloviImeSts, wSirRokRed + 10, True, Nothing)

            ' The remaining columns have width 0; sscc still has an exit handler attached.
            .DodajKolona("etiketa", AltIm.NajdiOpcImeMaska("tip-etik"), txtPloviTipEtiketa, 0, True, Nothing)
            .DodajKolona("smatusl", "", txtPloviUsl, 0, True, Nothing)
            .DodajKolona("sscc", "SSCC", txtSSCC, 0, True, AddressOf txtSSCC_Izlez)
            ' The row, the row-change callback OdiVoNovRed2 and the extra handlers are all set up
            ' before Pocni, which is called last.
            .DodajRedica()
            .ZavrsiCrtanje()
            .PostaviCallBackRutini(AddressOf OdiVoNovRed2)
            DodajHandleri()
            .Pocni()

        End With

        ' The editor controls bound to the columns are added to the panel next to the list; the
        ' caption label and checkboxes were added earlier.
        VoPanel.Controls.AddRange(New System.Windows.Forms.Control() _
         {lstStavki2, txtSifArt2, txtImeArt2, txtEdM2, txtSifBoja, lblImeBoja, txtSifVel, lblImeVel, _
          txtAltKolic, txtPakuv2, txtKolic2, txtKaloProc, txtCena2, txtPCena2, txtLot, _
          txtVodecki, txtSifTar2, txtPOsn2, txtPloviKontrSer, txtPloviRokRed, txtPloviLokac, txtPloviKatSts, _
          txtPloviImeSts, txtPloviTipEtiketa, txtPloviUsl, txtSSCC})

        'Reguricja za Treb stavki2
        NacrtajDodStavki2(VoPanel)

    End Sub

    ''' <summary>
    ''' NumPar is a local NumTextBox, used here only in the call that also takes bPCenaFormat, and
    ''' it is not kept afterwards.
    ''' </summary>
    Private Sub PostaviNumParam()
        Dim NumPar As New NumTextBox
        NumPar.PostaviFormat(2, 5, 100000D, bPCenaFormat)
        txtPakuv2.PostaviFormat(0, 1, 9999999D, bPakuvFormat)
        txtKolic2.PostaviFormat(0, 3, 9999999D, bKolicFormat)
        bSumaFormat = NumTextBox.NajdiFormat(2, 2)

        bGranDanok = 12

    End Sub

    ''' <summary>
    ''' Lays out two rows (y about 13 and 39) in a 780x60 group box, and each lblp caption has a
    ''' bordered value label to its right.
    ''' </summary>
    Private Sub NacrtajDodStavki2(ByVal VoPanel As System.Windows.Forms.Panel)
        Dim regularFont As New Font(TekProm.fontTek, 10)
        Dim fontNum As New Font(TekProm.fontTekNum, 9)

        With grboxDodStavki2
            ' The position is taken from lstStavki2, so this must run after OtvoriLista2 has
            ' created the list.
            .Location = New System.Drawing.Point(5, lstStavki2.Top + 205)
            .Size = New Size(780, 60)

            lblSifTar2.Text = resTek.GetStrRob("tarifa")
            lblSifTar2.Location = New System.Drawing.Point(6, 13)
            lblSifTar2.AutoSize = True
            lblSifTar2.Font = fontNum
            txtDSifTar2.Location = New System.Drawing.Point(56, 12)
            txtDSifTar2.Size = New Size(30, 18)

            lblDDvProc2.Text = resTek.GetStrRob("m-ProcOsn")
            lblDDvProc2.Location = New System.Drawing.Point(104, 13)
            lblDDvProc2.Size = New Size(55, 18)
            lblDDvProc2.Font = fontNum

            lblDPOsn2.Location = New System.Drawing.Point(164, 13)
            lblDPOsn2.Size = New Size(30, 17)
            lblDPOsn2.BorderStyle = BorderStyle.FixedSingle
            lblDPOsn2.Font = fontNum

            lblpTekSost2.Text = resMat.GetStrRob("md-teksost")
            lblpTekSost2.Location = New System.Drawing.Point(209, 13)
            lblpTekSost2.AutoSize = True
            lblpTekSost2.Font = fontNum

            lblTekSost2.Location = New System.Drawing.Point(255, 12)
            lblTekSost2.Size = New Size(70, 18)
            lblTekSost2.BorderStyle = BorderStyle.FixedSingle
            lblTekSost2.Font = fontNum

            lblpTekCena2.Text = resMat.GetStrRob("md-tekcena")
            lblpTekCena2.Location = New System.Drawing.Point(344, 13)
            lblpTekCena2.AutoSize = True
            lblpTekCena2.Font = fontNum

            lblTekCena2.Location = New System.Drawing.Point(380, 12)
            lblTekCena2.Size = New Size(70, 18)
            lblTekCena2.BorderStyle = BorderStyle.FixedSingle
            lblTekCena2.Font = fontNum

            lblpDokVr2.Text = resMat.GetStrRob("md-nabvr")
            lblpDokVr2.Location = New System.Drawing.Point(468, 13)
            lblpDokVr2.AutoSize = True
            lblpDokVr2.Font = fontNum

            lblDokVr2.Location = New System.Drawing.Point(520, 12)
            lblDokVr2.Size = New Size(90, 18)
            lblDokVr2.BorderStyle = BorderStyle.FixedSingle
            lblDokVr2.Font = fontNum

            lblpMagVr2.Text = resMat.GetStrRob("md-magvr")
            lblpMagVr2.Location = New System.Drawing.Point(633, 13)
            lblpMagVr2.AutoSize = True
            lblpMagVr2.Font = fontNum

            lblMagVr2.Location = New System.Drawing.Point(682, 12)
            lblMagVr2.Size = New Size(90, 18)
            lblMagVr2.BorderStyle = BorderStyle.FixedSingle
            lblMagVr2.Font = fontNum

            ' Unlike the other value labels, lblBrutoKolic and lblNetoCena are not given fontNum
            ' and keep the font they already have.
            With lblpBrutoKolic
                .Text = resMat.GetStrRob("md-bruto-kolic")
                .Location = New System.Drawing.Point(6, 39)
                .Font = fontNum
                .AutoSize = True
            End With

            With lblBrutoKolic
                .Location = New System.Drawing.Point(120, 38)
                .Size = New Size(74, 17)
                .BorderStyle = BorderStyle.FixedSingle
            End With

            With lblpNetoCena
                .Text = resMat.GetStrRob("md-neto-cena")
                .Location = New System.Drawing.Point(209, 39)
                .Font = fontNum
                .AutoSize = True
            End With

            With lblNetoCena
                .Location = New System.Drawing.Point(377, 38)
                .Size = New Size(77, 17)
                .BorderStyle = BorderStyle.FixedSingle
            End With

            With lblpKolLot
                .Location = New System.Drawing.Point(633, 38)
                .AutoSize = True
                .Font = fontNum
                .Text = resTek.GetStrRob("m-zallot")
            End With

            With lblKolLot
                .Location = New System.Drawing.Point(682, 38)
                .Size = New Size(90, 18)
                .BorderStyle = BorderStyle.FixedSingle
                .Font = fontNum
            End With

        End With

        ' The labels go into the group box, and then the group box is added to the panel.
        grboxDodStavki2.Controls.AddRange(New System.Windows.Forms.Control() _
         {lblSifTar2, txtDSifTar2, lblDDvProc2, lblDPOsn2, _
          lblpDokVr2, lblDokVr2, lblpMagVr2, _
          lblMagVr2, lblpTekSost2, lblTekSost2, lblpTekCena2, lblTekCena2, _
          lblpBrutoKolic, lblBrutoKolic, lblpNetoCena, lblNetoCena, _
          lblpKolLot, lblKolLot})
        VoPanel.Controls.AddRange(New System.Windows.Forms.Control() {grboxDodStavki2})

    End Sub

    ''' <summary>
    ''' Fills the summary labels from the hidden column values fetched by key. The net price and
    ''' gross quantity come from the current text of the price, quantity and kaloproc editors, each
    ''' converted with Konv.TxtVoDec.
    ''' </summary>
    Private Sub PrikDodPolinja2()
        Dim lista As NasLstEd = lstStavki2

        txtDSifTar2.Text = lista.Pole("ptar")
        lblDPOsn2.Text = lista.Pole("posn")

        lblTekSost2.Text = lista.Pole("zaliha")
        lblTekCena2.Text = lista.Pole("tekcena")
        PrikNetoCenaBrutoKolic(Konv.TxtVoDec(txtCena2.Text), Konv.TxtVoDec(txtKolic2.Text), Konv.TxtVoDec(txtKaloProc.Text))
        ' Clears only the local reference; lstStavki2 itself is unaffected.
        lista = Nothing
    End Sub

End Class

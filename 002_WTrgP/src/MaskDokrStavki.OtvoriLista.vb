' Builds the item-entry screen of the document form inside the given panel, for one document form
' instance. First it lays out a summary panel of paired prompt and value labels beneath the grid.
' Form flags (bVoForma) and global parameters (TekParam) decide which pair of several sharing one
' slot is visible or added. Next it sets fonts on the grid's editor controls and declares the
' columns of the editable list MojList, between PocniCrtanje and ZavrsiCrtanje. Each column is
' tied to an editor control, and some also get enter and exit handlers. Finally it adds everything
' to the panel, optionally adds the extra price panels, wires the handlers and only then calls
' MojList.Pocni.
Partial Public Class MaskDokrStavki

  Private Sub OtvoriLista(ByVal VoPanel As Panel)
    Dim PSize As Integer
    Dim pSizeVr As Integer
    Dim Pf As Font
    Const pSizeVrNum As Integer = 9
    Dim Pfm As Font, Pfr As Font, Pfmg As Font
    Dim pfNum As Font
    Dim StrKol As String

    ' The main point size defaults to 12, and a positive FontMatTocki replaces it; zero or a
    ' negative value keeps 12. Pf, Pfm and Pfmg use this size, while Pfr and pfNum always use the
    ' fixed size 9 from pSizeVrNum.
    PSize = 12
    If TekParam.FontMatTocki > 0 Then PSize = TekParam.FontMatTocki
    pSizeVr = pSizeVrNum

    ' Pf and Pfm are built the same way from fontTek. Pfmg and pfNum use the fontTekNum family,
    ' which is the one given to code and number fields below.
    Pf = New Font(TekProm.fontTek, PSize)
    Pfr = New Font(TekProm.fontTek, pSizeVr) 'font za radnja i za vrednosti
    Pfmg = New Font(TekProm.fontTekNum, PSize)
    Pfm = New Font(TekProm.fontTek, PSize)
    pfNum = New Font(TekProm.fontTekNum, pSizeVr) 'font za broevi

    'Postavi ja znnaenjata na globalnite promenlivi
    bOpisKatNabCena = resMat.GetStrRob("mt-pcena") & ": "

    'Vo ovaa maska, pri kucanje na sifra vo list, ja napravija i proverkata za katal.br
    'odnosno, znaenjeto 'K' ke go dobie sifra od tabelata KATART, pokraj standardnite
    '(A-artikal,P-paket) i klasite. Ako nema zapis vo KATART, ke zema K od KOMINT
    '
    txtSifraArt = New TugaSifra("KatArt", 6, txtImeArt, Nothing)
    ' Each of the three lookup boxes gets bVoForma as its VoForma. The CRR box is created with a
    ' different constructor overload that has no width argument and an extra True.
    txtSifraArt.VoForma = bVoForma
    txtDobav = New TugaSifra("Komint", 6, txtImeDobav, Nothing)
    txtDobav.VoForma = bVoForma
    txtCRR = New TugaSifra("CRRKodovi", txtImeCRR, Nothing, True)
    txtCRR.VoForma = bVoForma


    Dim GBro As Integer


    'ottuka:  se krei presmetkata dolu od glavniot pane

    lblNekojInfo1.Location = New System.Drawing.Point(22, 223 + OffVisoka)
    ' Everything below the grid is shifted by OffVisoka, the same offset added to the value passed
    ' to the NasLstEd constructor. Changing it moves the grid and these controls together.
    lblNekojInfo1.Size = New System.Drawing.Size(80, 17)
    VoPanel.Controls.Add(lblNekojInfo1)
    lblNekojInfo1.Text = ""

    lblNekojInfo2.Location = New System.Drawing.Point(110, 223 + OffVisoka)
    lblNekojInfo2.Size = New System.Drawing.Size(80, 17)
    VoPanel.Controls.Add(lblNekojInfo2)
    lblNekojInfo2.Text = ""

    'Default e gornoto, kako golemina na ova Panel,  vo slucaj da korisnikot stisne
    'na funkc.taster da go zgolemi ova Panel, se zgolemuvaat nekoi od Label-ite.
    pnlDodPod.Location = New System.Drawing.Point(16, 235 + OffVisoka)
    pnlDodPod.Size = New System.Drawing.Size(590, 90)


    'zapocni: crtanje na "Presmetka"
    With lblpSifraTar
      .Text = resMat.GetStrRob("md-sifra_tar")
      .Location = New System.Drawing.Point(4, 13)
      .Font = pfNum : .AutoSize = True
    End With

    With txtSifraTar
      .Location = New System.Drawing.Point(54, 12)
      .Size = New System.Drawing.Size(30, 18)
      .Font = pfNum
    End With


    ' Laid out unconditionally, but it is only added to pnlDodPod when FirDrugo5 is "D".
    With lblDrugo5
      .Location = New System.Drawing.Point(87, 13)
      .Font = pfNum : .AutoSize = True
      .BackColor = Color.GreenYellow
    End With


    With lblpProcOsn
      .Text = resMat.GetStrRob("md-procosn")
      .Location = New System.Drawing.Point(114, 13)
      .Font = pfNum
      .AutoSize = True
    End With

    With lblProcOsn
      .Location = New System.Drawing.Point(158, 12)
      .Size = New System.Drawing.Size(30, 17)
      .BorderStyle = 1
    End With

    With lblpMarza
      .Text = resMat.GetStrRob("md-marza")
      .Location = New System.Drawing.Point(207, 13)
      .Font = pfNum : .AutoSize = True
    End With

    With txtMarza
      .Location = New System.Drawing.Point(263, 12)
      .Size = New System.Drawing.Size(40, 17)
      .Font = pfNum
    End With


    ' The margin pair, the second-database stock pair and the weight pair all occupy the x 207
    ' slot. Which one is actually added is decided further down: TezMaska first, then
    ' ZalOdDrugaBazaPrik, otherwise the margin pair. With both flags set, the margin pair is
    ' hidden here but the weight pair is the one added.
    If bVoForma.ZalOdDrugaBazaPrik = "D" Then 'eksperimentalno: zaliha od druga baza
      lblpMarza.Visible = False
      txtMarza.Visible = False

      With lblZal2
        .Text = resMat.GetStrRob("zal2")
        .Location = New System.Drawing.Point(207, 13)
        .Font = pfNum : .AutoSize = True
      End With

      With lbltxtZal2
        .Location = New System.Drawing.Point(243, 12)
        .Size = New System.Drawing.Size(60, 17)
        .Font = pfNum
        .BackColor = Color.GreenYellow
        .BorderStyle = 1
      End With
    End If

    ' Configured whatever the flags are; it only appears when TezMaska is "D".
    With lblpTez
      .Text = resMat.GetStrRob("md-tez")
      .Location = New System.Drawing.Point(207, 13)
      .Font = pfNum : .AutoSize = True
    End With
    With lblTez
      .Location = New System.Drawing.Point(243, 12)
      .Size = New System.Drawing.Size(60, 17)
      .Font = pfNum : .BorderStyle = 1
    End With


    With lblpTekSost
      .Text = resMat.GetStrRob("md-teksost")
      .Font = pfNum
      .Location = New System.Drawing.Point(315, 13)
      .AutoSize = True
    End With


    ' For Welrefen the stock box is 30 high and starts at y 2 with a 16 pt font, so it straddles
    ' the row instead of lining up at y 12.
    If TekParam.PosebniMaski = PosebniMaskiMozni.Welrefen Then
      ' In this special mask the box is given its own 16 pt font instead of pfNum.
      With lblTekSost
        .Location = New System.Drawing.Point(363, 2)
        .Size = New System.Drawing.Size(80, 30)
        .BorderStyle = 1
        .BackColor = Color.GreenYellow
        .Font = New Font(TekProm.fontTekNum, 16)
      End With

    Else
      With lblTekSost
        .Location = New System.Drawing.Point(363, 12)
        .Size = New System.Drawing.Size(80, 17)
        .BorderStyle = 1
        .BackColor = Color.GreenYellow
      End With
    End If

    ' When this privilege check returns "D", the stock value box is hidden. Its prompt lblpTekSost
    ' keeps its default visibility and is still added.
    If TekKorisnik.ProvPrivKonceptDefNe(Korisnik.PrivKoncept.ZabraniPreglTekZal) = "D" Then

      lblTekSost.Visible = False
    Else
      lblTekSost.Visible = True

    End If

    With lblpTekCena
      .Text = resMat.GetStrRob("md-tekcena")
      .Location = New System.Drawing.Point(455, 13)
      .Font = pfNum : .AutoSize = True
    End With
    With lblTekCena
      .Location = New System.Drawing.Point(502, 12)
      .Size = New System.Drawing.Size(80, 17)
      .BorderStyle = 1
    End With


    ' No text is assigned to this label here. It uses a fixed 8 pt font regardless of the
    ' configured sizes.
    With lblTenderska
      .Location = New System.Drawing.Point(4, 53)
      .Font = New Font(TekProm.fontTekNum, 8)
      .AutoSize = True
    End With


    With lblpRazlCena
      .Text = resMat.GetStrRob("md-razlcena")
      .Location = New System.Drawing.Point(209, 39)
      .Font = pfNum : .AutoSize = True
    End With

    With lblRazlCena
      .Location = New System.Drawing.Point(262, 38)
      .Size = New System.Drawing.Size(40, 17)
      .BorderStyle = 1
    End With

    ' With PrikTezStavka set, the price-difference pair is hidden and lblDanEd is widened from 47
    ' to 117 and moved from x 158 to 185. It then ends at 302, the same right edge as the hidden
    ' lblRazlCena (262 + 40), and takes over that space.
    If bVoForma.PrikTezStavka = "D" Then
      lblpRazlCena.Visible = False
      lblRazlCena.Visible = False

      With lblpDanEd
        .Text = resMat.GetStrRob("vk-tez")
        .Location = New System.Drawing.Point(113, 39)
        .Font = pfNum : .AutoSize = True
      End With
      With lblDanEd
        .Location = New System.Drawing.Point(185, 38)
        .Size = New System.Drawing.Size(117, 17)
        .BorderStyle = 1 : .BackColor = Color.LightPink
      End With

    Else
      With lblpDanEd
        .Text = resMat.GetStrRob("md-daned")
        .Location = New System.Drawing.Point(113, 39)
        .Font = pfNum : .AutoSize = True
      End With

      With lblDanEd
        .Location = New System.Drawing.Point(158, 38)
        .Size = New System.Drawing.Size(47, 17)
        .BorderStyle = 1
      End With
    End If

    With lblpNabVr
      .Text = resMat.GetStrRob("md-nabvr")
      .Location = New System.Drawing.Point(315, 39)
      .Font = pfNum : .AutoSize = True
    End With
    With lblNabVr
      .Location = New System.Drawing.Point(363, 38)
      .Size = New System.Drawing.Size(80, 17)
      .BorderStyle = 1
      .BackColor = Color.Yellow
    End With

    With lblpMagVr
      .Text = resMat.GetStrRob("md-magvr")
      .Location = New System.Drawing.Point(455, 39)
      .Font = pfNum : .AutoSize = True
    End With
    With lblMagVr
      .Location = New System.Drawing.Point(502, 38)
      .Size = New System.Drawing.Size(80, 17)
      .BorderStyle = 1
    End With


    'zapocnuva podolniot red - vo prv red ni se prompt-vrednosti, vo vtor red vrednosti
    If bVoForma.PrikTezStavka = "D" Then
      ' The same PrikTezStavka flag also changes the item-amount caption and colours its value box
      ' pink.
      lblpIznosStavka.Text = resMat.GetStrRob("tez-ed")
      lblIznosStavka.BackColor = Color.LightPink
    Else
      lblpIznosStavka.Text = resMat.GetStrRob("md-iznos-stavka")
    End If
    With lblpIznosStavka
      .Location = New System.Drawing.Point(4, 39)
      .Font = pfNum : .AutoSize = True
    End With
    With lblIznosStavka
      .Location = New System.Drawing.Point(54, 38)
      .Size = New System.Drawing.Size(55, 17)
      .BorderStyle = 1
    End With


    ' Row three has two overlapping pairs at x 4/54 (Tar1 and DogKolic) and two at x 183 (Tar2 and
    ' RealKolic). All four pairs are added to the panel, so CenDog picks the shown pair only
    ' through Visible. "D" shows the quantity pairs, and any other value shows the amount pairs.
    With lblpIznosTar1
      .Text = resMat.GetStrRob("md-iznos-tar1")
      .Location = New System.Drawing.Point(4, 65)
      .Font = pfNum : .AutoSize = True
    End With
    With lblIznosTar1
      .Location = New System.Drawing.Point(54, 64)
      .Size = New System.Drawing.Size(80, 17)
      .BorderStyle = 1
    End With

    With lblpDogKolic
      .Text = resTek.GetStrRob("dog-skr")
      .Location = New System.Drawing.Point(4, 65)
      .Font = pfNum : .AutoSize = True
    End With
    With lblDogKolic
      .Location = New System.Drawing.Point(54, 64)
      .Size = New System.Drawing.Size(70, 17)
      .BorderStyle = 1 : .BackColor = Color.LightPink
    End With

    If TekParam.CenDog = "D" Then
      lblpIznosTar1.Visible = False
      lblIznosTar1.Visible = False
    Else
      lblpDogKolic.Visible = False
      lblDogKolic.Visible = False

    End If

    ' TabStop is off, so tabbing through the panel never lands on this button.
    With cmdAktRabat
      .Location = New System.Drawing.Point(143, 61)
      .Size = New System.Drawing.Size(38, 20)
      .Text = resTek.GetStrRob("akt-rabat")
      .TabStop = False
      .BackColor = Color.FromArgb(189, 189, 214)
      .FlatStyle = FlatStyle.Popup
      .TextAlign = ContentAlignment.MiddleCenter
    End With
    lblpIznosTar2.Text = resMat.GetStrRob("md-iznos-tar2")
    With lblpIznosTar2
      .Location = New System.Drawing.Point(183, 65)
      .Font = pfNum : .AutoSize = True
    End With
    With lblIznosTar2
      .Location = New System.Drawing.Point(223, 64)
      .Size = New System.Drawing.Size(80, 17)
      .BorderStyle = 1
    End With

    With lblpRealKolic
      .Text = resTek.GetStrRob("real-skr")
      .Location = New System.Drawing.Point(183, 65)
      .Font = pfNum : .AutoSize = True
    End With
    With lblRealKolic
      .Location = New System.Drawing.Point(233, 64)
      .Size = New System.Drawing.Size(70, 17)
      .BorderStyle = 1 : .BackColor = Color.LightPink
    End With

    If TekParam.CenDog = "D" Then
      lblpIznosTar2.Visible = False
      lblIznosTar2.Visible = False
    Else
      lblpRealKolic.Visible = False
      lblRealKolic.Visible = False

    End If


    With lblpNabVrNeto
      .Text = resMat.GetStrRob("md-nabvr-neto")
      .Location = New System.Drawing.Point(315, 65)
      .Font = pfNum : .AutoSize = True
    End With
    With lblNabVrNeto
      .Location = New System.Drawing.Point(363, 64)
      .Size = New System.Drawing.Size(80, 17)
      .BorderStyle = 1
    End With

    'Zaliha zaradi primeno zalogajne (Vinarija)
    If bVoForma.ZalPrimaDolu = "D" Then
      ' ZalPrimaDolu replaces the net-value pair with the ZalPrima pair in the same x 363 value
      ' slot; its prompt starts at x 305 instead of 315. The net pair is still added to the panel
      ' but stays hidden.
      lblpNabVrNeto.Visible = False
      lblNabVrNeto.Visible = False
      With lblpZalPrima
        .Text = resMat.GetStrRob("prima-zal")
        .Location = New System.Drawing.Point(305, 65)
        .Font = pfNum : .AutoSize = True
      End With
      With lblZalPrima
        .Location = New System.Drawing.Point(363, 64)
        .Size = New System.Drawing.Size(80, 17)
        .BorderStyle = 1 : .BackColor = Color.GreenYellow
      End With
    End If


    With lblIznosDanok
      .Location = New System.Drawing.Point(502, 64)
      .Size = New System.Drawing.Size(80, 17)
      .BorderStyle = 1
    End With


    ' A non-empty wZalihaGrNarVoDokr repurposes the tax prompt with the md-ostsost caption. Here
    ' AutoSize is not set, so the prompt gets a fixed 45x16 box, a 7 pt font and x 450 instead of
    ' 455. The value box lblIznosDanok is laid out the same in both cases.
    If bVoForma.wZalihaGrNarVoDokr <> "" Then
      With lblpIznosDanok
        .Location = New System.Drawing.Point(450, 65)
        .Size = New System.Drawing.Size(45, 16)
        .Text = resMat.GetStrRob("md-ostsost")
        .Font = New Font(pfNum.FontFamily, 7)
        .BringToFront()
      End With

    Else
      With lblpIznosDanok
        .Location = New System.Drawing.Point(455, 65)
        .Text = resMat.GetStrRob("md-iznos-danok")
        .Font = pfNum : .AutoSize = True
      End With

    End If

    'kraj: crtanje na "Presmetka"


    'Crtaj gi vo panelot:
    pnlDodPod.Controls.AddRange(New Control() {lblpSifraTar, txtSifraTar, lblpProcOsn, lblProcOsn, _
                                               lblTenderska})

    ' Controls configured above but not added here never appear, whatever their Visible value.
    If bVoForma.FirDrugo5 = "D" Then
      pnlDodPod.Controls.Add(lblDrugo5)
    End If


    ' Only one of the three x 207 pairs is added, which is what keeps them from overlapping.
    If bVoForma.TezMaska = "D" Then
      pnlDodPod.Controls.AddRange(New Control() {lblpTez, lblTez})
    ElseIf bVoForma.ZalOdDrugaBazaPrik = "D" Then
      pnlDodPod.Controls.AddRange(New Control() {lblZal2, lbltxtZal2})
    Else
      pnlDodPod.Controls.AddRange(New Control() {lblpMarza, txtMarza})
    End If
    ' Adds both halves of every overlapping pair. Visibility set earlier decides which one shows.
    pnlDodPod.Controls.AddRange(New Control() {lblpTekSost, lblTekSost, lblpTekCena, lblTekCena, lblpDanEd, lblDanEd, _
                                             lblpRazlCena, lblRazlCena, lblpNabVr, lblNabVr, lblpMagVr, lblMagVr, _
                                             lblpIznosStavka, lblIznosStavka, _
                                             lblpIznosDanok, lblIznosDanok, _
                                             lblpIznosTar1, lblIznosTar1, lblpIznosTar2, lblIznosTar2, _
                                            lblDogKolic, lblpDogKolic, lblRealKolic, lblpRealKolic, _
                                             lblpNabVrNeto, lblNabVrNeto, cmdAktRabat})

    If bVoForma.ZalPrimaDolu = "D" Then
      pnlDodPod.Controls.AddRange(New Control() {lblZalPrima, lblpZalPrima})
    End If

    'end: DODDEN panel, no si go znam. Valjda se uklopi

    'Stavaj gi podelementite od Panelot (kartumka).  
    'Cica za Kopce
    DodajPanelKoiCeni(Pfr)

    'Ciciza Fce 
    DodajPanelFce(Pf, Pfmg)

    'Cica za Skol
    DodajPanelSkol(Pf, Pfmg)

    'crtanje: Prva Lista  [ne za P. Kopce ]

    txtSifraArt.Font = Pfmg
    ' Description fields (name, unit, unit description, supplier and CRR names, colour name) get
    ' Pf. Code and numeric fields get Pfmg, which has the same size in the number font family.
    txtImeArt.Font = Pf
    txtEdMera.Font = Pf
    txtKolic.Font = Pfmg
    txtKatBr.Font = Pfmg 'katalogen br

    txtCena.Font = Pfmg
    txtVrednRed.Font = Pfmg


    txtRazlRed.Font = Pfmg
    txtPloviMarza.Font = Pfmg

    txtCenaKgr.Font = Pfmg  'bruto

    txtRabat.Font = Pfmg
    txtPCena.Font = Pfmg

    txtStatus.Font = Pfmg

    txtPakuv.Font = Pfmg
    txtAltKolic.Font = Pfmg

    txtPloviOpisEdmera.Font = Pf

    txtDobav.Font = Pfmg
    txtImeDobav.Font = Pf

    txtNarVrska.Font = Pfmg

    txtPloviUcesOsn.Font = Pfmg
    txtPloviUcesKol.Font = Pfmg

    txtCRR.Font = Pfmg
    txtImeCRR.Font = Pf

    'Boja i velicina
    txtSifBoja.Font = Pfmg
    lblImeBoja.Font = Pf

    txtSifVel.Font = Pfmg
    ' Fixed 8 pt, independent of FontMatTocki.
    lblImeVel.Font = New Font(TekProm.fontTekNum, 8)

    txtPloviTros.Font = Pfmg

    txtArtPaket.Font = Pfmg
    txtAkciiKolku.Font = Pfmg

    ' Replaces the name column's font after the default was set, keeping its current size. The
    ' special-mask check comes first, so P_KirLatImeArt only matters outside that mode.
    If TekParam.PosebniMaski = PosebniMaskiMozni.Nestle Then
      txtImeArt.Font = New Font(TekProm.fontTekLatYU, txtImeArt.Font.Size, FontStyle.Regular)
    ElseIf TekParam.P_KirLatImeArt = "L" Then
      txtImeArt.Font = New Font(TekProm.fontTekNum, txtImeArt.Font.Size)
    End If


    'Zapocni: Postavuvanje Faktor Danok
    txtCena.SoBezDanok = True
    ' Price entry is switched to its SoBezDanok mode and given a delegate to TekArtFaktorDanok, so
    ' the box can ask this form for a factor whenever it needs one.
    txtCena.FaktorDanok = (New NumTextBox.FunkFaktorDanok(AddressOf TekArtFaktorDanok))


    'Crtanje na lista:
    GBro = 850

    ' Grid width starts at 850 and each optional column group adds to it. For example, with all
    ' four conditions true: 850 + 200 + 210 + 65 + 220 = 1545.
    If TekParam.KonvZelezo = "D" Then GBro = GBro + 200
    If TekParam.DaliPelveLin = "D" Then GBro = GBro + 210
    If bVoForma.PrikKolonaMarza = "D" Then GBro = GBro + 65
    If TekParam.PrikVrMatDokMaska = "D" AndAlso TekParam.KatalBrSys = "D" Then GBro = GBro + 220

    ' The list takes GBro and 217 + OffVisoka along with Pfm and Pf. Columns may only be declared
    ' between PocniCrtanje and ZavrsiCrtanje.
    MojList = New NasLstEd("Mojlist", 2, 5, GBro, 217 + OffVisoka, Nothing, True, Pfm, Pf)

    MojList.TabIndex = 0
    MojList.MozeBrisenjeRed = True
    MojList.PocniCrtanje()
    MojList.SpecFontKoloni = True


    Dim iShr As Integer
    ' The first matching rule wins. For example, SifAvtoDel "D" gives 160 regardless of ArtSir.
    ' ArtSir 12 gives 120, ArtSir 8 gives 90, and ArtSir 5 gives 90 only if AlfaKatartPoc is "68",
    ' otherwise 70 (assuming AlfaKatNad8 is not "D").
    If TekParam.SifAvtoDel = "D" Then
      iShr = 160
    ElseIf TekParam.ArtSir > 14 Then
      iShr = 150
    ElseIf TekParam.ArtSir > 10 Then
      iShr = 120
    ElseIf TekParam.AlfaKatNad8 = "D" Then
      iShr = 105
    ElseIf TekParam.ArtSir > 7 OrElse TekParam.AlfaKatartPoc = "68" Then
      iShr = 90
    ElseIf TekParam.ArtSir > 6 Then
      iShr = 80
    Else
      iShr = 70
    End If


    ' Columns that get exit or enter handlers mostly pass False as the fifth argument, and
    ' display-only columns pass True. Width 0 keeps a column in the row with no visible width.
    MojList.DodajKolona("sifra_art", resMat.GetStrRob("mt-sifra_art"), txtSifraArt, iShr, _
                        False, New NasLstEd.IzlezOdPole(AddressOf txtSifraArt_Izlez), _
                        New NasLstEd.VlezVoPole(AddressOf txtSifraArt_Vlez))
    MojList.DodajKolona("imeart", resMat.GetStrRob("mt-imeart"), txtImeArt, 320, True, Nothing)

    ' The "katbr" key is always declared, so code reading it works in both cases. Only with
    ' KatalBrSys is it 120 wide and captioned with a literal.
    If TekParam.KatalBrSys = "D" Then
      MojList.DodajKolona("katbr", "Kat.br", txtKatBr, 120, True, Nothing)
    Else
      MojList.DodajKolona("katbr", resTek.GetStrRob("katbr"), txtKatBr, 0, True, Nothing)
    End If


    MojList.DodajKolona("edmera", resMat.GetStrRob("mt-edmera"), txtEdMera, 50, True, Nothing)

    ' DaliPelveLin turns the four colour and size columns on (widths 55, 75, 55, 35 and fifth
    ' argument False for the code columns) or off (width 0, True). IIf returns Object, hence
    ' Konv.ObjVoInt.
    Dim DaliFaliBoi As Boolean = False
    If TekParam.DaliPelveLin = "D" Then DaliFaliBoi = True
    MojList.DodajKolona("boja", resMat.GetStrRob("boja"), txtSifBoja, Konv.ObjVoInt(IIf(DaliFaliBoi, 55, 0)), Not DaliFaliBoi, _
      New NasLstEd.IzlezOdPole(AddressOf txtSifraBoja_Izlez))
    MojList.DodajKolona("imeboja", resMat.GetStrRob("m-ime"), lblImeBoja, Konv.ObjVoInt(IIf(DaliFaliBoi, 75, 0)), True, Nothing)
    MojList.DodajKolona("vel", resMat.GetStrRob("m-velicina"), txtSifVel, Konv.ObjVoInt(IIf(DaliFaliBoi, 55, 0)), Not DaliFaliBoi, _
      New NasLstEd.IzlezOdPole(AddressOf txtSifraVelic_Izlez))
    MojList.DodajKolona("imevel", resMat.GetStrRob("m-ime"), lblImeVel, Konv.ObjVoInt(IIf(DaliFaliBoi, 35, 0)), True, Nothing)


    ' The "altkolic" column is declared exactly once in one of four exclusive places. It goes
    ' before pakuv when AltKolicEDevCena is not "D" and Kgr_AltKolic is neither "D" nor "P". It
    ' goes after pakuv for "D" (mt-kgr caption) or "P". It goes after kolic when AltKolicEDevCena
    ' is "D", with no enter handler. It is always width 0.
    If bVoForma.AltKolicEDevCena <> "D" AndAlso _
      TekParam.Kgr_AltKolic <> "D" AndAlso TekParam.Kgr_AltKolic <> "P" Then
      MojList.DodajKolona("altkolic", resMat.GetStrRob("mt-broevi"), txtAltKolic, 0, True, New NasLstEd.IzlezOdPole( _
        AddressOf txtAltKolic_Izlez), New NasLstEd.VlezVoPole(AddressOf txtAltKolic_Vlez))
    End If

    Dim iSirPakuv As Integer, bPakuvVid As Boolean, GBroKol As Integer


    ' With PakuvMaska, the packing column is 58 wide and the quantity column 90. Otherwise packing
    ' shrinks to width 1 with True as the fifth argument, and quantity is 95.
    If bVoForma.PakuvMaska = "D" Then
      iSirPakuv = 58 : bPakuvVid = False : GBroKol = 90
    Else
      iSirPakuv = 1 : bPakuvVid = True : GBroKol = 95
    End If

    MojList.DodajKolona("pakuv", resMat.GetStrRob("mt-pakuv"), txtPakuv, iSirPakuv, bPakuvVid, _
      New NasLstEd.IzlezOdPole(AddressOf txtPakuv_Izlez))

    If bVoForma.AltKolicEDevCena <> "D" AndAlso _
      TekParam.Kgr_AltKolic = "D" Then
      MojList.DodajKolona("altkolic", resMat.GetStrRob("mt-kgr"), txtAltKolic, 0, True, New NasLstEd.IzlezOdPole( _
        AddressOf txtAltKolic_Izlez), New NasLstEd.VlezVoPole(AddressOf txtAltKolic_Vlez))

    ElseIf bVoForma.AltKolicEDevCena <> "D" AndAlso _
      TekParam.Kgr_AltKolic = "P" Then
      MojList.DodajKolona("altkolic", resMat.GetStrRob("mt-broevi"), txtAltKolic, 0, True, New NasLstEd.IzlezOdPole( _
        AddressOf txtAltKolic_Izlez), New NasLstEd.VlezVoPole(AddressOf txtAltKolic_Vlez))
    End If

    MojList.DodajKolona("kolic", resMat.GetStrRob("mt-kolic"), txtKolic, GBroKol, False, _
      New NasLstEd.IzlezOdPole(AddressOf txtKolic_Izlez), _
      New NasLstEd.VlezVoPole(AddressOf txtKolic_Vlez))

    If bVoForma.AltKolicEDevCena = "D" Then
      MojList.DodajKolona("altkolic", resMat.GetStrRob("mt-eur"), txtAltKolic, 0, True, New NasLstEd.IzlezOdPole( _
                    AddressOf txtAltKolic_Izlez))
    End If

    ' The per-kilogram price becomes an editable 95-wide column with handlers only under
    ' KonvZelezo. Otherwise it is a width 0 column captioned as bruto.
    If (TekParam.KonvZelezo = "D") Then
      MojList.DodajKolona("cenakgr", resMat.GetStrRob("mt-cenakgr"), txtCenaKgr, 95, False, _
        New NasLstEd.IzlezOdPole(AddressOf txtCenaKgr_Izlez), _
        New NasLstEd.VlezVoPole(AddressOf txtCenaKgr_Vlez))
    Else
      MojList.DodajKolona("cenakgr", resMat.GetStrRob("mt-bruto"), txtCenaKgr, 0, True, Nothing)
    End If

    MojList.DodajKolona("cena", resMat.GetStrRob("mt-cena"), txtCena, 95, False, _
      New NasLstEd.IzlezOdPole(AddressOf txtCena_Izlez), _
      New NasLstEd.VlezVoPole(AddressOf txtCena_Vlez))


    MojList.DodajKolona("rabat", resMat.GetStrRob("mt-rabat"), txtRabat, 43, False, _
      New NasLstEd.IzlezOdPole(AddressOf txtRabat_Izlez))

    ' Row value is 0 wide unless PrikVrMatDokMaska is "D". MatDokEditVr decides whether it gets
    ' handlers and False, or stays display-only.
    Dim iSir As Integer = 0

    If TekParam.PrikVrMatDokMaska = "D" Then
      iSir = KonfSirinaPCena
    End If

    If bVoForma.MatDokEditVr = "D" Then
      MojList.DodajKolona("vrednred", resMat.GetStrRob("mt-vredn"), txtVrednRed, iSir, False, _
        New NasLstEd.IzlezOdPole(AddressOf txtVredn_Izlez), _
        New NasLstEd.VlezVoPole(AddressOf txtVredn_Vlez))
    Else
      MojList.DodajKolona("vrednred", resMat.GetStrRob("mt-vredn"), txtVrednRed, iSir, True, Nothing) 'standard za kraj si e taka
    End If

    ' wSirMarza is assigned only when PrikKolonaMarza is "D" (70, fifth argument False). Otherwise
    ' the column uses whatever value the field already holds.
    Dim bVisibleMarzaVo As Boolean = True
    If bVoForma.PrikKolonaMarza = "D" Then
      wSirMarza = 70 : bVisibleMarzaVo = False

    End If
    MojList.DodajKolona("marza", resMat.GetStrRob("mt-marza"), txtPloviMarza, wSirMarza, bVisibleMarzaVo, _
      New NasLstEd.IzlezOdPole(AddressOf txtPloviMarza_Izlez), New NasLstEd.VlezVoPole(AddressOf txtPloviMarza_Vlez))
    ' The caption is the bOpisKatNabCena text built at the start, with ": " appended. The width is
    ' always KonfSirinaPCena.
    MojList.DodajKolona("pcena", bOpisKatNabCena, txtPCena, KonfSirinaPCena, False, _
      New NasLstEd.IzlezOdPole(AddressOf txtPCena_Izlez))

    Dim iwSirRazlC As Integer = 0

    ' Unlike the "D" string flags, PrikRazlMatDokMaska is tested directly as a condition.
    If TekParam.PrikRazlMatDokMaska Then
      iwSirRazlC = KonfSirinaRazlC
    End If

    MojList.DodajKolona("razlc", resMat.GetStrRob("razl-cena"), txtRazlRed, iwSirRazlC, True, Nothing)
    MojList.DodajKolona("dobav", resMat.GetStrRob("mt-dobav"), txtDobav, 0, True, Nothing)
    MojList.DodajKolona("dobavime", resMat.GetStrRob("mt-dobav"), txtImeDobav, 0, True, Nothing)

    MojList.DodajKolona("crr", resMat.GetStrRob("mt-crr"), txtCRR, 0, True, Nothing)
    MojList.DodajKolona("crrime", resMat.GetStrRob("mt-crr"), txtImeCRR, 0, True, Nothing)

    MojList.DodajKolona("narv", resMat.GetStrRob("narvrska"), txtNarVrska, 0, True, _
      New NasLstEd.IzlezOdPole(AddressOf txtNarVrska_Izlez))

    ' From here on, apart from the 35-wide status column, the columns are width 0. They carry
    ' per-row values bound to the txtPlovi and other editor controls without showing them.
    MojList.DodajKolona("rstatus", "", txtStatus, 35, True, Nothing)

    MojList.DodajKolona("sifra_tar", "", txtPloviSifraTar, 0, True, Nothing)
    MojList.DodajKolona("procosn", "", txtPloviProcOsn, 0, True, Nothing)
    MojList.DodajKolona("zaliha", "", txtPloviTekSost, 0, True, Nothing)
    MojList.DodajKolona("tekcena", "", txtPloviTekCena, 0, True, Nothing)
    MojList.DodajKolona("nabcena", "", txtPloviNabCena, 0, True, Nothing)
    MojList.DodajKolona("imemat", "", txtPloviImeMat, 0, True, Nothing)
    MojList.DodajKolona("kontrser", "", txtPloviKontrSer, 0, True, Nothing)

    MojList.DodajKolona("ucesosn", resMat.GetStrRob("m-rabat-osn"), txtPloviUcesOsn, 0, True, Nothing)
    MojList.DodajKolona("uceskol", resMat.GetStrRob("m-rabat-kol"), txtPloviUcesKol, 0, True, Nothing)

    ' The caption resource key is "mt-nafakt" only when TrosFaktKolic is "D".
    StrKol = ""
    If TekParam.TrosFaktKolic = "D" Then StrKol = "mt-nafakt"
    MojList.DodajKolona("tros", resMat.GetStrRob(StrKol), txtPloviTros, 0, True, Nothing)

    MojList.DodajKolona("opisedm", resMat.GetStrRob("mt-opis-edmera"), txtPloviOpisEdmera, 0, True, Nothing)
    MojList.DodajKolona("smatusl", "", txtPloviUsl, 0, True, Nothing)
    MojList.DodajKolona("tezina", "", txtPloviTez, 0, True, Nothing)
    MojList.DodajKolona("artpaket", "", txtArtPaket, 0, True, Nothing)
    MojList.DodajKolona("akciikolku", "", txtAkciiKolku, 0, True, Nothing)

    ' DodajRedica comes after the last column is declared and before ZavrsiCrtanje closes the
    ' layout. OdiVoNovRed is registered as the list's callback only after the list is complete.
    MojList.DodajRedica()

    'Kraj: crtanje na lista
    MojList.ZavrsiCrtanje()

    MojList.PostaviCallBackRutini(AddressOf OdiVoNovRed)

    ' Editor controls are added to VoPanel itself rather than into MojList, together with
    ' pnlDodPod. The two info labels were already added at the top.
    VoPanel.Controls.AddRange(New Control() {MojList, _
      txtSifraArt, txtImeArt, txtKatBr _
     , txtEdMera, txtSifBoja, lblImeBoja, txtSifVel, lblImeVel, txtAltKolic, txtPakuv, txtKolic _
     , txtCenaKgr, txtCena, txtRabat _
     , txtPloviMarza, txtVrednRed, txtPCena, txtRazlRed, pnlDodPod, txtPloviOpisEdmera, _
     txtDobav, txtImeDobav, txtCRR, txtImeCRR _
     , txtNarVrska, txtPloviUcesOsn, txtPloviUcesKol, txtPloviTros, txtArtPaket, txtAkciiKolku})

    ' The three extra panels are built unconditionally by the DodajPanel calls above but attached
    ' only here. pnlFce and pnlSkol go on the form and pnlKoiCeni on VoPanel. This needs at least
    ' one of the four settings and SkrijBtnFix not being "D".
    If TekParam.CeniFixKolku > 0 OrElse TekParam.KonfICeni = "D" OrElse
        TekParam.KonfICeni = "C" OrElse TekParam.OrgSpecZal1 <> "" Then

      If bVoForma.SkrijBtnFix <> "D" Then
        bVoForma.Controls.Add(pnlFce)
        bVoForma.Controls.Add(pnlSkol)
        VoPanel.Controls.Add(pnlKoiCeni)
      End If
    End If

    ' Handlers are attached only once every control has been created and placed. MojList.Pocni
    ' runs last, after the whole screen exists.
    DodajHandleri()

    MojList.Pocni()
  End Sub

End Class

''' <summary>
''' Builds and drives a print-options screen whose layout and behaviour depend on the mode letter in
''' FraKalk (F, K, L, D, KD or OZ; any other value takes the last branch of each test). NacrtajEkran
''' creates the option groups and fields for that mode. DrugoLoad then sets defaults and hides the
''' controls that handlers reveal later, and the CheckedChanged and Validated handlers show or hide
''' dependent controls as options change. IzvrsiPrikaz reads all control states, expands the
''' document number range and calls one report or fiscal routine per number and copy. Since sFraKalk
''' is read throughout, FraKalk must be assigned before the screen is built.
''' </summary>
Public Class PodgFraKalk

#Region " Globalni varijabli "
 Private WithEvents MojKomintent As New BazaKomint
 ''' <summary>
 ''' These settings are read once in the constructor from TekParam and trimmed, except
 ''' RazdrobiDrugo, which is kept as read. Layout and printing compare them against literal codes.
 ''' </summary>
 Private KojaFirma, CijaFakt, Marza_FaktTrg, FaktGrpPoArt, RazdrobiDrugo As String
 ''' <summary>
 ''' Holds the mode letter behind FraKalk. If it changes after NacrtajEkran, the controls stay as
 ''' built for the old mode while IzvrsiPrikaz follows the new one.
 ''' </summary>
 Private sFraKalk As String
 Private ProcitajKonfig As New Zemi
 ''' <summary>
 ''' Read from configuration when the form is created. PLT, KAL or PRI picks which of chPLT, chKalk
 ''' and chPriemnica starts checked in DrugoLoad and is restored in txtSifraDok_Validated. Any other
 ''' value falls back to chPList.
 ''' </summary>
 Private bKojaKalk As String = ProcitajKonfig.ZemiKonfig("KojaKalk")

 'Pecati treb ceni
 Private CenaNsl1 As String = TekParam.CenaNaslov1.ToString.Trim
 ''' <summary>
 ''' Together with CenaNsl1 these are the captions of the two optional price checkboxes. When both
 ''' are empty after trimming, modes K, L and D get no price-choice group at all.
 ''' </summary>
 Private CenaNsl2 As String = TekParam.CenaNaslov2.ToString.Trim

 ''' <summary>
 ''' A value of D or K here, or any non-empty RazdrobiDrugo, makes mode F add the chMaloprodEd
 ''' checkbox.
 ''' </summary>
 Private bDaliSodrziEd As String = TekParam.ZemiStr("Dali_SodrziEd")
 ''' <summary>
 ''' When this is N, mode F prints each document once and passes the copy count on as the starting
 ''' ordinal instead of looping over copies (see IzvrsiPrikaz).
 ''' </summary>
 Private DaliLupa As String = TekParam.ZemiStr("DaliLupa_PecFakt")
 ''' <summary>
 ''' Background colour applied to cmdNuliraj, cmdZatvFiscSm, cmdZatvFiscStSm, cmdDatVre and
 ''' cmdVnesiPari.
 ''' </summary>
 Private BojaOpasnaOpcija As Color = Color.LightPink
 ''' <summary>
 ''' When this is D, IzvrsiPrikaz takes DaliDevCena from UnvMater.PrasajDaliPoStilovi before reading
 ''' any other option.
 ''' </summary>
 Private bFakt_Stil As String = TekParam.ZemiStr("Fakt_stil")
#End Region

#Region " Konstruktor "
 ''' <summary>
 ''' Passes an empty first argument and AktMoznost to the base form, caches the TekParam switches
 ''' used by later tests, then creates the designer controls. sFraKalk is not set by the
 ''' constructor.
 ''' </summary>
 Public Sub New(ByVal AktMoznost As String)
  MyBase.New("", AktMoznost)

  KojaFirma = TekParam.KojaFirma.Trim
  CijaFakt = TekParam.ZemiStr("CijaFakt").Trim
  Marza_FaktTrg = TekParam.ZemiStr("PrikMarza_FaktTrgKng").Trim
  FaktGrpPoArt = TekParam.ZemiStr("Fakt_GrpPoArt_Opc").Trim
  RazdrobiDrugo = TekParam.ZemiStr("Razdrobi_Drugo")

  InitializeComponent()
 End Sub

#End Region

 ''' <summary>
 ''' Returns True in every case. IzvrsiPrikaz separately checks SakaPrekin after each document
 ''' number.
 ''' </summary>
 Protected Overrides Function DaliMozePrekin() As Boolean
  Return True
 End Function

#Region " Kreiranje na ekranot "
 ''' <summary>
 ''' Adds controls in display order. On the left go the mode-specific option group, the common org
 ''' unit, document and number fields, and the price, export or currency groups. On the right go
 ''' fiscal-printer tools (F), a date option (KD) or label-printing fields (K).
 ''' </summary>
 Protected Overrides Sub NacrtajEkran()
  ' The error provider is attached to this form before any field is added.
  GreskaProv.ContainerControl = Me
  ' Mode F uses the dense mask with title key p-fakt, and K and L use the dense mask with p-kalk.
  ' Every other mode (D, KD, OZ or unset) gets the medium mask and the p-pr_dev_kalk title.
  If sFraKalk = "F" Then
   OpstiPodatociForma("p-fakt", 550, TekProm.fontTekNum, 9, 880)
   SetirajParamForma(TipoviMaski.Gusta)
  ElseIf sFraKalk = "K" OrElse sFraKalk = "L" Then
   OpstiPodatociForma("p-kalk", 550, TekProm.fontTekNum, 9, 880)
   SetirajParamForma(TipoviMaski.Gusta)
  Else
   OpstiPodatociForma("p-pr_dev_kalk", 550, TekProm.fontTekNum, 9, 880)
   SetirajParamForma(TipoviMaski.Sredna)
  End If

  NovContainer(pnlLev)

  'OPCII
  'So od Kalk i od Prat se stavi ova, a so fakt tova
  If sFraKalk = "K" OrElse sFraKalk = "L" Then
   'VO BiH ima Kalk nema Plt, a vo ostatano ima Plt nema Kalk
   NovGroupRadio(grboxSelect, pnlLev, "prazen")
   ' Mode L offers only chPLT. For K the set depends on the country code: BH gets the calculation
   ' and receipt radios, SR and HR get no PLT radio, and other countries get PLT, calculation,
   ' list and receipt.
   If sFraKalk = "L" Then
    DodPoleRadio("p-plt", chPLT)
   ElseIf TekParam.Drzava = "BH" Then
    'T.e. Bosna
    DodPoleRadio("p-kalk", chKalk)
    DodPoleRadio("p-priemnica", chPriemnica)
   Else
    If TekParam.Drzava <> "SR" AndAlso TekParam.Drzava <> "HR" Then
     DodPoleRadio("p-plt", chPLT)
    End If
    DodPoleRadio("p-kalk", chKalk)
    DodPoleRadio("p-plist", chPList)

    'Kalk-pl na ova frma moze da pecati vo Priemnica
    If sFraKalk <> "D" Then
     DodPoleRadio("p-priemnica", chPriemnica)
    End If
    DodPoleCheckBox("p-samo_kolic", chPrikKolic)
    ' Each optional radio in this block appears only when its TekParam switch is D or CijaFakt
    ' matches. An absent radio is still read by IzvrsiPrikaz, where it is simply not checked.
    If TekParam.ZemiStr("prevoz_dokr") = "D" Then
     DodPoleRadio("transp-nalog", optTranspNal)
    End If
    If CijaFakt = "DRALAZO" Then
     DodPoleRadio("p-otk-bel", chOtkBel)
    End If
    If TekParam.ZemiStr("pec_kalk_kako_fakt") = "D" Then
     DodPoleRadio("kalk-kako-fakt", chKalkKakoFakt)
    End If
    If TekParam.DaliPelveLin = "D" Then
     DodPoleRadio("dok-pelvelin", optDokPelveLin)
    End If
   End If
   ZavrsiGroupRadio(190)

  ElseIf sFraKalk = "F" Then
   ' Mode F offers invoice, delivery and request forms. chGrpPoArt and chGrpPoArt2 sit under the
   ' first two radios, and ticking either one sets grouping by article in IzvrsiPrikaz.
   NovGroupRadio(grboxFaktura, pnlLev, "prazen")

   DodPoleRadio("p-faktura", optFaktura)
   If FaktGrpPoArt = "D" Then
    DodPoleCheckBox("p-zb_poart", chGrpPoArt)
   End If

   DodPoleRadio("p-ispr", optIspr)
   If FaktGrpPoArt = "D" Then
    DodPoleCheckBox("p-zb_poart", chGrpPoArt2)
   End If

   ' Purchase-price delivery, PLT and the account option are added only when the user's
   ' NabavniCeni privilege is anything other than N. The account option also needs DaliAvic not to
   ' be D.
   If TekKorisnik.ProvPrivKoncept(Korisnik.PrivKoncept.NabavniCeni) <> "N" Then
    DodPoleRadio("p-ispr_nab", optIsprNab)
   End If
   DodPoleRadio("p-treb", optTreb)
   DodPoleCheckBox("p-samo_kolic", chPrikKolic)

   If TekKorisnik.ProvPrivKoncept(Korisnik.PrivKoncept.NabavniCeni) <> "N" Then
    DodPoleRadio("p-plt", chPLT)
    If TekParam.DaliAvic <> "D" Then
     DodPoleRadio("m-ziro", optSmetka)
    End If
   End If

   ' Invoice is the default form. If this changes its state, optFaktura_CheckedChanged runs and
   ' re-checks the document code for the draft option.
   optFaktura.Checked = True

   If TekParam.ZemiStr("prevoz_dokr") = "D" Then
    DodPoleRadio("transp-nalog", optTranspNal)
   End If
   If TekParam.RabotaSoPonudi = "D" Then
    DodPoleRadio("ponuda", optPonuda)
   End If
   DodPoleRadio("tovarenlist", optTovList)
   If TekParam.DaliPelveLin = "D" Then
    DodPoleRadio("dok-pelvelin", optDokPelveLin)
   End If

   If TekParam.ZemiStr("komdok_hrana_odmapec") = "D" Then
    DodPoleRadio("kom-dok-hrana", optKomDokHrana)
   End If

   ' The packing-list radio comes with a heading checkbox, which DrugoLoad ticks by default.
   If TekParam.ItiDali = "D" Then
    DodPoleRadio("p-packlist", optPackListITI)
    DodPoleCheckBox("p-naslov", chPrikNaslov)
   End If

   ZavrsiGroupRadio(190)

  ElseIf sFraKalk = "KD" Then
   ' Mode KD reuses grboxKojaCena for a standard/extended choice. In IzvrsiPrikaz, choosing
   ' extended turns DaliZacuvajPrik to Ne.
   NovGroupRadio(grboxKojaCena, pnlLev, "prazen")

   DodPoleRadio("p-standard", optStandKD)
   DodPoleRadio("p-prosiren", optProsKD)

   ZavrsiGroupRadio(190)
  End If

  NovBezGroup()

  ' Mode F moves the cursor up by 1.5 rows before the common fields, while mode L moves down one
  ' row before its copies field.
  If sFraKalk = "F" Then NadoluTekMe(-1.5)

  ' These fields exist in every mode: org unit, document code, and a from/to document number pair
  ' that IzvrsiPrikaz expands into a loop.
  DodPoleOpisMe("p-OE", 6, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)
  DodPoleOpisMe("m-SifDok", 6, lblSifraDok, txtSifraDok, lblImeDok, 10)
  DodPoleMe("m-brdok", 6, lblBrDok, txtBrDok)
  DodPoleMeDesnoTxt(1, 6, lblBrDok, txtBrDokDo)
  ' The second org unit field is omitted for OZ, KD and L. DrugoLoad sets its label text per mode.
  If sFraKalk <> "OZ" AndAlso sFraKalk <> "KD" AndAlso sFraKalk <> "L" Then DodPoleOpisMe("p-org_ed_prim", 6, lblPrOrgEd, txtPrOrgEd, lblPrImeOrgEd, 10)

  If sFraKalk = "L" Then NadoluTekMe(1)

  ' K and L add their copies field here. Mode F adds its own copies field on the right panel
  ' instead.
  If sFraKalk = "K" OrElse sFraKalk = "L" Then DodPoleMe("p-br_kopii", 3, lblBrKopii, txtBrKopii)

  If sFraKalk = "F" Then
   'oti e prznio pa bez tekst
   DodPoleMe("prazen", 12, lblSoVredn, chSoVredn)
  ElseIf sFraKalk = "D" Then
   DodPoleMe("prazen", 10, lblDetalna, chDetalna)
  End If
  ' The price-display list is built for every mode except D, OZ and KD. IzvrsiPrikaz reads it
  ' under the same condition.
  If sFraKalk <> "D" AndAlso sFraKalk <> "OZ" AndAlso sFraKalk <> "KD" Then
   DodPoleMe("p-prik", 10, lblTrebCena, lstTrebCena)
  End If
  If sFraKalk = "F" Then
   If bDaliSodrziEd = "D" OrElse bDaliSodrziEd = "K" OrElse RazdrobiDrugo <> "" Then
    DodPoleMe("prazen", 15, lblMaloprodEd, chMaloprodEd)
   End If
   DodPoleMe("prazen", 15, lblPrikMarza, chPrikMarza)
  End If

  ZavrsiNovBezGroup()
  'end 1 group

  If sFraKalk = "F" Then
   ' The export group for mode F holds a client and a date range. DrugoLoad moves it up 150 pixels
   ' and hides it, and optFaktura_CheckedChanged hides it again when another form is chosen.
   NovGroup(grboxExpXLS, pnlLev, "pec-XLS")
   DodPoleOpis("komint", 6, lblKomint, txtKomint, lblImeKomint, 10)
   DodPole("mp-Datum_dok", 8, lblDatFakt, txtDatFaktOd)
   DodPoleDesnoTxt(1, 8, lblDatFakt, txtDatFaktDo)
   DodPole("prazen", 9, lblch, chSite)
   ZavrsiGroup(400)
  End If

  ' Price checkboxes are added only for captions that are not blank. For KD a currency/denar
  ' choice is shown instead, and for F with offers enabled an offer display choice.
  If sFraKalk = "K" OrElse sFraKalk = "L" OrElse sFraKalk = "D" Then
   If CenaNsl1 <> "" OrElse CenaNsl2 <> "" Then
    NovGroupCheckBox(grboxKojaCena, pnlLev, "meni-cena")
    If CenaNsl1 <> "" Then
     DodPoleCheckBox("prazen", optCenaNsl1)
    End If
    If CenaNsl2 <> "" Then
     DodPoleCheckBox("prazen", optCenaNsl2)
    End If
    ZavrsiGroupCheckBox(190)
   End If
  ElseIf sFraKalk = "KD" Then
   NovGroupRadio(grboxValuta, pnlLev, "p-prik")
   DodPoleRadio("m-val", optValuta)
   DodPoleRadio("p-den", optDenari)
   ZavrsiGroupRadio(200)
  ElseIf sFraKalk = "F" AndAlso TekParam.RabotaSoPonudi = "D" Then
   ' The offer display choice (price, quantity or value) stays hidden until optPonuda is checked.
   NovGroupRadio(grboxPonuda, pnlLev, "p-prik")
   DodPoleRadio("m-cena", optPrikCena)
   DodPoleRadio("p-kolicina", optPrikKolic)
   DodPoleRadio("p-vrednosti", optPrikVredn)
   ZavrsiGroupRadio(200)
  End If

  NovContainer(pnlDesen)
  If sFraKalk = "F" Then
   NovGroup(grboxDrugo, "prazen")
   DodPole("p-br_kopii", 3, lblBrKopii, txtBrKopii)

   ' Builds the printer caption from the fiscal configuration. An active driver wins, then FiscPrn
   ' codes D and G with their port or driver name. Any other code gets a fixed prefix followed by
   ' Com and a port number; for example, code V with FiscPortAcc 4 ends in Com4.
   Dim Impostor As String
   If FiskDriv.AktivenDriv Then
    Impostor = "FISKDRIV"
   ElseIf Zemi.FiscPrn = "D" Then
    Impostor = "Dun/" & Zemi.FiscPort
   ElseIf Zemi.FiscPrn = "G" Then
    Impostor = "Gen-" & Zemi.FiscPrnDriver
   Else
    If Zemi.FiscPrn = "V" Then
     Impostor = "David/"
    ElseIf Zemi.FiscPrn = "B" Then
     Impostor = "Bravo/"
    Else
     Impostor = "Acc/"
    End If

    ' The port defaults to FiscComPort and is replaced by FiscPortAcc when that is not empty.
    ' Convert.ToByte throws on text that is not a whole number from 0 to 255.
    Dim Priv As Byte = TekParam.FiscComPort
    If Zemi.FiscPortAcc <> "" Then
     Priv = Convert.ToByte(Zemi.FiscPortAcc)
    End If
    Impostor = Impostor & "Com" & Priv.ToString
   End If

   lblPrinter.Text = Impostor
   DodLabelaDesno(1, 8, lblPrinter, Impostor, 10)
   DodPole("prazen", 19, lblFisc, chFisc)

   ' Zeroing and control-report buttons are added only when the printer code is not G and no
   ' driver is active.
   If Zemi.FiscPrn <> "G" AndAlso Not FiskDriv.AktivenDriv Then
    DodButton("nuliranje", 18, cmdNuliraj)
    cmdNuliraj.BackColor = BojaOpasnaOpcija
   End If

   ' The two close-receipt buttons are added only for printer codes A and V, placed to the right
   ' of chFisc.
   If Zemi.FiscPrn = "A" OrElse Zemi.FiscPrn = "V" Then
    DodPoleDesnoBezLbl(14, cmdZatvFiscSm, lblFisc, 19)
    cmdZatvFiscSm.Text = resTek.GetStrRob("m-zatvfiscsm")
    cmdZatvFiscSm.BackColor = BojaOpasnaOpcija
   End If

   If Zemi.FiscPrn <> "G" AndAlso Not FiskDriv.AktivenDriv Then
    DodButton("kontrolen-izv", 18, cmdKontrolenIzvestaj)
   End If

   If Zemi.FiscPrn = "A" OrElse Zemi.FiscPrn = "V" Then
    DodPoleDesnoBezLbl(14, cmdZatvFiscStSm, lblFisc, 19)
    cmdZatvFiscStSm.Text = resTek.GetStrRob("m-zatvfiscstsm")
    cmdZatvFiscStSm.BackColor = BojaOpasnaOpcija
   End If

   ' Report, date/time and receipt-number tools are added for codes other than D and G without a
   ' driver. The screen report and diagnostics write their text into txtPoraka, which is placed
   ' absolutely at 15,440 on the right panel.
   If Zemi.FiscPrn <> "D" AndAlso Zemi.FiscPrn <> "G" AndAlso Not FiskDriv.AktivenDriv Then
    DodButton("per-izv-dijagn", 25, cmdDijagnostika)
    DodButton("fisc-dat-vre", 25, cmdDatVre)
    cmdDatVre.BackColor = BojaOpasnaOpcija

    DodButton("per-izv-ekran", 25, cmdPerIzvEkran)
    DodButton("per-izv-detalen", 25, cmdPerIzvDetalen)
    DodButton("per-izv-skraten", 25, cmdPerIzvSkraten)
    DodPole("m-datdok", 8, lblDatum, txtPocDatum)
    DodPoleDesnoTxt(1, 8, lblDatum, txtKrDatum)
    DodButton("p-izv_po_br_smetka", 25, cmdIzvPoBrSmetka)
    DodButton("p-izv_po_br_smetka_kratok", 25, cmdIzvPoBrSmetkaSkraten)

    'brojki
    DodPole("od", 8, lblSmOd, txtSmOd)
    DodPoleDesnoTxt(1, 8, lblSmOd, txtSmDo)
    DodButton("p-otv_fisc_dok", 25, cmdOtvFiscDok)

    ZavrsiGroup(400)
    txtPoraka.Multiline = True
    txtPoraka.Location = New System.Drawing.Point(15, 440)
    txtPoraka.Size = New System.Drawing.Size(400, 110)
    txtPoraka.Font = New System.Drawing.Font(TekProm.fontTekNum, 9)
    pnlDesen.Controls.Add(txtPoraka)

   ElseIf TekParam.Drzava = "BH" Then
    DodButton("p-otv_fisc_dok", 25, cmdOtvFiscDok)
    ZavrsiGroup(400)
   Else
    ZavrsiGroup(400)
   End If

   lblPrinter.Font = New System.Drawing.Font(TekProm.fontTekNum, 9)

   ' Cash-in entry is offered only for printer code A without an active driver. For the same code,
   ' DrugoLoad shifts grboxDrugo and grboxSelect up.
   If Not FiskDriv.AktivenDriv AndAlso Zemi.FiscPrn = "A" Then
    NovGroup(grboxSelect, "prazen")
    DodPole("m-vnesipari", 8, lblPariVnes, txtPariVnes)
    DodButton("m-vnesipari", 10, cmdVnesiPari)
    cmdVnesiPari.BackColor = BojaOpasnaOpcija
    ZavrsiGroup(390)
   End If
  ElseIf sFraKalk = "KD" Then
   NovBezGroup()
   DodPoleMe("prazen", 12, lblPecDat, chPecDat)
   DodPoleMe("m-datdok", 8, lblDat, txtDat)
   ZavrsiNovBezGroup()
  ElseIf sFraKalk = "K" Then
   ' Mode K creates the label-printing fields here. DrugoLoad hides them, and txtOrgEd_Validated
   ' shows them only when the org unit has DaliRokKontr set to D.
   NovBezGroup()
   DodPoleMe("prazen", 20, lblIdentifKart, chIdentifKart)
   NadoluTekMe(1)
   DodPoleMe("p-pec_etik", 10, lblPoIzbor, chPoIzbor)
   DodPoleOpisMe("p-art", 6, lblArtEt, txtArtEt, lblImeArtEt, 10)
   DodPoleMe("datum", 8, lblDatumEt, txtDatumEt)
   DodPoleMe("kontr-broj", 12, lblKontrEt, txtKontrEt)
   DodPoleMe("poc-od-rbr", 3, lblPocRbr, txtPocRbr)
   DodPoleMe("p-br_kopii", 3, lblBrKopiiEt, txtBrKopiiEt)
   ZavrsiNovBezGroup()
  End If
  DefContainer()
 End Sub
#End Region

#Region " Vrednosti po forma load "
 ''' <summary>
 ''' Runs after NacrtajEkran. It fills the price list, hides controls that handlers reveal later,
 ''' sets per-mode defaults and moves groups by fixed offsets relative to each other, so the offsets
 ''' assume the layout built there.
 ''' </summary>
 Protected Overrides Sub DrugoLoad()
  Me.ActiveControl = txtOrgEd

  PopolniTrebCena()
  ' For two firm codes the list scrolls so that index 2 is on top, which IzvrsiPrikaz turns into
  ' bIzgled N.
  If KojaFirma = "CALNOREL" OrElse KojaFirma = "DORBEVEX" Then
   lstTrebCena.TopIndex = 2 'Samo cenakom
  End If

  lstTrebCena.Height += 5
  lblTrebCena.Visible = False
  lstTrebCena.Visible = False

  Dim Avtom As ZemiVirman
  Dim bCenovnik As String


  ' BH with mode K forces chKalk. Otherwise KojaKalk decides, and mode L always ends on chPLT
  ' because the second test catches it.
  If TekParam.Drzava = "BH" And sFraKalk = "K" Then
   chKalk.Checked = True
  ElseIf bKojaKalk = "PLT" OrElse sFraKalk = "L" Then
   chPLT.Checked = True
  ElseIf bKojaKalk = "KAL" Then
   chKalk.Checked = True
  ElseIf bKojaKalk = "PRI" Then
   chPriemnica.Checked = True
  Else
   chPList.Checked = True
  End If

  ' In every mode but F, the number label is set and the two price captions come from TekParam.
  ' Mode D also fills document code 132 and, when Dev_Kalk_Prik_ProdC is D, pre-ticks the first
  ' price.
  If sFraKalk <> "F" Then
   bCenovnik = TekParam.ZemiStr("Dev_Kalk_Prik_ProdC")
   If sFraKalk <> "OZ" AndAlso sFraKalk <> "KD" Then lblBrDok.Text = resTek.GetStrRob("p-br_kalk")

   optCenaNsl1.Font = New System.Drawing.Font(TekProm.fontTek, 10)
   optCenaNsl1.Text = TekParam.CenaNaslov1
   If bCenovnik = "D" And sFraKalk = "D" Then
    optCenaNsl1.Checked = True
   End If

   optCenaNsl2.Font = New System.Drawing.Font(TekProm.fontTek, 10)
   optCenaNsl2.Text = TekParam.CenaNaslov2
   If sFraKalk = "D" Then txtSifraDok.Text = "132"

  ElseIf sFraKalk = "F" Then
   chFisc.Text = resTek.GetStrRob("p-fisc")
   chSoVredn.Text = resTek.GetStrRob("p-vrednosti")
   chMaloprodEd.Text = resTek.GetStrRob(AltIm.MaloprEdNorrelor("vo-malopr-ed"))

   If KojaFirma = "CALNOREL" Then
    chMaloprodEd.Checked = True
   End If

   ' With printer code A the right panel carries the extra cash-in group, so both right-hand
   ' groups are moved up.
   If Zemi.FiscPrn = "A" Then
    grboxDrugo.Top -= 25
    grboxSelect.Top -= 35
   End If
   grboxFaktura.Top -= 20

  End If

  ' K and L relabel the second org unit as the giving unit and place the price group to the right
  ' of the form choice with a 5-pixel gap. Other modes label it as the receiving unit.
  If sFraKalk = "K" OrElse sFraKalk = "L" Then
   lblPrOrgEd.Text = resTek.GetStrRob("p-org_ed_dava")
   grboxKojaCena.Top = grboxSelect.Top
   grboxKojaCena.Left = grboxSelect.Left + grboxSelect.Width + 5
  Else
   lblPrOrgEd.Text = resTek.GetStrRob("p-org_ed_prim")
  End If

  txtPocDatum.Value = PrvDatumGod(Now)


  If TekParam.PrikNabCIzl = "D" Then
   chSoVredn.Visible = True
  Else
   chSoVredn.Visible = False
  End If

  ' Default copy counts come from TekParam: F3FriFri for F, and F3KalkKalk for both the document
  ' and label copies in K and L. Label numbering starts at 1.
  If sFraKalk = "F" Then
   txtBrKopii.Text = Konv.ObjVoStr(TekParam.F3FriFri)
   chGrpPoArt.Left += 15
   chGrpPoArt2.Left += 15
  ElseIf sFraKalk = "K" OrElse sFraKalk = "L" Then
   txtBrKopii.Text = Konv.ObjVoStr(TekParam.F3KalkKalk)
   txtBrKopiiEt.Text = Konv.ObjVoStr(TekParam.F3KalkKalk)
   txtPocRbr.Text = "1"
  ElseIf sFraKalk = "KD" Then
   ' KD cuts the extended option's caption to its first 8 characters and defaults to standard.
   optProsKD.Text = Mid(optProsKD.Text, 1, 8)
   optStandKD.Checked = True
  End If

  ' chSoVredn starts hidden. From here on, optIspr_CheckedChanged shows it only while optIspr is
  ' checked and clears it otherwise.
  chSoVredn.Visible = False

  chDetalna.Text = resTek.GetStrRob("p-detalno")
  If TekParam.KojaFirma.Trim = "CALNOREL" OrElse TekParam.ZemiStr("Dev_Kalk_Detal").Trim = "D" Then
   chDetalna.Checked = True
  End If
  'Proveruva dali fraerot sakaime da vnesuva vo ova pole
  If Zemi.OgraniciSamoNaOrgedIzv <> "" Then
   ' With a restricted org unit the field is filled and made read-only, so every print uses that
   ' unit.
   txtOrgEd.Text = Zemi.OgraniciSamoNaOrgedIzv
   txtOrgEd.ReadOnly = True
  End If

  ' The export group starts hidden. Its range starts on the first day of the current year, and
  ' chSite starts checked, which makes IzvrsiPrikaz pass no dates.
  grboxExpXLS.Top -= 150
  'Opseg na datumi
  txtDatFaktOd.Value = PrvDatumGod(Now)
  chSite.Text = resTek.GetStrRob("p-check")
  chSite.Checked = True
  grboxExpXLS.Visible = False
  chPecDat.Text = resTek.GetStrRob("p-prik_so")
  chPecDat.Top += 10

  lblPrikMarza.Visible = False

  ' The margin checkbox is pre-ticked unless PrikMarza_FaktTrgKng is N, but it stays hidden until
  ' chPLT is checked in mode F.
  If Marza_FaktTrg <> "N" Then
   chPrikMarza.Checked = True
  End If

  chPrikMarza.Visible = False
  chPrikMarza.Text = resTek.GetStrRob("p-prik_somarza")

  'ova e staveno za da ja zameni bojata da e ista so ostanat od maskata
  cmdOtvFiscDok.BackColor = Color.FromArgb(CType(247, Byte), CType(198, Byte), CType(198, Byte))

  ' The print-destination group grows by 20 pixels to hold optDraft under btnPrint. optDraft stays
  ' hidden until txtSifraDok_Validated finds a document type whose form code is S, M or K.
  grpKadePrikazi.Height += 20
  btnXLS.Top += 20
  grpKadePrikazi.Controls.Add(optDraft)
  optDraft.Top = btnPrint.Top + 15
  optDraft.Left = btnPrint.Left
  optDraft.Width = btnPrint.Width
  optDraft.Visible = False
  ' The draft option's caption names a printer. For two firm codes it is the Stampac entry of
  ' FaktPec.xml under PatekaKonfig, and otherwise it is Zemi.SmetkaPrn.
  If KojaFirma = "BULL" OrElse KojaFirma = "PIL" Then
   Avtom = New ZemiVirman
   optDraft.Text = Konv.ObjVoStr(Avtom.ZemiXMLOpst(PatekaKonfig, "FaktPec.xml", "Stampac")).Trim
  Else
   optDraft.Text = Zemi.SmetkaPrn
  End If

  'valuta se koristi samo od fakturata, vo druga forma go nema to mu pravi razlkika
  grboxValuta.Left = grboxKojaCena.Left + grboxKojaCena.Width + 10
  grboxValuta.Top = grboxKojaCena.Top
  optValuta.Checked = True

  chIdentifKart.Text = resTek.GetStrRob("p-identif_kart")
  chIdentifKart.Visible = False
  chPoIzbor.Text = resTek.GetStrRob("p-po_izbor")
  lblPoIzbor.Visible = False
  chPoIzbor.Visible = False
  lblArtEt.Visible = False
  txtArtEt.Visible = False
  lblImeArtEt.Visible = False
  lblDatumEt.Visible = False
  txtDatumEt.Visible = False
  lblKontrEt.Visible = False
  txtKontrEt.Visible = False

  ' The offer group sits to the right of grboxSelect and appears only while optPonuda is checked;
  ' price is its default.
  grboxPonuda.Top = grboxSelect.Top + 20
  grboxPonuda.Left = grboxSelect.Left + grboxSelect.Width + 10
  grboxPonuda.Visible = False
  optPrikCena.Checked = True

  lblMaloprodEd.SendToBack()

  chOtkBel.Visible = False
  chPrikKolic.Left += 20

  ' Mode L has no screen-output button.
  If sFraKalk = "L" Then btnEkran.Visible = False

  If sFraKalk = "F" Then grpKadePrikazi.Top += 10

  If TekParam.ItiDali = "D" Then
   chPrikNaslov.Left += 20
   chPrikNaslov.Checked = True
  End If

  ' In K the quantity-only option starts hidden, and chPriemnica_CheckedChanged shows it.
  If sFraKalk = "K" Then
   chPrikKolic.Visible = False
   lblPrikKolic.Visible = False
  End If
 End Sub
#End Region


 Protected Overrides Sub NaknPoPotv()
  Me.ActiveControl = txtOrgEd
 End Sub


 Protected Overrides Function TocnaVisina() As Integer
  Return ZgolemenaVisina(2.9)
 End Function


#Region "Pecatenje ceni"
 ''' <summary>
 ''' Adds three fixed entries, all with an empty code: blank, with tax and without tax. IzvrsiPrikaz
 ''' reads the row position, not the code, so the order matters.
 ''' </summary>
 Private Sub PopolniTrebCena()
  Dim Arr As New ArrayList
  lstTrebCena.Font = New System.Drawing.Font(TekProm.fontTekNum, 9)

  With Arr
   .Add(New ArrListBox(resTek.GetStrRob(""), ""))
   .Add(New ArrListBox(resTek.GetStrRob("mp-So_danok"), ""))
   .Add(New ArrListBox(resTek.GetStrRob("p-bez_danok"), ""))
  End With
  With lstTrebCena
   .DataSource = Arr
   .DisplayMember = "getIme"
   .ValueMember = "getKod"
  End With
 End Sub

#End Region

#Region " Intentori na foksni kliknuvanja "

 ''' <summary>
 ''' Reads the chosen options, works out the form type and the number range, then calls one routine
 ''' per document number. That routine is a fiscal receipt when chFisc is ticked, and otherwise a
 ''' report picked by mode and radio. Label printing by article and XLS export of invoices end the
 ''' method without entering the loop.
 ''' </summary>
 Protected Overrides Sub IzvrsiPrikaz()
  Dim J, BrKopii As Integer
  Dim bBroj As String
  Dim bIzgled As String = "X"

  Dim Proverka As Boolean = True

  Dim jaDaliKojaCena, KojaCena As KojaCena

  Dim Obrazec As TipObrazec
  Dim ObrazecPonuda As TipObrazec = TipObrazec.PonudaCena
  Dim Grupiraj As GrupirajPo


  Dim PovekeDok As Boolean
  Dim DaliDevCena As DaNe
  Dim kontrol As String
  Dim bBrojOd, bBrojDo As String

  Dim DaliZacuvajPrik As DaNe = DaNe.Da
  Dim PecEtik As PecEtik
  Dim opcTotal As DaNe
  Dim DaliCisten As DaNe = DaNe.Ne
  Dim MarzaCis As DaNe = DaNe.Da
  Dim JaPocetniRbr As Integer = 1


  Dim CenaPoPar As DaNe = DaNe.Ne
  Dim DaliRazdrDrugo As DaNe

  ' The copy count comes from txtBrKopii; output E forces it to 1 below.
  BrKopii = Konv.ObjVoInt(txtBrKopii.Text.Trim)
  jaDaliKojaCena = KojaCena.Osnovna
  KojaCena = KojaCena.Osnovna
  opcTotal = DaNe.Ne
  bBrojOd = ""
  bBrojDo = ""
  Grupiraj = GrupirajPo.PoNisto
  bBroj = ""
  kontrol = ""
  DaliDevCena = DaNe.Ne

  DaliRazdrDrugo = DaNe.Ne
  If bFakt_Stil = "D" Then
   DaliDevCena = UnvMater.PrasajDaliPoStilovi
  End If

  ' For modes that use the price list, the top visible row is selected and decides the layout.
  ' Index 1 gives D, index 2 gives N, and index 0 keeps X.
  If sFraKalk <> "D" AndAlso sFraKalk <> "OZ" AndAlso sFraKalk <> "KD" Then
   J = lstTrebCena.TopIndex
   lstTrebCena.SetSelected(J, True)

   If lstTrebCena.TopIndex = 1 Then
    bIzgled = "D"
   ElseIf lstTrebCena.TopIndex = 2 Then
    bIzgled = "N"
   End If
  End If

  If KadeIzv = "E" Then BrKopii = 1

  'Ako ne treba Avtomatsko se smeta do koj
  If txtBrDokDo.Text.Trim = "" Then
   J = 1
  Else
   ' J counts the numbers from txtBrDok to txtBrDokDo inclusive; for example, 100 to 104 gives 5.
   ' A blank upper bound means one document. An upper bound below the start gives J of 0 or less,
   ' so the loop runs zero times.
   J = Konv.TxtVoInt(txtBrDokDo.Text.Trim) - Konv.TxtVoInt(txtBrDok.Text.Trim) + 1
  End If

  'zatoa sto koga rabotime so paket promeni za fakt PovekeDok=true
  If J > 1 Then
   ' PovekeDok is True whenever the range holds more than one number, and it is passed to most
   ' report calls.
   PovekeDok = True
  Else
   PovekeDok = False
  End If

  ' Ranges of 50 or more documents need the user's confirmation; answering no leaves Proverka
  ' False.
  If J >= 50 Then
   ' Proverka gates the print loop below. When chFisc is ticked, the fiscal check further down
   ' runs only if the user confirmed.
   Proverka = Msg.Norrelor("p-brdok", DaNe.Ne)
  End If

  Dim TipDok As New BazaTipDok

  ' The document type is loaded only when a code is given. Its SamoNivel flag later sends printing
  ' to KalkNivelacija.
  If txtSifraDok.Text.Trim <> "" Then TipDok.Podigni(txtSifraDok.Text.Trim, PodigniOpcii.Postoecki)

  If sFraKalk = "F" Then
   ' Later checks override this default: optIspr picks delivery with or without values, optTreb
   ' picks request with or without quantities, and optTranspNal picks the outgoing transport
   ' order.
   Obrazec = TipObrazec.Faktura
   If optIspr.Checked = True Then
    If chSoVredn.Checked = True Then
     Obrazec = TipObrazec.IspratnicaSoVrednost
    Else
     Obrazec = TipObrazec.IspratnicaBezVrednost
    End If
   End If
   If optTreb.Checked = True Then
    If Not chPrikKolic.Checked Then
     Obrazec = TipObrazec.Trebuvanje
    ElseIf chPrikKolic.Checked = True Then
     Obrazec = TipObrazec.TrebuvanjeKolic
    End If
   End If
   If optTranspNal.Checked = True Then
    Obrazec = TipObrazec.TranspNal_Izlez
   End If
   If chMaloprodEd.Checked = True Then
    DaliRazdrDrugo = DaNe.Da
   End If
   ' Dates are passed only when chSite is cleared; otherwise bBrojOd and bBrojDo stay empty.
   If Not chSite.Checked Then
    bBrojOd = Konv.ObjVoStr(txtDatFaktOd.Value)
    bBrojDo = Konv.ObjVoStr(txtDatFaktDo.Value)
   End If

   ' bBroj is the upper number when one is given, else the start number. Only the XLS export uses
   ' this value, because the loop rewrites bBroj.
   If txtBrDokDo.Text.Trim = "" Then
    bBroj = txtBrDok.Text
   Else
    bBroj = txtBrDokDo.Text
   End If
  ElseIf sFraKalk = "OZ" Then
   Obrazec = TipObrazec.Odobrenie
  Else

   ' Other modes map the checked form radio. If none matches, Obrazec keeps its enum default.
   If chPLT.Checked = True Then
    Obrazec = TipObrazec.PLT
   ElseIf chPList.Checked = True Then
    Obrazec = TipObrazec.PList
   ElseIf chKalk.Checked = True Then
    Obrazec = TipObrazec.Kalkulacija
   ElseIf chPriemnica.Checked = True Then
    If Not chPrikKolic.Checked Then
     Obrazec = TipObrazec.Priemnica
    ElseIf chPrikKolic.Checked = True Then
     Obrazec = TipObrazec.PriemnicaKolic
    End If
   ElseIf optTranspNal.Checked = True Then
    Obrazec = TipObrazec.TranspNal_Vlez
   ElseIf chKalkKakoFakt.Checked = True Then
    Obrazec = TipObrazec.KalkKakoFakt
   End If
  End If

  ' Fiscal printing needs both an org unit and a document code, plus a document type whose
  ' DaliFisc is D or V. Otherwise a message is shown and Proverka blocks the loop.
  If chFisc.Checked = True Then
   If txtOrgEd.Text.Trim = "" OrElse txtSifraDok.Text.Trim = "" Then
    Msg.Por("MoraOrgEdISifDok")
    Proverka = False
   ElseIf Proverka Then
    Proverka = False
    Dim TipDokFisc As New BazaTipDok
    If TipDokFisc.Podigni(txtSifraDok.Text.Trim, PodigniOpcii.Postoecki) Then
     If TipDokFisc.DaliFisc = "D" OrElse TipDokFisc.DaliFisc = "V" Then
      Proverka = True
     End If
    End If
    If Not Proverka Then
     Msg.Por("FiscNeE")
    End If
   End If
  End If

  If optCenaNsl1.Checked = True Then jaDaliKojaCena = KojaCena.DogCena
  If optCenaNsl2.Checked = True Then KojaCena = KojaCena.MalCena
  If chDetalna.Checked = True Then opcTotal = DaNe.Da
  If optProsKD.Checked = True Then
   DaliZacuvajPrik = DaNe.Ne
  End If

  ' With chPecDat ticked, the chosen date is converted and passed to PecKonsDok as kontrol;
  ' otherwise kontrol stays empty.
  If chPecDat.Checked = True Then
   kontrol = Konv.DateTimeVoDat(txtDat.Value.ToString)
  End If

  If Not chPrikMarza.Checked Then MarzaCis = DaNe.Ne


  ' The draft option gives DaliCisten Da, the account option gives Nisto, and anything else leaves
  ' Ne.
  If optDraft.Checked = True Then DaliCisten = DaNe.Da
  If optSmetka.Checked = True Then DaliCisten = DaNe.Nisto
  If optDenari.Checked = True Then CenaPoPar = DaNe.Da

  If optPrikKolic.Checked = True Then
   ObrazecPonuda = TipObrazec.PonudaKolic
  ElseIf optPrikVredn.Checked = True Then
   ObrazecPonuda = TipObrazec.Ponuda
  End If

  If chGrpPoArt.Checked = True OrElse chGrpPoArt2.Checked = True Then
   Grupiraj = GrupirajPo.PoArtkl
  Else
   Grupiraj = GrupirajPo.PoNisto
  End If

  'Ako e izraboten artikl
  If chPoIzbor.Checked = True Then
   ' Needs an article code. It builds a control serial from the label date and control number,
   ' hands everything to PecEtik with the label copy count and starting ordinal, and prints no
   ' documents.
   If txtArtEt.Text = "" Then Exit Sub
   Dim KontrSer As String = ""
   BazaDokr.NapraviKontrSer(KontrSer, txtDatumEt.Value, txtKontrEt.Text.Trim, "D")
   PecEtik = New PecEtik(Me, txtArtEt.Text & "  " & lblImeArtEt.Text.Trim, "2" & txtArtEt.Text & KontrSer, Konv.ObjVoInt(txtBrKopiiEt.Text), Konv.ObjVoInt(txtPocRbr.Text))
   Exit Sub
  End If

  ' XLS output of the invoice form is one export call covering the whole range and filters,
  ' without the per-document loop.
  If KadeIzv = "XLS" AndAlso Obrazec = TipObrazec.Faktura Then
   IzvMater.AnalFakt("XLS", txtSifraDok.Text, txtOrgEd.Text, txtBrDok.Text, bBroj, bBrojOd, bBrojDo, txtKomint.Text)
  Else
   If Proverka Then
    For K As Integer = 0 To J - 1
     ' Each pass prints the start number plus K; for example, start 100 with J of 3 gives 100, 101
     ' and 102.
     bBroj = Convert.ToString(Konv.TxtVoInt(txtBrDok.Text.Trim) + K)
     If chFisc.Checked = True Then
      ' An active fiscal driver gets an extra True argument. For Kosovo the document's items are
      ' loaded through BazaDokr and sent to FiskKS, and all other cases use the plain FiscSmetka
      ' call.
      If FiskDriv.AktivenDriv Then
       IzvFiscGeneralen.FiscSmetka(txtOrgEd.Text, txtSifraDok.Text, bBroj, False, True)
      ElseIf TekParam.DrzavaE = RegSet.Drzavi.Kosovo Then
       Dim Stavkite As Stavr()
       Dim MapT As New BazaDokr
       With MapT
        .Sifra_oe = txtOrgEd.Text
        .Sifra_dok = txtSifraDok.Text
        .Broj_dok = bBroj
        Stavkite = .Stavki
       End With

       FiskKS.PecatiEdenDok(Konv.ObjVoInt(txtOrgEd.Text), Konv.ObjVoInt(txtSifraDok.Text), Konv.ObjVoInt(bBroj), Stavkite)
      Else
       IzvFiscGeneralen.FiscSmetka(txtOrgEd.Text, txtSifraDok.Text, bBroj, False)
      End If
     ElseIf sFraKalk = "D" Then
      If KadeIzv = "G" Then
       IzvMater.DevKalkGrid("G", txtOrgEd.Text, txtSifraDok.Text, bBroj)
      Else
       IzvMater.DeviznaKalkulacija(KadeIzv, txtOrgEd.Text, txtSifraDok.Text, bBroj, jaDaliKojaCena, KojaCena, opcTotal, DaliDevCena)
      End If
     ElseIf sFraKalk = "KD" Then
      IzvMater.PecKonsDok(KadeIzv, txtOrgEd.Text, bBroj, TipObrazec.Faktura, PovekeDok, 1, txtSifraDok.Text, DaliZacuvajPrik, kontrol, CenaPoPar)
     Else
      ' With DaliLupa N, mode F makes one pass and passes the copy count as the starting ordinal;
      ' for example, 3 copies gives a single pass with JaPocetniRbr 3. Purchase-price delivery
      ' keeps the full copy loop.
      If sFraKalk = "F" AndAlso Not optIsprNab.Checked AndAlso DaliLupa = "N" Then
       BrKopii = 1
       JaPocetniRbr = Konv.ObjVoInt(txtBrKopii.Text)
      End If
      ' Inside the copy loop the first matching option wins, in this order: PLT (F only), the
      ' special delivery case, purchase-price delivery, level-only document type, transport,
      ' offer, purchase note, waybill, the remaining options, and finally the default invoice or
      ' calculation.
      For I As Integer = 0 To BrKopii - 1
       If sFraKalk <> "OZ" Then
        If sFraKalk = "F" AndAlso chPLT.Checked = True Then
         IzvMater.PLT2(KadeIzv, txtOrgEd.Text, txtSifraDok.Text, bBroj, txtPrOrgEd.Text.Trim, TipObrazec.PLT, PovekeDok, JaPocetniRbr, jaDaliKojaCena, KojaCena, bIzgled, MarzaCis, DaliDevCena)
        Else
         ' For this CijaFakt value, delivery notes with document code 11 or 4 print a purchase
         ' note instead and move on to the next copy.
         If sFraKalk = "F" AndAlso optIspr.Checked AndAlso CijaFakt = "DRALAZO" Then
          If txtSifraDok.Text = "11" OrElse txtSifraDok.Text = "4" Then
           IzvOtkup.OtkupnaBeleska(KadeIzv, Konv.ObjVoInt(txtOrgEd.Text), Konv.ObjVoInt(txtSifraDok.Text), Konv.ObjVoInt(bBroj))
           Continue For
          End If
         End If

         If optIsprNab.Checked Then
          IzvMater.IspNabCeni(KadeIzv, txtOrgEd.Text, txtSifraDok.Text, bBroj, txtPrOrgEd.Text.Trim, Obrazec, PovekeDok, DaliCisten, DaliDevCena)
         ElseIf TipDok.SamoNivel = "D" Then
          IzvEdnost.KalkNivelacija(KadeIzv, txtOrgEd.Text, txtSifraDok.Text, bBroj)

         ElseIf optTranspNal.Checked = True Then
          'Transportniot nalog
          IzvMater.TranspNalog(KadeIzv, txtOrgEd.Text, txtSifraDok.Text, bBroj, txtPrOrgEd.Text.Trim, Obrazec, PovekeDok, DaliCisten, JaPocetniRbr, jaDaliKojaCena, KojaCena, bIzgled, DaliRazdrDrugo, DaNe.Da)

         ElseIf optPonuda.Checked = True Then
          IzvMater.FakturaPonuda(KadeIzv, txtOrgEd.Text, txtSifraDok.Text, bBroj, ObrazecPonuda, PovekeDok, JaPocetniRbr, DaliRazdrDrugo, DaNe.Da)

         ElseIf chOtkBel.Checked = True Then
          IzvOtkup.OtkupnaBeleska(KadeIzv, Konv.ObjVoInt(txtOrgEd.Text), Konv.ObjVoInt(txtSifraDok.Text), Konv.ObjVoInt(bBroj))

         ElseIf optTovList.Checked = True Then
          IzvMater.TovarenList(KadeIzv, txtOrgEd.Text, txtSifraDok.Text, bBroj, txtPrOrgEd.Text.Trim, PovekeDok, JaPocetniRbr, DaliRazdrDrugo, DaNe.Da)

         ElseIf optDokPelveLin.Checked = True Then
          IzvMater.DokPelveLin(KadeIzv, txtOrgEd.Text, txtSifraDok.Text, bBroj, PovekeDok)

         ElseIf optKomDokHrana.Checked = True Then
          IzvMater.KomercDokHrana(KadeIzv, txtOrgEd.Text, txtSifraDok.Text, bBroj, PovekeDok, JaPocetniRbr)

         ElseIf optPackListITI.Checked = True Then
          Dim DaliPrikNas As String = "N"
          If chPrikNaslov.Checked Then DaliPrikNas = "D"
          IzvMater.PecPakingListaITI(KadeIzv, txtOrgEd.Text, txtSifraDok.Text, bBroj, DaliPrikNas)

         ElseIf chIdentifKart.Checked = True Then
          IzvMater.PecIdentifKart(KadeIzv, txtOrgEd.Text, txtSifraDok.Text, bBroj, TipObrazec.Faktura, PovekeDok, Konv.ObjVoInt(txtBrKopii.Text), "")
         Else
          ' GrpGrpBy is assigned on IzvMater as shared state just before FakturaKalkulacija is
          ' called.
          IzvMater.GrpGrpBy = Grupiraj
          IzvMater.FakturaKalkulacija(KadeIzv, txtOrgEd.Text, txtSifraDok.Text, bBroj, txtPrOrgEd.Text.Trim, Obrazec, PovekeDok, DaliCisten, JaPocetniRbr, jaDaliKojaCena, KojaCena, bIzgled, DaliRazdrDrugo, DaNe.Da, DaliDevCena)
         End If
        End If
       Else
        IzvMater.Odobrenie(KadeIzv, txtOrgEd.Text, txtSifraDok.Text, bBroj, TipObrazec.Odobrenie, PovekeDok, 1)
       End If
      Next
     End If
     ' SakaPrekin is checked only after a document's copies are done, so an interruption stops
     ' before the next number.
     If SakaPrekin() Then Exit For
    Next
   End If
  End If
 End Sub

#End Region

#Region " Eventi na fraerot "
 ' Prati prasanje oslobodeni od fiskalna smetka
 Private Sub cmdKontrolenIzvestaj_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdKontrolenIzvestaj.Click
  ' Each fiscal button is disabled while its IzvFiscPrn call runs and re-enabled afterwards, so it
  ' cannot be clicked again during the call.
  cmdKontrolenIzvestaj.Enabled = False
  IzvFiscPrn.KontrolenIzvestaj()
  cmdKontrolenIzvestaj.Enabled = True
 End Sub

 Private Sub cmdNuliraj_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdNuliraj.Click
  cmdNuliraj.Enabled = False
  IzvFiscPrn.Nuliranje()
  cmdNuliraj.Enabled = True
 End Sub

 Private Sub cmdPerIzvSkraten_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdPerIzvSkraten.Click
  cmdPerIzvSkraten.Enabled = False
  ' Periodic reports cover txtPocDatum, which defaults to the first day of the year, through
  ' txtKrDatum.
  IzvFiscPrn.Skraten(txtPocDatum.Value, txtKrDatum.Value)
  cmdPerIzvSkraten.Enabled = True
 End Sub

 Private Sub cmdPerIzvDetalen_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdPerIzvDetalen.Click
  cmdPerIzvDetalen.Enabled = False
  IzvFiscPrn.Detalen(txtPocDatum.Value, txtKrDatum.Value)
  cmdPerIzvDetalen.Enabled = True
 End Sub

 Private Sub cmdPerIzvEkran_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdPerIzvEkran.Click
  cmdPerIzvEkran.Enabled = False

  Dim ProdA, ProdB, Smetki, stornoA, stornoB As Single

  ' The five values passed in are shown in txtPoraka after the call, one per line.
  IzvFiscPrn.Ekranski(txtPocDatum.Value, txtKrDatum.Value, ProdA, ProdB, stornoA, stornoB, Smetki)

  cmdPerIzvEkran.Enabled = True
  txtPoraka.Text = "Promet A:" & ProdA.ToString & vbNewLine & "Promet B:" & ProdB.ToString & vbNewLine &
    "Storno A:" & stornoA.ToString & vbNewLine & "Storno B:" & stornoB.ToString & vbNewLine &
    "Smetki  :" & Smetki.ToString
 End Sub

 Private Sub cmdDijagnostika_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdDijagnostika.Click
  cmdDijagnostika.Enabled = False
  Dim DigionostikaKomande As String
  ' The text left in DigionostikaKomande after the call is copied into txtPoraka.
  IzvFiscPrn.DijagnostikaEkran(DigionostikaKomande)
  cmdDijagnostika.Enabled = True
  txtPoraka.Text = DigionostikaKomande
 End Sub


 'Datum/Vreme
 Private Sub cmdDatVre_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdDatVre.Click

  ' Reads the printer's clock first; if that fails, nothing is changed. Otherwise the user edits
  ' the date and time, both starting from the printer's value, and the message reports whether
  ' setting them succeeded.
  cmdDatVre.Enabled = False
  Dim bDatum, bVreme As Date

  'Ako ne postoi ili greska vo povikuvanje na funkcija
  If Not IzvFiscPrn.ZemiDatumVreme(bDatum) Then
   Msg.Por("NeVreme")
  Else
   bVreme = bDatum
   If Izbor.Opcii("dat-vre-fisc", "tek-datum-prn", bDatum, "tek-vreme-prn", bVreme) Then
    If IzvFiscPrn.SetirajDatumVreme(bDatum, bVreme) Then
     Msg.Por("DatVrePost")
    Else
     Msg.Por("DatVreNePost")
    End If
   End If
  End If
  cmdDatVre.Enabled = True
 End Sub

 'Brojki
 Private Sub cmdIzvPoBrSmetkaSkraten_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdIzvPoBrSmetkaSkraten.Click
  cmdIzvPoBrSmetkaSkraten.Enabled = False
  ' Receipt-number reports take their from/to range from txtSmOd and txtSmDo.
  IzvFiscPrn.FinIzvSmSkr(Konv.TxtVoInt(txtSmOd.Text), Konv.TxtVoInt(txtSmDo.Text))
  cmdIzvPoBrSmetkaSkraten.Enabled = True
 End Sub

 Private Sub cmdIzvPoBrSmetka_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdIzvPoBrSmetka.Click
  cmdIzvPoBrSmetka.Enabled = False
  IzvFiscPrn.FinIzvSmDet(Konv.TxtVoInt(txtSmOd.Text), Konv.TxtVoInt(txtSmDo.Text))
  cmdIzvPoBrSmetka.Enabled = True
 End Sub

 'Opcii za vnesuvanje na pari
 Private Sub cmdVnesiPari_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdVnesiPari.Click
  cmdVnesiPari.Enabled = False
  ' The amount is passed as typed, only trimmed.
  IzvFiscPrn.VnesiPari(txtPariVnes.Text.Trim)
  cmdVnesiPari.Enabled = True
 End Sub

 'Fakura
 Private Sub optIspr_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles optIspr.CheckedChanged
  ' chSoVredn is cleared whenever it is hidden, so a stale tick cannot select the with-values
  ' delivery form.
  If optIspr.Checked = True Then
   chSoVredn.Visible = True
  Else
   chSoVredn.Checked = False
   chSoVredn.Visible = False
  End If
 End Sub

 Private Sub optTreb_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles optTreb.CheckedChanged
  Dim OdVare As Boolean = True
  ' The price list is shown only for the request form, and leaving the request form also clears
  ' chPrikKolic.
  If optTreb.Checked = OdVare Then
   lblTrebCena.Visible = True
   lstTrebCena.Visible = True
   If KojaFirma = "CALNOREL" OrElse KojaFirma = "DORBEVEX" Then
    lstTrebCena.TopIndex = 2 'Samo cenakom
   End If
  Else
   lblTrebCena.Visible = False
   lstTrebCena.Visible = False
   chPrikKolic.Checked = False
  End If
 End Sub

 'Priemnica
 Private Sub chPriemnica_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chPriemnica.CheckedChanged
  Dim OdVara As Boolean = True
  ' For the receipt form, the price list and the quantity-only option are shown together. Leaving
  ' the receipt form hides both and clears the option.
  If chPriemnica.Checked = OdVara Then
   lblTrebCena.Visible = True
   lstTrebCena.Visible = True
   chPrikKolic.Visible = True
   lblPrikKolic.Visible = True
   If KojaFirma = "CALNOREL" OrElse KojaFirma = "DORBEVEX" Then
    lstTrebCena.TopIndex = 2 'Samo cenakom
   End If
  Else
   lblTrebCena.Visible = False
   lstTrebCena.Visible = False
   chPrikKolic.Visible = False
   lblPrikKolic.Visible = False
   chPrikKolic.Checked = False
  End If
 End Sub

 'Faktura
 Private Sub optFaktura_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles optFaktura.CheckedChanged
  Dim j As Boolean = True
  ' Selecting the invoice re-runs the document-code check to decide on optDraft. Leaving it clears
  ' the client, hides the export group and, if draft was chosen, switches back to btnPrint before
  ' hiding optDraft.
  If optFaktura.Checked = j Then
   txtSifraDok_Validated(sender, e)
  Else
   txtKomint.Text = ""
   grboxExpXLS.Visible = False
   If optDraft.Checked = j Then
    btnPrint.Checked = True
   End If
   optDraft.Visible = False
  End If
 End Sub

 Private Sub txtDatFaktOd_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtDatFaktOd.ValueChanged, txtDatFaktDo.ValueChanged
  ' Changing either date clears chSite, so IzvrsiPrikaz then passes the dates.
  chSite.CheckState = CheckState.Unchecked
 End Sub

 Private Sub cmdZatvFiscSm_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdZatvFiscSm.Click
  cmdZatvFiscSm.Enabled = False
  ' True and False select the two closing variants of ZatvoriSmetka; a False result shows an error
  ' box.
  If Not IzvFiscPrn.ZatvoriSmetka(True) Then
   MessageBox.Show("Greska pri zatvoranje")
  End If
  cmdZatvFiscSm.Enabled = True
 End Sub
 Private Sub cmdZatvFiscStSm_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdZatvFiscStSm.Click
  cmdZatvFiscStSm.Enabled = False
  If Not IzvFiscPrn.ZatvoriSmetka(False) Then
   MessageBox.Show("Greska pri zatvoranje")
  End If
  cmdZatvFiscStSm.Enabled = True
 End Sub

 Private Sub chPLT_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chPLT.CheckedChanged
  Dim OdVara As Boolean = True
  ' In F, chPLT shows the margin checkbox and re-ticks it unless the setting is N. In other modes
  ' it re-runs the document-code check.
  If sFraKalk = "F" Then
   If chPLT.Checked = OdVara Then
    lblPrikMarza.Visible = True
    chPrikMarza.Visible = True
    If Marza_FaktTrg <> "N" Then
     chPrikMarza.Checked = True
    End If
   Else
    lblPrikMarza.Visible = False
    chPrikMarza.Checked = False
    chPrikMarza.Visible = False
   End If
  Else
   txtSifraDok_Validated(sender, e)
  End If
 End Sub

 ' Prati prasanje oslobodeni od fiskalna smetka
 Private Sub cmdOtvFiscDok_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOtvFiscDok.Click
  Dim OdVar As Boolean = True
  Dim bProver As Boolean
  ' Opens a fiscal document for the start number only, not the whole range.
  bProver = IzvMater.OtvFiscDok(txtOrgEd.Text, txtSifraDok.Text, txtBrDok.Text)
  If bProver = OdVar Then
   Msg.Por("OslDokUspeh")
  Else
   Msg.Por("OslDokNeUspeh")
  End If
 End Sub

 Private Sub txtSifraDok_Validated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtSifraDok.Validated
  Dim OdVara As Boolean = True
  ' AndAlso binds tighter than OrElse, so the check runs when a code is given and either
  ' optFaktura or chPLT is checked. Form codes S, M and K reveal optDraft and move a print
  ' selection to it. Every other outcome hides optDraft and moves a draft selection back to print.
  If txtSifraDok.Text <> "" AndAlso optFaktura.Checked = OdVara OrElse txtSifraDok.Text <> "" AndAlso chPLT.Checked = OdVara Then
   Dim BazaTipDok As New BazaTipDok
   If BazaTipDok.Podigni(txtSifraDok.Text.Trim, PodigniOpcii.Postoecki) Then
    If BazaTipDok.Obrazec = "S" OrElse BazaTipDok.Obrazec = "M" OrElse BazaTipDok.Obrazec = "K" Then
     optDraft.Visible = True
     If btnPrint.Checked = OdVara Then
      optDraft.Checked = True
     End If
    Else
     If optDraft.Checked = OdVara Then
      btnPrint.Checked = True
     End If
     optDraft.Visible = False
    End If
   Else
    If optDraft.Checked = OdVara Then
     btnPrint.Checked = True
    End If
    optDraft.Visible = False
   End If
  Else
   If optDraft.Checked = OdVara Then
    btnPrint.Checked = True
   End If
   optDraft.Visible = False
  End If
  ' In K with this CijaFakt value, document code 8 reveals chOtkBel. Any other code hides it and,
  ' if it was chosen, restores the default form from KojaKalk.
  If sFraKalk = "K" AndAlso CijaFakt = "DRALAZO" Then
   If txtSifraDok.Text = "8" Then
    chOtkBel.Visible = True
   Else
    If chOtkBel.Checked = OdVara Then
     If bKojaKalk = "PLT" Then
      chPLT.Checked = True
     ElseIf bKojaKalk = "KAL" Then
      chKalk.Checked = True
     ElseIf bKojaKalk = "PRI" Then
      chPriemnica.Checked = True
     Else
      chPList.Checked = True
     End If
    End If
    chOtkBel.Visible = False
   End If
  End If
 End Sub

 Private Sub txtBrDok_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtBrDok.KeyDown
  ' F12 fills the number from PreglBrDok, but only once both the org unit and the document code
  ' are set.
  If e.KeyCode = Keys.F12 Then
   If txtOrgEd.Text.Trim <> "" AndAlso txtSifraDok.Text.Trim <> "" Then
    txtBrDok.Text = PreglBrDok(txtOrgEd.Text, txtSifraDok.Text)
   End If
  End If
 End Sub

 Private Sub txtBrDokDo_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtBrDokDo.KeyDown
  If e.KeyCode = Keys.F12 Then
   If txtOrgEd.Text.Trim <> "" AndAlso txtSifraDok.Text.Trim <> "" Then
    txtBrDokDo.Text = PreglBrDok(txtOrgEd.Text, txtSifraDok.Text)
   End If
  End If
 End Sub

 Private Sub txtOrgEd_Validated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtOrgEd.Validated
  Dim BazaOrgEd As BazaOrgEd
  ' The label fields appear only in K or L, when the org unit loads and has DaliRokKontr set to D.
  ' If the unit does not load, they are left as they were; in every other case they are hidden and
  ' both label checkboxes are cleared.
  If txtOrgEd.Text <> "" AndAlso (sFraKalk = "K" OrElse sFraKalk = "L") Then
   BazaOrgEd = New BazaOrgEd
   If BazaOrgEd.Podigni(txtOrgEd.Text, PodigniOpcii.Postoecki) Then
    If BazaOrgEd.DaliRokKontr = "D" Then
     chIdentifKart.Visible = True
     lblPoIzbor.Visible = True
     chPoIzbor.Visible = True
     lblArtEt.Visible = True
     txtArtEt.Visible = True
     lblImeArtEt.Visible = True
     lblDatumEt.Visible = True
     txtDatumEt.Visible = True
     lblKontrEt.Visible = True
     txtKontrEt.Visible = True
    Else
     chIdentifKart.Checked = False
     chIdentifKart.Visible = False
     chPoIzbor.Checked = False
     lblPoIzbor.Visible = False
     chPoIzbor.Visible = False
     lblArtEt.Visible = False
     txtArtEt.Visible = False
     lblImeArtEt.Visible = False
     lblDatumEt.Visible = False
     txtDatumEt.Visible = False
     lblKontrEt.Visible = False
     txtKontrEt.Visible = False
    End If
   End If
  Else
   chIdentifKart.Checked = False
   chIdentifKart.Visible = False
   chPoIzbor.Checked = False
   lblPoIzbor.Visible = False
   chPoIzbor.Visible = False
   lblArtEt.Visible = False
   txtArtEt.Visible = False
   lblImeArtEt.Visible = False
   lblDatumEt.Visible = False
   txtDatumEt.Visible = False
   lblKontrEt.Visible = False
   txtKontrEt.Visible = False
  End If
 End Sub

 Private Sub chIdentifKart_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chIdentifKart.CheckedChanged
  Dim OdVara As Boolean = True
  ' chIdentifKart and chPoIzbor exclude each other: checking one clears the other.
  If chIdentifKart.Checked = OdVara Then
   chPoIzbor.Checked = False
  End If
 End Sub

 Private Sub chPoIzbor_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chPoIzbor.CheckedChanged
  Dim OdVara As Boolean = True
  If chPoIzbor.Checked = OdVara Then
   chIdentifKart.Checked = False
  End If
 End Sub
 Private Sub optPonuda_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles optPonuda.CheckedChanged
  grboxPonuda.Visible = optPonuda.Checked
 End Sub

 'Paket promeni
 Private Sub optDokPelveLin_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles optDokPelveLin.CheckedChanged

  ' The second org unit field is hidden while this document option is chosen.
  lblPrOrgEd.Visible = Not optDokPelveLin.Checked
  txtPrOrgEd.Visible = Not optDokPelveLin.Checked
  lblPrImeOrgEd.Visible = Not optDokPelveLin.Checked

 End Sub

 Private Sub chPrikKolic_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chPrikKolic.CheckedChanged
  Dim OdVara As Boolean = True
  ' Quantity-only printing hides the price list, and unchecking it shows the list again whatever
  ' form is selected.
  If chPrikKolic.Checked = OdVara Then
   lblTrebCena.Visible = False
   lstTrebCena.Visible = False
  Else
   lblTrebCena.Visible = True
   lstTrebCena.Visible = True
  End If
 End Sub
#End Region

 ''' <summary>
 ''' Mode letter read by layout, defaults and printing; it must be set before the screen is drawn.
 ''' </summary>
 Public Property FraKalk() As String
  Get
   Return sFraKalk
  End Get
  Set(ByVal Value As String)
   sFraKalk = Value
  End Set
 End Property

 Protected Overrides Function DefMeniLevo() As String()
  ' Six left-menu keys, the first of them empty.
  Return {"", "a-pregart", "a-pregkomint", "a-kartart", "a-kartkup", "a-analmatdok"}
 End Function

End Class

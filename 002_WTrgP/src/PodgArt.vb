''' <summary>
''' Builds and runs a parameter form for article reports in three variants, chosen through KojIzv.
''' "Pregl" calls IzvMatic.SifArt or IzvMatic.SifArtHier, while "Dekl" and "Etik" construct a
''' PecEtik. The constructor creates every control, NacrtajEkran lays out only those that the
''' variant and the TekParam settings call for, and DrugoLoad fills the lists and sets texts and
''' defaults. IzvrsiPrikaz then reads the controls, turns checkbox pairs and radio choices into
''' codes, and passes them on. DaliAvto carries state across these steps: the layout sets it, a
''' dynamic column or grouping choice clears it, and the end of IzvrsiPrikaz restores it.
''' </summary>
Public Class PodgArt

    ''' <summary>
    ''' Several code fields built in the constructor share this provider. NacrtajEkran binds it to
    ''' the form as its ContainerControl before any field is laid out.
    ''' </summary>
    Private GreskaProv As New ErrorProvider
    Private KojaFirma As String = TekParam.KojaFirma.Trim()
    ''' <summary>
    ''' When this setting is "D", NacrtajEkran adds the prefix checkbox and the digit-count field,
    ''' and txtPodg_Validated may tick the checkbox on its own.
    ''' </summary>
    Private PocnuvaSo As String = TekParam.ZemiStr("PodgPocnuvaSo")
    Dim ProcitajKonfig As New Zemi
    ''' <summary>
    ''' When this equals "WRG", DrugoLoad puts "1" in the division field and disables it.
    ''' </summary>
    Dim MeniPC As String = Zemi.MeniOznPC
    ''' <summary>
    ''' Sets how many lstDrugo combos the "Pregl" layout shows. For example, 3 shows lstDrugo1 to
    ''' lstDrugo3. With 0, none appear unless ItiDali is "D", which adds the first five.
    ''' </summary>
    Dim PodelbiPodgArt As Integer = TekParam.ZemiInt("PodelbiPodgArt")

    Shared sItem() As String
    ''' <summary>
    ''' Becomes Da only in the SifAvtoDel layout. IzvrsiPrikaz clears it when dynamic columns,
    ''' grouping or the standard radio are chosen, passes it to the report call, and then restores
    ''' it.
    ''' </summary>
    Dim DaliAvto As DaNe = DaNe.Ne
    Dim sKojIzv As String

    ''' <summary>
    ''' NacrtajEkran and IzvrsiPrikaz compare this value with "Pregl", "Dekl" and "Etik", so it must
    ''' be set before they run. If it is left unset, the backing string is Nothing, which VB
    ''' compares as empty. No variant branch then matches, the printer label is still added, and
    ''' IzvrsiPrikaz starts neither a report nor a PecEtik.
    ''' </summary>
    Property KojIzv() As String
        Get
            Return sKojIzv
        End Get
        Set(ByVal Value As String)
            sKojIzv = Value
        End Set
    End Property

    ''' <summary>
    ''' The value "S" selects the first of the four txtVoPDA captions in NacrtajEkran, ahead of the
    ''' AptFondIntegr and Talija cases.
    ''' </summary>
    Dim bPrikPDA As String = TekParam.ZemiStr("PrikPDA")
    Dim bDodCeni456 As String = TekParam.ZemiStr("DodCeni456")

    ''' <summary>
    ''' Every control is created here whatever the variant, because DrugoLoad and IzvrsiPrikaz
    ''' reference all of them, including those that NacrtajEkran never lays out. Each TugaSifra
    ''' receives a table name, a width and the label that shows the looked-up name. The fields given
    ''' GreskaProv share the form's provider; the others get Nothing.
    ''' </summary>
    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)

        lblKomint = New Label
        lblImeKomint = New Label
        Me.txtKomint = New TugaSifra("Komint", 6, lblImeKomint, Me.GreskaProv)
        Me.lblPodr = New Label
        lstPodr = New OpstListBox
        lblArt = New Label
        lblImeArt = New Label
        Me.txtArtOd = New TugaSifra("KatArt", 6, lblImeArt, Nothing)
        lblArtDo = New Label
        lblImeArtDo = New Label
        Me.txtArtDo = New TugaSifra("KatArt", 6, lblImeArtDo, Nothing)
        lblKom = New Label
        lblImeKom = New Label
        Me.txtKom = New TugaSifra("Komint", 6, lblImeKom, True, Nothing)
        lblGr = New Label
        lblImeGr = New Label
        Me.txtGr = New TugaSifra("Grupi", 3, lblImeGr, Nothing)
        lblPodg = New Label
        lblImePodg = New Label
        Me.txtPodg = New TugaSifra("Podgrupi", 6, lblImePodg, Nothing)
        lblBrands = New Label
        lblImeBrand = New Label
        Me.txtBrandOd = New TugaSifra("DrgPodel", 4, lblImeBrand, Nothing, True)
        lblImeTar = New Label
        lblTar = New Label
        Me.txtTar = New TugaSifra("Tarifi", 3, lblImeTar, Nothing, True)
        lblLok = New Label
        Me.txtLok = New OpstTextBox
        Me.lblItems = New Label
        Me.lstItems = New OpstChkListBox
        Me.lblGroupBy = New Label
        Me.lstGroupBy = New OpstChkListBox
        Me.optDefault = New OpstRadioButton
        Me.optGrPodg = New OpstRadioButton
        Me.optProPodg = New OpstRadioButton
        Me.optBrandPodg = New OpstRadioButton
        grboxAvtoDel = New GroupBox
        lblPrikCena = New Label
        Me.chPrikCena = New OpstCheckBox
        lblPrikHier = New Label
        Me.chPrikHier = New OpstCheckBox
        lblPrikStrIme = New Label
        Me.chPrikStrIme = New OpstCheckBox
        lblPrikBarKod = New Label
        Me.chPrikBarKod = New OpstCheckBox
        lblPrikSiteBarKod = New Label
        Me.chPrikSiteBarKod = New OpstCheckBox
        lblPrikSlika = New Label
        Me.chPrikSlika = New OpstCheckBox
        lblDatDodOd = New Label
        lblDatDodDo = New Label
        Me.txtDatDodOd = New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
        Me.txtDatDodDo = New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
        chSite = New OpstCheckBox
        lblch = New Label
        lblDatIzmOd = New Label
        lblDatIzmDo = New Label
        Me.txtDatIzmOd = New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
        Me.txtDatIzmDo = New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
        chSite1 = New OpstCheckBox
        lblch1 = New Label
        lblKolkuMesta = New Label
        ' DrugoLoad sets the default "6". IzvrsiPrikaz passes this text as iznosPoBaraLenost only
        ' when chPocnuvaSo is checked; otherwise it passes its own "6".
        Me.txtKolkuMesta = New StrTextBox(1, "23456", False, GreskaProv)
        lblOpisKolkuMesta = New Label
        lblPocnuvaSo = New Label
        Me.chPocnuvaSo = New OpstCheckBox
        lblArtStr = New Label
        Me.chArtStr = New OpstCheckBox
        grboxPodr = New GroupBox
        grboxDatumi = New GroupBox
        grboxDesno = New GroupBox
        grboxDrFiltri = New GroupBox
        lblBrEtik = New Label
        ' DrugoLoad puts "1" here, and IzvrsiPrikaz converts the text with CInt into the label
        ' count passed to PecEtik.
        Me.txtBrEtik = New NumTextBox("+0")
        lblOrgEd = New Label
        lblImeOrgEd = New Label
        Me.txtOrgEd = New TugaSifra("OrgEd", 6, lblImeOrgEd, GreskaProv)
        lblSifraDok = New Label
        lblImeDok = New Label
        Me.txtSifraDok = New TugaSifra("TipDok", 6, lblImeDok, GreskaProv)
        lblBrDok = New Label
        Me.txtBrDok = New NumTextBox(NumTextBox.FormatirackiOpcii.NulaKakoBlank)
        lblKolicPoDok = New Label
        Me.chKolicPoDok = New OpstCheckBox
        lblDodStampac = New Label
        lblStampac = New Label
        Me.optPoDok = New OpstRadioButton
        Me.optPoKatArt = New OpstRadioButton
        grboxDob = New GroupBox
        grboxPoDok = New GroupBox
        lblDivizija = New Label
        lblImeDivizija = New Label
        txtDivizija = New TugaSifra("Divizii", 4, lblImeDivizija, GreskaProv)
        lblSifHier = New Label
        ' The trimmed SelektiranaSifra of this combo, and of each lstDrugo combo below, is passed
        ' to the IzvMatic calls in the "Pregl" variant.
        Me.lstSifHier = New OpstTugaComboBox("KatHier", True, OpstSifrovnik.KakovSifrovnikString.SifraPaIme, False)

        lblAktArt = New Label
        lblDodAktart = New Label
        txtAktArt = New StrTextBox(1, "DN ", False, GreskaProv)
        grboxKojaCena = New GroupBox
        grboxKojaCenaZ = New GroupBox
        ' The two radio sets mirror each other. The plain set decides KojaCenaP and the set ending
        ' in Z decides KojaCenaZ in IzvrsiPrikaz.
        Me.rbKatal = New OpstRadioButton
        Me.rbNPSCena = New OpstRadioButton
        Me.rbCenaNsl1 = New OpstRadioButton
        Me.rbCenaNsl2 = New OpstRadioButton
        Me.rbCenaNsl3 = New OpstRadioButton
        Me.rbCenaSpe = New OpstRadioButton
        Me.rbCenaKasa = New OpstRadioButton
        Me.rbKatalZ = New OpstRadioButton
        Me.rbNPSCenaZ = New OpstRadioButton
        Me.rbCenaNsl1Z = New OpstRadioButton
        Me.rbCenaNsl2Z = New OpstRadioButton
        Me.rbCenaNsl3Z = New OpstRadioButton
        Me.rbCenaSpeZ = New OpstRadioButton
        Me.rbCenaKasaZ = New OpstRadioButton
        lblVoPDA = New Label
        txtVoPDA = New StrTextBox(1, "", True, Nothing)
        lblOpisVoPDA = New Label
        lblPodel1 = New Label
        lblPodel2 = New Label
        lblPodel3 = New Label
        lblPodel4 = New Label
        lblPodel5 = New Label
        lblPodel6 = New Label
        lblPodel7 = New Label
        Me.lstDrugo1 = New OpstTugaComboBox("Drugo1", False, OpstSifrovnik.KakovSifrovnikString.SamoIme, False)
        Me.lstDrugo2 = New OpstTugaComboBox("Drugo2", True, OpstSifrovnik.KakovSifrovnikString.SamoIme, False)
        Me.lstDrugo3 = New OpstTugaComboBox("Drugo3", False, OpstSifrovnik.KakovSifrovnikString.SamoIme, False)
        Me.lstDrugo4 = New OpstTugaComboBox("Drugo4", True, OpstSifrovnik.KakovSifrovnikString.SamoIme, False)
        Me.lstDrugo5 = New OpstTugaComboBox("Drugo5", True, OpstSifrovnik.KakovSifrovnikString.SamoIme, False)
        Me.lstDrugo6 = New OpstTugaComboBox("Drugo6", True, OpstSifrovnik.KakovSifrovnikString.SamoIme, False)
        Me.lstDrugo7 = New OpstTugaComboBox("Drugo7", True, OpstSifrovnik.KakovSifrovnikString.SamoIme, False)
        lblchkSezonski = New Label
        Me.chkSezonski = New OpstCheckBox
        lblchkASezonski = New Label
        Me.chkASezonski = New OpstCheckBox
        lblchkPromotiven = New Label
        Me.chkPromotiven = New OpstCheckBox
        lblchkAPromotiven = New Label
        Me.chkAPromotiven = New OpstCheckBox
        lblchkNeIzlistan = New Label
        Me.chkNeIzlistan = New OpstCheckBox
        lblchkIzlistan = New Label
        Me.chkIzlistan = New OpstCheckBox
        grboxIzlistan = New GroupBox
        ' NacrtajEkran gives these their defaults. IzvrsiPrikaz passes both values to SifArt
        ' whether or not chkIzlistan is ticked.
        txtIzlistanOd = New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
        txtIzlistanDo = New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
        ' Runs after every field above exists, so anything it touches already has its control.
        Me.InitializeComponent()
    End Sub

    ''' <summary>
    ''' Layout proceeds by blocks. NovContainer picks a panel, each NovGroup, NovGroupRadio or
    ''' NovBezGroup opens a block that the matching Zavrsi call closes, and the DodPole calls in
    ''' between place label and control pairs in order. Every branch below opens and closes its
    ''' blocks in matching pairs.
    ''' </summary>
    Protected Overrides Sub NacrtajEkran()
        Me.GreskaProv.ContainerControl = Me

        OpstiPodatociForma("meni-art", 550, TekProm.fontTekNum, 9, 880)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)

        Me.KonfPrvGoreY = 1      '''1 je zatoa sto bara gore mrdne nadolu od tamu kade pocnuva

        ' The printer label is added for "Dekl", "Etik" and an unset KojIzv. DrugoLoad fills its
        ' text from the "Stampac" configuration and places it 20 px above cmdPrikazi.
        If Me.sKojIzv <> "Pregl" Then
            Me.Controls.Add(lblStampac)
        End If
        NovContainer(Me.pnlLev)

        NovGroup(Me.grboxPodr, "prazen")

        Me.DodPoleOpis("p-art_od", 6, lblArt, Me.txtArtOd, Me.lblImeArt, 15)
        Me.DodPoleOpis("p-art_do", 6, lblArtDo, Me.txtArtDo, Me.lblImeArtDo, 15)

        ' Only "Pregl" can get the bar-code checkbox in the first group, and only when neither
        ' SifAvtoDel nor ItiDali is "D".
        If Me.sKojIzv = "Pregl" Then
            If TekParam.ZemiStr("SifAvtoDel") <> "D" Then
                If TekParam.ItiDali <> "D" Then
                    Me.DodPole("prazen", 14, lblPrikBarKod, chPrikBarKod)
                End If
            End If
        End If
        Me.ZavrsiGroup(400)

        NovGroup(Me.grboxDrFiltri, Me.pnlLev, "prazen")

        DodPoleOpis("p-komint_dob", 6, lblKomint, Me.txtKomint, Me.lblImeKomint, 10)

        Me.DodPoleOpis("Grupa", 6, lblGr, Me.txtGr, Me.lblImeGr, 10)

        ' The prefix checkbox and the digit-count field surround the subgroup field and appear
        ' only when PocnuvaSo is "D", the same setting that txtPodg_Validated checks.
        If PocnuvaSo = "D" Then
            DodPole("prazen", 10, lblPocnuvaSo, chPocnuvaSo)
        End If

        DodPoleOpis(AltIm.NajdiOpcImeMaska("Podgrupa"), 6, lblPodg, txtPodg, Me.lblImePodg, 10)

        If PocnuvaSo = "D" Then
            DodPoleOpis("p-grp_po", 2, lblKolkuMesta, txtKolkuMesta, lblOpisKolkuMesta, 10)
        End If

        ' The brand field is left out for the OTKUP masks, but txtBrandOd still exists and its
        ' trimmed text is still passed to every report call.
        If TekParam.PosebniMaski <> PosebniMaskiMozni.OTKUP Then
            Me.DodPoleOpis(AltIm.NajdiOpcImeMaska("brand"), 4, lblBrands, txtBrandOd, lblImeBrand, 10)
        End If

        ' When ItiDali is "D", the tariff field is dropped here, and the left panel later gets the
        ' listed and seasonal blocks instead of the display checkboxes.
        If TekParam.ItiDali <> "D" Then
            Me.DodPoleOpis("tarifa", 3, lblTar, txtTar, lblImeTar, 10)
        End If


        If Me.sKojIzv = "Pregl" Then

            If TekParam.ItiDali <> "D" Then

                Me.DodPole("Lokacija", 10, lblLok, txtLok)

                If TekParam.PosebniMaski <> PosebniMaskiMozni.OTKUP Then
                    Me.DodPoleOpis(AltIm.NajdiOpcImeMaska("p-divizija"), 3, lblDivizija, txtDivizija, lblImeDivizija, 20)
                    Me.DodPole("m-SifKatHier", 19, lblSifHier, lstSifHier)
                End If
            End If

            ' pomesti is the width given to each lstDrugo combo. Worked example: PodelbiPodgArt =
            ' 6 with ItiDali not "D" shows lstDrugo1 to lstDrugo6. ItiDali "D" with PodelbiPodgArt
            ' = 0 shows the first five. Combos six and seven depend only on the count.
            Dim pomesti As Integer = 17
            If TekParam.ItiDali = "D" OrElse PodelbiPodgArt > 0 Then
                Me.DodPole(AltIm.NajdiOpcImeMaska("p-pod_art1"), pomesti, lblPodel1, Me.lstDrugo1)
            End If
            If TekParam.ItiDali = "D" OrElse PodelbiPodgArt > 1 Then
                DodPole(AltIm.NajdiOpcImeMaska("p-pod_art2"), pomesti, lblPodel2, Me.lstDrugo2)
            End If
            If TekParam.ItiDali = "D" OrElse PodelbiPodgArt > 2 Then
                DodPole(AltIm.NajdiOpcImeMaska("p-pod_art3"), pomesti, lblPodel3, Me.lstDrugo3)
            End If
            If TekParam.ItiDali = "D" OrElse PodelbiPodgArt > 3 Then
                DodPole(AltIm.NajdiOpcImeMaska("p-pod_art4"), pomesti, lblPodel4, Me.lstDrugo4)
            End If
            If TekParam.ItiDali = "D" OrElse PodelbiPodgArt > 4 Then
                DodPole(AltIm.NajdiOpcImeMaska("p-pod_art5"), pomesti, lblPodel5, Me.lstDrugo5)
            End If
            If PodelbiPodgArt > 5 Then
                DodPole(AltIm.NajdiOpcImeMaska("p-pod_art6"), pomesti, lblPodel6, Me.lstDrugo6)
            End If
            If PodelbiPodgArt > 6 Then
                DodPole(AltIm.NajdiOpcImeMaska("p-pod_art7"), pomesti, lblPodel7, Me.lstDrugo7)
            End If

        End If

        Me.ZavrsiGroup(400)

        ' For "Dekl" and "Etik" the date block sits in the left panel. "Pregl" places the same
        ' controls in the right panel further down, so each variant adds them only once.
        If Me.sKojIzv = "Dekl" OrElse Me.sKojIzv = "Etik" Then
            If TekParam.ZemiStr("SifAvtoDel") <> "D" Then
                NovGroup(Me.grboxDatumi, Me.pnlLev, "datum")

                Me.DodPole("p-na_dod", 8, lblDatDodOd, Me.txtDatDodOd)
                Me.DodPoleDesnoTxt(1, 8, lblDatDodOd, Me.txtDatDodDo)
                Me.DodPole("prazen", 10, lblch, chSite)

                DodPole("p-na_izm", 8, lblDatIzmOd, Me.txtDatIzmOd)
                Me.DodPoleDesnoTxt(1, 8, lblDatIzmOd, Me.txtDatIzmDo)
                Me.DodPole("prazen", 10, lblch1, chSite1)

                Me.ZavrsiGroup(400)
            End If

            ' The label-count field sits outside any group and is shown for both "Dekl" and
            ' "Etik".
            NovBezGroup()

            DodPoleMe("p-br_lab", 5, Me.lblBrEtik, Me.txtBrEtik)

            Me.ZavrsiNovBezGroup()
        ElseIf Me.sKojIzv = "Pregl" Then

            ' With SifAvtoDel set to "D", four ordering radios replace the date and bar-code
            ' options, and optGrPodg starts checked. DaliAvto becomes Da, so IzvrsiPrikaz passes
            ' the automatic layout on unless the user picks dynamic columns, grouping or the
            ' standard radio.
            If TekParam.ZemiStr("SifAvtoDel") = "D" Then

                NovGroupRadio(Me.grboxAvtoDel, Me.pnlLev, "prazen")
                DodPoleRadio("p-standard", optDefault)

                DodPoleRadio("prazen", optGrPodg)
                DodPoleRadio("prazen", optProPodg)
                DodPoleRadio("prazen", optBrandPodg)
                optGrPodg.Checked = True

                Me.ZavrsiGroupRadio(190)
                DaliAvto = DaNe.Da
                NovBezGroup()

                NadoluTekMe(-1)
                DodPoleMe("prazen", 12, lblPrikCena, Me.chPrikCena)
                ' The price checkbox and its label both move 20 px right. The label's width is
                ' then set to 0, so only the checkbox's own text, set in DrugoLoad, remains
                ' visible.
                With lblPrikCena
                    .Left += 20
                End With
                lblPrikCena.Width = 0
                With Me.chPrikCena
                    .Left += 20
                End With

                Me.ZavrsiNovBezGroup()

            Else

                ' Outside the OTKUP masks, ItiDali "D" gets the listed/unlisted dates and the
                ' seasonal and promotional checkbox pairs. Other settings get chArtStr,
                ' chPrikHier, chPrikStrIme and chPrikSlika.
                If TekParam.PosebniMaski <> PosebniMaskiMozni.OTKUP Then
                    If TekParam.ItiDali = "D" Then

                        NovGroup(Me.grboxIzlistan)

                        DodPole("neizlistan", 2, lblchkNeIzlistan, Me.chkNeIzlistan)
                        DodPole("izlistan", 2, lblchkIzlistan, Me.chkIzlistan)

                        ' The from-date is placed 5 px right of chkIzlistan and the to-date 5 px
                        ' right of the from-date. Both positions override the Left that
                        ' DodPoleDesnoTxt gave them.
                        Me.DodPoleDesnoTxt(1, 8, lblchkIzlistan, Me.txtIzlistanOd)
                        Dim dat As Date
                        DatVre.NapraviDatumYMD("100101", dat)
                        With txtIzlistanOd
                            .Value = dat
                            .Left = chkIzlistan.Left + chkIzlistan.Width + 5
                        End With

                        Me.DodPoleDesnoTxt(2, 8, lblchkIzlistan, Me.txtIzlistanDo)
                        With txtIzlistanDo
                            ' The to-date defaults to 1100 days after today, so an untouched range
                            ' ends about three years ahead.
                            .Value = Date.Today.AddDays(1100)
                            .Left = Me.txtIzlistanOd.Left + Me.txtIzlistanOd.Width + 5
                        End With

                        Me.ZavrsiGroup(400)

                        NovBezGroup()

                        ' IzvrsiPrikaz turns each checkbox pair into one code: "D" if only the
                        ' first box is ticked, "N" if only the second, and an empty string if both
                        ' or neither are ticked.
                        Me.DodPoleMe("regularen", 2, lblchkSezonski, Me.chkSezonski)
                        Me.DodPoleMe("p-drugi", 2, lblchkASezonski, Me.chkASezonski)

                        NadoluTekMe(0.5)
                        Me.DodPoleMe("oneshot", 2, lblchkPromotiven, Me.chkPromotiven)
                        Me.DodPoleMe("p-drugi", 2, lblchkAPromotiven, Me.chkAPromotiven)

                        Me.ZavrsiNovBezGroup()
                    Else

                        Me.NovBezGroup()

                        Me.DodPoleMe("prazen", 20, Me.lblArtStr, Me.chArtStr)
                        Me.DodPoleMe("prazen", 20, Me.lblPrikHier, Me.chPrikHier)
                        Me.DodPoleMe("prazen", 20, Me.lblPrikStrIme, Me.chPrikStrIme)
                        Me.DodPoleMe("prazen", 20, Me.lblPrikSlika, Me.chPrikSlika)
                        ' The image checkbox's label is collapsed to width 0, and the checkbox
                        ' moves 40 px right and widens to 170 so its own text can show.
                        lblPrikSlika.Width = 0
                        With chPrikSlika
                            .Left += 40
                        End With
                        chPrikSlika.Width = 170

                        Me.ZavrsiNovBezGroup()
                    End If
                End If
            End If
        End If

        NovContainer(Me.pnlDesen)

        ' The right panel for "Pregl" holds the dates (unless SifAvtoDel is "D"), then a block
        ' with the remaining options and the order list, then the column and group-by lists.
        If sKojIzv = "Pregl" Then
            If TekParam.ZemiStr("SifAvtoDel") <> "D" Then
                NovGroup(Me.grboxDatumi, Me.pnlDesen, "datum")

                Me.DodPole("p-na_dod", 8, lblDatDodOd, Me.txtDatDodOd)
                Me.DodPoleDesnoTxt(1, 8, lblDatDodOd, Me.txtDatDodDo)
                Me.DodPole("prazen", 10, lblch, chSite)

                Me.DodPole("p-na_izm", 8, lblDatIzmOd, Me.txtDatIzmOd)
                Me.DodPoleDesnoTxt(1, 8, lblDatIzmOd, Me.txtDatIzmDo)
                Me.DodPole("prazen", 10, lblch1, chSite1)

                Me.ZavrsiGroup(400)
            End If

            NovBezGroup()

            NadoluTekMe(0.01)

            If TekParam.ZemiStr("SifAvtoDel") <> "D" Then
                DodPoleMe("prazen", 20, Me.lblPrikSiteBarKod, Me.chPrikSiteBarKod)
                DodPoleMe("m-aktiven", 2, Me.lblAktArt, Me.txtAktArt, lblDodAktart, "m-dod-dane")
            End If

            ' The order list is placed in every "Pregl" layout. optDefault_CheckedChanged hides it
            ' and its label when the standard radio becomes unchecked, and shows them again when
            ' it becomes checked.
            Me.DodPoleMe("podr", 11, lblPodr, Me.lstPodr)

            NadoluTekMe(2)

            ' One text box gets one of four captions. "S" in PrikPDA wins, then AptFondIntegr,
            ' then the Talija mask, then the default. Whichever caption applies, the entered text
            ' is passed trimmed to the report call.
            If bPrikPDA = "S" Then
                Me.DodPoleMe("prod-so-sifra", 2, Me.lblVoPDA, Me.txtVoPDA)
            ElseIf TekParam.AptFondIntegr Then
                Me.DodPoleOpisMe("spec-lek", 2, lblVoPDA, txtVoPDA, lblOpisVoPDA, 15)
                With Me.lblOpisVoPDA
                    ' Only the AptFondIntegr case adds a description label, and it is filled with
                    ' the "m-dn" resource string.
                    .Text = resTek.GetStrRob("m-dn")
                End With
            ElseIf TekParam.PosebniMaski = PosebniMaskiMozni.Talija Then
                Me.DodPoleMe("po-dezeni", 2, Me.lblVoPDA, Me.txtVoPDA)
            Else
                Me.DodPoleMe("m-vopda", 2, Me.lblVoPDA, Me.txtVoPDA)
            End If

            Me.ZavrsiNovBezGroup()

            NovGroup(Me.grboxDesno, Me.pnlDesen, "prazen")
            Me.DodPole("p-prik", 10, lblItems, Me.lstItems)
            NadoluTekMe(5)
            Me.DodPole("p-group_by", 10, lblGroupBy, Me.lstGroupBy)
            NadoluTekMe(2.5)
            Me.ZavrsiGroup(400)
        ElseIf Me.sKojIzv = "Dekl" Then
            ' "Dekl" gets the document fields in one group and a radio pair below it. Choosing
            ' optPoKatArt changes ovaPoDok from "D" to "K" in IzvrsiPrikaz.
            NovGroup(Me.grboxPoDok, Me.pnlDesen, "prazen")

            Me.DodPoleOpis("p-OE", 6, Me.lblOrgEd, Me.txtOrgEd, Me.lblImeOrgEd, 10)
            Me.DodPoleOpis("m-SifDok", 6, Me.lblSifraDok, Me.txtSifraDok, Me.lblImeDok, 10)

            Me.DodPole("m-brdok", 6, Me.lblBrDok, Me.txtBrDok)


            Me.DodPole("prazen", 18, Me.lblKolicPoDok, Me.chKolicPoDok)
            Me.ZavrsiGroup(400)
            NovGroupRadio(Me.grboxDob, pnlDesen, "m-dobavuvac")
            DodPoleRadio("p-od_dok", optPoDok)
            DodPoleRadio("p-od_katart", optPoKatArt)
            Me.ZavrsiGroupRadio(190)
        ElseIf Me.sKojIzv = "Etik" Then
            ' "Etik" builds two radio groups with the same structure. Each optional price radio
            ' appears only when its TekParam caption is non-blank after trimming. rbKatal and
            ' rbCenaKasa appear in every case, as do their Z counterparts.
            NovGroupRadio(Me.grboxKojaCena, Me.pnlDesen, "meni-cena")
            DodPoleRadio("p-po_dok", rbKatal)
            If TekParam.CenaNaslov1.ToString.Trim <> "" Then
                DodPoleRadio("prazen", rbCenaNsl1)
            End If
            If TekParam.CenaNaslov2.ToString.Trim <> "" Then
                DodPoleRadio("prazen", rbCenaNsl2)
            End If
            If TekParam.CenaNaslov3.ToString.Trim <> "" Then
                DodPoleRadio("prazen", rbCenaNsl3)
            End If
            If TekParam.CenaNaslovSpe.ToString.Trim <> "" Then
                DodPoleRadio("prazen", rbCenaSpe)
            End If

            DodPoleRadio("p-ceni_kasa", rbCenaKasa)

            Me.ZavrsiGroupRadio(190)
            NovGroupRadio(Me.grboxKojaCenaZ, Me.pnlDesen, "meni-cena")
            DodPoleRadio("p-katal_cena", rbKatalZ)
            If TekParam.CenaNaslov1.ToString.Trim <> "" Then
                DodPoleRadio("prazen", rbCenaNsl1Z)
            End If
            If TekParam.CenaNaslov2.ToString.Trim <> "" Then
                DodPoleRadio("prazen", rbCenaNsl2Z)
            End If
            If TekParam.CenaNaslov3.ToString.Trim <> "" Then
                DodPoleRadio("prazen", rbCenaNsl3Z)
            End If
            If TekParam.CenaNaslovSpe.ToString.Trim <> "" Then
                DodPoleRadio("prazen", rbCenaSpeZ)
            End If

            DodPoleRadio("p-ceni_kasa", rbCenaKasaZ)
            Me.ZavrsiGroupRadio(190)

        End If

        ' Called once, after both panels have been filled.
        DefContainer()
    End Sub

    ''' <summary>
    ''' Runs after NacrtajEkran. It sets list sizes, fills the lists, and assigns resource texts and
    ''' defaults to controls, including controls that this variant did not lay out.
    ''' </summary>
    Protected Overrides Sub DrugoLoad()
        Me.ActiveControl = txtArtOd
        lstItems.Width = 200
        lstItems.Height = 150
        lstGroupBy.Width = 200
        lstGroupBy.Height = 75

        ' Must run before IzvrsiPrikaz, which reads lstItems.Items.Count as endsifr and maps the
        ' lstPodr position to an ordering.
        Me.PopolniListi()

        If DaliAvto = DaNe.Da Then
            optGrPodg.Text = resTek.GetStrRob("Grupa") & " / " & resTek.GetStrRob("Podgrupa")
            optProPodg.Text = resTek.GetStrRob("p-proizv") & " / " & resTek.GetStrRob("Podgrupa")
            optBrandPodg.Text = resTek.GetStrRob("brand") & " / " & resTek.GetStrRob("Podgrupa")
            chPrikCena.Text = resTek.GetStrRob("p-prik_cena")
        End If

        ' Order matters here. Assigning these dates fires the ValueChanged handlers, which uncheck
        ' chSite and chSite1. The two checkboxes are checked only afterwards, so the form opens
        ' with neither date range passed on.
        txtDatDodOd.Value = DatVre.PrvDatumGod(Now)
        txtDatIzmOd.Value = DatVre.PrvDatumGod(Now)

        chSite.Text = resTek.GetStrRob("p-check")
        chSite1.Text = resTek.GetStrRob("p-check")
        chSite.CheckState = CheckState.Checked
        chSite1.CheckState = CheckState.Checked
        chPrikBarKod.Text = resTek.GetStrRob("p-prik_barkod")
        chPrikSiteBarKod.Text = resTek.GetStrRob("p-prik_sitebarkod")
        UnvFunkcii.PostaviDefSifBrand(Me.txtBrandOd)
        With lstPodr
            .Height = .Height + 5
        End With

        chPocnuvaSo.Text = resTek.GetStrRob("p-pocnuva_so")
        Me.txtKolkuMesta.Text = "6"
        lblOpisKolkuMesta.Text = resTek.GetStrRob("p-kolku_mesta")
        ' Without the SifAvtoDel layout, the right-hand column group is pulled 140 px up.
        If TekParam.ZemiStr("SifAvtoDel") <> "D" Then
            With grboxDesno
                .Top = .Top - 140
            End With
        End If

        chArtStr.Text = resTek.GetStrRob("p-art") & "/" & resTek.GetStrRob("p-str")
        chPrikHier.Text = resTek.GetStrRob("m-prikhier")
        chPrikStrIme.Text = resTek.GetStrRob("p-prik_alt_ime")
        ' chPrikStrIme starts hidden, and the CheckedChanged handler of chPrikHier makes it
        ' visible.
        chPrikStrIme.Visible = False
        chPrikSlika.Text = resTek.GetStrRob("prik-slika")

        txtBrEtik.Text = "1"

        chKolicPoDok.Text = resTek.GetStrRob("p-kol_po_dok")
        ' The default source radio leaves ovaPoDok at "D" in IzvrsiPrikaz.
        optPoDok.Checked = True
        With Me.lblStampac
            .Text = Zemi.ZemiKonfig("Stampac")
            .Left = Me.cmdPrikazi.Left
            .Top = Me.cmdPrikazi.Top - 20
            .BackColor = System.Drawing.Color.FromArgb(204, 232, 214)
            .Font = New System.Drawing.Font("Tahoma", 10, FontStyle.Bold)
            .Width = 200
            .Height = 20
        End With

        Me.lblArtStr.SendToBack()

        lblPrikHier.SendToBack()
        lblPrikStrIme.SendToBack()

        ' OTKUP masks, or a maska_grid_pregl value of "G", preselect btnEkran.
        If TekParam.PosebniMaski = PosebniMaskiMozni.OTKUP OrElse (TekParam.ZemiStr("maska_grid_pregl") = "G") Then
            btnEkran.Checked = True
        End If

        If TekParam.ItiDali = "D" Then
            grpKadePrikazi.Visible = False
        End If
        If MeniPC = "WRG" Then
            txtDivizija.Text = "1"
            txtDivizija.Enabled = False
        End If

        rbKatal.Font = New System.Drawing.Font(TekProm.fontTek, 10)
        rbKatalZ.Font = New System.Drawing.Font(TekProm.fontTek, 10)
        ' The two catalogue radios start checked, which matches the KojaCena.Osnovna defaults in
        ' IzvrsiPrikaz. The other price radios receive the TekParam captions even when they were
        ' not laid out.
        rbKatal.Checked = True
        rbKatalZ.Checked = True

        rbCenaNsl1.Font = New System.Drawing.Font(TekProm.fontTek, 10)
        rbCenaNsl1.Text = TekParam.CenaNaslov1
        rbCenaNsl2.Font = New System.Drawing.Font(TekProm.fontTek, 10)
        rbCenaNsl2.Text = TekParam.CenaNaslov2
        rbCenaNsl3.Font = New System.Drawing.Font(TekProm.fontTek, 10)
        rbCenaNsl3.Text = TekParam.CenaNaslov3
        rbCenaSpe.Font = New System.Drawing.Font(TekProm.fontTek, 10)
        rbCenaSpe.Text = TekParam.CenaNaslovSpe
        rbCenaNsl1Z.Font = New System.Drawing.Font(TekProm.fontTek, 10)
        rbCenaNsl1Z.Text = TekParam.CenaNaslov1
        rbCenaNsl2Z.Font = New System.Drawing.Font(TekProm.fontTek, 10)
        rbCenaNsl2Z.Text = TekParam.CenaNaslov2
        rbCenaNsl3Z.Font = New System.Drawing.Font(TekProm.fontTek, 10)
        rbCenaNsl3Z.Text = TekParam.CenaNaslov3
        rbCenaSpeZ.Font = New System.Drawing.Font(TekProm.fontTek, 10)
        rbCenaSpeZ.Text = TekParam.CenaNaslovSpe
    End Sub

    ''' <summary>
    ''' Returns a fixed height of 630 for every variant.
    ''' </summary>
    Protected Overrides Function TocnaVisina() As Integer
        Return 630
    End Function

    ''' <summary>
    ''' Returns focus to the first article field.
    ''' </summary>
    Protected Overrides Sub NaknPoPotv()
        Me.ActiveControl = Me.txtArtOd
    End Sub

    ''' <summary>
    ''' Fills the order list first, then the column and group-by lists.
    ''' </summary>
    Private Sub PopolniListi()
        Me.PopolniPodr()
        Me.PopolniItems()
    End Sub

    ''' <summary>
    ''' Each ArrListBox pairs a display text with a column code. Both lists show getIme and use
    ''' getKod as the value that DajCekirani reads for checked rows. Price columns come first and
    ''' appear only for non-blank captions, so later rows shift with the configuration. For example,
    ''' two blank captions move "Edmera" up two rows.
    ''' </summary>
    Private Sub PopolniItems()
        Dim izbPrik1 As New ArrayList
        Dim GroupBy1 As New ArrayList

        Dim pCena1 As String = TekParam.CenaNaslov1
        Dim pCena2 As String = TekParam.CenaNaslov2
        Dim pCena3 As String = TekParam.CenaNaslov3
        Dim pCenaS As String = TekParam.CenaNaslovSpe
        Dim pCenaF As String = TekParam.ZemiStr("cena_naslov_fakt")

        With izbPrik1
            If Not pCena1 = "" Then
                .Add(New ArrListBox(pCena1, "Dogcena"))
            End If

            If Not pCena2 = "" Then
                .Add(New ArrListBox(pCena2, "Malcena"))
            End If

            If Not pCena3 = "" Then
                .Add(New ArrListBox(pCena3, "Gotcena"))
            End If

            If Not pCenaS = "" Then
                .Add(New ArrListBox(pCenaS, "Specena"))
            End If

            If Not pCenaF = "" Then
                .Add(New ArrListBox(pCenaF, "Fakturna"))
            End If

            ' The first and second characters of DodCeni456 switch on Cena 4 and Cena 5. A
            ' one-character setting leaves Cena 5 off.
            If TekParam.KojaFirma = "CALNOREL" OrElse (bDodCeni456 <> "" AndAlso bDodCeni456.Substring(0, 1) = "D") Then
                ' One specific KojaFirma value forces both extra price columns on, whatever
                ' DodCeni456 holds.
                .Add(New ArrListBox("Cena 4", "PCena4"))
            End If
            If TekParam.KojaFirma = "CALNOREL" OrElse (Len(bDodCeni456) > 1 AndAlso bDodCeni456.Substring(1, 1) = "D") Then
                .Add(New ArrListBox("Cena 5", "PCena5"))
            End If
            .Add(New ArrListBox("Edine~na mera", "Edmera"))
            .Add(New ArrListBox("[ifra na podgrupa", "Sifra_Podg"))
            .Add(New ArrListBox("Ime na podgrupa", "Ime_Podg"))
            .Add(New ArrListBox("[ifra na grupa", "Sifra_Gr"))
            .Add(New ArrListBox("Ime na grupa", "Ime_Gr"))
            .Add(New ArrListBox("[ifra na brend", "Sifra_Drg"))
            .Add(New ArrListBox("Ime na brend", "Ime"))
            .Add(New ArrListBox("[ifra na zbiren brend", "Sifra_Drg1"))
            .Add(New ArrListBox("Ime na zbiren brend", "Ime_Drg1"))
            .Add(New ArrListBox("Ime na artikl 2", "ImeArt2"))
            .Add(New ArrListBox("Tarifa", "Sifra_Tar"))
            .Add(New ArrListBox("Lokacija", "Lokacija"))
            .Add(New ArrListBox("Dobavuva~", "Kto"))
            .Add(New ArrListBox("Komintent", "ImeKup"))
            .Add(New ArrListBox("Bar kod", "Nom"))
            .Add(New ArrListBox("Materijal ili usluga", "SMatUsl"))
            .Add(New ArrListBox("Mar`a", "Proc_Marza"))
            .Add(New ArrListBox("Podelba 1", "Ime_1"))
            .Add(New ArrListBox("Podelba 2", "Ime_2"))
            .Add(New ArrListBox("Podelba 3", "Ime_3"))
            .Add(New ArrListBox("Podelba 4", "Ime_4"))
            .Add(New ArrListBox("Podelba 5", "Ime_5"))
            .Add(New ArrListBox("Datum na dodavawe", "DodadenNa"))
            .Add(New ArrListBox("Dodaden od ...", "DodadenOd"))
            .Add(New ArrListBox("Datum na izmena", "IzmenetNa"))
            .Add(New ArrListBox("Izmenet od ...", "IzmenetOd"))
            .Add(New ArrListBox("Transportno pakuvawe", "ImaBroevi"))
            .Add(New ArrListBox("Komercijalno pakuvawe", "ImaKomerc"))
            .Add(New ArrListBox("Maloprod. edinici", "SodrziEd"))
            .Add(New ArrListBox("Brend koli~ina", "KolkuDrg"))
            .Add(New ArrListBox("Dozvolen rabat", "Rabat_Dali"))
            .Add(New ArrListBox("Alternativna {ifra", "Alt_Sifra"))
            .Add(New ArrListBox("Alternativna ime", "Alt_Ime"))
            .Add(New ArrListBox("Neto te`ina", "Tezina"))
            .Add(New ArrListBox("Bruto te`ina", "BTezina"))
            .Add(New ArrListBox("Procent na alkohol", "ProcAlk"))
            .Add(New ArrListBox("Aktiven", "Aktiven"))
            .Add(New ArrListBox("Minimalna zaliha", "SMin_Sost"))
            .Add(New ArrListBox("Maksimalna zaliha", "SMax_Sost"))
            .Add(New ArrListBox("Optimalna zaliha", "SOpt_Sost"))
            .Add(New ArrListBox("[ifra na ambala`a", "Sifra_Amb"))
            .Add(New ArrListBox("Ime na ambala`a", "ImeAmb"))
            .Add(New ArrListBox("Broevi artikli", "SodrziArt"))
            .Add(New ArrListBox("[ifra na grupa ambala`a", "Sifra_GAmb"))
            .Add(New ArrListBox("Ime na grupa ambala`a", "ImeGAmb"))
            .Add(New ArrListBox("Br. poedine~na ambala`a", "SodrziAmb"))
            .Add(New ArrListBox("Divizija", "SifrA_Div"))
            .Add(New ArrListBox("Konto", "Kto_Anal"))
        End With

        ' The group-by list holds a subset of the column list with no price columns, plus
        ' "DaliSurov", which appears only here.
        With GroupBy1
            .Add(New ArrListBox("Edine~na mera", "Edmera"))
            .Add(New ArrListBox("[ifra na podgrupa", "Sifra_Podg"))
            .Add(New ArrListBox("Ime na podgrupa", "Ime_Podg"))
            .Add(New ArrListBox("[ifra na grupa", "Sifra_Gr"))
            .Add(New ArrListBox("Ime na grupa", "Ime_Gr"))
            .Add(New ArrListBox("[ifra na brend", "Sifra_Drg"))
            .Add(New ArrListBox("Ime na brend", "Ime"))
            .Add(New ArrListBox("[ifra na zbiren brend", "Sifra_Drg1"))
            .Add(New ArrListBox("Ime na zbiren brend", "Ime_Drg1"))
            .Add(New ArrListBox("Tarifa", "Sifra_Tar"))
            .Add(New ArrListBox("Lokacija", "Lokacija"))
            .Add(New ArrListBox("Dobavuva~", "Kto"))
            .Add(New ArrListBox("Komintent", "ImeKup"))
            .Add(New ArrListBox("Materijal ili usluga", "SMatUsl"))
            .Add(New ArrListBox("Mar`a", "Proc_Marza"))
            .Add(New ArrListBox("Podelba 1", "Ime_1"))
            .Add(New ArrListBox("Podelba 2", "Ime_2"))
            .Add(New ArrListBox("Podelba 3", "Ime_3"))
            .Add(New ArrListBox("Podelba 4", "Ime_4"))
            .Add(New ArrListBox("Podelba 5", "Ime_5"))
            .Add(New ArrListBox("Datum na dodavawe", "DodadenNa"))
            .Add(New ArrListBox("Dodaden od ...", "DodadenOd"))
            .Add(New ArrListBox("Datum na izmena", "IzmenetNa"))
            .Add(New ArrListBox("Izmenet od ...", "IzmenetOd"))
            .Add(New ArrListBox("Transportno pakuvawe", "ImaBroevi"))
            .Add(New ArrListBox("Komercijalno pakuvawe", "ImaKomerc"))
            .Add(New ArrListBox("Maloprod. edinici", "SodrziEd"))
            .Add(New ArrListBox("Dozvolen rabat", "Rabat_Dali"))
            .Add(New ArrListBox("Alternativna {ifra", "Alt_Sifra"))
            .Add(New ArrListBox("Procent na alkohol", "ProcAlk"))
            .Add(New ArrListBox("Aktiven", "Aktiven"))
            .Add(New ArrListBox("[ifra na ambala`a", "Sifra_Amb"))
            .Add(New ArrListBox("Ime na ambala`a", "ImeAmb"))
            .Add(New ArrListBox("[ifra na grupa ambala`a", "Sifra_GAmb"))
            .Add(New ArrListBox("Ime na grupa ambala`a", "ImeGAmb"))
            .Add(New ArrListBox("Vid na artikal", "DaliSurov"))
            .Add(New ArrListBox("Divizija", "SifrA_Div"))
            .Add(New ArrListBox("Konto", "Kto_Anal"))
        End With

        With lstItems
            .DataSource = izbPrik1
            .DisplayMember = "getIme"
            .ValueMember = "getKod"
        End With

        With Me.lstGroupBy
            .DataSource = GroupBy1
            .DisplayMember = "getIme"
            .ValueMember = "getKod"
        End With
    End Sub

    ''' <summary>
    ''' Holds six fixed entries. IzvrsiPrikaz maps their positions to orderings, so reordering or
    ''' inserting entries here changes which ordering each row selects.
    ''' </summary>
    Private Sub PopolniPodr()
        Dim izbPod As New ArrayList
        With lstPodr
            .Font = New System.Drawing.Font(TekProm.fontTekNum, 9)
        End With

        With izbPod
            .Add(New ArrListBox(resTek.GetStrRob("Sifra"), "Sifra"))
            .Add(New ArrListBox(resTek.GetStrRob("Ime"), "Ime"))
            .Add(New ArrListBox(resTek.GetStrRob("Podgrupa"), "Podgrupa"))
            .Add(New ArrListBox(resTek.GetStrRob("Grupa"), "Grupa"))
            .Add(New ArrListBox(resTek.GetStrRob("brand"), "brand"))
            .Add(New ArrListBox("Alt. {ifra", "altsifra"))
        End With

        With Me.lstPodr
            .DataSource = izbPod
            .DisplayMember = "getIme"
            .ValueMember = "getKod"
        End With
    End Sub

    ''' <summary>
    ''' Collects every control value into locals, validates the column and group-by choices, and
    ''' then branches on KojIzv. "Pregl" calls one of two IzvMatic reports, "Dekl" builds PecEtik
    ''' from either document data or filters, and "Etik" builds it with the two price choices.
    ''' </summary>
    Protected Overrides Sub IzvrsiPrikaz()
        Dim bb = True

        Dim sArtOd, sArtDo As String
        Dim kolku As Integer = 8
        Dim kojpodred As PodreduvanjeArtikli = PodreduvanjeArtikli.PoGrupa
        Dim vkupcode As PodreduvanjeArtikli
        Dim endsifr As Integer = Me.lstItems.Items.Count
        Dim prikcena As DaNe = DaNe.Ne
        Dim prikBar As DaNe = DaNe.Ne
        Dim prikSiteBar As DaNe = DaNe.Ne
        Dim iznosPoBaraLenost As String = "6"
        Dim iznosPodrZap As DaNe = DaNe.Ne
        Dim DaliStr As DaNe = DaNe.Ne
        Dim PrikImeAlt As DaNe = DaNe.Ne
        Dim brEtik As Integer
        Dim ovaPoDok As String = "D"
        Dim KojaCenaP As KojaCena = KojaCena.Osnovna
        Dim KojaCenaZ As KojaCena = KojaCena.Osnovna

        ' The prefix flag and the digit count travel together. Unticked, DaliStr stays Ne and the
        ' count stays "6".
        If chPocnuvaSo.Checked = True Then
            DaliStr = DaNe.Da
            iznosPoBaraLenost = txtKolkuMesta.Text
        End If

        If Me.sKojIzv = "Pregl" Then

            ' The row at TopIndex is selected, then its position is mapped: 0 to PoSifra, 1 to
            ' PoIme, 2 to PoPodgrupa, 3 to PoGrupa, 4 to PoBrend, and any other position to
            ' PoProizvoditel.
            Dim nIndex As Integer = lstPodr.TopIndex()
            lstPodr.SetSelected(nIndex, True)

            If lstPodr.TopIndex = 0 Then
                vkupcode = PodreduvanjeArtikli.PoSifra
            ElseIf lstPodr.TopIndex = 1 Then
                vkupcode = PodreduvanjeArtikli.PoIme
            ElseIf lstPodr.TopIndex = 2 Then
                vkupcode = PodreduvanjeArtikli.PoPodgrupa
            ElseIf lstPodr.TopIndex = 3 Then
                vkupcode = PodreduvanjeArtikli.PoGrupa
            ElseIf lstPodr.TopIndex = 4 Then
                vkupcode = PodreduvanjeArtikli.PoBrend
            Else
                vkupcode = PodreduvanjeArtikli.PoProizvoditel
            End If


            ' The article range is read only when the position is not 1. At position 1, and in the
            ' other variants, sArtOd and sArtDo stay Nothing.
            If lstPodr.TopIndex <> 1 Then
                sArtOd = txtArtOd.Text.Trim()
                sArtDo = txtArtDo.Text.Trim()
            End If
        End If

        Dim vekTitle As KakovReport

        ' Worked example: no column ticked and chArtStr off gives Standarden, and chArtStr on
        ' gives Detalen. Ticking any column gives Dinamicki with the DajCekirani string, which
        ' also clears DaliAvto.
        Dim vkupPromPar As String
        If Me.lstItems.DaliECekirano() = False Then
            If Me.chArtStr.Checked = False Then
                vekTitle = KakovReport.Standarden
            Else
                vekTitle = KakovReport.Detalen
            End If
        Else
            vekTitle = KakovReport.Dinamicki
            vkupPromPar = DajCekirani(Me.lstItems)
            DaliAvto = DaNe.Ne
        End If

        ' Worked example: ticking "Tarifa" and "Lokacija" in group-by stops the run with
        ' "OdbEdenGroup". Ticking only "Tarifa" with no column ticked stops it with
        ' "OdbBaremEden".
        If Me.lstGroupBy.KolkuImaCekirani > 1 Then
            Msg.Por("OdbEdenGroup")
            Exit Sub
        End If
        Dim vkupGrupPar As String = ""
        If Me.lstGroupBy.KolkuImaCekirani = 1 Then
            vekTitle = KakovReport.DinamickiGrupiran
            vkupGrupPar = DajCekirani(Me.lstGroupBy)
            ' With a single checked row, removing the commas and trimming leaves the column code
            ' padded to 30 characters, followed by the right-aligned display text.
            vkupGrupPar = Replace(vkupGrupPar, ",", "").Trim
            DaliAvto = DaNe.Ne
            If Me.lstItems.KolkuImaCekirani < 1 Then
                Msg.Por("OdbBaremEden")
                Exit Sub
            End If
        Else
            vkupGrupPar = ""
        End If


        ' These radios only exist in the SifAvtoDel layout. optGrPodg keeps the PoGrupa default,
        ' and optDefault clears DaliAvto instead of changing the ordering.
        If optProPodg.Checked = bb Then
            kojpodred = PodreduvanjeArtikli.PoProizvoditel
        ElseIf Me.optBrandPodg.Checked = bb Then
            kojpodred = PodreduvanjeArtikli.PoBrend
        ElseIf Me.optDefault.Checked = bb Then
            DaliAvto = DaNe.Ne
        End If

        Dim dodDatOd, dodDatDo As String
        Dim izmDatOd, izmDatDo As String

        ' Dates are converted only when the matching "all" checkbox is unchecked. Otherwise the
        ' date strings stay Nothing and no range is passed.
        If Me.chSite.Checked = False Then
            dodDatOd = Konv.ObjVoStr(Me.txtDatDodOd.Value)
            dodDatDo = Konv.ObjVoStr(Me.txtDatDodDo.Value)
        End If

        If Me.chSite1.Checked = False Then
            izmDatOd = Konv.ObjVoStr(Me.txtDatIzmOd.Value)
            izmDatDo = Konv.ObjVoStr(Me.txtDatIzmDo.Value)
        End If

        If Me.chPrikCena.Checked = bb Then
            prikcena = DaNe.Da
        End If

        If chPrikBarKod.Checked = bb Then
            prikBar = DaNe.Da
        End If

        If chPrikSiteBarKod.Checked = bb Then
            prikSiteBar = DaNe.Da
        End If

        If chKolicPoDok.Checked = bb Then
            iznosPodrZap = DaNe.Da
        End If
        If optPoKatArt.Checked = bb Then
            ovaPoDok = "K"
        End If

        If chPrikStrIme.Checked = bb Then
            PrikImeAlt = DaNe.Da
        End If

        If rbCenaNsl1.Checked = bb Then
            KojaCenaP = KojaCena.DogCena
        ElseIf rbCenaNsl2.Checked = bb Then
            KojaCenaP = KojaCena.MalCena
        ElseIf rbCenaNsl3.Checked = bb Then
            KojaCenaP = KojaCena.GotCena
        ElseIf rbCenaSpe.Checked = bb Then
            KojaCenaP = KojaCena.SpeCena
        End If

        If rbCenaNsl1Z.Checked = bb Then
            KojaCenaZ = KojaCena.DogCena
        ElseIf rbCenaNsl2Z.Checked = bb Then
            KojaCenaZ = KojaCena.MalCena
        ElseIf rbCenaNsl3Z.Checked = bb Then
            KojaCenaZ = KojaCena.GotCena
        ElseIf rbCenaSpeZ.Checked = bb Then
            KojaCenaZ = KojaCena.SpeCena
        End If

        ' The label count comes from the text box as entered. DrugoLoad's default of "1" applies
        ' unless the user changes it.
        brEtik = CInt(txtBrEtik.Text)

        ' Each pair becomes one code by the rule shown at layout. For example, ticking both
        ' chkSezonski and chkASezonski leaves sSezonski empty.
        Dim sSezonski As String = ""
        Dim sPromotiven As String = ""
        Dim sIzList As String = ""
        If chkSezonski.Checked = True AndAlso chkASezonski.Checked = False Then
            sSezonski = "D"
        ElseIf chkSezonski.Checked = False AndAlso chkASezonski.Checked = True Then
            sSezonski = "N"
        End If

        If chkPromotiven.Checked = True AndAlso chkAPromotiven.Checked = False Then
            sPromotiven = "D"
        ElseIf chkPromotiven.Checked = False AndAlso chkAPromotiven.Checked = True Then
            sPromotiven = "N"
        End If

        If chkIzlistan.Checked = True AndAlso chkNeIzlistan.Checked = False Then
            sIzList = "D"
        ElseIf chkIzlistan.Checked = False AndAlso chkNeIzlistan.Checked = True Then
            sIzList = "N"
        End If

        ' The hierarchy report and the plain report share the first 27 arguments. SifArt also
        ' receives the active flag, the image choice, the seven lstDrugo codes and the listed,
        ' seasonal and promotional filters.
        If Me.sKojIzv = "Pregl" Then
            If Me.chPrikHier.Checked = True Then
                IzvMatic.SifArtHier(Me.KadeIzv, _
                                    sArtOd, sArtDo, vkupcode, txtKomint.Text.Trim(), _
                                    txtGr.Text.Trim(), txtPodg.Text.Trim(), txtBrandOd.Text.Trim(), txtTar.Text.Trim(), vkupPromPar, vekTitle, _
                                    kolku, endsifr, vkupGrupPar, DaliAvto, kojpodred, prikcena, dodDatOd, dodDatDo, _
                                    izmDatOd, izmDatDo, prikBar, prikSiteBar, DaliStr, iznosPoBaraLenost, txtLok.Text.Trim(), _
                                    txtDivizija.Text, lstSifHier.SelektiranaSifra.Trim, _
                                    DaNe.Da, PrikImeAlt, txtVoPDA.Text.Trim())
            Else
                IzvMatic.SifArt(Me.KadeIzv, _
                                sArtOd, sArtDo, vkupcode, txtKomint.Text.Trim(), _
                                txtGr.Text.Trim(), txtPodg.Text.Trim(), txtBrandOd.Text.Trim(), txtTar.Text.Trim(), vkupPromPar, vekTitle, _
                                kolku, endsifr, vkupGrupPar, DaliAvto, kojpodred, prikcena, dodDatOd, dodDatDo, _
                                izmDatOd, izmDatDo, prikBar, prikSiteBar, DaliStr, iznosPoBaraLenost, txtLok.Text.Trim(), _
                                txtDivizija.Text, txtAktArt.Text.Trim(), chPrikSlika.Checked, lstSifHier.SelektiranaSifra.Trim, _
                                txtVoPDA.Text.Trim, lstDrugo1.SelektiranaSifra.Trim, lstDrugo2.SelektiranaSifra.Trim, _
                                lstDrugo3.SelektiranaSifra.Trim, lstDrugo4.SelektiranaSifra.Trim, lstDrugo5.SelektiranaSifra.Trim, _
                                lstDrugo6.SelektiranaSifra.Trim, lstDrugo7.SelektiranaSifra.Trim, _
                                sSezonski, sPromotiven, sIzList, txtIzlistanOd.Value, txtIzlistanDo.Value)
            End If
        ElseIf Me.sKojIzv = "Dekl" Then
            ' A non-empty org unit selects the document-based PecEtik and ignores the article
            ' filters. Otherwise the filter-based form is used with the "de" code.
            If Not txtOrgEd.Text = "" Then
                Dim fPecItem As PecEtik = New PecEtik(Me, txtOrgEd.Text, txtSifraDok.Text, txtBrDok.Text, ovaPoDok, brEtik, "de", iznosPodrZap)
            Else
                Dim fPecItem As PecEtik = New PecEtik(Me, brEtik, "de", txtArtOd.Text, _
                            txtArtDo.Text, txtKomint.Text, txtGr.Text, txtPodg.Text, txtBrandOd.Text, txtTar.Text, _
                            dodDatOd, dodDatDo, izmDatOd, izmDatDo)
            End If
        ElseIf Me.sKojIzv = "Etik" Then
            Dim fPecItem As PecEtik = New PecEtik(Me, brEtik, "1a", txtArtOd.Text, _
                            txtArtDo.Text, txtKomint.Text, txtGr.Text, txtPodg.Text, txtBrandOd.Text, txtTar.Text, _
                            dodDatOd, dodDatDo, izmDatOd, izmDatDo, KojaCenaP, KojaCenaZ)
        End If
        ' Restores DaliAvto after the run, so a later run in the SifAvtoDel layout starts as
        ' automatic again even if dynamic choices cleared it.
        If TekParam.ZemiStr("SifAvtoDel") = "D" Then
            DaliAvto = DaNe.Da
        End If

    End Sub

    ''' <summary>
    ''' Produces one 60-character slot for each row, joined by commas. A checked row gives its value
    ''' padded right to 30, then its display text padded left to 30; an unchecked row gives 60
    ''' spaces. Example: three rows with only the second checked give 60 spaces, a comma, that row's
    ''' slot, a comma and 60 spaces, 182 characters in all. PadRight and PadLeft never shorten, so a
    ''' value or text longer than 30 widens its slot.
    ''' </summary>
    Private Shared Function DajCekirani(ByVal lst As OpstChkListBox) As String
        Dim bb = True

        ReDim sItem(30)
        Dim k As Integer
        Dim str As String = ""
        For k = 0 To lst.Items.Count - 1
            ' After the first row the string is never empty, because even unchecked rows add
            ' spaces, so every slot after the first is preceded by a comma.
            If str <> "" Then
                str = str & ","
            End If
            If lst.GetItemChecked(k) = bb Then
                ' Selecting the row makes SelectedValue and SelectedItem refer to row k. As a side
                ' effect, the last checked row stays selected in the list.
                lst.SetSelected(k, True)
                str = str & Convert.ToString(lst.SelectedValue).PadRight(30) & lst.GetItemText(lst.SelectedItem).PadLeft(30)
            Else
                str = str & "".PadRight(60)
            End If
        Next

        Return str
    End Function

    ''' <summary>
    ''' Switching among the ordering radios clears every tick in both lists, so dynamic column and
    ''' grouping choices never outlive a change of ordering. The three handlers below do the same.
    ''' </summary>
    Private Sub optDefault_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles optDefault.Validated
        lstItems.Decekiraj()
        lstGroupBy.Decekiraj()
    End Sub

    Private Sub optGrPodg_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles optGrPodg.Validated
        lstItems.Decekiraj()
        lstGroupBy.Decekiraj()
    End Sub

    Private Sub optProPodg_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles optProPodg.Validated
        lstItems.Decekiraj()
        lstGroupBy.Decekiraj()
    End Sub

    Private Sub optBrandPodg_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles optBrandPodg.Validating
        lstItems.Decekiraj()
        lstGroupBy.Decekiraj()
    End Sub

    ''' <summary>
    ''' Shows the order list and its label only while the standard radio is checked, since
    ''' IzvrsiPrikaz uses their position mainly for that layout.
    ''' </summary>
    Private Sub optDefault_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles optDefault.CheckedChanged
        If optDefault.Checked = True Then
            lstPodr.Visible = True
            lblPodr.Visible = True
        Else
            lstPodr.Visible = False
            lblPodr.Visible = False
        End If
    End Sub

    ''' <summary>
    ''' Editing any date unchecks its "all" checkbox, so the edited range is passed on without an
    ''' extra click. The other three handlers work the same way.
    ''' </summary>
    Private Sub txtDatDodOd_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDatDodOd.ValueChanged
        chSite.CheckState = CheckState.Unchecked
    End Sub

    Private Sub txtDatdodDo_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDatDodDo.ValueChanged
        chSite.CheckState = CheckState.Unchecked
    End Sub

    Private Sub txtDatIzmOd_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDatIzmOd.ValueChanged
        chSite1.CheckState = CheckState.Unchecked
    End Sub

    Private Sub txtDatIzmDo_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDatIzmDo.ValueChanged
        chSite1.CheckState = CheckState.Unchecked
    End Sub

    ''' <summary>
    ''' Worked example: with PocnuvaSo "D", entering "12" ticks the prefix checkbox, while "123456"
    ''' or a blank field leaves it as it is. The handler only sets the tick and never clears it.
    ''' </summary>
    Private Sub txtPodg_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPodg.Validated
        If txtPodg.Text.Trim <> "" AndAlso Len(txtPodg.Text.Trim) < 6 AndAlso PocnuvaSo = "D" Then
            chPocnuvaSo.Checked = True
        End If
    End Sub

    ''' <summary>
    ''' Runs on CheckedChanged. chPrikStrIme is visible exactly while chPrikHier is ticked, matching
    ''' the hidden start set in DrugoLoad.
    ''' </summary>
    Private Sub chPrikHier_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles chPrikHier.CheckedChanged
        If chPrikHier.Checked = True Then
            chPrikStrIme.Visible = True
        Else
            chPrikStrIme.Visible = False
        End If
    End Sub

End Class

''' <summary>
''' Builds a report-criteria form for a promotion specification by customer card and passes every
''' chosen filter to IzvEdnost.SpecifPromPoKor. The report type string given to the constructor is
''' resolved into bTipIzvest before InitializeComponent. NacrtajEkran and DrugoLoad then read
''' bTipIzvest to add, preset or hide the JALVAREX and SOS variations. NacrtajEkran places the card,
''' date, display-option and system controls on the left and two tabs of filters on the right.
''' DrugoLoad fills the check lists and sets the defaults. The event handlers keep the three ways of
''' choosing organisational units exclusive and clear the "all" boxes when a date changes.
''' IzvrsiPrikaz turns the control states into the codes the report call expects.
''' </summary>
Public Class PodgSpecPromKor
    Inherits Global.WTrgP.PodgOpst

    ''' <summary>
    ''' Tab pages of the right-hand panel. NacrtajEkran fills MojTabOsnoven with the basic filters
    ''' and MojTabPrv with the article filters.
    ''' </summary>
    Private WithEvents MojTabOsnoven As New OpstEdenTabPage("", TipoviEkrani.Podg)
    Private WithEvents MojTabPrv As New OpstEdenTabPage("", TipoviEkrani.Podg)
    Private WithEvents MojTabVtor As New OpstEdenTabPage("", TipoviEkrani.Podg)
    Private WithEvents MojTabTret As New OpstEdenTabPage("", TipoviEkrani.Podg)

    ''' <summary>
    ''' Set once by OdrediTipIzvestaj in the constructor. NacrtajEkran and DrugoLoad read it later
    ''' to decide what to draw and what to preset.
    ''' </summary>
    Private bTipIzvest As TipIzvest
    ''' <summary>
    ''' Card type codes read from TekParam when the form is created. DrugoLoad copies one of them
    ''' into txtTipKartKor for a JALVAREX or SOS report.
    ''' </summary>
    Private bTipKartKorJalvarex As String = TekParam.ZemiStr("TipKartKor_Jalvarex")
    Private bTipKartKorSOS As String = TekParam.ZemiStr("TipKartKor_SOS")
    Private grboxOpt As New GroupBox
    Private WithEvents optArtikli As New OpstRadioButton
    Private WithEvents optDetalno As New OpstRadioButton
    Private WithEvents optSmetki As New OpstRadioButton
    Private WithEvents optKorisnici As New OpstRadioButton
    Private WithEvents OptSpec1 As New OpstRadioButton
    Private WithEvents OptSpec2 As New OpstRadioButton
    Private WithEvents optSamoPoArt As New OpstRadioButton

    Private grBoxSistem As New GroupBox
    Private WithEvents chkNovSistem As New OpstCheckBox
    Private WithEvents chkStarSistem As New OpstCheckBox

    Private lblZBrand As New Label
    ''' <summary>
    ''' Each combo gives one code. IzvrsiPrikaz passes it trimmed through SelektiranaSifra.
    ''' </summary>
    Private WithEvents lstZBrand As New OpstTugaComboBox("DrgPodel1", True, OpstSifrovnik.KakovSifrovnikString.SifraPaIme)
    Private lblADrugo1 As New Label
    Private WithEvents lstADrugo1 As New OpstTugaComboBox("Drugo1", True, OpstSifrovnik.KakovSifrovnikString.SifraPaIme)
    Private lblADrugo2 As New Label
    Private WithEvents lstADrugo2 As New OpstTugaComboBox("Drugo2", True, OpstSifrovnik.KakovSifrovnikString.SifraPaIme)
    Private lblADrugo3 As New Label
    Private WithEvents lstADrugo3 As New OpstTugaComboBox("Drugo3", True, OpstSifrovnik.KakovSifrovnikString.SifraPaIme)
    Private lblADrugo4 As New Label
    Private WithEvents lstADrugo4 As New OpstTugaComboBox("Drugo4", True, OpstSifrovnik.KakovSifrovnikString.SifraPaIme)
    Private lblADrugo5 As New Label
    Private WithEvents lstADrugo5 As New OpstTugaComboBox("Drugo5", True, OpstSifrovnik.KakovSifrovnikString.SifraPaIme)
    Private lblADrugo6 As New Label
    Private WithEvents lstADrugo6 As New OpstTugaComboBox("Drugo6", True, OpstSifrovnik.KakovSifrovnikString.SifraPaIme)
    Private lblADrugo7 As New Label
    Private WithEvents lstADrugo7 As New OpstTugaComboBox("Drugo7", True, OpstSifrovnik.KakovSifrovnikString.SifraPaIme)

    Private lblOd As New Label
    Private lblDo As New Label
    Private WithEvents txtOd As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.nema)
    Private WithEvents txtDo As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.nema)
    Private chSite As New OpstCheckBox
    Private lblch As New Label
    Private lblArt As New Label
    Private lblImeArt As New Label
    ''' <summary>
    ''' The lower article bound is a KatArt lookup that fills lblImeArt. The upper bound txtArtDo is
    ''' a plain text box, so its text goes to the report without a lookup.
    ''' </summary>
    Private WithEvents txtArt As New TugaSifra("KatArt", 6, lblImeArt)
    Private lblArtDo As New Label
    Private lblImeArtDo As New Label
    Private WithEvents txtArtDo As New OpstTextBox
    Private lblOper As New Label
    Private lblImeOper As New Label
    Private WithEvents txtOper As New TugaSifra("Operatori", 6, lblImeOper)
    Private lblGrpKasa As New Label
    Private WithEvents txtGrp_Kasa As New NumTextBox(NumTextBox.FormatirackiOpcii.NulaKakoBlank)
    Private lblBrKasa As New Label
    Private WithEvents txtBrKasa As New NumTextBox(NumTextBox.FormatirackiOpcii.NulaKakoBlank)
    Private lblSifra_Nac As New Label
    Private WithEvents lstSifra_Nac As New OpstTugaComboBox("NacPlak", True, OpstSifrovnik.KakovSifrovnikString.SifraPaIme)

    Private lblKart As New Label
    Private lblImeKor As New Label
    ''' <summary>
    ''' The code length for the card lookup comes from TekParam.KartKor_Dolz_Sifra. NacrtajEkran
    ''' also derives the field width from it.
    ''' </summary>
    Private WithEvents txtKart As New TugaSifra("KartKor", TekParam.KartKor_Dolz_Sifra, lblImeKor)
    Private lblPoSmetki As New Label
    Private WithEvents chPoSmetki As New OpstCheckBox
    Private lblKlubKart As New Label
    Private WithEvents chKlubKart As New OpstCheckBox
    Private lblTipKartKor As New Label
    ''' <summary>
    ''' Not declared WithEvents. CistoPrikZavisniPolinja alone shows or hides it, following
    ''' chKlubKart, and clears it when that box is unchecked.
    ''' </summary>
    Private txtTipKartKor As New NumTextBox(NumTextBox.FormatirackiOpcii.NulaKakoBlank)

    Private lblOrgEd As New Label
    Private lblImeOrgEd As New Label
    Private WithEvents txtOrgEd As New TugaSifra("OrgEd", 6, lblImeOrgEd)
    Private lblGOrgEd As New Label
    Private lblGImeOrgEd As New Label
    Private WithEvents txtGOrgEd As New TugaSifra("GrOrg", 6, lblGImeOrgEd, True)
    Private lblLstOE As New Label
    ''' <summary>
    ''' The third way of choosing organisational units, next to the single unit txtOrgEd and the
    ''' group txtGOrgEd. The Validated handlers clear the other two ways when one of them is used.
    ''' </summary>
    Private WithEvents lstOrgEd As New OpstChkListBox

    Private lblDob As New Label
    Private lblImeDob As New Label
    Private WithEvents txtDob As New TugaSifra("Komint", 6, lblImeDob)

    Private lblPodg As New Label
    Private WithEvents lstPodg As New OpstChkListBox
    Private lblGrupa As New Label
    Private WithEvents lstGrupa As New OpstChkListBox
    Private lblBrend As New Label
    Private WithEvents lstBrend As New OpstChkListBox

    Private lblchAkt As New Label
    Private chSiteAkt As New OpstCheckBox
    Private lblDatAkt As New Label
    Private WithEvents txtDatAkt As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.nema)
    Private WithEvents txtDatAktDo As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.nema)
    Private lblPromOd As New Label
    Private WithEvents txtPromOd As New NumTextBox(NumTextBox.FormatirackiOpcii.NulaKakoBlank)
    Private WithEvents txtPromDo As New NumTextBox(NumTextBox.FormatirackiOpcii.NulaKakoBlank)


    Private lblKartKom As New Label
    Private lblImeKartKom As New Label
    Private WithEvents txtKartKom As New TugaSifra("Komint", 6, lblImeKartKom)
    Private lblLok As New Label
    Private WithEvents txtLok As New OpstTextBox

    ''' <summary>
    ''' Bound to this form in NacrtajEkran through ContainerControl.
    ''' </summary>
    Private GreskaProv As New ErrorProvider

    ''' <summary>
    ''' OdrediTipIzvestaj must run before InitializeComponent so that bTipIzvest already holds the
    ''' report type when the screen is built and loaded.
    ''' </summary>
    Sub New(ByVal AktMoznost As String, ByVal wTipIzv As String)
        MyBase.New("", AktMoznost, True)
        OdrediTipIzvestaj(wTipIzv)
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Lays out the left panel first (card, dates, display option, system) and then the two filled
    ''' tabs of the right panel. Only a JALVAREX report changes which controls are added and whether
    ''' the system group stays visible.
    ''' </summary>
    Protected Overrides Sub NacrtajEkran()

        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("-", 550, TekProm.fontTekNum, 9, 880)
        SetirajParamForma(TekProm.TipoviMaski.gusta)

        NovContainer(pnlLev)

        NovBezGroup()

        DodPoleMe("prazen", 18, lblKlubKart, chKlubKart)
        DodPoleMe("m-tipkor", 3, lblTipKartKor, txtTipKartKor)
        NadoluTekMe(0.5)
        ' The field is drawn two units narrower than the configured card code length. For example,
        ' a length of 10 gives a width of 8.
        DodPoleMe("p-korisnik", TekParam.KartKor_Dolz_Sifra - 2, lblKart, txtKart)


        DodPoleMe("prazen", 18, lblPoSmetki, chPoSmetki)

        NadoluTekMe(0.5)
        DodPoleMe("m-datdok", 8, lblOd, txtOd)
        DodPoleMeDesnoTxt(1, 8, lblOd, txtDo)
        DodPoleMe("prazen", 10, lblch, chSite)

        ' Activity dates and the article-only option are drawn only for JALVAREX. On other screens
        ' those controls exist but are never placed, so optSamoPoArt stays unchecked.
        If bTipIzvest = TipIzvest.Jalvarex Then
            DodPoleMe("dat-aktiv", 8, lblDatAkt, txtDatAkt)
            DodPoleMeDesnoTxt(1, 8, lblDatAkt, txtDatAktDo)
            DodPoleMe("prazen", 10, lblchAkt, chSiteAkt)
        End If

        ZavrsiNovBezGroup()

        NovGroupRadio(grboxOpt, pnlLev, "p-prikaz_po")
        DodPoleRadio("kor-art", optArtikli)
        DodPoleRadio("p-detalno", optDetalno)
        DodPoleRadio("po-smetki", optSmetki)
        DodPoleRadio("p-pokorisnik", optKorisnici)
        DodPoleRadio(PrefixNeKod & "(Spec 1)", OptSpec1)
        DodPoleRadio(PrefixNeKod & "(Spec 2)", OptSpec2)
        If bTipIzvest = TipIzvest.Jalvarex Then
            DodPoleRadio("meni-art", optSamoPoArt)
        End If
        ' Bills is the preselected display option. A report run without changing it therefore
        ' sends TipPodatoci "Z".
        optSmetki.Checked = True
        ZavrsiGroupRadio(190)

        NovGroup(grBoxSistem, pnlLev, "prikazi-podatoci")
        DodPoleCheckBox("star-sistem", chkStarSistem)
        DodPoleCheckBox("nov-sistem", chkNovSistem)
        ' JALVAREX starts with the old system off and then hides the group below. It therefore
        ' always runs new-system only (StariNoviSistem "N").
        If bTipIzvest = TipIzvest.Jalvarex Then
            chkStarSistem.Checked = False
        Else
            chkStarSistem.Checked = True
        End If
        chkNovSistem.Checked = True

        ZavrsiGroupRadio(190)
        ' This uses grboxOpt's finished bounds to place the system group 20 pixels to its right at
        ' the same top. It must stay after ZavrsiGroupRadio has closed grboxOpt.
        grBoxSistem.Location = New Point(grboxOpt.Left + grboxOpt.Width + 20, grboxOpt.Top)
        If bTipIzvest = TipIzvest.Jalvarex Then
            grBoxSistem.Visible = False
        End If

        NovContainer(pnlDesen)
        ' The tab control is 550 units tall. The form height is fixed at 620 by TocnaVisina.
        NovTabCelAnchorGore(MojTabCel, 550)
        '' 1. Tab  - osnovni podatoci
        NovTabEden("prazen", MojTabOsnoven, Me.MojTabCel)
        NovContainer(MojTabOsnoven)

        NovBezGroup()
        DodPoleOpisMe("m-komint", 6, lblKartKom, txtKartKom, lblImeKartKom, 10)
        DodPoleMe("p-prom_oddo", 8, lblPromOd, txtPromOd)
        DodPoleMeDesnoTxt(1, 8, lblPromOd, txtPromDo)
        NadoluTekMe(1)
        DodPoleOpisMe("p-OE", 6, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)
        DodPoleOpisMe("p-gr_orged", 6, lblGOrgEd, txtGOrgEd, lblGImeOrgEd, 10)
        DodPoleMe("p-OE", 10, lblLstOE, lstOrgEd)
        NadoluTekMe(1.2)
        DodPoleMe("nacin-plak", 20, lblSifra_Nac, lstSifra_Nac)

        NadoluTekMe(0.5)
        DodPoleOpisMe("m-dobavuvac", 6, lblDob, txtDob, lblImeDob, 10)

        NadoluTekMe(0.5)
        DodPoleMe(AltIm.NajdiOpcImeMaska("Podgrupa"), 17, lblPodg, lstPodg)
        NadoluTekMe(2.2)
        DodPoleMe(AltIm.NajdiOpcImeMaska("Grupa"), 17, lblGrupa, lstGrupa)

        NadoluTekMe(2.2)
        DodPoleMe(AltIm.NajdiOpcImeMaska("brand"), 17, lblBrend, lstBrend)

        ZavrsiNovBezGroup()
        '2. Tab - drugi filtri
        NovTabEden("p-dr_filtri", Me.MojTabPrv, Me.MojTabCel)
        NovContainer(MojTabPrv)

        NovBezGroup()
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("p-art_od"), 6, lblArt, txtArt, lblImeArt, 10)
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("p-art_do"), 6, lblArtDo, txtArtDo, lblImeArtDo, 10)
        DodPoleMe("Lokacija", 10, lblLok, txtLok)
        DodPoleMe(AltIm.NajdiOpcImeMaska("p-pod_art1"), 18, lblADrugo1, lstADrugo1)
        DodPoleMe(AltIm.NajdiOpcImeMaska("p-pod_art2"), 18, lblADrugo2, lstADrugo2)
        DodPoleMe(AltIm.NajdiOpcImeMaska("p-pod_art3"), 18, lblADrugo3, lstADrugo3)
        DodPoleMe(AltIm.NajdiOpcImeMaska("p-pod_art4"), 18, lblADrugo4, lstADrugo4)
        DodPoleMe(AltIm.NajdiOpcImeMaska("p-pod_art5"), 18, lblADrugo5, lstADrugo5)
        DodPoleMe(AltIm.NajdiOpcImeMaska("p-pod_art6"), 18, lblADrugo6, lstADrugo6)
        DodPoleMe(AltIm.NajdiOpcImeMaska("p-pod_art7"), 18, lblADrugo7, lstADrugo7)
        DodPoleMe(AltIm.NajdiOpcImeMaska("zbbrand"), 18, lblZBrand, lstZBrand)


        ZavrsiNovBezGroup()
        DefContainer()

    End Sub

    ''' <summary>
    ''' Sets focus, default dates and captions, fills the check lists from their tables, and applies
    ''' the JALVAREX/SOS club-card presets.
    ''' </summary>
    Protected Overrides Sub DrugoLoad()
        Me.ActiveControl = txtKart
        ' Defaults the lower date to the first day of the current year. The upper date is left as
        ' the control gives it.
        txtOd.Value = DatVre.PrvDatumGod(Today)

        chSite.Text = modPrv.resTek.GetStrRob("p-check")
        chPoSmetki.Text = modPrv.resTek.GetStrRob("po-smetki")
        chKlubKart.Text = modPrv.resTek.GetStrRob("prik-klub-kart")
        ' Checking the box first lets CheckedChanged show the card type field. The type code is
        ' then taken from TekParam for SOS or JALVAREX; a general report leaves it to the user.
        If bTipIzvest = TipIzvest.Jalvarex OrElse bTipIzvest = TipIzvest.SOS Then
            chKlubKart.Checked = True
            If bTipIzvest = TipIzvest.SOS Then
                txtTipKartKor.Text = bTipKartKorSOS
            Else
                txtTipKartKor.Text = bTipKartKorJalvarex
            End If
        End If

        ' lstOrgEd is sized before it is filled. The other three lists are filled first and then
        ' given a height of 80.
        lstOrgEd.Height = 60
        lstOrgEd.Width = 200
        lstOrgEd.PopolniLista("OrgEd")

        lstPodg.PopolniLista("Podgrupi")
        lstPodg.Height = 80

        lstGrupa.PopolniLista("Grupi")
        lstGrupa.Height = 80

        lstBrend.PopolniLista("DrgPodel")
        lstBrend.Height = 80

        ' Brings the dependent fields in line with the club-card box, which is unchecked on a
        ' general report and checked for JALVAREX and SOS.
        CistoPrikZavisniPolinja()

        ' chSiteAkt is ticked after txtDatAkt.Value is set. Any ValueChanged untick caused by
        ' setting the date is therefore overridden, and the activity-date box starts ticked.
        chSiteAkt.Text = modPrv.resTek.GetStrRob("p-check")
        txtDatAkt.Value = DatVre.PrvDatumGod(Today)
        chSiteAkt.Checked = True
        ' This runs after CistoPrikZavisniPolinja, so the range and card-client fields start
        ' hidden even when JALVAREX or SOS has checked the club-card box. They only appear after
        ' that box is toggled.
        lblPromOd.Visible = False : txtPromOd.Visible = False : txtPromDo.Visible = False
        lblKartKom.Visible = False : lblImeKartKom.Visible = False : txtKartKom.Visible = False
    End Sub

    ''' <summary>
    ''' After confirmation, focus returns to the card field, the same field DrugoLoad focuses first.
    ''' </summary>
    Protected Overrides Sub NaknPoPotv()
        Me.ActiveControl = txtKart
    End Sub
    ''' <summary>
    ''' Fixed form height that matches the 550-unit tab control drawn in NacrtajEkran.
    ''' </summary>
    Protected Overrides Function TocnaVisina() As Integer
        Return 620
    End Function

    ''' <summary>
    ''' Validates the display/system combination, maps the control states to codes, resolves the
    ''' organisational units, and makes one call to SpecifPromPoKor. A rejected combination shows a
    ''' message and returns without calling the report.
    ''' </summary>
    Protected Overrides Sub IzvrsiPrikaz()
        Dim StariNoviSistem As String
        Dim SostPrezemiOE As String
        Dim KlubKart As DaNe
        Dim PotcinenOrgEd As String
        Dim lstPodCekirani, lstGrupCekirani, lstBrendCekirani, inizKat As String

        ' Groups and subgroups are sent in the quoted form. Brands, and later the checked
        ' organisational units, use DajCekiraniPoNovo. Each report parameter depends on the format
        ' it receives.
        lstPodCekirani = lstPodg.DajCekiraniSoNavodnici()
        lstGrupCekirani = lstGrupa.DajCekiraniSoNavodnici()

        lstBrendCekirani = lstBrend.DajCekiraniPoNovo()

        ' Display option to code: detailed "D", bills "Z", per card "K", Spec 1 "1", Spec 2 "2",
        ' article only "A". Articles has no branch and keeps the default "N", as does the case
        ' where nothing is checked. optSamoPoArt can only be checked on a JALVAREX screen, because
        ' only there is it placed.
        Dim TipPodatoci As String = "N"
        If Me.optDetalno.Checked = True Then
            TipPodatoci = "D"
        ElseIf Me.optSmetki.Checked = True Then
            TipPodatoci = "Z"
        ElseIf Me.optKorisnici.Checked = True Then
            TipPodatoci = "K"
        ElseIf Me.OptSpec1.Checked = True Then
            TipPodatoci = "1"
        ElseIf Me.OptSpec2.Checked = True Then
            TipPodatoci = "2"
        ElseIf optSamoPoArt.Checked = True Then
            TipPodatoci = "A"
        End If
        ' System code: both boxes ticked gives "D", old only gives "S", new only gives "N", and
        ' neither gives a message and no report. The old system also rejects the "N" and "D"
        ' display codes. For example, old ticked with Articles selected stops at the first
        ' message.
        StariNoviSistem = "D"

        If Me.chkStarSistem.Checked = True Then
            If TipPodatoci = "N" OrElse TipPodatoci = "D" Then
                MsgBox("Nema podatoci po artikli od stariot sistem")
                Exit Sub
            End If
            If Me.chkNovSistem.Checked = False Then
                StariNoviSistem = "S"
            End If
        Else
            If Me.chkNovSistem.Checked = True Then
                StariNoviSistem = "N"
            Else
                MsgBox("Selektiraj star / nov sistem")
                Exit Sub
            End If
        End If

        ' The club-card flag follows the checkbox directly. Da means the card type, range and
        ' card-client fields are in play.
        KlubKart = DaNe.Da
        If chKlubKart.Checked = False Then
            KlubKart = DaNe.Ne
        End If

        ' Suffix passed to the report for the two Spec options. Every other option sends an empty
        ' suffix.
        inizKat = ""
        If OptSpec1.Checked Then
            inizKat = "_spec1"
        ElseIf OptSpec2.Checked Then
            inizKat = "_spec2"
        End If

        ' Priority order: a single unit in txtOrgEd goes alone in SostPrezemiOE. Otherwise a group
        ' is expanded by BazaGrOrg into PotcinenOrgEd. Otherwise the checked list is used. At most
        ' one of the two strings is non-empty.
        SostPrezemiOE = "" : PotcinenOrgEd = ""
        If txtOrgEd.Text <> "" Then
            SostPrezemiOE = txtOrgEd.Text : PotcinenOrgEd = ""
        ElseIf txtGOrgEd.Text <> "" And txtOrgEd.Text = "" Then
            With New BazaGrOrg
                ' If the group code is not found as an existing record, PotcinenOrgEd stays empty
                ' and no unit filter comes from the group.
                If .Podigni(txtGOrgEd.Text, PodigniOpcii.Postoecki) = True Then
                    PotcinenOrgEd = .DajNizaOrgEd
                End If
            End With
            SostPrezemiOE = ""
        Else
            SostPrezemiOE = ""
            PotcinenOrgEd = lstOrgEd.DajCekiraniPoNovo()
        End If

        ' All arguments are positional. Adding or moving one means keeping this order matched to
        ' SpecifPromPoKor's parameter list. The seventeenth value is always DaNe.Da.
        IzvEdnost.SpecifPromPoKor(KadeIzv, SostPrezemiOE, chSite.Checked, txtOd.Value, txtDo.Value, _
                                  txtArt.Text, txtArtDo.Text, lstGrupCekirani, lstPodCekirani, _
                                  lstBrendCekirani, lstZBrand.SelektiranaSifra.Trim, _
                                  lstADrugo1.SelektiranaSifra.Trim, _
                                  lstADrugo2.SelektiranaSifra.Trim, _
                                  lstADrugo3.SelektiranaSifra.Trim, _
                                  lstADrugo4.SelektiranaSifra.Trim, _
                                  lstADrugo5.SelektiranaSifra.Trim, _
                                  lstADrugo6.SelektiranaSifra.Trim, _
                                  lstADrugo7.SelektiranaSifra.Trim, _
                                  txtOper.Text, txtGrp_Kasa.Text, _
                                  txtBrKasa.Text, _
                                  lstSifra_Nac.SelektiranaSifra.Trim, _
                                  txtKart.Text, TipPodatoci, DaNe.Da, _
                                  KlubKart, txtTipKartKor.Text, StariNoviSistem, _
                                  inizKat, txtDob.Text, PotcinenOrgEd, chSiteAkt.Checked, _
                                  txtDatAkt.Value, txtDatAktDo.Value, txtKartKom.Text, _
                                  txtPromOd.Text, txtPromDo.Text, txtLok.Text.Trim)

    End Sub

    ''' <summary>
    ''' Each toggle of the club-card box re-applies the visibility and clearing rules. Checking the
    ''' box in DrugoLoad also runs this.
    ''' </summary>
    Private Sub chKlubKart_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chKlubKart.CheckedChanged
        CistoPrikZavisniPolinja()
    End Sub

    ''' <summary>
    ''' Unchecking clears the card type, range and card-client texts before hiding them. Hidden
    ''' fields then send empty strings to the report instead of values left from an earlier check.
    ''' </summary>
    Private Sub CistoPrikZavisniPolinja()
        If chKlubKart.Checked Then 'klubKart 
            lblTipKartKor.Visible = True : txtTipKartKor.Visible = True
            lblPromOd.Visible = True : txtPromOd.Visible = True : txtPromDo.Visible = True
            lblKartKom.Visible = True : lblImeKartKom.Visible = True : txtKartKom.Visible = True
        Else 'ne e klubKart 
            txtTipKartKor.Text = ""
            lblTipKartKor.Visible = False : txtTipKartKor.Visible = False
            txtPromOd.Text = "" : txtPromDo.Text = "" : txtKartKom.Text = ""
            lblPromOd.Visible = False : txtPromOd.Visible = False : txtPromDo.Visible = False
            lblKartKom.Visible = False : lblImeKartKom.Visible = False : txtKartKom.Visible = False
        End If
    End Sub
    ''' <summary>
    ''' Only "JALVAREX" and "SOS" select a special type. Any other string, including an empty one,
    ''' gives Generalen.
    ''' </summary>
    Private Sub OdrediTipIzvestaj(ByVal wTipIzvest As String)
        If wTipIzvest = "JALVAREX" Then
            bTipIzvest = TipIzvest.Jalvarex
        ElseIf wTipIzvest = "SOS" Then
            bTipIzvest = TipIzvest.SOS
        Else
            bTipIzvest = TipIzvest.Generalen
        End If

    End Sub

    ''' <summary>
    ''' Entering a single unit clears the check list and the group code. The branch order in
    ''' IzvrsiPrikaz then has only one source to read.
    ''' </summary>
    Private Sub txtOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOrgEd.Validated
        If txtOrgEd.Text <> "" Then
            lstOrgEd.Decekiraj()
            txtGOrgEd.Text = ""
        End If
    End Sub

    ''' <summary>
    ''' Entering a group clears the single unit and the check list. An empty group leaves the others
    ''' untouched.
    ''' </summary>
    Private Sub txtGOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtGOrgEd.Validated
        If txtGOrgEd.Text <> "" Then
            lstOrgEd.Decekiraj()
            txtOrgEd.Text = ""
        End If
    End Sub

    ''' <summary>
    ''' DaliECekirano is tested, so merely leaving the list with nothing checked does not clear the
    ''' two code fields.
    ''' </summary>
    Private Sub lstOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstOrgEd.Validated
        If lstOrgEd.DaliECekirano = True Then
            txtOrgEd.Text = ""
            txtGOrgEd.Text = ""
        End If
    End Sub

    ''' <summary>
    ''' Handles both ends of the document date range. Any change unticks chSite so that the typed
    ''' range is the one applied.
    ''' </summary>
    Private Sub txtOd_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOd.ValueChanged, txtDo.ValueChanged
        chSite.Checked = False
    End Sub

    ''' <summary>
    ''' Same rule for the activity dates. Changing either end unticks chSiteAkt.
    ''' </summary>
    Private Sub txtDatAkt_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDatAkt.ValueChanged, txtDatAktDo.ValueChanged
        chSiteAkt.Checked = False
    End Sub

    ''' <summary>
    ''' Only OdrediTipIzvestaj assigns a value. Generalen is also the default for any unrecognised
    ''' report string.
    ''' </summary>
    Private Enum TipIzvest
        Generalen = 0
        Jalvarex = 1
        SOS = 2
    End Enum



End Class

''' <summary>
''' Builds and runs the filter screen for the Kart, IOS, DevKart, DevIOS, Opomena and closed-items
''' (btnZatvStavki) reports, on the customer side or the supplier side depending on KupDob.
''' NacrtajEkran lays the controls out and DrugoLoad fills in defaults, captions and privilege
''' locks. The CheckedChanged and Validated handlers then show, hide and clear options so the screen
''' matches the chosen report button. IzvrsiPrikaz turns the control states into DaNe flags, letter
''' codes and date strings, and passes them to a single report routine picked by the buttons and
''' check boxes. NajdiPodZaDok loads the Opomena texts and the company header fields into this
''' form's fields, and an Opomena run passes those fields on.
''' </summary>
Public Class PodgKartIOS
    Inherits PodgOpst


    ''' <summary>
    ''' Created in PostaviPrivFilt during DrugoLoad, where RazresiPrivil is handed the whole form
    ''' together with AktMoznost.
    ''' </summary>
    Private cPrivFilt As PrivFilt

    ''' <summary>
    ''' Read from the settings when the form is created. IzvrsiPrikaz blanks it when chParBaza is
    ''' unchecked and reloads it from the same setting at its end, so each run starts from the
    ''' configured name. A blank setting also keeps chParBaza out of the layout in NacrtajEkran.
    ''' </summary>
    Private ImeParBaza As String = TekParam.ZemiStr("Paralelna_Baza")
    ''' <summary>
    ''' When this is "D", IzvrsiPrikaz shows the VnKto message and stops if txtKto is empty or only
    ''' spaces.
    ''' </summary>
    Private KtoMoraKartKup As String = TekParam.ZemiStr("Kto_Mora_KartKup")
    ''' <summary>
    ''' Trimmed so that a padded "D" still checks chIOSnaDatum by default in DrugoLoad.
    ''' </summary>
    Private IosDefNaDatum As String = TekParam.ZemiStr("Ios_Def_Na_Datum").Trim

    ''' <summary>
    ''' This field and the ones down to iLogoID are written only by NajdiPodZaDok, from the last row
    ''' it reads, and are passed unchanged to Opomena. A lookup that returns no rows leaves the
    ''' earlier values in place.
    ''' </summary>
    Private KoordKomint As Koordinati
    Private KoordLogo As Koordinati
    Private ImePret As String
    Private Adresa As String
    Private Mesto As String
    Private Ziro As String
    Private DDVBroj As String
    Private Banka As String
    Private Telefon As String
    Private EMail As String
    Private iLogoID As Integer

    Private WithEvents MojKomintent As New BazaKomint

    ''' <summary>
    ''' Set through KupDob; the code tests it for "K" and "D". It changes the layout, the default
    ''' accounts, the Izbor sent to the reports and ImeInterno, so it has to hold its value before
    ''' NacrtajEkran and DrugoLoad run for those to reflect it.
    ''' </summary>
    Private sKupDob As String

    ''' <summary>
    ''' With sKupDob "K", txtKto gets DefKonto and txtKtoKontra gets DefKontoDob; otherwise the pair
    ''' is swapped. While DevKart or DevIOS is selected, txtKto gets DevDefKonto or DevDefKontoDob
    ''' instead.
    ''' </summary>
    Private DefKonto As String = TekParam.ZemiStr("DefKonto")
    Private DefKontoDob As String = TekParam.ZemiStr("DefKontoDob")
    Private DevDefKonto As String = TekParam.ZemiStr("DevDefKonto")
    Private DevDefKontoDob As String = TekParam.ZemiStr("DevDefKontoDob")

    ''' <summary>
    ''' If these settings are empty, DrugoLoad replaces them with built-in texts chosen by
    ''' TekParam.Drzava. NajdiPodZaDok falls back to them for a returned row whose type is not OP,
    ''' OT or IZ.
    ''' </summary>
    Private OpomTekst2 As String = TekParam.ZemiStr("Opom_Tekst2")
    Private OpomTekst3 As String = TekParam.ZemiStr("Opom_Tekst3")

    ''' <summary>
    ''' The PodgOpst constructor gets an empty first argument and AktMoznost before the designer
    ''' controls are created.
    ''' </summary>
    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)

        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Putting sKupDob into the name keeps the customer and supplier variants apart; for example
    ''' ImeNaUserot "ab" with sKupDob "K" gives "abKKartIOS".
    ''' </summary>
    Protected Overrides Function ImeInterno() As String
        Return ImeNaUserot & sKupDob & "KartIOS"
    End Function

    Protected Overrides Function PregledKadeDef() As String
        Return "G"
    End Function

    ''' <summary>
    ''' Each Nov* call opens a container or group and is closed by its matching Zavrsi* call before
    ''' the next one opens; the DodPole* calls in between add label and input pairs to the group
    ''' that is open.
    ''' </summary>
    Protected Overrides Sub NacrtajEkran()

        GreskaProv.ContainerControl = Me

        OpstiPodatociForma("meni-ios", 550, TekProm.fontTekNum, 9, 880)
        Call SetirajParamForma(TekProm.TipoviMaski.Gusta)

        NovContainer(pnlLev)
        ' The report-type radio buttons. The one that is checked decides which routine
        ' IzvrsiPrikaz calls and which options the handlers below leave visible.
        NovGroupRadio(grboxKojaKart, pnlLev, "prazen")
        DodPoleRadio("p-kart", btnKart)
        DodPoleRadio("p-dev_kart", btnDevKart)
        DodPoleRadio("p-ios", btnIos)
        DodPoleRadio("p-dev_ios", btnDevIOS)
        DodPoleRadio("p-opomena", btnOpomena)
        ' The Opomena choice is offered only on the customer screen (sKupDob "K"), matching the
        ' text tab that is built only for "K" below.
        If sKupDob <> "K" Then
            btnOpomena.Visible = False
        End If
        DodPoleRadio("p-zatv_stavki", btnZatvStavki)
        ZavrsiGroupRadio(190)

        NovBezGroup()
        DodPoleMe("prazen", 18, lblKupDob, chKupDob)

        DodPoleOpisMe("komint", 6, lblKomint, txtKomint, lblImeKomint, 10)

        DodPoleOpisMe("m-kto", 8, lblKto, txtKto, lblImeKto, 10)
        ' The contra account and its KF check box are laid out here but hidden in DrugoLoad.
        ' chKupDob_CheckedChanged and txtKtoKontra_Validated bring them back.
        DodPoleOpisMe("m-kto_anal", 8, lblKtoKontra, txtKtoKontra, lblImeKtoKontra, 10)
        DodPoleMe("prazen", 15, lblKFKtoKontra, chKFKtoKontra)

        ' Each Od/Do date pair has an "all" check box (chSite here, chSite1 and chSite2 below).
        ' While that box is checked, IzvrsiPrikaz leaves the pair's bounds unset.
        DodPoleMe("m-datdok", 8, lblOd, txtOd)
        DodPoleMeDesnoTxt(1, 8, lblOd, txtDo)
        DodPoleMe("prazen", 10, lblch, chSite)

        ' A single OrgEd and an OrgEd group are alternatives: the Validated handlers clear one
        ' when the other is filled, and IzvrsiPrikaz uses OrgEd whenever it is not blank.
        DodPoleOpisMe("p-OE", 6, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)
        DodPoleOpisMe("p-gr_orged", 6, lblGOrgEd, txtGOrgEd, lblGImeOrgEd, 10)

        ' chParBaza is laid out only when a Paralelna_Baza name is configured.
        If ImeParBaza.Trim <> "" Then
            DodPoleMe("prazen", 20, lblParBaza, chParBaza)
            lblParBaza.AutoSize = True
        End If

        ' DrugoLoad moves this below grboxOpt, and IosNaDatVidlivost shows it only for IOS, DevIOS
        ' and Opomena.
        DodPoleMeDesno("prazen", 12, lblIOSnaDatum, chIOSnaDatum)
        lblIOSnaDatum.AutoSize = True

        ' The export option exists only when exp_napl_ios is "D". Its label is hidden and the box
        ' shifted right, so the box's own text stands in for the label.
        If TekParam.ZemiStr("exp_napl_ios") = "D" Then
            DodPoleMe("prazen", 20, lblExpNaplIOS, chkExpNaplIOS)
            chkExpNaplIOS.Text = resTek.GetStrRob("export-spec")
            chkExpNaplIOS.Left += 20
            lblExpNaplIOS.Visible = False
        End If


        ZavrsiNovBezGroup()

        ' grboxOpt holds the Opomena kind and the diary-save box. It is placed beside
        ' grboxKojaKart in DrugoLoad and shown only while btnOpomena is checked.
        NovGroupRadio(grboxOpt, pnlLev, "prazen")
        DodPoleRadio("p-opomena", optOpomena)
        DodPoleRadio("p-opom_tuzba", optPredTuzba)
        DodPoleRadio("p-izvod", optIzvod)
        DodPoleCheckBox("prazen", chZapisi)
        DodPoleCheckBox("p-samo_sosaldo", chSamoSaldo)
        ZavrsiGroupRadio(190)

        ' Selects which paid documents the closed-items report covers; the two boxes are combined
        ' into PlNapl and are shown only with btnZatvStavki.
        NovGroupCheckBox(grboxKoiFri, pnlLev, "p-koi_fakt")
        DodPoleCheckBox("p-celplat", chPlateni)
        DodPoleCheckBox("p-delplat", chDelPlat)
        ZavrsiGroupRadio(190)

        NovContainer(pnlDesen)
        NovTabCelAnchorGore(MojTabCel, 590)

        NovTabEden("prazen", MojTabOsnoven, MojTabCel)

        NovContainer(MojTabOsnoven)

        NovGroupRadio(grboxPoSto, MojTabOsnoven, "p-sortiraj")
        DodPoleRadio("p-po_datdok", optPoDatDok)
        DodPoleRadio("p-po_datdosp", optPoDatDosp)
        DodPoleRadio("p-po_datnal", optPoDatNal)
        ZavrsiGroupRadio(190)

        NovGroup(grboxPodr, "prazen")
        DodPoleOpis("m-val", 6, lblVal, txtVal, lblImeVal, 10)
        DodPoleOpis("p-TN", 6, lblTipNal, txtTipNal, lblImeTipNal, 10)
        DodPole("m-datnal", 8, lblDatNalOd, txtDatNalOd)
        DodPoleDesnoTxt(1, 8, lblDatNalOd, txtDatNalDo)
        DodPole("prazen", 10, lblch1, chSite1)
        DodPole("p-datdosp", 8, lblDatDospOd, txtDatDospOd)
        DodPoleDesnoTxt(1, 8, lblDatDospOd, txtDatDospDo)
        DodPole("prazen", 10, lblch1, chSite2)

        ' The patnik and division captions come from AltIm.NajdiOpcImeMaska rather than being used
        ' directly as resource keys.
        DodPoleOpis(AltIm.NajdiOpcImeMaska("p-komerc"), 4, lblPatnik, txtPat, lblImePat, 10)
        DodPoleOpis(AltIm.NajdiOpcImeMaska("g-patnici"), 6, lblGPat, txtGPat, lblImeGPat, 10)

        DodPoleOpis(AltIm.NajdiOpcImeMaska("p-divizija"), 3, lblDivizija, txtDivizija, lblImeDivizija, 20)

        ' chPoDivizii is laid out only for DivizSpec "D" or "T", the same condition IzvrsiPrikaz
        ' checks before setting TrebaPodDiv.
        If TekParam.DivizSpec = "D" OrElse TekParam.DivizSpec = "T" Then
            DodPole("prazen", 18, lblPoDivizii, chPoDivizii)
        End If

        DodPole("prazen", 18, lblPoKonta, chPoKonta)
        DodPole("prazen", 18, lblProred, chProred)
        DodPole("prazen", 18, lblPoPatnik, chPoPatnik)
        DodPole("prazen", 18, lblGrpPoDiv, chGrpPoDiv)
        DodPole("prazen", 17, lblStavki1, chStavki1)
        DodPole("prazen", 17, lblStavki, chStavki)
        DodPole("prazen", 19, lblPrebienPrethProm, chPrebienPrethProm)
        ZavrsiGroup(400)

        ' chZatvFakt and chZatvUpl in this group are combined into StrZatvKind and are shown only
        ' while chZatv is checked.
        NovGroupCheckBox(grboxZatv, MojTabOsnoven, "p-kako_zatv")
        DodPoleCheckBox("p-prik", chZatv)
        DodPoleCheckBox("p-str_dolzi", chZatvFakt)
        DodPoleCheckBox("p-str_pobar", chZatvUpl)
        ZavrsiGroupCheckBox(190)

        ' The free-text tab for the Opomena headings and texts is built only on the customer
        ' screen, as with btnOpomena.
        If sKupDob = "K" Then
            'TabText
            NovTabEden("p-spec_tekst", MojTabPrv, MojTabCel)
            NovContainer(MojTabPrv)
            NovGroup(grboxTxt, MojTabPrv, "p-slob_tekst")

            DodPole("p-opomena", 16, lblNslOpomena, txtNslOpomena)
            DodPole("p-opom_tuzba", 16, lblNslOpomTuzba, txtNslOpomTuzba)
            DodPole("p-izvod", 16, lblNslIzvod, txtNslIzvod)

            ' txtTekstGore and txtTekstDolu receive the texts that NajdiPodZaDok loads. Their
            ' contents go to Opomena and, when chZapisi is on, into the diary row.
            DodPole("prazen", 34, lblTekstGore, txtTekstGore)
            Call NadoluTekMe(3.2)
            DodPole("prazen", 34, lblTekstDolu, txtTekstDolu)
            Call NadoluTekMe(3.2)
            ZavrsiGroup(400)
        End If

        Call DefContainer()

    End Sub

    ''' <summary>
    ''' Runs after the layout exists. Several assignments here raise this form's own handlers, so
    ''' their order matters, as traced at those steps.
    ''' </summary>
    Protected Overrides Sub DrugoLoad()

        lblPatnik.Visible = False
        txtPat.Visible = False
        lblImePat.Visible = False
        lblGPat.Visible = False
        txtGPat.Visible = False
        lblImeGPat.Visible = False

        ' Checking btnKart selects the Kart report. When this changes the state,
        ' btnKart_CheckedChanged runs and sets the visibility for that report, including the
        ' patnik fields hidden just above.
        Me.ActiveControl = btnKart
        btnKart.Checked = True

        chSite.Text = resTek.GetStrRob("p-check")
        lblch.Top = chSite.Top
        chSite1.Text = resTek.GetStrRob("p-check")

        lblch1.Top = chSite1.Top
        ' Setting a date raises its pair's ValueChanged handler, which unchecks the matching "all"
        ' box. That is why chSite2 and chSite1 are checked again only after their dates are set
        ' below, while chSite ends unchecked once txtOd is set.
        txtDatNalOd.Value = PrvDatumGod(Now)

        txtDatDospOd.Value = PrvDatumGod("01.01.2000")

        chSite2.Text = resTek.GetStrRob("p-check")
        chSite2.Checked = True

        txtOd.Value = PrvDatumGod(Now)
        chSite1.CheckState = CheckState.Checked

        If sKupDob = "K" Then
            chKupDob.Text = resTek.GetStrRob("p-i_kako_dob")
        Else
            chKupDob.Text = resTek.GetStrRob("p-i_kako_kup")
        End If

        chKupDob.Font = New Font(fontTekNum, 9, FontStyle.Bold)

        chPoKonta.Text = resTek.GetStrRob("p-pokonta")

        lblVal.Visible = False
        txtVal.Visible = False

        chProred.Text = resTek.GetStrRob("p-prored")

        optPoDatDok.Checked = True

        ' Only empty settings are replaced. This happens before optOpomena is checked below,
        ' because that check loads texts and may fall back to these.
        If OpomTekst2 = "" Then
            If TekParam.Drzava = "CG" Then
                OpomTekst2 = "Va{ konto po na{im djelovodnim knjigama na dan _ godine pokazuje saldo * eura u na{u korist, koji se sastoji od slede}ih otvorenih stavki::"
                OpomTekst3 = "Zabjele{ka: Osporavamo stanje u cjelosti/djelimi~no _________ eura iz sljede}ih razloga"
            Else
                OpomTekst2 = "Va{eto konto po na{ite delovni knigi na den _ godina poka`uva saldo od * denari vo na{a korist, koe se sostoi od slednite otvoreni stavki:"
                OpomTekst3 = "Zabele{ka: Ja osporuvame sostojbata vo celost/delumno _________ denari od slednite pri~ini"
            End If
        End If


        ' Raises optOpomena_CheckedChanged, which queries sp_NajdiLogo during load and fills the
        ' text boxes and the company fields.
        optOpomena.Checked = True

        ' Appends the chKupDob caption set above to the contra-account label, so this step must
        ' follow that caption assignment.
        lblKtoKontra.Text &= chKupDob.Text

        lblKtoKontra.Visible = False
        txtKtoKontra.Visible = False
        lblImeKtoKontra.Visible = False

        chKFKtoKontra.Text = resTek.GetStrRob("p-kontra")

        lblKFKtoKontra.Visible = False
        chKFKtoKontra.Visible = False

        ' These are the same account defaults that the btnDevKart and btnDevIOS handlers restore
        ' when those buttons are unchecked.
        If sKupDob = "K" Then
            txtKto.Text = DefKonto
            txtKtoKontra.Text = DefKontoDob
        Else
            txtKto.Text = DefKontoDob
            txtKtoKontra.Text = DefKonto
        End If

        ' An IzborKonto privilege of "N" locks both account boxes at the defaults just set.
        If TekKorisnik.ProvPrivKoncept(Korisnik.PrivKoncept.IzborKonto).Trim = "N" Then
            txtKto.ReadOnly = True
            txtKtoKontra.ReadOnly = True
        End If


        ' A non-blank GrOrgIzv privilege forces that group and locks both OrgEd boxes. With
        ' txtOrgEd empty, IzvrsiPrikaz then always passes the group as StrNadKind.
        Dim GrOrgPrivil As String = TekKorisnik.ProvPrivKonceptTuga(Korisnik.PrivKoncept.GrOrgIzv).Trim

        If GrOrgPrivil <> "" Then
            txtOrgEd.Text = ""
            txtOrgEd.ReadOnly = True
            txtGOrgEd.Text = GrOrgPrivil
            txtGOrgEd.ReadOnly = True
        End If


        txtTekstDolu.Height = 100
        txtTekstGore.Height = 100
        txtTekstGore.Left = 5
        txtTekstDolu.Left = 5
        txtTekstGore.Font = New Font(TekProm.fontTek, 9)
        txtTekstDolu.Font = New Font(TekProm.fontTek, 9)

        lblTekstGore.Visible = False
        lblTekstDolu.Visible = False
        grboxTxt.Visible = False

        chZapisi.Checked = False
        ' Image.FromFile throws if save.ico is missing from the PatekaExe folder, so the load
        ' stops at this step in that case.
        chZapisi.Image = System.Drawing.Image.FromFile(PatekaExe & "save.ico")
        chZapisi.ImageAlign = ContentAlignment.BottomLeft
        chZapisi.Text = "      " & resTek.GetStrRob("priv-vnes")
        chZapisi.TextAlign = ContentAlignment.BottomLeft

        ' grboxOpt and grboxKoiFri share the spot to the right of grboxKojaKart. Each is shown
        ' only by its own report button, and those buttons belong to the same radio group.
        grboxOpt.Top = grboxKojaKart.Top
        grboxOpt.Left = grboxKojaKart.Left + grboxKojaKart.Width + 10
        grboxOpt.Visible = False

        chParBaza.Text = resTek.GetStrRob("p-par_baza")

        ' Placed just below grboxOpt. IosDefNaDatum "D" pre-checks it, but IzvrsiPrikaz honours it
        ' only for IOS, DevIOS and Opomena.
        With chIOSnaDatum
            .Text = resTek.GetStrRob("p-ios-do-datum")
            .Left = grboxOpt.Left
            .Top = grboxOpt.Top + grboxOpt.Height + 2
            If IosDefNaDatum = "D" Then .Checked = True
        End With

        lblParBaza.SendToBack()
        ' With both boxes checked, PlNapl keeps its default "M".
        chDelPlat.Checked = True
        chPlateni.Checked = True
        grboxKoiFri.Top = grboxKojaKart.Top
        grboxKoiFri.Left = grboxKojaKart.Left + grboxKojaKart.Width + 10
        grboxKoiFri.Visible = False
        grboxZatv.Left = grboxPoSto.Left + grboxPoSto.Width + 10
        grboxZatv.Top = grboxPoSto.Top

        ' With both sides checked, StrZatvKind becomes "S" once chZatv makes them matter.
        chZatvFakt.Checked = True
        chZatvFakt.Visible = False
        chZatvUpl.Checked = True
        chZatvUpl.Visible = False

        chParBaza.Left += 20

        ' chStavki feeds DaNeBezStavki and is shown only for the DevKart and DevIOS buttons;
        ' chStavki1 feeds DaNeZatvStavki and is shown only with chPoPatnik.
        chStavki.Checked = True
        chStavki.Text = resTek.GetStrRob("p-stavki")
        chStavki.Visible = False

        chStavki1.Checked = True
        chStavki1.Text = resTek.GetStrRob("p-stavki")
        chStavki1.Visible = False

        chPoPatnik.Text = resTek.GetStrRob("p-group_by") & " " & resTek.GetStrRob("m-patnik").ToLower
        chGrpPoDiv.Text = resTek.GetStrRob("p-group_by") & " " & resTek.GetStrRob("p-divizija").ToLower
        chPoDivizii.Text = AltIm.NajdiOpcImeMaska("p-podiv")
        chPrebienPrethProm.Text = resTek.GetStrRob("prik-preb-prethprom")

        MojTabCel.Top -= 20

        ' Brings chIOSnaDatum's visibility in line with the report button checked above.
        IosNaDatVidlivost()

        'Privilegii
        PostaviPrivFilt()

        ' Runs after PostaviPrivFilt, so the privilege filter sees the controls before they are
        ' renamed.
        IminjataPostavi()

    End Sub

    ''' <summary>
    ''' Gives the filter controls and buttons short, fixed Name values; it is the last step of
    ''' DrugoLoad.
    ''' </summary>
    Private Sub IminjataPostavi()

        txtKomint.Name = "tKomint"
        txtOrgEd.Name = "tOrgEd"
        txtGOrgEd.Name = "tGOrgEd"
        txtKto.Name = "tKto"
        txtKtoKontra.Name = "tKtoKontra"
        txtVal.Name = "tVal"
        chKupDob.Name = "cKupDob"
        chKFKtoKontra.Name = "cKFKtoKontra"
        chZatv.Name = "cZatv"
        chZatvFakt.Name = "cZatvFakt"
        chZatvUpl.Name = "cZatvUpl"
        grboxZatv.Name = "gZatv"
        chPoKonta.Name = "cPoKonta"
        chProred.Name = "cProred"
        chZapisi.Name = "cZapisi"

        optPoDatDok.Name = "oPopDatDok"
        optPoDatDosp.Name = "oPopDatDosp"
        optPoDatNal.Name = "oPopDatNal"

        btnIos.Name = "oIOS"
        btnKart.Name = "oKart"
        btnDevIOS.Name = "oDevIOS"
        btnDevKart.Name = "oDevKart"
        btnOpomena.Name = "bOpomena"
        btnZatvStavki.Name = "bZatvStavki"
        optOpomena.Name = "oOpomena"
        optPredTuzba.Name = "oPredTuzba"
        optIzvod.Name = "oIzvod"
        grboxOpt.Name = "gOpt"
        grboxPoSto.Name = "gPoSto"
        chParBaza.Name = "cParBaza"
        btnEkran.Name = "bEkran"
        btnPreview.Name = "bPreview"
        btnPrint.Name = "bPrint"
        chPlateni.Name = "cPlateni"
        chDelPlat.Name = "cDelPlat"
        grboxKoiFri.Name = "gKoiFri"
        chStavki.Name = "cStavki"
        chSamoSaldo.Name = "cSamoSaldo"
        chPoPatnik.Name = "cPoPatnik"

        txtPat.Name = "tPat"
        txtGPat.Name = "tGPat"
        txtTipNal.Name = "tTipNal"
        txtDivizija.Name = "tDivizija"
        chPrebienPrethProm.Name = "cPrebienPrethProm"

        txtNslOpomTuzba.Name = "tNslOpomTuzba"
        txtNslOpomena.Name = "tNslOpomena"
        txtNslIzvod.Name = "tNslIzvod"

    End Sub

    ''' <summary>
    ''' After confirmation, focus moves to the control that ProveriKojECek returns for the
    ''' report-type group.
    ''' </summary>
    Protected Overrides Sub NaknPoPotv()
        Me.ActiveControl = ProveriKojECek(grboxKojaKart)
    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        Return ZgolemenaVisina(2.9)
    End Function

    ''' <summary>
    ''' Reads every option whether or not it is visible, which is why the handlers both clear and
    ''' hide options. The defaults declared below are what a report receives when the related
    ''' control is unchecked.
    ''' </summary>
    Protected Overrides Sub IzvrsiPrikaz()

        If KtoMoraKartKup = "D" AndAlso txtKto.Text.Trim = "" Then
            Call Msg.Por("VnKto")
            Exit Sub
        End If

        Dim DaNeIOS As DaNe = DaNe.Ne
        Dim DaNeZatv As DaNe = DaNe.Ne
        Dim PlNapl As String = "M"
        Dim Izbor As KupuvacDobavuvac = KupuvacDobavuvac.Kupuvac
        Dim DaNeProred As DaNe = DaNe.Ne
        Dim PodredNapl As Podreduvanje = Podreduvanje.PoDatDok
        Dim DaNePoKon As DaNe = DaNe.Ne
        Dim DaNeKFKtoKontra As DaNe = DaNe.Ne
        Dim OpomenaTekst As String = "O"
        Dim DaNeBezStavki As DaNe = DaNe.Ne
        Dim DaNeZatvStavki As DaNe = DaNe.Da
        Dim TrebaPodDiv As DaNe = DaNe.Ne
        Dim SamoSaldo As DaNe = DaNe.Ne
        Dim DaNePrebienPrethProm As DaNe = DaNe.Ne
        Dim IOSDatIsti As String = "N"

        Dim StrNadKind As String = ""
        Dim StrZatvKind As String = ""

        Dim IOSNadRo As String = ""

        Dim StrDatDspOd As String
        Dim StrDatDspDo As String

        Dim StrDatNalOd As String
        Dim StrDatNalDo As String

        Dim StrDatDokOd As String
        Dim StrDatDokDo As String
        Dim TipSimt As GrupirajPo = GrupirajPo.PoNisto

        ' A single OrgEd wins over the group: when txtOrgEd has a code, the group text is ignored
        ' and StrNadKind stays empty.
        If txtOrgEd.Text.Trim <> "" Then
            IOSNadRo = txtOrgEd.Text.Trim
            StrNadKind = ""
        Else
            IOSNadRo = ""
            StrNadKind = txtGOrgEd.Text.Trim
        End If

        ' If neither side is checked, StrZatvKind stays empty.
        If chZatvFakt.Checked = True And chZatvUpl.Checked = False Then
            StrZatvKind = "D"

        ElseIf chZatvFakt.Checked = False And chZatvUpl.Checked = True Then
            StrZatvKind = "P"

        ElseIf chZatvFakt.Checked = True And chZatvUpl.Checked = True Then
            StrZatvKind = "S"

        End If

        If btnIos.Checked = True Or btnDevIOS.Checked = True Then
            DaNeIOS = DaNe.Da
        End If

        ' A checked chKupDob overrides both the customer default and the supplier choice, giving
        ' IKupIDob.
        If sKupDob = "D" Then
            Izbor = KupuvacDobavuvac.Dobavuvac
        End If

        If chKupDob.Checked = True Then
            Izbor = KupuvacDobavuvac.IKupIDob
        End If

        If chProred.Checked = True Then
            DaNeProred = DaNe.Da
        End If

        ' For example, only chPlateni checked gives "P", only chDelPlat gives "N", neither gives
        ' "R", and both keep "M".
        If chPlateni.Checked = True And chDelPlat.Checked = False Then
            PlNapl = "P"
        ElseIf chPlateni.Checked = False And chDelPlat.Checked = True Then
            PlNapl = "N"
        ElseIf chPlateni.Checked = False And chDelPlat.Checked = False Then
            PlNapl = "R"
        End If

        ' While the "all" box is checked, these String locals are never assigned and are passed on
        ' as Nothing.
        If chSite.Checked = False Then
            StrDatDokOd = Convert.ToString(txtOd.Value)
            StrDatDokDo = Convert.ToString(txtDo.Value)
        End If

        If chSite1.Checked = False Then
            StrDatNalOd = Convert.ToString(txtDatNalOd.Value)
            StrDatNalDo = Convert.ToString(txtDatNalDo.Value)
        End If

        If chSite.Checked = False And chSite1.Checked = False Then
            Call Msg.Por("NeDatNalDatDok")
        End If

        If chSite2.Checked = False Then
            StrDatDspOd = Convert.ToString(txtDatDospOd.Value)
            StrDatDspDo = Convert.ToString(txtDatDospDo.Value)
        End If

        IOSDatIsti = "N"

        ' With chIOSnaDatum on for IOS, DevIOS or Opomena, IOSDatIsti becomes "D" and StrDatDokOd,
        ' StrDatNalOd and StrDatDspDo are emptied; the other bounds are kept.
        If chIOSnaDatum.Checked AndAlso BaraNekojVidIOS() Then
            IOSDatIsti = "D"
            StrDatDokOd = ""
            StrDatNalOd = ""
            StrDatDspDo = ""

        End If


        If chZatv.Checked = True Then
            DaNeZatv = DaNe.Da
        End If

        ' If neither of these buttons is checked, the default PoDatDok stays in place.
        If optPoDatDosp.Checked = True Then
            PodredNapl = Podreduvanje.PoDatum
        ElseIf optPoDatNal.Checked = True Then
            PodredNapl = Podreduvanje.PoDatNal
        End If

        ' OpomenaTekst "O", "T" or "I" follows the grboxOpt choice and is also written as Tip_Akt
        ' and Tip_SlAkt.
        If optPredTuzba.Checked = True Then
            OpomenaTekst = "T"
        ElseIf optIzvod.Checked = True Then
            OpomenaTekst = "I"
        End If

        If chPoKonta.Checked = True Then
            DaNePoKon = DaNe.Da
        End If

        If chKFKtoKontra.Checked = True Then
            DaNeKFKtoKontra = DaNe.Da
        End If

        ' Blanking the field here is undone at the end of this method.
        If chParBaza.Checked = False Then
            ImeParBaza = ""
        End If

        If chStavki.Checked = True Then
            DaNeBezStavki = DaNe.Da
        End If

        ' DaNeZatvStavki starts as Da; only an unchecked chStavki1 turns it off.
        If chStavki1.Checked = False Then
            DaNeZatvStavki = DaNe.Ne
        End If

        If chSamoSaldo.Checked = True Then
            SamoSaldo = DaNe.Da
        End If

        ' Needs DivizSpec "D" or "T" and either chPoDivizii or a division code; with any other
        ' DivizSpec, a typed code still leaves TrebaPodDiv as Ne.
        If (TekParam.DivizSpec = "D" OrElse TekParam.DivizSpec = "T") AndAlso _
           (chPoDivizii.Checked = True OrElse txtDivizija.Text <> "") Then
            TrebaPodDiv = DaNe.Da
        End If

        If chGrpPoDiv.Checked = True Then
            TipSimt = GrupirajPo.PoDivizii
        End If

        If chPrebienPrethProm.Checked = True Then
            DaNePrebienPrethProm = DaNe.Da
        End If
        ' The export box takes precedence over every report button; ExnNaplIOS gets the code "G"
        ' and trimmed texts.
        If chkExpNaplIOS.Checked Then
            ExnNaplIOS("G", txtKomint.Text.Trim, IOSNadRo, txtKto.Text.Trim, DaNeIOS, Izbor, StrDatDokOd, StrDatDokDo, StrDatNalOd, StrDatNalDo, StrNadKind, StrDatDspOd, StrDatDspDo, _
                      txtPat.Text.Trim, txtTipNal.Text.Trim, txtDivizija.Text.Trim, txtGPat.Text.Trim)
        ElseIf Not btnDevKart.Checked AndAlso Not btnDevIOS.Checked AndAlso Not btnOpomena.Checked Then

            ' For Kart and IOS, btnZatvStavki is checked first, then chKupDob, then chPoPatnik;
            ' plain KartIOS is the remaining case.
            If Not btnZatvStavki.Checked Then
                If Not chKupDob.Checked Then
                    ' A checked chPoPatnik routes to KartIOSPoPat, which is always passed DaNe.Ne
                    ' as its IOS flag and receives the patnik code but no TipNal.
                    If Not chPoPatnik.Checked Then
                        ' KartIOS gets the untrimmed komint, patnik, TipNal and division texts,
                        ' unlike the trimmed ones passed to ExnNaplIOS.
                        KartIOS(KadeIzv, txtKomint.Text, IOSNadRo, txtKto.Text.Trim, DaNeIOS, Izbor, StrDatDokOd, StrDatDokDo, StrDatNalOd, StrDatNalDo, DaNeZatv, StrNadKind, PodredNapl, DaNePoKon, StrDatDspOd, StrDatDspDo, DaNeProred, _
                                ImeParBaza, StrZatvKind, _
                                txtPat.Text, txtTipNal.Text, txtDivizija.Text, txtGPat.Text, TrebaPodDiv, _
                                TipSimt, DaNePrebienPrethProm, IOSDatIsti)

                    Else
                        'Pat
                        KartIOSPoPat(KadeIzv, txtKomint.Text, IOSNadRo, txtKto.Text.Trim, DaNe.Ne, Izbor, StrDatDokOd, StrDatDokDo, StrDatNalOd, StrDatNalDo, StrNadKind, PodredNapl, StrDatDspOd, StrDatDspDo, StrZatvKind, DaNeZatvStavki, txtPat.Text)
                    End If
                Else

                    ' Only KartKupDob receives the contra account and the KF flag.
                    KartKupDob(KadeIzv, txtKomint.Text, IOSNadRo, txtKto.Text.Trim, Izbor, StrDatDokOd, StrDatDokDo, StrDatNalOd, StrDatNalDo, DaNeIOS, StrNadKind, PodredNapl, StrDatDspOd, StrDatDspDo, txtKtoKontra.Text.Trim, DaNeKFKtoKontra, DaNeProred, ImeParBaza, txtTipNal.Text, txtDivizija.Text, TrebaPodDiv, DaNePrebienPrethProm)

                End If
            Else
                ' KartZatvStavki is the only routine that receives PlNapl.
                KartZatvStavki(KadeIzv, txtKomint.Text, IOSNadRo, txtKto.Text.Trim, StrDatDokOd, StrDatDokDo, StrDatNalOd, StrDatNalDo, StrNadKind, PodredNapl, StrDatDspOd, StrDatDspDo, PlNapl, Izbor)
            End If

        ElseIf btnOpomena.Checked Then

            ' The diary row is written before Opomena runs. If it fails, the exception message is
            ' shown and the Opomena call still follows.
            If chZapisi.Checked = True Then
                Try
                    'tuka SQL Naredba 
                    Dim SQLCmd As New SqlClient.SqlCommand
                    Dim IDDnevnik As Integer

                    With SQLCmd
                        .Connection = cn
                        .CommandType = CommandType.StoredProcedure
                        .CommandText = "sp_MaxIDDnevnik"
                        .Parameters.Clear()

                        .Parameters.Add(New System.Data.SqlClient.SqlParameter("@MaxIdDnevnik", SqlDbType.Int))
                        .Parameters("@MaxIdDnevnik").Direction = ParameterDirection.Output
                        .Parameters("@MaxIdDnevnik").Value = 0
                        .ExecuteNonQuery()

                        ' The new ID is the returned maximum plus one; for example, a maximum of
                        ' 41 stores the row as 42. The same command object is reused with its
                        ' parameters cleared.
                        IDDnevnik = Konv.ObjVoInt(.Parameters("@MaxIDDnevnik").Value) + 1
                        .CommandText = "sp_ZacuvajDnevnik"
                        .Parameters.Clear()

                        .Parameters.Add(New System.Data.SqlClient.SqlParameter("@IdDnevnik", IDDnevnik))
                        .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Sifra_Kup", txtKomint.Text))
                        ' Both action dates are today and both types carry OpomenaTekst; the upper
                        ' text goes to Opis_Akt and the lower text to Opis_SlAkt.
                        .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Datum_Akt", Today))
                        .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Opis_Akt", txtTekstGore.Text.Trim))
                        .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Tip_Akt", OpomenaTekst))
                        .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Datum_SlAkt", Today))
                        .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Opis_SlAkt", txtTekstDolu.Text.Trim))
                        .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Tip_SlAkt", OpomenaTekst))

                        .ExecuteNonQuery()
                    End With
                Catch exc As Exception
                    MsgBox(exc.Message)
                End Try
            End If
            ' Opomena receives the company header fields and the Koord boxes loaded by
            ' NajdiPodZaDok, together with the three Nsl headings.
            Opomena(KadeIzv, txtKomint.Text, IOSNadRo, txtKto.Text, StrDatDokOd, StrDatDokDo, StrDatNalOd, StrDatNalDo, StrNadKind, PodredNapl, StrDatDspOd, StrDatDspDo, txtTekstGore.Text, txtTekstDolu.Text, OpomenaTekst, SamoSaldo, KoordKomint, ImePret, Adresa, Mesto, Telefon, Ziro, Banka, DDVBroj, DaNePrebienPrethProm, iLogoID, KoordLogo, EMail, txtNslOpomena.Text.Trim, txtNslOpomTuzba.Text.Trim, txtNslIzvod.Text.Trim, ImeParBaza, IOSDatIsti)
        Else
            ' Reached for DevKart and DevIOS. It takes txtOrgEd directly rather than IOSNadRo, and
            ' their handlers hide the group box.
            DevKart(KadeIzv, txtKomint.Text, txtOrgEd.Text, txtKto.Text, Izbor, StrDatDokOd, StrDatDokDo, StrDatNalOd, StrDatNalDo, DaNeIOS, DaNeZatv, DaNePoKon, txtVal.Text, StrDatDspOd, StrDatDspDo, DaNeProred, DaNeBezStavki, txtDivizija.Text, TrebaPodDiv, IOSDatIsti, "")
        End If
        ' Restores the configured parallel database name for the next run.
        ImeParBaza = TekParam.ZemiStr("Paralelna_Baza")

    End Sub

    ''' <summary>
    ''' Editing either end of the range clears the "all" box, so the typed range is the one used.
    ''' </summary>
    Private Sub txtOd_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDo.ValueChanged, txtOd.ValueChanged
        chSite.CheckState = CheckState.Unchecked
    End Sub

    Private Sub txtDatNalOd_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDatNalDo.ValueChanged, txtDatNalOd.ValueChanged
        chSite1.CheckState = CheckState.Unchecked
    End Sub

    Private Sub txtDatDospOd_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDatDospDo.ValueChanged, txtDatDospOd.ValueChanged
        chSite2.CheckState = CheckState.Unchecked
    End Sub

    ''' <summary>
    ''' The combined view hides the closing, per-account, patnik and division-grouping options and
    ''' shows the contra account. Unchecking brings options back according to the selected report
    ''' button.
    ''' </summary>
    Private Sub chKupDob_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chKupDob.CheckedChanged

        If chKupDob.Checked = True Then

            chZatv.Checked = False
            grboxZatv.Visible = False

            chPoKonta.Checked = False
            chPoKonta.Visible = False

            lblKtoKontra.Visible = True
            txtKtoKontra.Visible = True
            lblImeKtoKontra.Visible = True

            chPoPatnik.Checked = False
            chPoPatnik.Visible = False

            chGrpPoDiv.Checked = False
            chGrpPoDiv.Visible = False

            lblPatnik.Visible = False
            txtPat.Text = ""
            txtPat.Visible = False
            lblImePat.Visible = False

            txtGPat.Text = ""
            txtGPat.Visible = False
            lblGPat.Visible = False
            lblImeGPat.Visible = False

            ' chZatv was cleared just above, so only chParBaza decides here.
            If chParBaza.Checked = False AndAlso chZatv.Checked = False Then
                lblDivizija.Visible = True
                txtDivizija.Visible = True
                lblImeDivizija.Visible = True
                chPoDivizii.Visible = True
            End If

        Else

            ' The closing group stays hidden while btnZatvStavki is selected.
            If Not btnZatvStavki.Checked Then grboxZatv.Visible = True

            chPoKonta.Visible = False

            lblKtoKontra.Visible = False
            txtKtoKontra.Visible = False
            lblImeKtoKontra.Visible = False

            If btnKart.Checked = True OrElse btnIos.Checked = True Then
                chParBaza.Visible = True

                lblDivizija.Visible = True
                txtDivizija.Visible = True
                lblImeDivizija.Visible = True

                If btnKart.Checked = True Then
                    chGrpPoDiv.Visible = True
                End If

                lblPatnik.Visible = True
                txtPat.Visible = True
                lblImePat.Visible = True
                lblGPat.Visible = True
                txtGPat.Visible = True
                lblImeGPat.Visible = True

            ElseIf btnOpomena.Checked = True Then
                chParBaza.Visible = True
            End If

        End If

    End Sub

    ''' <summary>
    ''' Entering DevKart shows the currency box and switches txtKto to the Dev default. It hides the
    ''' OrgEd group, sorting, TipNal, the contra account and the parallel base; leaving restores the
    ''' normal defaults and hides chStavki again.
    ''' </summary>
    Private Sub btnDevKart_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnDevKart.CheckedChanged

        If btnDevKart.Checked = True Then

            ' Options are unchecked or emptied as well as hidden, because IzvrsiPrikaz reads them
            ' whether or not they are visible.
            chKupDob.Checked = False
            chKupDob.Visible = False

            PrikaziCistoNaslov()

            lblGOrgEd.Visible = False
            txtGOrgEd.Visible = False

            grboxPoSto.Visible = False
            lblVal.Visible = True
            txtVal.Visible = True

            ' The due-date range stays visible only while closing is on.
            If Not chZatv.Checked Then
                lblDatDospOd.Visible = False
                txtDatDospOd.Visible = False
                txtDatDospDo.Visible = False
                chSite2.Visible = False
            End If

            lblKtoKontra.Visible = False
            txtKtoKontra.Visible = False
            lblImeKtoKontra.Visible = False

            lblKFKtoKontra.Visible = False
            chKFKtoKontra.Visible = False

            ' The Dev default accounts replace whatever was typed in txtKto.
            If sKupDob = "K" Then
                txtKto.Text = DevDefKonto
            Else
                txtKto.Text = DevDefKontoDob
            End If

            chParBaza.Checked = False
            chParBaza.Visible = False

            chStavki.Visible = True
            chStavki.Checked = True

            lblTipNal.Visible = False
            txtTipNal.Text = ""
            txtTipNal.Visible = False
            lblImeTipNal.Visible = False

            chPoDivizii.Visible = True

            chPrebienPrethProm.Checked = False
            chPrebienPrethProm.Visible = False

            If chParBaza.Checked = False AndAlso chZatv.Checked = False Then
                lblDivizija.Visible = True
                txtDivizija.Visible = True
                lblImeDivizija.Visible = True
                chPoDivizii.Visible = True
            End If

        Else

            lblVal.Visible = False
            txtVal.Visible = False

            grboxPoSto.Visible = True

            lblDatDospOd.Visible = True
            txtDatDospOd.Visible = True
            txtDatDospDo.Visible = True
            chSite2.Visible = True

            If sKupDob = "K" Then
                txtKto.Text = DefKonto
                txtKtoKontra.Text = DefKontoDob
            Else
                txtKto.Text = DefKontoDob
                txtKtoKontra.Text = DefKonto
            End If

            chStavki.Checked = False
            chStavki.Visible = False

            lblTipNal.Visible = True
            txtTipNal.Visible = True
            lblImeTipNal.Visible = True

            ' Outside DevKart the division split is switched off and hidden; other handlers show
            ' it again where allowed.
            chPoDivizii.Checked = False
            chPoDivizii.Visible = False

        End If

        IosNaDatVidlivost()
    End Sub

    ''' <summary>
    ''' Does the same switch as btnDevKart and also turns off closing and per-account options.
    ''' </summary>
    Private Sub btnDevIOS_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnDevIOS.CheckedChanged

        If btnDevIOS.Checked = True Then

            chKupDob.Checked = False
            chKupDob.Visible = False

            chZatv.Checked = False
            grboxZatv.Visible = False
            PrikaziCistoNaslov()

            lblGOrgEd.Visible = False
            txtGOrgEd.Visible = False

            grboxPoSto.Visible = False

            chPoKonta.Checked = False
            chPoKonta.Visible = False

            lblVal.Visible = True
            txtVal.Visible = True

            If Not chZatv.Checked Then
                lblDatDospOd.Visible = False
                txtDatDospOd.Visible = False
                txtDatDospDo.Visible = False
                chSite2.Visible = False
            End If
            lblKtoKontra.Visible = False
            txtKtoKontra.Visible = False
            lblImeKtoKontra.Visible = False

            lblKFKtoKontra.Visible = False
            chKFKtoKontra.Visible = False

            If sKupDob = "K" Then
                txtKto.Text = DevDefKonto
            Else
                txtKto.Text = DevDefKontoDob
            End If

            chParBaza.Checked = False
            chParBaza.Visible = False

            chStavki.Visible = True
            chStavki.Checked = True

            lblTipNal.Visible = False
            txtTipNal.Text = ""
            txtTipNal.Visible = False
            lblImeTipNal.Visible = False

            chPrebienPrethProm.Checked = False
            chPrebienPrethProm.Visible = False

        Else

            lblVal.Visible = False
            txtVal.Visible = False

            grboxPoSto.Visible = True

            chPoKonta.Visible = True

            lblDatDospOd.Visible = True
            txtDatDospOd.Visible = True
            txtDatDospDo.Visible = True
            chSite2.Visible = True

            If sKupDob = "K" Then
                txtKto.Text = DefKonto
                txtKtoKontra.Text = DefKontoDob
            Else
                txtKto.Text = DefKontoDob
                txtKtoKontra.Text = DefKonto
            End If

            chStavki.Checked = False
            chStavki.Visible = False

            lblTipNal.Visible = True
            txtTipNal.Visible = True
            lblImeTipNal.Visible = True

        End If

        IosNaDatVidlivost()
    End Sub

    ''' <summary>
    ''' Shows the full option set for Kart. Leaving Kart empties the patnik, patnik-group and
    ''' division values and unchecks their boxes before hiding them.
    ''' </summary>
    Private Sub btnKart_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnKart.CheckedChanged

        If btnKart.Checked = True Then

            chKupDob.Visible = True

            grboxZatv.Visible = True

            lblGOrgEd.Visible = True
            txtGOrgEd.Visible = True

            PrikaziCistoNaslov()

            chParBaza.Visible = True

            chPoPatnik.Visible = True

            chGrpPoDiv.Visible = True

            lblPatnik.Visible = True
            txtPat.Visible = True
            lblImePat.Visible = True

            lblGPat.Visible = True
            txtGPat.Visible = True
            lblImeGPat.Visible = True

            chPrebienPrethProm.Visible = True

            ' The division fields appear only when neither chParBaza nor chZatv is on, the same
            ' rule the other handlers apply.
            If chParBaza.Checked = False AndAlso chZatv.Checked = False Then
                lblDivizija.Visible = True
                txtDivizija.Visible = True
                lblImeDivizija.Visible = True
                chPoDivizii.Visible = True
            End If

        Else

            chPoPatnik.Checked = False
            chPoPatnik.Visible = False

            chGrpPoDiv.Checked = False
            chGrpPoDiv.Visible = False

            lblPatnik.Visible = False
            txtPat.Text = ""
            txtPat.Visible = False
            lblImePat.Visible = False

            txtGPat.Text = ""
            txtGPat.Visible = False
            lblGPat.Visible = False
            lblImeGPat.Visible = False

            lblDivizija.Visible = False
            txtDivizija.Text = ""
            txtDivizija.Visible = False
            lblImeDivizija.Visible = False

            chPoDivizii.Checked = False
            chPoDivizii.Visible = False

        End If

        IosNaDatVidlivost()
    End Sub

    ''' <summary>
    ''' Runs when focus leaves the box, not on every click. A checked box clears and hides the
    ''' patnik grouping, the division grouping and TipNal.
    ''' </summary>
    Private Sub chParBaza_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles chParBaza.Validated

        If chParBaza.Checked = True Then

            chPoPatnik.Checked = False
            chPoPatnik.Visible = False
            chGrpPoDiv.Checked = False
            chGrpPoDiv.Visible = False

            lblTipNal.Visible = False
            txtTipNal.Text = ""
            txtTipNal.Visible = False
            lblImeTipNal.Visible = False

        Else
            lblTipNal.Visible = True
            txtTipNal.Visible = True
            lblImeTipNal.Visible = True
        End If

    End Sub

    ''' <summary>
    ''' Shows the Kart-like options for IOS without the per-account split; leaving IOS empties and
    ''' hides the patnik and division values.
    ''' </summary>
    Private Sub btnIOS_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnIos.CheckedChanged

        If btnIos.Checked = True Then

            chKupDob.Visible = True

            grboxZatv.Visible = True

            lblGOrgEd.Visible = True
            txtGOrgEd.Visible = True

            PrikaziCistoNaslov()

            chPoKonta.Checked = False
            chPoKonta.Visible = False

            chParBaza.Visible = True

            lblPatnik.Visible = True
            txtPat.Visible = True
            lblImePat.Visible = True
            lblGPat.Visible = True
            txtGPat.Visible = True
            lblImeGPat.Visible = True

            chPrebienPrethProm.Visible = True

            ' Unlike btnKart, this does not show chPoDivizii for IOS.
            If chParBaza.Checked = False AndAlso chZatv.Checked = False Then
                lblDivizija.Visible = True
                txtDivizija.Visible = True
                lblImeDivizija.Visible = True
            End If


        Else

            chPoKonta.Visible = True
            lblDivizija.Visible = False
            txtDivizija.Text = ""
            txtDivizija.Visible = False
            lblImeDivizija.Visible = False

            lblPatnik.Visible = False
            txtPat.Text = ""
            txtPat.Visible = False
            lblImePat.Visible = False

            txtGPat.Text = ""
            txtGPat.Visible = False
            lblGPat.Visible = False
            lblImeGPat.Visible = False

        End If

        IosNaDatVidlivost()
    End Sub

    ''' <summary>
    ''' Shows grboxOpt and the text group for Opomena. It clears and hides chKupDob, closing, TipNal
    ''' and the per-account split.
    ''' </summary>
    Private Sub btnOpomena_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnOpomena.CheckedChanged

        If btnOpomena.Checked = True Then

            lblGOrgEd.Visible = True
            txtGOrgEd.Visible = True

            PrikaziCistoNaslov()

            chPoKonta.Checked = False
            chPoKonta.Visible = False

            grboxOpt.Visible = True

            chProred.Visible = False

            chKupDob.Checked = False
            chKupDob.Visible = False

            grboxTxt.Visible = True

            chZatv.Checked = False
            grboxZatv.Visible = False

            lblTipNal.Visible = False
            txtTipNal.Text = ""
            txtTipNal.Visible = False
            lblImeTipNal.Visible = False

            chPrebienPrethProm.Visible = True
            chParBaza.Visible = True

        Else

            chPoKonta.Visible = True

            grboxOpt.Visible = False
            chProred.Visible = True
            chKupDob.Visible = True
            grboxTxt.Visible = False
            grboxZatv.Visible = True

            lblTipNal.Visible = True
            txtTipNal.Visible = True
            lblImeTipNal.Visible = True

        End If

        IosNaDatVidlivost()
    End Sub

    ''' <summary>
    ''' Closing mode hides the OrgEd group, sorting, parallel base, patnik and division options and
    ''' reveals the two closing sides. Unchecking restores what the selected report button allows.
    ''' </summary>
    Private Sub chZatv_CheckStateChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chZatv.CheckStateChanged
        ' Zatvoreni stavki
        If chZatv.CheckState = CheckState.Checked Then

            lblGOrgEd.Visible = False
            txtGOrgEd.Visible = False

            grboxPoSto.Visible = False
            chPoKonta.Checked = False
            chPoKonta.Visible = False

            lblDatDospOd.Visible = True
            txtDatDospOd.Visible = True
            txtDatDospDo.Visible = True
            chSite2.Visible = True

            chParBaza.Checked = False
            chParBaza.Visible = False

            chZatvFakt.Visible = True
            chZatvUpl.Visible = True

            chPoPatnik.Checked = False
            chPoPatnik.Visible = False

            chGrpPoDiv.Checked = False
            chGrpPoDiv.Visible = False

            lblTipNal.Visible = False
            txtTipNal.Text = ""
            txtTipNal.Visible = False
            lblImeTipNal.Visible = False

            lblDivizija.Visible = False
            txtDivizija.Text = ""
            txtDivizija.Visible = False
            lblImeDivizija.Visible = False

            chPoDivizii.Checked = False
            chPoDivizii.Visible = False

        Else

            lblGOrgEd.Visible = True
            txtGOrgEd.Visible = True

            grboxPoSto.Visible = True
            chPoKonta.Visible = True

            If btnKart.Checked = True OrElse btnIos.Checked = True Then
                chParBaza.Visible = True

                lblDivizija.Visible = True
                txtDivizija.Visible = True
                lblImeDivizija.Visible = True

            ElseIf btnOpomena.Checked = True Then

                chParBaza.Visible = True

            End If

            ' chPoDivizii comes back only for Kart and DevKart, matching chParBaza_CheckedChanged.
            If btnKart.Checked = True OrElse btnDevKart.Checked = True Then
                chPoDivizii.Visible = True
            End If

            chZatvFakt.Visible = False
            chZatvUpl.Visible = False

            lblTipNal.Visible = True
            txtTipNal.Visible = True
            lblImeTipNal.Visible = True

        End If


    End Sub

    ''' <summary>
    ''' Filling OrgEd clears the group, and txtGOrgEd_Validated does the reverse, so leaving the box
    ''' that was filled last empties the other one.
    ''' </summary>
    Private Sub txtOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOrgEd.Validated
        If txtOrgEd.Text.Trim <> "" Then
            txtGOrgEd.Text = ""
        End If
    End Sub

    Private Sub txtGOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtGOrgEd.Validated
        If txtGOrgEd.Text.Trim <> "" Then
            txtOrgEd.Text = ""
        End If
    End Sub

    ''' <summary>
    ''' The KF box is shown only while a contra account is entered. Clearing the account also
    ''' unchecks the box, so DaNeKFKtoKontra falls back to Ne.
    ''' </summary>
    Private Sub txtKtoKontra_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtKtoKontra.Validated
        If txtKtoKontra.Text <> "" Then
            lblKFKtoKontra.Visible = True
            chKFKtoKontra.Visible = True
        Else
            lblKFKtoKontra.Visible = False
            chKFKtoKontra.Checked = False
            chKFKtoKontra.Visible = False
        End If
    End Sub


    ''' <summary>
    ''' Each Opomena kind loads its own template code (OP here, OT and IZ below), replacing the
    ''' texts in both boxes.
    ''' </summary>
    Private Sub optOpomena_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles optOpomena.CheckedChanged

        If optOpomena.Checked Then
            chPrebienPrethProm.Visible = True


            NajdiPodZaDok("OP")
        End If

    End Sub

    Private Sub optPredTuzba_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles optPredTuzba.CheckedChanged
        If optPredTuzba.Checked Then
            NajdiPodZaDok("OT")
        End If
    End Sub

    Private Sub optIzvod_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles optIzvod.CheckedChanged
        If optIzvod.Checked Then
            NajdiPodZaDok("IZ")
        End If
    End Sub

    ''' <summary>
    ''' Clears both boxes and asks sp_NajdiLogo for TipObr with no OE or document. Every returned
    ''' row is copied into the boxes and fields, so the last row wins. Returns whether any row came
    ''' back; with none, the boxes stay empty and the fields keep earlier values.
    ''' </summary>
    Private Function NajdiPodZaDok(ByVal TipObr As String) As Boolean
        Dim rSqlcmd As New SqlClient.SqlCommand
        Dim rReader As SqlClient.SqlDataReader
        Dim Pronajden As Boolean = False

        txtTekstGore.Text = ""
        txtTekstDolu.Text = ""

        With rSqlcmd
            .Connection = cn
            .CommandTimeout = TimeOutStd()
            .CommandType = CommandType.StoredProcedure
            .CommandText = "sp_NajdiLogo"
            .Parameters.Clear()
            .Parameters.Add(New SqlClient.SqlParameter("@TipObr", TipObr))
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OE", DBNull.Value))
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Dok", DBNull.Value))
            rReader = .ExecuteReader
        End With

        With rReader
            While .Read

                ' TipObr is reused to hold the row's own type. A row of any other type gets the
                ' OpomTekst2 and OpomTekst3 texts instead of its TextDolu columns.
                TipObr = ObjVoStr(.Item("TipObr"))

                If TipObr = "OP" OrElse TipObr = "OT" OrElse TipObr = "IZ" Then
                    txtTekstGore.Text = ObjVoStr(.Item("TextDolu2"))
                    txtTekstDolu.Text = ObjVoStr(.Item("TextDolu3"))
                Else
                    txtTekstGore.Text = OpomTekst2
                    txtTekstDolu.Text = OpomTekst3
                End If

                ImePret = ObjVoStr(.Item("ImePret"))
                Telefon = ObjVoStr(.Item("Telefon"))
                Banka = ObjVoStr(.Item("Banka"))
                Ziro = ObjVoStr(.Item("Ziro"))
                DDVBroj = ObjVoStr(.Item("DDVBroj"))
                Mesto = ObjVoStr(.Item("Mesto"))
                Adresa = ObjVoStr(.Item("Adresa"))
                iLogoID = ObjVoInt(.Item("LogoID"))
                EMail = ObjVoStr(.Item("EMail"))

                ' The position and size boxes for the partner block and the logo, both passed to
                ' Opomena.
                KoordKomint.Gore = ObjVoInt(.Item("TopKomint"))
                KoordKomint.Levo = ObjVoInt(.Item("LeftKomint"))
                KoordKomint.Sirina = ObjVoInt(.Item("SirinaKomint"))
                KoordKomint.Visina = ObjVoInt(.Item("VisinaKomint"))

                KoordLogo.Gore = ObjVoInt(.Item("TopLogo"))
                KoordLogo.Levo = ObjVoInt(.Item("LeftLogo"))
                KoordLogo.Sirina = ObjVoInt(.Item("SirinaLogo"))
                KoordLogo.Visina = ObjVoInt(.Item("VisinaLogo"))

                Pronajden = True
            End While
            .Close()
        End With

        Return Pronajden
    End Function

    ''' <summary>
    ''' The closed-items report hides the per-account split, spacing, closing, parallel base, TipNal
    ''' and preth-prom options and shows grboxKoiFri. Leaving it hides grboxKoiFri, grboxOpt and
    ''' grboxTxt again.
    ''' </summary>
    Private Sub btnZatvStavki_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnZatvStavki.CheckedChanged
        ' Zatvoreni stavki IOS

        If btnZatvStavki.Checked = True Then

            lblGOrgEd.Visible = True
            txtGOrgEd.Visible = True

            PrikaziCistoNaslov()

            chPoKonta.Checked = False
            chPoKonta.Visible = False

            ' grboxKoiFri feeds PlNapl, which only KartZatvStavki receives.
            grboxKoiFri.Visible = True
            chProred.Visible = False
            chZatv.Checked = False
            grboxZatv.Visible = False

            chParBaza.Checked = False
            chParBaza.Visible = False

            lblTipNal.Visible = False
            txtTipNal.Text = ""
            txtTipNal.Visible = False
            lblImeTipNal.Visible = False

            chPrebienPrethProm.Checked = False
            chPrebienPrethProm.Visible = False

        Else

            grboxKoiFri.Visible = False
            chPoKonta.Visible = True

            grboxOpt.Visible = False
            chProred.Visible = True

            grboxTxt.Visible = False

            grboxZatv.Visible = True

            lblTipNal.Visible = True
            txtTipNal.Visible = True
            lblImeTipNal.Visible = True


        End If
        IosNaDatVidlivost()
    End Sub


    ''' <summary>
    ''' KartIOSPoPat takes no TipNal, so TipNal is cleared and hidden. chStavki1 appears for
    ''' DaNeZatvStavki, and chGrpPoDiv is turned off because the two groupings exclude each other.
    ''' </summary>
    Private Sub chPoPatnik_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chPoPatnik.CheckedChanged

        If chPoPatnik.Checked = True Then

            chStavki1.Visible = True

            lblTipNal.Visible = False
            txtTipNal.Text = ""
            txtTipNal.Visible = False
            lblImeTipNal.Visible = False

            chGrpPoDiv.Checked = False


        Else

            chStavki1.Checked = False
            chStavki1.Visible = False

            lblTipNal.Visible = True
            txtTipNal.Visible = True
            lblImeTipNal.Visible = True
        End If


    End Sub

    ''' <summary>
    ''' A parallel base switches off the division split; unchecking it brings the split back only
    ''' for Kart and DevKart.
    ''' </summary>
    Private Sub chParBaza_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chParBaza.CheckedChanged

        If chParBaza.Checked Then
            chPoDivizii.Checked = False
            chPoDivizii.Visible = False
        ElseIf btnKart.Checked Or btnDevKart.Checked Then
            chPoDivizii.Visible = True
        End If

    End Sub

    ''' <summary>
    ''' The patnik and patnik-group codes exclude each other, like the OrgEd pair.
    ''' </summary>
    Private Sub txtPat_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPat.Validated
        If txtPat.Text <> "" Then txtGPat.Text = ""
    End Sub

    Private Sub txtGPat_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtGPat.Validated
        If txtGPat.Text <> "" Then txtPat.Text = ""
    End Sub

    ''' <summary>
    ''' Checking this clears chPoPatnik, so TipSimt PoDivizii never reaches the KartIOSPoPat path.
    ''' </summary>
    Private Sub chGrpPoDiv_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chGrpPoDiv.CheckedChanged
        If chGrpPoDiv.Checked = True Then chPoPatnik.Checked = False

    End Sub
    ''' <summary>
    ''' Decides between the customer ("K") and supplier ("D") behaviour of the whole screen.
    ''' </summary>
    Public Property KupDob() As String
        Get
            KupDob = sKupDob
        End Get
        Set(ByVal Value As String)
            sKupDob = Value
        End Set
    End Property


    Protected Overrides Function DefMeniLevo() As String()
        Return New String() {"", "a-kartdob", "a-specifkup", "a-specifdob", "a-analfindok", _
            "a-pregkomint", "a-ispfakt", "a-kalk", "h-F8p", "h-F11", "h-F12"}
    End Function

    ''' <summary>
    ''' Moves the document-from date back 7000 days (about 19 years). Through txtOd_ValueChanged
    ''' this also unchecks chSite, so the range is passed to ExnNaplIOS.
    ''' </summary>
    Private Sub chkExpNaplIOS_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkExpNaplIOS.CheckedChanged
        If chkExpNaplIOS.Checked Then
            txtOd.Value = Today.Date.AddDays(-7000)
        End If
    End Sub
    ''' <summary>
    ''' True for the IOS, DevIOS and Opomena buttons, the reports for which the on-date option
    ''' applies.
    ''' </summary>
    Private Function BaraNekojVidIOS() As Boolean
        Return btnIos.Checked OrElse btnDevIOS.Checked OrElse btnOpomena.Checked
    End Function
    ''' <summary>
    ''' Called at the end of every report-button handler and once in DrugoLoad, so the on-date
    ''' option follows the selected report.
    ''' </summary>
    Private Sub IosNaDatVidlivost()
        lblIOSnaDatum.Visible = BaraNekojVidIOS()
        chIOSnaDatum.Visible = BaraNekojVidIOS()
    End Sub

    ''' <summary>
    ''' Tags txtKomint with the Komint filter before RazresiPrivil is run on the whole form with
    ''' AktMoznost.
    ''' </summary>
    Private Sub PostaviPrivFilt()
        txtKomint.PrivFiltIme = PrivFilt.IminjaPrivil.Komint
        cPrivFilt = New PrivFilt
        cPrivFilt.RazresiPrivil(Me, AktMoznost)
    End Sub

End Class

''' <summary>
''' Collects options for printing article labels and hands them to a PecEtik object, in one of five
''' modes chosen through the Etik property before the form is drawn. NacrtajEkran builds a different
''' set of fields and option groups for each mode. DrugoLoad fills the defaults and moves the group
''' boxes into their final places. IzvrsiPrikaz turns the checked options into flags and code
''' strings and constructs PecEtik with the overload that fits the mode. In the "Zal" mode a
''' hand-picked article grid can replace the code range, and PolniArtStruktura then reads each
''' article through the sp_EtiketiArt procedure into TxtEtik records. The test button sets the
''' shared PecEtik.bTestEtiketa flag for one run, and IzvrsiPrikaz clears it again before every
''' return.
''' </summary>
Public Class PodgPecLabeli

    ''' <summary>
    ''' Error provider shared by txtOrgEd, txtSifraDok and txtKolkuMesta. NacrtajEkran makes this
    ''' form its container before any field is laid out.
    ''' </summary>
    Private GreskaProv As New ErrorProvider()
    ''' <summary>
    ''' Firm code, trimmed once when the form is created. Comparisons against fixed codes below
    ''' decide extra label types, the default price radio and whether prices are printed by default.
    ''' </summary>
    Private KojaFirma As String = TekParam.KojaFirma.Trim
    Private ProcitajKonfig As New Zemi
    ''' <summary>
    ''' Holds the main option groups on the right panel. MojTabPrv holds the declaration grid and is
    ''' added only when EtikDekl is "D".
    ''' </summary>
    Private WithEvents MojTabOsnoven As New OpstEdenTabPage("", TipoviEkrani.Podg)
    Private WithEvents MojTabPrv As New OpstEdenTabPage("", TipoviEkrani.Podg)
    Private lblOrgEd, lblImeOrgEd As New System.Windows.Forms.Label
    Private WithEvents txtOrgEd As New TugaSifra("OrgEd", 6, lblImeOrgEd, GreskaProv)
    ''' <summary>
    ''' In the "Razl" mode the displayed texts of the checked boxes are joined into a quoted list.
    ''' opt902 also controls whether chAkcProd is shown.
    ''' </summary>
    Private WithEvents opt902, opt903, opt904 As New OpstCheckBox
    Private lblOd, lblDo, lblCh As New System.Windows.Forms.Label
    Private WithEvents txtOd As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private WithEvents txtDo As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private chSite As New OpstCheckBox
    Private lblArt As New System.Windows.Forms.Label
    Private lblArt2 As New System.Windows.Forms.Label
    Private lblImeArt As New System.Windows.Forms.Label
    Private lblImeArt2 As New System.Windows.Forms.Label
    ''' <summary>
    ''' Article code range used in "Razl" and "Zal". In "Zal" with numeric article codes, both
    ''' bounds are converted to integers to check how wide the range is.
    ''' </summary>
    Private WithEvents txtArtOd As New TugaSifra("KatArt", 6, lblImeArt, Nothing, True)
    Private WithEvents txtArtDo As New TugaSifra("KatArt", 6, lblImeArt2, Nothing, True)
    Private lblLMarg As New System.Windows.Forms.Label
    Private WithEvents txtLMarg As New NumTextBox
    Private lblBrEtik As New System.Windows.Forms.Label
    Private WithEvents txtBrEtik As New NumTextBox
    Private lblKom As New System.Windows.Forms.Label, lblImeKom As New System.Windows.Forms.Label
    Private WithEvents txtKom As New TugaSifra("Komint", 6, lblImeKom, Nothing)
    Private lblGr As New System.Windows.Forms.Label, lblImeGr As New System.Windows.Forms.Label
    Private WithEvents txtGr As New TugaSifra("Grupi", 3, lblImeGr, Nothing)
    Private lblPodg As New System.Windows.Forms.Label, lblImePodg As New System.Windows.Forms.Label
    Private WithEvents txtPodg As New TugaSifra("Podgrupi", 6, lblImePodg, Nothing)
    Private lblKolkuMesta As New System.Windows.Forms.Label
    ''' <summary>
    ''' Passed as SveMesta when chPocnuvaSo is checked. DrugoLoad starts it at "6".
    ''' </summary>
    Private WithEvents txtKolkuMesta As New StrTextBox(1, "23456", False, GreskaProv)
    Private lblOpisKolkuMesta As New System.Windows.Forms.Label
    Private lblPocnuvaSo As New System.Windows.Forms.Label
    Private WithEvents chPocnuvaSo As New OpstCheckBox
    Private lblLok As New System.Windows.Forms.Label
    Private WithEvents txtLok As New OpstTextBox
    Private lblSamoNaZal As New System.Windows.Forms.Label
    Private WithEvents chSamoNaZal As New OpstCheckBox
    Private lblZgol, lblNamal, lblSoDanok As New System.Windows.Forms.Label
    Private WithEvents chZgol, chNamal, chSoDanok As New OpstCheckBox
    Private lblPecCeni As New System.Windows.Forms.Label
    Private WithEvents chPecCeni As New OpstCheckBox
    Private lblPecIme As New System.Windows.Forms.Label
    Private WithEvents chPecIme As New OpstCheckBox
    Private WithEvents chPecBarKod As New OpstCheckBox
    Private WithEvents chPecStaraCena As New OpstCheckBox
    Private WithEvents chPecDekl As New OpstCheckBox
    Private grboxPecati, grboxSelect, grboxKoiArt As New System.Windows.Forms.GroupBox
    ''' <summary>
    ''' Mode string set through Etik. Every layout, default and print branch here tests it, so it
    ''' must be assigned before the form draws. A value outside the five tested ones draws only the
    ''' label type group and prints nothing.
    ''' </summary>
    Private sEtik As String

    Private lblDodStampac, lblStampac As New System.Windows.Forms.Label

    Private lblSifraDok, lblImeDok As New System.Windows.Forms.Label
    Private WithEvents txtSifraDok As New TugaSifra("TipDok", 6, lblImeDok, GreskaProv)
    Private lblTipNar, lblImeTipNar As New System.Windows.Forms.Label
    Private WithEvents txtTipNar As New TugaSifra("TipNarac", 6, lblImeTipNar, Nothing)
    Private lblBrDok As New System.Windows.Forms.Label
    Private WithEvents txtBrDok As New NumTextBox(NumTextBox.FormatirackiOpcii.NulaKakoBlank)
    Private lblBrDokDo As New System.Windows.Forms.Label
    Private WithEvents txtBrDokDo As New NumTextBox(NumTextBox.FormatirackiOpcii.NulaKakoBlank)
    Private lblVodNuli As New System.Windows.Forms.Label
    Private WithEvents chVodNuli As New OpstCheckBox
    Private lblBrVodNuli As New System.Windows.Forms.Label
    Private WithEvents txtBrVodNuli As New NumTextBox(NumTextBox.FormatirackiOpcii.NulaKakoBlank)
    Private lblPrOrgEd, lblPrImeOrgEd As New System.Windows.Forms.Label
    Private WithEvents txtPrOrgEd As New TugaSifra("OrgEd", 6, lblPrImeOrgEd, Nothing)
    Private WithEvents optSite, optNeNula, optPoz, optNeg As New OpstRadioButton

    ''' <summary>
    ''' Set to True when a grid editor (txtSifArt or txtDekl) gets focus. MozePreviewNavig reads it
    ''' to turn off preview navigation while a grid is being edited.
    ''' </summary>
    Private bGridAktiven As Boolean = False

    Private lblPoIzbor As New System.Windows.Forms.Label
    Private chPoIzbor As New OpstCheckBox
    Private txtImeArt As New OpstTextBox
    ''' <summary>
    ''' Editor for the Sifra column of lstArt. Its lookup fills txtImeArt, which is the editor of
    ''' the Ime column.
    ''' </summary>
    Private WithEvents txtSifArt As New TugaSifra("KatArt", 6, txtImeArt, Nothing)

    Private lblRbr As New System.Windows.Forms.Label
    Private WithEvents txtRBr As New NumTextBox(NumTextBox.FormatirackiOpcii.NulaKakoBlank)
    Private WithEvents txtRBrDo As New NumTextBox(NumTextBox.FormatirackiOpcii.NulaKakoBlank)
    ''' <summary>
    ''' Both grids are created only inside NacrtajEkran: lstArt only in the "Zal" mode, and lstDekl
    ''' only when EtikDekl is "D".
    ''' </summary>
    Private WithEvents lstArt As NasLstEd
    Private WithEvents lstDekl As NasLstEd

    ''' <summary>
    ''' Label type radios. IzvrsiPrikaz maps the checked one to the code string EtikKoja, and opt1,
    ''' checked by default, keeps the code "1".
    ''' </summary>
    Private WithEvents opt1 As New OpstRadioButton
    Private WithEvents opt2 As New OpstRadioButton
    Private WithEvents opt4 As New OpstRadioButton
    Private WithEvents opt5 As New OpstRadioButton
    Private WithEvents optA4 As New OpstRadioButton
    Private WithEvents optBA As New OpstRadioButton
    Private WithEvents opt2Ceni As New OpstRadioButton
    Private WithEvents optTac As New OpstRadioButton
    Private WithEvents optPaket As New OpstRadioButton
    Private WithEvents optDekl As New OpstRadioButton
    Private grboxKojaEtiketa As New System.Windows.Forms.GroupBox

    Private lblCeni As New System.Windows.Forms.Label
    Private WithEvents lstCeni As New OpstChkListBox
    Private lblCenaPak As New System.Windows.Forms.Label
    Private WithEvents lstCenaPak As New OpstChkListBox
    Private lblKolicPoDok As New System.Windows.Forms.Label
    Private WithEvents chKolicPoDok As New OpstCheckBox

    Private lblKolicPoZaliha As New System.Windows.Forms.Label
    Private WithEvents chKolicPoZaliha As New OpstCheckBox

    Private PocnuvaSo As String = TekParam.ZemiStr("PodgPocnuvaSo").Trim

    ''' <summary>
    ''' Main price choices. The numbered ones take their captions from the TekParam price titles,
    ''' and each is added only when its title is not blank.
    ''' </summary>
    Private WithEvents rbKatal, rbNPSCena As New OpstRadioButton
    Private WithEvents rbCenaNsl1 As New OpstRadioButton
    Private WithEvents rbCenaNsl2 As New OpstRadioButton
    Private WithEvents rbCenaNsl3 As New OpstRadioButton
    Private WithEvents rbCenaSpe As New OpstRadioButton
    Private WithEvents rbCenaKasa As New OpstRadioButton
    Private WithEvents rbKatalOdPriemDok As New OpstRadioButton
    Private grboxKojaCena As New System.Windows.Forms.GroupBox

    ''' <summary>
    ''' The same price choices for the old price printed with chPecStaraCena. IzvrsiPrikaz maps them
    ''' to CenaVidSt.
    ''' </summary>
    Private WithEvents rbKatalSt, rbNPSCenaSt As New OpstRadioButton
    Private WithEvents rbCenaNsl1St As New OpstRadioButton
    Private WithEvents rbCenaNsl2St As New OpstRadioButton
    Private WithEvents rbCenaNsl3St As New OpstRadioButton
    Private WithEvents rbCenaSpeSt As New OpstRadioButton
    Private WithEvents rbCenaKasaSt As New OpstRadioButton
    Private grboxKojaCenaSt As New System.Windows.Forms.GroupBox

    Private lblSlTxt As New System.Windows.Forms.Label
    Private WithEvents txtSlTxt As New OpstTextBox

    ''' <summary>
    ''' Filled by PolniArtStruktura with one entry per printed label. It is passed to PecEtik when
    ''' labels come from the hand-picked grid.
    ''' </summary>
    Private KojTekstEtiketa() As TxtEtik

    ''' <summary>
    ''' "D" adds the optDekl label type and the declaration tab with its grid.
    ''' </summary>
    Private EtikDekl As String = TekParam.ZemiStr("EtikDekl").Trim
    Private txtDekl As New OpstTextBox

    Private WithEvents optSiteCeni, optZgolCeni, optNamCeni As New OpstRadioButton
    Private WithEvents cmdTest As New System.Windows.Forms.Button

    Private lblAkcProd As New System.Windows.Forms.Label
    Private chAkcProd As New OpstCheckBox
    ''' <summary>
    ''' Operator codes left unchecked when lstOper is filled; every other operator starts checked.
    ''' </summary>
    Private PecEtikIsklOper As String = TekParam.ZemiStr("PecEtik_IsklOper").Trim
    Private lblOper As New System.Windows.Forms.Label
    Private WithEvents lstOper As New OpstChkListBox

    Private WithEvents optTekCena, optCenaOdNar As New OpstRadioButton
    ''' <summary>
    ''' "T" makes optTekCena the default in the "Nar" mode; any other value selects optCenaOdNar.
    ''' </summary>
    Private KojaCenaNar As String = Zemi.ZemiKonfig("EtikNarCena")

    ''' <summary>
    ''' "D" shows chPecDekl in the print group of the "Razl", "Kalk" and "Zal" modes.
    ''' </summary>
    Private PecDeklGol As String = Zemi.ZemiKonfig("PecDekl")
    ''' <summary>
    ''' "D" makes DrugoLoad leave the org unit field as drawn, with no default filled and no lock.
    ''' </summary>
    Private PecEtikOslOrged As String = Zemi.ZemiKonfig("PecEtik_OslOrgEd")

    Private Sub Pole_Enter(ByVal sender As Object, ByVal e As System.EventArgs)
        bGridAktiven = False

    End Sub
    ''' <summary>
    ''' Attached by DodajHandleri to the Enter events of both grid editors, so entering a grid turns
    ''' off preview navigation.
    ''' </summary>
    Private Sub Pole_Enter1(ByVal sender As Object, ByVal e As System.EventArgs)
        bGridAktiven = True
    End Sub

    ''' <summary>
    ''' Only forwards the menu option to the base form. The mode must still be set through Etik
    ''' before the screen is built.
    ''' </summary>
    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)

        'This call is required by Windows Form Designer.
        InitializeComponent()

    End Sub

    Protected Overrides Function ImeIzvestaj() As String
        Return ""
    End Function

    Protected Overrides Function DaliMozePrekin() As Boolean
        Return True
    End Function

    Protected Overrides Function DaliSamoPrinter() As Boolean
        Return True
    End Function

    ''' <summary>
    ''' Joins the current user's name with the mode, so the internal name differs per user and per
    ''' mode. An unset mode adds nothing to the name.
    ''' </summary>
    Protected Overrides Function ImeInterno() As String
        Return modPrv.ImeNaUserot & sEtik & "PecLabeli"
    End Function

    ''' <summary>
    ''' Builds the screen for the current mode. The helper calls place each field below the previous
    ''' one, so their order is the order on screen, and DrugoLoad later moves several group boxes to
    ''' sit side by side.
    ''' </summary>
    Protected Overrides Sub NacrtajEkran()
        Dim oFL As System.Drawing.Font
        ' Binds the error provider to this form before any field that reports through it is added.
        GreskaProv.ContainerControl = Me
        oFL = New Drawing.Font(TekProm.fontTekNum, 10)

        Dim fnt As System.Drawing.Font
        fnt = New Drawing.Font(TekProm.fontTek, 10)

        OpstiPodatociForma("meni-zal_po_oe", 550, TekProm.fontTekNum, 9, 880)

        SetirajParamForma(TekProm.TipoviMaski.Gusta)

        Controls.AddRange(New System.Windows.Forms.Control() {lblStampac, cmdTest})

        NovContainer(pnlLev)

        ' The label type group appears in every mode except "SerBr". opt5 is left out in "Razl",
        ' "Zal" gets three more types, and one firm code gets the package type in "Zal" and
        ' "Kalk".
        If sEtik <> "SerBr" Then

            NovGroupRadio(grboxKojaEtiketa, pnlLev, "prazen")
            DodPoleRadio("p-etik_gol", opt1)
            DodPoleRadio("p-etik_mal", opt2)
            DodPoleRadio("p-etik_mal_bar", opt4)

            If sEtik <> "Razl" Then
                DodPoleRadio("p-etik_extra", opt5)
            End If

            If sEtik = "Zal" Then
                DodPoleRadio("p-A4", optA4)
                DodPoleRadio("p-etik_soramka", optBA)
                DodPoleRadio("p-etik_2ceni", opt2Ceni)
                If KojaFirma = "BA" Then
                    DodPoleRadio("p-pak", optPaket)
                End If
            ElseIf sEtik = "Kalk" Then
                If KojaFirma = "BA" Then
                    DodPoleRadio("p-pak", optPaket)
                End If
            End If
            DodPoleRadio("p-etik_soimeart2", optTac)
            If EtikDekl = "D" Then
                DodPoleRadio("p-dekl", optDekl)

            End If

            ZavrsiGroupRadio(190)

        End If

        ' "Razl" layout: the left panel holds the org unit, article range, document code and
        ' number range, date, a quantity filter, free text, margin and label count, followed by
        ' the three code checkboxes. The right tab holds the print options and the filters.
        If sEtik = "Razl" Then
            NovBezGroup()

            NadoluTekMe(0.01)
            DodPoleOpisMe("p-OE", 6, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)

            DodPoleOpisMe("p-art_od", 8, lblArt, txtArtOd, lblImeArt, 10)
            DodPoleOpisMe("p-art_do", 8, lblArt2, txtArtDo, lblImeArt2, 10)

            DodPoleOpisMe("m-SifDok", 6, lblSifraDok, txtSifraDok, lblImeDok, 10)
            DodPoleMe("m-brdok", 6, lblBrDok, txtBrDok)
            DodPoleMeDesnoTxt(1, 6, lblBrDok, txtBrDokDo)

            DodPoleMe("m-datdok", 8, lblOd, txtOd)

            ' The caption is empty here; DrugoLoad sets the checkbox text from resources.
            DodPoleMe("prazen", 18, lblSamoNaZal, chSamoNaZal)
            DodPoleMe("p-slob_tekst", 15, lblSlTxt, txtSlTxt)

            DodPoleMe("p-lmarg", 6, lblLMarg, txtLMarg)
            DodPoleMe("p-br_lab", 6, lblBrEtik, txtBrEtik)

            ZavrsiNovBezGroup()

            NadoluTekMe(0.01)

            ' This group sits below the fields at first; DrugoLoad moves it next to the label type
            ' group.
            NovGroupCheckBox(grboxKoiArt, pnlLev, "p-sif_prom")
            DodPoleCheckBox("p-902", opt902)
            DodPoleCheckBox("p-903", opt903)
            DodPoleCheckBox("p-904", opt904)
            DodPoleCheckBox("p-akcija", chAkcProd)

            ZavrsiGroupCheckBox(190)


            ' From here fields go to the right panel, inside a tab anchored to the top.
            NovContainer(pnlDesen)


            NovTabCelAnchorGore(MojTabCel, 565)
            'nov tab 
            NovTabEden("prazen", MojTabOsnoven, MojTabCel)

            NovContainer(MojTabOsnoven)

            NovGroupCheckBox(grboxPecati, MojTabOsnoven, "p-pecati")

            DodPoleCheckBox("meni-cena", chPecCeni)
            DodPoleCheckBox("Ime", chPecIme)
            DodPoleCheckBox("p-bar", chPecBarKod)
            If sEtik = "Razl" Then
                DodPoleCheckBox("stara_cena", chPecStaraCena)
                DodPoleRadio("p-po_dok", rbKatal)
                DodPoleRadio("prazen", rbCenaNsl1St)
            End If
            If PecDeklGol = "D" Then
                DodPoleCheckBox("p-dekl", chPecDekl)
            End If

            DodPoleCheckBox("p-zgol", chZgol)
            DodPoleCheckBox("p-namal", chNamal)

            ZavrsiGroupCheckBox(190)

            NovGroup(grboxSelect, MojTabOsnoven, "prazen")

            ' lstOper is filled by PopolniListaOper once the form loads and again whenever the
            ' date is validated.
            DodPole("p-operator", 15, lblOper, lstOper)

            NadoluTekMe(2)

            DodPoleOpis("komint", 6, lblKom, txtKom, lblImeKom, 10)
            DodPoleOpis("Grupa", 6, lblGr, txtGr, lblImeGr, 10)
            DodPoleOpis(AltIm.NajdiOpcImeMaska("Podgrupa"), 6, lblPodg, txtPodg, lblImePodg, 10)
            DodPole("Lokacija", 10, lblLok, txtLok)

            ZavrsiGroup(400)
        ElseIf sEtik = "Kalk" Then
            NovBezGroup()

            NadoluTekMe(0.01)

            DodPoleOpisMe("p-OE", 6, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)
            DodPoleOpisMe("m-SifDok", 6, lblSifraDok, txtSifraDok, lblImeDok, 10)
            DodPoleMe("m-brdok", 6, lblBrDok, txtBrDok)

            ' Row number range inside the document, passed to PecEtik as text.
            DodPoleMe("m-rbr", 3, lblRbr, txtRBr)
            DodPoleMeDesnoTxt(1, 3, lblRbr, txtRBrDo)

            DodPoleMe("p-lmarg", 6, lblLMarg, txtLMarg)
            DodPoleMe("p-br_lab", 6, lblBrEtik, txtBrEtik)

            DodPoleMe("prazen", 18, lblKolicPoDok, chKolicPoDok)
            DodPoleMe("p-slob_tekst", 15, lblSlTxt, txtSlTxt)

            ZavrsiNovBezGroup()
            NovContainer(pnlDesen)


            NovTabCelAnchorGore(MojTabCel, 565)
            'nov tab 
            NovTabEden("prazen", MojTabOsnoven, MojTabCel)

            NovContainer(MojTabOsnoven)

            NovGroupRadio(grboxKojaCena, MojTabOsnoven, "meni-cena")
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
            DodPoleRadio("p-katal_cena", rbKatalOdPriemDok)

            ZavrsiGroupRadio(190)

            NovGroupRadio(grboxPecati, MojTabOsnoven, "p-pecati")
            DodPoleCheckBox("meni-cena", chPecCeni)
            DodPoleCheckBox("Ime", chPecIme)
            DodPoleCheckBox("p-bar", chPecBarKod)
            If PecDeklGol = "D" Then DodPoleCheckBox("p-dekl", chPecDekl)

            ' These three radios map to the three-state dssk flag in IzvrsiPrikaz.
            NadoluTekMe(0.5)
            DodPoleRadio("p-site_ceni", optSiteCeni)
            DodPoleRadio("p-zgol_ceni", optZgolCeni)
            DodPoleRadio("p-nam_ceni", optNamCeni)

            ZavrsiGroupRadio(190)


            NovBezGroup()
            NadoluTekMe(0.01)

            ' Second org unit code, passed to the "Kalk" PecEtik call right after the document
            ' number.
            DodPoleOpisMe("p-org_ed_prim", 6, lblPrOrgEd, txtPrOrgEd, lblPrImeOrgEd, 10)

            ZavrsiNovBezGroup()


            NovGroupRadio(grboxKojaCenaSt, MojTabOsnoven, "p-pecati")
            DodPoleCheckBox("stara_cena", chPecStaraCena)
            DodPoleRadio("p-po_dok", rbKatalSt)
            If TekParam.CenaNaslov1.ToString.Trim <> "" Then
                DodPoleRadio("prazen", rbCenaNsl1St)
            End If
            If TekParam.CenaNaslov2.ToString.Trim <> "" Then
                DodPoleRadio("prazen", rbCenaNsl2St)
            End If
            If TekParam.CenaNaslov3.ToString.Trim <> "" Then
                DodPoleRadio("prazen", rbCenaNsl3St)
            End If
            If TekParam.CenaNaslovSpe.ToString.Trim <> "" Then
                DodPoleRadio("prazen", rbCenaSpeSt)
            End If
            ZavrsiGroupRadio(190)


        ElseIf sEtik = "Nar" Then
            ' "Nar" layout: org unit, order type and number, label count, and a choice between the
            ' order price and the current price.
            NovBezGroup()

            NadoluTekMe(0.01)

            DodPoleOpisMe("p-OE", 6, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)

            DodPoleOpisMe("m-SifNar", 6, lblTipNar, txtTipNar, lblImeTipNar, 10)

            DodPoleMe("p-br_naracka", 6, lblBrDok, txtBrDok)
            DodPoleMe("p-br_lab", 6, lblBrEtik, txtBrEtik)

            DodPoleMe("prazen", 18, lblKolicPoDok, chKolicPoDok)

            ZavrsiNovBezGroup()

            NovContainer(pnlDesen)


            NovTabCelAnchorGore(MojTabCel, 585)
            'nov tab 
            NovTabEden("prazen", MojTabOsnoven, MojTabCel)

            NovContainer(MojTabOsnoven)


            NovGroupRadio(grboxPecati, MojTabOsnoven, "p-pecati")
            DodPoleCheckBox("meni-cena", chPecCeni)
            DodPoleRadio("cena_od_nar", optCenaOdNar)

            DodPoleRadio("tekcena", optTekCena)
            DodPoleCheckBox("Ime", chPecIme)
            DodPoleCheckBox("p-bar", chPecBarKod)
            ZavrsiGroupRadio(190)

        ElseIf sEtik = "SerBr" Then
            ' "SerBr" layout: only a number range and the leading zero options, with no right-hand
            ' tab.
            NovBezGroup()

            NadoluTekMe(0.01)

            DodPoleMe("broj", 6, lblBrDok, txtBrDok)
            DodPoleMeDesnoTxt(1, 6, lblBrDok, txtBrDokDo)

            DodPoleMe("prazen", 18, lblVodNuli, chVodNuli)
            DodPoleMe("broj", 3, lblBrVodNuli, txtBrVodNuli)


            ZavrsiNovBezGroup()

            NovContainer(pnlDesen)


        ElseIf sEtik = "Zal" Then
            ' "Zal" layout: org unit and article range, a stock filter group, a price group, and
            ' on the right the print options, filters, the hand-picked article grid and the old
            ' price group.
            NovBezGroup()

            DodPoleOpisMe("p-OE", 6, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)

            DodPoleOpisMe("p-art_od", 8, lblArt, txtArtOd, lblImeArt, 10)
            DodPoleOpisMe("p-art_do", 8, lblArt2, txtArtDo, lblImeArt2, 10)

            DodPoleMe("p-slob_tekst", 15, lblSlTxt, txtSlTxt)


            DodPoleMe("p-lmarg", 6, lblLMarg, txtLMarg)
            DodPoleMe("p-br_lab", 6, lblBrEtik, txtBrEtik)

            ZavrsiNovBezGroup()


            NovGroupRadio(grboxKoiArt, pnlLev, "prazen")

            DodPoleRadio("m-za_site", optSite)
            DodPoleRadio("p-nenula", optNeNula)
            DodPoleRadio("p-poz", optPoz)
            DodPoleRadio("p-neg", optNeg)
            ' Set after the radio is added so that only articles passing the default stock filter
            ' are labelled.
            optNeNula.Checked = True

            ZavrsiGroupRadio(190)

            NovGroupRadio(grboxKojaCena, pnlLev, "meni-cena")
            DodPoleRadio("p-katal_cena", rbKatal)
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
            ZavrsiGroupRadio(190)


            NovContainer(pnlDesen)


            NovTabCelAnchorGore(MojTabCel, 570)
            'nov tab 
            NovTabEden("prazen", MojTabOsnoven, MojTabCel)

            NovContainer(MojTabOsnoven)

            NovGroupCheckBox(grboxPecati, MojTabOsnoven, "p-pecati")
            DodPoleCheckBox("meni-cena", chPecCeni)
            DodPoleCheckBox("Ime", chPecIme)
            DodPoleCheckBox("p-bar", chPecBarKod)
            If PecDeklGol = "D" Then DodPoleCheckBox("p-dekl", chPecDekl)

            DodPoleCheckBox("p-etik_pozal", chKolicPoZaliha)

            ZavrsiGroupCheckBox(190)

            NovBezGroup()

            NadoluTekMe(0.01)
            DodPoleOpisMe("komint", 6, lblKom, txtKom, lblImeKom, 10)
            DodPoleOpisMe("Grupa", 6, lblGr, txtGr, lblImeGr, 10)
            ' The chPocnuvaSo checkbox and the txtKolkuMesta field appear only when the
            ' PodgPocnuvaSo setting is "D".
            If PocnuvaSo = "D" Then
                DodPoleMe("prazen", 10, lblPocnuvaSo, chPocnuvaSo)
            End If
            DodPoleOpisMe(AltIm.NajdiOpcImeMaska("Podgrupa"), 6, lblPodg, txtPodg, lblImePodg, 10)
            If PocnuvaSo = "D" Then
                DodPoleOpisMe("broj", 2, lblKolkuMesta, txtKolkuMesta, lblOpisKolkuMesta, 10)
            End If
            DodPoleMe("Lokacija", 10, lblLok, txtLok)

            NadoluTekMe(0.02)
            ' When checked, IzvrsiPrikaz ignores the range and filters and prints only the
            ' articles listed in the grid below.
            DodPoleMe("meni-art", 10, lblPoIzbor, chPoIzbor)

            ' Grid with a code column and a name column and one starting row. Handlers are
            ' attached before Pocni so the first focus already marks the grid as active.
            lstArt = New NasLstEd("lpop", 35, 365, 330, 165, Nothing, True, oFL, fnt)
            With lstArt
                .PocniCrtanje()
                .DodajKolona("Sifra", resTek.GetStrRob("Sifra"), txtSifArt, 80, False, Nothing)
                .DodajKolona("Ime", resTek.GetStrRob("Ime"), txtImeArt, 200, True, Nothing)
                .DodajRedica()
                .ZavrsiCrtanje()

                DodajHandleri()
                .Pocni()

            End With
            lstArt.MozeBrisenjeRed = True
            MojTabOsnoven.Controls.AddRange(New System.Windows.Forms.Control() {lstArt, txtSifArt, txtImeArt})

            ZavrsiNovBezGroup()

            NovGroupRadio(grboxKojaCenaSt, MojTabOsnoven, "p-pecati")

            DodPoleCheckBox("stara_cena", chPecStaraCena)

            DodPoleRadio("p-katal_cena", rbKatalSt)
            If TekParam.CenaNaslov1.ToString.Trim <> "" Then
                DodPoleRadio("prazen", rbCenaNsl1St)
            End If
            If TekParam.CenaNaslov2.ToString.Trim <> "" Then
                DodPoleRadio("prazen", rbCenaNsl2St)
            End If
            If TekParam.CenaNaslov3.ToString.Trim <> "" Then
                DodPoleRadio("prazen", rbCenaNsl3St)
            End If
            If TekParam.CenaNaslovSpe.ToString.Trim <> "" Then
                DodPoleRadio("prazen", rbCenaSpeSt)
            End If
            DodPoleRadio("p-ceni_kasa", rbCenaKasaSt)
            ZavrsiGroupRadio(190)
        End If


        ' Whenever EtikDekl is "D", a second tab holds a one-column text grid. DrugoLoad prefills
        ' it from DeklTekst.txt, and PolniDeklTekst collects it when the declaration label type is
        ' printed.
        If EtikDekl = "D" Then
            NovTabEden("p-dekl", MojTabPrv, MojTabCel)
            NovContainer(MojTabPrv)

            lstDekl = New NasLstEd("dekl", 10, 10, 350, 260, Nothing, True, oFL, fnt)
            With lstDekl
                .PocniCrtanje()
                .DodajKolona("Tekst", resTek.GetStrRob("p-dop_txt"), txtDekl, 340, False, Nothing)
                .DodajRedica()
                .ZavrsiCrtanje()
                ' Row callback for the declaration grid; OdiVoNovRed accepts every row.
                .PostaviCallBackRutini(AddressOf OdiVoNovRed)
                DodajHandleri()
                .Pocni()
            End With
            lstDekl.MozeBrisenjeRed = True
            MojTabPrv.Controls.AddRange(New System.Windows.Forms.Control() {lstDekl, txtDekl})

        End If

        DefContainer()
    End Sub

    Private Sub DodajHandleri()
        AddHandler txtSifArt.Enter, AddressOf Pole_Enter1
        AddHandler txtDekl.Enter, AddressOf Pole_Enter1

    End Sub

    ''' <summary>
    ''' Preview navigation is allowed only while no grid editor has focus.
    ''' </summary>
    Protected Overrides Function MozePreviewNavig() As Boolean
        If bGridAktiven Then
            Return False
        Else
            Return True

        End If

    End Function

    ''' <summary>
    ''' Returns True for any row index; the argument is not examined.
    ''' </summary>
    Private Function OdiVoNovRed(ByVal OdRed As Integer) As Boolean


        Return True

    End Function

    ''' <summary>
    ''' Runs after the screen is built. It sets focus and default values, moves group boxes relative
    ''' to each other, prefills the declaration grid and hides the base output buttons.
    ''' </summary>
    Protected Overrides Sub DrugoLoad()
        If sEtik = "SerBr" Then
            Me.ActiveControl = txtBrDok
        Else
            Me.ActiveControl = txtOrgEd
        End If

        If PecEtikOslOrged <> "D" Then
            ' A report restriction on the org unit wins: its code is filled in and locked.
            ' Otherwise the default org unit is used, or "1" when none is set.
            If Zemi.OgraniciSamoNaOrgedIzv <> "" Then
                txtOrgEd.Text = Zemi.OgraniciSamoNaOrgedIzv
                txtOrgEd.ReadOnly = True
            Else
                If TekParam.DefOrg <> "" Then
                    txtOrgEd.Text = TekParam.DefOrg
                Else
                    txtOrgEd.Text = "1"
                End If
            End If
        End If


        ' IzvrsiPrikaz converts both fields with CType, so they start with valid numbers: one
        ' label per article and a margin of 0.
        txtBrEtik.Text = "1"
        txtLMarg.Text = "0"

        cmdPrikazi.Image = Image.FromFile(PatekaExe & "printers2.ico")
        cmdPrikazi.Text = resTek.GetStrRob("p-pecati")

        chSamoNaZal.Text = resTek.GetStrRob("p-kolic_razl_odnula")

        opt1.Checked = True

        ' Moves the article filter group up, or in "Razl" places it to the right of the label type
        ' group, so groups drawn one under another end up side by side.
        If sEtik = "Zal" Then
            grboxKoiArt.Top = grboxKoiArt.Top - 220
        ElseIf sEtik = "Razl" Then
            grboxKoiArt.Top = grboxKojaEtiketa.Top
            grboxKoiArt.Left = grboxKojaEtiketa.Left + grboxKojaEtiketa.Width + 10
        Else
            grboxKoiArt.Top = grboxKoiArt.Top - 140
        End If

        chKolicPoDok.Text = resTek.GetStrRob("p-kol_po_dok")

        ' "Razl" uses a different caption for the label count. "SerBr" hides the leading zero
        ' count until chVodNuli is checked.
        If sEtik = "Razl" Then
            lblBrEtik.Text = resTek.GetStrRob("p-br_lab1")
        ElseIf sEtik = "SerBr" Then
            chVodNuli.Text = resTek.GetStrRob("p-vodnuli")
            lblBrVodNuli.Visible = False
            txtBrVodNuli.Visible = False
        End If

        If KojaFirma <> "CALNOREL" Then
            chPecCeni.Checked = True
        End If

        chPocnuvaSo.Text = resTek.GetStrRob("p-pocnuva_so")
        txtKolkuMesta.Text = "6"
        lblOpisKolkuMesta.Text = resTek.GetStrRob("p-kolku_mesta")

        chPoIzbor.Text = resTek.GetStrRob("p-po_izbor")

        ' Price printing is on unless the firm code matches one fixed value.
        chPecCeni.Checked = (KojaFirma <> "CALNOREL")
        chPecBarKod.Checked = True
        chPecIme.Checked = True

        ' Shows the configured printer name just above the print button.
        With lblStampac
            .Text = Zemi.ZemiKonfig("Stampac")
            .Left = cmdPrikazi.Left
            .Top = cmdPrikazi.Top - 20
            .BackColor = System.Drawing.Color.FromArgb(CType(204, Byte), CType(232, Byte), CType(214, Byte))
            .Font = New System.Drawing.Font("Tahoma", 10, FontStyle.Bold)
            .Width = 200
            .Height = 20
        End With

        rbKatal.Font = New Drawing.Font(TekProm.fontTek, 10)
        rbKatalSt.Font = New Drawing.Font(TekProm.fontTek, 10)

        ' One firm code defaults both price groups to the second named price; all others default
        ' to rbKatal and rbKatalSt.
        If KojaFirma = "TAC" Then
            rbCenaNsl2.Checked = True
            rbCenaNsl2St.Checked = True
        Else
            rbKatal.Checked = True
            rbKatalSt.Checked = True
        End If

        ' Captions come from the same TekParam titles that decided whether each radio was added.
        rbCenaNsl1.Font = New Drawing.Font(TekProm.fontTek, 10)
        rbCenaNsl1.Text = TekParam.CenaNaslov1
        rbCenaNsl2.Font = New Drawing.Font(TekProm.fontTek, 10)
        rbCenaNsl2.Text = TekParam.CenaNaslov2
        rbCenaNsl3.Font = New Drawing.Font(TekProm.fontTek, 10)
        rbCenaNsl3.Text = TekParam.CenaNaslov3
        rbCenaSpe.Font = New Drawing.Font(TekProm.fontTek, 10)
        rbCenaSpe.Text = TekParam.CenaNaslovSpe

        rbCenaNsl1St.Font = New Drawing.Font(TekProm.fontTek, 10)
        rbCenaNsl1St.Text = TekParam.CenaNaslov1
        rbCenaNsl2St.Font = New Drawing.Font(TekProm.fontTek, 10)
        rbCenaNsl2St.Text = TekParam.CenaNaslov2
        rbCenaNsl3St.Font = New Drawing.Font(TekProm.fontTek, 10)
        rbCenaNsl3St.Text = TekParam.CenaNaslov3
        rbCenaSpeSt.Font = New Drawing.Font(TekProm.fontTek, 10)
        rbCenaSpeSt.Text = TekParam.CenaNaslovSpe

        ' Outside "Kalk", the price group is moved beside the label type group ("Zal") or beside
        ' the article filter group (other modes).
        If sEtik <> "Kalk" Then
            If sEtik = "Zal" Then
                grboxKojaCena.Top = grboxKojaEtiketa.Top
                grboxKojaCena.Left = grboxKojaEtiketa.Left + grboxKojaEtiketa.Width + 10
            Else
                grboxKojaCena.Top = grboxKoiArt.Top
                grboxKojaCena.Left = grboxKoiArt.Left + grboxKoiArt.Width + 10
            End If


        End If

        If EtikDekl = "D" Then
            ' Reloads the declaration text saved by the last declaration print. Each line of the
            ' file becomes one grid row, and an empty row is added after them for new input.
            If System.IO.File.Exists(PatekaExe & "DeklTekst.txt") Then
                Dim objSR As System.IO.StreamReader
                Dim Sarr() As String
                Dim sPole() As String

                objSR = System.IO.File.OpenText(PatekaExe & "DeklTekst.txt")
                Sarr = Split(objSR.ReadToEnd, vbCrLf)
                objSR.Close()

                If Not IsNothing(Sarr) Then
                    Dim UM As Integer = UBound(Sarr)
                    Dim i As Integer
                    lstDekl.PocniCrtanje()
                    lstDekl.BrisiLista()

                    For i = 0 To UM
                        ReDim sPole(0)
                        sPole(0) = Sarr(i)
                        lstDekl.DodajRedica(sPole)

                    Next i
                    lstDekl.DodajRedica()
                    lstDekl.ZavrsiCrtanjeBezFokus()
                    lstDekl.PocniBezFokus()

                End If

            End If

        End If

        ' Test button, placed to the right of the close button. Its click runs a print with the
        ' test flag set.
        With cmdTest
            .Text = resTek.GetStrRob("p-test_etik")
            .TabStop = False
            .BackColor = System.Drawing.Color.FromArgb(CType(189, Byte), CType(189, Byte), CType(214, Byte))
            .FlatStyle = System.Windows.Forms.FlatStyle.Popup
            .Image = Image.FromFile(PatekaExe & "58.ico")
            .Top = cmdKraj.Top
            .Left = cmdKraj.Left + cmdKraj.Width + 40
            .Height = 40
            .Width = 80
            .ImageAlign = ContentAlignment.BottomRight
            .TextAlign = ContentAlignment.BottomLeft
            .Anchor = AnchorStyles.Bottom Or AnchorStyles.Left
        End With


        ' Default for the three-state price change choice, which leaves dssk at Nisto.
        optSiteCeni.Checked = True

        ' Aligns the promotion checkbox with opt902, shifted right. Its visibility then follows
        ' opt902 through opt902_CheckedChanged.
        chAkcProd.Top = opt902.Top
        chAkcProd.Left = chAkcProd.Left + 60
        chAkcProd.BringToFront()

        ' The old price group goes beside the print group in "Zal" and beside the main price group
        ' in the other modes.
        If sEtik = "Zal" Then
            grboxKojaCenaSt.Top = grboxPecati.Top - 20
            grboxKojaCenaSt.Left = grboxPecati.Left + grboxPecati.Width + 10
        Else
            grboxKojaCenaSt.Top = grboxKojaCena.Top
            grboxKojaCenaSt.Left = grboxKojaCena.Left + grboxKojaCena.Width + 10
        End If

        ' With both boxes checked, ZgolNam stays ZgolNamal in IzvrsiPrikaz.
        chZgol.Checked = True
        chNamal.Checked = True

        optTekCena.Left = optTekCena.Left + 30
        optCenaOdNar.Left = optCenaOdNar.Left + 30
        If KojaCenaNar = "T" Then
            optTekCena.Checked = True
        Else
            optCenaOdNar.Checked = True
        End If

        ' Output goes only to the printer, so the base screen, preview, export and text buttons
        ' are hidden, and their group box is shrunk and moved down.
        btnEkran.Visible = False
        btnPreview.Visible = False
        btnPrint.Visible = False
        btnXLS.Visible = False
        btnTxt.Visible = False

        grpKadePrikazi.Height = grpKadePrikazi.Height - 70
        grpKadePrikazi.Top = grpKadePrikazi.Top + 60

        grpKadePrikazi.Text = ""

        ' Checking opt902 fires its handler, which shows chAkcProd.
        opt902.Checked = True

        MojTabCel.Top = MojTabCel.Top - 20

        ' Fills the operator list for the date currently in txtOd and sizes the list box.
        If sEtik = "Razl" Then
            PopolniListaOper()

            'postavi golemina na lb
            lstOper.Height = 80
            lstOper.Width = 200

        End If

        IminjataPostavi()



    End Sub

    ''' <summary>
    ''' Gives the three code checkboxes fixed control names that do not depend on their displayed
    ''' text.
    ''' </summary>
    Private Sub IminjataPostavi()
        opt902.Name = "o902"
        opt903.Name = "o903"
        opt904.Name = "o904"

    End Sub

    Protected Overrides Sub NaknPoPotv()
        ' Returns focus to the first field of the mode, as DrugoLoad does.
        If sEtik = "SerBr" Then
            Me.ActiveControl = txtBrDok
        Else
            Me.ActiveControl = txtOrgEd
        End If

    End Sub


    Protected Overrides Function TocnaVisina() As Integer
        Return ZgolemenaVisina(2.9)
    End Function

    ''' <summary>
    ''' Reads every option into local flags, then in the branch for the current mode constructs a
    ''' PecEtik with the matching overload; the instance is not kept. Options that a mode never
    ''' draws still keep the defaults DrugoLoad gave them.
    ''' </summary>
    Protected Overrides Sub IzvrsiPrikaz()
        Dim bCont As Boolean = True

        Dim lk As Integer, bk As Integer
        Dim aa As String
        Dim bb As String
        Dim CenaVid As KojaCena
        Dim CenaVidSt As KojaCena

        Dim j As Integer

        Dim bSoDan As DaNe = DaNe.Da
        Dim bSlTxt As String
        Dim buk As String

        Dim koz As KojaZaliha
        Dim podred As Podreduvanje

        Dim SveMesta As String

        Dim f1 As String
        Dim EtikKoja As String

        Dim dsPecC As DaNe
        Dim dsPecI As DaNe
        Dim dsPecB As DaNe
        Dim dsKol As DaNe
        Dim dsSamoNaz As DaNe
        Dim dsPecRazl As DaNe
        Dim dsPecRazlSt As DaNe

        Dim KPZ As DaNe
        Dim SamoPoz As DaNe
        Dim ZgolNam As ZgolemNamal

        Dim vad As Integer

        Dim ZaStaraCena As DaNe

        Dim PecDekl As DaNe
        Dim OperIzb As String
        Dim ds As String
        Dim dssk As DaNe     'ds_sam_kolic
        Dim bHomInic As DaNe

        ' Defaults when no option changes them: both price directions, label type "1", names,
        ' barcodes and prices printed, six places, and the base price for both price groups.
        ZgolNam = ZgolemNamal.ZgolNamal

        lk = 0
        j = 0
        EtikKoja = "1"
        dsSamoNaz = DaNe.Ne
        dsKol = DaNe.Ne
        SamoPoz = DaNe.Ne
        dsPecC = DaNe.Da
        dsPecI = DaNe.Da
        dsPecB = DaNe.Da
        KPZ = DaNe.Ne
        SveMesta = "6"
        aa = ""
        bb = ""

        CenaVid = KojaCena.Osnovna

        bSlTxt = txtSlTxt.Text.Trim
        ' Stays Nisto when optSiteCeni is checked; optZgolCeni gives Da and optNamCeni gives Ne.
        dssk = DaNe.Nisto 'ds_sam_kolic

        dsPecRazl = DaNe.Ne
        dsPecRazlSt = DaNe.Ne
        ZaStaraCena = DaNe.Ne
        bHomInic = DaNe.Ne
        CenaVidSt = KojaCena.Osnovna
        PecDekl = DaNe.Ne
        OperIzb = ""

        ' bCont is True, so each "= bCont" test means the control is checked.
        If chKolicPoDok.Checked = bCont Then dsKol = DaNe.Da
        If chKolicPoZaliha.Checked = bCont Then SamoPoz = DaNe.Da
        If chSamoNaZal.Checked = bCont Then dsSamoNaz = DaNe.Da
        If chPecCeni.Checked = False Then dsPecC = DaNe.Ne
        If chPecIme.Checked = False Then dsPecI = DaNe.Ne
        If chPecBarKod.Checked = False Then dsPecB = DaNe.Ne

        If optZgolCeni.Checked = bCont Then
            dssk = DaNe.Da
        ElseIf optNamCeni.Checked = bCont Then
            dssk = DaNe.Ne
        End If

        ' Choosing the cash register price sets a separate flag instead of changing CenaVid or
        ' CenaVidSt.
        If rbCenaKasa.Checked = bCont Then dsPecRazl = DaNe.Da
        If rbCenaKasaSt.Checked = bCont Then dsPecRazlSt = DaNe.Da

        If chPecStaraCena.Checked = bCont Then ZaStaraCena = DaNe.Da

        If chAkcProd.Checked = bCont Then bHomInic = DaNe.Da

        ' The first checked radio wins. The mode tests keep a radio that this mode never adds from
        ' being taken. Example: optA4 maps to "a" only in "Zal".
        If opt2.Checked = bCont Then
            EtikKoja = "2"
        ElseIf opt4.Checked = bCont Then
            EtikKoja = "5"
        ElseIf optTac.Checked = bCont Then
            EtikKoja = "tac"
        ElseIf opt5.Checked = bCont And sEtik <> "Razl" Then
            EtikKoja = "d"
        ElseIf optA4.Checked = bCont And sEtik = "Zal" Then
            EtikKoja = "a"

        ElseIf optBA.Checked = bCont And sEtik = "Zal" Then
            EtikKoja = "ba"
        ElseIf optPaket.Checked = bCont And (sEtik = "Zal" Or sEtik = "Kalk") Then
            EtikKoja = "b"

        ElseIf opt2Ceni.Checked = bCont And sEtik = "Zal" Then
            EtikKoja = "s"


        ElseIf optDekl.Checked = bCont Then
            ' The declaration type replaces the free text with the joined grid rows and saves them
            ' to DeklTekst.txt, which DrugoLoad reads back the next time the form loads.
            EtikKoja = "gap"
            bSlTxt = PolniDeklTekst()
            ZapamtiDeklTekst(bSlTxt)



        End If

        ' Left margin and number of labels, converted from the two numeric fields.
        vad = CType(txtLMarg.Text, Integer)
        bk = CType(txtBrEtik.Text, Integer)

        ' rbKatal and rbCenaKasa leave CenaVid at Osnovna. rbKatalOdPriemDok gives Kataloska.
        If rbCenaNsl1.Checked = bCont Then
            CenaVid = KojaCena.DogCena


        ElseIf rbCenaNsl2.Checked = bCont Then
            CenaVid = KojaCena.MalCena
        ElseIf rbCenaNsl3.Checked = bCont Then
            CenaVid = KojaCena.GotCena

        ElseIf rbCenaSpe.Checked = bCont Then
            CenaVid = KojaCena.SpeCena

        ElseIf rbKatalOdPriemDok.Checked = bCont Then
            CenaVid = KojaCena.Kataloska
        End If

        If rbCenaNsl1St.Checked = bCont Then
            CenaVidSt = KojaCena.DogCena


        ElseIf rbCenaNsl2St.Checked = bCont Then
            CenaVidSt = KojaCena.MalCena
        ElseIf rbCenaNsl3St.Checked = bCont Then
            CenaVidSt = KojaCena.GotCena

        ElseIf rbCenaSpeSt.Checked = bCont Then
            CenaVidSt = KojaCena.SpeCena

        End If


        If chPecDekl.Checked = bCont Then PecDekl = DaNe.Da

        If sEtik = "Razl" Then

            ' The checked operators, returned as a quoted list.
            OperIzb = lstOper.DajCekiraniSoNavodnici

            f1 = Convert.ToString(txtOd.Value)

            ' Joins the texts of the checked boxes into an SQL-style list. Example: texts A and B
            ' give "'A','B'," and the trailing comma is cut off below.
            If opt902.Checked = bCont Then
                buk = "'" & opt902.Text.Trim & "',"

            End If
            If opt903.Checked = bCont Then
                buk = buk & "'" & opt903.Text.Trim & "',"
            End If
            If opt904.Checked = bCont Then
                buk = buk & "'" & opt904.Text.Trim & "',"
            End If

            ' With no box checked, buk was never assigned, and VB compares that unset string as
            ' equal to "", so the run ends with the test flag cleared.
            If buk = "" Then
                PecEtik.bTestEtiketa = DaNe.Ne
                Exit Sub
            End If
            buk = buk.Remove(Len(buk) - 1, 1)

            aa = txtBrDok.Text
            bb = txtBrDokDo.Text

            ' A lone start number prints one document. Example: from "15" with an empty end gives
            ' 15 to 15. An empty start leaves both values as typed.
            If aa.Trim <> "" Then
                If bb.Trim = "" Then bb = aa
            End If

            bSoDan = DaNe.Da

            podred = Podreduvanje.PoSifra

            ' Only one box checked picks that direction. Both checked, or neither checked, keeps
            ' ZgolNamal.
            If chZgol.Checked = bCont And chNamal.Checked = False Then
                ZgolNam = ZgolemNamal.Zgolemuvanje

            ElseIf chZgol.Checked = False And chNamal.Checked = bCont Then
                ZgolNam = ZgolemNamal.Namaluvanje

            End If

            Dim etRazlE As New PecEtik(Me, txtOrgEd.Text.Trim, f1, ds, txtArtOd.Text.Trim, txtArtDo.Text.Trim,
            txtKom.Text.Trim, podred, txtGr.Text.Trim, txtPodg.Text.Trim, txtLok.Text.Trim, buk, ZgolNam, bSoDan, vad, bk,
            dsSamoNaz, EtikKoja, dsPecC, dsPecI, dsPecB, txtSifraDok.Text, aa, bb, bSlTxt, ZaStaraCena, bHomInic, PecDekl, OperIzb, CenaVidSt)


        ElseIf sEtik = "Kalk" Then

            Dim etKalkE As New PecEtik(Me, txtOrgEd.Text.Trim, txtSifraDok.Text.Trim, txtBrDok.Text.Trim,
            txtPrOrgEd.Text.Trim, vad, bk, EtikKoja, dsKol, dsPecC, dsPecI,
            dsPecB, bSlTxt, CenaVid, txtRBr.Text, txtRBrDo.Text, dssk, dsPecRazl,
            ZaStaraCena, CenaVidSt, PecDekl)

        ElseIf sEtik = "Nar" Then

            ' optTekCena uses the final current price; otherwise the catalog price is used.
            If optTekCena.Checked = bCont Then
                CenaVid = KojaCena.Krajna

            Else
                CenaVid = KojaCena.Kataloska
            End If

            Dim etKa As New PecEtik(Me, txtOrgEd.Text, txtTipNar.Text, txtBrDok.Text,
            vad, bk, EtikKoja, dsPecC, dsPecI, dsPecB, dsKol, CenaVid)

        ElseIf sEtik = "SerBr" Then
            Dim etSerBr As PecEtik
            ' Leading zeros are on unless chVodNuli is unchecked. In that case txtBrVodNuli has
            ' already been cleared by its handler.
            Dim dsVodNuli As DaNe = DaNe.Da

            If chVodNuli.Checked = False Then
                dsVodNuli = DaNe.Ne
            End If
            etSerBr = New PecEtik(Me, vad, bk, "k", Konv.ObjVoInt(txtBrDok.Text),
            Konv.ObjVoInt(txtBrDokDo.Text), dsVodNuli, Konv.ObjVoInt(txtBrVodNuli.Text))

        ElseIf sEtik = "Zal" Then


            ' Range mode. With chPoIzbor checked the filters are ignored and the grid rows are
            ' printed instead.
            If chPoIzbor.Checked = False Then

                If chPocnuvaSo.Checked = bCont Then

                    KPZ = DaNe.Da
                    SveMesta = txtKolkuMesta.Text
                End If

                ' The span check runs only when the firm code is not one fixed value and article
                ' codes are numeric. An empty start counts as 0 and an empty end as 999999.
                If KojaFirma <> "TAC" Then
                    If TekParam.AlfaKatart <> "D" Then
                        If txtArtOd.Text.Trim <> "" Then
                            lk = Convert.ToInt32(txtArtOd.Text)
                        Else
                            lk = 0
                        End If

                        If txtArtDo.Text.Trim <> "" Then
                            j = Convert.ToInt32(txtArtDo.Text)
                        Else
                            j = 999999
                        End If

                        ' Example: 100 to 250 spans 150, over 100, so the user must confirm; empty
                        ' bounds span 999999 and also ask. 300 to 200 spans -100 and ends the run
                        ' silently.
                        If (j - lk) > 100 Then
                            If Not Msg.Norrelor("pec-etik", "", DaNe.Da) Then
                                ' PecEtik.bTestEtiketa is reset before leaving here.
                                PecEtik.bTestEtiketa = DaNe.Ne
                                Exit Sub
                            End If
                        ElseIf (j - lk) < 0 Then
                            PecEtik.bTestEtiketa = DaNe.Ne
                            Exit Sub
                        End If

                    End If
                End If

                ' optSite, optNeNula and optPoz map directly; with none of them checked, negative
                ' stock is chosen.
                If optSite.Checked = bCont Then
                    koz = KojaZaliha.Site

                ElseIf optNeNula.Checked = bCont Then
                    koz = KojaZaliha.NeNula

                ElseIf optPoz.Checked = bCont Then
                    koz = KojaZaliha.Pozitivni

                Else
                    koz = KojaZaliha.Negativni

                End If

                podred = Podreduvanje.PoSifra

                Dim etZal As New PecEtik(Me, txtOrgEd.Text.Trim, koz, txtArtOd.Text.Trim, txtArtDo.Text.Trim,
                txtKom.Text.Trim, podred, txtGr.Text.Trim, txtPodg.Text.Trim,
                txtLok.Text.Trim, vad, bk, EtikKoja, dsPecC, KPZ, SveMesta, dsPecI, dsPecB, CenaVid, bSlTxt,
                SamoPoz, dsPecRazl, ZaStaraCena, CenaVidSt, dsPecRazlSt, PecDekl)

            Else
                ' Builds KojTekstEtiketa from the grid first; the list overload takes the raw
                ' margin text.
                PolniArtStruktura()
                Dim etZal As New PecEtik(Me, EtikKoja, txtLMarg.Text, KojTekstEtiketa, dsPecI, dsPecB, txtSlTxt.Text.Trim)


            End If

        End If
        ' Clears the test flag set by cmdTest_Click, so the next print button run is a normal one.
        PecEtik.bTestEtiketa = DaNe.Ne

    End Sub

    ''' <summary>
    ''' When PodgPocnuvaSo is "D", a subgroup code shorter than 6 characters checks chPocnuvaSo
    ''' automatically. Example: "12" checks it, and "123456" leaves it as it was. The box is never
    ''' unchecked here.
    ''' </summary>
    Private Sub txtPodg_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPodg.Validated

        If txtPodg.Text.Trim <> "" Then
            If Len(txtPodg.Text.Trim) < 6 Then
                If PocnuvaSo = "D" Then
                    chPocnuvaSo.Checked = True

                End If
            End If

        End If
    End Sub

    Protected Overrides Function DefMeniLevo() As String()
        Return New String() {"", "a-pec_labeli", "a-pec_lab_prdok",
        "a-pec_lab_tekzal", "a-etik_komint"}

    End Function

    ''' <summary>
    ''' Mode selector read by every branch in this form. Values acted on are "Razl", "Kalk", "Nar",
    ''' "SerBr" and "Zal".
    ''' </summary>
    Public Property Etik() As String
        Get
            Return sEtik
        End Get
        Set(ByVal Value As String)
            sEtik = Value
        End Set
    End Property

    ''' <summary>
    ''' One printed label. bCena holds the chosen price as stored, the two rounded prices are
    ''' without and with tax, bCenaPak is the package price, and bMalCena and bDogCena are the
    ''' second and first named prices with tax.
    ''' </summary>
    Public Structure TxtEtik
        Public bSif_art As String
        Public bImeart As String
        Public bImeart2 As String
        Public bSif_bar As String
        Public bCena As Double
        Public bCenaBezDDV As Double
        Public bCenaSoDDV As Double
        Public bCenaPak As Double
        Public bImaKomerc As Double
        Public bImaBroevi As Double
        Public bDDVProc As Double
        Public bDogCena As Double
        Public bMalCena As Double
        Public bGotCena As Double
        Public bSpeCena As Double

    End Structure

    ''' <summary>
    ''' Reads each grid article through sp_EtiketiArt for the org unit in txtOrgEd and appends one
    ''' TxtEtik per returned row for each label requested. Blank code rows are skipped.
    ''' </summary>
    Private Function PolniArtStruktura() As Boolean
        Dim bCont As Boolean = True

        Dim maxpole, tekpole, maxetik, powpole As Integer
        Dim d3 As Integer
        Dim KojaCenaSoDan As String
        Dim CenaNaslovaSoDan As String
        Dim MalCena As String

        Dim SfPom As String = ""
        d3 = 0

        Dim roba As System.Data.SqlClient.SqlCommand
        roba = New System.Data.SqlClient.SqlCommand

        ' Settings saying whether the second and first named prices are stored with tax; they
        ' decide bMalCena and bDogCena regardless of the chosen price.
        MalCena = TekParam.Cena2SoDanok.ToString.Trim
        CenaNaslovaSoDan = TekParam.Cena1SoDanok.ToString.Trim
        ' Stays "N", meaning tax is added, when the catalog price is chosen, since that case uses
        ' each row's own DanCena column instead.
        KojaCenaSoDan = "N"

        If rbCenaNsl1.Checked = bCont Then
            KojaCenaSoDan = TekParam.Cena1SoDanok.ToString.Trim
        ElseIf rbCenaNsl2.Checked = bCont Then
            KojaCenaSoDan = TekParam.Cena2SoDanok.ToString.Trim
        ElseIf rbCenaNsl3.Checked = bCont Then
            KojaCenaSoDan = TekParam.Cena3SoDanok.ToString.Trim
        ElseIf rbCenaSpe.Checked = bCont Then
            KojaCenaSoDan = TekParam.CenaSpeSoDanok.ToString.Trim
        End If


        ' Starts from an empty array, not Nothing, so every growth goes through ReDim Preserve.
        KojTekstEtiketa = New TxtEtik() {}
        ' The grid's Pole is indexed from 1, hence tekpole + 1.
        maxpole = lstArt.BrojNaRedici - 1

        If maxpole >= 0 Then
            ' d3 starts at -1, so the first label goes to index 0. The array is cleared at the
            ' start of every call, so a second run rebuilds it from index 0.
            d3 = -1
            powpole = -1
            For tekpole = 0 To maxpole
                If lstArt.Pole("Sifra", tekpole + 1).Trim <> "" Then

                    powpole = powpole + 1
                    SfPom = lstArt.Pole("Sifra", tekpole + 1).Trim

                    With roba
                        .Connection = cn
                        .CommandType = CommandType.StoredProcedure
                        .CommandText = "sp_EtiketiArt"

                        .Parameters.Clear()


                        ' The org unit code must convert to a 16-bit integer.
                        .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Sifra_OE", System.Convert.ToInt16(txtOrgEd.Text)))
                        .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Sifra_Art", SfPom))

                    End With

                    ' One reader per article, closed before the next article's command runs on the
                    ' same connection.
                    Dim rob As SqlClient.SqlDataReader = roba.ExecuteReader
                    Dim int3 As Integer

                    While rob.Read
                        ' Each returned row is copied once per requested label. Example: a label
                        ' count of 3 and one row gives three consecutive entries.
                        For int3 = 1 To Konv.ObjVoInt(txtBrEtik.Text)
                            d3 = d3 + 1

                            If KojTekstEtiketa Is Nothing Then
                                ReDim KojTekstEtiketa(d3)

                            Else
                                ReDim Preserve KojTekstEtiketa(d3)

                            End If

                            maxetik = d3

                            With KojTekstEtiketa(maxetik)
                                .bSif_art = Konv.ObjVoStr(rob.Item("Sifra_Art")).Trim
                                .bSif_bar = Konv.ObjVoStr(rob.Item("Nom")).Trim

                                .bImeart = UCase(Konv.ObjVoStr(rob.Item("ImeArt"))).Trim()
                                .bImeart2 = UCase(Konv.ObjVoStr(rob.Item("ImeArt2"))).Trim()

                                .bImaKomerc = Konv.ObjVoDouble(rob.Item("ImaKomerc"))
                                .bDDVProc = Konv.ObjVoDouble(rob.Item("ProcOsn"))

                                ' Example with DanCena "D", Cena 118 and tax 18: without tax 118 /
                                ' 1.18 = 100.00 and with tax 118.00. With any other DanCena, Cena
                                ' 100 gives 100.00 and 118.00. With no matching radio checked, all
                                ' three price fields stay 0.
                                If rbKatal.Checked = bCont Then
                                    .bCena = Konv.ObjVoDouble(rob.Item("Cena"))

                                    If Konv.ObjVoStr(rob.Item("DanCena")) = "D" Then
                                        .bCenaBezDDV = System.Math.Round(Konv.ObjVoDouble(rob.Item("Cena")) /
                                        (1 + .bDDVProc / 100), 2)
                                        .bCenaSoDDV = System.Math.Round(Konv.ObjVoDouble(rob.Item("Cena")), 2)
                                    Else
                                        .bCenaBezDDV = System.Math.Round(Konv.ObjVoDouble(rob.Item("Cena")), 2)
                                        .bCenaSoDDV = System.Math.Round(Konv.ObjVoDouble(rob.Item("Cena")) *
                                        (1 + .bDDVProc / 100), 2)
                                    End If

                                ElseIf rbCenaNsl1.Checked = bCont Then
                                    .bCena = Konv.ObjVoDouble(rob.Item("DogCena"))

                                    If KojaCenaSoDan = "D" Then
                                        .bCenaBezDDV = System.Math.Round(Konv.ObjVoDouble(rob.Item("DogCena")) /
                                        (1 + .bDDVProc / 100), 2)
                                        .bCenaSoDDV = System.Math.Round(Konv.ObjVoDouble(rob.Item("DogCena")), 2)
                                    Else
                                        .bCenaBezDDV = System.Math.Round(Konv.ObjVoDouble(rob.Item("DogCena")), 2)
                                        .bCenaSoDDV = System.Math.Round(Konv.ObjVoDouble(rob.Item("DogCena")) *
                                        (1 + .bDDVProc / 100), 2)
                                    End If

                                ElseIf rbCenaNsl2.Checked = bCont Then
                                    .bCena = Konv.ObjVoDouble(rob.Item("MalCena"))

                                    If KojaCenaSoDan = "D" Then
                                        .bCenaBezDDV = System.Math.Round(Konv.ObjVoDouble(rob.Item("MalCena")) /
                                        (1 + .bDDVProc / 100), 2)
                                        .bCenaSoDDV = System.Math.Round(Konv.ObjVoDouble(rob.Item("MalCena")), 2)
                                    Else
                                        .bCenaBezDDV = System.Math.Round(Konv.ObjVoDouble(rob.Item("MalCena")), 2)
                                        .bCenaSoDDV = System.Math.Round(Konv.ObjVoDouble(rob.Item("MalCena")) *
                                        (1 + .bDDVProc / 100), 2)
                                    End If

                                ElseIf rbCenaNsl3.Checked = bCont Then
                                    .bCena = Konv.ObjVoDouble(rob.Item("GotCena"))

                                    If KojaCenaSoDan = "D" Then
                                        .bCenaBezDDV = System.Math.Round(Konv.ObjVoDouble(rob.Item("GotCena")) /
                                        (1 + .bDDVProc / 100), 2)
                                        .bCenaSoDDV = System.Math.Round(Konv.ObjVoDouble(rob.Item("GotCena")), 2)
                                    Else
                                        .bCenaBezDDV = System.Math.Round(Konv.ObjVoDouble(rob.Item("GotCena")), 2)
                                        .bCenaSoDDV = System.Math.Round(Konv.ObjVoDouble(rob.Item("GotCena")) *
                                        (1 + .bDDVProc / 100), 2)
                                    End If

                                ElseIf rbCenaSpe.Checked = bCont Then
                                    .bCena = Konv.ObjVoDouble(rob.Item("SpeCena"))

                                    If KojaCenaSoDan = "D" Then
                                        .bCenaBezDDV = System.Math.Round(Konv.ObjVoDouble(rob.Item("SpeCena")) /
                                        (1 + .bDDVProc / 100), 2)
                                        .bCenaSoDDV = System.Math.Round(Konv.ObjVoDouble(rob.Item("SpeCena")), 2)
                                    Else
                                        .bCenaBezDDV = System.Math.Round(Konv.ObjVoDouble(rob.Item("SpeCena")), 2)
                                        .bCenaSoDDV = System.Math.Round(Konv.ObjVoDouble(rob.Item("SpeCena")) *
                                        (1 + .bDDVProc / 100), 2)
                                    End If
                                End If

                                ' Price with tax times the quantity in ImaKomerc. Example: 118.00
                                ' × 12 = 1416.00.
                                .bCenaPak = System.Math.Round(.bCenaSoDDV * .bImaKomerc, 2)


                                ' "D" means the stored second price already includes tax.
                                ' Otherwise tax is added: 50 at 18% gives 59.00.
                                If MalCena = "D" Then
                                    .bMalCena = System.Math.Round(Konv.ObjVoDouble(rob.Item("MalCena")), 2)
                                Else
                                    .bMalCena = System.Math.Round(Konv.ObjVoDouble(rob.Item("MalCena")) * (1 + .bDDVProc / 100), 2)
                                End If


                                If CenaNaslovaSoDan = "D" Then
                                    .bDogCena = System.Math.Round(Konv.ObjVoDouble(rob.Item("DogCena")), 2)
                                Else
                                    .bDogCena = System.Math.Round(Konv.ObjVoDouble(rob.Item("DogCena")) * (1 + .bDDVProc / 100), 2)
                                End If


                            End With

                        Next

                    End While

                    rob.Close()

                End If

            Next

        End If

    End Function

    ''' <summary>
    ''' The A4 type hides the print option group and shows it again when another type is chosen.
    ''' </summary>
    Private Sub optA4_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles optA4.CheckedChanged
        Dim bCont As Boolean = True

        If optA4.Checked = bCont Then
            grboxPecati.Visible = False
        Else
            grboxPecati.Visible = True

        End If

    End Sub

    ''' <summary>
    ''' opt5 hides and shows the print option group in the same way.
    ''' </summary>
    Private Sub opt5_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles opt5.CheckedChanged
        Dim bCont As Boolean = True

        If opt5.Checked = bCont Then
            grboxPecati.Visible = False
        Else
            grboxPecati.Visible = True

        End If

    End Sub

    Private Sub chVodNuli_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chVodNuli.CheckedChanged
        Dim bCont As Boolean = True

        ' Unchecking also clears the count, so a hidden value is never passed to PecEtik.
        If chVodNuli.Checked = bCont Then
            lblBrVodNuli.Visible = True
            txtBrVodNuli.Visible = True

        Else
            lblBrVodNuli.Visible = False
            txtBrVodNuli.Text = ""
            txtBrVodNuli.Visible = False
        End If

    End Sub

    Private Sub optPaket_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles optPaket.CheckedChanged
        Dim bCont As Boolean = True

        ' The package type hides the price group. On unchecking it is shown again only in the two
        ' modes that draw that group.
        If optPaket.Checked = bCont Then
            grboxKojaCena.Visible = False
        ElseIf sEtik = "Zal" Or sEtik = "Kalk" Then
            grboxKojaCena.Visible = True
        End If


    End Sub
    ''' <summary>
    ''' Joins the non-blank declaration rows with CRLF; the final Trim removes the leading break.
    ''' Example: rows "A", "" and "B" give "A", CRLF, "B".
    ''' </summary>
    Private Function PolniDeklTekst() As String
        Dim maxpole As Integer
        Dim tekpole As Integer
        Dim f3 As String

        Dim SfPom As String = ""
        f3 = ""

        maxpole = lstDekl.BrojNaRedici - 1

        If maxpole >= 0 Then
            For tekpole = 0 To maxpole
                If lstDekl.Pole("Tekst", tekpole + 1).Trim <> "" Then
                    SfPom = lstDekl.Pole("Tekst", tekpole + 1).Trim


                    If SfPom <> "" Then
                        f3 = f3 & vbCrLf & SfPom

                    End If



                End If
            Next

        End If

        Return f3.Trim

    End Function
    ''' <summary>
    ''' Overwrites DeklTekst.txt in the program folder with the joined text. A failure shows a
    ''' message, and True is returned either way.
    ''' </summary>
    Private Function ZapamtiDeklTekst(ByVal DeklTekst As String) As Boolean
        Dim sw As System.IO.StreamWriter

        Try
            sw = System.IO.File.CreateText(PatekaExe & "DeklTekst.txt")
            sw.Write(DeklTekst)
            sw.Flush()

        Catch exc As Exception
            MsgBox("Fajlot ne moze da se otvori." & vbCrLf & "Exception: " &
            exc.Message)
        Finally
            If Not (sw Is Nothing) Then
                sw.Close()
            End If
        End Try

        Return True


    End Function

    ''' <summary>
    ''' Sets the shared test flag before printing; IzvrsiPrikaz clears it at its end.
    ''' </summary>
    Private Sub cmdTest_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdTest.Click
        PecEtik.bTestEtiketa = DaNe.Da
        Me.IzvrsiPrikaz()

    End Sub

    Private Sub opt902_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles opt902.CheckedChanged
        Dim bCont As Boolean = True

        If opt902.Checked = bCont Then
            chAkcProd.Visible = True
        Else
            ' Unchecking opt902 also unchecks the promotion box, so a hidden box cannot set
            ' bHomInic.
            chAkcProd.Checked = False
            chAkcProd.Visible = False

        End If
    End Sub

    ''' <summary>
    ''' A new date can change which operators apply, so the list is rebuilt.
    ''' </summary>
    Private Sub txtOd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOd.Validated
        PopolniListaOper()

    End Sub

    ''' <summary>
    ''' Does anything only in the "Razl" mode. It fills the operator list for the single day in
    ''' txtOd, then checks every operator except those in PecEtikIsklOper.
    ''' </summary>
    Private Sub PopolniListaOper()
        If sEtik = "Razl" Then
            ' Items cannot be cleared while a DataSource is bound, so the binding is removed
            ' first.
            lstOper.DataSource = Nothing
            lstOper.Items.Clear()
            lstOper.PopolniListaOperatori(txtOd.Value, txtOd.Value)
            lstOper.CekirajSeOsven(PecEtikIsklOper)
        End If

    End Sub

End Class

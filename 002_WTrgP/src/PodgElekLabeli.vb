' Lets the user pick articles by one of two sets of criteria and sends each selected article's
' price to a label ID through an ESLUred connection. The mode is the Etik value, "Razl" or "Zal",
' and it must be set before the screen is drawn. NacrtajEkran lays out only that mode's controls.
' DrugoLoad fills defaults and places the group boxes. IzvrsiPrikaz reads the controls and passes
' them to a UnvMater call that uses KojTekstEtiketa. It then sends each entry through esl in a
' fixed order: open, antenna on, wait, send, antenna off, close. Other handlers load or save an
' XML table shown in grd_Data, and fill the order fields from an order the user picks.
Imports System.Data.SqlClient
Imports System.IO
Imports System.Threading

Public Class PodgElekLabeli
    ''' <summary>
    ''' Shared by txtOrgEd, txtKolkuMesta and txtSifraDok; NacrtajEkran makes this form its
    ''' container.
    ''' </summary>
    Private GreskaProv As New ErrorProvider()
    ''' <summary>
    ''' Trimmed firm code read once at construction. DrugoLoad and IzvrsiPrikaz compare it with one
    ''' fixed code to choose the default price buttons and to skip the article range check.
    ''' </summary>
    Private KojaFirma As String = TekParam.KojaFirma.Trim
    Private ProcitajKonfig As New Zemi       'za uchituvanje na promeneti konfiguracioni promenlivi

    Private WithEvents MojTabOsnoven As New OpstEdenTabPage("", TipoviEkrani.Podg)
    Private WithEvents MojTabPrv As New OpstEdenTabPage("", TipoviEkrani.Podg)

    Private lblOrgEd As New Label
    Private lblImeOrgEd As New Label
    Private WithEvents txtOrgEd As New TugaSifra("OrgEd", 6, lblImeOrgEd, GreskaProv)
    ''' <summary>
    ''' Razl mode checkboxes. IzvrsiPrikaz joins the trimmed captions of the ticked ones into a
    ''' quoted list.
    ''' </summary>
    Private WithEvents opt902, opt903, opt904 As New OpstCheckBox

    Private lblOd As New Label
    Private lblDo As New Label
    Private lblCh As New Label

    Private WithEvents txtOd As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private WithEvents txtDo As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)

    Private chSite As New OpstCheckBox

    Private lblArt As New Label
    Private lblArt2 As New Label
    Private lblImeArt As New Label
    Private lblImeArt2 As New Label
    Private WithEvents txtArtOd As New TugaSifra("KatArt", 6, lblImeArt, Nothing, True)
    Private WithEvents txtArtDo As New TugaSifra("KatArt", 6, lblImeArt2, Nothing, True)
    Private lblKom As New Label
    Private lblImeKom As New Label
    Private WithEvents txtKom As New TugaSifra("Komint", 6, lblImeKom, Nothing)
    Private lblGr As New Label
    Private lblImeGr As New Label
    Private WithEvents txtGr As New TugaSifra("Grupi", 3, lblImeGr, Nothing)
    Private lblPodg As New Label
    Private lblImePodg As New Label
    Private WithEvents txtPodg As New TugaSifra("Podgrupi", 6, lblImePodg, Nothing)
    Private lblKolkuMesta As New Label
    ''' <summary>
    ''' DrugoLoad sets it to "6". Its text replaces TipPec when chPocnuvaSo is ticked.
    ''' </summary>
    Private WithEvents txtKolkuMesta As New StrTextBox(1, "23456", False, GreskaProv)
    Private lblOpisKolkuMesta As New Label
    Private lblPocnuvaSo As New Label
    Private WithEvents chPocnuvaSo As New OpstCheckBox
    Private lblLok As New Label
    Private WithEvents txtLok As New OpstTextBox
    Private lblSamoNaZal As New Label
    Private WithEvents chSamoNaZal As New OpstCheckBox
    Private lblZgol As New Label
    Private lblNamal As New Label
    Private lblSoDanok As New Label
    Private WithEvents chZgol As New OpstCheckBox
    Private WithEvents chNamal As New OpstCheckBox
    Private WithEvents chSoDanok As New OpstCheckBox
    Private grboxPecati As New GroupBox
    Private grboxSelect As New GroupBox
    Private grboxKoiArt As New GroupBox
    ''' <summary>
    ''' Mode set through Etik. NacrtajEkran, DrugoLoad and IzvrsiPrikaz branch on "Razl" and "Zal",
    ''' and ImeInterno includes it. With any other value no fields are drawn and no label is sent.
    ''' </summary>
    Private sEtik As String
    Private lblSifraDok As New Label
    Private lblImeDok As New Label
    Private WithEvents txtSifraDok As New TugaSifra("TipDok", 6, lblImeDok, GreskaProv)
    Private lblTipNar As New Label
    Private lblImeTipNar As New Label
    Private WithEvents txtTipNar As New TugaSifra("TipNarac", 6, lblImeTipNar, Nothing)
    Private lblBrDok As New Label
    Private WithEvents txtBrDok As New NumTextBox(NumTextBox.FormatirackiOpcii.NulaKakoBlank)
    Private lblBrDokDo As New Label
    Private WithEvents txtBrDokDo As New NumTextBox(NumTextBox.FormatirackiOpcii.NulaKakoBlank)
    Private lblPrOrgEd As New Label
    Private lblPrImeOrgEd As New Label
    Private WithEvents txtPrOrgEd As New TugaSifra("OrgEd", 6, lblPrImeOrgEd, Nothing)
    Private WithEvents optSite As New OpstRadioButton
    Private WithEvents optNeNula As New OpstRadioButton
    Private WithEvents optPoz As New OpstRadioButton
    Private WithEvents optNeg As New OpstRadioButton

    Private bGridAktiven As Boolean = False

    Private lblPoIzbor As New Label
    Private chPoIzbor As New OpstCheckBox
    Private txtImeArt As New OpstTextBox
    Private WithEvents txtSifArt As New TugaSifra("KatArt", 6, txtImeArt, Nothing)
    Private lblRbr As New Label
    Private WithEvents txtRBr As New NumTextBox(NumTextBox.FormatirackiOpcii.NulaKakoBlank)
    Private WithEvents txtRBrDo As New NumTextBox(NumTextBox.FormatirackiOpcii.NulaKakoBlank)
    Private lblCeni As New Label
    Private WithEvents lstCeni As New OpstChkListBox
    Private lblCenaPak As New Label
    Private WithEvents lstCenaPak As New OpstChkListBox
    Private WithEvents lstArt As NasLstEd

    Private lblKolicPoDok As New Label
    Private WithEvents chKolicPoDok As New OpstCheckBox
    Private lblKolicPoZaliha As New Label
    ''' <summary>
    ''' Config flag. Only "D" draws the starts-with checkbox and the place count field in Zal mode,
    ''' and lets txtPodg_Validated tick that checkbox.
    ''' </summary>
    Private PocnuvaSo As String = TekParam.ZemiStr("PodgPocnuvaSo").Trim

    Private WithEvents rbKatal As New OpstRadioButton
    Private WithEvents rbNPSCena As New OpstRadioButton
    Private WithEvents rbCenaNsl1 As New OpstRadioButton
    Private WithEvents rbCenaNsl2 As New OpstRadioButton
    Private WithEvents rbCenaNsl3 As New OpstRadioButton
    Private WithEvents rbCenaSpe As New OpstRadioButton
    Private WithEvents rbCenaKasa As New OpstRadioButton
    Private WithEvents rbKatalOdPriemDok As New OpstRadioButton
    Private grboxKojaCena As New GroupBox
    Private WithEvents rbKatalSt As New OpstRadioButton
    Private WithEvents rbNPSCenaSt As New OpstRadioButton
    Private WithEvents rbCenaNsl1St As New OpstRadioButton
    Private WithEvents rbCenaNsl2St As New OpstRadioButton
    Private WithEvents rbCenaNsl3St As New OpstRadioButton
    Private WithEvents rbCenaSpeSt As New OpstRadioButton
    Private WithEvents rbCenaKasaSt As New OpstRadioButton
    Private grboxKojaCenaSt As New GroupBox
    Private WithEvents optSiteCeni As New OpstRadioButton
    Private WithEvents optZgolCeni As New OpstRadioButton
    Private WithEvents optNamCeni As New OpstRadioButton
    Private WithEvents opt As OpstRadioButton
    Private WithEvents cmdTest As New Button
    ''' <summary>
    ''' Passed as the last argument to ElekLabeliRazl or ElekLabeliZal and read right after. Each
    ''' entry supplies a price in bCena and a label ID in bIDLabela.
    ''' </summary>
    Private KojTekstEtiketa() As UnvMater.TekstEtiketa
    Private grboxKojaEtiketa As New GroupBox
    Private WithEvents MojTabProba As New OpstEdenTabPage("", TipoviEkrani.Podg)
    Private file As String
    ''' <summary>
    ''' Both are Shared, so every instance of this screen reads and writes the same XML file. ImeXML
    ''' stays empty until OPT_CheckedChanged sets it, and PodigniXML does nothing while it is empty.
    ''' </summary>
    Private Shared PatekaXML As String = "C:\ib\wtrg\Etiketi\"
    Private Shared ImeXML As String = ""
    Private FI As FileInfo
    Private oDS As DataSet
    Private WithEvents cmdXML As New Button
    Private WithEvents grd_Data As New DataGrid

    Private KojaCenaNar As String = Zemi.ZemiKonfig("EtikNarCena")
    Private WithEvents optTekCena As New OpstRadioButton
    Private WithEvents optCenaOdNar As New OpstRadioButton
    Private grboxKojaCenaNar As New GroupBox
    Private cmdPrikNarSamoNerealiz As String = TekParam.ZemiStr("cmdPrikNarSamoNerealiz")
    Private WithEvents cmdPrikNar As New Button

    Private lblAltIme2 As New Label
    Private WithEvents txtAltIme2 As New OpstTextBox
    Private cboPrinteri As New System.Windows.Forms.ComboBox

    Private lblKurs As New Label
    Private WithEvents txtKurs As New OpstTextBox
    ''' <summary>
    ''' Starts at 0. It is the last argument of the rate lookup in IzvrsiPrikaz, which runs only
    ''' when VrziValutaEtik is not blank.
    ''' </summary>
    Private Kurs As Decimal = 0
    Private VrziValutaEtik As String = TekParam.ZemiStr("VrziValutaEtik")

    ''' <summary>
    ''' One device object for the life of the screen. Every path in IzvrsiPrikaz that opens it with
    ''' Zapocni, and whose antenna call then returns, ends with Zavrsi.
    ''' </summary>
    Private esl As New ESLUred(1, "192.168.0.249", 4001)

    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost, True)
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

    Protected Overrides Function ImeInterno() As String
        ' Built from the user name, the mode and a fixed suffix. User U1 in Zal mode gives
        ' "U1ZalPecEtik2", so each mode gets its own key per user.
        Return ImeNaUserot & sEtik & "PecEtik2"
    End Function

    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me

        Dim fontTekNumMala As New Font(TekProm.fontTekNum, 10)
        Dim fontTekMala As New Font(TekProm.fontTek, 10)

        OpstiPodatociForma("meni-zal_po_oe", 550, TekProm.fontTekNum, 9, 880)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)

        NovContainer(pnlLev)

        ' Razl layout has a column of fields on the left and three group boxes on pnlDesen.
        ' DrugoLoad later stacks these boxes vertically.
        If sEtik = "Razl" Then
            'NOV BEZ GROUP 1
            NovBezGroup()
            NadoluTekMe(0.01)

            DodPoleOpisMe("p-OE", 6, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)
            DodPoleOpisMe("p-art_od", 8, lblArt, txtArtOd, lblImeArt, 10)
            DodPoleOpisMe("p-art_do", 8, lblArt2, txtArtDo, lblImeArt2, 10)

            DodPoleOpisMe("m-SifDok", 6, lblSifraDok, txtSifraDok, lblImeDok, 10)

            DodPoleMe("m-brdok", 6, lblBrDok, txtBrDok)
            DodPoleMeDesnoTxt(1, 6, lblBrDok, txtBrDokDo)

            DodPoleMe("m-datdok", 8, lblOd, txtOd)

            DodPoleMe("prazen", 18, lblSamoNaZal, chSamoNaZal)

            ZavrsiNovBezGroup()

            NadoluTekMe(0.01)

            NovGroupCheckBox(grboxKoiArt, pnlDesen, "p-sif_prom")


            DodPoleCheckBox("p-902", opt902)
            DodPoleCheckBox("p-903", opt903)
            DodPoleCheckBox("p-904", opt904)


            ZavrsiGroupCheckBox(190)

            NovGroupCheckBox(grboxPecati, pnlDesen, "p-pecati")

            DodPoleCheckBox("p-zgol", chZgol)
            DodPoleCheckBox("p-namal", chNamal)

            ZavrsiGroupCheckBox(190)

            NovGroup(grboxSelect, pnlDesen, "prazen")

            DodPoleOpis("komint", 6, lblKom, txtKom, lblImeKom, 10)
            DodPoleOpis("Grupa", 6, lblGr, txtGr, lblImeGr, 10)
            DodPoleOpis(NajdiOpcImeMaska("Podgrupa"), 6, lblPodg, txtPodg, lblImePodg, 10)
            DodPole("Lokacija", 10, lblLok, txtLok)


            ZavrsiGroup(400)

        ElseIf sEtik = "Zal" Then
            NovBezGroup()
            DodPoleOpisMe("p-OE", 6, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)
            DodPoleOpisMe("p-art_od", 8, lblArt, txtArtOd, lblImeArt, 10)
            DodPoleOpisMe("p-art_do", 8, lblArt2, txtArtDo, lblImeArt2, 10)
            DodPoleOpisMe("komint", 6, lblKom, txtKom, lblImeKom, 10)
            DodPoleOpisMe("Grupa", 6, lblGr, txtGr, lblImeGr, 10)
            ' Drawn only when the config flag is "D". Otherwise chPocnuvaSo stays unticked and
            ' TipPec keeps "6".
            If PocnuvaSo = "D" Then DodPoleMe("prazen", 10, lblPocnuvaSo, chPocnuvaSo)
            DodPoleOpisMe(NajdiOpcImeMaska("Podgrupa"), 6, lblPodg, txtPodg, lblImePodg, 10)
            If PocnuvaSo = "D" Then DodPoleOpisMe("broj", 2, lblKolkuMesta, txtKolkuMesta, lblOpisKolkuMesta, 10)
            DodPoleMe("Lokacija", 10, lblLok, txtLok)
            ZavrsiNovBezGroup()

            NovGroupRadio(grboxKoiArt, pnlDesen, "prazen")
            DodPoleRadio("m-za_site", optSite)
            DodPoleRadio("p-nenula", optNeNula)
            DodPoleRadio("p-poz", optPoz)
            DodPoleRadio("p-neg", optNeg)
            ' Default stock filter for IzvrsiPrikaz.
            optNeNula.Checked = True
            ZavrsiGroupRadio(190)

            NovGroupRadio(grboxKojaCena, pnlDesen, "m-cena")

            DodPoleRadio("p-katal_cena", rbKatal)

            ' A titled price button is added only when its title parameter is not blank. The
            ' catalog and cash buttons are always added.
            If TekParam.CenaNaslov1.ToString.Trim <> "" Then DodPoleRadio("prazen", rbCenaNsl1)
            If TekParam.CenaNaslov2.ToString.Trim <> "" Then DodPoleRadio("prazen", rbCenaNsl2)
            If TekParam.CenaNaslov3.ToString.Trim <> "" Then DodPoleRadio("prazen", rbCenaNsl3)
            If TekParam.CenaNaslovSpe.ToString.Trim <> "" Then DodPoleRadio("prazen", rbCenaSpe)
            DodPoleRadio("p-ceni_kasa", rbCenaKasa)

            ZavrsiGroupRadio(190)

            ' Mirrors the group above for the second price. It feeds CenaPak and SoCeniPakSt in
            ' IzvrsiPrikaz.
            NovGroupRadio(grboxKojaCenaSt, pnlDesen, "stara_cena")

            DodPoleRadio("p-katal_cena", rbKatalSt)

            If TekParam.CenaNaslov1.ToString.Trim <> "" Then DodPoleRadio("prazen", rbCenaNsl1St)
            If TekParam.CenaNaslov2.ToString.Trim <> "" Then DodPoleRadio("prazen", rbCenaNsl2St)
            If TekParam.CenaNaslov3.ToString.Trim <> "" Then DodPoleRadio("prazen", rbCenaNsl3St)
            If TekParam.CenaNaslovSpe.ToString.Trim <> "" Then DodPoleRadio("prazen", rbCenaSpeSt)
            DodPoleRadio("p-ceni_kasa", rbCenaKasaSt)

            ZavrsiGroupRadio(190)

        End If

        DefContainer()
    End Sub

    Protected Overrides Sub DrugoLoad()

        Me.ActiveControl = txtOrgEd

        ' A report restriction on the org unit wins and locks the field. Otherwise the default org
        ' parameter is used, and if that is empty, "1".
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

        cmdPrikazi.Image = System.Drawing.Image.FromFile(PatekaExe & "printers2.ico")


        cmdPrikazi.Text = resTek.GetStrRob("p-raboti")

        chSamoNaZal.Text = resTek.GetStrRob("p-kolic_razl_odnula")

        ' In both modes grboxKoiArt sits 20 px below the top of pnlDesen. In Razl the print box
        ' and select box follow it, each 20 px below the bottom of the box before it.
        If sEtik = "Zal" Then
            grboxKoiArt.Top = pnlDesen.Top + 20

        Else
            grboxKoiArt.Top = pnlDesen.Top + 20
            grboxPecati.Top = grboxKoiArt.Top + grboxKoiArt.Height + 20
            grboxSelect.Top = grboxPecati.Top + grboxPecati.Height + 20
        End If

        chKolicPoDok.Text = resTek.GetStrRob("p-kol_po_dok")
        If sEtik = "Razl" Then

        End If
        chPocnuvaSo.Text = resTek.GetStrRob("p-pocnuva_so")
        txtKolkuMesta.Text = "6"
        lblOpisKolkuMesta.Text = resTek.GetStrRob("p-kolku_mesta")

        chPoIzbor.Text = resTek.GetStrRob("p-po_izbor")
        rbKatal.Font = New Font(TekProm.fontTek, 10)
        rbKatalSt.Font = New Font(TekProm.fontTek, 10)
        ' For the one firm code, the second titled price is preselected in both price groups; for
        ' all others the catalog price is.
        If KojaFirma = "TAC" Then
            rbCenaNsl2.Checked = True
            rbCenaNsl2St.Checked = True
        Else
            rbKatal.Checked = True
            rbKatalSt.Checked = True
        End If

        rbCenaNsl1.Font = New Font(TekProm.fontTek, 10)
        rbCenaNsl1.Text = TekParam.CenaNaslov1
        rbCenaNsl2.Font = New Font(TekProm.fontTek, 10)
        rbCenaNsl2.Text = TekParam.CenaNaslov2
        rbCenaNsl3.Font = New Font(TekProm.fontTek, 10)
        rbCenaNsl3.Text = TekParam.CenaNaslov3
        rbCenaSpe.Font = New Font(TekProm.fontTek, 10)
        rbCenaSpe.Text = TekParam.CenaNaslovSpe

        rbCenaNsl1St.Font = New Font(TekProm.fontTek, 10)
        rbCenaNsl1St.Text = TekParam.CenaNaslov1
        rbCenaNsl2St.Font = New Font(TekProm.fontTek, 10)
        rbCenaNsl2St.Text = TekParam.CenaNaslov2
        rbCenaNsl3St.Font = New Font(TekProm.fontTek, 10)
        rbCenaNsl3St.Text = TekParam.CenaNaslov3
        rbCenaSpeSt.Font = New Font(TekProm.fontTek, 10)
        rbCenaSpeSt.Text = TekParam.CenaNaslovSpe


        With cmdTest
            .Text = resTek.GetStrRob("p-test_etik")
            .TabStop = False
            .BackColor = Color.FromArgb(189, 189, 214)
            .FlatStyle = FlatStyle.Flat
            .Image = Image.FromFile(PatekaExe & "58.ico")
            .Top = cmdKraj.Top
            .Left = cmdKraj.Left + cmdKraj.Width + 40
            .Height = 40
            .Width = 80
            .ImageAlign = ContentAlignment.BottomRight
            .TextAlign = ContentAlignment.BottomLeft
            .Anchor = AnchorStyles.Bottom Or AnchorStyles.Left
        End With

        ' With optSiteCeni checked, PecatiSamoNaG1 stays Nisto in IzvrsiPrikaz, because only
        ' optZgolCeni or optNamCeni change it.
        optSiteCeni.Checked = True

        ' Zal places the second price box at the height of the first, under the stock filter box,
        ' and 10 px to its right. Razl only aligns it to the right of the first box.
        If sEtik = "Zal" Then
            grboxKojaCenaSt.Top = grboxKoiArt.Top + grboxKoiArt.Height + 20
            grboxKojaCena.Top = grboxKojaCenaSt.Top
            grboxKojaCenaSt.Left = grboxKojaCena.Left + grboxKojaCena.Width + 10
        Else
            grboxKojaCenaSt.Top = grboxKojaCena.Top
            grboxKojaCenaSt.Left = grboxKojaCena.Left + grboxKojaCena.Width + 10
        End If

        ' With both ticked, IzvrsiPrikaz keeps ZgolNamal, so increases and decreases are both
        ' included by default.
        chZgol.Checked = True
        chNamal.Checked = True


        ' The five output buttons are hidden; the group that holds them shrinks by 70 px and loses
        ' its title.
        btnEkran.Visible = False
        btnPreview.Visible = False
        btnPrint.Visible = False
        btnXLS.Visible = False
        btnTxt.Visible = False

        With grpKadePrikazi
            .Height = .Height - 70
        End With

        grpKadePrikazi.Text = ""

        opt902.Checked = True

        ' Names are assigned after the layout and defaults are in place.
        IminjataPostavi()
    End Sub

    Private Sub IminjataPostavi()
        opt902.Name = "o902"
        opt903.Name = "o903"
        opt904.Name = "o904"
        txtTipNar.Name = "tTipNar"

    End Sub

    Protected Overrides Sub NaknPoPotv()
        Me.ActiveControl = txtOrgEd
    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        Return ZgolemenaVisina(2.9)
    End Function

    Protected Overrides Sub IzvrsiPrikaz()
        Const Da As Boolean = True

        Dim lnArtOd As Integer = 0
        Dim lnArtDo As Integer = 0
        Dim BrDokNar As String = ""
        Dim BrDokNarDo As String = ""
        Dim Pom As String
        Dim SamoNaZal As DaNe = DaNe.Ne
        Dim SamoPromeni As DaNe = DaNe.Ne
        Dim SekojDanNov As DaNe = DaNe.Da
        Dim CurrOpc As String = ""
        Dim TipPec As String = "6"
        Dim Pecati As String
        Dim Cena As KojaCena = KojaCena.Osnovna
        ' This local hides the string field PocnuvaSo for the rest of the method. Here it is the
        ' Da/Ne value passed to ElekLabeliZal, not the config flag.
        Dim PocnuvaSo As DaNe = DaNe.Ne
        Dim PecatiSamoNaG1 As DaNe = DaNe.Nisto
        Dim PecPoKolic As DaNe = DaNe.Ne

        Dim SoCeniPak As DaNe = DaNe.Ne
        Dim SoCeniPakSt As DaNe = DaNe.Ne

        Dim CenaPak As KojaCena = KojaCena.Osnovna

        Pecati = cboPrinteri.Text.Trim()

        If chKolicPoDok.Checked = True Then
            SamoPromeni = DaNe.Da
        End If

        If chSamoNaZal.Checked = True Then
            SamoNaZal = DaNe.Da
        End If

        If optZgolCeni.Checked = True Then
            PecatiSamoNaG1 = DaNe.Da
        ElseIf optNamCeni.Checked = True Then
            PecatiSamoNaG1 = DaNe.Ne
        End If

        ' The cash buttons leave Cena or CenaPak at Osnovna and instead set SoCeniPak or
        ' SoCeniPakSt.
        If rbCenaKasa.Checked = True Then
            SoCeniPak = DaNe.Da
        End If

        If rbCenaKasaSt.Checked = True Then
            SoCeniPakSt = DaNe.Da
        End If

        ' The first checked button wins; the catalog button keeps Osnovna. With the third titled
        ' price checked, Cena becomes GotCena.
        If rbCenaNsl1.Checked = True Then
            Cena = KojaCena.DogCena
        ElseIf rbCenaNsl2.Checked = True Then
            Cena = KojaCena.MalCena
        ElseIf rbCenaNsl3.Checked = True Then
            Cena = KojaCena.GotCena
        ElseIf rbCenaSpe.Checked = True Then
            Cena = KojaCena.SpeCena
        ElseIf rbKatalOdPriemDok.Checked = True Then
            Cena = KojaCena.Kataloska
        End If

        If rbCenaNsl1St.Checked = True Then
            CenaPak = KojaCena.DogCena
        ElseIf rbCenaNsl2St.Checked = True Then
            CenaPak = KojaCena.MalCena
        ElseIf rbCenaNsl3St.Checked = True Then
            CenaPak = KojaCena.GotCena
        ElseIf rbCenaSpeSt.Checked = True Then
            CenaPak = KojaCena.SpeCena
        End If

        ' The rate is looked up for the configured currency code on the server's current date.
        If Me.VrziValutaEtik.Trim <> "" Then
            Dim sOznVal As String = Me.VrziValutaEtik.Trim
            Dim dDat As Date = DatVre.DatumNaServerot(True)
            Dim nv As Decimal = 0
            Dim sv As Decimal = 0
            BazaKrsVaznost.DajKursZaDatum(sOznVal, dDat, nv, sv, Kurs)
        End If

        If sEtik = "Razl" Then

            Dim PromDat As String = Convert.ToString(txtOd.Value)
            ' If 902 and 904 are ticked with captions X and Y, CurrOpc becomes "'X','Y'," and the
            ' trim below removes the last comma, giving "'X','Y'". If none is ticked it stays "".
            If opt902.Checked = True Then
                CurrOpc = "'" & opt902.Text.Trim & "',"
            End If
            If opt903.Checked = True Then
                CurrOpc = CurrOpc & "'" & opt903.Text.Trim & "',"
            End If
            If opt904.Checked = True Then
                CurrOpc = CurrOpc & "'" & opt904.Text.Trim & "',"
            End If
            If Len(CurrOpc) > 0 Then
                CurrOpc = CurrOpc.Remove(Len(CurrOpc) - 1, 1)
            End If

            BrDokNar = txtBrDok.Text
            BrDokNarDo = txtBrDokDo.Text

            ' A start with no end becomes a one-document range: 15 and blank give 15 to 15. An end
            ' with no start is passed unchanged.
            If (BrDokNar.Trim() <> "" AndAlso BrDokNarDo.Trim() = "") Then
                BrDokNarDo = BrDokNar
            End If
            SekojDanNov = DaNe.Da
            Dim pk As Podreduvanje = Podreduvanje.PoSifra
            Dim SamoIzgr As ZgolemNamal = ZgolemNamal.ZgolNamal
            ' Both boxes ticked, or neither, keep ZgolNamal. Exactly one ticked narrows the filter
            ' to that direction.
            If chZgol.Checked = True And chNamal.Checked = False Then
                SamoIzgr = ZgolemNamal.Zgolemuvanje
            ElseIf chZgol.Checked = False And chNamal.Checked = True Then
                SamoIzgr = ZgolemNamal.Namaluvanje
            End If
            UnvMater.ElekLabeliRazl(txtOrgEd.Text.Trim, PromDat, Pom, txtArtOd.Text.Trim, txtArtDo.Text.Trim, txtKom.Text.Trim, pk, txtGr.Text.Trim, txtPodg.Text.Trim, txtLok.Text.Trim, CurrOpc, SamoIzgr, SekojDanNov, SamoNaZal, txtSifraDok.Text, BrDokNar, BrDokNarDo, DaNe.Ne, KojTekstEtiketa)


            ' sGreska is cleared only once the antenna is on. After that it gathers the ID of each
            ' label whose PostaviCena returns False, one per line: failures on 12 and 40 give
            ' "12", newline, "40", newline, and one error message.
            Dim sGreska As String = "Ne se povrzav"

            ' Order: Zapocni, VkluciAntena(1), a wait, the sends, IskluciAnteni, Zavrsi. If the
            ' antenna call fails, only Zavrsi runs. If Zapocni fails, the message is shown and
            ' nothing is closed.
            If Me.esl.Zapocni() Then
                If Me.esl.VkluciAntena(1) Then
                    ' Blocks the UI thread for 10 seconds before the first send.
                    Thread.Sleep(10000)
                    sGreska = ""

                    If KojTekstEtiketa Is Nothing = False Then
                        ' A failed label does not stop the loop; every entry is tried once.
                        For i As Integer = 0 To KojTekstEtiketa.Length - 1
                            Dim nCena As Decimal = Konv.ObjVoDec(KojTekstEtiketa(i).bCena)
                            Dim nIdLab As Integer = KojTekstEtiketa(i).bIDLabela
                            If Me.esl.PostaviCena(nCena, nIdLab, 1) = False Then
                                sGreska &= nIdLab.ToString() & vbCrLf
                            End If
                        Next
                    End If
                    If sGreska <> "" Then
                        Msg.Por("esl-greska")
                    End If
                    ' The antenna is switched off only on the path where it was switched on.
                    Me.esl.IskluciAnteni()
                    Me.esl.Zavrsi()
                Else
                    Me.esl.Zavrsi()
                    Msg.Por("esl-greska")
                End If
            Else
                Msg.Por("esl-greska")
            End If


        ElseIf sEtik = "Zal" Then

            ' The Zal send runs only while chPoIzbor is unticked.
            If chPoIzbor.Checked = False Then

                ' The place count text replaces the default "6" in TipPec.
                If chPocnuvaSo.Checked = True Then
                    PocnuvaSo = DaNe.Da
                    TipPec = txtKolkuMesta.Text

                End If

                ' The range check runs only for other firms and only when article codes are not
                ' alphanumeric, because it converts both codes to integers.
                If KojaFirma <> "TAC" Then
                    If TekParam.AlfaKatart <> "D" Then
                        If txtArtOd.Text.Trim <> "" Then
                            lnArtOd = Convert.ToInt32(txtArtOd.Text)
                        Else
                            lnArtOd = 0
                        End If
                        ' A blank start counts as 0 and a blank end as 999999, so an open range
                        ' always triggers the confirmation below.
                        If txtArtDo.Text.Trim <> "" Then
                            lnArtDo = Convert.ToInt32(txtArtDo.Text)
                        Else
                            lnArtDo = 999999
                        End If

                        ' From 10 to 150 gives 140, above 100, so the user must confirm. From 200
                        ' to 100 gives -100, and the method returns with no message and no send.
                        If lnArtDo - lnArtOd > 100 Then
                            If Msg.Norrelor("pec-etik", "", DaNe.Da) = False Then Exit Sub
                        ElseIf lnArtDo - lnArtOd < 0 Then
                            Exit Sub
                        End If
                    End If
                End If
                ' If none of the first three is checked, the filter falls to Negativni.
                Dim KojeZal As KojaZaliha
                If optSite.Checked = True Then
                    KojeZal = KojaZaliha.Site
                ElseIf optNeNula.Checked = True Then
                    KojeZal = KojaZaliha.NeNula
                ElseIf optPoz.Checked = True Then
                    KojeZal = KojaZaliha.Pozitivni
                Else
                    KojeZal = KojaZaliha.Negativni
                End If


                Dim pk As Podreduvanje = Podreduvanje.PoSifra
                UnvMater.ElekLabeliZal(txtOrgEd.Text.Trim, KojeZal, txtArtOd.Text.Trim, txtArtDo.Text.Trim, txtKom.Text.Trim, pk, txtGr.Text.Trim, txtPodg.Text.Trim, txtLok.Text.Trim, PocnuvaSo, TipPec, Cena, SoCeniPak, CenaPak, SoCeniPakSt, "", "", KojTekstEtiketa)
                ' Same send sequence and error gathering as the Razl branch above.
                Dim sGreska As String = "Ne se povrzav"

                If Me.esl.Zapocni() Then
                    If Me.esl.VkluciAntena(1) Then
                        Thread.Sleep(10000)
                        sGreska = ""
                        If KojTekstEtiketa IsNot Nothing Then
                        For i As Integer = 0 To KojTekstEtiketa.Length - 1
                            Dim nCena As Decimal = Konv.ObjVoDec(KojTekstEtiketa(i).bCena)
                            Dim nIdLab As Integer = KojTekstEtiketa(i).bIDLabela
                            If Me.esl.PostaviCena(nCena, nIdLab, 1) = False Then
                                sGreska &= nIdLab.ToString() & vbCrLf
                            End If
                        Next
                        End If
                        If sGreska <> "" Then
                            Msg.Por("esl-greska")
                        End If
                        Me.esl.IskluciAnteni()
                        Me.esl.Zavrsi()
                    Else
                        Me.esl.Zavrsi()
                        Msg.Por("esl-greska")
                    End If
                Else
                    Msg.Por("esl-greska")
                End If
            End If
        End If

        ' Cleared after every pass that reaches the end. The early Exit Sub paths skip this line,
        ' which cmdTest_Click covers.
        PecEtik.bTestEtiketa = DaNe.Ne

    End Sub


    ''' <summary>
    ''' A code shorter than 6 characters, such as "12", ticks the starts-with box when the config
    ''' flag is "D". A full six-character or blank code changes nothing.
    ''' </summary>
    Private Sub txtPodg_Validated(ByVal sender As Object, ByVal e As EventArgs) Handles txtPodg.Validated
        If txtPodg.Text.Trim <> "" Then
            If Len(txtPodg.Text.Trim) < 6 Then
                If PocnuvaSo = "D" Then
                    chPocnuvaSo.Checked = True
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Must be set before NacrtajEkran and DrugoLoad run, since both branch on it.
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
    ''' Sets the test flag, runs the normal send path and clears the flag again, also when
    ''' IzvrsiPrikaz returns early.
    ''' </summary>
    Private Sub cmdTest_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdTest.Click

        PecEtik.bTestEtiketa = DaNe.Da

        IzvrsiPrikaz()
        PecEtik.bTestEtiketa = DaNe.Ne


    End Sub

    Private Sub PodigniXML()

        If ImeXML = "" Then
            Exit Sub
        End If

        ' Any earlier dataset is disposed and replaced, so the grid never keeps rows from a
        ' previously chosen file.
        If IsNothing(oDS) Then
            oDS = New DataSet()
        Else
            oDS.Dispose()
            oDS = Nothing
            oDS = New DataSet()
        End If

        ' A read error is ignored, so a missing or bad file leaves the new dataset empty or partly
        ' filled.
        Try
            oDS.ReadXml(PatekaXML & ImeXML)
        Catch exc As Exception
        End Try


        ' The grid always ends bound to the new dataset. When it already had a source, it is
        ' unbound first.
        If IsNothing(grd_Data.DataSource) = True Then
            grd_Data.DataSource = oDS
        Else
            grd_Data.DataSource = Nothing
            grd_Data.DataSource = oDS
        End If

    End Sub

    ''' <summary>
    ''' AcceptChanges runs before WriteXml. If the write succeeds, oDS is then disposed and set to Nothing, so PodigniXML
    ''' must run before oDS is used again, as cmdXML_Click does.
    ''' </summary>
    Private Sub PromeniXML()

        oDS.AcceptChanges()
        Try
            oDS.WriteXml(PatekaXML & ImeXML)
        Catch exc As Exception
            ' On a write error oDS is kept, so cmdXML_Click skips the reload and the grid keeps
            ' its edits.
            MessageBox.Show(exc.Message)
            Exit Sub
        End Try

        oDS.Dispose()
        oDS = Nothing

    End Sub

    ''' <summary>
    ''' Saves the grid's data, then reloads from the file only when the save succeeded and cleared
    ''' oDS, so the grid shows what was written.
    ''' </summary>
    Private Sub cmdXML_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdXML.Click
        PromeniXML()
        If IsNothing(oDS) Then PodigniXML()
    End Sub

    ''' <summary>
    ''' A checked button with text "A " sets ImeXML to "A.xml". Unchecking also raises the event, so
    ''' only the newly checked button loads a file.
    ''' </summary>
    Private Sub OPT_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs)
        Const Da As Boolean = True
        Dim KojOpt As OpstRadioButton = DirectCast(sender, OpstRadioButton)

        If KojOpt.Checked = Da Then
            ImeXML = KojOpt.Text.Trim & ".xml"

            PodigniXML()
        End If
    End Sub

    Private Sub cmdPrikNar_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdPrikNar.Click

        ' Lists orders dated from 15 days before today up to today. The order type parameter is
        ' always null.
        Dim cmd As New SqlCommand()
        With cmd
            .Connection = cn
            .CommandType = CommandType.StoredProcedure
            .CommandText = "sp_PreglNarKratok"

            .Parameters.Clear()

            ' A blank org unit is sent as DBNull; otherwise the text is converted to an integer.
            .Parameters.Add(New SqlParameter("@Sifra_OE", IIf(txtOrgEd.Text = "", System.DBNull.Value, Konv.ObjVoInt(txtOrgEd.Text))))
            .Parameters.Add(New SqlParameter("@Koi_TipNar", System.DBNull.Value))
            .Parameters.Add(New SqlParameter("@Datum_Od", Date.Today.AddDays(-15)))

            .Parameters.Add(New SqlParameter("@Datum_Do", Date.Today))
            If cmdPrikNarSamoNerealiz = "N" Then .Parameters.Add(New SqlParameter("@Realiz", "N"))
        End With

        ' The picker is modal. Its chosen code is read before Close and Dispose.
        Dim Naracka As New frmMatic("NARACKI", cmd)
        Naracka.ShowDialog()
        If (Not Naracka.NarednaForma Is Nothing) Then oForm.ActiveControl = Naracka.NarednaForma
        Dim NarId As String = Naracka.Sifra
        Naracka.Close()
        Naracka.Dispose()
        ' An empty code means no order was chosen, and nothing is loaded.
        If NarId <> "" Then
            Dim NarIdInt As Integer = Konv.TxtVoInt(NarId)

            Dim cmd2 As New SqlClient.SqlCommand
            Dim rdr As SqlDataReader
            Try
                With cmd2
                    .Connection = cn
                    .CommandType = CommandType.StoredProcedure
                    .CommandText = "sp_PodigniNarackiSkrSoID"

                    .Parameters.Clear()

                    .Parameters.Add(New SqlParameter("@NarID", NarIdInt))
                    rdr = .ExecuteReader
                End With
                ' Only the first row is used. It overwrites the org unit, order type and document
                ' number fields.
                If rdr.Read = True Then
                    txtOrgEd.Text = Konv.ObjVoStr(rdr("Sifra_OE"))
                    txtTipNar.Text = Konv.ObjVoStr(rdr("Sifra_Nar"))
                    txtBrDok.Text = Konv.ObjVoStr(rdr("Broj_Nar"))
                End If
                rdr.Close()
            Catch ex As Exception
                ' The reader is closed again under its own Try, so a failed close cannot hide the
                ' first error.
                Try
                    rdr.Close()
                Catch exc As Exception
                End Try
                MessageBox.Show(ex.Message)
            End Try
        End If

    End Sub

End Class

' Collects filter settings for two order reports and runs the chosen one: "AN" (analysis) or "PN"
' (review), set through KojIzv. NacrtajEkran lays out a different set of fields for each code,
' DrugoLoad fills in defaults, and IzvrsiPrikaz reads the controls into filter values and calls
' AnalSledNarac or PrPotvSledNarac. The Validated handlers keep each org-unit field and its group
' field exclusive of each other. The ValueChanged handlers clear a range's "all" checkbox as soon
' as one of its dates changes. sKojIzv is read by the layout, the title, the internal name, the
' sort list and the dispatch, so it has to hold its value before those run.
Option Strict Off
Option Explicit On 

Imports System.Windows.Forms
Imports WTrgP.modPrv
Imports WTrgP.Izvestai
Imports WTrgP.IzvKomerc
Imports WTrgP.AltIm


Partial Public Class PodgAnSledNarac
    Inherits PodgOpst

    ''' <summary>
    ''' Error provider passed to txtKolkuMesta; NacrtajEkran binds it to this form.
    ''' </summary>
    Private GreskaProv As New ErrorProvider
    ''' <summary>
    ''' Settings read once from TekParam when the form is built; later changes to the parameters do
    ''' not reach an open form.
    ''' </summary>
    Private KojaFirma As String = TekParam.KojaFirma.Trim
    ''' <summary>
    ''' "D" lays out the starts-with checkbox and lets txtPodg_Validated tick it; any other value
    ''' hides it, so eDaliPocnuvaSo stays Ne.
    ''' </summary>
    Private PocnuvaSo As String = TekParam.ZemiStr("PodgPocnuvaSo")
    ''' <summary>
    ''' Default order type put into txtTipNar in DrugoLoad.
    ''' </summary>
    Private SifNar As String = TekParam.ZemiStr("RNar_Dok")
    ''' <summary>
    ''' Default org unit: it goes to txtOrgEdNar for "AN" and to txtOrgEd for "PN".
    ''' </summary>
    Private SifOrgEd As String = TekParam.ZemiStr("RNar_Oe")
    ''' <summary>
    ''' Default org-unit group, used for both the sales and the stock group fields.
    ''' </summary>
    Private SifOrgEdZal As String = TekParam.ZemiStr("RNar_Zal")
#Region "Komponentite"

    Private lblOrgEd As New Label
    Private lblImeOrgEd As New Label
    Private WithEvents txtOrgEd As New WTrgP.TugaSifra("OrgEd", 6, lblImeOrgEd, Nothing)
    Private lblGOrgEd As New Label
    Private lblGImeOrgEd As New Label
    Private WithEvents txtGOrgEd As New WTrgP.TugaSifra("GrOrg", 6, lblGImeOrgEd, True, Nothing)
    Private lblTZOrgEd As New Label
    Private lblTZImeOrgEd As New Label
    Private WithEvents txtTZOrgEd As New WTrgP.TugaSifra("OrgEd", 6, lblTZImeOrgEd, Nothing)
    Private lblTZGOrgEd As New Label
    Private lblTZGImeOrgEd As New Label
    Private WithEvents txtTZGOrgEd As New WTrgP.TugaSifra("GrOrg", 6, lblTZGImeOrgEd, True, Nothing)
    Private lblOrgEdNar As New Label
    Private lblImeOrgEdNar As New Label
    Private WithEvents txtOrgEdNar As New WTrgP.TugaSifra("OrgEd", 6, lblImeOrgEdNar, Nothing)
    Private lblOd As New Label
    Private lblDo As New Label
    Private WithEvents txtOd As New WTrgP.DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private WithEvents txtDo As New WTrgP.DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private lblNaplOd As New Label
    Private WithEvents txtNaplOd As New WTrgP.DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private WithEvents txtNaplDo As New WTrgP.DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private lblPodr As New Label
    Private WithEvents lstPodr As New WTrgP.OpstListBox
    Private lblKom As New Label
    Private lblImeKom As New Label
    Private WithEvents txtKom As New WTrgP.TugaSifra("Komint", 6, lblImeKom, Nothing)
    Private lblArt As New Label
    Private lblImeArt As New Label
    Private WithEvents txtArtOd As New WTrgP.TugaSifra("KatArt", 6, lblImeArt, Nothing)
    Private lblArtDo As New Label
    Private lblImeArtDo As New Label
    Private WithEvents txtArtDo As New WTrgP.TugaSifra("KatArt", 6, lblImeArtDo, Nothing)
    Private lblGr As New Label
    Private lblImeGr As New Label
    Private WithEvents txtGr As New WTrgP.TugaSifra("Grupi", 3, lblImeGr, Nothing)
    Private lblPodg As New Label
    Private lblImePodg As New Label
    Private WithEvents txtPodg As New WTrgP.TugaSifra("Podgrupi", 6, lblImePodg, Nothing)
    Private lblKolkuMesta As New Label
    Private WithEvents txtKolkuMesta As New WTrgP.StrTextBox(1, "23456", False, GreskaProv)
    Private lblOpisKolkuMesta As New Label
    Private lblPocnuvaSo As New Label
    Private WithEvents chPocnuvaSo As New WTrgP.OpstCheckBox
    Private lblTipDok As New Label
    Private lblImeTipDok As New Label
    Private WithEvents txtTipDok As New WTrgP.TugaSifra("TipDok", 6, lblImeTipDok, Nothing)
    Private lblTipNar As New Label
    Private lblImeTipNar As New Label
    Private WithEvents txtTipNar As New WTrgP.TugaSifra("TipNarac", 6, lblImeTipNar, Nothing)
    Private lblDogOd As New Label
    Private lblDogDo As New Label
    Private WithEvents txtDogOd As New WTrgP.DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private WithEvents txtDogDo As New WTrgP.DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private lblOcekOd As New Label
    Private lblOcekDo As New Label
    Private WithEvents txtOcekOd As New WTrgP.DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private WithEvents txtOcekDo As New WTrgP.DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private lblPristOd As New Label
    Private lblPristDo As New Label
    Private WithEvents txtPristOd As New WTrgP.DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private WithEvents txtPristDo As New WTrgP.DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private lblchDog As New Label
    Private lblchOcek As New Label
    Private lblchPrist As New Label
    Private lblchNapl As New Label
    Private WithEvents chSiteDog As New WTrgP.OpstCheckBox
    Private WithEvents chSiteOcek As New WTrgP.OpstCheckBox
    Private WithEvents chSitePrist As New WTrgP.OpstCheckBox
    Private WithEvents chSiteNapl As New WTrgP.OpstCheckBox
    Private WithEvents chNereal As New WTrgP.OpstCheckBox
    Private WithEvents chReal As New WTrgP.OpstCheckBox
    Private WithEvents chOtkaz As New WTrgP.OpstCheckBox
    Private grboxStatus As New GroupBox
    Private WithEvents chIma As New WTrgP.OpstCheckBox
    Private WithEvents chNema As New WTrgP.OpstCheckBox
    Private grboxVetBr As New GroupBox
    Private WithEvents optStandarden As New WTrgP.OpstRadioButton
    Private WithEvents optSkraten As New WTrgP.OpstRadioButton
    Private WithEvents chStavki As New WTrgP.OpstCheckBox
    Private WithEvents optSpecifikacija As New WTrgP.OpstRadioButton
    Private WithEvents optNaplata As New WTrgP.OpstRadioButton
    Private grboxKojIzv As New GroupBox
    Private grboxTekZal As New GroupBox
    Private grboxOrgEd As New GroupBox
    Private grboxNarac As New GroupBox
#End Region
    ''' <summary>
    ''' Report code, "AN" or "PN". Any other value gets a mixed layout, ImeIzvestaj returns Nothing
    ''' for it, and IzvrsiPrikaz sends it down the "PN" branch.
    ''' </summary>
    Dim sKojIzv As String

    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost, True)
        InitializeComponent()
    End Sub

    Protected Overrides Function ImeInterno() As String
        ' Joins the user part, the report code and a fixed suffix. For example, if ImeNaUserot is
        ' "X" and sKojIzv is "PN", the result is "XPNAnSledNarac", so the two reports get separate
        ' names.
        Return ImeNaUserot & sKojIzv & "AnSledNarac"
    End Function

    Protected Overrides Function PregledKadeDef() As String
        Return "G"
    End Function

    Protected Overrides Function ImeIzvestaj() As String
        ' The title depends only on the report code; the "^" characters are part of the stored
        ' text.
        If sKojIzv = "AN" Then
            Return "ANALIZA ZA NARA^KI"
        ElseIf sKojIzv = "PN" Then
            Return "PREGLED NA NARA^KI"
        End If
    End Function

    ''' <summary>
    ''' Fills two panels. The left one holds the customer, a date range and, for "PN", the status,
    ''' vet-broj and layout groups. The right one holds three org-unit groups for "AN", or three
    ''' more date ranges for "PN", and then a common block of article, group and sort fields.
    ''' txtOrgEd and txtTipNar each sit in the right groups for "AN" but in the common block for
    ''' "PN", so each control is placed only once.
    ''' </summary>
    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("meni-toplist", 550, fontTekNum, 9, 880)
        SetirajParamForma(TipoviMaski.Gusta)

        NovContainer(pnlLev)

        NovBezGroup()

        NadoluTekMe(0.01!)
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("p-komint_kto"), 6, lblKom, txtKom, lblImeKom, 10)


        ' The sales-date range is shown for every code except "PN"; "PN" instead shows the
        ' agreement-date range with its own "all" checkbox.
        If sKojIzv <> "PN" Then
            DodPoleMe("p-dat_prod", 8, lblOd, txtOd)
            DodPoleMeDesnoTxt(1, 8, lblOd, txtDo)
        Else
            DodPoleMe("p-dat_dog", 8, lblDogOd, txtDogOd)
            DodPoleMeDesnoTxt(1, 8, lblDogOd, txtDogDo)
            DodPoleMe("prazen", 9, lblchDog, chSiteDog)
        End If

        ZavrsiNovBezGroup()


        ' The three "PN" groups each end with ZavrsiGroupRadio(190), including the two that are
        ' built as checkbox groups.
        If sKojIzv = "PN" Then
            NovGroupCheckBox(grboxStatus, pnlLev, "status")
            DodPoleCheckBox("p-ne_realiz", chNereal)
            DodPoleCheckBox("p-realiz", chReal)
            DodPoleCheckBox("p-otkazani", chOtkaz)
            ZavrsiGroupRadio(190)

            NovGroupCheckBox(grboxVetBr, pnlLev, "vet-broj")
            DodPoleCheckBox("p-ima", chIma)
            DodPoleCheckBox("p-nema", chNema)
            ZavrsiGroupRadio(190)

            NovGroupRadio(grboxKojIzv, pnlLev, "p-prik")
            DodPoleRadio("p-standard", optStandarden)
            DodPoleRadio("p-skr", optSkraten)
            DodPoleRadio("p-specif", optSpecifikacija)
            DodPoleRadio("p-naplata", optNaplata)
            DodPoleCheckBox("meni-art", chStavki)
            ZavrsiGroupRadio(190)

        End If

        NovContainer(pnlDesen)

        ' For "AN" the right panel holds three groups: sales, stock and orders. Each pairs an
        ' org-unit field with either a group field or an order-type field.
        If sKojIzv = "AN" Then
            NovGroup(grboxTekZal, pnlDesen, "p-prodazba")
            DodPoleOpis("p-OE", 6, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)
            DodPoleOpis("p-gr_orged", 6, lblGOrgEd, txtGOrgEd, lblGImeOrgEd, 10)
            ZavrsiGroup(390)

            NovGroup(grboxOrgEd, pnlDesen, "p-zaliha")
            DodPoleOpis("p-OE", 6, lblTZOrgEd, txtTZOrgEd, lblTZImeOrgEd, 10)
            DodPoleOpis("p-gr_orged", 6, lblTZGOrgEd, txtTZGOrgEd, lblTZGImeOrgEd, 10)
            ZavrsiGroup(390)

            NovGroup(grboxNarac, pnlDesen, "m-naracki")
            DodPoleOpis("p-OE", 6, lblOrgEdNar, txtOrgEdNar, lblImeOrgEdNar, 10)
            DodPoleOpis("p-tipnar", 6, lblTipNar, txtTipNar, lblImeTipNar, 10)
            ZavrsiGroup(390)
        Else
            ' For "PN" the right panel holds the expected, arrival and payment date ranges, each
            ' followed by its "all" checkbox.
            NovBezGroup()

            NadoluTekMe(0.01!)
            DodPoleMe("p-dat_ocek", 8, lblOcekOd, txtOcekOd)
            DodPoleMeDesnoTxt(1, 8, lblOcekOd, txtOcekDo)
            DodPoleMe("prazen", 9, lblchOcek, chSiteOcek)

            DodPoleMe("p-dat_prist", 8, lblPristOd, txtPristOd)
            DodPoleMeDesnoTxt(1, 8, lblPristOd, txtPristDo)
            DodPoleMe("prazen", 9, lblchPrist, chSitePrist)

            DodPoleMe("p-dat_naplata", 8, lblNaplOd, txtNaplOd)
            DodPoleMeDesnoTxt(1, 8, lblNaplOd, txtNaplDo)
            DodPoleMe("prazen", 9, lblchNapl, chSiteNapl)
            ZavrsiNovBezGroup()
        End If


        NovBezGroup()
        ' The document-type field exists only in the "AN" layout. IzvrsiPrikaz still checks it in
        ' both modes, and DrugoLoad fills it with "132" in both modes.
        If sKojIzv = "AN" Then
            DodPoleOpisMe("p-TD", 6, lblTipDok, txtTipDok, lblImeTipDok, 10)
        Else
            DodPoleOpisMe("p-OE", 6, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)
            DodPoleOpisMe("p-tipnar", 6, lblTipNar, txtTipNar, lblImeTipNar, 10)
        End If
        DodPoleOpisMe("p-art_od", 6, lblArt, txtArtOd, lblImeArt, 15)
        DodPoleOpisMe("p-art_do", 6, lblArtDo, txtArtDo, lblImeArtDo, 15)

        DodPoleOpisMe("Grupa", 6, lblGr, txtGr, lblImeGr, 10)

        ' The checkbox is laid out only when the parameter is "D"; otherwise it stays unchecked.
        If PocnuvaSo = "D" Then DodPoleMe("prazen", 10, lblPocnuvaSo, chPocnuvaSo)

        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("Podgrupa"), 6, lblPodg, txtPodg, lblImePodg, 10)
        DodPoleMe("p-podr", 10, lblPodr, lstPodr)

        ZavrsiNovBezGroup()

        DefContainer()
    End Sub

    ''' <summary>
    ''' Sets defaults after the screen is built. The order matters: the five "from" dates are set
    ''' first, which fires the ValueChanged handlers that clear the "all" checkboxes. The checkboxes
    ''' are ticked only afterwards, so they start checked.
    ''' </summary>
    Protected Overrides Sub DrugoLoad()
        Me.ActiveControl = txtKom
        txtOd.Value = PrvDatumGod(Now)
        txtDogOd.Value = PrvDatumGod(Now)
        txtOcekOd.Value = PrvDatumGod(Now)
        txtPristOd.Value = PrvDatumGod(Now)
        txtNaplOd.Value = PrvDatumGod(Now)
        ' Fills the sort list before lstPodr.TopIndex is set below, so that index 2 exists in "PN"
        ' mode.
        PopolniListi
        grboxTekZal.Text = UCase(grboxTekZal.Text)
        grboxOrgEd.Text = UCase(grboxOrgEd.Text)
        grboxNarac.Text = UCase(grboxNarac.Text)

        chPocnuvaSo.Text = resTek.GetStrRob("p-pocnuva_so")
        txtKolkuMesta.Text = "6"
        lblOpisKolkuMesta.Text = resTek.GetStrRob("p-kolku_mesta")
        ' Adds a lower-case suffix to the document-type label that NacrtajEkran created.
        lblTipDok.Text &= " - " & LCase(resTek.GetStrRob("p-vlez"))

        ' These "all" boxes must be ticked after the date assignments above, or the date handlers
        ' would untick them again.
        chStavki.Checked = True
        chSiteDog.Checked = True
        chSiteOcek.Checked = True
        chSitePrist.Checked = True
        chSiteNapl.Checked = True
        chSiteDog.Text = resTek.GetStrRob("p-check")
        chSiteOcek.Text = chSiteDog.Text
        chSitePrist.Text = chSiteDog.Text
        chSiteNapl.Text = chSiteDog.Text

        With lstPodr
            .Height = .Height + 10
        End With

        ' IzvrsiPrikaz reads TopIndex as the sort choice, so 2 makes "PN" start in date order
        ' while "AN" keeps 0, code order.
        If sKojIzv = "AN" Then
            txtOrgEdNar.Text = SifOrgEd
        Else
            txtOrgEd.Text = SifOrgEd
            lstPodr.TopIndex = 2
        End If

        txtTipNar.Text = SifNar
        ' Code assignment does not raise Validated, so filling the group fields here does not
        ' clear the matching org-unit fields.
        txtTZGOrgEd.Text = SifOrgEdZal
        txtGOrgEd.Text = SifOrgEdZal

        ' Every status and vet-broj box starts ticked, which sends "S" and Da flags unless the
        ' user narrows them.
        chNereal.Checked = True
        chReal.Checked = True
        chOtkaz.Checked = True
        chIma.Checked = True
        chNema.Checked= True
        optStandarden.Checked = True
        txtTipDok.Text = "132"


        btnEkran.Checked = True

        IminjataPostavi()
    End Sub

    ''' <summary>
    ''' Sets fixed Name values on the controls listed here. optSpecifikacija and the date fields get
    ''' no Name in this class.
    ''' </summary>
    Private Sub IminjataPostavi()
        txtOrgEd.Name = "tOrgEd"

        txtGOrgEd.Name = "tGOrgEd"

        txtTZOrgEd.Name = "tTZOrgEd"

        txtTZGOrgEd.Name = "tTZGOrgEd"

        txtOrgEdNar.Name = "tOrgEdNar"

        txtTipDok.Name = "tTipDok"

        txtTipNar.Name = "tTipNar"

        txtArtOd.Name = "tArtOd"

        txtArtDo.Name = "tArtDo"

        txtKom.Name = "tKom"

        txtGr.Name = "tGr"

        txtPodg.Name = "tPodg"

        lstPodr.Name = "olbPodr"

        chPocnuvaSo.Name = "cPocnuvaSo"

        txtKolkuMesta.Name = "tKolkuMesta"

        chNereal.Name = "cNerealiz"

        chReal.Name = "cReal"

        chOtkaz.Name = "cOtkaz"

        chIma.Name = "cIma"

        chNema.Name = "cNema"

        optStandarden.Name = "oStandarden"

        optSkraten.Name = "oSkraten"

        optNaplata.Name = "oNaplata"

        chStavki.Name = "cStavki"

        btnEkran.Name = "bEkran"
        btnPreview.Name = "bPreview"
        btnPrint.Name = "bPrint"
    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        TocnaVisina = ZgolemenaVisina(2.9)
    End Function

    Protected Overrides Sub NaknPoPotv()
        Me.ActiveControl = txtKom
    End Sub

    ''' <summary>
    ''' Builds the sort list. The position of each item, not its value, sets the sort in
    ''' IzvrsiPrikaz: 0 is code, 1 is name and 2 is date. The date entry is added only for "PN".
    ''' </summary>
    Private Sub PopolniListi()
        Dim al As New ArrayList
        lstPodr.Font = New Font(fontTekNum, 9)

        With al
            .Add(New WTrgP.ArrListBox(resTek.GetStrRob("Sifra"), ""))
            .Add(New WTrgP.ArrListBox(resTek.GetStrRob("p-azbucen"), ""))
            If sKojIzv = "PN" Then .Add(New WTrgP.ArrListBox(resTek.GetStrRob("datum"), ""))

        End With
        With lstPodr
            .DataSource = al
            .DisplayMember = "getIme"
            .ValueMember = "getKod"
        End With
    End Sub

    ''' <summary>
    ''' Starts from defaults (no starts-with, items shown, all statuses, vet-broj "S", standard
    ''' layout) and lets each control override one of them. bAzur is always True, so "= bAzur" means
    ''' "is checked".
    ''' </summary>
    Protected Overrides Sub IzvrsiPrikaz()
        Dim bAzur As Boolean = True
        Dim sOd As String = ""
        Dim sDo As String = ""
        Dim sDogOd As String = ""
        Dim sDogDo As String = ""
        Dim sPod As String = ""
        Dim sPDo As String = ""
        Dim sNOd As String = ""
        Dim sNDo As String = ""
        Dim sPrOd As String = ""
        Dim sPrDo As String = ""
        Dim sOrgEd, sGrOrgEd, sTZOrgEd, sTZGrOrgEd As String
        Dim eDaliPocnuvaSo As DaNe
        Dim sBrKat As String
        Dim eApkazStavki, eNerealiz, eRealiz, eOtkazani As DaNe
        Dim sVetBr As String
        Dim sKakov As KakovReport
        Dim baza As New BazaTipDok
        Dim eSrt As Podreduvanje
        Dim Li As Greski

        sOrgEd = txtOrgEd.Text
        sGrOrgEd = txtGOrgEd.Text
        sTZOrgEd = txtTZOrgEd.Text
        sTZGrOrgEd = txtTZGOrgEd.Text

        eDaliPocnuvaSo = DaNe.Ne
        sBrKat = "6"
        eApkazStavki = DaNe.Da
        eNerealiz = DaNe.Da
        eRealiz = DaNe.Da
        eOtkazani = DaNe.Da
        sVetBr = "S"
        sKakov = KakovReport.Standarden

        ' A document type is checked only when it is entered and loads as an existing record; then
        ' its Sifra_Za must be "2", or a message is shown and no report runs. If the record cannot
        ' be loaded, the code carries on without the check.
        If txtTipDok.Text <> "" Then
            If baza.Podigni(txtTipDok.Text, PodigniOpcii.Postoecki, Li) Then
                If Konv.ObjVoStr(baza.Sifra_Za) <> "2" Then
                    Msg.Por("VnVlezTipDok")
                    Exit Sub
                End If
            End If
        End If

        ' Sorting follows lstPodr.TopIndex: 1 gives name, 2 gives date, and anything else gives
        ' code.
        If lstPodr.TopIndex = 1 Then
            eSrt = Podreduvanje.PoIme
        ElseIf lstPodr.TopIndex = 2 Then
            eSrt = Podreduvanje.PoDatum
        Else
            eSrt = Podreduvanje.PoSifra
        End If

        ' The sales dates are always sent as text, while the other ranges stay empty strings
        ' unless their "all" box is unticked.
        sOd = Convert.ToString(txtOd.Value)
        sDo = Convert.ToString(txtDo.Value)
        If chPocnuvaSo.Checked = bAzur Then eDaliPocnuvaSo = DaNe.Da
        If Not chStavki.Checked Then eApkazStavki = DaNe.Ne

        If Not chNereal.Checked Then eNerealiz = DaNe.Ne
        If Not chReal.Checked Then eRealiz = DaNe.Ne
        If Not chOtkaz.Checked Then eOtkazani = DaNe.Ne

        ' Example: ticking only chIma gives "D" and ticking only chNema gives "N". Ticking both,
        ' or neither, keeps "S".
        If chIma.Checked = bAzur And chNema.Checked = False Then
            sVetBr = "D"
        ElseIf chIma.Checked = False And chNema.Checked = bAzur Then
            sVetBr = "N"
        End If

        ' A ticked "all" box leaves both ends of that range empty, so the dates in its fields are
        ' ignored.
        If Not chSiteDog.Checked Then
            sDogOd = Convert.ToString(txtDogOd.Value)
            sDogDo = Convert.ToString(txtDogDo.Value)
        End If

        If Not chSiteOcek.Checked Then
            sNOd = Convert.ToString(txtOcekOd.Value)
            sNDo = Convert.ToString(txtOcekDo.Value)
        End If

        If Not chSitePrist.Checked Then
            sPrOd = Convert.ToString(txtPristOd.Value)
            sPrDo = Convert.ToString(txtPristDo.Value)
        End If

        If Not chSiteNapl.Checked Then
            sPOd = Convert.ToString(txtNaplOd.Value)
            sPDo = Convert.ToString(txtNaplDo.Value)
        End If


        ' The first ticked radio wins: skraten, then specifikacija, then naplata. With none of
        ' them ticked, the layout stays Standarden.
        If optSkraten.Checked = bAzur Then
            sKakov = KakovReport.Skraten
        ElseIf optSpecifikacija.Checked = bAzur Then
            sKakov = KakovReport.PoArtikl
        ElseIf optNaplata.Checked = bAzur Then
            sKakov = KakovReport.Kontrolen
        End If

        ' "AN" passes the sales and stock org-unit filters, the sales dates, the group and the
        ' document type. Every other code passes the four optional date ranges, the status flags,
        ' vet-broj and the layout choice.
        If sKojIzv = "AN" Then
            AnalSledNarac(KadeIzv, sOrgEd, sGrOrgEd, sTZOrgEd, sTZGrOrgEd, sOd, sDo, txtArtOd.Text, txtArtDo.Text, txtKom.Text, eSrt, txtGr.Text, txtPodg.Text, txtTipDok.Text, txtTipNar.Text, txtOrgEdNar.Text)
        Else
            PrPotvSledNarac(KadeIzv, sDogOd, sDogDo, sNOd, sNDo, sPrOd, sPrDo, txtArtOd.Text, txtArtDo.Text, txtKom.Text, eSrt, txtPodg.Text, txtTipNar.Text, eDaliPocnuvaSo, eApkazStavki, txtOrgEd.Text, eRealiz, eNerealiz, eOtkazani, sVetBr, sKakov, sPOd, sPDo)
        End If
    End Sub


    ''' <summary>
    ''' Filling the org unit clears its group; text that is only spaces clears nothing.
    ''' </summary>
    Private Sub txtOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOrgEd.Validated
        If txtOrgEd.Text.Trim <> "" Then txtGOrgEd.Text = ""
    End Sub

    ''' <summary>
    ''' Filling the group clears the org unit, so only one of the two is sent.
    ''' </summary>
    Private Sub txtGOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtGOrgEd.Validated
        If txtGOrgEd.Text.Trim <> "" Then txtOrgEd.Text = ""
    End Sub

    ''' <summary>
    ''' Same rule as the sales pair, applied to the stock org unit.
    ''' </summary>
    Private Sub txtTZOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtTZOrgEd.Validated
        If txtTZOrgEd.Text.Trim <> "" Then txtTZGOrgEd.Text = ""
    End Sub

    ''' <summary>
    ''' Filling the stock group clears the stock org unit.
    ''' </summary>
    Private Sub txtTZGOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtTZGOrgEd.Validated
        If txtTZGOrgEd.Text.Trim <> "" Then txtTZOrgEd.Text = ""
    End Sub

    ''' <summary>
    ''' A subgroup code shorter than six characters after trimming, such as "12", ticks starts-with
    ''' when the parameter is "D". This handler never unticks it.
    ''' </summary>
    Private Sub txtPodg_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPodg.Validated
        If txtPodg.Text.Trim <> "" Then
            If Len(txtPodg.Text.Trim) < 6 Then
                If PocnuvaSo = "D" Then chPocnuvaSo.Checked = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' Any change to a range date, including one made by code, unticks that range's "all" box so
    ''' that IzvrsiPrikaz applies the range.
    ''' </summary>
    Private Sub txtDogOd_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDogOd.ValueChanged
        chSiteDog.Checked = False
    End Sub

    Private Sub txtDogDo_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDogDo.ValueChanged
        chSiteDog.Checked = False
    End Sub

    Private Sub txtOcekOd_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOcekOd.ValueChanged
        chSiteOcek.Checked = False
    End Sub

    Private Sub txtOcekDo_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOcekDo.ValueChanged
        chSiteOcek.Checked = False
    End Sub

    Private Sub txtPristOd_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPristOd.ValueChanged
        chSitePrist.Checked = False
    End Sub

    Private Sub txtPristDo_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPristDo.ValueChanged
        chSitePrist.Checked = False
    End Sub

    Private Sub txtNaplOd_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtNaplOd.ValueChanged
        chSiteNapl.Checked = False
    End Sub

    Private Sub txtNaplDo_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtNaplDo.ValueChanged
        chSiteNapl.Checked = False
    End Sub

    ''' <summary>
    ''' Must be set to "AN" or "PN" before the form lays itself out and runs a report.
    ''' </summary>
    Public Property KojIzv() As String
        Get
            Return sKojIzv
        End Get
        Set(ByVal Value As String)
            sKojIzv = Value
        End Set
    End Property

    ''' <summary>
    ''' Returns eight resource keys for the base class, the first of them empty.
    ''' </summary>
    Protected Overrides Function DefMeniLevo() As String()
        Return New String() {"", "a-anal_narac", "a-sost_narac", "a-potv_narac", _
                             "a-pregl_narac", "h-F8p", "h-F11", "h-F12"}
    End Function
End Class

''' <summary>
''' Builds and runs the parameter screen for one of three sales reports, chosen by the code held in
''' sKojIzv: "AP", "MPPM", or any other value, which is treated as the ABC report. NacrtajEkran lays
''' out tabs and fields, adding some fields only for certain report kinds. DrugoLoad fills the lists
''' and sets defaults. IzvrsiPrikaz reads every control into strings and DaNe flags and passes them
''' to one of three IzvKomerc methods. The Validated handlers show each contra check box only while
''' its list or text box holds a selection, and txtKomint refills the object combo. Layout, defaults
''' and the final call all branch on sKojIzv, so KojIzv must be set before the screen is drawn.
''' </summary>
Public Class PodgAnalProd
    Inherits PodgOpst

    Private GreskaProv As New ErrorProvider
    Private WithEvents MojTabOsnoven As New OpstEdenTabPage("", TipoviEkrani.Podg)
    Private WithEvents MojTabProba As New OpstEdenTabPage("", TipoviEkrani.Podg)
    Private WithEvents MojTabVtor As New OpstEdenTabPage("", TipoviEkrani.Podg)
    Private WithEvents MojTabTret As New OpstEdenTabPage("", TipoviEkrani.Podg)
    Private WithEvents MojTabTipDok As New OpstEdenTabPage("", TipoviEkrani.Podg)
    ''' <summary>
    ''' Read once when the form is built; the value "L" switches the group and subgroup lists to the
    ''' numeric font in DrugoLoad.
    ''' </summary>
    Private KirLatGrPodg As String = TekParam.P_KirLatGrupi
    ''' <summary>
    ''' Compared with a fixed firm code in DrugoLoad to decide whether splitting into components
    ''' starts checked.
    ''' </summary>
    Private KojaFirma As String = TekParam.KojaFirma
    ''' <summary>
    ''' Starts empty and is filled only by txtKomint_Validated, with the objects of the client code
    ''' typed there.
    ''' </summary>
    Private WithEvents lstObj As New OpstSifComboBox(True, OpstSifrovnik.KakovSifrovnikString.SifraPaIme)
    Private lblSifra_Obj As New Label
    ''' <summary>
    ''' Trimmed client code captured when txtKomint gains focus, so txtKomint_Validated rebuilds
    ''' lstObj only when the code has actually changed.
    ''' </summary>
    Private bBeseKom As String
    ''' <summary>
    ''' The comma-separated parameter becomes an array of document-type codes, for example "A,B"
    ''' gives two entries, which DrugoLoad uses to pre-check lstTipDokProd.
    ''' </summary>
    Private sTipDokProd() As String = Split(TekParam.TipDokProd, ",")

    'Tuga Sifri
    Private lblKom As New Label
    Private lblImeKom As New Label
    Private WithEvents txtKom As New TugaSifra("Komint", 6, lblImeKom, Nothing)
    Private lblArt As New Label
    Private lblImeArt As New Label
    Private WithEvents txtArtOd As New TugaSifra("KatArt", 6, lblImeArt, Nothing)
    Private lblArtDo As New Label
    Private lblImeArtDo As New Label
    Private WithEvents txtArtDo As New TugaSifra("KatArt", 6, lblImeArtDo, Nothing)
    Private lblKomint As New Label
    Private lblImeKomint As New Label
    Private WithEvents txtKomint As New TugaSifra("Komint", 6, lblImeKomint, Nothing)
    Private lblDatOd As New Label
    Private lblDatDo As New Label

    'DatumTextBoxovi
    Private WithEvents txtDatOd As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private WithEvents txtDatDo As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)

    'CheckBox y i Listbox-ovi
    Private lblOrged As New Label
    Private WithEvents lstOrgEd As New OpstChkListBox
    Private lblChOrgEd As New Label
    Private WithEvents chOrged As New OpstCheckBox
    Private lblOrgedZal As New Label
    Private WithEvents lstOrgEdZal As New OpstChkListBox
    Private lblGrupa As New Label
    Private WithEvents lstGrupa As New OpstChkListBox
    Private lblChGrupa As New Label
    Private WithEvents chGrupa As New OpstCheckBox
    Private lblPGrupa As New Label
    Private WithEvents lstPGrupa As New OpstChkListBox
    Private lblChPGrupa As New Label
    Private WithEvents chPGrupa As New OpstCheckBox
    Private lblKto As New Label
    Private WithEvents lstKto As New OpstChkListBox
    Private lblChKto As New Label
    Private WithEvents chKto As New OpstCheckBox
    Private lblBrand As New Label
    Private WithEvents lstBrand As New OpstChkListBox
    Private lblChBrand As New Label
    Private WithEvents chBrand As New OpstCheckBox
    Private lblLok As New Label
    Private WithEvents txtLok As New OpstTextBox
    Private lblChLok As New Label
    Private WithEvents chLok As New OpstCheckBox
    Private lblChSoDanok As New Label
    Private chSoDanok As New OpstCheckBox
    Private lblRazbijSostav As New Label
    Private chRazbijSostav As New OpstCheckBox
    Private lblTipDokProd As New Label
    Private lstTipDokProd As New OpstChkListBox
    Private lblRealiz As New Label
    Private WithEvents chRealiz As New OpstCheckBox
    Private lblPrikAltSif As New Label
    Private WithEvents chPrikAltSif As New OpstCheckBox
    Private lblZalPal As New Label
    Private WithEvents chZalPal As New OpstCheckBox
    Private lblSamoPodg As New Label
    Private WithEvents chSamoPodg As New OpstCheckBox

    'SE KORISTAT SAMO ZA MESECEN PREGLED
    Private lblBrMes As New Label
    ''' <summary>
    ''' Month count added to the start date in IzvrsiPrikaz to form the end of the period for the
    ''' MPPM and ABC reports.
    ''' </summary>
    Private txtBrMes As New NumTextBox("+0")
    Private optPoKolic As New OpstRadioButton
    Private optPoVredn As New OpstRadioButton
    Private chStavki As New OpstCheckBox

    'Grupbox-ovi mora zosto ako ne znae prasnjot gore dole od dolu lee
    Private grboxKakov As New GroupBox
    Private grboxZaliha As New GroupBox
    Private grboxPrikaz As New GroupBox
    Private grboxOpt As New GroupBox

    Private WithEvents optProdazna As New OpstRadioButton
    Private WithEvents optNabavna As New OpstRadioButton

    Private grboxMarza As New GroupBox

    ''' <summary>
    ''' Report-kind code set through KojIzv; "AP" and "MPPM" are tested explicitly and every other
    ''' value follows the ABC branches.
    ''' </summary>
    Private sKojIzv As String

    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost, True)
        InitializeComponent()
    End Sub
#Region "IZVESTAI"
    ''' <summary>
    ''' Chooses the title by report kind; any code other than "AP" or "MPPM" falls through to the
    ''' ABC title.
    ''' </summary>
    Protected Overrides Function ImeIzvestaj() As String
        If sKojIzv = "AP" Then
            Return "ANALIZA NA PRODA@BA"
        ElseIf sKojIzv = "MPPM" Then
            Return "MESE^NA PRODA@BA SO PROSE^NA MAR@A"
        Else
            Return "ABC ANALIZA I LAGER"
        End If
    End Function

    Protected Overrides Function ImeInterno() As String
        ' Joining the user name with the report kind gives each user a separate internal name for
        ' each of the three reports.
        Return ImeNaUserot & sKojIzv & "PodgAnalProd"
    End Function

    Protected Overrides Sub NacrtajEkran()
        'DESIGANTA NA EKRANOT ZA PODGOTOVKA ZA ANALIZA 
        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("prazen", 550, fontTekNum, 9, 880)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)
        NovContainer(pnlLev)

        'TAB-vi 
        '  TAB 1 se : Alatka, objekt, datum od, vo stolka se ovie datumi, Brmes, organizacioni delovi,plakjanje, zaliha

        NovTabCelAnchorGore(MojTabCel, 380)
        NovTabEden("m-oe", MojTabOsnoven, MojTabCel)

        ' TAB 1 - Osnoven

        NovContainer(MojTabOsnoven)
        NovBezGroup()
        ' The realisation check box exists only on the AP screen, so for the other reports
        ' chRealiz stays unchecked and Realiz is passed as Ne.
        If sKojIzv = "AP" Then
            DodPoleMe("prazen", 15, lblRealiz, chRealiz)
        End If

        DodPoleMe("p-orged_prom", 17, lblOrged, lstOrgEd)
        NadoluTekMe(3)
        DodPoleMe("prazen", 15, lblChOrgEd, chOrged)
        ' MPPM has no stock organisational-unit list; the empty Then branch skips it, so OrgEdZal
        ' is not sent to MPPMarza.
        If sKojIzv = "MPPM" Then
        Else
            DodPoleMe("p-orged_zal", 17, lblOrgedZal, lstOrgEdZal)
            NadoluTekMe(3)
        End If

        DodPoleMe("p-dat_vkprom", 8, lblDatOd, txtDatOd)
        NadoluTekMe(0.5)
        ' AP takes an explicit end date. MPPM and ABC instead take a month count, which
        ' IzvrsiPrikaz turns into an end date; MPPM also adds the only-prepared option.
        If sKojIzv = "AP" Then
            DodPoleMe("p-dat_3mes", 8, lblDatDo, txtDatDo)
        ElseIf sKojIzv = "MPPM" Then
            DodPoleMe("p-brmes", 3, lblBrMes, txtBrMes)
            DodPoleMe("prazen", 15, lblSamoPodg, chSamoPodg)
        Else
            DodPoleMe("p-brmes", 3, lblBrMes, txtBrMes)
        End If

        ZavrsiNovBezGroup()

        ' The margin basis radio group (purchase or sale price) is drawn only for MPPM, although
        ' DrugoLoad sets its default for every report kind.
        If sKojIzv = "MPPM" Then
            NovGroupRadio(grboxMarza, MojTabOsnoven, "m-DMarza")
            DodPoleRadio("p-proc_ponab", optNabavna)
            DodPoleRadio("p-proc_poprod", optProdazna)
            ZavrsiGroupRadio(190)
        End If

        ' Tab 2 TipDok 

        NovTabEden("meni-TD", MojTabTipDok, MojTabCel)
        NovContainer(MojTabTipDok)
        NovBezGroup()
        DodPoleMe("p-izlez", 16, lblTipDokProd, lstTipDokProd)
        ZavrsiNovBezGroup()

        ' TAB 2 Grupa

        NovTabEden("Grupa", MojTabProba, MojTabCel)
        NovContainer(MojTabProba)
        NovBezGroup()
        DodPoleMe("Grupa", 17, lblGrupa, lstGrupa)
        NadoluTekMe(3)
        DodPoleMe("prazen", 15, lblChGrupa, chGrupa)
        DodPoleMe(AltIm.NajdiOpcImeMaska("Podgrupa"), 17, lblPGrupa, lstPGrupa)
        NadoluTekMe(3)
        DodPoleMe("prazen", 15, lblChPGrupa, chPGrupa)
        ZavrsiNovBezGroup()

        NovTabEden("komint", MojTabVtor, MojTabCel)
        NovContainer(MojTabVtor)
        NovBezGroup()
        DodPoleOpisMe("komint", 6, lblKom, txtKom, lblImeKom, 10)
        ' Only the contra box is placed here; it is hidden until lstKto_Validated finds checked
        ' items.
        DodPoleMe("prazen", 15, lblChKto, chKto)
        DodPoleMe(AltIm.NajdiOpcImeMaska("brand"), 17, lblBrand, lstBrand)
        NadoluTekMe(3)
        DodPoleMe("prazen", 15, lblChBrand, chBrand)

        ' TAB 3

        ZavrsiNovBezGroup()
        NovTabEden("Lokacija", MojTabTret, MojTabCel)
        NovContainer(MojTabTret)
        NovBezGroup()
        DodPoleMe("Lokacija", 17, lblLok, txtLok)
        DodPoleMe("prazen", 15, lblChLok, chLok)
        ZavrsiNovBezGroup()

        ' CENTAR

        NovContainer(pnlDesen)
        NovBezGroup()

        NadoluTekMe(0.01)
        DodPoleMe("prazen", 13, lblZalPal, chZalPal)

        'DRUGA KOLONA VO SMALLSCEEN EKRANSKATA REZOLUCJIA LICATA
        DodPoleOpisMe("p-art_od", 6, lblArt, txtArtOd, lblImeArt, 15)

        DodPoleOpisMe("p-art_do", 6, lblArtDo, txtArtDo, lblImeArtDo, 15)
        DodPoleMe("prazen", 30, lblImeArt, lblImeArt)
        DodPoleOpisMe("m-kupuvac", 6, lblKomint, txtKomint, lblImeKomint, 10)
        DodPoleMe("m-obj", 20, lblSifra_Obj, lstObj)

        ' The with-tax box is drawn only for AP. It is pre-checked only for AP too, so for MPPM
        ' and ABC it stays unchecked and SoDanok is passed as Ne.
        If sKojIzv = "AP" Then
            DodPoleMe("prazen", 10, lblChSoDanok, chSoDanok)
        End If

        DodPoleMe("prazen", 14, lblRazbijSostav, chRazbijSostav)
        If sKojIzv = "AP" Then
            DodPoleMe("prazen", 18, lblPrikAltSif, chPrikAltSif)
        End If

        ZavrsiNovBezGroup()


        ' The quantity/value and with-items options appear only on the ABC screen; the other
        ' reports still read them, but their defaults are never changed there.
        If sKojIzv = "ABC" Then

            NovGroupRadio(grboxOpt, pnlDesen, "p-prik")
            DodPoleRadio("p-spkolic", optPoKolic)
            DodPoleRadio("p-spvredn", optPoVredn)
            DodPoleCheckBox("p-stavki", chStavki)
            ZavrsiGroupRadio(190)
        End If
        DefContainer()
    End Sub

    Protected Overrides Sub DrugoLoad()


        Me.ActiveControl = lstOrgEd

        txtDatOd.Value = PrvDatumGod(Now)
        lstOrgEd.PopolniLista("OrgEd")
        lstOrgEdZal.PopolniLista("OrgEd")

        ' If the parameter string contains "G", the group list shows the name before the code;
        ' otherwise the default layout is used. The same rule applies to "P" for subgroups below.
        If TekParam.PodrComboPoIme.IndexOf("G") >= 0 Then
            lstGrupa.PopolniLista("Grupi", OpstSifrovnik.KakovSifrovnikString.ImePaSifra)
        Else
            lstGrupa.PopolniLista("Grupi")
        End If

        If TekParam.PodrComboPoIme.IndexOf("P") >= 0 Then
            lstPGrupa.PopolniLista("Podgrupi", OpstSifrovnik.KakovSifrovnikString.ImePaSifra)
        Else
            lstPGrupa.PopolniLista("Podgrupi")
        End If

        lstBrand.PopolniLista("DrgPodel")
        lstKto.PopolniLista("Anal")

        'Ova Formata rabote so 100 visina
        lstOrgEd.Height = 100
        lstOrgEdZal.Height = 100
        lstGrupa.Height = 100
        lstPGrupa.Height = 100
        lstBrand.Height = 100
        lstKto.Height = 100

        'CheckKontra Angliska
        chOrged.Text = resTek.GetStrRob("p-kontra")
        ' Each contra box starts hidden. The matching Validated handler shows it only once its
        ' list or text box has a selection.
        chOrged.Visible = False
        If sKojIzv = "AP" Then
            ' Only AP starts with prices including tax; the box keeps its default unchecked state
            ' for the other reports.
            chSoDanok.Checked = True
        End If
        chSoDanok.Text = resTek.GetStrRob("p-cena_so_danok")
        chGrupa.Text = resTek.GetStrRob("p-kontra")
        chPGrupa.Text = resTek.GetStrRob("p-kontra")
        chGrupa.Visible = False
        chPGrupa.Visible = False

        chBrand.Visible = False
        chKto.Visible = False

        chKto.Text = resTek.GetStrRob("p-kontra")
        chBrand.Text = resTek.GetStrRob("p-kontra")

        chLok.Visible = False
        chLok.Text = resTek.GetStrRob("p-kontra")
        chRazbijSostav.Text = resTek.GetStrRob("p-razbij")
        If KojaFirma = "WELBEVIO" Then
            chRazbijSostav.Checked = True
        End If
        ' Document types come from the stored procedure, and then the entries listed in the
        ' TipDokProd parameter are checked.
        lstTipDokProd.PopolLstOdProcedura("sp_PodigniMatTipDok", "Sifra_Za", "1")
        lstTipDokProd.CekirajOdLista(sTipDokProd)
        lstTipDokProd.Height = 150
        lstTipDokProd.Width = 200
        lstObj.Height = 400
        lstObj.Visible = True
        chRealiz.Text = resTek.GetStrRob("p-realiz")

        chZalPal.Text = resTek.GetStrRob("p-zal_paleti")
        ' The pallet-stock box stays hidden until chRealiz is checked, as handled in
        ' chRealiz_CheckedChanged.
        chZalPal.Visible = False
        optPoKolic.Checked = True
        chStavki.Checked = True
        txtBrMes.Text = "6"
        chSamoPodg.Text = resTek.GetStrRob("p-samo_podg")
        ' Reads the report kind through the property, which returns the same sKojIzv; for ABC the
        ' stock units are pre-checked with CekirajDoSifra(900).
        If KojIzv = "ABC" Then
            lstOrgEdZal.CekirajDoSifra(900)
        End If
        ' With the purchase-price option as default, DaliProd stays Da in IzvrsiPrikaz; only
        ' choosing the sale-price option turns it to Ne.
        optNabavna.Checked = True
        chPrikAltSif.Text = resTek.GetStrRob("p-prik_alt_sif")

        If KirLatGrPodg = "L" Then
            lstPGrupa.Font = New System.Drawing.Font(fontTekNum, 9, FontStyle.Regular)
            lstGrupa.Font = New System.Drawing.Font(fontTekNum, 9, FontStyle.Regular)
        End If

        ' Runs after all lists are filled, giving the controls fixed short names.
        IminjataPostavi()

    End Sub

    Protected Overrides Sub NaknPoPotv()
        Me.ActiveControl = txtDatOd
    End Sub

    Private Sub IminjataPostavi()
        txtArtOd.Name = "tArtOd"
        txtArtDo.Name = "tArtDo"
        txtKomint.Name = "tKomint"
        lstTipDokProd.Name = "chlTipDokProd"

        lstGrupa.Name = "lGrupa"
        lstPGrupa.Name = "lPGrupa"
        txtKom.Name = "tKom"
        lstBrand.Name = "lBrand"
        txtLok.Name = "tLok"
        chSoDanok.Name = "cSoDanok"
        txtDatOd.Name = "dtDatOd"
        txtDatDo.Name = "dtDatDo"
        chOrged.Name = "cOrgEd"
        lstOrgEd.Name = "lOrgEd"
        lstOrgEdZal.Name = "lOrgEdZal"
        chRealiz.Name = "cRealiz"
        txtBrMes.Name = "tBrMes"
        chSamoPodg.Name = "cSamoPodg"
        optNabavna.Name = "oNabavna"
        optProdazna.Name = "oProdazna"
        chZalPal.Name = "cZalPal"
        chPrikAltSif.Name = "cPrikAltSif"
        optPoKolic.Name = "oPoKolic"
        optPoVredn.Name = "oPoVredn"
        chStavki.Name = "cStavki"
    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        Return ZgolemenaVisina(2.8)
    End Function

    ''' <summary>
    ''' Starts every flag at a fixed default, overrides it from the matching control, and then calls
    ''' one report routine. The three calls take different argument lists, so a new parameter must
    ''' be added to each call that should use it.
    ''' </summary>
    Protected Overrides Sub IzvrsiPrikaz()

        Dim DatDo, KomintVo, DatOd As String
        Dim DaliBrand, DaliGrupa, DaliVkKsdOrtak, DaliLok As DaNe
        Dim DaliORG As DaNe = DaNe.Ne
        DaliGrupa = DaNe.Ne
        Dim DaliPGrupa As DaNe = DaNe.Ne
        DaliVkKsdOrtak = DaNe.Ne
        DaliBrand = DaNe.Ne
        DaliLok = DaNe.Ne
        Dim Komint, Grupa, OrgEd, OrgEdZal, PGrupa, Brand As String
        Dim DaliProd, DaliPoKolic, PrikAltSif, RazbijSostav, Realiz, bVoSamoPodg As DaNe
        Dim SoDanok As DaNe = DaNe.Da
        RazbijSostav = DaNe.Ne
        Dim SoStavki As DaNe
        Dim TipDokProd As String = lstTipDokProd.DajCekiraniPoNovo()
        Realiz = DaNe.Ne
        Dim SamoObj As String
        Dim zalPaleti As DaNe = DaNe.Ne
        SoStavki = DaNe.Da
        DaliPoKolic = DaNe.Da
        bVoSamoPodg = DaNe.Ne
        DaliProd = DaNe.Da
        PrikAltSif = DaNe.Ne
        SamoObj = ""
        ' Both an empty selection and the code "0" mean no object is chosen, and SamoObj is left
        ' as "".
        If lstObj.SelektiranaSifra() <> "" AndAlso lstObj.SelektiranaSifra() <> "0" Then
            SamoObj = lstObj.SelektiranaSifra()
        End If

        If chRealiz.Checked = True Then Realiz = DaNe.Da
        If chZalPal.Checked = True Then zalPaleti = DaNe.Da
        If chStavki.Checked = False Then SoStavki = DaNe.Ne

        ' DaliPoKolic is Da unless the value option is selected; a value of Da means sorting by
        ' quantity.
        If optPoVredn.Checked = True Then DaliPoKolic = DaNe.Ne

        If chSamoPodg.Checked = True Then bVoSamoPodg = DaNe.Da

        If optProdazna.Checked = True Then DaliProd = DaNe.Ne
        If chPrikAltSif.Checked = True Then PrikAltSif = DaNe.Da

        DatOd = Convert.ToString(txtDatOd.Value)
        DatDo = Convert.ToString(txtDatDo.Value)
        ' The end date is built by adding months to the start date. For example, a start date of 1
        ' January with the default 6 months gives 1 July, converted to a string. MPPM and ABC use
        ' it as the period end, while AP uses txtDatDo instead.
        KomintVo = Konv.ObjVoStr(DateAdd(DateInterval.Month, Konv.ObjVoInt(txtBrMes.Text), txtDatOd.Value))
        OrgEd = lstOrgEd.DajCekirani()
        If chOrged.CheckState = CheckState.Checked Then DaliORG = DaNe.Da
        OrgEdZal = lstOrgEdZal.DajCekirani()
        ' Groups and subgroups are read with quotes around each code, while org units and brands
        ' are read without them.
        Grupa = lstGrupa.DajCekiraniSoNavodnici()
        If chGrupa.CheckState = CheckState.Checked Then DaliGrupa = DaNe.Da
        PGrupa = lstPGrupa.DajCekiraniSoNavodnici()
        If chPGrupa.CheckState = CheckState.Checked Then DaliPGrupa = DaNe.Da
        ' When the client field is blank, Komint is never assigned and is passed as Nothing.
        If txtKom.Text.Trim <> "" Then Komint = txtKom.Text.Trim
        If chKto.CheckState = CheckState.Checked Then DaliVkKsdOrtak = DaNe.Da
        Brand = lstBrand.DajCekirani()
        If chBrand.CheckState = CheckState.Checked Then DaliBrand = DaNe.Da
        If chLok.CheckState = CheckState.Checked Then DaliLok = DaNe.Da
        ' Only an explicit Unchecked state turns tax off, so an Indeterminate state keeps SoDanok
        ' as Da.
        If chSoDanok.CheckState = CheckState.Unchecked Then SoDanok = DaNe.Ne

        If chRazbijSostav.CheckState = CheckState.Checked Then RazbijSostav = DaNe.Da

        ' The AP call passes both dates and the stock units. MPPM drops the stock units but adds
        ' only-prepared and the margin basis. ABC adds the items and quantity/value flags.
        If sKojIzv = "AP" Then
            IzvKomerc.AnalProd(KadeIzv, OrgEd, DaliORG, OrgEdZal, DatOd, DatDo, PGrupa, DaliPGrupa, Grupa, DaliGrupa, Komint, DaliVkKsdOrtak, Brand, DaliBrand, txtLok.Text.Trim, DaliLok, SoDanok, _
           RazbijSostav, TipDokProd, txtArtOd.Text.Trim, txtArtDo.Text, txtKomint.Text, SamoObj, Realiz, zalPaleti, PrikAltSif)

        ElseIf sKojIzv = "MPPM" Then
            IzvKomerc.MPPMarza(KadeIzv, OrgEd, DaliORG, DatOd, KomintVo, PGrupa, DaliPGrupa, Grupa, DaliGrupa, Komint, DaliVkKsdOrtak, Brand, DaliBrand, txtLok.Text.Trim, DaliLok, SoDanok, RazbijSostav, _
                               TipDokProd, txtArtOd.Text, txtArtDo.Text, txtKomint.Text, SamoObj, zalPaleti, bVoSamoPodg, DaliProd)

        Else
            IzvKomerc.ABCL(KadeIzv, OrgEd, DaliORG, OrgEdZal, DatOd, KomintVo, PGrupa, DaliPGrupa, Grupa, DaliGrupa, Komint, DaliVkKsdOrtak, Brand, DaliBrand, txtLok.Text.Trim, DaliLok, SoDanok, _
            RazbijSostav, TipDokProd, txtArtOd.Text, txtArtDo.Text, txtKomint.Text, SamoObj, zalPaleti, SoStavki, DaliPoKolic)

        End If


    End Sub
#End Region
#Region "UTIL"
    Private Sub lstOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstOrgEd.Validated
        Proveri(lstOrgEd, chOrged)
    End Sub
    Private Sub lstGrupa_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstGrupa.Validated
        Proveri(lstGrupa, chGrupa)
    End Sub
    Private Sub lstPGrupa_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstPGrupa.Validated
        Proveri(lstPGrupa, chPGrupa)
    End Sub
    Private Sub lstBrand_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstBrand.Validated
        Proveri(lstBrand, chBrand)
    End Sub
    Private Sub lstKto_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstKto.Validated
        Proveri(lstKto, chKto)
    End Sub

    ''' <summary>
    ''' When the list has any checked item, the contra box is shown and reset to Unchecked, so each
    ''' new validation with a selection clears an earlier contra choice. When nothing is checked,
    ''' the box is only hidden and its state is left as it was.
    ''' </summary>
    Private Function Proveri(ByVal lst As OpstChkListBox, ByVal ch As OpstCheckBox) As Boolean
        If lst.DaliECekirano = True Then
            ch.CheckState = CheckState.Unchecked
            ch.Visible = True
            Return True
        Else
            ch.Visible = False
            Return False
        End If
    End Function

    ''' <summary>
    ''' Same rule as Proveri, applied to the location text: any non-blank text shows the contra box
    ''' reset to unchecked, and blank text hides it.
    ''' </summary>
    Private Sub txtLok_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtLok.Validated
        If txtLok.Text.Trim <> "" Then
            chLok.CheckState = CheckState.Unchecked
            chLok.Visible = True
        Else
            chLok.Visible = False
        End If
    End Sub

    ''' <summary>
    ''' Compares the trimmed code with the value captured on Enter. When it differs, the object list
    ''' is cleared, and it is refilled for the new client unless the code is blank.
    ''' </summary>
    Private Sub txtKomint_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtKomint.Validated
        Dim sKomTmp As String = txtKomint.Text.Trim
        If bBeseKom <> sKomTmp Then
            lstObj.BrisiCelaLista()
            If sKomTmp <> "" Then
                ' Writes the trimmed code back so the field matches the value used to load the
                ' objects.
                txtKomint.Text = sKomTmp
                Call UnvKomObj.KomObjZemi(sKomTmp, lstObj)
            End If
        End If
    End Sub

    Private Sub txtKomint_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtKomint.Enter
        bBeseKom = txtKomint.Text.Trim
    End Sub

    ''' <summary>
    ''' Ties the pallet-stock option to realisation; IzvrsiPrikaz still reads chZalPal even while it
    ''' is hidden.
    ''' </summary>
    Private Sub chRealiz_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chRealiz.CheckedChanged
        If chRealiz.Checked = True Then
            chZalPal.Visible = True
        Else
            chZalPal.Visible = False
        End If
    End Sub

#End Region
    ''' <summary>
    ''' Controls which report the screen prepares; the layout, defaults, title and called routine
    ''' all branch on this value.
    ''' </summary>
    Public Property KojIzv() As String
        Get
            Return sKojIzv
        End Get
        Set(ByVal Value As String)
            sKojIzv = Value
        End Set
    End Property
End Class

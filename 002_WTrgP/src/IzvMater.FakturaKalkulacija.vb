' Builds and starts one printed or on-screen stock document, such as an invoice, delivery note,
' calculation, receipt or requisition, for a document identified by org unit, type and number.
' FakturaKalkulacija first settles the form and its defaults from shared parameters, configuration
' and the local settings file. It then loads the org unit and document type, may hand the work to
' a draft routine, and chooses a layout name. Next it reads the header through one
' stored-procedure command and rebuilds that same SqlCommand for the items before giving it to an
' IzvPreglMater together with subreports and composed text blocks. The shared resOpisi resource
' and IzvPreglOpst.sLokalPrn can change during a call and are restored after Startuvaj.
' SodrziTipDok tests whether a prefixed type code appears in a list without being followed by
' another digit.
Imports System.Data.SqlClient

Partial Public Class IzvMater

    ''' <summary>
    ''' Prints or shows one stock document, found by org unit, type and number, in the layout
    ''' chosen by KojObrazec and the company settings. Most paths end early with a message or
    ''' silently, and nothing is started unless the document type loads and the header is found.
    ''' </summary>
    Public Shared Sub FakturaKalkulacija(ByVal EkranPrinter As String, ByVal SifOrgEd As String, ByVal SifTipDok As String, ByVal BrDok As String, ByVal SegaIgraOrgEdPrima As String, ByVal KojObrazec As TipObrazec, ByVal PoOpseg As Boolean, ByVal Smetka As DaNe, ByVal BrojNaKopii As Integer, ByVal dKojaCena1 As KojaCena, ByVal dKojaCena2 As KojaCena, ByVal TrebCenaSoDanok As String, ByVal DaliRazdrobi As DaNe, ByVal DaliPecKomint As DaNe, Optional ByVal PoStilovi As DaNe = DaNe.Ne)
        ' PodZag1 to PodZag8, PodTekst, TekstDolu, Font and Koord values are not given starting
        ' values here. They are filled only by the NajdiPodZaDok call in one of the two branches
        ' near the end, and only then passed on to Izv.Fakt, FormatFaktLogo, Kalk or TekstoviDolu.
        Dim PodZag1 As String
        Dim PodZag2 As String
        Dim PodZag3 As String
        Dim PodZag4 As String
        Dim PodZag5 As String
        Dim PodZag6 As String
        Dim PodZag7 As String
        Dim PodZag8 As String
        Dim PodTekst1 As String
        Dim PodTekst2 As String
        Dim PodTekst3 As String
        Dim TekstDolu1 As String
        Dim TekstDolu2 As String
        Dim TekstDolu3 As String
        Dim TekstDolu4 As String
        Dim Font1 As System.Drawing.Font
        Dim Font2 As System.Drawing.Font
        Dim Font3 As System.Drawing.Font
        Dim Font4 As System.Drawing.Font
        Dim Font5 As System.Drawing.Font
        Dim Font6 As System.Drawing.Font
        Dim Font7 As System.Drawing.Font
        Dim Font8 As System.Drawing.Font
        Dim Koord1 As Koordinati
        Dim Koord2 As Koordinati
        Dim Koord3 As Koordinati
        Dim Koord4 As Koordinati
        Dim KoordKalk1 As Koordinati
        Dim KoordKalk2 As Koordinati
        Dim KoordKalk3 As Koordinati
        Dim KoordKalk4 As Koordinati
        ' LogoID is returned by NajdiPodZaDok. Because it is an Integer, CStr of it puts only
        ' digits into the Logo query text that selects the picture and print flags.
        Dim LogoID As Integer
        Dim LogoOpcii As String
        Dim PodOpc1 As String
        Dim PodOpc2 As String
        Dim PodOpc3 As String
        Dim PodOpc4 As String
        Dim PodOpc5 As String
        Dim PodOpc6 As String
        Dim PodBroj1 As Integer
        Dim PodBroj2 As Integer
        Dim PodBroj3 As Integer
        Dim PodBroj4 As Integer
        Dim PrikPatnik As String
        Dim PrikBarkodKup As String
        Dim TekstSpecForma As String
        Dim PodrFakt As String
        ' SufixFri and PrefixFri are set only in the invoice-family branches, from TekParam.
        ' Elsewhere they stay empty or unassigned, and the number concatenation treats them as
        ' nothing.
        Dim SufixFri As String
        ' Greska is handed to every Podigni call, but its content is never read here. Only the
        ' Boolean result of Podigni decides which path is taken.
        Dim Greska As Greski
        ' StatusDok is read only for Faktura and IspratnicaSoVrednost, from the Likvid column of
        ' the document row.
        Dim StatusDok As String
        ' DogStavkiID keeps the Integer default of zero unless the DaliAvic lookup fills it. It is
        ' passed to AdjTekstPosle in both cases.
        Dim DogStavkiID As Integer
        ' The two children counts are filled only for a requisition printed under one KojaFirma
        ' value. Izv.Deca receives them after the report is built.
        Dim BrDecaPogolemi As Integer
        Dim BrDecaPomali As Integer

        Dim AdresaKup As String
        Dim AkcizaStapka As Decimal
        Dim FaktOpc4 As String
        Dim AltBrojDok As String
        Dim AltImeKup As String
        Dim AltKolicDali As String
        Dim AmbalPoDok As String
        Dim TekstDesno As String
        Dim DaliSodrziEd As String
        Dim BrojNar As String
        Dim BrojNarTekst As String
        Dim BrojDokTekst As String
        Dim TekstPom1 As String
        Dim KolicAmb As Decimal
        Dim KodFirma As String
        Dim CijaFaktNiza As String
        Dim CijaFaktOrgEd As String
        Dim FaktOpc3 As String
        Dim KomLogo As SqlCommand
        Dim KomDok As SqlCommand
        Dim KomPom As SqlCommand
        Dim CustomPrnKonf As String
        Dim DajTezAmb As String
        Dim FaktOpc2 As String
        Dim DevDok As String
        Dim LokalDraft As String
        Dim Cena1SoDanok As String
        Dim Cena2SoDanok As String
        Dim TipPrik As String
        Dim PrikNeispor As String
        Dim PrenDanok As String
        ' Zbirna is set only from the document type's Dali_Accru flag. It switches the header and
        ' item procedures, blocks forms other than Faktura, selects the collective layouts, and
        ' decides which item parameters are sent.
        Dim Zbirna As DaNe
        Dim DanBroj As String
        ' DatumDok is assigned only while the header is read. The due date, the excise-rate
        ' lookups, the children-count query and the date lines all use it afterwards.
        Dim DatumDok As Date
        Dim DatumDosp As String
        Dim DatumDokTekst As String
        Dim DatumIsporTekst As String
        Dim DatumVnes As String
        Dim DogStavkiDatum As Date
        Dim DogStavkiBroj As String
        Dim KalkOpc1 As String
        Dim DogBr As String
        Dim DogovorBroj As String
        ' DokrID comes from the header row. It keys the undelivered-items subreport and the
        ' distribution subreport, and it is zeroed when undelivered items are not shown.
        Dim DokrID As Integer
        Dim Iznos As Decimal
        Dim FormaFakt As String
        Dim FaktPrikSopst As String
        ' Izv is created only after every text block and the layout name are final. All
        ' PostSubReport, Fakt, Kalk and display calls go to this one object.
        Dim Izv As IzvPreglMater
        Dim IdentifBr As String
        Dim ImeKup As String
        Dim ImeOrgEd As String
        Dim Rok As Integer
        Dim IsporNa As String
        Dim IsprTekst As String
        Dim IsprBroj As String
        Dim IzrabNar As String
        Dim Operater As String
        Dim DaliKalkKakoFakt As DaNe
        Dim OrientKalk As String
        Dim Kasa As Decimal
        Dim KasaPoDDV As Decimal
        Dim KoiLokalOrg As String
        Dim KojaFirma As String
        Dim KojaSmetka As String
        Dim KojLokal As String
        Dim TekstLevo As String
        Dim KomintPrikBarkod As String
        Dim Kontakt As String
        Dim LogoSpecForma As String
        Dim LokalPrn As String
        Dim LokalTipDok As String
        Dim MatBr As String
        Dim Mesto As String
        Dim MestoIspor As String
        Dim SMesto As String
        Dim OSMesto As String
        ' BOrgEd is loaded first for the printing org unit. For transfers without a customer it is
        ' loaded a second time with the receiving unit, so BOrgEd.GM and other fields read after
        ' that reflect the receiving unit.
        Dim BOrgEd As BazaOrgEd
        ' BTipDok supplies the form checks, the collective flag, the form markings and the titles
        ' that replace the header title for receiving and requisition forms.
        Dim BTipDok As BazaTipDok
        Dim DaliIspr As String
        Dim Naslov As String
        Dim NeprikOpis As String
        Dim SifraNivo As String
        Dim DopOpis1 As String
        Dim DopOpis2 As String
        Dim OpisIspr As String
        Dim Opis As String
        Dim Nabavni As String
        Dim OznObrazec As String
        Dim OznObrVoDok As String
        Dim FormatHartija As String
        Dim PlatPerDan As String
        Dim PListPOsnPren As String
        Dim PLTPortrait As String
        Dim Podredi As String
        Dim PrefixFri As String
        Dim SifraZa As String
        Dim WhmDefLok As String
        Dim PrikAltImeKup As String
        Dim PrikAltKolic As String
        Dim PrikAmbal As String
        Dim PrikDanocen As String
        Dim PrikDatIspor As String
        Dim DajDobav As String
        Dim PrikDopOpis As String
        Dim PrikKPod1 As String
        Dim PrikOpisKup As String
        Dim KalkOpc2 As String
        Dim PriemVlIzl As String
        Dim FaktOpc1 As String
        Dim KonfPriemV As String
        Dim PrikSaldoKup As String
        Dim ObjZemi As Zemi
        Dim Rabati3 As String
        Dim RabatTekst As String
        Dim Razdrobi As String
        Dim RazdrobiDrugo As String
        Dim RokTekst As String
        Dim NacinBroj As String
        Dim ImaDodatna As String
        Dim SifraPrim As String
        Dim SifraZaTip As String
        Dim SerBr As String
        ' FaktKalk is "F" for invoices and both kinds of delivery note, and "K" for every other
        ' form. It selects the header-text branch, the customer parameter, the settings code and
        ' the final Fakt or Kalk path.
        Dim FaktKalk As String
        ' GrpPo is "S" only when grouping by article. It is passed to Izv.GrpBy only when some
        ' grouping is selected and the ROV code is not in use.
        Dim GrpPo As String
        Dim SifraKup As String
        Dim SifraMest As String
        Dim SifraObj As Integer
        Dim SifraPat As String
        Dim Prevoznik As String
        Dim SifraMas As String
        ' SifraZaDok comes from the header row, while SifraZaTip comes from the document type. The
        ' transfer checks on printing and titles use the header value, and the allowed-side check
        ' uses the type value.
        Dim SifraZaDok As String
        Dim CenaNaslov1 As String
        Dim CenaNaslov2 As String
        Dim ProcStavki As String
        Dim ProcStavkiRep As String
        ' ImeIzv is assigned many times as conditions are met. The last assignment before the
        ' IzvPreglMater constructor is the layout that is opened, so the order of the blocks below
        ' decides precedence.
        Dim ImeIzv As String
        ' IznosSoBukvi holds the Toc200 amount written out in words, in the language chosen by
        ' Zemi.JazikIzv.
        Dim IznosSoBukvi As String
        Dim TekstPom3 As String
        Dim Marza As String
        ' Obrazec is the type's form marking. It is used only as the Marza value for one company
        ' code on invoice forms when FormaFakt is neither "D" nor "K".
        Dim Obrazec As String
        Dim Sopstvenik As String
        Dim Orientacija As String
        Dim TekstPom2 As String
        Dim DatumPromTekst As String
        Dim SpecForma As String
        Dim Spremil As String
        ' Rdr holds the single header row. Every header column is read from it before it is
        ' closed, because KomDok is rebuilt afterwards.
        Dim Rdr As SqlDataReader
        Dim TekstPosle As String
        Dim TekstPred As String
        Dim Telefon As String
        Dim TezinaAmb As Decimal
        Dim Kalo As String
        Dim Usluzna As String
        Dim VlIzl As String
        Dim VozDokrAltBr As String
        ' SpecIzv holds the code returned by SpecFaktKalkPregl. Only the value "TRE" has an
        ' effect, and only for Faktura and Kalkulacija requests.
        Dim SpecIzv As String

        ' A copy count of zero or less prints nothing and runs no query.
        If BrojNaKopii < 1 Then Exit Sub

        Dim SpecIzvIme As String = ""
        SpecIzv = ""

        ' This check runs before all form checks, so a "TRE" answer is validated as a
        ' requisition from here on.
        If (KojObrazec = TipObrazec.Faktura OrElse KojObrazec = TipObrazec.Kalkulacija) Then
            ' Only the returned code is tested here. SpecIzvIme is consulted again only in the
            ' requisition branch under DaliAvic, where a non-empty value becomes the layout name.
            SpecIzv = CydeLorPTY.SpecFaktKalkPregl(SifOrgEd, SifTipDok, SegaIgraOrgEdPrima, SpecIzvIme)
            If SpecIzv = "TRE" Then
                KojObrazec = TipObrazec.Trebuvanje
            End If
        End If

        ' Three commands are created up front. KomDok carries the header and then the items,
        ' KomPom serves only the Likvid check, and KomLogo serves only the logo subreport.
        KomDok = New SqlCommand
        KomPom = New SqlCommand
        KomLogo = New SqlCommand

        ' ProcStavki is the procedure that KomDok runs for the items, and ProcStavkiRep is the
        ' name given to the IzvPreglMater constructor. They differ only after the collective
        ' switch changes ProcStavki or the vehicle branch changes ProcStavkiRep.
        ImeIzv = "crFaktura"
        ProcStavki = "sp_StavkiPoDok"
        ProcStavkiRep = "sp_StavkiPoDok"


        ' Orientacija starts as portrait "P". Only the landscape switches below change it, and
        ' Izv.Orientacija can still be overridden afterwards for one report code.
        Orientacija = "P"
        TekstPom2 = ""
        TekstLevo = ""
        TekstDesno = ""

        BOrgEd = New BazaOrgEd
        BTipDok = New BazaTipDok

        ImeKup = ""
        AltImeKup = ""
        AdresaKup = ""

        Mesto = ""
        IsporNa = ""
        BrojDokTekst = ""
        IsprTekst = ""
        Marza = ""


        Iznos = 0
        DatumDosp = ""
        DatumVnes = ""
        SifraZa = ""

        ' Podredi defaults to "S". Invoice forms take it from FraPodr, calculation forms from one
        ' character of KalkPodr, and a non-empty PodrFakt from the document settings overrides
        ' both.
        Podredi = "S"
        PrefixFri = ""
        Kasa = 0
        KasaPoDDV = 0
        ' DaliIspr "D" makes the header title come from NaslovIspr instead of NaslovDok. Both
        ' delivery-note forms and the Nisto receipt variant set it.
        DaliIspr = "N"
        ' TipPrik "D" marks a delivery note for the settings code and the report. Receipts set
        ' "P", and for PLT and PList the subreports below can still change it before Izv.Kalk.
        TipPrik = "N"
        KojaSmetka = ""

        TekstPosle = ""
        TekstPred = ""

        SifraPat = ""
        DatumPromTekst = ""
        ' The price titles and tax flags stay "N" unless the price kinds passed in are DogCena or
        ' MalCena. For local receipt or delivery-note printing, CenaNaslov1 is later reused to
        ' carry the org unit code and name.
        CenaNaslov1 = "N"
        CenaNaslov2 = "N"
        Cena1SoDanok = "N"
        Cena2SoDanok = "N"


        TekstPom1 = ""
        OrientKalk = "L"
        FaktOpc1 = "N"
        FaktOpc2 = "N"
        NacinBroj = "N"
        KodFirma = ""

        ' KojaFirma is trimmed here and then passed to InicParamFaktOdKonfig with the other
        ' configuration-driven values. KojaFirma selects the draft routines and several layouts,
        ' separately from KodFirma.
        KojaFirma = TekParam.KojaFirma.Trim()

        ' PLTPortrait "D" chooses the portrait PLT layout. Any other value gives the landscape
        ' layout.
        PLTPortrait = TekParam.ZemiStr("PLT_Portrait").Trim()
        FormaFakt = "N"
        FaktOpc4 = ""
        ObjZemi = New Zemi
        ' CustomPrnKonf is applied as Izv.CustomPrn only when the document settings supply a paper
        ' format, or for delivery notes without values under one KojaFirma value.
        CustomPrnKonf = Konv.ObjVoStr(Zemi.ZemiKonfig("CustomPrn"))

        PrenDanok = "N"
        SifraMest = ""
        VlIzl = ""
        KonfPriemV = "N"
        PrikNeispor = "N"
        PriemVlIzl = "N"
        Razdrobi = "N"
        ImaDodatna = ""
        SifraPrim = ""
        KalkOpc1 = ""
        Kalo = "N"
        KalkOpc2 = "N"
        FaktOpc3 = ""
        ImeOrgEd = ""
        Operater = ""

        DanBroj = ""
        Kontakt = ""
        Rabati3 = ""
        DajDobav = ""
        IsprBroj = ""

        DevDok = "N"

        AltBrojDok = ""


        ' This runs after the defaults above; any value it leaves untouched keeps its default.
        InicParamFaktOdKonfig(OrientKalk, FaktOpc1, FaktOpc2, NacinBroj, KodFirma, KojaFirma, FormaFakt, _
                              FaktOpc4, KonfPriemV, PrikNeispor, KalkOpc1, Kalo, KalkOpc2, FaktOpc3, DajDobav)


        TekstPom3 = ""
        IznosSoBukvi = ""
        Spremil = ""
        BrojNar = ""
        BrojNarTekst = ""
        DopOpis1 = ""
        DopOpis2 = ""
        Nabavni = "N"
        IzrabNar = ""

        DatumDokTekst = ""
        IdentifBr = ""
        DogovorBroj = ""

        RokTekst = ""
        Telefon = ""
        SifraKup = ""
        SpecForma = ""
        RabatTekst = ""
        TekstSpecForma = ""

        Zbirna = DaNe.Ne
        Usluzna = "N"
        Prevoznik = ""

        ' StinfZbirnaPoGrupno is not trimmed. Only an exact "D" or "N" replaces the layout for
        ' collective documents, and any other value leaves the earlier layout choice in place.
        Dim StinfZbirnaPoGrupno As String = TekParam.ZemiStr("ZbirnaFakt_Grp")

        ' AmbalPoDok is sent as @DaliAmbOdDok to the packaging procedure only when it is
        ' non-empty, on both the invoice side and the calculation side.
        AmbalPoDok = TekParam.ZemiStr("AmbalPoDok").Trim

        PrikAmbal = TekParam.ZemiStr("PrikAmbal").Trim
        OznObrazec = ""

        ' OznObrVoDok "D" passes the type's form marking to Izv.OznObr for receipts and
        ' requisitions without a local layout.
        OznObrVoDok = TekParam.ZemiStr("OznObr_VoDOk").Trim
        Obrazec = ""
        PlatPerDan = ""
        SifraObj = 0
        SifraNivo = ""
        ' PListPOsnPren is handed unchanged to Izv.PrikPOsnPren, and only for PList.
        PListPOsnPren = TekParam.ZemiStr("PList_POsnPren").Trim

        ' LogoSpecForma "D" sends invoice forms through the SpecFormaTekst path. Together with
        ' PrikSaldoKup "D" it also enables the customer balance text.
        LogoSpecForma = TekParam.ZemiStr("LogoSpecForma")
        PrikDanocen = TekParam.ZemiStr("PrikDanocenFakt")
        PrikKPod1 = TekParam.ZemiStr("PrikKPod1Fakt")
        MatBr = ""

        ' CijaFaktOrgEd is a layout-name suffix. It is kept only when the org unit appears in
        ' CijaFakt_NizaOrgEd, as the list check further down shows.
        CijaFaktOrgEd = TekParam.ZemiStr("CijaFakt_OrgEd").Trim
        CijaFaktNiza = TekParam.ZemiStr("CijaFakt_NizaOrgEd").Trim
        MestoIspor = ""
        OSMesto = ""
        SMesto = ""
        SerBr = ""
        DaliKalkKakoFakt = DaNe.Ne

        ' PrikOpisKup "D" puts resource labels before the customer name, address and city on
        ' invoice forms.
        PrikOpisKup = TekParam.ZemiStr("PrikOpisKup")

        PrikSaldoKup = TekParam.ZemiStr("PrikSaldoKup")
        PrikDopOpis = TekParam.ZemiStr("PrikDopOpisFakt")
        ' NeprikOpis is searched for "K2". When that text is present, the second customer name
        ' line is left out.
        NeprikOpis = TekParam.ZemiStr("NeprikOpisFakt")
        DogBr = ""

        ' DajTezAmb "D" adds @DajTezinaAmb to the header call, reads the packaging quantity and
        ' weight from the header, and finally calls Izv.Ambalaza. All of this applies only to
        ' non-collective documents.
        DajTezAmb = TekParam.ZemiStr("DajTezAmb").Trim

        KolicAmb = 0
        TezinaAmb = 0

        AltKolicDali = ""
        FormatHartija = ""
        ' VozDokrAltBr "D" attaches the vehicle data subreport to vehicle invoices. It is keyed by
        ' the alternative document number.
        VozDokrAltBr = TekParam.ZemiStr("VozDokrAltBr").Trim
        PrikAltKolic = TekParam.ZemiStr("PrikAltKolicIspr")
        PrikDatIspor = TekParam.ZemiStr("PrikDatIspor")
        DatumIsporTekst = ""
        ' StinfZbPoArti is sent as @ZbPoArt only for collective documents and only when it is
        ' non-empty.
        Dim StinfZbPoArti As String = TekParam.ZemiStr("ZbFakt_ZbPoArt")
        ' KomintPrikBarkod is a comma list of customer codes that get the barcode flag "C". It is
        ' matched without trimming the entries.
        KomintPrikBarkod = TekParam.ZemiStr("Komint_PrikBarkod")
        FaktPrikSopst = TekParam.ZemiStr("FaktPrikSopst")
        Sopstvenik = ""
        PrikAltImeKup = TekParam.ZemiStr("PrikAltImeKup")
        ' RazdrobiDrugo "S" forces Razdrobi to "S", but only when DaliRazdrobi is Da.
        RazdrobiDrugo = TekParam.ZemiStr("Razdrobi_Drugo")

        DogStavkiBroj = ""
        ' DogStavkiDatum starts at Konv.DefDatum. It changes only if the DaliAvic lookup below
        ' finds contract items.
        DogStavkiDatum = Konv.DefDatum

        If TekParam.DaliAvic = "D" Then
            ' The contract item number, date and ID are only looked up with DaliAvic.
            ' AdjTekstPosle receives them with the header row.
            UnvMater.NajdiDog_Stavki(SifOrgEd, SifTipDok, BrDok, DogStavkiBroj, DogStavkiDatum, DogStavkiID)
        End If

        WhmDefLok = ""

        AkcizaStapka = 0
        SifraMas = ""
        GrpPo = ""
        ' GrpGrpBy is shared state. Grouping by article also forces Podredi to "S" and appends
        ' "_GRPGRP" to invoice layouts once the document settings are loaded.
        If GrpGrpBy = GrupirajPo.PoArtkl Then GrpPo = "S"

        ' The keys are trimmed once here; every comparison and conversion below relies on
        ' this.
        SifOrgEd = SifOrgEd.Trim
        SifTipDok = SifTipDok.Trim
        BrDok = BrDok.Trim

        If KojObrazec = TipObrazec.Faktura OrElse KojObrazec = TipObrazec.IspratnicaSoVrednost Then
            ' The document's Likvid mark: "M" while it waits to be liquidated.
            With KomPom
                ' KomPom gets its parameters only once and is not used again, so its parameters
                ' never pile up.
                .Connection = modPrv.cn
                .CommandText = "SELECT Likvid FROM Dokr WHERE Sifra_oe = @Sifra_OE AND Sifra_dok = @Sifra_Dok AND Broj_dok = @Broj_Dok"
                ' This check comes before the empty-key test further down, so for these two forms
                ' the query runs even when a key is empty.
                .Parameters.Add(New SqlParameter("@Sifra_OE", Konv.TxtVoInt(SifOrgEd)))
                .Parameters.Add(New SqlParameter("@Sifra_Dok", Konv.TxtVoInt(SifTipDok)))
                .Parameters.Add(New SqlParameter("@Broj_Dok", Konv.TxtVoInt(BrDok)))
                StatusDok = Konv.ObjVoStr(.ExecuteScalar)
            End With
            ' Only the exact value "M" stops printing. Any other value, including an empty result,
            ' lets the invoice continue.
            If StatusDok = "M" Then
                Msg.Por("DokNeLikvid")
                Exit Sub
            End If
        End If


        ' Dali_SodrziEd is read untrimmed. It affects Razdrobi only as described in the ordering
        ' comment below.
        DaliSodrziEd = TekParam.ZemiStr("Dali_SodrziEd")

        ' Razdrobi is settled in this order: the DaliRazdrobi flag, the fixed document types
        ' for the ALMA code, the Dali_SodrziEd value (used only when non-empty and not "D"),
        ' and finally Razdrobi_Drugo "S", which wins. The subreports further down can still
        ' change it.
        If DaliRazdrobi = DaNe.Da Then
            Razdrobi = "D"
        End If

        ' For one company code, types 85 and 86 always start with Razdrobi "D", whatever
        ' DaliRazdrobi says.
        If KodFirma = "ALMA" Then
            If SifTipDok = "85" OrElse SifTipDok = "86" Then
                Razdrobi = "D"
            End If
        End If

        If DaliRazdrobi = DaNe.Da Then
            ' For example, DaliRazdrobi Da, Dali_SodrziEd "N" and Razdrobi_Drugo empty give
            ' Razdrobi "N", even though it was first set to "D". With Dali_SodrziEd "D" it stays
            ' "D".
            If DaliSodrziEd <> "" AndAlso DaliSodrziEd <> "D" Then
                Razdrobi = DaliSodrziEd
            End If
            If RazdrobiDrugo = "S" Then
                Razdrobi = "S"
            End If
        End If

        ' When any key is empty and PoOpseg is set, the method ends without a message. Range
        ' printing skips such entries silently.
        If (SifOrgEd = "") Or (SifTipDok = "") Or (BrDok = "") Then
            If Not PoOpseg Then
                Msg.Por("MoraOrgSifBrDok")
                Exit Sub
            End If
        Else
            ' If the org unit does not load, its fields keep the defaults set above, e.g.
            ' Nabavni "N" and an empty Rabati3.
            If BOrgEd.Podigni(SifOrgEd, PodigniOpcii.Postoecki, Greska) Then
                Nabavni = BOrgEd.Nabavni
                ImeOrgEd = BOrgEd.ImeOE
                Rabati3 = Konv.ObjVoStr(BOrgEd.Rabati3)
                AltKolicDali = BOrgEd.AltKolicDali
                WhmDefLok = BOrgEd.WHM_DefLok.Trim
            End If

            ' Everything from here to the end runs only when the document type loads. If it
            ' does not, nothing is printed and no message is shown.
            If BTipDok.Podigni(SifTipDok, PodigniOpcii.Postoecki, Greska) Then
                ' Collective document types read their header and items through the "Zb"
                ' procedures. They also turn Smetka off, so the draft branch below is never
                ' taken for them.
                If BTipDok.Dali_Accru = "D" Then
                    ' ProcStavkiRep keeps its default here. Only the procedure that KomDok runs
                    ' for the items changes to the collective one.
                    ProcStavki = "sp_StavkiPoDokZbirna"
                    Zbirna = DaNe.Da
                    Smetka = DaNe.Ne
                End If

                ' OznObrazec later replaces Marza for receipts and requisitions when Kalo is "D".
                ' DevDok "D" makes one company code pass a zero excise rate.
                OznObrazec = BTipDok.Oznaka_Obrazec
                DevDok = BTipDok.Dev
                Obrazec = BTipDok.Obrazec

                ' This test comes before KalkKakoFakt is turned into Faktura. A KalkKakoFakt
                ' request on a collective type is therefore refused here, even though it would be
                ' handled as an invoice later.
                If Zbirna = DaNe.Da Then
                    If KojObrazec <> TipObrazec.Faktura Then
                        Msg.Por("OdbTipObrFakt")
                        Exit Sub
                    End If
                End If


                ' SifraZaTip also drives the transfer check at the end of the item-command block,
                ' where "3" limits the side by ImaDodatna.
                SifraZaTip = BTipDok.Sifra_Za
                ' Type "1" allows only issuing forms. Type "2" allows only receiving forms and
                ' also requires the NabavniCeni privilege. Other types pass this check
                ' unchanged.
                If SifraZaTip = "1" Then
                    If Not (KojObrazec = TipObrazec.Faktura Or KojObrazec = TipObrazec.IspratnicaBezVrednost Or KojObrazec = TipObrazec.IspratnicaSoVrednost Or _
                            KojObrazec = TipObrazec.Trebuvanje Or KojObrazec = TipObrazec.TrebuvanjeKolic) Then
                        Msg.Por("NePriemnKalk")
                        Exit Sub
                    End If
                ElseIf SifraZaTip = "2" Then
                    If Not (KojObrazec = TipObrazec.Kalkulacija Or KojObrazec = TipObrazec.PList Or _
                            KojObrazec = TipObrazec.PLT Or KojObrazec = TipObrazec.Priemnica Or KojObrazec = TipObrazec.KalkKakoFakt Or _
                            KojObrazec = TipObrazec.PriemnicaKolic) Then
                        Msg.Por("NeIspFakt")
                        Exit Sub
                    End If

                    ' Only a result of exactly "N" refuses printing. Any other return value lets a
                    ' receiving form continue.
                    If TekKorisnik.ProvPrivKoncept(Korisnik.PrivKoncept.NabavniCeni) = "N" Then
                        Msg.Por("ned_ovlast_pecdok")
                        Exit Sub
                    End If

                End If


                ' KalkKakoFakt is accepted only through the type "2" check above. From here on
                ' it is handled as Faktura, so every later branch treats it as an invoice.
                If KojObrazec = TipObrazec.KalkKakoFakt Then
                    DaliKalkKakoFakt = DaNe.Da
                    KojObrazec = TipObrazec.Faktura
                End If


                ' All local settings start empty. Without the settings file, every KojLokal,
                ' LokalTipDok and KoiLokalOrg branch below stays inactive.
                LokalTipDok = ""
                LokalPrn = ""
                KojLokal = ""
                LokalDraft = ""
                KoiLokalOrg = ""


                Dim Lokal As String
                ' Lokal.xml at this fixed path holds per-machine settings. Which key controls
                ' drafts depends on the form. A LokalDraft value of "N" turns Smetka off, so
                ' drafts are suppressed on that machine.
                If (System.IO.File.Exists("C:\ib\wtrg\Lokal.xml") = True) Then
                    ' "FaktDraft" is the default key. PLT reads "PLTDraft", and receipts and
                    ' requisitions read "PListDraft" only for one company code; every other form
                    ' keeps "FaktDraft".
                    Lokal = "FaktDraft"
                    If KojObrazec = TipObrazec.PLT Then
                        Lokal = "PLTDraft"
                    Else
                        If KojObrazec = TipObrazec.Priemnica OrElse KojObrazec = TipObrazec.Trebuvanje OrElse KojObrazec = TipObrazec.TrebuvanjeKolic Then
                            If KodFirma = "TAC" Then
                                Lokal = "PListDraft"
                            End If
                        End If
                    End If

                    ' Only "N" changes Smetka. Any other value, or an empty one, leaves the
                    ' caller's Smetka as it was, so the file can turn drafts off but never on.
                    LokalDraft = Konv.ObjVoStr(Zemi.ZemiDrugXML("C:\ib\wtrg\", "Lokal.xml", Lokal))
                    If LokalDraft = "N" Then
                        Smetka = DaNe.Ne
                    End If

                    ' LokalTipDok is a code list tested with SodrziTipDok, LokalPrn is the printer
                    ' name used on a match, KojLokal is a layout suffix, and KoiLokalOrg lists the
                    ' org units that also get their own code appended.
                    LokalTipDok = Konv.ObjVoStr(Zemi.ZemiDrugXML("C:\ib\wtrg\", "Lokal.xml", "LokalTipDok"))
                    LokalPrn = Konv.ObjVoStr(Zemi.ZemiDrugXML("C:\ib\wtrg\", "Lokal.xml", "LokalPrn"))
                    KojLokal = Konv.ObjVoStr(Zemi.ZemiDrugXML("C:\ib\wtrg\", "Lokal.xml", "KojLokal"))
                    KoiLokalOrg = Konv.ObjVoStr(Zemi.ZemiDrugXML("C:\ib\wtrg\", "Lokal.xml", "KoiLokalOrg"))

                End If

                ' With Smetka = Da these forms go to their dedicated draft routines and the
                ' method returns. PLT is handled before the bImaAltPrn check, so the
                ' alternative printer flag never blocks it.
                If Smetka = DaNe.Da Then
                    ' Other forms, such as IspratnicaSoVrednost or Kalkulacija, ignore Smetka Da
                    ' here and continue to the normal layout. Smetka Nisto also passes this point
                    ' and later selects the receipt layout.
                    If KojObrazec = TipObrazec.PLT OrElse KojObrazec = TipObrazec.Faktura OrElse KojObrazec = TipObrazec.Trebuvanje OrElse KojObrazec = TipObrazec.Priemnica Then


                        If KojObrazec = TipObrazec.PLT Then
                            DraftPLT(EkranPrinter, SifOrgEd, SifTipDok, BrDok, _
                                     SegaIgraOrgEdPrima, KojObrazec, PoOpseg, Smetka)
                            Exit Sub
                        End If

                        ' While bImaAltPrn is set, invoice, requisition and receipt drafts end
                        ' here without printing and without a message.
                        If IzvPreglOpst.bImaAltPrn Then
                            Exit Sub
                        End If

                        If KodFirma = "TAC" Then
                            If KojObrazec = TipObrazec.Priemnica OrElse KojObrazec = TipObrazec.Trebuvanje Then
                                DraftPList(EkranPrinter, SifOrgEd, SifTipDok, BrDok, _
                                          SegaIgraOrgEdPrima, KojObrazec, PoOpseg, Smetka)
                                Exit Sub
                            End If
                        End If
                        ' KojaFirma, not KodFirma, chooses the draft routine. Three values have
                        ' dedicated routines and every other value goes to FakturaSmetka.
                        If KojaFirma = "BULL" Then
                            FaktBull(EkranPrinter, SifOrgEd, SifTipDok, BrDok, _
                                     SegaIgraOrgEdPrima, KojObrazec, PoOpseg, Smetka)
                        ElseIf KojaFirma = "PIL" Then
                            FaktTorvador(EkranPrinter, SifOrgEd, SifTipDok, BrDok, _
                                     SegaIgraOrgEdPrima, KojObrazec, PoOpseg, Smetka, KojaFirma)
                        ElseIf KojaFirma = "JUG" Then
                            FaktJugo(EkranPrinter, SifOrgEd, SifTipDok, BrDok, _
                                      SegaIgraOrgEdPrima, KojObrazec, PoOpseg, Smetka, KojaFirma)
                        Else
                            FakturaSmetka(EkranPrinter, SifOrgEd, SifTipDok, BrDok, _
                           SegaIgraOrgEdPrima, KojObrazec, PoOpseg, Smetka)
                        End If
                        ' Every branch above ends the method, so these four forms never reach
                        ' layout selection while Smetka is Da.
                        Exit Sub

                    End If
                End If

                ' Price titles are set only for DogCena and MalCena; otherwise they stay "N".
                If dKojaCena1 = KojaCena.DogCena Then
                    CenaNaslov1 = TekParam.CenaNaslov1.ToString.Trim
                    Cena1SoDanok = TekParam.Cena1SoDanok.ToString.Trim
                ElseIf KojObrazec = TipObrazec.PLT AndAlso KodFirma = "ARS" Then
                    CenaNaslov1 = "FB"
                End If

                ' The second price title is decided independently of the first, so both can be set
                ' for one document.
                If dKojaCena2 = KojaCena.MalCena Then
                    CenaNaslov2 = TekParam.CenaNaslov2.ToString.Trim
                    Cena2SoDanok = TekParam.Cena2SoDanok.ToString.Trim
                End If

                ' Split does not trim. With CijaFakt_NizaOrgEd "1,5,12" and SifOrgEd "5" the
                ' suffix is kept, but "1, 5" would not match "5". An empty list always drops
                ' the suffix.
                If CijaFaktNiza <> "" Then
                    Dim idk As Integer = Array.IndexOf(CijaFaktNiza.Split(","c), SifOrgEd)
                    If idk < 0 Then CijaFaktOrgEd = ""
                Else
                    CijaFaktOrgEd = ""
                End If
                If (KojObrazec = TipObrazec.Faktura) Then
                    FaktKalk = "F"
                    ' The layout name is composed from parts. For example, code "ABC", Rabati3
                    ' "3" and suffix "X" give "crFakturaABC3X". Later assignments in this
                    ' method replace the whole name.
                    ImeIzv = "crFaktura" + KodFirma.Trim + Rabati3 + CijaFaktOrgEd

                    ' These tests follow the composed name and replace it. For one code with
                    ' Rabati3 "3", the name takes a fixed "5" instead of Rabati3 and the org unit
                    ' suffix. Another code uses a "3_" layout or falls back to plain "crFaktura".
                    If KodFirma.Trim = "ALMA" AndAlso Rabati3 = "3" Then
                        ImeIzv = "crFaktura" + KodFirma.Trim + "5"
                    End If
                    If KodFirma.Trim = "YIMOR" AndAlso Rabati3 = "3" Then
                        ImeIzv = "crFaktura3_" + KodFirma.Trim
                    ElseIf KodFirma.Trim = "YIMOR" Then
                        ImeIzv = "crFaktura"
                    End If
                    ' Invoice-family forms take the sort order, number prefix and suffix from
                    ' TekParam. Calculation forms keep an empty prefix and suffix.
                    Podredi = Konv.ObjVoStr(TekParam.FraPodr)
                    PrefixFri = TekParam.PrefixFri
                    SufixFri = TekParam.SufixFri

                    ' Five company codes print invoices in landscape. For one other code, types 8
                    ' and 9 fall back to the plain invoice layout.
                    If KodFirma = "PP" OrElse KodFirma = "BEL" OrElse KodFirma = "DEL" OrElse _
                        KodFirma = "GEO" OrElse KodFirma = "ROV" Then
                        Orientacija = "L"
                    ElseIf KodFirma = "TAC" Then
                        If SifTipDok = "8" OrElse SifTipDok = "9" Then
                            ImeIzv = "crFaktura"
                        End If
                    End If

                    ' Collective documents replace every name chosen above. A value other than "D"
                    ' or "N" leaves the earlier name in place.
                    If Zbirna = DaNe.Da AndAlso StinfZbirnaPoGrupno = "D" Then
                        ImeIzv = "crFaktZbirGrp"
                    ElseIf Zbirna = DaNe.Da AndAlso StinfZbirnaPoGrupno = "N" Then
                        ImeIzv = "crFaktZbir"
                    End If

                    ' Smetka = Nisto selects the receipt layout and marks the document as a
                    ' delivery note for the title choice.
                    If Smetka = DaNe.Nisto Then
                        ImeIzv = "crSmetka" + KodFirma.Trim
                        DaliIspr = "D"
                    End If

                ElseIf KojObrazec = TipObrazec.IspratnicaSoVrednost Then
                    FaktKalk = "F"
                    DaliIspr = "D"
                    TipPrik = "D"
                    Podredi = Konv.ObjVoStr(TekParam.FraPodr)
                    ImeIzv = "crFaktura" + KodFirma.Trim + CijaFaktOrgEd
                    PrefixFri = TekParam.PrefixFri
                    SufixFri = TekParam.SufixFri

                    If KodFirma = "PP" OrElse KodFirma = "BEL" OrElse KodFirma = "DEL" OrElse _
                        KodFirma = "GEO" OrElse KodFirma = "ROV" Then
                        Orientacija = "L"
                    ElseIf KodFirma = "TAC" Then
                        If SifTipDok = "8" OrElse SifTipDok = "9" Then
                            ImeIzv = "crFaktura"
                        End If
                    End If
                    If Zbirna = DaNe.Da AndAlso StinfZbirnaPoGrupno = "D" Then
                        ImeIzv = "crFaktZbirGrp"
                    ElseIf Zbirna = DaNe.Da AndAlso StinfZbirnaPoGrupno = "N" Then
                        ImeIzv = "crFaktZbir"
                    End If

                    If Smetka = DaNe.Nisto Then
                        ImeIzv = "crSmetka" + KodFirma.Trim
                        DaliIspr = "D"
                    End If

                ElseIf KojObrazec = TipObrazec.IspratnicaBezVrednost Then
                    FaktKalk = "F"
                    DaliIspr = "D"
                    TipPrik = "D"
                    ' Nine company codes use the plain layout without values, and all others get
                    ' their code appended. A non-empty KojLokal then replaces either name.
                    If KodFirma <> "TAC" AndAlso KodFirma <> "GRAND" AndAlso KodFirma <> "EST" AndAlso KodFirma <> "WELD" _
                    AndAlso KodFirma <> "MIA" AndAlso KodFirma <> "BEL" AndAlso KodFirma <> "JADR" AndAlso KodFirma <> "PODR" AndAlso KodFirma <> "QUALEREX" Then
                        ImeIzv = "crFakturBezVred" + KodFirma.Trim
                    Else
                        ImeIzv = "crFakturBezVred"
                    End If

                    If KojLokal.Trim <> "" Then
                        ImeIzv = "crFakturBezVred" + KojLokal
                    End If


                    ' "AltK" is appended after the local choice. For example, KojLokal "X" with
                    ' PrikAltKolic "D" gives "crFakturBezVredXAltK", while collective documents
                    ' still replace it afterwards.
                    If PrikAltKolic = "D" Then
                        ImeIzv = ImeIzv + "AltK"
                    End If
                    If Zbirna = DaNe.Da AndAlso StinfZbirnaPoGrupno = "D" Then
                        ImeIzv = "crFaktZbirGrp"
                    ElseIf Zbirna = DaNe.Da AndAlso StinfZbirnaPoGrupno = "N" Then
                        ImeIzv = "crFaktZbir"
                    End If
                    Podredi = Konv.ObjVoStr(TekParam.FraPodr)
                    PrefixFri = TekParam.PrefixFri
                    SufixFri = TekParam.SufixFri

                Else
                    ' Every form that is not in the invoice family lands here: Kalkulacija, PLT,
                    ' PList, receipts, requisitions and the two quantity-only forms.
                    FaktKalk = "K"
                    If KojObrazec = TipObrazec.Kalkulacija Then
                        ' In BH the layout follows the org unit's GM flag and is landscape.
                        ' Podredi is not set on that path, so it keeps its default "S".
                        If TekParam.Drzava = "BH" Then
                            If BOrgEd.GM = "G" Then
                                ImeIzv = "crKalkulacijaGBH"
                            Else
                                ImeIzv = "crKalkulacijaMBH"
                            End If

                            Orientacija = "L"
                        Else
                            ' OrientKalk "P" selects the portrait calculation layout, and any
                            ' other value the landscape one.
                            If OrientKalk = "P" Then
                                ImeIzv = "crKalkulacijaP"
                                Orientacija = "P"
                            Else
                                ImeIzv = "crKalkulacija"
                                Orientacija = "L"
                            End If
                            ' KalkPodr holds one sort flag per form family: the first
                            ' character for Kalkulacija, the second for PLT, the third for
                            ' PList, receipts and requisitions. Left and Mid return "" past
                            ' the end of the string, so a short value sorts as "S".
                            If Microsoft.VisualBasic.Left(TekParam.KalkPodr, 1) = "A" Then
                                Podredi = "A"
                            Else
                                Podredi = "S"
                            End If
                        End If
                    ElseIf KojObrazec = TipObrazec.PLT Then
                        ' PLT sorting reads the second character of KalkPodr. The cost-price
                        ' layout can still replace the portrait or landscape name.
                        If PLTPortrait = "D" Then
                            ImeIzv = "crPLTport"
                        Else
                            ImeIzv = "crPLT"
                            Orientacija = "L"
                        End If
                        If Mid(TekParam.KalkPodr, 2, 1) = "A" Then
                            Podredi = "A"
                        Else
                            Podredi = "S"
                        End If

                        ' Cost-price PLT layouts apply only when both the org unit and the
                        ' type are listed.
                        If TekParam.GigOrgCenaTros.IndexOf(SifOrgEd) >= 0 Then
                            If TekParam.GigTipdCenaTros.IndexOf(SifTipDok) >= 0 Then
                                ImeIzv = "crPLTros"
                            End If
                        End If

                    ElseIf KojObrazec = TipObrazec.PList Then
                        ImeIzv = "crPList"

                        ' With DaliAvic set, PList is printed as a requisition. KojObrazec
                        ' changes here, so every later form test sees Trebuvanje.
                        If TekParam.DaliAvic = "D" Then
                            ImeIzv = "crPriemTrebRedoven"
                            KojObrazec = TipObrazec.Trebuvanje
                        End If

                        If Mid(TekParam.KalkPodr, 3, 1) = "A" Then
                            Podredi = "A"
                        Else
                            Podredi = "S"
                        End If


                    ElseIf KojObrazec = TipObrazec.Priemnica OrElse KojObrazec = TipObrazec.Trebuvanje Then
                        ' Kalo "D" picks the shrinkage layout without the org unit suffix and
                        ' skips the distribution check. The company and local overrides that
                        ' follow still apply.
                        If Kalo = "D" Then
                            ImeIzv = "crPriemTrebKalo"
                        Else

                            ImeIzv = "crPriemTreb" + CijaFaktOrgEd

                            If KodFirma = "EVS" Then
                                Orientacija = "L"
                            End If
                            If TekParam.Zemjod = "D" Then

                                ' TipDRaspr is a comma list of document types using the
                                ' distribution layout. That layout gets the sp_PodigniDokRaspr
                                ' subreport keyed by DokrID before start.
                                Dim Zemjod As String = TekParam.ZemiStr("TipDRaspr")

                                If Zemjod <> "" Then
                                    Dim mas() As String = Zemjod.Split(","c)
                                    Dim idk As Integer = Array.IndexOf(mas, SifTipDok)
                                    If idk >= 0 Then
                                        ImeIzv = "crPriemTrebZem"
                                    End If
                                End If


                            End If
                        End If

                        ' These two company codes replace the kalo, suffix and distribution
                        ' layouts alike.
                        If KodFirma = "PP" Then
                            ImeIzv = "crPriemTrebPP"
                        ElseIf KodFirma = "KAV" Then
                            ImeIzv = "crPriemTrebKAV"
                        End If

                        ' A local layout replaces every name chosen above for receipts and
                        ' requisitions. When the org unit is listed in KoiLokalOrg, the org
                        ' unit code is appended, e.g. "crPriemTreb" + KojLokal + "7".
                        If KojLokal.Trim <> "" Then

                            If Array.IndexOf(KoiLokalOrg.Split(","c), SifOrgEd) >= 0 Then
                                ImeIzv = "crPriemTreb" + KojLokal + SifOrgEd
                            Else
                                ImeIzv = "crPriemTreb" + KojLokal
                            End If

                        End If

                        ' This test runs after the local override, so under DaliAvic it wins over
                        ' KojLokal. For example, type "40" gets SpecIzvIme or
                        ' "crPriemTrebRedoven", while type "1" keeps the earlier name.
                        If TekParam.DaliAvic = "D" Then

                            If SifTipDok <> "1" AndAlso SifTipDok <> "2" AndAlso SifTipDok <> "3" AndAlso SifTipDok <> "102" _
                                AndAlso SifTipDok <> "15" AndAlso SifTipDok <> "16" AndAlso SifTipDok <> "132" Then

                                ' SpecIzvIme starts empty and is passed to SpecFaktKalkPregl
                                ' at the start. When it is non-empty here, it is used as the
                                ' layout name.
                                If SpecIzvIme <> "" Then
                                    ImeIzv = SpecIzvIme
                                Else
                                    ImeIzv = "crPriemTrebRedoven"
                                End If

                            End If

                        End If

                        ' This KojaFirma value replaces every receipt and requisition name chosen
                        ' above, except the PP and KAV names if that code is also set.
                        If KojaFirma = "GradSnez" Then
                            ImeIzv = "crPriemTrebSnez"
                        End If

                        If Mid(TekParam.KalkPodr, 3, 1) = "A" Then
                            Podredi = "A"
                        Else
                            Podredi = "S"
                        End If

                        ' Only receipts mark TipPrik "P". Requisitions keep "N" and use settings
                        ' code "TR" like receipts.
                        If KojObrazec = TipObrazec.Priemnica Then TipPrik = "P"

                    ElseIf KojObrazec = TipObrazec.TrebuvanjeKolic Then
                        ' TrebuvanjeKolic has no kalo, company or DaliAvic variants. It takes only
                        ' the org unit suffix, the EVS landscape switch and the local layout.
                        ImeIzv = "crPriemTrebKol" + CijaFaktOrgEd
                        If KodFirma = "EVS" Then
                            Orientacija = "L"
                        End If

                        If KojLokal.Trim <> "" Then
                            ImeIzv = "crPriemTrebKol" + KojLokal
                        End If

                        If Mid(TekParam.KalkPodr, 3, 1) = "A" Then
                            Podredi = "A"
                        Else
                            Podredi = "S"
                        End If

                    ElseIf KojObrazec = TipObrazec.PriemnicaKolic Then
                        ' PriemnicaKolic sets no sort flag, so Podredi stays "S". It gets settings
                        ' code "KA" further down, not "TR".
                        ImeIzv = "crPriemTrebBezVredn" + CijaFaktOrgEd
                        If KojLokal.Trim <> "" Then
                            ImeIzv = "crPriemTrebBezVredn" + KojLokal
                        End If

                    End If
                End If


                ' JazikPromenet records whether resOpisi was switched. The normal path restores
                ' the language after Startuvaj, and the Finally block restores it on every Exit
                ' Sub or exception inside the Try.
                Dim JazikPromenet As Boolean = False
                Try
                ' The JKOS layouts pick their description language from the Fakt_SR setting.
                ' This changes the shared resOpisi used for every text composed below.
                If ImeIzv = "crFakturaJKOS" OrElse ImeIzv = "crFakturBezVredJKOS" Then
                    JazikPromenet = True

                    If Zemi.ZemiKonfig("Fakt_SR") = "D" Then
                        ' Either language is chosen only for the two JKOS layouts. The "_SR"
                        ' layouts are picked at the same time as the "HR" resources, and the plain
                        ' names stay with the "AL" resources.
                        resOpisi = ResNasi.ResOpisiDaj("HR")
                        If KojObrazec = TipObrazec.IspratnicaBezVrednost Then
                            ImeIzv = "crFakturBezVredJKOS_SR"
                        Else
                            ImeIzv = "crFakturaJKOS_SR"
                        End If

                    Else
                        resOpisi = ResNasi.ResOpisiDaj("AL")
                    End If


                End If


                ' KomDok first reads the header through a reader. The same command is then
                ' rebuilt for the items and handed to the report with PostTekRep.
                With KomDok
                    .Connection = modPrv.cn
                    .CommandTimeout = TekOpc.TimeOutGolem
                    .CommandType = CommandType.StoredProcedure

                    ' Collective documents read the header through a different procedure, but with
                    ' the same three key parameters.
                    If Zbirna = DaNe.Da Then
                        .CommandText = "sp_PodigniDokrZbSite"
                    Else
                        .CommandText = "sp_PodigniDokrSite"
                    End If


                    .Parameters.Clear()
                    ' The keys must be numeric: the org unit and type must fit in Int16 and
                    ' the number in Int32. Other text makes Convert throw before any query
                    ' runs.
                    .Parameters.Add(New SqlParameter("@Sifra_OE", Convert.ToInt16(SifOrgEd)))
                    .Parameters.Add(New SqlParameter("@Sifra_Dok", Convert.ToInt16(SifTipDok)))
                    .Parameters.Add(New SqlParameter("@Broj_Dok", Convert.ToInt32(BrDok)))
                    ' @DajTezinaAmb is added only for non-collective documents, matching the later
                    ' reads of TezinaAmb and the packaging quantity.
                    If Zbirna = DaNe.Ne AndAlso DajTezAmb = "D" Then .Parameters.Add(New SqlParameter("@DajTezinaAmb", DajTezAmb))
                    Rdr = .ExecuteReader
                    ' A missing document shows NemaDok only for single printing. Range
                    ' printing skips it silently.
                    If Rdr.Read Then
                        ' SifraKup is kept untrimmed. It is compared with "" for transfers, sent
                        ' as @Sifra_Kup, and matched against the barcode list.
                        SifraKup = Konv.ObjVoStr(Rdr("Sifra_Kup"))

                        Usluzna = Konv.ObjVoStr(Rdr("Usluzna"))

                        ' With DaliAvic every document counts as not service-only, so
                        ' crFakturBezKolic is never chosen.
                        If TekParam.DaliAvic = "D" Then
                            Usluzna = "N"
                        End If

                        ' The service-only layout replaces the name only for Faktura. The vehicle,
                        ' excise, form-type, style and company-specific blocks further down can
                        ' still replace it.
                        If KojObrazec = TipObrazec.Faktura Then
                            If Usluzna = "D" Then
                                ImeIzv = "crFakturBezKolic"
                            End If
                        End If

                        ' The carrier line is the code and name joined by two spaces, for example
                        ' "12  Name". With both parts empty the result is only blanks, and the
                        ' Trim test before printing drops it.
                        Prevoznik = Konv.ObjVoStr(Rdr("Sifra_Prev"))
                        Prevoznik = Prevoznik + "  " + Konv.ObjVoStr(Rdr("ImePrev"))

                        VlIzl = Konv.ObjVoStr(Rdr("VlIzl"))

                        MestoIspor = Konv.ObjVoStr(Rdr("MestoIsporaka"))

                        ' A null receiving unit leaves both values empty, and the item command
                        ' then sends DBNull for @Sifra_Prim and @Imadodatna.
                        If Rdr("Sifra_prim") Is DBNull.Value Then
                            SifraPrim = ""
                            ImaDodatna = ""
                        Else
                            SifraPrim = Convert.ToString(Rdr("Sifra_prim"))
                            ImaDodatna = Convert.ToString(Rdr("Imadodatna"))
                        End If
                        ' The title comes from NaslovDok or NaslovIspr and is uppercased unless
                        ' DaliAvic is on or the textil code is used. Receiving, requisition and
                        ' transfer forms replace it later with the type's titles.
                        If DaliIspr = "N" Then
                            If TekParam.DaliAvic = "D" Then
                                Naslov = Convert.ToString(Rdr("NaslovDok"))
                            ElseIf KodFirma = "textil" Then
                                Naslov = Convert.ToString(Rdr("NaslovDok"))
                            Else
                                Naslov = UCase(Convert.ToString(Rdr("NaslovDok")))
                            End If
                        Else
                            If TekParam.DaliAvic = "D" Then
                                Naslov = Convert.ToString(Rdr("NaslovIspr"))
                            Else
                                Naslov = UCase(Convert.ToString(Rdr("NaslovIspr")))
                            End If
                        End If

                        ' The "_SR" layouts take the type's NaslovPrIme, uppercased, instead of
                        ' the header title.
                        If ImeIzv = "crFakturaJKOS_SR" OrElse ImeIzv = "crFakturBezVredJKOS_SR" Then
                            Naslov = UCase(BTipDok.NaslovPrIme)
                        End If


                        ' Kasa and KasaPoDDV go to Izv.Fakt or Izv.Kalk. For one company code
                        ' KasaPoDDV is later reused for the excise rate.
                        Kasa = Konv.ObjVoDec(Rdr("Kasa"))
                        KasaPoDDV = Konv.ObjVoDec(Rdr("KasaPoDDV"))

                        ' For one company code, receiving and requisition forms always pass
                        ' KasaPoDDV as 1, whatever the header says.
                        If KodFirma = "TAC" Then
                            If KojObrazec = TipObrazec.Priemnica OrElse KojObrazec = TipObrazec.Trebuvanje OrElse KojObrazec = TipObrazec.TrebuvanjeKolic Then
                                KasaPoDDV = 1
                            End If
                        End If


                        KojaSmetka = Konv.ObjVoStr(Rdr("KojaSmetka"))

                        TekstPred = Konv.ObjVoStr(Rdr("TekstPred"))
                        TekstPosle = Konv.ObjVoStr(Rdr("TekstPosle"))


                        AdjTekstPosle(DogStavkiBroj, DogStavkiDatum, DogStavkiID, Rdr, KojObrazec, TekstPosle, TekstPred)

                        ' PrikAltImeKup "T" makes the alternative customer name replace TekstPred,
                        ' including any text that AdjTekstPosle produced.
                        AltImeKup = Convert.ToString(Rdr("Alt_ImeKup")).Trim

                        If PrikAltImeKup = "T" Then
                            TekstPred = AltImeKup
                        End If
                        ' A non-empty Spremil starts DopOpis1 with its label. Later carrier,
                        ' contract and operator lines are appended after it.
                        Spremil = Konv.ObjVoStr(Rdr("Spremil"))
                        If Spremil.Trim <> "" Then
                            DopOpis1 = resOpisi.GetStrRob("fa-spremil") + Spremil
                        End If

                        ' The order number is built from three columns. For example, 2, 40 and
                        ' 15 give "2-40/15". BrojNarTekst strips "-" and "/" only to test for
                        ' emptiness: with all three columns empty BrojNar is "-/" and no order
                        ' line is added.
                        BrojNar = Konv.ObjVoStr(Rdr("Sifra_OeNar")) + "-" + Konv.ObjVoStr(Rdr("Sifra_Nar")) + "/" + Konv.ObjVoStr(Rdr("Broj_Nar"))
                        BrojNarTekst = Replace(BrojNar, "-", "", 1, -1)
                        BrojNarTekst = Replace(BrojNarTekst, "/", "", 1, -1)

                        If Zbirna = DaNe.Ne Then
                            If BrojNarTekst.Trim <> "" Then
                                DopOpis2 = resOpisi.GetStrRob("fa-brnar") & BrojNar
                                ' BrojNarTekst is reused as a display line with a leading line
                                ' break. Calculation forms append it to TekstDesno further
                                ' down.
                                BrojNarTekst = (vbCrLf + resOpisi.GetStrRob("fa-brnar") & BrojNar)
                            End If

                        End If

                        ' On invoice forms the production line goes into DopOpis2. IzrabNar also
                        ' keeps a copy with a leading line break for calculation forms. When the
                        ' code is SWS or the value is empty, it stays as read and adds nothing.
                        IzrabNar = Konv.ObjVoStr(Rdr("Izrab_Nar"))
                        If IzrabNar.Trim <> "" AndAlso KodFirma <> "SWS" Then
                            DopOpis2 = DopOpis2 + vbCrLf + resOpisi.GetStrRob("fa-izrab") + IzrabNar
                            IzrabNar = vbCrLf + resOpisi.GetStrRob("fa-izrab") + IzrabNar

                        End If

                        IdentifBr = Konv.ObjVoStr(Rdr("Identif_Br")).Trim
                        ' DokrID must be read before Rdr.Close, because the undelivered-items and
                        ' distribution subreports are keyed by it after the reader is gone.
                        DokrID = Konv.ObjVoInt(Rdr("DokrId"))


                        SpecForma = Konv.ObjVoStr(Rdr("Spec_Forma_Pec"))
                        ' With DajTezAmb on a non-collective document, Spec_Forma_Pec is read
                        ' as the packaging quantity. The same text is also compared with "V"
                        ' further down.
                        If Zbirna = DaNe.Ne AndAlso DajTezAmb = "D" Then KolicAmb = Konv.ObjVoDec(SpecForma)

                        ' Opis is appended to TekstLevo only for receipts, requisitions and
                        ' matching local delivery notes.
                        Opis = Konv.ObjVoStr(Rdr("Opis"))

                        OpisIspr = Konv.ObjVoStr(Rdr("Opis_Ispratnici"))
                        DanBroj = Konv.ObjVoStr(Rdr("Danocen")).Trim

                        ' AltBrojDok serves as the displayed number under NacinBroj "A" and as
                        ' @Sifra_Art for the vehicle data subreport.
                        AltBrojDok = Konv.ObjVoStr(Rdr("AltBroj")).Trim

                        ' Only one prefix is applied to the tax number: a fixed label for
                        ' JKOS, the registration label for CERM in HR, or the tax number label
                        ' otherwise.
                        If DanBroj <> "" Then
                            If KodFirma = "JKOS" Then
                                DanBroj = "NRB: " + DanBroj
                            ElseIf TekParam.Drzava = "HR" AndAlso TekParam.FirmaRPT = "CERM" Then
                                DanBroj = resOpisi.GetStrRob("fa-matbr") + DanBroj
                            Else
                                DanBroj = resOpisi.GetStrRob("fa-danbr") + DanBroj
                            End If
                        End If

                        ' MatBr gets a leading space because one layout appends it directly after
                        ' DanBroj on the same line.
                        MatBr = Konv.ObjVoStr(Rdr("MatBr")).Trim

                        If MatBr <> "" Then
                            MatBr = " " + resOpisi.GetStrRob("fa-matbr") + MatBr
                        End If

                        Kontakt = Konv.ObjVoStr(Rdr("Kontakt")).Trim

                        If Zbirna = DaNe.Ne AndAlso DajTezAmb = "D" Then
                            TezinaAmb = Konv.ObjVoDec(Rdr("TezinaAmb"))
                        End If


                        ' Payment terms are read only for non-collective documents. PlatPerDan
                        ' prints only on Kalkulacija and PLT, and only when non-zero.
                        If Zbirna = DaNe.Ne Then

                            PlatPerDan = Konv.ObjVoStr(Rdr("Plat_PerDan"))
                            SifraNivo = Konv.ObjVoStr(Rdr("Sifra_Nivo")).Trim
                            ' For example, SifraNivo "2" with level name "Cash" appends the
                            ' payment label, ":2 Cash" for most cases, or only the name in the
                            ' country and report-code case.
                            If SifraNivo <> "" AndAlso KodFirma <> "SWS" Then

                                If TekParam.FirmaRPT = "CERM" AndAlso TekParam.Drzava = "HR" Then
                                    DopOpis2 = DopOpis2 + vbCrLf + resOpisi.GetStrRob("p-nacplak") + ": " + Konv.ObjVoStr(Rdr("ImeNivo")).Trim
                                Else
                                    DopOpis2 = DopOpis2 + vbCrLf + resOpisi.GetStrRob("p-nacplak") + ":" + SifraNivo + " " + Konv.ObjVoStr(Rdr("ImeNivo")).Trim
                                End If

                            End If

                            ' When no payment level is set, one report code in HR still prints a
                            ' fixed payment method line.
                            If SifraNivo = "" AndAlso TekParam.FirmaRPT = "CERM" AndAlso TekParam.Drzava = "HR" Then
                                DopOpis2 = DopOpis2 + vbCrLf + resOpisi.GetStrRob("p-nacplak") + ": transakcijski ra~un"
                            End If

                        End If

                        If FaktKalk = "F" Then

                            DogovorBroj = Konv.ObjVoStr(Rdr("DogovorBroj"))

                            If DogovorBroj <> "" AndAlso KodFirma = "CALNOREL" Then
                                DopOpis1 = DopOpis1 + vbCrLf + resOpisi.GetStrRob("fa-dogbr") + DogovorBroj
                            End If

                            ' ImeKup is filled only when the header name is non-empty. Otherwise
                            ' it stays "", and the second name line, if present, then begins with
                            ' a line break.
                            If Convert.ToString(Rdr("ImeKup")).Trim <> "" Then
                                If PrikOpisKup = "D" Then
                                    ImeKup = resOpisi.GetStrRob("kupuvac") + Convert.ToString(Rdr("ImeKup")).Trim
                                Else
                                    ImeKup = Convert.ToString(Rdr("ImeKup")).Trim

                                End If
                            End If

                            If NeprikOpis.IndexOf("K2") <= -1 AndAlso Zbirna = DaNe.Ne Then
                                If Konv.ObjVoStr(Rdr("ImeKup2")).Trim <> "" Then
                                    ImeKup = ImeKup + vbCrLf + Konv.ObjVoStr(Rdr("ImeKup2")).Trim
                                End If
                            End If



                            ' The address is used untrimmed here. It is trimmed later when it is
                            ' moved onto its own line.
                            If Convert.ToString(Rdr("Adresa")).Trim <> "" Then
                                If PrikOpisKup = "D" Then
                                    AdresaKup = resOpisi.GetStrRob("adresa") + Convert.ToString(Rdr("Adresa"))
                                Else
                                    AdresaKup = Convert.ToString(Rdr("Adresa"))
                                End If

                            End If
                            If Convert.ToString(Rdr("SMesto")).Trim <> "" Then
                                SMesto = Convert.ToString(Rdr("SMesto")).Trim
                            End If

                            ' Mesto joins the postal code and city with two spaces, for example
                            ' "1000  City", and trims the result so a missing part leaves no stray
                            ' blanks.
                            If Convert.ToString(Rdr("Posta")).Trim <> "" Or Convert.ToString(Rdr("SMesto")).Trim <> "" Then

                                If PrikOpisKup = "D" Then
                                    Mesto = resOpisi.GetStrRob("mesto") + (Convert.ToString(Rdr("Posta")).Trim + "  " + Convert.ToString(Rdr("SMesto")).Trim).Trim
                                ElseIf KodFirma = "textil" Then
                                    Dim ImeObj As String = Convert.ToString(Rdr("ImeObj")).Trim
                                    If ImeObj <> "" Then
                                        Mesto = (Convert.ToString(Rdr("Posta")).Trim + " " + Convert.ToString(Rdr("Smesto")).Trim).Trim + vbCrLf + Convert.ToString(ImeObj)
                                    Else
                                        Mesto = (Convert.ToString(Rdr("Posta")).Trim + " " + Convert.ToString(Rdr("Smesto")).Trim).Trim
                                    End If

                                Else
                                    Mesto = (Convert.ToString(Rdr("Posta")).Trim + "  " + Convert.ToString(Rdr("SMesto")).Trim).Trim
                                End If
                            End If

                            ' With DaliAvic the delivery place is plain lines. Otherwise it
                            ' gets a label and the object code in brackets, e.g. "(3) Name".
                            ' OSMesto is set only when the object has a city.
                            If Not Rdr("Sifra_Obj") Is DBNull.Value Then
                                SifraObj = Konv.ObjVoInt(Rdr("Sifra_Obj"))

                                If TekParam.DaliAvic = "D" Then
                                    IsporNa = Convert.ToString(Rdr("ImeObj")).Trim
                                    If Convert.ToString(Rdr("OAdresa")).Trim <> "" Then
                                        IsporNa = IsporNa + vbCrLf + Convert.ToString(Rdr("OAdresa")).Trim
                                    End If
                                    If Convert.ToString(Rdr("OSMesto")).Trim <> "" Then
                                        IsporNa = IsporNa + vbCrLf + Convert.ToString(Rdr("OSMesto")).Trim
                                        OSMesto = Convert.ToString(Rdr("OSMesto")).Trim
                                    End If
                                Else
                                    IsporNa = resOpisi.GetStrRob("fa-ispor_na") + vbCrLf + "(" + Convert.ToString(Rdr("Sifra_Obj")).Trim + ") " + Convert.ToString(Rdr("ImeObj")).Trim
                                    If Convert.ToString(Rdr("OAdresa")).Trim <> "" Then
                                        IsporNa = IsporNa + vbCrLf + Convert.ToString(Rdr("OAdresa")).Trim
                                    End If
                                    If Convert.ToString(Rdr("OSMesto")).Trim <> "" Then
                                        IsporNa = IsporNa + vbCrLf + Convert.ToString(Rdr("OSMesto")).Trim
                                        OSMesto = Convert.ToString(Rdr("OSMesto")).Trim

                                    End If
                                End If


                            End If

                            ' Telefon and Kontakt appear in the left block only for some codes or
                            ' when PrikDanocen contains "T" or "K".
                            Telefon = Konv.ObjVoStr(Rdr("Telefon"))

                            SerBr = Konv.ObjVoStr(Rdr("SerBr"))

                            ' On delivery notes without values the serial number is added as an
                            ' "R.N." line after the preparer text.
                            If KojObrazec = TipObrazec.IspratnicaBezVrednost Then
                                If SerBr <> "" Then DopOpis1 = DopOpis1 + vbCrLf + "R.N. " + SerBr
                            End If

                            DogBr = Konv.ObjVoStr(Rdr("DogBr"))


                            ' PrikDopOpis is a set of letters: "D" adds the contract line, "I" the
                            ' identification number, and "O", tested further down, the operator.
                            If PrikDopOpis.IndexOf("D") > -1 Then
                                If DogBr.Trim <> "" Then
                                    DopOpis2 = DopOpis2 + vbCrLf + DogBr.Trim
                                End If
                            End If

                            If PrikDopOpis.IndexOf("I") > -1 Then
                                If IdentifBr.Trim <> "" Then
                                    If TekParam.Drzava = "BH" Then
                                        DopOpis2 = DopOpis2 + vbCrLf + "Fisk. Rn: " + IdentifBr.Trim
                                    Else
                                        DopOpis2 = DopOpis2 + vbCrLf + IdentifBr.Trim
                                    End If
                                End If
                            End If

                        Else

                            ' SifraZa is read only on the calculation side, so on invoice
                            ' forms it stays "". The checks against "3" that use it apply only
                            ' to calculations.
                            SifraZa = Convert.ToString(Rdr("Sifra_Za"))

                            ' For non-transfer documents, receiving and requisition forms show the
                            ' org unit as the party and the customer as the address line.
                            ' Calculation, PLT and PList show the supplier and the receiving unit.
                            If SifraZa <> "3" Then

                                If KojObrazec = TipObrazec.Trebuvanje OrElse KojObrazec = TipObrazec.Priemnica OrElse KojObrazec = TipObrazec.TrebuvanjeKolic Then

                                    If KojObrazec = TipObrazec.Priemnica Then
                                        ImeKup = resOpisi.GetStrRob("fa-priem_vo") + Convert.ToString(Rdr("Sifra_OE")).Trim + "  " + Convert.ToString(Rdr("ImeOrg")).Trim
                                    Else
                                        ImeKup = resOpisi.GetStrRob("fa-izl_od") + Convert.ToString(Rdr("Sifra_OE")).Trim + "  " + Convert.ToString(Rdr("ImeOrg")).Trim
                                    End If

                                    ' AdresaKup here carries the customer code and name rather
                                    ' than an address.
                                    AdresaKup = Convert.ToString(Rdr("Sifra_Kup")) + " " + Convert.ToString(Rdr("ImeKup")).Trim
                                    If KojaFirma <> "JPAU" Then

                                        Mesto = Convert.ToString(Rdr("Identif_Br")).Trim
                                    Else
                                        Mesto = resOpisi.GetStrRob("fa-pofakt_br") + Convert.ToString(Rdr("Identif_Br")).Trim
                                    End If

                                Else
                                    ImeKup = resOpisi.GetStrRob("fa-dob") + Convert.ToString(Rdr("Sifra_Kup")) + " " + Convert.ToString(Rdr("ImeKup")).Trim
                                    AdresaKup = resOpisi.GetStrRob("fa-priem_vo") + Convert.ToString(Rdr("Sifra_OE")).Trim + "  " + Convert.ToString(Rdr("ImeOrg")).Trim
                                    Mesto = resOpisi.GetStrRob("fa-brfakt") + Convert.ToString(Rdr("Identif_Br")).Trim
                                End If
                            ElseIf KojObrazec = TipObrazec.Priemnica Then
                                ImeKup = resOpisi.GetStrRob("fa-izdad_od") + Convert.ToString(Rdr("Sifra_Prim")).Trim + "  " + Convert.ToString(Rdr("ImePrim")).Trim
                                AdresaKup = resOpisi.GetStrRob("fa-priem_vo") + Convert.ToString(Rdr("Sifra_OE")).Trim + "  " + Convert.ToString(Rdr("ImeOrg")).Trim
                                Mesto = Convert.ToString(Rdr("Identif_Br")).Trim
                            ElseIf KojObrazec = TipObrazec.Trebuvanje OrElse KojObrazec = TipObrazec.TrebuvanjeKolic Then
                                ImeKup = resOpisi.GetStrRob("fa-izdad_od") + Convert.ToString(Rdr("Sifra_OE")).Trim + "  " + Convert.ToString(Rdr("ImeOrg")).Trim
                                AdresaKup = resOpisi.GetStrRob("fa-priem_vo") + Convert.ToString(Rdr("Sifra_Prim")).Trim + "  " + Convert.ToString(Rdr("ImePrim")).Trim
                                Mesto = Convert.ToString(Rdr("Identif_Br")).Trim
                            Else
                                ImeKup = resOpisi.GetStrRob("fa-izdad_od") + Convert.ToString(Rdr("Sifra_Prim")).Trim + "  " + Convert.ToString(Rdr("ImePrim")).Trim
                                AdresaKup = resOpisi.GetStrRob("fa-priem_vo") + Convert.ToString(Rdr("Sifra_OE")).Trim + "  " + Convert.ToString(Rdr("ImeOrg")).Trim
                                Mesto = resOpisi.GetStrRob("fa-brfakt") + Convert.ToString(Rdr("Identif_Br")).Trim
                            End If

                            SerBr = Konv.ObjVoStr(Rdr("SerBr"))

                            ' DaliPelveLin adds the serial and shipment numbers to the right block
                            ' for calculation forms. IsprTekst is cleared afterwards so that the
                            ' block below can refill it.
                            If TekParam.DaliPelveLin = "D" Then

                                If SerBr <> "" Then TekstDesno = TekstDesno + vbCrLf + "R.N. " + SerBr

                                IsprTekst = Konv.ObjVoStr(Rdr("Ispratnica")).Trim
                                If IsprTekst <> "" Then TekstDesno = TekstDesno + vbCrLf + IsprTekst
                                IsprTekst = ""
                            End If

                        End If

                        ' IsprBroj is filled only in the general branch. KAV invoices append
                        ' it to the document number.
                        If Convert.ToString(Rdr("Ispratnica")) <> "" Then


                            ' The shipment line label depends on the company. One code on types
                            ' other than 1 and 71 uses the work-order label and leaves IsprBroj
                            ' empty.
                            If KojaFirma = "JPAU" Then
                                IsprTekst = resOpisi.GetStrRob("fa-ispr") + Convert.ToString(Rdr("Ispratnica")).Trim
                            Else
                                If KodFirma = "CALNOREL" AndAlso SifTipDok <> "1" AndAlso SifTipDok <> "71" Then
                                    IsprTekst = resOpisi.GetStrRob("fa-rabnal_br") + Convert.ToString(Rdr("Ispratnica")).Trim
                                Else
                                    If KodFirma = "SIV" Then
                                        IsprTekst = resOpisi.GetStrRob("fa-poisp") + Convert.ToString(Rdr("Ispratnica")).Trim
                                    ElseIf KodFirma = "textil" Then
                                        IsprTekst = Convert.ToString(Rdr("Ispratnica")).Trim

                                    Else
                                        IsprTekst = resOpisi.GetStrRob("fa-po") + Convert.ToString(Rdr("Ispratnica")).Trim
                                    End If
                                    IsprBroj = Convert.ToString(Rdr("Ispratnica")).Trim
                                End If
                            End If

                        End If

                        ' DatumDosp is the document date plus Rok days, e.g. Rok 30 gives a
                        ' date 30 days later, formatted dd/MM/yyyy. Rok must not be null here,
                        ' since Convert.ToInt16 of DBNull throws.
                        DatumDok = Convert.ToDateTime(Rdr("Datum_Dok"))

                        DatumDosp = Format$(DateAdd(DateInterval.Day, Convert.ToInt16(Rdr("Rok")), DatumDok), "dd/MM/yyyy")
                        ' DatumVnes keeps the entry time and appears in the change-date text only
                        ' for some codes.
                        DatumVnes = Format(Rdr("Datum_Vnes"), "dd.MM.yyyy HH:mm:ss")
                        ' Rok is an Integer copy of the term. The GLOB days line tests it against
                        ' zero, while DatumDosp uses the Int16 conversion above.
                        Rok = Konv.ObjVoInt(Rdr("Rok"))

                        ' SifraPat is used for one company's document number, the salesman lines
                        ' and the textil reference line.
                        SifraPat = Konv.ObjVoStr(Rdr("Sifra_Pat")).Trim

                        ' Rdr("Sifra_Mas") throws when the result set has no such column. The
                        ' empty Catch leaves SifraMas as "" and the machine line is skipped.
                        Try
                            SifraMas = Konv.ObjVoStr(Rdr("Sifra_Mas"))
                        Catch
                        End Try


                        ' The number is built as prefix, org unit, "-", type, "/", number,
                        ' suffix. For example, "F", 3, 10, 125 and an empty suffix give
                        ' "F3-10/125". Outside the invoice forms the prefix and suffix are
                        ' empty. NacinBroj "D" prints the bare number.
                        If NacinBroj <> "D" Then
                            If TekParam.DaliAvic = "D" Then
                                ' Under DaliAvic the number has a fixed "Br.:" label instead of
                                ' the resource label, and the SWS and textil variants are skipped.
                                BrojDokTekst = "Br.:" + PrefixFri + SifOrgEd.Trim + "-" + SifTipDok.Trim + "/" + BrDok + SufixFri
                            Else
                                If KodFirma = "SWS" Then
                                    ' This code prints the number first. For example, number 125,
                                    ' org unit 3 and type 10 give the label followed by
                                    ' "125-3-1/10".
                                    BrojDokTekst = resOpisi.GetStrRob("fa-br") + BrDok.Trim + "-" + SifOrgEd.Trim + "-1" + "/" + SifTipDok.Trim
                                ElseIf KodFirma = "textil" Then
                                    BrojDokTekst = "broj: " + PrefixFri + SifOrgEd.Trim + "-" + SifTipDok.Trim + "/" + BrDok + SufixFri
                                Else
                                    BrojDokTekst = resOpisi.GetStrRob("fa-br") + PrefixFri + SifOrgEd.Trim + "-" + SifTipDok.Trim + "/" + BrDok + SufixFri
                                End If

                            End If

                            ' With NacinBroj "A" and an alternative number, the alternative
                            ' number becomes the document number. The regular one moves into
                            ' IsprTekst and shows in the right-hand block.
                            If NacinBroj = "A" AndAlso AltBrojDok <> "" Then

                                If KojObrazec = TipObrazec.Faktura OrElse KojObrazec = TipObrazec.IspratnicaSoVrednost Then
                                    IsprTekst = PrefixFri + SifOrgEd.Trim + "-" + SifTipDok.Trim + "/" + BrDok + SufixFri
                                    BrojDokTekst = resOpisi.GetStrRob("fa-br") + AltBrojDok
                                End If
                            End If


                            ' This test runs after the NacinBroj "A" choice, so for org unit 5
                            ' with a salesman it replaces the alternative number with
                            ' salesman-type/number.
                            If KodFirma = "ALMA" AndAlso SifOrgEd.Trim = "5" AndAlso SifraPat <> "" Then
                                BrojDokTekst = resOpisi.GetStrRob("fa-br") + SifraPat.Trim + "-" + SifTipDok.Trim + "/" + BrDok
                            End If
                            If KodFirma = "KAV" AndAlso FaktKalk = "F" Then
                                ' For this code the shipment number follows the invoice number
                                ' after three spaces. The shipment line is therefore left out of
                                ' the right block further down.
                                BrojDokTekst = resOpisi.GetStrRob("fa-br") + PrefixFri + SifOrgEd.Trim + "-" + SifTipDok.Trim + "/" + BrDok + SufixFri + "   " + IsprBroj
                            End If
                        Else
                            ' NacinBroj "D" prints only the label and the number, for example the
                            ' label followed by "125".
                            BrojDokTekst = resOpisi.GetStrRob("fa-br") + BrDok
                        End If

                        ' Marza is taken from the header first. OznObrazec, Obrazec or "N" can
                        ' replace it later for certain forms and codes.
                        Marza = Convert.ToString(Rdr("Marza"))
                        ' Toc200 is the document total. It is passed to the report and substituted
                        ' for %i in the closing text.
                        Iznos = Konv.ObjVoDec(Rdr("Toc200"))


                        If Zemi.JazikIzv = "HR" Then

                            ' The written-out amount follows the report language, which may differ
                            ' from the resOpisi language switched for the JKOS layouts.
                            IznosSoBukvi = UnvFunkcii.IznosSoBukviHR(Konv.ObjVoDec(Rdr("Toc200")))
                        Else
                            IznosSoBukvi = UnvFunkcii.IznosSoBukvi(Konv.ObjVoDec(Rdr("Toc200")))
                        End If


                        ' RokTekst keeps the term as text for the %r substitution. An empty term
                        ' leaves %r replaced by "".
                        RokTekst = Konv.ObjVoStr(Rdr("Rok"))

                        ' %r becomes the term in days and %i the amount. For example, "pay in
                        ' %r days" with Rok 30 becomes "pay in 30 days".
                        If TekstPosle <> "" Then

                            TekstPosle = Replace(TekstPosle, "%r", RokTekst, 1, -1)
                            TekstPosle = Replace(TekstPosle, "%i", Konv.ObjVoStr(Iznos), 1, -1)

                        End If


                        ' SifraZaDok is read for every form, so the transfer tests and titles
                        ' below work on invoice forms too.
                        SifraZaDok = Convert.ToString(Rdr("Sifra_za"))

                        ' A non-empty location code gets " #" in front. For example "4" becomes "
                        ' #4", and the right block reads label, customer code, " #4".
                        SifraMest = Convert.ToString(Rdr("Sifra_Mest"))
                        Operater = Konv.ObjVoStr(Rdr("Sifra_Oper")).Trim
                        If SifraMest.Trim <> "" Then SifraMest = " #" + SifraMest

                        ' For invoice forms this assignment starts the right-hand block, and the
                        ' date, due-date and shipment lines are appended to it afterwards.
                        If FaktKalk = "F" AndAlso ImeIzv <> "crFakturaJKOS" AndAlso ImeIzv <> "crFakturBezVredJKOS" AndAlso TekParam.DaliAvic <> "D" Then
                            TekstDesno = resOpisi.GetStrRob("fa-povik_nabr") + Convert.ToString(Rdr("Sifra_Kup")) + SifraMest
                        End If

                        ' DatumIsporTekst starts with a line break and is appended to the
                        ' change-date text on invoice forms.
                        If PrikDatIspor = "D" AndAlso Konv.ObjVoStr(Rdr("Datum_Ispor")).Trim <> "" Then
                            DatumIsporTekst = vbCrLf + resOpisi.GetStrRob("dat-ispor") + Format(Rdr("Datum_Ispor"), "dd.MM.yyyy").Trim
                        End If


                        ' Under DaliAvic the left block starts with the customer code, location
                        ' code and, when present, "-" and the object code, for example "120 #4-3".
                        If TekParam.DaliAvic = "D" Then
                            TekstLevo = TekstLevo + Convert.ToString(Rdr("Sifra_Kup")) + SifraMest
                            If SifraObj >= 1 Then TekstLevo = TekstLevo + "-" + Convert.ToString(Rdr("Sifra_Obj")).Trim
                        End If

                        ' Sopstvenik is appended to the first footer text only when FaktPrikSopst
                        ' is "4".
                        Sopstvenik = Konv.ObjVoStr(Rdr("Sopstvenik")).Trim
                        ' The reader is closed before KomDok is executed again or given to the
                        ' report. Closing it also ends the header read, so every header column
                        ' must be taken before this point.
                        Rdr.Close()

                        Dim ImePatnik As String
                        ' For this code the operator name is recased, e.g. "xYZ" becomes
                        ' "Xyz", and a fixed number prefix is added for certain names.
                        ' Substring(1, Length - 1) also works for one-letter names.
                        If KodFirma = "SWS" Then
                            If Operater.Trim <> "" Then
                                Operater = Operater.Substring(0, 1).ToUpper + Operater.Substring(1, Operater.Length - 1).ToLower
                                ImePatnik = Operater.ToLower
                                If ImePatnik = "boris" Then
                                    Operater = "1 - " + Operater
                                ElseIf ImePatnik = "lejla" Then
                                    Operater = "1 - " + Operater
                                ElseIf ImePatnik = "sanja" Then
                                    Operater = "2 - " + Operater
                                ElseIf ImePatnik = "jovana" Then
                                    Operater = "3 - " + Operater
                                ElseIf ImePatnik = "tamara" Then
                                    Operater = "4 - " + Operater
                                End If
                                DopOpis2 = DopOpis2 + vbCrLf + resOpisi.GetStrRob("fa-izrab") + Operater

                            End If
                            ' This payment line is added for this code even when there is no
                            ' operator.
                            DopOpis2 = DopOpis2 + vbCrLf + resOpisi.GetStrRob("p-nacplak") + ": transakcijski ra~un"
                        End If

                        ' Transfers printed as calculations take the tax-transfer flag from
                        ' Prenosnica_PrenDanok.
                        If SifraZa = "3" Then

                            If TekParam.ZemiStr("Prenosnica_PrenDanok") = "D" Then
                                PrenDanok = "D"
                            Else
                                PrenDanok = "N"

                            End If
                        End If

                        ' A transfer printed for a given receiving unit is skipped silently
                        ' when the document's receiving unit differs.
                        If SifraZaDok = "3" AndAlso SegaIgraOrgEdPrima <> "" Then
                            ' SifraPrim is compared as text with the receiving unit given by the
                            ' caller. On a mismatch nothing is printed, and the Finally block
                            ' still restores the language.
                            If SifraPrim <> SegaIgraOrgEdPrima Then
                                Exit Sub
                            End If
                        End If

                        ' Only transfer documents printed on invoice forms show the receiving unit
                        ' in place of the missing customer.
                        If SifraKup = "" Then

                            If SifraZaDok = "3" AndAlso (KojObrazec = TipObrazec.Faktura Or KojObrazec = TipObrazec.IspratnicaBezVrednost Or KojObrazec = TipObrazec.IspratnicaSoVrednost) Then

                                ' DBazaOrgEd is the same object as BOrgEd. After this load
                                ' BOrgEd holds the receiving unit, and the header shows that
                                ' unit instead of a customer.
                                Dim DBazaOrgEd As BazaOrgEd = BOrgEd

                                If BOrgEd.Podigni(SifraPrim, PodigniOpcii.Postoecki, Greska) Then
                                    ' For example, unit 7 named "Name" gives thirteen spaces, then
                                    ' "7 Name". The address and city are cleared.
                                    ImeKup = "             " + CStr(BOrgEd.Sifra_OE) + " " + BOrgEd.ImeOE
                                    AdresaKup = ""
                                    Mesto = ""

                                End If
                            End If

                        End If


                        ' The type named in TipdBezImeKup prints no customer block at all.
                        If SifTipDok.Trim <> TekParam.TipdBezImeKup Then

                            ' The address is moved onto its own line so it can be appended
                            ' directly after the name.
                            If AdresaKup.Trim <> "" Then AdresaKup = vbCrLf + AdresaKup.Trim

                            ' The comparison is true for any non-empty trimmed city, so this only
                            ' prepares the city line with the separator each code uses.
                            If Mesto.Trim > "" Then

                                If TekParam.DaliAvic = "D" Then

                                    Mesto = Mesto.Trim
                                ElseIf TekParam.FirmaRPT = "CERM" AndAlso TekParam.Drzava = "HR" Then
                                    Mesto = vbCrLf + Mesto.Trim

                                ElseIf KodFirma = "textil" Then
                                    Mesto = vbCrLf + Mesto.Trim
                                Else
                                    Mesto = vbCrLf + "  " + Mesto.Trim
                                End If

                            End If
                            ' For this code the left block holds name, tax number, registration
                            ' number, address and city. With SifraObj 1 or 0 the delivery text is
                            ' replaced by phone and contact.
                            If KodFirma = "DAL" Then
                                TekstLevo = ImeKup + vbCrLf + DanBroj + MatBr + AdresaKup + Mesto

                                If SifraObj > 1 AndAlso IsporNa.Trim <> "" Then
                                    IsporNa = IsporNa + vbCrLf + Telefon + "  " + Kontakt
                                Else
                                    IsporNa = Telefon + "  " + Kontakt
                                End If

                            ElseIf KodFirma = "JKOS" Then
                                TekstLevo = ImeKup + AdresaKup + Mesto

                                If DanBroj.Trim <> "" Then
                                    TekstLevo = TekstLevo + vbCrLf + DanBroj
                                End If

                            ElseIf PrikDanocen <> "" Then
                                TekstLevo = ImeKup + AdresaKup + Mesto
                                If PrikDanocen.IndexOf("D") > -1 AndAlso DanBroj.Trim <> "" Then TekstLevo = TekstLevo + vbCrLf + DanBroj.Trim
                                If PrikDanocen.IndexOf("M") > -1 AndAlso MatBr.Trim <> "" Then TekstLevo = TekstLevo + vbCrLf + MatBr
                                If PrikDanocen.IndexOf("K") > -1 AndAlso Kontakt <> "" Then TekstLevo = TekstLevo + vbCrLf + resOpisi.GetStrRob("kontakt") + Kontakt.Trim
                                If PrikDanocen.IndexOf("T") > -1 Then
                                    If Telefon <> "" Then
                                        TekstLevo = TekstLevo + vbCrLf + resOpisi.GetStrRob("fa-tel") + Telefon.Trim
                                    End If

                                End If
                            Else

                                ' With DaliAvic the delivery place moves into the left block
                                ' and is cleared, so it is not printed a second time through
                                ' Izv.Fakt.
                                If TekParam.DaliAvic = "D" Then
                                    TekstLevo = TekstLevo + vbCrLf + ImeKup + AdresaKup + "  " + Mesto
                                    If IsporNa <> "" Then TekstLevo = TekstLevo + vbCrLf + IsporNa
                                    IsporNa = ""
                                ElseIf KodFirma = "textil" Then
                                    TekstLevo = TekstLevo + SifraKup + " " + ImeKup + AdresaKup + Mesto
                                Else
                                    TekstLevo = ImeKup + AdresaKup + Mesto
                                    If KojaFirma = "DAUTI" Then
                                        If Telefon <> "" Then
                                            TekstLevo = TekstLevo + vbCrLf + resOpisi.GetStrRob("fa-tel") + Telefon
                                        End If
                                    End If
                                End If
                            End If
                        Else
                            TekstLevo = ""
                        End If

                        ' The place of delivery falls back from the document value to the
                        ' object's city and then to the customer's city. It gets a leading
                        ' space except for textil, which always uses the object city.
                        If MestoIspor = "" AndAlso OSMesto <> "" Then
                            MestoIspor = " " + OSMesto
                        ElseIf MestoIspor = "" AndAlso OSMesto = "" Then
                            MestoIspor = " " + SMesto
                        ElseIf KodFirma = "textil" Then
                            MestoIspor = OSMesto
                        Else
                            MestoIspor = " " + MestoIspor
                        End If


                        ' DatumDokTekst is in dd/MM/yyyy form. It feeds the right block, the
                        ' textil lines and, for most codes, the change-date text.
                        DatumDokTekst = Convert.ToString(Format(DatumDok, "dd/MM/yyyy")).Trim

                        ' The right block gets its date lines by company or country. Only the
                        ' CALNOREL path adds the change-date label, and only for forms other than
                        ' receipts.
                        If KodFirma.Trim = "CALNOREL" And Not TekParam.DaliAvic = "D" Then
                            If DatumDokTekst.Trim <> "" AndAlso KojObrazec <> TipObrazec.Priemnica Then
                                TekstDesno = TekstDesno + vbCrLf + resOpisi.GetStrRob("fa-dat_prom") + DatumDokTekst
                                TekstDesno = TekstDesno + vbCrLf + resOpisi.GetStrRob("mesto-ispor") + MestoIspor
                            Else
                                If DatumDokTekst.Trim <> "" Then TekstDesno = TekstDesno + vbCrLf + resOpisi.GetStrRob("fa-dat") + DatumDokTekst
                                If MestoIspor <> "" Then TekstDesno = TekstDesno + vbCrLf + resOpisi.GetStrRob("mesto-ispor") + MestoIspor
                            End If

                        ElseIf KodFirma.Trim = "ALMA" Then
                            If DatumDokTekst.Trim <> "" Then TekstDesno = TekstDesno + vbCrLf + resOpisi.GetStrRob("fa-dat") + DatumDokTekst

                        ElseIf TekParam.Drzava = "HR" Then
                            If DatumDokTekst.Trim <> "" Then TekstDesno = TekstDesno + vbCrLf + resOpisi.GetStrRob("fa-dat1") + DatumDokTekst
                            If DatumDokTekst.Trim <> "" Then TekstDesno = TekstDesno + vbCrLf + resOpisi.GetStrRob("fa-datum_racun") + DatumDokTekst
                        Else
                            If DatumDokTekst.Trim <> "" Then TekstDesno = TekstDesno + vbCrLf + resOpisi.GetStrRob("fa-dat") + DatumDokTekst

                            If TekParam.DaliAvic = "D" Then TekstDesno = TekstDesno + vbCrLf + resOpisi.GetStrRob("mesto-ispor") + MestoIspor

                            If TekParam.Drzava.Trim = "BH" Then
                                If DatumDokTekst.Trim <> "" Then TekstDesno = TekstDesno + vbCrLf + resOpisi.GetStrRob("fa-datum_isporaka") + DatumDokTekst
                            End If
                        End If

                        If FaktKalk = "F" Then


                            ' Delivery notes never show a due date.
                            If Not KojObrazec = TipObrazec.IspratnicaBezVrednost And Not KojObrazec = TipObrazec.IspratnicaSoVrednost Then

                                If DatumDosp.Trim <> "" Then
                                    TekstDesno = TekstDesno + vbCrLf + resOpisi.GetStrRob("fa-dat_dosp") + DatumDosp
                                End If
                            End If


                            ' Only the GLOB code prints the term in days, for example a line
                            ' showing 30 with the days label.
                            If Rok <> 0 Then
                                If KodFirma = "GLOB" Then
                                    TekstDesno = TekstDesno + vbCrLf + resOpisi.GetStrRob("p-val").Trim + " :" + Format(Rok, "#0") + resOpisi.GetStrRob("p-denovi")
                                End If
                            End If
                        ElseIf KojObrazec = TipObrazec.Kalkulacija Or KojObrazec = TipObrazec.PLT Then
                            If DatumDosp.Trim <> "" Then
                                TekstDesno = TekstDesno + vbCrLf + resOpisi.GetStrRob("fa-dat_dosp") + DatumDosp
                            End If
                            If Konv.ObjVoDec(PlatPerDan.Trim) <> 0 Then
                                TekstDesno = TekstDesno + vbCrLf + resOpisi.GetStrRob("persdan") + PlatPerDan
                            End If
                        End If

                        ' The shipment or alternative number line is left out only for KAV and
                        ' SWS invoices, which print it elsewhere.
                        If IsprTekst.Trim <> "" Then
                            If KodFirma <> "KAV" OrElse FaktKalk <> "F" Then
                                If KodFirma <> "SWS" OrElse FaktKalk <> "F" Then
                                    If IsprTekst.Trim <> "" Then TekstDesno = TekstDesno + vbCrLf + IsprTekst
                                End If
                            End If
                        End If

                        ' Receiving, requisition and transfer forms replace the title read
                        ' from the header with the titles of the document type. Transfers use
                        ' NaslovPrIme when VlIzl is "V".
                        If (KojObrazec = TipObrazec.PList) Or (SifraZaDok = "3") Or (KojObrazec = TipObrazec.Priemnica) Or (KojObrazec = TipObrazec.Trebuvanje) Or (KojObrazec = TipObrazec.TrebuvanjeKolic) Then


                            ' DBazaTipDok is the same object as BTipDok, already loaded for the
                            ' current type.
                            Dim DBazaTipDok As BazaTipDok = BTipDok

                            If (KojObrazec = TipObrazec.PList) Or (KojObrazec = TipObrazec.Priemnica) Or (KojObrazec = TipObrazec.Trebuvanje) Or (KojObrazec = TipObrazec.TrebuvanjeKolic) Then

                                Naslov = DBazaTipDok.NaslovObicPr
                            ElseIf VlIzl = "V" Then
                                Naslov = DBazaTipDok.NaslovPrIme
                            Else
                                Naslov = DBazaTipDok.NaslovDok

                            End If

                        End If

                    Else

                        If Not PoOpseg Then Msg.Por("NemaDok")
                        Rdr.Close()
                        Exit Sub

                    End If


                    ' This query runs only for a requisition under one KojaFirma value. It uses
                    ' the trimmed org unit text and the document date.
                    If KojObrazec = TipObrazec.Trebuvanje AndAlso KojaFirma = "GradSnez" Then

                        Dim Com As SqlCommand = New SqlCommand

                        With Com
                            .Connection = modPrv.cn
                            .CommandTimeout = TekOpc.TimeOutStd
                            .CommandType = CommandType.StoredProcedure
                            .CommandText = "sp_DajBrojDecaPoVozrast"
                            .Parameters.Add(New SqlParameter("@Sifra_Oe", SifOrgEd))
                            .Parameters.Add(New SqlParameter("@Datum", DatumDok))

                            .Parameters.Add(New SqlParameter("@Pogolemi", SqlDbType.Int))
                            .Parameters("@Pogolemi").Value = 0
                            .Parameters("@Pogolemi").Scale = 0
                            ' Only output parameters carry results; the values read right
                            ' after ExecuteNonQuery are what later goes to Izv.Deca for this
                            ' layout.
                            .Parameters("@Pogolemi").Direction = ParameterDirection.Output

                            .Parameters.Add(New SqlParameter("@Pomali", SqlDbType.Int))
                            .Parameters("@Pomali").Value = 0
                            .Parameters("@Pomali").Scale = 0
                            .Parameters("@Pomali").Direction = ParameterDirection.Output

                            .ExecuteNonQuery()

                            BrDecaPogolemi = Convert.ToInt32(.Parameters("@Pogolemi").Value)
                            BrDecaPomali = Convert.ToInt32(.Parameters("@Pomali").Value)
                        End With
                    End If

                    ' Vehicle documents (SpecForma "V") use the serial-number item procedure
                    ' when serial numbers are kept.
                    If (KojObrazec = TipObrazec.IspratnicaSoVrednost) OrElse (KojObrazec = TipObrazec.Faktura) Then
                        If TekParam.MatDokSoSerBr = "D" Then
                            If SpecForma = "V" Then ProcStavki = "sp_StavkiPoDok_Ser"
                        End If

                    End If

                    ' KomDok is reused for the items. Clearing the parameters removes the header's
                    ' @DajTezinaAmb and keys before the item keys are added.
                    .CommandText = ProcStavki
                    .Parameters.Clear()
                    .Parameters.Add(New SqlParameter("@Sifra_OE", Convert.ToInt16(SifOrgEd)))
                    .Parameters.Add(New SqlParameter("@Sifra_Dok", Convert.ToInt16(SifTipDok)))
                    .Parameters.Add(New SqlParameter("@Broj_Dok", Convert.ToInt32(BrDok)))

                    If Zbirna = DaNe.Ne Then
                        ' A document without a receiving unit passes DBNull for both receiving
                        ' parameters. Otherwise Sifra_Prim must fit in Int16.
                        If SifraPrim = "" Then
                            .Parameters.Add(New SqlParameter("@Sifra_Prim", System.DBNull.Value))
                            .Parameters.Add(New SqlParameter("@Imadodatna", System.DBNull.Value))
                        Else
                            .Parameters.Add(New SqlParameter("@Sifra_Prim", Convert.ToInt16(SifraPrim)))
                            .Parameters.Add(New SqlParameter("@Imadodatna", ImaDodatna))
                        End If
                        ' An empty DajDobav is sent as DBNull. Any other value is sent as given.
                        .Parameters.Add(New SqlParameter("@DajDobav", IIf(DajDobav = "", System.DBNull.Value, DajDobav)))
                    ElseIf StinfZbPoArti <> "" Then
                        .Parameters.Add(New SqlParameter("@ZbPoArt", StinfZbPoArti))
                    End If
                    ' The customer filter is sent only for invoice forms with a customer.
                    If FaktKalk = "F" AndAlso SifraKup <> "" Then .Parameters.Add(New SqlParameter("@Sifra_Kup", SifraKup))

                    If (KojObrazec = TipObrazec.IspratnicaSoVrednost) OrElse (KojObrazec = TipObrazec.Faktura) Then


                        ' GoTo PoIfot skips the block that adds @SpecFra = "S", so the command
                        ' never gets @SpecFra twice. It also switches the report's own item
                        ' procedure and the layout to the vehicle variant.
                        If SpecForma = "V" Then
                            .Parameters.Add(New SqlParameter("@SpecFra", "V"))
                            If TekParam.MatDokSoSerBr = "D" Then
                                .Parameters.Add(New SqlParameter("@KontrSer", IIf(KontrSerVozilo = "", System.DBNull.Value, KontrSerVozilo)))
                                .Parameters.Add(New SqlParameter("@Sifra_Art", IIf(SifArtVozilo = "", System.DBNull.Value, SifArtVozilo)))
                            End If
                            ProcStavkiRep = "sp_StavkiPoDok_V"
                            ' The vehicle layout replaces the invoice name, and the report's own
                            ' procedure becomes "sp_StavkiPoDok_V". KomDok itself still runs
                            ' ProcStavki for the items.
                            ImeIzv = "crFakturaVoz" + KodFirma
                            GoTo PoIfot
                        End If

                    End If

                    If (KojObrazec = TipObrazec.IspratnicaSoVrednost) OrElse (KojObrazec = TipObrazec.Faktura) Then

                        ' @SpecFra "S" is sent only for non-vehicle invoice forms and only when
                        ' PrefixForsSer is non-empty.
                        If TekParam.PrefixForsSer <> "" Then .Parameters.Add(New SqlParameter("@SpecFra", "S"))

                    End If

PoIfot:
                    ' For transfer types (Sifra_Za "3") ImaDodatna decides the allowed side.
                    ' "P" allows only the receiving forms and "D" only the issuing forms. The
                    ' check runs after the item command is built but before anything is
                    ' attached or started.
                    If SifraZaTip = "3" Then
                        If (KojObrazec = TipObrazec.Faktura) Or (KojObrazec = TipObrazec.IspratnicaBezVrednost) Or (KojObrazec = TipObrazec.IspratnicaSoVrednost) _
                         Or (KojObrazec = TipObrazec.Trebuvanje) Or (KojObrazec = TipObrazec.TrebuvanjeKolic) Then
                            If ImaDodatna = "P" Then
                                Msg.Por("SamoPriemKalk")

                                Exit Sub
                            End If
                        ElseIf KojObrazec = TipObrazec.Kalkulacija OrElse KojObrazec = TipObrazec.PList Or KojObrazec = TipObrazec.PLT Or KojObrazec = TipObrazec.Priemnica Then
                            If ImaDodatna = "D" Then
                                Msg.Por("SamoIspFakt")
                                Exit Sub
                            End If
                        End If

                    End If
                End With

                ' WhmDefLok "D" and the ZIK report code replace the invoice layout and fetch
                ' the excise rate for the document date, which is shown after the report is
                ' built.
                If KojObrazec = TipObrazec.Faktura AndAlso WhmDefLok = "D" Then
                    ' WhmDefLok comes from the org unit. The excise rate fetched here is displayed
                    ' with Izv.PrikAkciza after the report is built.
                    ImeIzv = "crFakturaYIMOR"
                    UnvMater.DajAkcizaStapka(DatumDok, AkcizaStapka)
                End If
                If KojObrazec = TipObrazec.Faktura AndAlso TekParam.FirmaRPT = "ZIK" Then
                    ImeIzv = "crFakturaZIK"
                    UnvMater.DajAkcizaStapka(DatumDok, AkcizaStapka)
                End If


                If (FaktKalk = "F") Then
                    Dim Ti_Do As String
                    If (SifraZaDok = "3") Then
                        Ti_Do = "PR"
                    ElseIf (TipPrik = "D") Then
                        Ti_Do = "IS"
                    ElseIf Smetka = DaNe.Nisto Then
                        Ti_Do = "SM"
                    Else
                        Ti_Do = "FA"
                    End If
                    ' OrgPotekla and OrgDolzna start empty for NajdiPodZaDok and are not used
                    ' afterwards in this method.
                    Dim OrgPotekla As String
                    Dim OrgDolzna As String
                    OrgPotekla = ""
                    OrgDolzna = ""
                    ' NajdiPodZaDok fills the header, footer, font, coordinate and logo
                    ' settings for the code Ti_Do. Ti_Do is chosen in this order: transfer
                    ' "PR" wins over delivery note "IS", which wins over receipt "SM"; "FA" is
                    ' the rest.
                    NajdiPodZaDok(Ti_Do, Convert.ToInt32(SifOrgEd), Convert.ToInt32(SifTipDok), PodZag1, PodZag2, PodZag3, PodZag4, PodZag5, PodZag6, PodZag7, PodZag8, _
                                  PodTekst1, PodTekst2, PodTekst3, TekstDolu1, TekstDolu2, TekstDolu3, Font1, Font2, Font3, Font4, Font5, Font6, Font7, Font8, _
                                  Koord1, Koord2, Koord3, LogoID, LogoOpcii, PodOpc1, PodOpc2, PodOpc3, PodOpc4, PodOpc5, PodBroj1, PodBroj2, TekstDolu4, _
                                  KoordKalk1, KoordKalk2, KoordKalk3, KoordKalk4, PrikPatnik, PrikBarkodKup, PodBroj3, PodBroj4, PodOpc6, Koord4, _
                                  TekstSpecForma, PodrFakt, OrgPotekla, OrgDolzna, FormatHartija, SifraKup)
                    ' A sort order from the document settings overrides the one from the
                    ' parameters. Grouping by article forces "S" and appends "_GRPGRP".
                    If PodrFakt <> "" Then Podredi = PodrFakt
                    If GrpGrpBy = GrupirajPo.PoArtkl Then
                        Podredi = "S"
                        ' For example, "crFaktura" becomes "crFaktura_GRPGRP". A layout chosen
                        ' later, such as the excise, form-type or style layouts, replaces the
                        ' whole name, suffix included.
                        ImeIzv = ImeIzv + "_GRPGRP"
                    End If


                    ' The barcode is shown only for customers listed exactly in
                    ' Komint_PrikBarkod, e.g. "120,455" with customer "455".
                    If KomintPrikBarkod.Trim <> "" AndAlso SifraKup.Trim <> "" Then
                        Dim mas() As String = KomintPrikBarkod.Split(","c)
                        Dim idk As Integer = Array.IndexOf(mas, SifraKup)
                        If idk >= 0 Then
                            PrikBarkodKup = "C"
                        End If
                    End If

                    ' FaktPrikSopst "4" appends the owner text to the first footer returned by the
                    ' settings.
                    If FaktPrikSopst = "4" Then TekstDolu1 = TekstDolu1 + Sopstvenik

                    If SifraPat.Trim <> "" Then
                        Dim Bp As New BazaPatnici
                        If Bp.Podigni(SifraPat, PodigniOpcii.Postoecki, Greska) Then

                            If TekParam.DaliAvic = "D" Then

                                If KojObrazec = TipObrazec.IspratnicaBezVrednost Then
                                    DopOpis2 = DopOpis2 + vbCrLf + "S." + SifraPat
                                End If
                            ElseIf KodFirma.Trim <> "YIMOR" AndAlso Convert.ToInt16(SifTipDok) <> 6 Then
                                If PrikPatnik = "D" Then
                                    DopOpis2 = DopOpis2 + vbCrLf + resOpisi.GetStrRob("fa-patnik") + SifraPat + " " + Bp.Ime
                                ElseIf PrikPatnik = "S" Then
                                    DopOpis2 = DopOpis2 + vbCrLf + resOpisi.GetStrRob("fa-patnik") + SifraPat
                                End If
                            End If
                        End If

                    End If

                    ' The transport code is taken from the delivery object first and falls
                    ' back to the customer's code only when the object gives none.
                    If KojaFirma = "VIND" OrElse (PrikKPod1 = "D" AndAlso (KojObrazec = TipObrazec.Faktura OrElse KojObrazec = TipObrazec.IspratnicaSoVrednost OrElse KojObrazec = TipObrazec.IspratnicaBezVrednost)) Then
                        If SifraKup <> "" Then
                            Dim Prevoz As String = ""

                            If SifraObj > 0 Then

                                Dim BO As New BazaKObj
                                ' The transport code is read from the customer's delivery object
                                ' first. BazaKObj.Podigni takes the object number as text.
                                If BO.Podigni(SifraKup, SifraObj.ToString, PodigniOpcii.Postoecki, Greska) Then Prevoz = Konv.ObjVoStr(BO.Sifra_KD1).Trim

                            End If

                            If Prevoz = "" Then
                                Dim BK As New BazaKomint
                                If BK.Podigni(SifraKup, PodigniOpcii.Postoecki, Greska) Then Prevoz = Konv.ObjVoStr(BK.KDrugo1)
                            End If

                            If Prevoz <> "" Then
                                Dim BKD As New BazaKDrugo1
                                If BKD.Podigni(Prevoz, PodigniOpcii.Postoecki, Greska) Then

                                    ' Only one KojaFirma value prefixes the transport line with a
                                    ' label. All other cases print just the code and name.
                                    If KojaFirma = "VIND" Then
                                        DopOpis2 = DopOpis2 & vbCrLf & resOpisi.GetStrRob("fa-prevoz") & Prevoz & "  " & BKD.Ime.Trim
                                    Else
                                        DopOpis2 = DopOpis2 & vbCrLf & Prevoz & "  " & BKD.Ime.Trim
                                    End If
                                End If
                            End If

                        End If

                    End If


                    ' DatumPromTekst gets the entry date and time for SWS and CERM in HR, and
                    ' the document date otherwise.
                    If KodFirma.Trim <> "CALNOREL" AndAlso ImeIzv <> "crFakturaJKOS" AndAlso ImeIzv <> "crFakturBezVredJKOS" _
                       AndAlso KodFirma <> "DAL" AndAlso KodFirma <> "DAAL" AndAlso TekParam.DaliAvic <> "D" Then
                        ' For SWS and one report code in HR, the change text uses the entry date
                        ' and time. All other cases use the document date in dd/MM/yyyy form.
                        If KodFirma = "SWS" OrElse (TekParam.FirmaRPT = "CERM" AndAlso TekParam.Drzava = "HR") Then
                            DatumPromTekst = DatumPromTekst + resOpisi.GetStrRob("fa-dat_vreme_prom") + DatumVnes
                        Else
                            DatumPromTekst = DatumPromTekst + resOpisi.GetStrRob("fa-dat_prom") + Convert.ToString(Format(DatumDok, "dd/MM/yyyy")).Trim
                        End If
                    End If

                    ' The delivery-place line is left out for CALNOREL, SWS and DaliAvic, which
                    ' print it elsewhere or not at all.
                    If KodFirma <> "CALNOREL" AndAlso KodFirma <> "SWS" AndAlso TekParam.DaliAvic <> "D" Then
                        DatumPromTekst = DatumPromTekst + vbCrLf + resOpisi.GetStrRob("mesto-ispor") + MestoIspor

                    End If

                    DatumPromTekst = DatumPromTekst + DatumIsporTekst

                    ' The identification number is appended even when empty, which only adds a
                    ' blank line that the Trim before Izv.Fakt removes at the edges.
                    If KodFirma.Trim = "CALNOREL" OrElse KojObrazec = TipObrazec.IspratnicaBezVrednost Then
                        DopOpis2 = DopOpis2 + vbCrLf + IdentifBr

                    ElseIf KodFirma = "DAL" Then
                        DopOpis2 = DopOpis2 + vbCrLf + IdentifBr
                    End If
                    ' The plain company layout is chosen only when every condition holds: an
                    ' issuing document, Rabati3 not "3", not service-only, Faktura, and no org
                    ' unit suffix.
                    If KodFirma.Trim = "ALMA" Then
                        If SifraZaDok = "1" Then
                            If Rabati3 <> "3" Then
                                If Usluzna <> "D" Then
                                    If KojObrazec = TipObrazec.Faktura Then
                                        If CijaFaktOrgEd = "" Then
                                            ImeIzv = "crFakturaAlma"
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If

                    ' The carrier line is added only when the trimmed code-and-name text is
                    ' non-empty.
                    If Prevoznik.Trim <> "" Then
                        DopOpis1 = DopOpis1 + vbCrLf + resOpisi.GetStrRob("fa-prevoz") + Prevoznik
                    End If

                    ' The operator line is added for WELD or when PrikDopOpis contains "O", and
                    ' only with a non-empty operator.
                    If (KodFirma.Trim = "WELD" OrElse PrikDopOpis.IndexOf("O") > -1) AndAlso Operater.Trim <> "" Then
                        DopOpis1 = DopOpis1 + vbCrLf + resOpisi.GetStrRob("fa-izrab") + Operater
                    End If

                Else
                    Dim NajdenTipDok As String
                    NajdenTipDok = ""
                    Dim Ti_Do As String
                    ' Calculation-side settings codes: PList "LI", PLT "PT", receipts and
                    ' requisitions "TR", and everything else, including Kalkulacija and
                    ' PriemnicaKolic, "KA".
                    If KojObrazec = TipObrazec.PList Then
                        Ti_Do = "LI"
                    ElseIf KojObrazec = TipObrazec.PLT Then
                        Ti_Do = "PT"

                    Else
                        Select Case KojObrazec
                            Case TipObrazec.Priemnica, TipObrazec.Trebuvanje, TipObrazec.TrebuvanjeKolic
                                Ti_Do = "TR"
                            Case Else
                                Ti_Do = "KA"
                        End Select
                    End If
                    Dim OrgPotekla As String
                    OrgPotekla = ""
                    NajdiPodZaDok(Ti_Do, Convert.ToInt32(SifOrgEd), Convert.ToInt32(SifTipDok), PodZag1, PodZag2, PodZag3, PodZag4, PodZag5, PodZag6, PodZag7, PodZag8, _
                                  PodTekst1, PodTekst2, PodTekst3, TekstDolu1, TekstDolu2, TekstDolu3, Font1, Font2, Font3, Font4, Font5, Font6, Font7, Font8, _
                                  Koord1, Koord2, Koord3, LogoID, LogoOpcii, PodOpc1, PodOpc2, PodOpc3, PodOpc4, PodOpc5, PodBroj1, PodBroj2, TekstDolu4, _
                                  KoordKalk1, KoordKalk2, KoordKalk3, KoordKalk4, PrikPatnik, PrikBarkodKup, PodBroj3, PodBroj4, PodOpc6, Koord4, _
                                  TekstSpecForma, PodrFakt, OrgPotekla, NajdenTipDok, FormatHartija, SifraKup)
                    ' In this branch the slot that returns OrgDolzna on the invoice side
                    ' returns the document type the settings were found for. Footer texts are
                    ' kept only when that type equals Ti_Do, so footers meant for another type
                    ' are blanked.
                    If NajdenTipDok <> Ti_Do Then
                        TekstDolu1 = ""
                        TekstDolu2 = ""
                        TekstDolu3 = ""
                        TekstDolu4 = ""
                    End If
                    ' For one KojaFirma value, PLT transfers use a landscape "crPLTk" layout,
                    ' replacing every earlier choice.
                    If KojaFirma = "ANI" Then
                        If SifraZa = "3" Then
                            If KojObrazec = TipObrazec.PLT Then
                                ImeIzv = "crPLTk"
                                Orientacija = "L"
                            End If
                        End If
                    End If

                End If

                If KojObrazec = TipObrazec.Faktura AndAlso KojaSmetka.Trim <> "" Then
                    Rdr.Close()
                End If


                ' PriemVlIzl "D" goes to Izv.Kalk only for receipts whose VlIzl is "V" and when
                ' KonfPriemV is "D".
                If KojObrazec = TipObrazec.Priemnica AndAlso VlIzl = "V" AndAlso KonfPriemV = "D" Then
                    PriemVlIzl = "D"
                End If


                If KojObrazec = TipObrazec.Priemnica OrElse KojObrazec = TipObrazec.Trebuvanje OrElse KojObrazec = TipObrazec.TrebuvanjeKolic Then
                    If Kalo = "D" Then
                        ' With Kalo "D" the margin slot carries the type's form marking instead of
                        ' the header's Marza.
                        Marza = OznObrazec
                    End If
                End If

                ' FormaFakt "D" gives one company a dedicated layout and everyone else
                ' "crFaktura8". "K" appends the company code to "crFakturaKBr". These replace the
                ' earlier invoice names, vehicle and excise ones included.
                If KodFirma = "EST" AndAlso (KojObrazec = TipObrazec.Faktura OrElse KojObrazec = TipObrazec.IspratnicaSoVrednost) AndAlso FormaFakt = "D" Then
                    ImeIzv = "crFakturaEST"

                ElseIf KojObrazec = TipObrazec.Faktura OrElse KojObrazec = TipObrazec.IspratnicaSoVrednost Then
                    If FormaFakt = "D" Then
                        ImeIzv = "crFaktura8"

                    ElseIf FormaFakt = "K" Then
                        ImeIzv = "crFakturaKBr" + KodFirma

                    ElseIf KodFirma = "VIVA" Then
                        Marza = Obrazec
                    End If
                End If

                ' For PP, KasaPoDDV is reused to carry the excise rate, or zero for documents
                ' flagged Dev.
                If KodFirma = "PP" Then
                    If DevDok = "D" Then
                        KasaPoDDV = Konv.ObjVoDec(0)
                    Else
                        UnvMater.DajAkcizaStapka(DatumDok, KasaPoDDV)

                    End If
                End If

                ' The negated group is true only when LokalTipDok and SifTipDok are both
                ' non-empty and the form is IspratnicaBezVrednost. Opis is therefore added for
                ' receipts and requisitions, and for such local delivery notes.
                If KojObrazec = TipObrazec.Priemnica OrElse KojObrazec = TipObrazec.Trebuvanje OrElse KojObrazec = TipObrazec.TrebuvanjeKolic OrElse Not _
                   (LokalTipDok.Trim = "" OrElse SifTipDok.Trim = "" OrElse KojObrazec <> TipObrazec.IspratnicaBezVrednost) Then
                    TekstLevo = TekstLevo + vbCrLf + Opis
                End If

                ' Calculation forms append the order number and production lines directly;
                ' both already start with a line break.
                If FaktKalk = "K" Then TekstDesno = TekstDesno + BrojNarTekst + IzrabNar

                If TekParam.DaliAvic = "D" Then TekstDesno = TekstDesno + vbCrLf + " "

                If SifraMas <> "" Then
                    TekstDesno = TekstDesno + vbCrLf + resOpisi.GetStrRob("masina") + ": " + SifraMas
                End If

                ' The style layouts are assigned after all other choices, so they override
                ' every name picked above.
                If PoStilovi = DaNe.Da Then
                    If KojObrazec = TipObrazec.Faktura OrElse KojObrazec = TipObrazec.IspratnicaSoVrednost Then
                        ImeIzv = "crFakturaStil"
                    ElseIf KojObrazec = TipObrazec.IspratnicaBezVrednost Then
                        ImeIzv = "crFakturBezVredStil"
                    End If
                End If


                ' The textil code rebuilds the right block and DopOpis2 from scratch. It also
                ' prints in landscape and derives RabatTekst from SpecForma.
                If KodFirma = "textil" AndAlso KojObrazec = TipObrazec.Faktura Then
                    Orientacija = "L"
                    If SifraPat.Trim <> "" Then
                        Dim BP As New BazaPatnici
                        If BP.Podigni(SifraPat, PodigniOpcii.Postoecki, Greska) Then
                            TekstDesno = "Referent: " + BP.Ime
                        End If
                    Else
                        TekstDesno = ""
                    End If

                    DopOpis2 = ""

                    ' For example, a document dated 05/03/2024 delivered to "City" gives the
                    ' invoice-date line "05/03/2024 City". The due-date and change-date lines
                    ' follow, with the order reference on the same line.
                    DopOpis2 = DopOpis2 + vbCrLf + "Datum faktura: " + DatumDokTekst + " " + OSMesto

                    DopOpis2 = DopOpis2 + vbCrLf + "Datum valuta: " + DatumDosp
                    DopOpis2 = DopOpis2 + vbCrLf + "Datum na izvr{en promet: " + DatumDokTekst + " "
                    If BrojNarTekst.Trim <> "" Then
                        DopOpis2 = DopOpis2 + "Spored nara~ka: " + BrojNar
                    End If
                    If SpecForma <> "" Then
                        ' Substring(1) drops the first character, e.g. "R5" becomes "5". A
                        ' one-character value gives "".
                        RabatTekst = SpecForma.Substring(1)
                    End If
                End If


                ' Trim removes the leading line breaks left by the appends, so the blocks do
                ' not start with an empty line.
                Izv = New IzvPreglMater(ImeIzv, ProcStavkiRep, Naslov, TekstLevo.Trim, TekstDesno.Trim)
                ' The output target and copy count come straight from the caller. Orientation can
                ' still be overridden for two layouts under one report code.
                Izv.KolkuKopii = BrojNaKopii
                Izv.Text = Naslov
                Izv.OutPutNa = EkranPrinter
                Izv.Orientacija = Orientacija
                If LokalTipDok.Trim <> "" AndAlso SifTipDok.Trim <> "" Then
                    ' A code matches only when no further digit follows it. Example: LokalTipDok "IB12PR7"
                    ' with SifTipDok "12" on a delivery note without values routes printing to
                    ' LokalPrn. CenaNaslov1 is reused here to carry the org unit code and
                    ' name.
                    If (SodrziTipDok(LokalTipDok, "IB" + SifTipDok) AndAlso KojObrazec = TipObrazec.IspratnicaBezVrednost) OrElse (SodrziTipDok(LokalTipDok, "PR" + SifTipDok) AndAlso KojObrazec = TipObrazec.Priemnica) Then
                        IzvPreglOpst.sLokalPrn = LokalPrn
                        ' IzvPreglOpst.sLokalPrn is shared. It is reset after Startuvaj, so only
                        ' this report uses the local printer.
                        CenaNaslov1 = SifOrgEd + "  " + Trim(ImeOrgEd)

                    End If
                End If


                ' The paper format from the document settings takes precedence. The configured
                ' custom printer is applied only together with it.
                If FormatHartija <> "" Then
                    Izv.PaperFormat = FormatHartija

                    If CustomPrnKonf <> "" Then Izv.CustomPrn = CustomPrnKonf
                End If

                ' Receipts and requisitions without a paper format from the settings use the
                ' printer and paper size from the local configuration.
                If KojObrazec = TipObrazec.Trebuvanje OrElse KojObrazec = TipObrazec.Priemnica OrElse KojObrazec = TipObrazec.TrebuvanjeKolic Then

                    If FormatHartija = "" Then

                        Dim CustomPrn As String = Konv.ObjVoStr(Zemi.ZemiKonfig("CustomPrinter"))
                        Dim CustomPaperSize As String = Konv.ObjVoStr(Zemi.ZemiKonfig("CustomPaperSize"))

                        Izv.CustomPrn = CustomPrn
                        Izv.PaperFormat = CustomPaperSize

                    End If

                End If

                ' These two receipt layouts under one report code always print A5 landscape,
                ' overriding both the settings and the local paper size.
                If TekParam.FirmaRPT = "ZIK" AndAlso ImeIzv = "crPriemTreb" Then
                    Izv.PaperFormat = "A5"
                    Izv.Orientacija = "L"
                End If
                If TekParam.FirmaRPT = "ZIK" AndAlso ImeIzv = "crPriemTrebZem" Then
                    Izv.PaperFormat = "A5"
                    Izv.Orientacija = "L"
                End If
                ' For one KojaFirma value, delivery notes without values always use the configured
                ' custom printer, even without a paper format.
                If KojaFirma = "PODR" AndAlso KojObrazec = TipObrazec.IspratnicaBezVrednost Then
                    Izv.CustomPrn = CustomPrnKonf
                End If
                If KojObrazec = TipObrazec.Faktura Or KojObrazec = TipObrazec.IspratnicaBezVrednost Or KojObrazec = TipObrazec.IspratnicaSoVrednost Then

                    ' KomDok now holds the item procedure and parameters. The report receives the
                    ' command, not its rows.
                    Izv.PostTekRep(KomDok)


                    Dim ajZnao As SqlCommand
                    ' ajZnao is another name for KomLogo. The settings must have run before this
                    ' point because the query text embeds the LogoID they returned.
                    ajZnao = KomLogo
                    With ajZnao
                        .Connection = modPrv.cn
                        .CommandTimeout = 50
                        ' The logo row is selected by the LogoID returned with the document
                        ' settings.
                        .CommandText = "Select Picture, PrikPakuv, PrikKomint, AltSifArt, AltImeArt, DecKolic, DecCena," + _
                                        " Kasa, IznSoBukvi, PrikSubPoTarifi, MemoGore, MemoDolu, PresmPak, PrikNeispArt," + _
                                        " PrikKontrBr, PrikVremePec, PrikTezina from Logo where LogoID=" + CStr(LogoID)
                    End With



                    ' The logo subreport is attached for every invoice-family form, even when
                    ' LogoID stayed zero.
                    Izv.PostSubReport(KomLogo, "Logo")
                    ' DokrID is zeroed only when undelivered items are not shown; the
                    ' undelivered subreport below uses it as its key.
                    If PrikNeispor <> "D" Then
                        DokrID = 0

                    End If

                    If PrikNeispor = "D" Then
                        ' aj1SubRep and aj1 refer to the same command. Only the @DokrID key is
                        ' sent.
                        Dim aj1SubRep As New SqlCommand
                        Dim aj1 As SqlCommand
                        aj1 = aj1SubRep

                        With aj1
                            .Connection = modPrv.cn
                            .CommandTimeout = TekOpc.TimeOutGolem
                            .CommandType = CommandType.StoredProcedure
                            .Parameters.Clear()
                            .CommandText = "sp_NeisporArt_PoDokrID"
                            .Parameters.Add(New SqlParameter("@DokrID", DokrID))
                        End With
                        Izv.PostSubReport(aj1SubRep, "sp_NeisporArt_PoDokrID")
                    End If

                    Dim PomPoDaliPrik As String
                    PomPoDaliPrik = TekParam.ZemiStr("PrikNerealizArt")
                    ' PrikNerealizArt "D" attaches the unrealized-items subreport with the keys as
                    ' text. Izv.PrikNeralizArt is called only when this subreport is attached.
                    If PomPoDaliPrik = "D" Then
                        Dim aj2SubRep As New SqlCommand
                        Dim aj2 As SqlCommand
                        aj2 = aj2SubRep
                        With aj2
                            .Connection = modPrv.cn
                            .CommandType = CommandType.StoredProcedure
                            .CommandText = "sp_NerealizArtikliFakt"
                            .Parameters.Clear()
                            .Parameters.Add(New SqlParameter("@Sifra_OE", SifOrgEd))
                            .Parameters.Add(New SqlParameter("@Sifra_Dok", SifTipDok))
                            .Parameters.Add(New SqlParameter("@Broj_Dok", BrDok))
                        End With
                        Izv.PostSubReport(aj2SubRep, "sp_NerealizArtikliFakt")
                        ' Transfers show unrealized items and all other documents hide them.
                        If SifraZaDok = "3" Then
                            Izv.PrikNeralizArt("D")
                        Else
                            Izv.PrikNeralizArt("N")
                        End If
                    End If

                    ' IzlezPriPrazen is set before attaching the packaging subreport, and
                    ' PraznaTabela is read right after it.
                    If KodFirma = "PP" OrElse KodFirma = "PIVV" OrElse KodFirma = "PIVO" _
                    OrElse PrikAmbal = "D" Then

                        ' The packaging subreport first forces Razdrobi to "N". It turns back
                        ' to "D" only when that subreport comes back empty, so any value set
                        ' by the flags earlier is overridden whenever this block runs.
                        Razdrobi = "N"
                        Izv.IzlezPriPrazen = True

                        Dim ajSubRep As New SqlCommand
                        Dim aj1 As SqlCommand
                        aj1 = ajSubRep

                        With aj1
                            .Connection = modPrv.cn
                            .CommandTimeout = TekOpc.TimeOutGolem
                            .CommandType = CommandType.StoredProcedure
                            .CommandText = "sp_AmbalazaPoDok"
                            .Parameters.Clear()
                            .Parameters.Add(New SqlParameter("@Sifra_OE", Convert.ToInt16(SifOrgEd)))
                            .Parameters.Add(New SqlParameter("@Sifra_Dok", Convert.ToInt16(SifTipDok)))
                            .Parameters.Add(New SqlParameter("@Broj_Dok", Convert.ToInt32(BrDok)))
                            ' The optional packaging flag is sent only when configured. For one
                            ' company, collective types also pass @DaliZbDok "D".
                            If AmbalPoDok <> "" Then .Parameters.Add(New SqlParameter("@DaliAmbOdDok", AmbalPoDok))
                            If KodFirma = "CALNOREL" Then
                                If BTipDok.Dali_Accru = "D" Then
                                    .Parameters.Add(New SqlParameter("@DaliZbDok", "D"))
                                End If
                            End If
                        End With
                        Izv.PostSubReport(ajSubRep, "sp_AmbalazaPoDok")

                        ' For example, a document with no packaging rows ends with Razdrobi "D",
                        ' and one with packaging rows keeps "N" unless the serial-number check
                        ' below finds its table empty.
                        If Izv.PraznaTabela = True Then Razdrobi = "D"

                    End If


                    If TekParam.MatDokSoSerBr = "D" Then
                        Dim ajSubRep As New SqlCommand
                        Dim aj1 As SqlCommand
                        aj1 = ajSubRep

                        With aj1
                            .Connection = modPrv.cn
                            .CommandTimeout = TekOpc.TimeOutGolem
                            .CommandType = CommandType.StoredProcedure
                            .CommandText = "sp_PodigniMagStavrKatSerKlas"
                            .Parameters.Clear()
                            .Parameters.Add(New SqlParameter("@Sifra_OE", Convert.ToInt16(SifOrgEd)))
                            .Parameters.Add(New SqlParameter("@Sifra_Dok", Convert.ToInt16(SifTipDok)))
                            .Parameters.Add(New SqlParameter("@Broj_Dok", Convert.ToInt32(BrDok)))
                        End With
                        Izv.PostSubReport(ajSubRep, "sp_PodigniMagStavrKatSerKlas")

                        ' This runs after the packaging check. An empty serial-number table
                        ' sets Razdrobi to "D" even when packaging had rows.
                        If Izv.ProveriPraznaTabela("sp_PodigniMagStavrKatSerKlas") = True Then Razdrobi = "D"
                    End If

                    ' Vehicle data is attached only for vehicle documents on invoice forms. The
                    ' lookup key is the alternative number, or DBNull when it is empty.
                    If VozDokrAltBr = "D" AndAlso SpecForma = "V" Then
                        If KojObrazec = TipObrazec.IspratnicaSoVrednost OrElse KojObrazec = TipObrazec.Faktura Then
                            Dim ajSubRep As New SqlCommand
                            Dim aj1 As SqlCommand
                            aj1 = ajSubRep
                            With aj1
                                .Connection = modPrv.cn
                                .CommandTimeout = TekOpc.TimeOutGolem
                                .CommandType = CommandType.StoredProcedure
                                .CommandText = "sp_PodigniPodatVozilo"
                                .Parameters.Clear()
                                .Parameters.Add(New SqlParameter("@Sifra_Art", IIf(AltBrojDok.Trim = "", System.DBNull.Value, AltBrojDok.Trim)))
                            End With
                            Izv.PostSubReport(ajSubRep, "sp_PodigniPodatVozilo")
                        End If
                    End If

                    ' For one company, Marza "N" is passed when the caller does not request the
                    ' customer block.
                    If KodFirma = "ALMA" AndAlso DaliPecKomint = DaNe.Ne Then
                        Marza = "N"
                    End If

                    ' Izv.Fakt must come after the subreports above, because Razdrobi and the
                    ' empty-table results are only final once they have been attached.
                    Izv.Fakt(BrojDokTekst.Trim, Marza.Trim, Iznos, IsporNa.Trim, Podredi, Kasa, TipPrik, KojObrazec, PodZag1, PodZag2, PodZag3, PodZag4, PodZag5, PodZag6, _
                     PodZag7, PodZag8, TekstPosle, PodTekst2, PodTekst3, TekstDolu1, TekstDolu2, TekstDolu3, KasaPoDDV, IznosSoBukvi, DatumPromTekst, TekstDolu4, _
                     DopOpis1.Trim, DopOpis2.Trim, FaktOpc1, TekstPred, Razdrobi, PrikBarkodKup, OpisIspr)
                    Izv.FormatFaktLogo(Font1, Font2, Font3, Font4, Font5, Font6, Font7, Font8, Koord1, Koord2, Koord3, LogoOpcii, _
                                       KoordKalk1, KoordKalk2, KoordKalk3, KoordKalk4, FaktOpc1, PodBroj3, PodBroj4, Koord4)

                    If KojObrazec = TipObrazec.IspratnicaSoVrednost OrElse KojObrazec = TipObrazec.Faktura Then
                        If KodFirma = "QUALEREX" Then
                            ' Only the QUALEREX code passes the sort order through
                            ' Izv.Podreduvanje after the layout is formatted.
                            Izv.Podreduvanje(Podredi)

                        End If
                    End If


                    ' The balance text is used only when both settings are on, and only for
                    ' invoices and delivery notes with values. The @Kto parameter is DBNull
                    ' when Fakt_Konto is empty.
                    If LogoSpecForma = "D" AndAlso PrikSaldoKup = "D" Then
                        If KojObrazec = TipObrazec.Faktura OrElse KojObrazec = TipObrazec.IspratnicaSoVrednost Then
                            Dim KontoFakt As String = TekParam.ZemiStr("Fakt_Konto").Trim
                            Dim SaldoKupBar As Decimal
                            Dim SaldoKupDosp As Decimal

                            Dim ajSubRep As New SqlCommand
                            Dim aj1 As SqlCommand
                            aj1 = ajSubRep

                            With aj1
                                .Connection = modPrv.cn
                                .CommandType = CommandType.StoredProcedure
                                .CommandText = "sp_SaldoKom"
                                .Parameters.Clear()
                                ' The balance is requested for SifraKup as read from the header.
                                ' The account is limited by Fakt_Konto only when that setting is
                                ' non-empty.
                                .Parameters.Add(New SqlParameter("@Sifra_Kup", SifraKup))
                                .Parameters.Add(New SqlParameter("@Kto", IIf(KontoFakt = "", System.DBNull.Value, KontoFakt)))
                                .Parameters.Add(New SqlParameter("@Saldo", SqlDbType.Decimal))
                                .Parameters("@Saldo").Direction = Data.ParameterDirection.Output
                                .Parameters("@Saldo").Scale = 2
                                .Parameters("@Saldo").Value = 0

                                .Parameters.Add(New SqlParameter("@SaldoDosp", SqlDbType.Decimal))
                                .Parameters("@SaldoDosp").Direction = Data.ParameterDirection.Output
                                .Parameters("@SaldoDosp").Scale = 2
                                .Parameters("@SaldoDosp").Value = 0
                                .ExecuteNonQuery()

                                ' Konv.ObjVoDec turns the output values into Decimals. The overdue
                                ' balance is then clamped at zero.
                                SaldoKupBar = Konv.ObjVoDec(.Parameters("@Saldo").Value)
                                SaldoKupDosp = Konv.ObjVoDec(.Parameters("@SaldoDosp").Value)

                                ' A negative overdue balance is shown as zero; the plain
                                ' balance keeps its sign.
                                If SaldoKupDosp < 0 Then SaldoKupDosp = 0

                            End With
                            ' "*s" is replaced before "*ds". "*ds" does not contain "*s", so
                            ' the order does not change the result. Example: a balance of
                            ' 1234.5 prints as 1,234.50 with the current culture's separators.
                            TekstSpecForma = Replace(TekstSpecForma, "*s", Format(SaldoKupBar, "###,###0.00"), 1, -1)
                            TekstSpecForma = Replace(TekstSpecForma, "*ds", Format(SaldoKupDosp, "###,###0.00"), 1, -1)
                            ' The first argument is the literal "D" rather than SpecForma, so the
                            ' balance text is applied whatever the document's own form flag is.
                            Izv.SpecFormaTekst("D", TekstSpecForma)

                            ' GoTo PoIfPoa skips the generic SpecFormaTekst call and the
                            ' grouping or Prikazi step, but still reaches the packaging weight
                            ' output.
                            GoTo PoIfPoa
                        End If
                    End If

                    ' These codes, and any configuration with LogoSpecForma "D", take the
                    ' SpecFormaTekst path for all three invoice-family forms and skip the grouping
                    ' step.
                    If KodFirma = "CALNOREL" OrElse KodFirma = "DEL" OrElse KodFirma = "SWM" OrElse KodFirma = "SWM2" OrElse KodFirma = "SAM" OrElse LogoSpecForma = "D" OrElse KodFirma = "ADRJ" Then
                        If KojObrazec = TipObrazec.Faktura OrElse KojObrazec = TipObrazec.IspratnicaSoVrednost OrElse KojObrazec = TipObrazec.IspratnicaBezVrednost Then
                            Izv.SpecFormaTekst(SpecForma, TekstSpecForma)
                            GoTo PoIfPoa
                        End If
                    End If
                    If KodFirma = "ROV" Then
                        ' ROV always calls Prikazi("D") and never passes a grouping.
                        Izv.Prikazi("D")
                    Else
                        ' The grouping is passed only when some grouping is selected. ROV
                        ' always uses Prikazi instead.
                        If GrpGrpBy <> GrupirajPo.PoNisto Then Izv.GrpBy(GrpPo)
                    End If

' PoIfPoa is reached by both jumps and by falling through, so the packaging weight is passed in
' every invoice-family case when DajTezAmb is "D".
PoIfPoa:
                    ' KolicAmb and TezinaAmb stay zero for collective documents, because both
                    ' reads above are limited to non-collective ones.
                    If DajTezAmb = "D" Then Izv.Ambalaza(KolicAmb, TezinaAmb)

                Else


                    ' With the Fiori mask set, the report gets the org unit for its place heading
                    ' before the items command is attached.
                    If TekParam.PosebniMaski = PosebniMaskiMozni.Fiori Then
                        Izv.OrgEdMestoNaslov = SifOrgEd
                    End If

                    Izv.PostTekRep(KomDok)


                    ' The calculation-side packaging subreport runs only for these company,
                    ' local and report code combinations.
                    If ((KojObrazec = TipObrazec.Kalkulacija OrElse KojObrazec = TipObrazec.PList) AndAlso KojaFirma = "PIVO") _
                        OrElse _
                        ((KojObrazec = TipObrazec.Priemnica OrElse KojObrazec = TipObrazec.Trebuvanje OrElse KojObrazec = TipObrazec.TrebuvanjeKolic) _
                         AndAlso KojLokal = "AMBAL") OrElse _
                        ((KojObrazec = TipObrazec.PLT AndAlso TekParam.FirmaRPT = "BTP") OrElse (KojObrazec = TipObrazec.Kalkulacija AndAlso TekParam.FirmaRPT = "EUROD")) Then

                        ' PrenDanok is set to "D" before the subreport is attached, which
                        ' overrides the transfer setting chosen from Prenosnica_PrenDanok.
                        PrenDanok = "D"
                        Izv.IzlezPriPrazen = True

                        Dim ajSubRep As New SqlCommand
                        Dim aj1 As SqlCommand
                        aj1 = ajSubRep

                        With aj1
                            .Connection = modPrv.cn
                            .CommandTimeout = TekOpc.TimeOutGolem
                            .CommandType = CommandType.StoredProcedure
                            .CommandText = "sp_AmbalazaPoDok"
                            .Parameters.Clear()

                            .Parameters.Add(New SqlParameter("@Sifra_OE", Convert.ToInt16(SifOrgEd)))
                            .Parameters.Add(New SqlParameter("@Sifra_Dok", Convert.ToInt16(SifTipDok)))
                            .Parameters.Add(New SqlParameter("@Broj_Dok", Convert.ToInt32(BrDok)))
                            If AmbalPoDok <> "" Then .Parameters.Add(New SqlParameter("@DaliAmbOdDok", AmbalPoDok))

                        End With
                        Izv.PostSubReport(ajSubRep, "sp_AmbalazaPoDok")
                        ' PrenDanok stays "D" only when the packaging subreport has rows. For
                        ' PList this block also forces TipPrik to "N".
                        If Izv.PraznaTabela = True Then PrenDanok = "N"
                        ' PList always gets TipPrik "N" in this block, whatever the packaging
                        ' result.
                        If KojObrazec = TipObrazec.PList Then TipPrik = "N"
                    End If


                    ' For PLT only, the serial-number subreport is attached and its emptiness
                    ' decides TipPrik.
                    If (KojObrazec = TipObrazec.PLT) Then
                        Dim ajSubRep As New SqlCommand
                        Dim aj1 As SqlCommand
                        aj1 = ajSubRep

                        With aj1
                            .Connection = modPrv.cn
                            .CommandTimeout = TekOpc.TimeOutGolem
                            .CommandType = CommandType.StoredProcedure
                            .CommandText = "sp_PodigniMagStavrKatSerKlas"
                            .Parameters.Clear()
                            .Parameters.Add(New SqlParameter("@Sifra_OE", Convert.ToInt16(SifOrgEd)))
                            .Parameters.Add(New SqlParameter("@Sifra_Dok", Convert.ToInt16(SifTipDok)))
                            .Parameters.Add(New SqlParameter("@Broj_Dok", Convert.ToInt32(BrDok)))

                        End With
                        Izv.PostSubReport(ajSubRep, "sp_PodigniMagStavrKatSerKlas")
                        ' An empty serial-number table for PLT switches TipPrik to "D" before
                        ' Izv.Kalk receives it.
                        If Izv.ProveriPraznaTabela("sp_PodigniMagStavrKatSerKlas") = True Then TipPrik = "D"
                    End If


                    ' Izv.Kalk receives PrenDanok and TipPrik after both subreports above have
                    ' adjusted them.
                    Izv.Kalk(BrojDokTekst.Trim, Marza.Trim, Iznos, AltKolicDali, Podredi, Kasa, TipPrik, KojObrazec, TekstPosle, KasaPoDDV, CenaNaslov1, Cena1SoDanok, CenaNaslov2, Cena2SoDanok, PrenDanok, Nabavni, PriemVlIzl, TrebCenaSoDanok, KalkOpc1, KalkOpc2)
                    ' Footer texts reach the calculation report through this call. They were
                    ' blanked above when the settings belonged to another type.
                    Izv.TekstoviDolu(TekstDolu1, TekstDolu2, TekstDolu3, TekstDolu4)
                    Izv.FormatKalkLogo(KoordKalk1, KoordKalk2, KoordKalk3, KoordKalk4)
                    ' PList passes its tax-base setting. Receipts and requisitions with a local
                    ' layout pass TekstPred, and those without one pass the form marking when
                    ' OznObrVoDok is "D".
                    If KojObrazec = TipObrazec.PList Then
                        Izv.PrikPOsnPren(PListPOsnPren)
                    Else
                        If (KojObrazec = TipObrazec.Trebuvanje) OrElse (KojObrazec = TipObrazec.Priemnica) OrElse (KojObrazec = TipObrazec.TrebuvanjeKolic) Then
                            If KojLokal <> "" Then
                                Izv.TekstPred(TekstPred)
                            Else
                                If KojObrazec = TipObrazec.Trebuvanje OrElse KojObrazec = TipObrazec.Priemnica OrElse KojObrazec = TipObrazec.TrebuvanjeKolic Then
                                    If OznObrVoDok = "D" Then Izv.OznObr(OznObrazec)
                                End If
                            End If
                        End If
                    End If
                End If

                If KojObrazec = TipObrazec.Trebuvanje AndAlso KojaFirma = "GradSnez" Then
                    ' The children counts are shown only for the same form and KojaFirma value
                    ' that ran the query, so they are never passed unset.
                    Izv.Deca(BrDecaPogolemi, BrDecaPomali)
                End If


                ' Both excise displays use the rate fetched in the layout blocks above. The PP
                ' path instead carries its rate in KasaPoDDV.
                If KojObrazec = TipObrazec.Faktura AndAlso WhmDefLok = "D" Then
                    Izv.PrikAkciza(AkcizaStapka)
                End If

                If KojObrazec = TipObrazec.Faktura AndAlso TekParam.FirmaRPT = "ZIK" Then
                    Izv.PrikAkcizaZIK(AkcizaStapka)
                End If

                If ImeIzv = "crFaktura3_YIMOR" OrElse (ImeIzv = "crFakturBezKolic" AndAlso KodFirma = "YIMOR") Then
                    ' The customer's city text and code are passed only to these two layouts of
                    ' one company.
                    Izv.PrikPodatKomint(Mesto.Trim, SifraKup.Trim)
                End If

                If KodFirma = "textil" AndAlso KojObrazec = TipObrazec.Faktura Then
                    ' RabatTekst stays "" when SpecForma is empty, and then an empty text is
                    ' passed.
                    Izv.RabTextil(RabatTekst.Trim)
                End If

                ' The distribution subreport is keyed by DokrID from the header.
                If ImeIzv = "crPriemTrebZem" Then

                    Dim aj99SubRep As New SqlCommand
                    Dim aj99 As SqlCommand
                    aj99 = aj99SubRep

                    With aj99
                        .Connection = modPrv.cn
                        .CommandTimeout = TekOpc.TimeOutStd
                        .CommandType = CommandType.StoredProcedure
                        .CommandText = "sp_PodigniDokRaspr"
                        .Parameters.Clear()

                        .Parameters.Add(New SqlParameter("@DokrID", DokrID))
                    End With
                    Izv.PostSubReport(aj99SubRep, "sp_PodigniDokRaspr")
                End If
                ' Startuvaj runs after all subreports and texts are attached. For output other
                ' than "E" or "G" the method ends after it.
                Izv.Startuvaj()
                ' sLokalPrn is shared state. It is reset right after Startuvaj so that the
                ' next report does not go to the local printer chosen here.
                IzvPreglOpst.sLokalPrn = ""
                ' The language resource switched for the JKOS layouts before the header was
                ' read is restored here, after Startuvaj. All texts composed in between use
                ' the switched language.
                If JazikPromenet Then
                    resOpisi = ResNasi.ResOpisiDaj(Zemi.JazikIzv)
                    JazikPromenet = False
                End If
                ' The form is shown only for output "E" or "G". Other outputs end after
                ' Startuvaj.
                If EkranPrinter = "E" Or EkranPrinter = "G" Then Izv.Show()
                Finally
                    ' On the normal path JazikPromenet is already False, so the language is
                    ' restored only once. On early exits and exceptions this is the only restore.
                    If JazikPromenet Then resOpisi = ResNasi.ResOpisiDaj(Zemi.JazikIzv)
                End Try

            End If

        End If

    End Sub

    ''' <summary>
    ''' Finds Kod in Lista by ordinal search and accepts a hit only if the next character is not a
    ''' digit or the hit ends the list. For example, in "IB12PR7", "IB12" and "PR7" match but "IB1"
    ''' does not. Only the character after a hit is checked, not the one before.
    ''' </summary>
    Private Shared Function SodrziTipDok(ByVal Lista As String, ByVal Kod As String) As Boolean
        Dim poz As Integer = Lista.IndexOf(Kod, StringComparison.Ordinal)
        While poz >= 0
            Dim kraj As Integer = poz + Kod.Length
            ' For example, "IB1" at position 0 ends at index 3, where "2" is a digit, so the
            ' search continues instead of returning True.
            If kraj >= Lista.Length OrElse Not Char.IsDigit(Lista(kraj)) Then Return True
            ' Searching again from poz + 1 also finds overlapping occurrences. The loop ends when
            ' IndexOf returns -1.
            poz = Lista.IndexOf(Kod, poz + 1, StringComparison.Ordinal)
        End While
        Return False
    End Function

End Class

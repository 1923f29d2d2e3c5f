' Constructor half of the PecEtik label-printing form: it prepares a run of shelf or barcode
' labels for one stored document. It first copies every layout setting from the configuration
' store into form fields, with one group per label layout. It then fills the fixed barcode pattern
' tables, resets the per-layout position counters and builds the default fonts. Next it checks the
' document keys and reads the document's lines through a stored procedure, turning each line into
' one KojTekstEtiketa entry per physical label, with its prices already worked out. If at least
' one entry was produced, control passes to PecatiOpst, which uses all of this shared state.
Imports System.Drawing.Printing

Partial Public Class PecEtik
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Builds the whole label run in one pass: configuration, tables, validation, database read,
    ''' then printing. Validation comes only after all configuration has been loaded, so an early
    ''' exit still leaves a fully configured but empty form. VoForma supplies the cancel flag that
    ''' is polled while rows are read. RbrOd/RbrDo limit which document rows count. brEtik
    ''' multiplies every row's label count. dKojaCena and dKojaCenaSt choose which stored price
    ''' becomes the current price and which becomes the old price.
    ''' </summary>
    Sub New(ByVal VoForma As EkranOpst, ByVal SifOrgEd As String, ByVal SifraDok As String, ByVal BrojDok As String, ByVal SifraPrim As String, ByVal LMarg As Integer, ByVal brEtik As Integer, ByVal sKojaEtiketa As String, ByVal KolicPoDok As DaNe, ByVal PecCeni As DaNe, ByVal PecIme As DaNe, ByVal PecBarKod As DaNe, ByVal SlTxt As String, ByVal dKojaCena As KojaCena, ByVal RbrOd As String, ByVal RbrDo As String, ByVal ZgolNamCeni As DaNe, ByVal CeniOdKasa As DaNe, ByVal PecStaraCena As DaNe, ByVal dKojaCenaSt As KojaCena, ByVal PecDekl As DaNe)
        ' Locals used only by the old-price branch further down, mirroring Cena1SoDanok,
        ' Cena2SoDanok and CenaDogled1 for the current price.
        Dim StanCena1, StanCena2, StanPak As String
        ' Default orientation for the base layout. Several other layouts read their own
        ' orientation key (APaperOrient, BAPaperOrient, POrientB, SPaperOrient, OrientF) instead
        ' of using this value.
        PaperOrient = "P"
        ' A new PrintDocument is created for every form instance. No event handlers are attached
        ' in this constructor.
        pd = New PrintDocument
        ProcitajKonfig = New Zemi
        bFixKolkuElem = 11
        ' Trimmed because the read loop compares it exactly against "TAC" and "BIL" to choose how
        ' the barcode text is filled.
        KojaFirma = TekParam.KojaFirma.Trim
        ' A value of "D" lets firms other than TAC and BIL fall back to the article code when a
        ' row has no Nomen value.
        SifArt_Barkod = TekParam.ZemiStr("Etik_SifArt_Barkod")
        ' Unlike every other LANRAVAN2 setting, this flag comes from TekParam and not from the
        ' configuration store.
        PecEtikImePretLANRAVAN2 = TekParam.ZemiStr("PecEtikImePretLANRAVAN2")
        ' From here on, each setting is read by key through Zemi.ZemiKonfig and converted by what
        ' it holds. Positions and counts go through TxtVoInt, font sizes through TxtVoSingle, and
        ' font names and "D"-style flags through ObjVoStr. Field names mostly follow the keys,
        ' with a type prefix.
        sImePret = Konv.ObjVoStr(Zemi.ZemiKonfig("IMEPRET"))
        sAdresa = Konv.ObjVoStr(Zemi.ZemiKonfig("ADRESA"))
        sMesto = Konv.ObjVoStr(Zemi.ZemiKonfig("SMESTO"))
        ' Start of the base layout's X and Y coordinates for article code, name, price parts and
        ' barcode text. The key suffix LMarg marks the X values and Y marks the vertical ones.
        iSifArtX = Konv.TxtVoInt(Zemi.ZemiKonfig("SifArtLMarg"))
        iImeArtX = Konv.TxtVoInt(Zemi.ZemiKonfig("ImeArtLMarg"))
        iDenariX = Konv.TxtVoInt(Zemi.ZemiKonfig("DenariLMarg"))
        iPariX = Konv.TxtVoInt(Zemi.ZemiKonfig("PariLMarg"))
        iSifBarX = Konv.TxtVoInt(Zemi.ZemiKonfig("SifBarLMarg"))
        iSifArtY = Konv.TxtVoInt(Zemi.ZemiKonfig("SifArtY"))
        iImeArtY = Konv.TxtVoInt(Zemi.ZemiKonfig("ImeArtY"))
        iDenariY = Konv.TxtVoInt(Zemi.ZemiKonfig("DenariY"))
        iPariY = Konv.TxtVoInt(Zemi.ZemiKonfig("PariY"))
        iSifBarY = Konv.TxtVoInt(Zemi.ZemiKonfig("SifBarY"))
        iTMarg = Konv.TxtVoInt(Zemi.ZemiKonfig("TMarg"))
        ' Barcode bar height is kept as an integer, while the element width is read as Single so
        ' fractional widths survive.
        bVisinaLenta = Konv.TxtVoInt(Zemi.ZemiKonfig("VisinaBar"))
        bSirinaElem = Konv.TxtVoSingle(Zemi.ZemiKonfig("SirinaBar"))
        sFKirMal = Konv.ObjVoStr(Zemi.ZemiKonfig("FKirMal"))
        sGKirMal = Konv.TxtVoSingle(Zemi.ZemiKonfig("GKirMal"))
        FontDenGol = Konv.ObjVoStr(Zemi.ZemiKonfig("FontDenGol"))
        GFontDenGol = Konv.TxtVoSingle(Zemi.ZemiKonfig("GFontDenGol"))
        FontPariGol = Konv.ObjVoStr(Zemi.ZemiKonfig("FontPariGol"))
        GFontPariGol = Konv.TxtVoSingle(Zemi.ZemiKonfig("GFontPariGol"))
        ' Stampac is assigned straight from ZemiKonfig with no Konv conversion, unlike its
        ' neighbours.
        Stampac = Zemi.ZemiKonfig("Stampac")
        FontDekl = Konv.ObjVoStr(Zemi.ZemiKonfig("FontDekl"))
        GFontDekl = Konv.TxtVoSingle(Zemi.ZemiKonfig("GFontDekl"))
        ' Me is required here because the constructor parameter PecDekl hides the field with the
        ' same name. The unqualified PecDekl used further down refers to the parameter.
        Me.PecDekl = Konv.ObjVoStr(Zemi.ZemiKonfig("PecDekl"))
        iDeklLMarg = Konv.TxtVoInt(Zemi.ZemiKonfig("DeklLMarg"))
        iDeklY = Konv.TxtVoInt(Zemi.ZemiKonfig("DeklY"))
        PecEAN13 = Konv.ObjVoStr(Zemi.ZemiKonfig("PecEAN13"))
        PecAltImeArt = Konv.ObjVoStr(Zemi.ZemiKonfig("PecAltImeArt"))
        ImeVal = Konv.ObjVoStr(Zemi.ZemiKonfig("EtikImeVal"))
        EtikPecPari = Konv.ObjVoStr(Zemi.ZemiKonfig("EtikPecPari"))
        EtikVtoraCena = Konv.ObjVoStr(Zemi.ZemiKonfig("EtikVtoraCena"))
        iVtoraCenaX = Konv.TxtVoInt(Zemi.ZemiKonfig("VtoraCenaLMarg"))
        iVtoraCenaY = Konv.TxtVoInt(Zemi.ZemiKonfig("VtoraCenaY"))
        FontVtoraCena = Konv.ObjVoStr(Zemi.ZemiKonfig("FontVtoraCena"))
        GFontVtoraCena = Konv.TxtVoSingle(Zemi.ZemiKonfig("GFontVtoraCena"))
        EtikDenSir = Konv.TxtVoSingle(Zemi.ZemiKonfig("EtikDenSir"))
        '-----Zatocena etiketa #2
        iSifArtX2 = Konv.TxtVoInt(Zemi.ZemiKonfig("SifArtLMarg2"))
        iImeArtX2 = Konv.TxtVoInt(Zemi.ZemiKonfig("ImeArtLMarg2"))
        iDenariX2 = Konv.TxtVoInt(Zemi.ZemiKonfig("DenariLMarg2"))
        iPariX2 = Konv.TxtVoInt(Zemi.ZemiKonfig("PariLMarg2"))
        iSifBarX2 = Konv.TxtVoInt(Zemi.ZemiKonfig("SifBarLMarg2"))
        iDeklX2 = Konv.TxtVoInt(Zemi.ZemiKonfig("DeklLMarg2"))
        iSifArtY2 = Konv.TxtVoInt(Zemi.ZemiKonfig("SifArtY2"))
        iImeArtY2 = Konv.TxtVoInt(Zemi.ZemiKonfig("ImeArtY2"))
        iDenariY2 = Konv.TxtVoInt(Zemi.ZemiKonfig("DenariY2"))
        iPariY2 = Konv.TxtVoInt(Zemi.ZemiKonfig("PariY2"))
        iSifBarY2 = Konv.TxtVoInt(Zemi.ZemiKonfig("SifBarY2"))
        iDeklY2 = Konv.TxtVoInt(Zemi.ZemiKonfig("DeklY2"))
        FontImeArt2 = Konv.ObjVoStr(Zemi.ZemiKonfig("FontImeArt2"))
        GFontImeArt2 = Konv.TxtVoSingle(Zemi.ZemiKonfig("GFontImeArt2"))
        FontCena2 = Konv.ObjVoStr(Zemi.ZemiKonfig("FontCena2"))
        GFontCena2 = Konv.TxtVoSingle(Zemi.ZemiKonfig("GFontCena2"))
        FontDekl2 = Konv.ObjVoStr(Zemi.ZemiKonfig("FontDekl2"))
        GFontDekl2 = Konv.TxtVoSingle(Zemi.ZemiKonfig("GFontDekl2"))
        PecDekl2 = Konv.ObjVoStr(Zemi.ZemiKonfig("PecDekl2"))
        Rect2 = Konv.ObjVoStr(Zemi.ZemiKonfig("Rect2"))
        iSlobTekstX2 = Konv.TxtVoInt(Zemi.ZemiKonfig("SlobTekstLMarg2"))
        iSlobTekstY2 = Konv.TxtVoInt(Zemi.ZemiKonfig("SlobTekstY2"))
        ' Every layout owns its own four keys BrEtikHor, BrEtikVert, EtikHorOff and EtikVertOff,
        ' with a layout suffix: none, 2, Friz, K, Dek, 128B, D, A, BA, B, S, LANRAVAN, LANRAVAN2,
        ' Kor, F and G. Changing one layout's keys does not affect the others.
        bBrEtikHor = Konv.TxtVoInt(Zemi.ZemiKonfig("BrEtikHor"))
        bBrEtikVert = Konv.TxtVoInt(Zemi.ZemiKonfig("BrEtikVert"))
        bEtikHorOff = Konv.TxtVoInt(Zemi.ZemiKonfig("EtikHorOff"))
        bEtikVertOff = Konv.TxtVoInt(Zemi.ZemiKonfig("EtikVertOff"))
        bBrEtikHor2 = Konv.TxtVoInt(Zemi.ZemiKonfig("BrEtikHor2"))
        bBrEtikVert2 = Konv.TxtVoInt(Zemi.ZemiKonfig("BrEtikVert2"))
        bEtikHorOff2 = Konv.TxtVoInt(Zemi.ZemiKonfig("EtikHorOff2"))
        bEtikVertOff2 = Konv.TxtVoInt(Zemi.ZemiKonfig("EtikVertOff2"))
        bBrEtikHorFriz = Konv.TxtVoInt(Zemi.ZemiKonfig("BrEtikHorFriz"))
        bBrEtikVertFriz = Konv.TxtVoInt(Zemi.ZemiKonfig("BrEtikVertFriz"))
        bEtikHorOffFriz = Konv.TxtVoInt(Zemi.ZemiKonfig("EtikHorOffFriz"))
        bEtikVertOffFriz = Konv.TxtVoInt(Zemi.ZemiKonfig("EtikVertOffFriz"))
        '-----Etiketa K
        iImeFirmaX = Konv.TxtVoInt(Zemi.ZemiKonfig("ImeFirmaX"))
        iImeFirmaY = Konv.TxtVoInt(Zemi.ZemiKonfig("ImeFirmaY"))
        FontImeFirma = Konv.ObjVoStr(Zemi.ZemiKonfig("FontImeFirma"))
        GolFontImeFirma = Konv.TxtVoSingle(Zemi.ZemiKonfig("GolFontImeFirma"))
        iBarKodX = Konv.TxtVoInt(Zemi.ZemiKonfig("BarKodX"))
        iBarKodY = Konv.TxtVoInt(Zemi.ZemiKonfig("BarKodY"))
        bBrEtikHorK = Konv.TxtVoInt(Zemi.ZemiKonfig("BrEtikHorK"))
        bBrEtikVertK = Konv.TxtVoInt(Zemi.ZemiKonfig("BrEtikVertK"))
        bEtikHorOffK = Konv.TxtVoInt(Zemi.ZemiKonfig("EtikHorOffK"))
        bEtikVertOffK = Konv.TxtVoInt(Zemi.ZemiKonfig("EtikVertOffK"))
        iSifKomX = Konv.TxtVoInt(Zemi.ZemiKonfig("SifKomLMarg"))
        iImeKomX = Konv.TxtVoInt(Zemi.ZemiKonfig("ImeKomLMarg"))
        iSifKomY = Konv.TxtVoInt(Zemi.ZemiKonfig("SifKomY"))
        iImeKomY = Konv.TxtVoInt(Zemi.ZemiKonfig("ImeKomY"))
        iSirImeKom = Konv.TxtVoInt(Zemi.ZemiKonfig("SirImeKom"))
        iVisImeKom = Konv.TxtVoInt(Zemi.ZemiKonfig("VisImeKom"))
        FontImeKom = Konv.ObjVoStr(Zemi.ZemiKonfig("FontImeKom"))
        GolFontImeKom = Konv.TxtVoSingle(Zemi.ZemiKonfig("GolFontImeKom"))
        TopMargK = Konv.TxtVoInt(Zemi.ZemiKonfig("TopMargK"))
        SifKomBrojK = Konv.ObjVoStr(Zemi.ZemiKonfig("SifKomBrojK"))
        '-----Deklaraciona etiketa
        bBrEtikHorDek = Konv.TxtVoInt(Zemi.ZemiKonfig("BrEtikHorDek"))
        bBrEtikVertdek = Konv.TxtVoInt(Zemi.ZemiKonfig("BrEtikVertDek"))
        bEtikHorOffDek = Konv.TxtVoInt(Zemi.ZemiKonfig("EtikHorOffDek"))
        bEtikVertOffDek = Konv.TxtVoInt(Zemi.ZemiKonfig("EtikVertOffDek"))
        FontDek = Konv.ObjVoStr(Zemi.ZemiKonfig("FontDek"))
        GFontDek = Konv.TxtVoSingle(Zemi.ZemiKonfig("GFontDek"))
        TMargDek = Konv.TxtVoInt(Zemi.ZemiKonfig("TMargDek"))
        LMargDek = Konv.TxtVoInt(Zemi.ZemiKonfig("LMargDek"))
        ' These Nsl strings are read as plain text from configuration, so the captions printed on
        ' declaration labels can be changed without code changes.
        NslProizvod = Konv.ObjVoStr(Zemi.ZemiKonfig("NslProizvod"))
        NslModel = Konv.ObjVoStr(Zemi.ZemiKonfig("NslModel"))
        NslProizvoditel = Konv.ObjVoStr(Zemi.ZemiKonfig("NslProizvoditel"))
        NslUvoznik = Konv.ObjVoStr(Zemi.ZemiKonfig("NslUvoznik"))
        NslStandard = Konv.ObjVoStr(Zemi.ZemiKonfig("NslStandard"))
        PecBarKodDek = Konv.ObjVoStr(Zemi.ZemiKonfig("PecBarKodDek"))
        PecRamkaDekl = Konv.ObjVoStr(Zemi.ZemiKonfig("PecRamkaDekl"))
        '-----Etiketa 128B
        bBrEtikHor128B = Konv.TxtVoInt(Zemi.ZemiKonfig("BrEtikHor128B"))
        bBrEtikVert128B = Konv.TxtVoInt(Zemi.ZemiKonfig("BrEtikVert128B"))
        bEtikHorOff128B = Konv.TxtVoInt(Zemi.ZemiKonfig("EtikHorOff128B"))
        bEtikVertOff128B = Konv.TxtVoInt(Zemi.ZemiKonfig("EtikVertOff128B"))
        bRectImeSir128B = Konv.TxtVoInt(Zemi.ZemiKonfig("RectImeSir128B"))
        bRectImeVis128B = Konv.TxtVoInt(Zemi.ZemiKonfig("RectImeVis128B"))
        iTMarg128B = Konv.TxtVoInt(Zemi.ZemiKonfig("TMarg128B"))
        iLMarg128B = Konv.TxtVoInt(Zemi.ZemiKonfig("LMarg128B"))
        iVisBar128B = Konv.TxtVoSingle(Zemi.ZemiKonfig("VisinaBar128B"))
        iSirBar128B = Konv.TxtVoSingle(Zemi.ZemiKonfig("SirinaBar128B"))
        FontImeArt128B = Konv.ObjVoStr(Zemi.ZemiKonfig("FontImeArt128B"))
        GFontImeArt128B = Konv.TxtVoSingle(Zemi.ZemiKonfig("GFontImeArt128B"))
        FontImeAlt128B = Konv.ObjVoStr(Zemi.ZemiKonfig("FontImeAlt128B"))
        GFontImeAlt128B = Konv.TxtVoSingle(Zemi.ZemiKonfig("GFontImeAlt128B"))
        FontCena128B = Konv.ObjVoStr(Zemi.ZemiKonfig("FontCena128B"))
        GFontCena128B = Konv.TxtVoSingle(Zemi.ZemiKonfig("GFontCena128B"))
        iImeArt128BX = Konv.ObjVoInt(Zemi.ZemiKonfig("ImeArt128BX"))
        iImeArt128BY = Konv.ObjVoInt(Zemi.ZemiKonfig("ImeArt128BY"))
        iImeAlt128BX = Konv.ObjVoInt(Zemi.ZemiKonfig("ImeAlt128BX"))
        iImeAlt128BY = Konv.ObjVoInt(Zemi.ZemiKonfig("ImeAlt128BY"))
        iCena128BX = Konv.ObjVoInt(Zemi.ZemiKonfig("Cena128BX"))
        iCena128BY = Konv.ObjVoInt(Zemi.ZemiKonfig("Cena128BY"))
        iBarKod128BX = Konv.ObjVoInt(Zemi.ZemiKonfig("BarKod128BX"))
        ' iBarKOd128BY differs from iBarKod128BX only in letter case, which Visual Basic ignores
        ' in identifiers.
        iBarKOd128BY = Konv.ObjVoInt(Zemi.ZemiKonfig("BarKod128BY"))
        '-----Etiketa D
        bBrEtikHorD = Konv.TxtVoInt(Zemi.ZemiKonfig("BrEtikHorD"))
        bBrEtikVertD = Konv.TxtVoInt(Zemi.ZemiKonfig("BrEtikVertD"))
        bEtikHorOffD = Konv.TxtVoInt(Zemi.ZemiKonfig("EtikHorOffD"))
        bEtikVertOffD = Konv.TxtVoInt(Zemi.ZemiKonfig("EtikVertOffD"))
        TopMargD = Konv.TxtVoInt(Zemi.ZemiKonfig("TopMargD"))
        bR0V = Konv.TxtVoInt(Zemi.ZemiKonfig("R0V"))
        bR0S = Konv.TxtVoInt(Zemi.ZemiKonfig("R0S"))
        bR1V = Konv.TxtVoInt(Zemi.ZemiKonfig("R1V"))
        bR1S = Konv.TxtVoInt(Zemi.ZemiKonfig("R1S"))
        bR2V = Konv.TxtVoInt(Zemi.ZemiKonfig("R2V"))
        bR2S = Konv.TxtVoInt(Zemi.ZemiKonfig("R2S"))
        bR3V = Konv.TxtVoInt(Zemi.ZemiKonfig("R3V"))
        bR3S = Konv.TxtVoInt(Zemi.ZemiKonfig("R3S"))
        bR4V = Konv.TxtVoInt(Zemi.ZemiKonfig("R4V"))
        bR4S = Konv.TxtVoInt(Zemi.ZemiKonfig("R4S"))
        bR5V = Konv.TxtVoInt(Zemi.ZemiKonfig("R5V"))
        bR5S = Konv.TxtVoInt(Zemi.ZemiKonfig("R5S"))
        bR6V = Konv.TxtVoInt(Zemi.ZemiKonfig("R6V"))
        bR6S = Konv.TxtVoInt(Zemi.ZemiKonfig("R6S"))
        bR7V = Konv.TxtVoInt(Zemi.ZemiKonfig("R7V"))
        bR7S = Konv.TxtVoInt(Zemi.ZemiKonfig("R7S"))
        FImeArt = Konv.ObjVoStr(Zemi.ZemiKonfig("FImeArt"))
        GFImeArt = Konv.TxtVoSingle(Zemi.ZemiKonfig("GFImeArt"))
        FNaslov = Konv.ObjVoStr(Zemi.ZemiKonfig("FNaslov"))
        GFNaslov = Konv.TxtVoSingle(Zemi.ZemiKonfig("GFNaslov"))
        FCenaG = Konv.ObjVoStr(Zemi.ZemiKonfig("FCenaG"))
        GFCenaG = Konv.TxtVoSingle(Zemi.ZemiKonfig("GFCenaG"))
        FCenaS = Konv.ObjVoStr(Zemi.ZemiKonfig("FCenaS"))
        GFCenaS = Konv.TxtVoSingle(Zemi.ZemiKonfig("GFCenaS"))
        FCenaM = Konv.ObjVoStr(Zemi.ZemiKonfig("FCenaM"))
        GFCenaM = Konv.TxtVoSingle(Zemi.ZemiKonfig("GFCenaM"))
        DImeArtX = Konv.TxtVoInt(Zemi.ZemiKonfig("DImeArtX"))
        DImeArtY = Konv.TxtVoInt(Zemi.ZemiKonfig("DImeArtY"))
        NCenaBezX = Konv.TxtVoInt(Zemi.ZemiKonfig("NCenaBezX"))
        NCenaBezY = Konv.TxtVoInt(Zemi.ZemiKonfig("NCenaBezY"))
        NCenaSoX = Konv.TxtVoInt(Zemi.ZemiKonfig("NCenaSoX"))
        NCenaSoY = Konv.TxtVoInt(Zemi.ZemiKonfig("NCenaSoY"))
        NKartonX = Konv.TxtVoInt(Zemi.ZemiKonfig("NKartonX"))
        NKartonY = Konv.TxtVoInt(Zemi.ZemiKonfig("NKartonY"))
        NSifArtX = Konv.TxtVoInt(Zemi.ZemiKonfig("NSifArtX"))
        NSifArtY = Konv.TxtVoInt(Zemi.ZemiKonfig("NSifArtY"))
        NCenaPakX = Konv.TxtVoInt(Zemi.ZemiKonfig("NCenaPakX"))
        NCenaPakY = Konv.TxtVoInt(Zemi.ZemiKonfig("NCenaPakY"))
        NDDVX = Konv.TxtVoInt(Zemi.ZemiKonfig("NDDVX"))
        NDDVY = Konv.TxtVoInt(Zemi.ZemiKonfig("NDDVY"))
        DCenaBezX = Konv.TxtVoInt(Zemi.ZemiKonfig("DCenaBezX"))
        DCenaBezY = Konv.TxtVoInt(Zemi.ZemiKonfig("DCenaBezY"))
        DCenaSoX = Konv.TxtVoInt(Zemi.ZemiKonfig("DCenaSoX"))
        DCenaSoY = Konv.TxtVoInt(Zemi.ZemiKonfig("DCenaSoY"))
        DCenaPakX = Konv.TxtVoInt(Zemi.ZemiKonfig("DCenaPakX"))
        DCenaPakY = Konv.TxtVoInt(Zemi.ZemiKonfig("DCenaPakY"))
        DParcPakX = Konv.TxtVoInt(Zemi.ZemiKonfig("DParcPakX"))
        DParcPakY = Konv.TxtVoInt(Zemi.ZemiKonfig("DParcPakY"))
        DSifArtX = Konv.TxtVoInt(Zemi.ZemiKonfig("DSifArtX"))
        DSifArtY = Konv.TxtVoInt(Zemi.ZemiKonfig("DSifArtY"))
        DSifBarX = Konv.TxtVoInt(Zemi.ZemiKonfig("DSifBarX"))
        DSifBarY = Konv.TxtVoInt(Zemi.ZemiKonfig("DSifBarY"))
        DDDVX = Konv.TxtVoInt(Zemi.ZemiKonfig("DDDVX"))
        DDDVY = Konv.TxtVoInt(Zemi.ZemiKonfig("DDDVY"))
        '-----Etiketa Novago Tipa-gradilni sistem
        APaperOrient = Konv.ObjVoStr(Zemi.ZemiKonfig("APaperOrient"))
        ATopMarg = Konv.TxtVoInt(Zemi.ZemiKonfig("ATopMarg"))
        ALeftMarg = Konv.TxtVoInt(Zemi.ZemiKonfig("ALeftMarg"))
        bBrEtikHorA = Konv.TxtVoInt(Zemi.ZemiKonfig("BrEtikHorA"))
        bBrEtikVertA = Konv.TxtVoInt(Zemi.ZemiKonfig("BrEtikVertA"))
        bEtikHorOffA = Konv.TxtVoInt(Zemi.ZemiKonfig("EtikHorOffA"))
        bEtikVertOffA = Konv.TxtVoInt(Zemi.ZemiKonfig("EtikVertOffA"))
        AVisinaBar = Konv.TxtVoInt(Zemi.ZemiKonfig("AVisinaBar"))
        ASirinaBar = Konv.TxtVoInt(Zemi.ZemiKonfig("ASirinaBar"))
        aR0V = Konv.TxtVoInt(Zemi.ZemiKonfig("AR0V"))
        aR0S = Konv.TxtVoInt(Zemi.ZemiKonfig("AR0S"))
        aR1V = Konv.TxtVoInt(Zemi.ZemiKonfig("AR1V"))
        aR1S = Konv.TxtVoInt(Zemi.ZemiKonfig("AR1S"))
        aR2V = Konv.TxtVoInt(Zemi.ZemiKonfig("AR2V"))
        aR2S = Konv.TxtVoInt(Zemi.ZemiKonfig("AR2S"))
        aR3V = Konv.TxtVoInt(Zemi.ZemiKonfig("AR3V"))
        aR3S = Konv.TxtVoInt(Zemi.ZemiKonfig("AR3S"))
        aR4V = Konv.TxtVoInt(Zemi.ZemiKonfig("AR4V"))
        aR4S = Konv.TxtVoInt(Zemi.ZemiKonfig("AR4S"))
        aR5V = Konv.TxtVoInt(Zemi.ZemiKonfig("AR5V"))
        aR5S = Konv.TxtVoInt(Zemi.ZemiKonfig("AR5S"))
        aR6V = Konv.TxtVoInt(Zemi.ZemiKonfig("AR6V"))
        aR6S = Konv.TxtVoInt(Zemi.ZemiKonfig("AR6S"))
        aR7V = Konv.TxtVoInt(Zemi.ZemiKonfig("AR7V"))
        aR7S = Konv.TxtVoInt(Zemi.ZemiKonfig("AR7S"))
        AFImeArt = Konv.ObjVoStr(Zemi.ZemiKonfig("AFImeArt"))
        AGFImeArt = Konv.TxtVoSingle(Zemi.ZemiKonfig("AGFImeArt"))
        AFNaslov = Konv.ObjVoStr(Zemi.ZemiKonfig("AFNaslov"))
        AGFNaslov = Konv.TxtVoSingle(Zemi.ZemiKonfig("AGFNaslov"))
        AFCenaG = Konv.ObjVoStr(Zemi.ZemiKonfig("AFCenaG"))
        AGFCenaG = Konv.TxtVoSingle(Zemi.ZemiKonfig("AGFCenaG"))
        AFCenaS = Konv.ObjVoStr(Zemi.ZemiKonfig("AFCenaS"))
        AGFCenaS = Konv.TxtVoSingle(Zemi.ZemiKonfig("AGFCenaS"))
        AFCenaM = Konv.ObjVoStr(Zemi.ZemiKonfig("AFCenaM"))
        AGFCenaM = Konv.TxtVoSingle(Zemi.ZemiKonfig("AGFCenaM"))
        ADImeArtX = Konv.TxtVoInt(Zemi.ZemiKonfig("ADImeArtX"))
        ADImeArtY = Konv.TxtVoInt(Zemi.ZemiKonfig("ADImeArtY"))
        ANCenaBezX = Konv.TxtVoInt(Zemi.ZemiKonfig("ANCenaBezX"))
        ANCenaBezY = Konv.TxtVoInt(Zemi.ZemiKonfig("ANCenaBezY"))
        ANCenaSoX = Konv.TxtVoInt(Zemi.ZemiKonfig("ANCenaSoX"))
        ANCenaSoY = Konv.TxtVoInt(Zemi.ZemiKonfig("ANCenaSoY"))
        ANKartonX = Konv.TxtVoInt(Zemi.ZemiKonfig("ANKartonX"))
        ANKartonY = Konv.TxtVoInt(Zemi.ZemiKonfig("ANKartonY"))
        ANSifArtX = Konv.TxtVoInt(Zemi.ZemiKonfig("ANSifArtX"))
        ANSifArtY = Konv.TxtVoInt(Zemi.ZemiKonfig("ANSifArtY"))
        ANCenaPakX = Konv.TxtVoInt(Zemi.ZemiKonfig("ANCenaPakX"))
        ANCenaPakY = Konv.TxtVoInt(Zemi.ZemiKonfig("ANCenaPakY"))
        ANDDVX = Konv.TxtVoInt(Zemi.ZemiKonfig("ANDDVX"))
        ANDDVY = Konv.TxtVoInt(Zemi.ZemiKonfig("ANDDVY"))
        ADCenaBezX = Konv.TxtVoInt(Zemi.ZemiKonfig("ADCenaBezX"))
        ADCenaBezY = Konv.TxtVoInt(Zemi.ZemiKonfig("ADCenaBezY"))
        ADCenaSoX = Konv.TxtVoInt(Zemi.ZemiKonfig("ADCenaSoX"))
        ADCenaSoY = Konv.TxtVoInt(Zemi.ZemiKonfig("ADCenaSoY"))
        ADCenaPakX = Konv.TxtVoInt(Zemi.ZemiKonfig("ADCenaPakX"))
        ADCenaPakY = Konv.TxtVoInt(Zemi.ZemiKonfig("ADCenaPakY"))
        ADParcPakX = Konv.TxtVoInt(Zemi.ZemiKonfig("ADParcPakX"))
        ADParcPakY = Konv.TxtVoInt(Zemi.ZemiKonfig("ADParcPakY"))
        ADSifArtX = Konv.TxtVoInt(Zemi.ZemiKonfig("ADSifArtX"))
        ADSifArtY = Konv.TxtVoInt(Zemi.ZemiKonfig("ADSifArtY"))
        ADSifBarX = Konv.TxtVoInt(Zemi.ZemiKonfig("ADSifBarX"))
        ADSifBarY = Konv.TxtVoInt(Zemi.ZemiKonfig("ADSifBarY"))
        ADDDVX = Konv.TxtVoInt(Zemi.ZemiKonfig("ADDDVX"))
        ADDDVY = Konv.TxtVoInt(Zemi.ZemiKonfig("ADDDVY"))
        '-----Etiketa BA
        BAPaperOrient = Konv.ObjVoStr(Zemi.ZemiKonfig("BAPaperOrient"))
        RBAV = Konv.TxtVoInt(Zemi.ZemiKonfig("RBAV"))
        RBAS = Konv.TxtVoInt(Zemi.ZemiKonfig("RBAS"))
        bBrEtikHorBA = Konv.TxtVoInt(Zemi.ZemiKonfig("BrEtikHorBA"))
        bBrEtikVertBA = Konv.TxtVoInt(Zemi.ZemiKonfig("BrEtikVertBA"))
        bEtikHorOffBA = Konv.TxtVoInt(Zemi.ZemiKonfig("EtikHorOffBA"))
        bEtikVertOffBA = Konv.TxtVoInt(Zemi.ZemiKonfig("EtikVertOffBA"))
        TopMargBA = Konv.TxtVoInt(Zemi.ZemiKonfig("TopMargBA"))
        FImeArtBA = Konv.ObjVoStr(Zemi.ZemiKonfig("FImeArtBA"))
        GFImeArtBA = Konv.TxtVoSingle(Zemi.ZemiKonfig("GFImeArtBA"))
        FCenaBA = Konv.ObjVoStr(Zemi.ZemiKonfig("FCenaBA"))
        GFCenaBA = Konv.TxtVoSingle(Zemi.ZemiKonfig("GFCenaBA"))
        FSifArtBA = Konv.ObjVoStr(Zemi.ZemiKonfig("FSifArtBA"))
        GFSifArtBA = Konv.TxtVoSingle(Zemi.ZemiKonfig("GFSifArtBA"))
        BAImeArtX = Konv.TxtVoInt(Zemi.ZemiKonfig("BAImeArtX"))
        BAImeArtY = Konv.TxtVoInt(Zemi.ZemiKonfig("BAImeArtY"))
        BACenaX = Konv.TxtVoInt(Zemi.ZemiKonfig("BACenaX"))
        BACenaY = Konv.TxtVoInt(Zemi.ZemiKonfig("BACenaY"))
        BASifBarX = Konv.TxtVoInt(Zemi.ZemiKonfig("BASifBarX"))
        BASifBarY = Konv.TxtVoInt(Zemi.ZemiKonfig("BASifBarY"))
        BASifArtX = Konv.TxtVoInt(Zemi.ZemiKonfig("BASifArtX"))
        BASifArtY = Konv.TxtVoInt(Zemi.ZemiKonfig("BASifArtY"))
        BAVisinaBar = Konv.TxtVoInt(Zemi.ZemiKonfig("BAVisinaBar"))
        BASirinaBar = Konv.TxtVoInt(Zemi.ZemiKonfig("BASirinaBar"))
        BAV = Konv.TxtVoInt(Zemi.ZemiKonfig("BAV"))
        BAS = Konv.TxtVoInt(Zemi.ZemiKonfig("BAS"))
        '-----Etiketa B
        bBrEtikHorB = Konv.TxtVoInt(Zemi.ZemiKonfig("BrEtikHorB"))
        bBrEtikVertB = Konv.TxtVoInt(Zemi.ZemiKonfig("BrEtikVertB"))
        bEtikHorOffB = Konv.TxtVoInt(Zemi.ZemiKonfig("EtikHorOffB"))
        bEtikVertOffB = Konv.TxtVoInt(Zemi.ZemiKonfig("EtikVertOffB"))
        TopMargB = Konv.TxtVoInt(Zemi.ZemiKonfig("TopMargB"))
        POrientB = Konv.ObjVoStr(Zemi.ZemiKonfig("POrientB"))
        ImeArtBX = Konv.TxtVoInt(Zemi.ZemiKonfig("ImeArtBX"))
        ImeArtBY = Konv.TxtVoInt(Zemi.ZemiKonfig("ImeArtBY"))
        FImeArtB = Konv.ObjVoStr(Zemi.ZemiKonfig("FImeArtB"))
        GFImeArtB = Konv.TxtVoSingle(Zemi.ZemiKonfig("GFImeArtB"))
        SFImeArtB = Konv.ObjVoStr(Zemi.ZemiKonfig("SFImeArtB"))
        PaketBX = Konv.TxtVoInt(Zemi.ZemiKonfig("PaketBX"))
        PaketBY = Konv.TxtVoInt(Zemi.ZemiKonfig("PaketBY"))
        FPaketB = Konv.ObjVoStr(Zemi.ZemiKonfig("FPaketB"))
        GFPaketB = Konv.TxtVoSingle(Zemi.ZemiKonfig("GFPaketB"))
        SFPaketB = Konv.ObjVoStr(Zemi.ZemiKonfig("SFPaketB"))
        CenaPakBX = Konv.TxtVoInt(Zemi.ZemiKonfig("CenaPakBX"))
        CenaPakBY = Konv.TxtVoInt(Zemi.ZemiKonfig("CenaPakBY"))
        FCenaPakB = Konv.ObjVoStr(Zemi.ZemiKonfig("FCenaPakB"))
        GFCenaPakB = Konv.TxtVoSingle(Zemi.ZemiKonfig("GFCenaPakB"))
        SFCenaPakB = Konv.ObjVoStr(Zemi.ZemiKonfig("SFCenaPakB"))
        CenaParBX = Konv.TxtVoInt(Zemi.ZemiKonfig("CenaParBX"))
        CenaParBY = Konv.TxtVoInt(Zemi.ZemiKonfig("CenaParBY"))
        FCenaParB = Konv.ObjVoStr(Zemi.ZemiKonfig("FCenaParB"))
        GFCenaParB = Konv.TxtVoSingle(Zemi.ZemiKonfig("GFCenaParB"))
        SFCenaParB = Konv.ObjVoStr(Zemi.ZemiKonfig("SFCenaParB"))
        CenaEdBX = Konv.TxtVoInt(Zemi.ZemiKonfig("CenaEdBX"))
        CenaEdBY = Konv.TxtVoInt(Zemi.ZemiKonfig("CenaEdBY"))
        FCenaEdB = Konv.ObjVoStr(Zemi.ZemiKonfig("FCenaEdB"))
        GFCenaEdB = Konv.TxtVoSingle(Zemi.ZemiKonfig("GFCenaEdB"))
        SFCenaEdB = Konv.ObjVoStr(Zemi.ZemiKonfig("SFCenaEdB"))
        SlTxtBX = Konv.TxtVoInt(Zemi.ZemiKonfig("SlTxtBX"))
        SlTxtBY = Konv.TxtVoInt(Zemi.ZemiKonfig("SlTxtBY"))
        FSlTxtB = Konv.ObjVoStr(Zemi.ZemiKonfig("FSlTxtB"))
        GFSlTxtB = Konv.TxtVoSingle(Zemi.ZemiKonfig("GFSlTxtB"))
        SFSlTxtB = Konv.ObjVoStr(Zemi.ZemiKonfig("SFSlTxtB"))
        SirCenaB = Konv.TxtVoInt(Zemi.ZemiKonfig("SirCenaB"))
        VisCenaB = Konv.TxtVoInt(Zemi.ZemiKonfig("VisCenaB"))
        FNslCenaB = Konv.ObjVoStr(Zemi.ZemiKonfig("FNslCenaB"))
        GFNslCenaB = Konv.TxtVoSingle(Zemi.ZemiKonfig("GFNslCenaB"))
        SFNslCenaB = Konv.ObjVoStr(Zemi.ZemiKonfig("SFNslCenaB"))
        '-----Etiketa S
        SPaperOrient = Konv.ObjVoStr(Zemi.ZemiKonfig("SPaperOrient"))
        STopMarg = Konv.TxtVoInt(Zemi.ZemiKonfig("STopMarg"))
        SLeftMarg = Konv.TxtVoInt(Zemi.ZemiKonfig("SLeftMarg"))
        SVisinaBar = Konv.TxtVoInt(Zemi.ZemiKonfig("SVisinaBar"))
        SSirinaBar = Konv.TxtVoInt(Zemi.ZemiKonfig("SSirinaBar"))
        bBrEtikHorS = Konv.TxtVoInt(Zemi.ZemiKonfig("BrEtikHorS"))
        bBrEtikVertS = Konv.TxtVoInt(Zemi.ZemiKonfig("BrEtikVertS"))
        bEtikHorOffS = Konv.TxtVoInt(Zemi.ZemiKonfig("EtikHorOffS"))
        bEtikVertOffS = Konv.TxtVoInt(Zemi.ZemiKonfig("EtikVertOffS"))
        S1V = Konv.TxtVoInt(Zemi.ZemiKonfig("S1V"))
        S1S = Konv.TxtVoInt(Zemi.ZemiKonfig("S1S"))
        S2V = Konv.TxtVoInt(Zemi.ZemiKonfig("S2V"))
        S2S = Konv.TxtVoInt(Zemi.ZemiKonfig("S2S"))
        S3V = Konv.TxtVoInt(Zemi.ZemiKonfig("S3V"))
        S3S = Konv.TxtVoInt(Zemi.ZemiKonfig("S3S"))
        S4V = Konv.TxtVoInt(Zemi.ZemiKonfig("S4V"))
        S4S = Konv.TxtVoInt(Zemi.ZemiKonfig("S4S"))
        S5V = Konv.TxtVoInt(Zemi.ZemiKonfig("S5V"))
        S5S = Konv.TxtVoInt(Zemi.ZemiKonfig("S5S"))
        S6V = Konv.TxtVoInt(Zemi.ZemiKonfig("S6V"))
        S6S = Konv.TxtVoInt(Zemi.ZemiKonfig("S6S"))
        S7V = Konv.TxtVoInt(Zemi.ZemiKonfig("S7V"))
        S7S = Konv.TxtVoInt(Zemi.ZemiKonfig("S7S"))
        FSifArtS = Konv.ObjVoStr(Zemi.ZemiKonfig("FSifArtS"))
        GFSifArtS = Konv.TxtVoSingle(Zemi.ZemiKonfig("GFSifArtS"))
        FImeArtS = Konv.ObjVoStr(Zemi.ZemiKonfig("FImeArtS"))
        GFImeArtS = Konv.TxtVoSingle(Zemi.ZemiKonfig("GFImeArtS"))
        FNslS = Konv.ObjVoStr(Zemi.ZemiKonfig("FNslS"))
        GFNslS = Konv.TxtVoSingle(Zemi.ZemiKonfig("GFNslS"))
        FCena2S = Konv.ObjVoStr(Zemi.ZemiKonfig("FCena2S"))
        GFCena2S = Konv.TxtVoSingle(Zemi.ZemiKonfig("GFCena2S"))
        SSifArtX = Konv.TxtVoInt(Zemi.ZemiKonfig("SSifArtX"))
        SSifArtY = Konv.TxtVoInt(Zemi.ZemiKonfig("SSifArtY"))
        SImeArtX = Konv.TxtVoInt(Zemi.ZemiKonfig("SImeArtX"))
        SImeArtY = Konv.TxtVoInt(Zemi.ZemiKonfig("SImeArtY"))
        SSifBarX = Konv.TxtVoInt(Zemi.ZemiKonfig("SSifBarX"))
        SSifBarY = Konv.TxtVoInt(Zemi.ZemiKonfig("SSifBarY"))
        SCena1X = Konv.TxtVoInt(Zemi.ZemiKonfig("SCena1X"))
        SCena1Y = Konv.TxtVoInt(Zemi.ZemiKonfig("SCena1Y"))
        SCena2X = Konv.TxtVoInt(Zemi.ZemiKonfig("SCena2X"))
        SCena2Y = Konv.TxtVoInt(Zemi.ZemiKonfig("SCena2Y"))
        SCena1NslX = Konv.TxtVoInt(Zemi.ZemiKonfig("SCena1NslX"))
        SCena1NslY = Konv.TxtVoInt(Zemi.ZemiKonfig("SCena1NslY"))
        SCena2NslX = Konv.TxtVoInt(Zemi.ZemiKonfig("SCena2NslX"))
        SCena2NslY = Konv.TxtVoInt(Zemi.ZemiKonfig("SCena2NslY"))
        SDDVX = Konv.TxtVoInt(Zemi.ZemiKonfig("SDDVX"))
        SDDVY = Konv.TxtVoInt(Zemi.ZemiKonfig("SDDVY"))
        SDDVNslX = Konv.TxtVoInt(Zemi.ZemiKonfig("SDDVNslX"))
        SDDVNslY = Konv.TxtVoInt(Zemi.ZemiKonfig("SDDVNslY"))
        SParcX = Konv.TxtVoInt(Zemi.ZemiKonfig("SParcX"))
        SParcY = Konv.TxtVoInt(Zemi.ZemiKonfig("SParcY"))
        SParcNslX = Konv.TxtVoInt(Zemi.ZemiKonfig("SParcNslX"))
        SParcNslY = Konv.TxtVoInt(Zemi.ZemiKonfig("SParcNslY"))
        '-----Etiketa LANRAVAN #1
        bBrEtikHorLANRAVAN = Konv.TxtVoInt(Zemi.ZemiKonfig("BrEtikHorLANRAVAN"))
        ' First stored LANRAVAN layout.
        bBrEtikVertLANRAVAN = Konv.TxtVoInt(Zemi.ZemiKonfig("BrEtikVertLANRAVAN"))
        bEtikHorOffLANRAVAN = Konv.TxtVoInt(Zemi.ZemiKonfig("EtikHorOffLANRAVAN"))
        bEtikVertOffLANRAVAN = Konv.TxtVoInt(Zemi.ZemiKonfig("EtikVertOffLANRAVAN"))
        iTMargLANRAVAN = Konv.TxtVoInt(Zemi.ZemiKonfig("TMargLANRAVAN"))
        iLMargLANRAVAN = Konv.TxtVoInt(Zemi.ZemiKonfig("LMargLANRAVAN"))
        iVisBarLANRAVAN = Konv.TxtVoSingle(Zemi.ZemiKonfig("VisinaBarLANRAVAN"))
        iSirBarLANRAVAN = Konv.TxtVoSingle(Zemi.ZemiKonfig("SirinaBarLANRAVAN"))
        bRectImeSirLANRAVAN = Konv.TxtVoInt(Zemi.ZemiKonfig("RectImeSirLANRAVAN"))
        bRectImeVisLANRAVAN = Konv.TxtVoInt(Zemi.ZemiKonfig("RectImeVisLANRAVAN"))
        FontImeArtLANRAVAN = Konv.ObjVoStr(Zemi.ZemiKonfig("FontImeArtLANRAVAN"))
        GFontImeArtLANRAVAN = Konv.TxtVoSingle(Zemi.ZemiKonfig("GFontImeArtLANRAVAN"))
        FontKolicLANRAVAN = Konv.ObjVoStr(Zemi.ZemiKonfig("FontKolicLANRAVAN"))
        GFontKolicLANRAVAN = Konv.TxtVoSingle(Zemi.ZemiKonfig("GFontKolicLANRAVAN"))
        ' Element positions for the first LANRAVAN layout, read with ObjVoInt like the 128B
        ' positions.
        iImeArtMIKX = Konv.ObjVoInt(Zemi.ZemiKonfig("ImeArtMIKX"))
        iImeArtMIKY = Konv.ObjVoInt(Zemi.ZemiKonfig("ImeArtMIKY"))
        iKolicMIKX = Konv.ObjVoInt(Zemi.ZemiKonfig("KolicMIKX"))
        iKolicMIKY = Konv.ObjVoInt(Zemi.ZemiKonfig("KolicMIKY"))
        iBarKodMIKX = Konv.ObjVoInt(Zemi.ZemiKonfig("BarKodMIKX"))
        iBarKOdMIKY = Konv.ObjVoInt(Zemi.ZemiKonfig("BarKodMIKY"))
        iLotBrMIKX = Konv.ObjVoInt(Zemi.ZemiKonfig("LotBrMIKX"))
        iLotBrMIKY = Konv.ObjVoInt(Zemi.ZemiKonfig("LotBrMIKY"))
        iRokMIKX = Konv.ObjVoInt(Zemi.ZemiKonfig("RokMIKX"))
        iRokMIKY = Konv.ObjVoInt(Zemi.ZemiKonfig("RokMIKY"))
        iDeklArtMIKX = Konv.ObjVoInt(Zemi.ZemiKonfig("DeklArtMIKX"))
        iDeklArtMIKY = Konv.ObjVoInt(Zemi.ZemiKonfig("DeklArtMIKY"))
        '-----Etiketa LANRAVAN #2
        bBrEtikHorLANRAVAN2 = Konv.TxtVoInt(Zemi.ZemiKonfig("BrEtikHorLANRAVAN2"))
        ' Second stored LANRAVAN layout. Only this one has name, logo and nomenclature positions.
        bBrEtikVertLANRAVAN2 = Konv.TxtVoInt(Zemi.ZemiKonfig("BrEtikVertLANRAVAN2"))
        bEtikHorOffLANRAVAN2 = Konv.TxtVoInt(Zemi.ZemiKonfig("EtikHorOffLANRAVAN2"))
        bEtikVertOffLANRAVAN2 = Konv.TxtVoInt(Zemi.ZemiKonfig("EtikVertOffLANRAVAN2"))
        iTMargLANRAVAN2 = Konv.TxtVoInt(Zemi.ZemiKonfig("TMargLANRAVAN2"))
        iLMargLANRAVAN2 = Konv.TxtVoInt(Zemi.ZemiKonfig("LMargLANRAVAN2"))
        iVisBarLANRAVAN2 = Konv.TxtVoSingle(Zemi.ZemiKonfig("VisinaBarLANRAVAN2"))
        iSirBarLANRAVAN2 = Konv.TxtVoSingle(Zemi.ZemiKonfig("SirinaBarLANRAVAN2"))
        bRectImeSirLANRAVAN2 = Konv.TxtVoInt(Zemi.ZemiKonfig("RectImeSirLANRAVAN2"))
        bRectImeVisLANRAVAN2 = Konv.TxtVoInt(Zemi.ZemiKonfig("RectImeVisLANRAVAN2"))
        FontImeArtLANRAVAN2 = Konv.ObjVoStr(Zemi.ZemiKonfig("FontImeArtLANRAVAN2"))
        GFontImeArtLANRAVAN2 = Konv.TxtVoSingle(Zemi.ZemiKonfig("GFontImeArtLANRAVAN2"))
        FontKolicLANRAVAN2 = Konv.ObjVoStr(Zemi.ZemiKonfig("FontKolicLANRAVAN2"))
        GFontKolicLANRAVAN2 = Konv.TxtVoSingle(Zemi.ZemiKonfig("GFontKolicLANRAVAN2"))
        iImeArtMIKX2 = Konv.ObjVoInt(Zemi.ZemiKonfig("ImeArtMIKX2"))
        iImeArtMIKY2 = Konv.ObjVoInt(Zemi.ZemiKonfig("ImeArtMIKY2"))
        iKolicMIKX2 = Konv.ObjVoInt(Zemi.ZemiKonfig("KolicMIKX2"))
        iKolicMIKY2 = Konv.ObjVoInt(Zemi.ZemiKonfig("KolicMIKY2"))
        iBarKodMIKX2 = Konv.ObjVoInt(Zemi.ZemiKonfig("BarKodMIKX2"))
        iBarKOdMIKY2 = Konv.ObjVoInt(Zemi.ZemiKonfig("BarKodMIKY2"))
        iLotBrMIKX2 = Konv.ObjVoInt(Zemi.ZemiKonfig("LotBrMIKX2"))
        iLotBrMIKY2 = Konv.ObjVoInt(Zemi.ZemiKonfig("LotBrMIKY2"))
        iRokMIKX2 = Konv.ObjVoInt(Zemi.ZemiKonfig("RokMIKX2"))
        iRokMIKY2 = Konv.ObjVoInt(Zemi.ZemiKonfig("RokMIKY2"))
        iDeklArtMIKX2 = Konv.ObjVoInt(Zemi.ZemiKonfig("DeklArtMIKX2"))
        iDeklArtMIKY2 = Konv.ObjVoInt(Zemi.ZemiKonfig("DeklArtMIKY2"))
        iNomMIKX2 = Konv.ObjVoInt(Zemi.ZemiKonfig("NomMIKX2"))
        iNomMIKY2 = Konv.ObjVoInt(Zemi.ZemiKonfig("NomMIKY2"))
        PecNomLANRAVAN2 = Konv.ObjVoStr(Zemi.ZemiKonfig("PecNomLANRAVAN2"))
        PecEAN13LANRAVAN2 = Konv.ObjVoStr(Zemi.ZemiKonfig("PecEAN13LANRAVAN2"))
        FontImePretLANRAVAN2 = Konv.ObjVoStr(Zemi.ZemiKonfig("FontImePretLANRAVAN2"))
        GFontImePretLANRAVAN2 = Konv.TxtVoSingle(Zemi.ZemiKonfig("GFontImePretLANRAVAN2"))
        bRectImePretSirLANRAVAN2 = Konv.TxtVoInt(Zemi.ZemiKonfig("RectImePretSirLANRAVAN2"))
        bRectImePretVisLANRAVAN2 = Konv.TxtVoInt(Zemi.ZemiKonfig("RectImePretVisLANRAVAN2"))
        iImePretMIKX2 = Konv.ObjVoInt(Zemi.ZemiKonfig("ImePretMIKX2"))
        iImePretMIKY2 = Konv.ObjVoInt(Zemi.ZemiKonfig("ImePretMIKY2"))
        iLogoMIKX2 = Konv.ObjVoInt(Zemi.ZemiKonfig("LogoMIKX2"))
        iLogoMIKY2 = Konv.ObjVoInt(Zemi.ZemiKonfig("LogoMIKY2"))
        ' These two are reset to zero here rather than read from configuration.
        slobBrEtikHor = 0
        slobBrEtikVert = 0
        '-----Etiketa Kor
        bBrEtikHorKor = Konv.TxtVoInt(Zemi.ZemiKonfig("BrEtikHorKor"))
        bBrEtikVertKor = Konv.TxtVoInt(Zemi.ZemiKonfig("BrEtikVertKor"))
        bEtikHorOffKor = Konv.TxtVoInt(Zemi.ZemiKonfig("EtikHorOffKor"))
        bEtikVertOffKor = Konv.TxtVoInt(Zemi.ZemiKonfig("EtikVertOffKor"))
        iTMargKor = Konv.TxtVoInt(Zemi.ZemiKonfig("TMargKor"))
        iLMargKor = Konv.TxtVoInt(Zemi.ZemiKonfig("LMargKor"))
        bRectImeSirKor = Konv.TxtVoInt(Zemi.ZemiKonfig("RectImeSirKor"))
        bRectImeVisKor = Konv.TxtVoInt(Zemi.ZemiKonfig("RectImeVisKor"))
        FontKor = Konv.ObjVoStr(Zemi.ZemiKonfig("FontKor"))
        GFontKor = Konv.TxtVoSingle(Zemi.ZemiKonfig("GFontKor"))
        iKorX = Konv.ObjVoInt(Zemi.ZemiKonfig("KorX"))
        iKorY = Konv.ObjVoInt(Zemi.ZemiKonfig("KorY"))
        iRbrKorX = Konv.ObjVoInt(Zemi.ZemiKonfig("RbrKorX"))
        iRbrKorY = Konv.ObjVoInt(Zemi.ZemiKonfig("RbrKorY"))
        '-----Etiketa F
        bBrEtikHorF = Konv.TxtVoInt(Zemi.ZemiKonfig("BrEtikHorF"))
        bBrEtikVertF = Konv.TxtVoInt(Zemi.ZemiKonfig("BrEtikVertF"))
        bEtikHorOffF = Konv.TxtVoInt(Zemi.ZemiKonfig("EtikHorOffF"))
        bEtikVertOffF = Konv.TxtVoInt(Zemi.ZemiKonfig("EtikVertOffF"))
        iSifArtXF = Konv.TxtVoInt(Zemi.ZemiKonfig("SifArtLMargF"))
        iImeArtXF = Konv.TxtVoInt(Zemi.ZemiKonfig("ImeArtLMargF"))
        iDenariXF = Konv.TxtVoInt(Zemi.ZemiKonfig("DenariLMargF"))
        iPariXF = Konv.TxtVoInt(Zemi.ZemiKonfig("PariLMargF"))
        iSifBarXF = Konv.TxtVoInt(Zemi.ZemiKonfig("SifBarLMargF"))
        iSifArtYF = Konv.TxtVoInt(Zemi.ZemiKonfig("SifArtYF"))
        iImeArtYF = Konv.TxtVoInt(Zemi.ZemiKonfig("ImeArtYF"))
        iDenariYF = Konv.TxtVoInt(Zemi.ZemiKonfig("DenariYF"))
        iPariYF = Konv.TxtVoInt(Zemi.ZemiKonfig("PariYF"))
        iSifBarYF = Konv.TxtVoInt(Zemi.ZemiKonfig("SifBarYF"))
        FontImeArtF = Konv.ObjVoStr(Zemi.ZemiKonfig("FontImeArtF"))
        GFontImeArtF = Konv.TxtVoSingle(Zemi.ZemiKonfig("GFontImeArtF"))
        FontCenaF = Konv.ObjVoStr(Zemi.ZemiKonfig("FontCenaF"))
        GFontCenaF = Konv.TxtVoSingle(Zemi.ZemiKonfig("GFontCenaF"))
        iSlikaXF = Konv.TxtVoInt(Zemi.ZemiKonfig("SlikaXF"))
        iSlikaYF = Konv.TxtVoInt(Zemi.ZemiKonfig("SlikaYF"))
        iTekstXF = Konv.TxtVoInt(Zemi.ZemiKonfig("TekstXF"))
        iTekstYF = Konv.TxtVoInt(Zemi.ZemiKonfig("TekstYF"))
        FontTekstF = Konv.ObjVoStr(Zemi.ZemiKonfig("FontTekstF"))
        GFontTekstF = Konv.TxtVoSingle(Zemi.ZemiKonfig("GFontTekstF"))
        iSirImeArtF = Konv.TxtVoInt(Zemi.ZemiKonfig("SirImeArtF"))
        iVisImeArtF = Konv.TxtVoInt(Zemi.ZemiKonfig("VisImeArtF"))
        iSirTekstF = Konv.TxtVoInt(Zemi.ZemiKonfig("SirTekstF"))
        iVisTekstF = Konv.TxtVoInt(Zemi.ZemiKonfig("VisTekstF"))
        OrientF = Konv.ObjVoStr(Zemi.ZemiKonfig("OrientF"))
        PecSifArtF = Konv.ObjVoStr(Zemi.ZemiKonfig("PecSifArtF"))
        '-----Etiketa G
        iSifArtXG = Konv.TxtVoInt(Zemi.ZemiKonfig("SifArtLMargG"))
        iImeArtXG = Konv.TxtVoInt(Zemi.ZemiKonfig("ImeArtLMargG"))
        iDenariXG = Konv.TxtVoInt(Zemi.ZemiKonfig("DenariLMargG"))
        iPariXG = Konv.TxtVoInt(Zemi.ZemiKonfig("PariLMargG"))
        iSifBarXG = Konv.TxtVoInt(Zemi.ZemiKonfig("SifBarLMargG"))
        iPakuvXG = Konv.TxtVoInt(Zemi.ZemiKonfig("PakuvG"))
        iSifArtYG = Konv.TxtVoInt(Zemi.ZemiKonfig("SifArtYG"))
        iImeArtYG = Konv.TxtVoInt(Zemi.ZemiKonfig("ImeArtYG"))
        iDenariYG = Konv.TxtVoInt(Zemi.ZemiKonfig("DenariYG"))
        iPariYG = Konv.TxtVoInt(Zemi.ZemiKonfig("PariYG"))
        iSifBarYG = Konv.TxtVoInt(Zemi.ZemiKonfig("SifBarYG"))
        iPakuvYG = Konv.TxtVoInt(Zemi.ZemiKonfig("PakuvYG"))
        FontImeArtG = Konv.ObjVoStr(Zemi.ZemiKonfig("FontImeArtG"))
        GFontImeArtG = Konv.TxtVoSingle(Zemi.ZemiKonfig("GFontImeArtG"))
        FontDenPariG = Konv.ObjVoStr(Zemi.ZemiKonfig("FontDenPariG"))
        GFontDenG = Konv.TxtVoSingle(Zemi.ZemiKonfig("GFontDenG"))
        GFontPariG = Konv.TxtVoSingle(Zemi.ZemiKonfig("GFontPariG"))
        FontSifArtPakuvG = Konv.ObjVoStr(Zemi.ZemiKonfig("FontSifArtPakuvG"))
        GFontSifArtPakuvG = Konv.TxtVoSingle(Zemi.ZemiKonfig("GFontSifArtPakuvG"))
        iSlobTekstXG = Konv.TxtVoInt(Zemi.ZemiKonfig("SlobTekstLMargG"))
        iSlobTekstYG = Konv.TxtVoInt(Zemi.ZemiKonfig("SlobTekstYG"))
        bRectImeSirG = Konv.TxtVoInt(Zemi.ZemiKonfig("RectImeSirG"))
        bRectImeVisG = Konv.TxtVoInt(Zemi.ZemiKonfig("RectImeVisG"))
        bBrEtikHorG = Konv.TxtVoInt(Zemi.ZemiKonfig("BrEtikHorG"))
        bBrEtikVertG = Konv.TxtVoInt(Zemi.ZemiKonfig("BrEtikVertG"))
        bEtikHorOffG = Konv.TxtVoInt(Zemi.ZemiKonfig("EtikHorOffG"))
        bEtikVertOffG = Konv.TxtVoInt(Zemi.ZemiKonfig("EtikVertOffG"))
        bRectDenSirG = Konv.TxtVoInt(Zemi.ZemiKonfig("RectDenSirG"))
        bRectDenVisG = Konv.TxtVoInt(Zemi.ZemiKonfig("RectDenVisG"))
        'Prefix za sokrateni MK
        Prefix_MKProiz = Konv.ObjVoStr(Zemi.ZemiKonfig("Prefix_MKProiz"))
        Prefix_MKZaSite = Konv.ObjVoStr(Zemi.ZemiKonfig("Prefix_MKZaSite"))
        sokriValuta = Konv.ObjVoStr(Zemi.ZemiKonfig("SokriValuta"))
        sokriDeni = Konv.ObjVoStr(Zemi.ZemiKonfig("SokriDeni"))
        ' The price titles pair up the same way as the tax flags: the MalCena title comes from
        ' CenaNaslov2, matching Cena2SoDanok, and the DogCena title comes from CenaNaslov1,
        ' matching Cena1SoDanok.
        ImeMalCena = TekParam.CenaNaslov2
        ImeDogCena = TekParam.CenaNaslov1
        ImeGotCena = TekParam.CenaNaslov3
        ImeSpeCena = TekParam.CenaNaslovSpe
        ' These printing switches start as Da, but bPecIme, bPecBarKod and bPecDekl are
        ' overwritten from the parameters after validation. They keep Da only when the constructor
        ' exits early.
        bDaliCoveckiZnaci = True
        bGoleminaFont = 9
        bImeFont = TekProm.fontTekNum
        bOffYPredCovecki = 2
        bPecIme = DaNe.Da
        bPecBarKod = DaNe.Da
        bPecDekl = DaNe.Da
        ' The table has 103 rows, indexed 0 to 102. The first number in each row always equals its
        ' row index, followed by six more numbers. Rows are accessed by index, so their order must
        ' not change.
        aSiteCode = New Integer(102)() {}
        aSiteCode(0) = New Integer() {0, 1, 2, 4, 2, 8, 2}
        aSiteCode(1) = New Integer() {1, 1, 2, 5, 2, 8, 2}
        aSiteCode(2) = New Integer() {2, 1, 2, 5, 2, 9, 2}
        aSiteCode(3) = New Integer() {3, 1, 1, 4, 1, 7, 2}
        aSiteCode(4) = New Integer() {4, 1, 1, 4, 1, 8, 2}
        aSiteCode(5) = New Integer() {5, 1, 1, 5, 1, 8, 2}
        aSiteCode(6) = New Integer() {6, 1, 1, 4, 2, 8, 1}
        aSiteCode(7) = New Integer() {7, 1, 1, 4, 2, 9, 1}
        aSiteCode(8) = New Integer() {8, 1, 1, 5, 2, 9, 1}
        aSiteCode(9) = New Integer() {9, 1, 2, 5, 1, 8, 1}
        aSiteCode(10) = New Integer() {10, 1, 2, 5, 1, 9, 1}
        aSiteCode(11) = New Integer() {11, 1, 2, 6, 1, 9, 1}
        aSiteCode(12) = New Integer() {12, 1, 1, 3, 2, 7, 3}
        aSiteCode(13) = New Integer() {13, 1, 1, 4, 2, 7, 3}
        aSiteCode(14) = New Integer() {14, 1, 1, 4, 2, 8, 3}
        aSiteCode(15) = New Integer() {15, 1, 1, 3, 3, 8, 2}
        aSiteCode(16) = New Integer() {16, 1, 1, 4, 3, 8, 2}
        aSiteCode(17) = New Integer() {17, 1, 1, 4, 3, 9, 2}
        aSiteCode(18) = New Integer() {18, 1, 2, 5, 3, 10, 1}
        aSiteCode(19) = New Integer() {19, 1, 2, 5, 1, 7, 3}
        aSiteCode(20) = New Integer() {20, 1, 2, 5, 1, 8, 3}
        aSiteCode(21) = New Integer() {21, 1, 2, 4, 3, 9, 1}
        aSiteCode(22) = New Integer() {22, 1, 2, 5, 3, 9, 1}
        aSiteCode(23) = New Integer() {23, 1, 3, 5, 2, 8, 3}
        aSiteCode(24) = New Integer() {24, 1, 3, 5, 1, 8, 2}
        aSiteCode(25) = New Integer() {25, 1, 3, 6, 1, 8, 2}
        aSiteCode(26) = New Integer() {26, 1, 3, 6, 1, 9, 2}
        aSiteCode(27) = New Integer() {27, 1, 3, 5, 2, 9, 1}
        aSiteCode(28) = New Integer() {28, 1, 3, 6, 2, 9, 1}
        aSiteCode(29) = New Integer() {29, 1, 3, 6, 2, 10, 1}
        aSiteCode(30) = New Integer() {30, 1, 2, 4, 2, 7, 2}
        aSiteCode(31) = New Integer() {31, 1, 2, 4, 2, 9, 2}
        aSiteCode(32) = New Integer() {32, 1, 2, 6, 2, 9, 2}
        aSiteCode(33) = New Integer() {33, 1, 1, 3, 1, 7, 2}
        aSiteCode(34) = New Integer() {34, 1, 1, 5, 1, 7, 2}
        aSiteCode(35) = New Integer() {35, 1, 1, 5, 1, 9, 2}
        aSiteCode(36) = New Integer() {36, 1, 1, 3, 2, 8, 1}
        aSiteCode(37) = New Integer() {37, 1, 1, 5, 2, 8, 1}
        aSiteCode(38) = New Integer() {38, 1, 1, 5, 2, 10, 1}
        aSiteCode(39) = New Integer() {39, 1, 2, 4, 1, 8, 1}
        aSiteCode(40) = New Integer() {40, 1, 2, 6, 1, 8, 1}
        aSiteCode(41) = New Integer() {41, 1, 2, 6, 1, 10, 1}
        aSiteCode(42) = New Integer() {42, 1, 1, 3, 2, 6, 3}
        aSiteCode(43) = New Integer() {43, 1, 1, 3, 2, 8, 3}
        aSiteCode(44) = New Integer() {44, 1, 1, 5, 2, 8, 3}
        aSiteCode(45) = New Integer() {45, 1, 1, 3, 3, 7, 2}
        aSiteCode(46) = New Integer() {46, 1, 1, 3, 3, 9, 2}
        aSiteCode(47) = New Integer() {47, 1, 1, 5, 3, 9, 2}
        aSiteCode(48) = New Integer() {48, 1, 3, 5, 3, 9, 2}
        aSiteCode(49) = New Integer() {49, 1, 2, 4, 1, 8, 3}
        aSiteCode(50) = New Integer() {50, 1, 2, 6, 1, 8, 3}
        aSiteCode(51) = New Integer() {51, 1, 2, 4, 3, 8, 1}
        aSiteCode(52) = New Integer() {52, 1, 2, 4, 3, 10, 1}
        aSiteCode(53) = New Integer() {53, 1, 2, 4, 3, 8, 3}
        aSiteCode(54) = New Integer() {54, 1, 3, 5, 1, 7, 2}
        aSiteCode(55) = New Integer() {55, 1, 3, 5, 1, 9, 2}
        aSiteCode(56) = New Integer() {56, 1, 3, 7, 1, 9, 2}
        aSiteCode(57) = New Integer() {57, 1, 3, 5, 2, 8, 1}
        aSiteCode(58) = New Integer() {58, 1, 3, 5, 2, 10, 1}
        aSiteCode(59) = New Integer() {59, 1, 3, 7, 2, 10, 1}
        aSiteCode(60) = New Integer() {60, 1, 3, 5, 4, 10, 1}
        aSiteCode(61) = New Integer() {61, 1, 2, 5, 1, 10, 1}
        aSiteCode(62) = New Integer() {62, 1, 4, 8, 1, 10, 1}
        aSiteCode(63) = New Integer() {63, 1, 1, 3, 1, 6, 2}
        aSiteCode(64) = New Integer() {64, 1, 1, 3, 1, 8, 2}
        aSiteCode(65) = New Integer() {65, 1, 1, 4, 1, 6, 2}
        aSiteCode(66) = New Integer() {66, 1, 1, 4, 1, 9, 2}
        aSiteCode(67) = New Integer() {67, 1, 1, 6, 1, 8, 2}
        aSiteCode(68) = New Integer() {68, 1, 1, 6, 1, 9, 2}
        aSiteCode(69) = New Integer() {69, 1, 1, 3, 2, 7, 1}
        aSiteCode(70) = New Integer() {70, 1, 1, 3, 2, 9, 1}
        aSiteCode(71) = New Integer() {71, 1, 1, 4, 2, 7, 1}
        aSiteCode(72) = New Integer() {72, 1, 1, 4, 2, 10, 1}
        aSiteCode(73) = New Integer() {73, 1, 1, 6, 2, 9, 1}
        aSiteCode(74) = New Integer() {74, 1, 1, 6, 2, 10, 1}
        aSiteCode(75) = New Integer() {75, 1, 2, 7, 1, 10, 1}
        aSiteCode(76) = New Integer() {76, 1, 2, 5, 1, 7, 1}
        aSiteCode(77) = New Integer() {77, 1, 4, 6, 3, 10, 1}
        aSiteCode(78) = New Integer() {78, 1, 2, 7, 1, 9, 1}
        aSiteCode(79) = New Integer() {79, 1, 1, 5, 4, 10, 1}
        aSiteCode(80) = New Integer() {80, 1, 1, 3, 1, 6, 4}
        aSiteCode(81) = New Integer() {81, 1, 1, 4, 1, 6, 4}
        aSiteCode(82) = New Integer() {82, 1, 1, 4, 1, 7, 4}
        aSiteCode(83) = New Integer() {83, 1, 1, 3, 4, 9, 1}
        aSiteCode(84) = New Integer() {84, 1, 1, 4, 4, 9, 1}
        aSiteCode(85) = New Integer() {85, 1, 1, 4, 4, 10, 1}
        aSiteCode(86) = New Integer() {86, 1, 4, 6, 1, 9, 1}
        aSiteCode(87) = New Integer() {87, 1, 4, 7, 1, 9, 1}
        aSiteCode(88) = New Integer() {88, 1, 4, 7, 1, 10, 1}
        aSiteCode(89) = New Integer() {89, 1, 2, 4, 2, 7, 4}
        aSiteCode(90) = New Integer() {90, 1, 2, 4, 4, 9, 2}
        aSiteCode(91) = New Integer() {91, 1, 4, 6, 2, 9, 2}
        aSiteCode(92) = New Integer() {92, 1, 1, 3, 1, 5, 4}
        aSiteCode(93) = New Integer() {93, 1, 1, 3, 1, 7, 4}
        aSiteCode(94) = New Integer() {94, 1, 1, 5, 1, 7, 4}
        aSiteCode(95) = New Integer() {95, 1, 1, 3, 4, 8, 1}
        aSiteCode(96) = New Integer() {96, 1, 1, 3, 4, 10, 1}
        aSiteCode(97) = New Integer() {97, 1, 4, 6, 1, 8, 1}
        aSiteCode(98) = New Integer() {98, 1, 4, 6, 1, 10, 1}
        aSiteCode(99) = New Integer() {99, 1, 1, 3, 3, 7, 4}
        aSiteCode(100) = New Integer() {100, 1, 1, 3, 4, 8, 3}
        aSiteCode(101) = New Integer() {101, 1, 3, 5, 1, 7, 4}
        aSiteCode(102) = New Integer() {102, 1, 4, 6, 1, 8, 3}
        ' The three start rows carry 103, 104 and 105 as their first number, continuing the
        ' aSiteCode numbering. aShiftB is identical to aSiteCode(100) and aShiftC to
        ' aSiteCode(99).
        aStartA = New Integer() {103, 1, 2, 4, 1, 9, 1}
        aStartB = New Integer() {104, 1, 2, 4, 1, 7, 1}
        aStartC = New Integer() {105, 1, 2, 4, 1, 7, 3}
        ' aStop and aTerm both start with 0, unlike the numbered rows. aTerm has only three
        ' non-zero leading values.
        aStop = New Integer() {0, 1, 2, 6, 3, 10, 1}
        aTerm = New Integer() {0, 1, 2, 0, 0, 0, 0}
        aShiftB = New Integer() {100, 1, 1, 3, 4, 8, 3}
        aShiftC = New Integer() {99, 1, 1, 3, 3, 7, 4}
        ' Ten seven-character strings of 0 and 1, one per decimal digit at the matching index.
        ' Together with LeftHand_Even, Right_Hand and Parity, they form a digit-indexed pattern
        ' set.
        LeftHand_Odd = New String(9) {} ' Lijeva Ruka
        LeftHand_Odd(0) = "0001101"
        LeftHand_Odd(1) = "0011001"
        LeftHand_Odd(2) = "0010011"
        LeftHand_Odd(3) = "0111101"
        LeftHand_Odd(4) = "0100011"
        LeftHand_Odd(5) = "0110001"
        LeftHand_Odd(6) = "0101111"
        LeftHand_Odd(7) = "0111011"
        LeftHand_Odd(8) = "0110111"
        LeftHand_Odd(9) = "0001011"
        ' A second seven-character pattern per digit. Which of the two left-hand sets applies to a
        ' digit is chosen by the letters in Parity.
        LeftHand_Even = New String(9) {}
        LeftHand_Even(0) = "0100111" ' Lijeva Ruka ( Vo slucaj da parnost e Even )
        LeftHand_Even(1) = "0110011"
        LeftHand_Even(2) = "0011011"
        LeftHand_Even(3) = "0100001"
        LeftHand_Even(4) = "0011101"
        LeftHand_Even(5) = "0111001"
        LeftHand_Even(6) = "0000101"
        LeftHand_Even(7) = "0010001"
        LeftHand_Even(8) = "0001001"
        LeftHand_Even(9) = "0010111"
        ' Third seven-character pattern per digit. Per the existing comment, this set is used in
        ' every case, independent of parity.
        Right_Hand = New String(9) {}
        Right_Hand(0) = "1110010" ' Desnata Ruka vo site slucai.
        Right_Hand(1) = "1100110"
        Right_Hand(2) = "1101100"
        Right_Hand(3) = "1000010"
        Right_Hand(4) = "1011100"
        Right_Hand(5) = "1001110"
        Right_Hand(6) = "1010000"
        Right_Hand(7) = "1000100"
        Right_Hand(8) = "1001000"
        Right_Hand(9) = "1110100"
        ' Each entry is six letters, each either O or E, indexed by digit. Entry 0 is all O. The
        ' strings must stay exactly six letters long.
        Parity = New String(9) {}
        Parity(0) = "OOOOOO" ' vo ovie 2 kodovi tie vrednosta zavisat od parnosta.Pogledni srediti test -i
        Parity(1) = "OOEOEE"
        Parity(2) = "OOEEOE"
        Parity(3) = "OOEEEO"
        Parity(4) = "OEOOEE"
        Parity(5) = "OEEOOE"
        Parity(6) = "OEEEOO"
        Parity(7) = "OEOEOE"
        Parity(8) = "OEOEEO"
        Parity(9) = "OEEOEO"
        ' Chr(34) is spliced in because a double quote cannot appear inside a string literal
        ' undoubled. The string runs through printable ASCII from space to tilde with no gaps, so
        ' a character's position equals its code minus 32. For example, "A" (65) sits at index 33.
        sKarakteri = " !" + Chr(34) + "#$%&'()*+,-./0123456789:;<=>?@ABCDEFGHIJKLMNOPQRSTUVWXYZ[\]^_`abcdefghijklmnopqrstuvwxyz{|}~"
        ' The table has 106 entries, indexed 0 to 105. Each is an eleven-character string of 1 and
        ' 0, so the index range matches the 0 to 105 numbering used in aSiteCode and the start
        ' rows.
        Code_B = New String(105) {}
        Code_B(0) = "11011001100"
        Code_B(1) = "11001101100"
        Code_B(2) = "11001100110"
        Code_B(3) = "10010011000"
        Code_B(4) = "10010001100"
        Code_B(5) = "10001001100"
        Code_B(6) = "10011001000"
        Code_B(7) = "10011000100"
        Code_B(8) = "10001100100"
        Code_B(9) = "11001001000"
        Code_B(10) = "11001000100"
        Code_B(11) = "11000100100"
        Code_B(12) = "10110011100"
        Code_B(13) = "10011011100"
        Code_B(14) = "10011001110"
        Code_B(15) = "10111001100"
        Code_B(16) = "10011101100"
        Code_B(17) = "10011100110"
        Code_B(18) = "11001110010"
        Code_B(19) = "11001011100"
        Code_B(20) = "11001001110"
        Code_B(21) = "11011100100"
        Code_B(22) = "11001110100"
        Code_B(23) = "11101101110"
        Code_B(24) = "11101001100"
        Code_B(25) = "11100101100"
        Code_B(26) = "11100100110"
        Code_B(27) = "11101100100"
        Code_B(28) = "11100110100"
        Code_B(29) = "11100110010"
        Code_B(30) = "11011011000"
        Code_B(31) = "11011000110"
        Code_B(32) = "11000110110"
        Code_B(33) = "10100011000"
        Code_B(34) = "10001011000"
        Code_B(35) = "10001000110"
        Code_B(36) = "10110001000"
        Code_B(37) = "10001101000"
        Code_B(38) = "10001100010"
        Code_B(39) = "11010001000"
        Code_B(40) = "11000101000"
        Code_B(41) = "11000100010"
        Code_B(42) = "10110111000"
        Code_B(43) = "10110001110"
        Code_B(44) = "10001101110"
        Code_B(45) = "10111011000"
        Code_B(46) = "10111000110"
        Code_B(47) = "10001110110"
        Code_B(48) = "11101110110"
        Code_B(49) = "11010001110"
        Code_B(50) = "11000101110"
        Code_B(51) = "11011101000"
        Code_B(52) = "11011100010"
        Code_B(53) = "11011101110"
        Code_B(54) = "11101011000"
        Code_B(55) = "11101000110"
        Code_B(56) = "11100010110"
        Code_B(57) = "11101101000"
        Code_B(58) = "11101100010"
        Code_B(59) = "11100011010"
        Code_B(60) = "11101111010"
        Code_B(61) = "11001000010"
        Code_B(62) = "11110001010"
        Code_B(63) = "10100110000"
        Code_B(64) = "10100001100"
        Code_B(65) = "10010110000"
        Code_B(66) = "10010000110"
        Code_B(67) = "10000101100"
        Code_B(68) = "10000100110"
        Code_B(69) = "10110010000"
        Code_B(70) = "10110000100"
        Code_B(71) = "10011010000"
        Code_B(72) = "10011000010"
        Code_B(73) = "10000110100"
        Code_B(74) = "10000110010"
        Code_B(75) = "11000010010"
        Code_B(76) = "11001010000"
        Code_B(77) = "11110111010"
        Code_B(78) = "11000010100"
        Code_B(79) = "10001111010"
        Code_B(80) = "10100111100"
        Code_B(81) = "10010111100"
        Code_B(82) = "10010011110"
        Code_B(83) = "10111100100"
        Code_B(84) = "10011110100"
        Code_B(85) = "10011110010"
        Code_B(86) = "11110100100"
        Code_B(87) = "11110010100"
        Code_B(88) = "11110010010"
        Code_B(89) = "11011011110"
        Code_B(90) = "11011110110"
        Code_B(91) = "11110110110"
        Code_B(92) = "10101111000"
        Code_B(93) = "10100011110"
        Code_B(94) = "10001011110"
        Code_B(95) = "10111101000"
        Code_B(96) = "10111100010"
        Code_B(97) = "11110101000"
        Code_B(98) = "11110100010"
        Code_B(99) = "10111011110"
        Code_B(100) = "10111101110"
        Code_B(101) = "11101011110"
        Code_B(102) = "11110101110"
        Code_B(103) = "11010000100"
        Code_B(104) = "11010010000"
        Code_B(105) = "11010011100"
        ' Every layout keeps its own horizontal/vertical position counter pair, and all of them
        ' start at zero. iBrojac and iBrojacDosegaVkupno also start from zero for each new form.
        iBrojac = 0
        iBrojacDosegaVkupno = 0
        iBrEtikHor = 0
        iBrEtikVert = 0
        iBrEtikHorFriz = 0
        iBrEtikVertFriz = 0
        iBrEtikHorK = 0
        iBrEtikVertK = 0
        iBrEtikHorDe = 0
        iBrEtikVertDe = 0
        iBrEtikHor128B = 0
        iBrEtikVert128B = 0
        iBrEtikHorLANRAVAN = 0
        iBrEtikVertLANRAVAN = 0
        iBrEtikHorLANRAVAN2 = 0
        iBrEtikVertLANRAVAN2 = 0
        iBrEtikHorKor = 0
        iBrEtikVertKor = 0
        iBrEtikHorD = 0
        iBrEtikVertD = 0
        iBrEtikHorA = 0
        iBrEtikVertA = 0
        iBrEtikHorBA = 0
        iBrEtikVertBA = 0
        iBrEtikHorB = 0
        iBrEtikVertB = 0
        iBrEtikHorS = 0
        iBrEtikVertS = 0
        iBrEtikHorG = 0
        iBrEtikVertG = 0
        ' definiranje na kj'e se pecati etiketata (matr'ca ?)
        bBrojacEtik = bBrEtikHor * bBrEtikVert
        bBrojacEtikFriz = bBrEtikHorFriz * bBrEtikVertFriz
        bBrojacEtikK = bBrEtikHorK * bBrEtikVertK
        iOdEtikBr = 0
        ' fKirGol uses TekProm.fontTek and fLatMal uses TekProm.fontTekNum. The two large fonts
        ' are fixed to Arial Narrow Bold at 42 and 21 points, independent of configuration.
        fKirGol = New System.Drawing.Font(TekProm.fontTek, 16, FontStyle.Regular)
        fLatMal = New System.Drawing.Font(TekProm.fontTekNum, 8, FontStyle.Regular)
        fLatGol = New System.Drawing.Font("Arial Narrow", 42, FontStyle.Bold)
        fLatMid = New System.Drawing.Font("Arial Narrow", 21, FontStyle.Bold)
        Dim DatBroj As Long
        Dim DatBroj1 As Long
        Dim AdoComm As SqlClient.SqlCommand
        Dim BrRed As Integer
        Dim bModu As Long
        Dim AdoRs As SqlClient.SqlDataReader
        Dim CenaDogled1 As String
        ' Default procedure. It is replaced only when the caller asks for the price-difference
        ' mode through ZgolNamCeni.
        Dim ProcedureName As String = "sp_StavkiPoDok"
        Dim ZgolNam As String = ""
        Dim Cena1SoDanok As String
        Dim Cena2SoDanok As String

        ' The three document keys are checked one at a time, each with its own message. Leaving
        ' here means no query runs and PecatiOpst is never called. When the organisational unit is
        ' missing, bVoForm is not assigned either.
        If SifOrgEd = "" Then
            Msg.Por("VnOrgEd")
            Exit Sub
        End If

        ' Stored in a field so the read loop can poll SakaPrekin on the calling form and stop
        ' early.
        bVoForm = VoForma

        If SifraDok = "" Then
            Msg.Por("VnTipDok")
            Exit Sub
        End If
        If BrojDok = "" Then
            Msg.Por("VnBrDok")
            Exit Sub
        End If

        ' Any value other than Nisto switches to the price-difference procedure, which is also the
        ' only case where @ZgolNam is sent.
        If ZgolNamCeni <> DaNe.Nisto Then
            ProcedureName = "sp_PecEtik_RazlCeni"
        End If
        ' Da maps to "Z" and Ne maps to "N", the value passed as @ZgolNam.
        If ZgolNamCeni = DaNe.Da Then
            ZgolNam = "Z"
        ElseIf ZgolNamCeni = DaNe.Ne Then
            ZgolNam = "N"
        End If

        ' These flags decide, per row, whether MalCena and DogCena from the database are taken as
        ' already tax-included or get tax added.
        Cena2SoDanok = TekParam.Cena2SoDanok.ToString.Trim
        Cena1SoDanok = TekParam.Cena1SoDanok.ToString.Trim
        ' Holds the tax-included flag of the price chosen by dKojaCena. It stays "N" for Osnovna
        ' and Kataloska, which do not consult it. Osnovna uses the row's DanMagCena instead, and
        ' Kataloska does no tax split.
        CenaDogled1 = "N"
        If dKojaCena = KojaCena.DogCena Then
            CenaDogled1 = TekParam.Cena1SoDanok.ToString.Trim
        ElseIf dKojaCena = KojaCena.MalCena Then
            CenaDogled1 = TekParam.Cena2SoDanok.ToString.Trim
        ElseIf dKojaCena = KojaCena.GotCena Then
            CenaDogled1 = TekParam.Cena3SoDanok.ToString.Trim
        ElseIf dKojaCena = KojaCena.SpeCena Then
            CenaDogled1 = TekParam.CenaSpeSoDanok.ToString.Trim
        End If

        ' StanCena2 and StanCena1 hold the same flags as Cena2SoDanok and Cena1SoDanok. StanPak
        ' plays the role of CenaDogled1, but for the old price chosen by dKojaCenaSt.
        StanCena2 = TekParam.Cena2SoDanok.ToString.Trim
        StanCena1 = TekParam.Cena1SoDanok.ToString.Trim
        StanPak = "N"
        If dKojaCenaSt = KojaCena.DogCena Then
            StanPak = TekParam.Cena1SoDanok.ToString.Trim
        ElseIf dKojaCenaSt = KojaCena.MalCena Then
            StanPak = TekParam.Cena2SoDanok.ToString.Trim
        ElseIf dKojaCenaSt = KojaCena.GotCena Then
            StanPak = TekParam.Cena3SoDanok.ToString.Trim
        ElseIf dKojaCenaSt = KojaCena.SpeCena Then
            StanPak = TekParam.CenaSpeSoDanok.ToString.Trim
        End If

        ' Only rows whose Rbr lies in this range, inclusive at both ends, produce labels.
        DatBroj = Konv.ObjVoInt64(RbrOd)
        DatBroj1 = Konv.ObjVoInt64(RbrDo)
        ' An upper bound that converts to 0 means no upper limit. For example, RbrOd "5" with
        ' RbrDo "0" takes every row from Rbr 5 onward.
        If DatBroj1 = 0 Then
            DatBroj1 = 999999999999999
        End If
        ' Caller choices are copied into fields so that PecatiOpst and the drawing code can read
        ' them after this constructor returns.
        bKojaEtiketa = sKojaEtiketa
        bPecIme = PecIme
        bPecBarKod = PecBarKod
        bPecDekl = PecDekl
        bSpecOpis = SlTxt
        iiiBrEtik = brEtik
        '----------Zemi promenliva od db---------------------

        AdoComm = New SqlClient.SqlCommand
        With AdoComm

            ' Runs on the shared connection cn as a stored procedure, with the name chosen above.
            .Connection = cn
            .CommandType = CommandType.StoredProcedure
            .CommandText = ProcedureName    'čita dateno na SQL

            ' Parameters are cleared first and then added by name. @ZgolNam is added only for the
            ' price-difference procedure, because sp_StavkiPoDok is called without it.
            .Parameters.Clear()
            If ZgolNamCeni <> DaNe.Nisto Then
                .Parameters.Add(New SqlClient.SqlParameter("@ZgolNam", ZgolNam))
            End If
            ' Organisational unit and document type are sent as Int16 and the document number as
            ' Int, converted from the caller's text.
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OE", Konv.TxtVoInt16(SifOrgEd)))
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Dok", Konv.TxtVoInt16(SifraDok)))
            .Parameters.Add(New SqlClient.SqlParameter("@Broj_Dok", Konv.TxtVoInt(BrojDok)))
            ' An empty customer code is sent as DBNull rather than converted, so the procedure
            ' receives NULL for it.
            If SifraPrim = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Prim", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Prim", Konv.TxtVoInt16(SifraPrim)))
            End If
            ' @Imadodatna is always sent as DBNull from this constructor.
            .Parameters.Add(New SqlClient.SqlParameter("@Imadodatna", DBNull.Value))
        End With
        ' The reader is opened before the Try block. Finally then closes it whether the loop ends
        ' normally, leaves through Exit Do on cancel, or throws.
        AdoRs = AdoComm.ExecuteReader
        Try
        ' Starting at -1 makes the first label index 0. After the loop, BrRed is the label count
        ' minus one, and it stays -1 when no label was produced.
        BrRed = -1
        bLMarg = LMarg
        Do While AdoRs.Read()
            Dim Kol As Decimal
            Dim er As Decimal
            ' Rbr is read for every row. Rows outside the range are skipped entirely and produce
            ' no entries.
            bModu = Konv.ObjVoInt64(AdoRs.Item("Rbr"))
            If bModu >= DatBroj And bModu <= DatBroj1 Then
                ' The quantity is taken as an absolute value, so return lines still print. Any
                ' quantity below 1, including 0 and fractions such as 0.5, becomes 1, and so does
                ' every row when KolicPoDok is Ne. For example, Kolic -3 with brEtik 2 gives 3 × 2
                ' = 6 labels.
                Kol = System.Math.Abs(Konv.ObjVoDec(AdoRs.Item("Kolic")))
                If Kol < 1 Or KolicPoDok = DaNe.Ne Then
                    Kol = 1
                End If
                Kol = Kol * brEtik
                ' The loop counter is Decimal, so fractional totals round down. For example, Kolic
                ' 2.5 with brEtik 1 runs er = 1 and 2, giving 2 labels; with brEtik 2 the total is
                ' 5.0 and gives 5 labels.
                For er = 1 To Kol
                    BrRed = BrRed + 1
                    ' The array grows by one entry per label, and every entry is filled again from
                    ' the same row. Ten labels of one article therefore become ten identical
                    ' entries.
                    ReDim Preserve KojTekstEtiketa(BrRed)
                    KojTekstEtiketa(BrRed).bSif_art = Konv.ObjVoStr(AdoRs.Item("Sifra_Art")).Trim
                    ' Barcode text rules: TAC always uses the article code. BIL uses Nomen and
                    ' falls back to the article code when Nomen is blank. Every other firm uses
                    ' Nomen and falls back only when SifArt_Barkod is "D", otherwise leaving it
                    ' empty.
                    If KojaFirma = "TAC" Then
                        KojTekstEtiketa(BrRed).bSif_bar = KojTekstEtiketa(BrRed).bSif_art
                    ElseIf KojaFirma = "BIL" Then
                        KojTekstEtiketa(BrRed).bSif_bar = Konv.ObjVoStr(AdoRs.Item("Nomen")).Trim
                        If KojTekstEtiketa(BrRed).bSif_bar = "" Then
                            KojTekstEtiketa(BrRed).bSif_bar = KojTekstEtiketa(BrRed).bSif_art
                        End If
                    Else
                        KojTekstEtiketa(BrRed).bSif_bar = Konv.ObjVoStr(AdoRs.Item("Nomen")).Trim
                        If KojTekstEtiketa(BrRed).bSif_bar = "" AndAlso SifArt_Barkod = "D" Then
                            KojTekstEtiketa(BrRed).bSif_bar = KojTekstEtiketa(BrRed).bSif_art
                        End If
                    End If
                    ' Names are stored upper-cased and trimmed. The prefix below is applied after
                    ' upper-casing, so it keeps its configured case.
                    KojTekstEtiketa(BrRed).bImeart = UCase(Konv.ObjVoStr(AdoRs.Item("ImeArt"))).Trim
                    ' The prefix is added when it is non-blank and the barcode text starts with
                    ' "531", or for every article when Prefix_MKZaSite is "D". In the second case
                    ' a blank prefix adds nothing visible.
                    If (Prefix_MKProiz.Trim <> "" AndAlso KojTekstEtiketa(BrRed).bSif_bar.StartsWith("531")) OrElse Prefix_MKZaSite = "D" Then
                        KojTekstEtiketa(BrRed).bImeart = Prefix_MKProiz + KojTekstEtiketa(BrRed).bImeart
                    End If
                    KojTekstEtiketa(BrRed).bImeArt2 = UCase(Konv.ObjVoStr(AdoRs.Item("ImeArt2"))).Trim
                    ' ImaKomerc is read as a multiplier for the package price, and ProcOsn as the
                    ' tax percentage used in every tax conversion below.
                    KojTekstEtiketa(BrRed).bImaKomerc = Konv.ObjVoDouble(AdoRs.Item("ImaKomerc"))
                    KojTekstEtiketa(BrRed).bDDVProc = Konv.ObjVoDouble(AdoRs.Item("ProcOsn"))
                    KojTekstEtiketa(BrRed).bDeklArt = Konv.ObjVoStr(AdoRs.Item("DeklArt")).Trim
                    KojTekstEtiketa(BrRed).bAltImeArt = Konv.ObjVoStr(AdoRs.Item("Alt_Ime")).Trim
                    ' All current-price fields are filled only when prices are to be printed.
                    If PecCeni = DaNe.Da Then
                        ' For Osnovna, the row's own DanMagCena column says whether MagCena
                        ' already includes tax; the global flags are not used here.
                        If dKojaCena = KojaCena.Osnovna Then
                            KojTekstEtiketa(BrRed).bCena = Konv.ObjVoDouble(AdoRs.Item("MagCena"))
                            If Konv.ObjVoStr(AdoRs.Item("DanMagCena")) = "D" Then
                                ' Tax-included source: the net price is divided out and the gross
                                ' price is kept. For example, MagCena 118 at ProcOsn 18 gives 118
                                ' / 1.18 = 100.00 net and 118.00 gross. Without tax included, 100
                                ' gives 100.00 net and 118.00 gross.
                                KojTekstEtiketa(BrRed).bCenaBezDDV = Math.Round(Konv.ObjVoDouble(AdoRs.Item("MagCena")) / (1 + KojTekstEtiketa(BrRed).bDDVProc / 100), 2)
                                KojTekstEtiketa(BrRed).bCenaSoDDV = Math.Round(Konv.ObjVoDouble(AdoRs.Item("MagCena")), 2)
                            Else
                                KojTekstEtiketa(BrRed).bCenaBezDDV = Math.Round(Konv.ObjVoDouble(AdoRs.Item("MagCena")), 2)
                                KojTekstEtiketa(BrRed).bCenaSoDDV = Math.Round(Konv.ObjVoDouble(AdoRs.Item("MagCena")) * (1 + KojTekstEtiketa(BrRed).bDDVProc / 100), 2)
                            End If
                        ElseIf dKojaCena = KojaCena.DogCena Then
                            KojTekstEtiketa(BrRed).bCena = Konv.ObjVoDouble(AdoRs.Item("DogCena"))
                            ' CenaDogled1 holds the flag matching dKojaCena, so in each of these
                            ' named-price branches it decides whether the stored price is gross or
                            ' net.
                            If CenaDogled1 = "D" Then
                                KojTekstEtiketa(BrRed).bCenaBezDDV = Math.Round(Konv.ObjVoDouble(AdoRs.Item("DogCena")) / (1 + KojTekstEtiketa(BrRed).bDDVProc / 100), 2)
                                KojTekstEtiketa(BrRed).bCenaSoDDV = Math.Round(Konv.ObjVoDouble(AdoRs.Item("DogCena")), 2)
                            Else
                                KojTekstEtiketa(BrRed).bCenaBezDDV = Math.Round(Konv.ObjVoDouble(AdoRs.Item("DogCena")), 2)
                                KojTekstEtiketa(BrRed).bCenaSoDDV = Math.Round(Konv.ObjVoDouble(AdoRs.Item("DogCena")) * (1 + KojTekstEtiketa(BrRed).bDDVProc / 100), 2)
                            End If
                        ElseIf dKojaCena = KojaCena.MalCena Then
                            KojTekstEtiketa(BrRed).bCena = Konv.ObjVoDouble(AdoRs.Item("MalCena"))
                            If CenaDogled1 = "D" Then
                                KojTekstEtiketa(BrRed).bCenaBezDDV = Math.Round(Konv.ObjVoDouble(AdoRs.Item("MalCena")) / (1 + KojTekstEtiketa(BrRed).bDDVProc / 100), 2)
                                KojTekstEtiketa(BrRed).bCenaSoDDV = Math.Round(Konv.ObjVoDouble(AdoRs.Item("MalCena")), 2)
                            Else
                                KojTekstEtiketa(BrRed).bCenaBezDDV = Math.Round(Konv.ObjVoDouble(AdoRs.Item("MalCena")), 2)
                                KojTekstEtiketa(BrRed).bCenaSoDDV = Math.Round(Konv.ObjVoDouble(AdoRs.Item("MalCena")) * (1 + KojTekstEtiketa(BrRed).bDDVProc / 100), 2)
                            End If
                        ElseIf dKojaCena = KojaCena.GotCena Then
                            KojTekstEtiketa(BrRed).bCena = Konv.ObjVoDouble(AdoRs.Item("GotCena"))
                            If CenaDogled1 = "D" Then
                                KojTekstEtiketa(BrRed).bCenaBezDDV = Math.Round(Konv.ObjVoDouble(AdoRs.Item("GotCena")) / (1 + KojTekstEtiketa(BrRed).bDDVProc / 100), 2)
                                KojTekstEtiketa(BrRed).bCenaSoDDV = Math.Round(Konv.ObjVoDouble(AdoRs.Item("GotCena")), 2)
                            Else
                                KojTekstEtiketa(BrRed).bCenaBezDDV = Math.Round(Konv.ObjVoDouble(AdoRs.Item("GotCena")), 2)
                                KojTekstEtiketa(BrRed).bCenaSoDDV = Math.Round(Konv.ObjVoDouble(AdoRs.Item("GotCena")) * (1 + KojTekstEtiketa(BrRed).bDDVProc / 100), 2)
                            End If
                        ElseIf dKojaCena = KojaCena.SpeCena Then
                            KojTekstEtiketa(BrRed).bCena = Konv.ObjVoDouble(AdoRs.Item("SpeCena"))
                            If CenaDogled1 = "D" Then
                                KojTekstEtiketa(BrRed).bCenaBezDDV = Math.Round(Konv.ObjVoDouble(AdoRs.Item("SpeCena")) / (1 + KojTekstEtiketa(BrRed).bDDVProc / 100), 2)
                                KojTekstEtiketa(BrRed).bCenaSoDDV = Math.Round(Konv.ObjVoDouble(AdoRs.Item("SpeCena")), 2)
                            Else
                                KojTekstEtiketa(BrRed).bCenaBezDDV = Math.Round(Konv.ObjVoDouble(AdoRs.Item("SpeCena")), 2)
                                KojTekstEtiketa(BrRed).bCenaSoDDV = Math.Round(Konv.ObjVoDouble(AdoRs.Item("SpeCena")) * (1 + KojTekstEtiketa(BrRed).bDDVProc / 100), 2)
                            End If
                        ElseIf dKojaCena = KojaCena.Kataloska Then
                            ' The Kataloska price is rounded, made positive, and used unchanged
                            ' for net, gross and display, with no tax split.
                            KojTekstEtiketa(BrRed).bCena = System.Math.Abs(Math.Round(Konv.ObjVoDouble(AdoRs.Item("Cena")), 2))
                            KojTekstEtiketa(BrRed).bCenaBezDDV = KojTekstEtiketa(BrRed).bCena
                            KojTekstEtiketa(BrRed).bCenaSoDDV = KojTekstEtiketa(BrRed).bCena
                        End If
                        ' Package price is the gross price times ImaKomerc. For example, 118.00 ×
                        ' 6 = 708.00. Any dKojaCena value not matched above leaves the gross price
                        ' at its default 0, so this is 0 as well.
                        KojTekstEtiketa(BrRed).bCenaPak = Math.Round(KojTekstEtiketa(BrRed).bCenaSoDDV * KojTekstEtiketa(BrRed).bImaKomerc, 2)
                        ' MalCena and DogCena are always stored tax-included, whichever price was
                        ' chosen. Tax is added only when the matching flag says the stored value
                        ' lacks it.
                        If Cena2SoDanok = "D" Then
                            KojTekstEtiketa(BrRed).bMalCena = Math.Round(Konv.ObjVoDouble(AdoRs.Item("MalCena")), 2)
                        Else
                            KojTekstEtiketa(BrRed).bMalCena = Math.Round(Konv.ObjVoDouble(AdoRs.Item("MalCena")) * (1 + KojTekstEtiketa(BrRed).bDDVProc / 100), 2)
                        End If
                        If Cena1SoDanok = "D" Then
                            KojTekstEtiketa(BrRed).bDogCena = Math.Round(Konv.ObjVoDouble(AdoRs.Item("DogCena")), 2)
                        Else
                            KojTekstEtiketa(BrRed).bDogCena = Math.Round(Konv.ObjVoDouble(AdoRs.Item("DogCena")) * (1 + KojTekstEtiketa(BrRed).bDDVProc / 100), 2)
                        End If
                    Else
                        ' With prices off, only bCena is zeroed. The net, gross, package, MalCena
                        ' and DogCena fields of the new entry keep their default values.
                        KojTekstEtiketa(BrRed).bCena = 0
                    End If
                    ' The old-price block repeats the current-price logic field for field, driven
                    ' by dKojaCenaSt and StanPak. It has no Kataloska case.
                    If PecStaraCena = DaNe.Da Then
                        If dKojaCenaSt = KojaCena.Osnovna Then
                            KojTekstEtiketa(BrRed).bStaraCena = Konv.ObjVoDouble(AdoRs.Item("MagCena"))
                            If Konv.ObjVoStr(AdoRs.Item("DanMagCena")) = "D" Then
                                KojTekstEtiketa(BrRed).bStaraCenaBezDDV = Math.Round(Konv.ObjVoDouble(AdoRs.Item("MagCena")) / (1 + KojTekstEtiketa(BrRed).bDDVProc / 100), 2)
                                KojTekstEtiketa(BrRed).bStaraCenaSoDDV = Math.Round(Konv.ObjVoDouble(AdoRs.Item("MagCena")), 2)
                            Else
                                KojTekstEtiketa(BrRed).bStaraCenaBezDDV = Math.Round(Konv.ObjVoDouble(AdoRs.Item("MagCena")), 2)
                                KojTekstEtiketa(BrRed).bStaraCenaSoDDV = Math.Round(Konv.ObjVoDouble(AdoRs.Item("MagCena")) * (1 + KojTekstEtiketa(BrRed).bDDVProc / 100), 2)
                            End If
                        ElseIf dKojaCenaSt = KojaCena.DogCena Then
                            KojTekstEtiketa(BrRed).bStaraCena = Konv.ObjVoDouble(AdoRs.Item("DogCena"))
                            If StanPak = "D" Then
                                KojTekstEtiketa(BrRed).bStaraCenaBezDDV = Math.Round(Konv.ObjVoDouble(AdoRs.Item("DogCena")) / (1 + KojTekstEtiketa(BrRed).bDDVProc / 100), 2)
                                KojTekstEtiketa(BrRed).bStaraCenaSoDDV = Math.Round(Konv.ObjVoDouble(AdoRs.Item("DogCena")), 2)
                            Else
                                KojTekstEtiketa(BrRed).bStaraCenaBezDDV = Math.Round(Konv.ObjVoDouble(AdoRs.Item("DogCena")), 2)
                                KojTekstEtiketa(BrRed).bStaraCenaSoDDV = Math.Round(Konv.ObjVoDouble(AdoRs.Item("DogCena")) * (1 + KojTekstEtiketa(BrRed).bDDVProc / 100), 2)
                            End If
                        ElseIf dKojaCenaSt = KojaCena.MalCena Then
                            KojTekstEtiketa(BrRed).bStaraCena = Konv.ObjVoDouble(AdoRs.Item("MalCena"))
                            If StanPak = "D" Then
                                KojTekstEtiketa(BrRed).bStaraCenaBezDDV = Math.Round(Konv.ObjVoDouble(AdoRs.Item("MalCena")) / (1 + KojTekstEtiketa(BrRed).bDDVProc / 100), 2)
                                KojTekstEtiketa(BrRed).bStaraCenaSoDDV = Math.Round(Konv.ObjVoDouble(AdoRs.Item("MalCena")), 2)
                            Else
                                KojTekstEtiketa(BrRed).bStaraCenaBezDDV = Math.Round(Konv.ObjVoDouble(AdoRs.Item("MalCena")), 2)
                                KojTekstEtiketa(BrRed).bStaraCenaSoDDV = Math.Round(Konv.ObjVoDouble(AdoRs.Item("MalCena")) * (1 + KojTekstEtiketa(BrRed).bDDVProc / 100), 2)
                            End If
                        ElseIf dKojaCenaSt = KojaCena.GotCena Then
                            KojTekstEtiketa(BrRed).bStaraCena = Konv.ObjVoDouble(AdoRs.Item("GotCena"))
                            If StanPak = "D" Then
                                KojTekstEtiketa(BrRed).bStaraCenaBezDDV = Math.Round(Konv.ObjVoDouble(AdoRs.Item("GotCena")) / (1 + KojTekstEtiketa(BrRed).bDDVProc / 100), 2)
                                KojTekstEtiketa(BrRed).bStaraCenaSoDDV = Math.Round(Konv.ObjVoDouble(AdoRs.Item("GotCena")), 2)
                            Else
                                KojTekstEtiketa(BrRed).bStaraCenaBezDDV = Math.Round(Konv.ObjVoDouble(AdoRs.Item("GotCena")), 2)
                                KojTekstEtiketa(BrRed).bStaraCenaSoDDV = Math.Round(Konv.ObjVoDouble(AdoRs.Item("GotCena")) * (1 + KojTekstEtiketa(BrRed).bDDVProc / 100), 2)
                            End If
                        ElseIf dKojaCenaSt = KojaCena.SpeCena Then
                            KojTekstEtiketa(BrRed).bStaraCena = Konv.ObjVoDouble(AdoRs.Item("SpeCena"))
                            If StanPak = "D" Then
                                KojTekstEtiketa(BrRed).bStaraCenaBezDDV = Math.Round(Konv.ObjVoDouble(AdoRs.Item("SpeCena")) / (1 + KojTekstEtiketa(BrRed).bDDVProc / 100), 2)
                                KojTekstEtiketa(BrRed).bStaraCenaSoDDV = Math.Round(Konv.ObjVoDouble(AdoRs.Item("SpeCena")), 2)
                            Else
                                KojTekstEtiketa(BrRed).bStaraCenaBezDDV = Math.Round(Konv.ObjVoDouble(AdoRs.Item("SpeCena")), 2)
                                KojTekstEtiketa(BrRed).bStaraCenaSoDDV = Math.Round(Konv.ObjVoDouble(AdoRs.Item("SpeCena")) * (1 + KojTekstEtiketa(BrRed).bDDVProc / 100), 2)
                            End If
                        End If
                        ' Old package price uses the same ImaKomerc multiplier as the current one,
                        ' applied to the old gross price.
                        KojTekstEtiketa(BrRed).bStaraCenaPak = Math.Round(KojTekstEtiketa(BrRed).bStaraCenaSoDDV * KojTekstEtiketa(BrRed).bImaKomerc, 2)
                        ' Old MalCena and DogCena are normalised to tax-included exactly as the
                        ' current ones, using the same flag values under different local names.
                        If StanCena2 = "D" Then
                            KojTekstEtiketa(BrRed).bStaraMalCena = Math.Round(Konv.ObjVoDouble(AdoRs.Item("MalCena")), 2)
                        Else
                            KojTekstEtiketa(BrRed).bStaraMalCena = Math.Round(Konv.ObjVoDouble(AdoRs.Item("MalCena")) * (1 + KojTekstEtiketa(BrRed).bDDVProc / 100), 2)
                        End If
                        If StanCena1 = "D" Then
                            KojTekstEtiketa(BrRed).bStaraDogCena = Math.Round(Konv.ObjVoDouble(AdoRs.Item("DogCena")), 2)
                        Else
                            KojTekstEtiketa(BrRed).bStaraDogCena = Math.Round(Konv.ObjVoDouble(AdoRs.Item("DogCena")) * (1 + KojTekstEtiketa(BrRed).bDDVProc / 100), 2)
                        End If
                    Else
                        KojTekstEtiketa(BrRed).bStaraCena = 0
                    End If

                    ' The till price replaces only bCena. The net, gross and package prices
                    ' computed above still come from the database, so they can differ from bCena.
                    If CeniOdKasa = DaNe.Da Then
                        KojTekstEtiketa(BrRed).bCena = Math.Round(Konv.ObjVoDouble(DosIfc.ZemiCenaOdKasa(KojTekstEtiketa(BrRed).bSif_art)), 2)
                    End If
                    ' Cancellation is checked once per label. Exit Do leaves both the inner For
                    ' and the outer Do, and labels already collected are still printed below.
                    If bVoForm.SakaPrekin = True Then
                        Exit Do
                    End If
                Next er
            End If
        Loop
        Finally
        ' The reader must be closed before printing starts, and this happens even when an
        ' exception propagates out of the loop.
        AdoRs.Close()
        End Try
        ' PecatiOpst runs only when at least one label entry exists. An empty range, or no
        ' matching rows, ends the constructor without printing.
        If BrRed >= 0 Then
            PecatiOpst(1)
        End If
    End Sub
End Class

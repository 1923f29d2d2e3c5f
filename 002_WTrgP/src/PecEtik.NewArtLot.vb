' Sets up the label form for one article and its lot, then prints it through PecatiOpst. The
' constructor reads every layout setting for all label types into shared fields, fills the barcode
' pattern tables and resets the grid counters. It then looks the article up and turns the lot
' number into a lot date and, when the article has a shelf-life in days, an expiry date. Finally
' it builds a single label record whose article code is cut from fixed positions of SpecOzn.
' PecatiOpst and the rest of the partial class read all of this state, so every field must be
' assigned before that call, which is why it is the last step.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic

Partial Public Class PecEtik
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Loads every label layout setting, fills the barcode tables, reads the article and builds a
    ''' single label record. It prints only when KolkuEtik is zero or more and the article is found;
    ''' otherwise it leaves a fully set-up form that has printed nothing.
    ''' </summary>
    Sub New(ByVal VoForma As EkranOpst, ByVal SifArt As String, ByVal SpecOzn As String, ByVal LotBr As String, ByVal KolkuEtik As Integer)
        ' The explicit call has the same effect as the implicit base constructor call VB makes
        ' when it is left out, as in the ArtEtiketi constructor. It runs before any field below is
        ' assigned.
        MyBase.New()

        ' Stored trimmed here, but the check on DeklArt further down reads TekParam.KojaFirma
        ' again rather than this field.
        KojaFirma = TekParam.KojaFirma.Trim
        ' Read by name from TekParam as text. This constructor stores it and does not read it
        ' again, so it only matters to code that runs after this point, such as PecatiOpst.
        SifArt_Barkod = TekParam.ZemiStr("Etik_SifArt_Barkod")

        ' This flag and SifArt_Barkod come from TekParam, while the layout values below come from
        ' Zemi.ZemiKonfig, so the two groups are maintained in different places.
        PecEtikImePretLANRAVAN2 = TekParam.ZemiStr("PecEtikImePretLANRAVAN2")

        ' The three header strings go through ObjVoStr. That is the converter used for every
        ' text-valued configuration key in this constructor.
        sImePret = Konv.ObjVoStr(Zemi.ZemiKonfig("IMEPRET"))
        sAdresa = Konv.ObjVoStr(Zemi.ZemiKonfig("ADRESA"))
        sMesto = Konv.ObjVoStr(Zemi.ZemiKonfig("SMESTO"))

        ' The X fields take their values from keys ending in LMarg, not X. A search of the
        ' configuration for SifArtX or ImeArtX therefore finds nothing; the key names used here
        ' are the ones that count.
        iSifArtX = Konv.TxtVoInt(Zemi.ZemiKonfig("SifArtLMarg"))
        iImeArtX = Konv.TxtVoInt(Zemi.ZemiKonfig("ImeArtLMarg"))
        iDenariX = Konv.TxtVoInt(Zemi.ZemiKonfig("DenariLMarg"))
        iPariX = Konv.TxtVoInt(Zemi.ZemiKonfig("PariLMarg"))
        iSifBarX = Konv.TxtVoInt(Zemi.ZemiKonfig("SifBarLMarg"))

        ' Each Y value pairs with the X value of the same element above. An element is placed by
        ' both, so renaming or removing one key of a pair leaves that element with one coordinate
        ' from configuration and one from whatever ZemiKonfig returns for a missing key.
        iSifArtY = Konv.TxtVoInt(Zemi.ZemiKonfig("SifArtY"))
        iImeArtY = Konv.TxtVoInt(Zemi.ZemiKonfig("ImeArtY"))
        iDenariY = Konv.TxtVoInt(Zemi.ZemiKonfig("DenariY"))
        iPariY = Konv.TxtVoInt(Zemi.ZemiKonfig("PariY"))
        iSifBarY = Konv.TxtVoInt(Zemi.ZemiKonfig("SifBarY"))

        ' This top margin belongs to the basic layout only. Other layouts read their own margins
        ' further down, such as TMarg128B, TopMargK, TopMargD, TopMargBA and STopMarg.
        iTMarg = Konv.TxtVoInt(Zemi.ZemiKonfig("TMarg"))

        ' VisinaBar is converted to an integer while SirinaBar keeps a Single, so only the element
        ' width can take a fractional value.
        bVisinaLenta = Konv.TxtVoInt(Zemi.ZemiKonfig("VisinaBar"))
        bSirinaElem = Konv.TxtVoSingle(Zemi.ZemiKonfig("SirinaBar"))

        ' Fonts are read as pairs: a name through ObjVoStr and a size through TxtVoSingle. A size
        ' such as 8.5 therefore keeps its fraction. The same name-and-size pattern repeats for
        ' every layout below.
        sFKirMal = Konv.ObjVoStr(Zemi.ZemiKonfig("FKirMal"))
        sGKirMal = Konv.TxtVoSingle(Zemi.ZemiKonfig("GKirMal"))

        ' Each of these two font names has its own size, so the two price parts can be printed at
        ' different sizes.
        FontDenGol = Konv.ObjVoStr(Zemi.ZemiKonfig("FontDenGol"))
        GFontDenGol = Konv.TxtVoSingle(Zemi.ZemiKonfig("GFontDenGol"))
        FontPariGol = Konv.ObjVoStr(Zemi.ZemiKonfig("FontPariGol"))
        GFontPariGol = Konv.TxtVoSingle(Zemi.ZemiKonfig("GFontPariGol"))

        ' This is the only setting taken without a Konv conversion, so Stampac receives whatever
        ' type ZemiKonfig returns.
        Stampac = Zemi.ZemiKonfig("Stampac")

        ' PecDekl is kept as configuration text here. It is separate from the bPecDekl flag, which
        ' is set to DaNe.Da near the end of this constructor without reading any key.
        FontDekl = Konv.ObjVoStr(Zemi.ZemiKonfig("FontDekl"))
        GFontDekl = Konv.TxtVoSingle(Zemi.ZemiKonfig("GFontDekl"))
        PecDekl = Konv.ObjVoStr(Zemi.ZemiKonfig("PecDekl"))

        ' These position keys carry the Dekl prefix. Unlike the SifArt and ImeArt keys, the Y key
        ' is DeklY, not a LMarg-style name.
        iDeklLMarg = Konv.TxtVoInt(Zemi.ZemiKonfig("DeklLMarg"))
        iDeklY = Konv.TxtVoInt(Zemi.ZemiKonfig("DeklY"))
        ' PecEAN13, PecAltImeArt and EtikImeVal are stored as text without being compared here.
        ' The values they may take are therefore decided wherever they are read later.
        PecEAN13 = Konv.ObjVoStr(Zemi.ZemiKonfig("PecEAN13"))
        PecAltImeArt = Konv.ObjVoStr(Zemi.ZemiKonfig("PecAltImeArt"))
        ImeVal = Konv.ObjVoStr(Zemi.ZemiKonfig("EtikImeVal"))

        ' Both switches are stored as strings, like the other Pec and Etik switches above, and
        ' nothing here checks their content.
        EtikPecPari = Konv.ObjVoStr(Zemi.ZemiKonfig("EtikPecPari"))
        EtikVtoraCena = Konv.ObjVoStr(Zemi.ZemiKonfig("EtikVtoraCena"))

        ' The second price has its own X and Y, read from keys following the LMarg and Y naming of
        ' the first group.
        iVtoraCenaX = Konv.TxtVoInt(Zemi.ZemiKonfig("VtoraCenaLMarg"))
        iVtoraCenaY = Konv.TxtVoInt(Zemi.ZemiKonfig("VtoraCenaY"))

        ' The second price gets a font name and size separate from the main price fonts.
        FontVtoraCena = Konv.ObjVoStr(Zemi.ZemiKonfig("FontVtoraCena"))
        GFontVtoraCena = Konv.TxtVoSingle(Zemi.ZemiKonfig("GFontVtoraCena"))

        ' Read as a Single, so a fractional width from configuration is kept.
        EtikDenSir = Konv.TxtVoSingle(Zemi.ZemiKonfig("EtikDenSir"))

        ' The suffix-2 group repeats the basic positions and adds a declaration X, DeklLMarg2. The
        ' second print therefore has its own coordinates for every element and never borrows from
        ' the first set.
        iSifArtX2 = Konv.TxtVoInt(Zemi.ZemiKonfig("SifArtLMarg2"))
        iImeArtX2 = Konv.TxtVoInt(Zemi.ZemiKonfig("ImeArtLMarg2"))
        iDenariX2 = Konv.TxtVoInt(Zemi.ZemiKonfig("DenariLMarg2"))
        iPariX2 = Konv.TxtVoInt(Zemi.ZemiKonfig("PariLMarg2"))
        iSifBarX2 = Konv.TxtVoInt(Zemi.ZemiKonfig("SifBarLMarg2"))
        iDeklX2 = Konv.TxtVoInt(Zemi.ZemiKonfig("DeklLMarg2"))

        ' Y values for the suffix-2 group, in the same element order as the X values just above.
        iSifArtY2 = Konv.TxtVoInt(Zemi.ZemiKonfig("SifArtY2"))
        iImeArtY2 = Konv.TxtVoInt(Zemi.ZemiKonfig("ImeArtY2"))
        iDenariY2 = Konv.TxtVoInt(Zemi.ZemiKonfig("DenariY2"))
        iPariY2 = Konv.TxtVoInt(Zemi.ZemiKonfig("PariY2"))
        iSifBarY2 = Konv.TxtVoInt(Zemi.ZemiKonfig("SifBarY2"))
        iDeklY2 = Konv.TxtVoInt(Zemi.ZemiKonfig("DeklY2"))

        ' The second print has its own three font pairs for name, price and declaration, each a
        ' name and a Single size.
        FontImeArt2 = Konv.ObjVoStr(Zemi.ZemiKonfig("FontImeArt2"))
        GFontImeArt2 = Konv.TxtVoSingle(Zemi.ZemiKonfig("GFontImeArt2"))
        FontCena2 = Konv.ObjVoStr(Zemi.ZemiKonfig("FontCena2"))
        GFontCena2 = Konv.TxtVoSingle(Zemi.ZemiKonfig("GFontCena2"))
        FontDekl2 = Konv.ObjVoStr(Zemi.ZemiKonfig("FontDekl2"))
        GFontDekl2 = Konv.TxtVoSingle(Zemi.ZemiKonfig("GFontDekl2"))

        ' Both are kept as text for the second print. They follow the same pattern as PecDekl in
        ' the first group.
        PecDekl2 = Konv.ObjVoStr(Zemi.ZemiKonfig("PecDekl2"))
        Rect2 = Konv.ObjVoStr(Zemi.ZemiKonfig("Rect2"))

        ' The free-text position exists only in the suffix-2 and G groups read in this
        ' constructor. The basic group has no such key.
        iSlobTekstX2 = Konv.TxtVoInt(Zemi.ZemiKonfig("SlobTekstLMarg2"))
        iSlobTekstY2 = Konv.TxtVoInt(Zemi.ZemiKonfig("SlobTekstY2"))

        ' Each label type has its own set of four grid keys: BrEtikHor, BrEtikVert, EtikHorOff and
        ' EtikVertOff, with a suffix such as 2, Friz, K, Dek, 128B, D, A, BA, B, S, LANRAVAN, LANRAVAN2,
        ' Kor, F or G. A new label type needs all four keys with its own suffix.
        bBrEtikHor = Konv.TxtVoInt(Zemi.ZemiKonfig("BrEtikHor"))
        bBrEtikVert = Konv.TxtVoInt(Zemi.ZemiKonfig("BrEtikVert"))
        bEtikHorOff = Konv.TxtVoInt(Zemi.ZemiKonfig("EtikHorOff"))
        bEtikVertOff = Konv.TxtVoInt(Zemi.ZemiKonfig("EtikVertOff"))

        ' Grid values for the suffix-2 layout. Its counters, iBrEtikHor and iBrEtikVert of the
        ' basic layout aside, have no suffix-2 pair in the reset block further down.
        bBrEtikHor2 = Konv.TxtVoInt(Zemi.ZemiKonfig("BrEtikHor2"))
        bBrEtikVert2 = Konv.TxtVoInt(Zemi.ZemiKonfig("BrEtikVert2"))
        bEtikHorOff2 = Konv.TxtVoInt(Zemi.ZemiKonfig("EtikHorOff2"))
        bEtikVertOff2 = Konv.TxtVoInt(Zemi.ZemiKonfig("EtikVertOff2"))

        bBrEtikHorFriz = Konv.TxtVoInt(Zemi.ZemiKonfig("BrEtikHorFriz"))
        bBrEtikVertFriz = Konv.TxtVoInt(Zemi.ZemiKonfig("BrEtikVertFriz"))
        bEtikHorOffFriz = Konv.TxtVoInt(Zemi.ZemiKonfig("EtikHorOffFriz"))
        bEtikVertOffFriz = Konv.TxtVoInt(Zemi.ZemiKonfig("EtikVertOffFriz"))

        ' A position and a font pair for the company name. The size key starts with GolFont, not
        ' GFont, unlike most font sizes here.
        iImeFirmaX = Konv.TxtVoInt(Zemi.ZemiKonfig("ImeFirmaX"))
        iImeFirmaY = Konv.TxtVoInt(Zemi.ZemiKonfig("ImeFirmaY"))
        FontImeFirma = Konv.ObjVoStr(Zemi.ZemiKonfig("FontImeFirma"))
        GolFontImeFirma = Konv.TxtVoSingle(Zemi.ZemiKonfig("GolFontImeFirma"))

        ' The barcode position for the basic layout, read as whole numbers.
        iBarKodX = Konv.TxtVoInt(Zemi.ZemiKonfig("BarKodX"))
        iBarKodY = Konv.TxtVoInt(Zemi.ZemiKonfig("BarKodY"))

        ' Grid values for the K layout. Its labels-per-sheet product is one of the three computed
        ' near the end of this constructor.
        bBrEtikHorK = Konv.TxtVoInt(Zemi.ZemiKonfig("BrEtikHorK"))
        bBrEtikVertK = Konv.TxtVoInt(Zemi.ZemiKonfig("BrEtikVertK"))
        bEtikHorOffK = Konv.TxtVoInt(Zemi.ZemiKonfig("EtikHorOffK"))
        bEtikVertOffK = Konv.TxtVoInt(Zemi.ZemiKonfig("EtikVertOffK"))

        ' Positions for the Kom elements of the K layout use LMarg keys for X and Y keys for Y,
        ' like the basic group.
        iSifKomX = Konv.TxtVoInt(Zemi.ZemiKonfig("SifKomLMarg"))
        iImeKomX = Konv.TxtVoInt(Zemi.ZemiKonfig("ImeKomLMarg"))

        iSifKomY = Konv.TxtVoInt(Zemi.ZemiKonfig("SifKomY"))
        iImeKomY = Konv.TxtVoInt(Zemi.ZemiKonfig("ImeKomY"))

        ' Both are read as whole numbers, unlike the font size next to them, which is a Single.
        iSirImeKom = Konv.TxtVoInt(Zemi.ZemiKonfig("SirImeKom"))
        iVisImeKom = Konv.TxtVoInt(Zemi.ZemiKonfig("VisImeKom"))

        FontImeKom = Konv.ObjVoStr(Zemi.ZemiKonfig("FontImeKom"))
        GolFontImeKom = Konv.TxtVoSingle(Zemi.ZemiKonfig("GolFontImeKom"))

        ' The K layout reads its top margin from TopMargK rather than from the TMarg key of the
        ' basic layout.
        TopMargK = Konv.TxtVoInt(Zemi.ZemiKonfig("TopMargK"))

        ' Kept as text, though its name sounds numeric. No conversion to a number happens here.
        SifKomBrojK = Konv.ObjVoStr(Zemi.ZemiKonfig("SifKomBrojK"))

        ' The lower-case d in bBrEtikVertdek makes no difference, because VB identifiers are
        ' case-insensitive. It names the same field however it is cased in its declaration.
        bBrEtikHorDek = Konv.TxtVoInt(Zemi.ZemiKonfig("BrEtikHorDek"))
        bBrEtikVertdek = Konv.TxtVoInt(Zemi.ZemiKonfig("BrEtikVertDek"))
        bEtikHorOffDek = Konv.TxtVoInt(Zemi.ZemiKonfig("EtikHorOffDek"))
        bEtikVertOffDek = Konv.TxtVoInt(Zemi.ZemiKonfig("EtikVertOffDek"))

        ' One font pair for the Dek layout, with its own top and left margins read just below.
        FontDek = Konv.ObjVoStr(Zemi.ZemiKonfig("FontDek"))
        GFontDek = Konv.TxtVoSingle(Zemi.ZemiKonfig("GFontDek"))

        ' The Dek layout has both a top and a left margin, while the K layout above reads only a
        ' top margin.
        TMargDek = Konv.TxtVoInt(Zemi.ZemiKonfig("TMargDek"))
        LMargDek = Konv.TxtVoInt(Zemi.ZemiKonfig("LMargDek"))

        ' Five caption strings for the Dek layout. They come from configuration, so changing the
        ' printed captions needs no code change.
        NslProizvod = Konv.ObjVoStr(Zemi.ZemiKonfig("NslProizvod"))
        NslModel = Konv.ObjVoStr(Zemi.ZemiKonfig("NslModel"))
        NslProizvoditel = Konv.ObjVoStr(Zemi.ZemiKonfig("NslProizvoditel"))
        NslUvoznik = Konv.ObjVoStr(Zemi.ZemiKonfig("NslUvoznik"))
        NslStandard = Konv.ObjVoStr(Zemi.ZemiKonfig("NslStandard"))

        ' Two more Dek switches kept as text. Their accepted values are fixed by the code that
        ' reads them.
        PecBarKodDek = Konv.ObjVoStr(Zemi.ZemiKonfig("PecBarKodDek"))
        PecRamkaDekl = Konv.ObjVoStr(Zemi.ZemiKonfig("PecRamkaDekl"))

        ' Grid values for the 128B layout. No labels-per-sheet product is computed for it in this
        ' constructor.
        bBrEtikHor128B = Konv.TxtVoInt(Zemi.ZemiKonfig("BrEtikHor128B"))
        bBrEtikVert128B = Konv.TxtVoInt(Zemi.ZemiKonfig("BrEtikVert128B"))
        bEtikHorOff128B = Konv.TxtVoInt(Zemi.ZemiKonfig("EtikHorOff128B"))
        bEtikVertOff128B = Konv.TxtVoInt(Zemi.ZemiKonfig("EtikVertOff128B"))

        ' A box width and height for the 128B name, read as whole numbers.
        bRectImeSir128B = Konv.TxtVoInt(Zemi.ZemiKonfig("RectImeSir128B"))
        bRectImeVis128B = Konv.TxtVoInt(Zemi.ZemiKonfig("RectImeVis128B"))

        ' The 128B layout has its own top and left margins, read as integers through TxtVoInt.
        iTMarg128B = Konv.TxtVoInt(Zemi.ZemiKonfig("TMarg128B"))
        iLMarg128B = Konv.TxtVoInt(Zemi.ZemiKonfig("LMarg128B"))
        ' Despite the i prefix, these two go through TxtVoSingle, so the 128B bar height and width
        ' can be fractional.
        iVisBar128B = Konv.TxtVoSingle(Zemi.ZemiKonfig("VisinaBar128B"))
        iSirBar128B = Konv.TxtVoSingle(Zemi.ZemiKonfig("SirinaBar128B"))

        ' Three font pairs for the 128B layout: the name, the alternative name and the price.
        FontImeArt128B = Konv.ObjVoStr(Zemi.ZemiKonfig("FontImeArt128B"))
        GFontImeArt128B = Konv.TxtVoSingle(Zemi.ZemiKonfig("GFontImeArt128B"))
        FontImeAlt128B = Konv.ObjVoStr(Zemi.ZemiKonfig("FontImeAlt128B"))
        GFontImeAlt128B = Konv.TxtVoSingle(Zemi.ZemiKonfig("GFontImeAlt128B"))
        FontCena128B = Konv.ObjVoStr(Zemi.ZemiKonfig("FontCena128B"))
        GFontCena128B = Konv.TxtVoSingle(Zemi.ZemiKonfig("GFontCena128B"))

        ' The 128B positions from here on use ObjVoInt, while most other numeric keys use
        ' TxtVoInt. A new key in this group should use the same converter as its neighbours.
        iImeArt128BX = Konv.ObjVoInt(Zemi.ZemiKonfig("ImeArt128BX"))
        iImeArt128BY = Konv.ObjVoInt(Zemi.ZemiKonfig("ImeArt128BY"))
        iImeAlt128BX = Konv.ObjVoInt(Zemi.ZemiKonfig("ImeAlt128BX"))
        iImeAlt128BY = Konv.ObjVoInt(Zemi.ZemiKonfig("ImeAlt128BY"))

        ' The price position follows the same ObjVoInt convention as the 128B name positions
        ' above.
        iCena128BX = Konv.ObjVoInt(Zemi.ZemiKonfig("Cena128BX"))
        iCena128BY = Konv.ObjVoInt(Zemi.ZemiKonfig("Cena128BY"))

        ' iBarKOd128BY, with its capital O, is the same identifier as any other casing of it in
        ' the class, because VB ignores case.
        iBarKod128BX = Konv.ObjVoInt(Zemi.ZemiKonfig("BarKod128BX"))
        iBarKOd128BY = Konv.ObjVoInt(Zemi.ZemiKonfig("BarKod128BY"))

        ' Grid values for the D layout, followed by its own top margin.
        bBrEtikHorD = Konv.TxtVoInt(Zemi.ZemiKonfig("BrEtikHorD"))
        bBrEtikVertD = Konv.TxtVoInt(Zemi.ZemiKonfig("BrEtikVertD"))
        bEtikHorOffD = Konv.TxtVoInt(Zemi.ZemiKonfig("EtikHorOffD"))
        bEtikVertOffD = Konv.TxtVoInt(Zemi.ZemiKonfig("EtikVertOffD"))

        TopMargD = Konv.TxtVoInt(Zemi.ZemiKonfig("TopMargD"))

        ' Sixteen values, a V and an S for each index 0 to 7, all read as whole numbers. The A
        ' layout reads a parallel set from keys with an A prefix further down.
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

        ' Font pairs for the name and heading texts, using the F and GF prefixes instead of Font
        ' and GFont.
        FImeArt = Konv.ObjVoStr(Zemi.ZemiKonfig("FImeArt"))
        GFImeArt = Konv.TxtVoSingle(Zemi.ZemiKonfig("GFImeArt"))
        FNaslov = Konv.ObjVoStr(Zemi.ZemiKonfig("FNaslov"))
        GFNaslov = Konv.TxtVoSingle(Zemi.ZemiKonfig("GFNaslov"))

        ' Three price font pairs, one each for the G, S and M variants, each with its own size.
        FCenaG = Konv.ObjVoStr(Zemi.ZemiKonfig("FCenaG"))
        GFCenaG = Konv.TxtVoSingle(Zemi.ZemiKonfig("GFCenaG"))
        FCenaS = Konv.ObjVoStr(Zemi.ZemiKonfig("FCenaS"))
        GFCenaS = Konv.TxtVoSingle(Zemi.ZemiKonfig("GFCenaS"))
        FCenaM = Konv.ObjVoStr(Zemi.ZemiKonfig("FCenaM"))
        GFCenaM = Konv.TxtVoSingle(Zemi.ZemiKonfig("GFCenaM"))

        ' Positions whose names begin with D and N are read in X and Y pairs, all as whole
        ' numbers.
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

        ' More D positions. There are seven X and Y pairs in this block, including both SifArt and
        ' SifBar.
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

        ' Paper orientation is kept as text. The top and left margins next to it are whole
        ' numbers.
        APaperOrient = Konv.ObjVoStr(Zemi.ZemiKonfig("APaperOrient"))
        ATopMarg = Konv.TxtVoInt(Zemi.ZemiKonfig("ATopMarg"))
        ALeftMarg = Konv.TxtVoInt(Zemi.ZemiKonfig("ALeftMarg"))

        ' Grid values for the A layout, one of the grids without a product computed here.
        bBrEtikHorA = Konv.TxtVoInt(Zemi.ZemiKonfig("BrEtikHorA"))
        bBrEtikVertA = Konv.TxtVoInt(Zemi.ZemiKonfig("BrEtikVertA"))
        bEtikHorOffA = Konv.TxtVoInt(Zemi.ZemiKonfig("EtikHorOffA"))
        bEtikVertOffA = Konv.TxtVoInt(Zemi.ZemiKonfig("EtikVertOffA"))

        ' Unlike the 128B and LANRAVAN bar sizes, which are Singles, the A bar height and width go
        ' through TxtVoInt, so a fraction in configuration is not kept as a fraction.
        AVisinaBar = Konv.TxtVoInt(Zemi.ZemiKonfig("AVisinaBar"))
        ASirinaBar = Konv.TxtVoInt(Zemi.ZemiKonfig("ASirinaBar"))

        ' The A copy of the R table: eight V and S pairs, indexes 0 to 7, read from AR keys into
        ' fields named with a lower-case a.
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

        ' The A font pairs mirror the unprefixed ones read earlier, key for key, with an A in
        ' front.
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

        ' The A positions repeat the D and N position set, with an A in front of every key.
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

        ' The second half of the A position set, matching the D block read earlier.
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

        ' BA paper orientation is text, and RBAV and RBAS are whole numbers.
        BAPaperOrient = Konv.ObjVoStr(Zemi.ZemiKonfig("BAPaperOrient"))
        RBAV = Konv.TxtVoInt(Zemi.ZemiKonfig("RBAV"))
        RBAS = Konv.TxtVoInt(Zemi.ZemiKonfig("RBAS"))

        ' Grid values for the BA layout, followed by its own top margin key.
        bBrEtikHorBA = Konv.TxtVoInt(Zemi.ZemiKonfig("BrEtikHorBA"))
        bBrEtikVertBA = Konv.TxtVoInt(Zemi.ZemiKonfig("BrEtikVertBA"))
        bEtikHorOffBA = Konv.TxtVoInt(Zemi.ZemiKonfig("EtikHorOffBA"))
        bEtikVertOffBA = Konv.TxtVoInt(Zemi.ZemiKonfig("EtikVertOffBA"))

        TopMargBA = Konv.TxtVoInt(Zemi.ZemiKonfig("TopMargBA"))

        ' Three font pairs for the BA layout: name, price and article code.
        FImeArtBA = Konv.ObjVoStr(Zemi.ZemiKonfig("FImeArtBA"))
        GFImeArtBA = Konv.TxtVoSingle(Zemi.ZemiKonfig("GFImeArtBA"))
        FCenaBA = Konv.ObjVoStr(Zemi.ZemiKonfig("FCenaBA"))
        GFCenaBA = Konv.TxtVoSingle(Zemi.ZemiKonfig("GFCenaBA"))
        FSifArtBA = Konv.ObjVoStr(Zemi.ZemiKonfig("FSifArtBA"))
        GFSifArtBA = Konv.TxtVoSingle(Zemi.ZemiKonfig("GFSifArtBA"))

        ' BA positions come in X and Y pairs. The bar height and width at the end of this block
        ' are whole numbers, like the A ones.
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

        ' Two more BA whole numbers, read from keys named exactly BAV and BAS.
        BAV = Konv.TxtVoInt(Zemi.ZemiKonfig("BAV"))
        BAS = Konv.TxtVoInt(Zemi.ZemiKonfig("BAS"))

        ' Grid values for the B layout, then its top margin and an orientation kept as text.
        bBrEtikHorB = Konv.TxtVoInt(Zemi.ZemiKonfig("BrEtikHorB"))
        bBrEtikVertB = Konv.TxtVoInt(Zemi.ZemiKonfig("BrEtikVertB"))
        bEtikHorOffB = Konv.TxtVoInt(Zemi.ZemiKonfig("EtikHorOffB"))
        bEtikVertOffB = Konv.TxtVoInt(Zemi.ZemiKonfig("EtikVertOffB"))

        TopMargB = Konv.TxtVoInt(Zemi.ZemiKonfig("TopMargB"))

        POrientB = Konv.ObjVoStr(Zemi.ZemiKonfig("POrientB"))

        ' Each B text element carries a third string with an SF prefix, besides the usual font
        ' name and size. The same three-part pattern repeats for every B element below.
        ImeArtBX = Konv.TxtVoInt(Zemi.ZemiKonfig("ImeArtBX"))
        ImeArtBY = Konv.TxtVoInt(Zemi.ZemiKonfig("ImeArtBY"))
        FImeArtB = Konv.ObjVoStr(Zemi.ZemiKonfig("FImeArtB"))
        GFImeArtB = Konv.TxtVoSingle(Zemi.ZemiKonfig("GFImeArtB"))
        SFImeArtB = Konv.ObjVoStr(Zemi.ZemiKonfig("SFImeArtB"))

        ' The same X, Y, font, size and SF pattern as the name element, for the next B element.
        PaketBX = Konv.TxtVoInt(Zemi.ZemiKonfig("PaketBX"))
        PaketBY = Konv.TxtVoInt(Zemi.ZemiKonfig("PaketBY"))
        FPaketB = Konv.ObjVoStr(Zemi.ZemiKonfig("FPaketB"))
        GFPaketB = Konv.TxtVoSingle(Zemi.ZemiKonfig("GFPaketB"))
        SFPaketB = Konv.ObjVoStr(Zemi.ZemiKonfig("SFPaketB"))

        ' The position of the next B price element, with its three-part font just below.
        CenaPakBX = Konv.TxtVoInt(Zemi.ZemiKonfig("CenaPakBX"))
        CenaPakBY = Konv.TxtVoInt(Zemi.ZemiKonfig("CenaPakBY"))

        FCenaPakB = Konv.ObjVoStr(Zemi.ZemiKonfig("FCenaPakB"))
        GFCenaPakB = Konv.TxtVoSingle(Zemi.ZemiKonfig("GFCenaPakB"))
        SFCenaPakB = Konv.ObjVoStr(Zemi.ZemiKonfig("SFCenaPakB"))

        ' Another B price element, following the same five-value pattern.
        CenaParBX = Konv.TxtVoInt(Zemi.ZemiKonfig("CenaParBX"))
        CenaParBY = Konv.TxtVoInt(Zemi.ZemiKonfig("CenaParBY"))

        FCenaParB = Konv.ObjVoStr(Zemi.ZemiKonfig("FCenaParB"))
        GFCenaParB = Konv.TxtVoSingle(Zemi.ZemiKonfig("GFCenaParB"))
        SFCenaParB = Konv.ObjVoStr(Zemi.ZemiKonfig("SFCenaParB"))

        ' The last B price element in this pattern, again with a position and a three-part font.
        CenaEdBX = Konv.TxtVoInt(Zemi.ZemiKonfig("CenaEdBX"))
        CenaEdBY = Konv.TxtVoInt(Zemi.ZemiKonfig("CenaEdBY"))

        FCenaEdB = Konv.ObjVoStr(Zemi.ZemiKonfig("FCenaEdB"))
        GFCenaEdB = Konv.TxtVoSingle(Zemi.ZemiKonfig("GFCenaEdB"))
        SFCenaEdB = Konv.ObjVoStr(Zemi.ZemiKonfig("SFCenaEdB"))

        ' The B free text has the same five-value set as the B price elements.
        SlTxtBX = Konv.TxtVoInt(Zemi.ZemiKonfig("SlTxtBX"))
        SlTxtBY = Konv.TxtVoInt(Zemi.ZemiKonfig("SlTxtBY"))

        FSlTxtB = Konv.ObjVoStr(Zemi.ZemiKonfig("FSlTxtB"))
        GFSlTxtB = Konv.TxtVoSingle(Zemi.ZemiKonfig("GFSlTxtB"))
        SFSlTxtB = Konv.ObjVoStr(Zemi.ZemiKonfig("SFSlTxtB"))

        ' A width and height read as whole numbers, followed by a three-part font for the B price
        ' caption.
        SirCenaB = Konv.TxtVoInt(Zemi.ZemiKonfig("SirCenaB"))
        VisCenaB = Konv.TxtVoInt(Zemi.ZemiKonfig("VisCenaB"))

        FNslCenaB = Konv.ObjVoStr(Zemi.ZemiKonfig("FNslCenaB"))
        GFNslCenaB = Konv.TxtVoSingle(Zemi.ZemiKonfig("GFNslCenaB"))

        SFNslCenaB = Konv.ObjVoStr(Zemi.ZemiKonfig("SFNslCenaB"))

        ' The S layout's orientation is text. Its margins and bar sizes below are all whole
        ' numbers.
        SPaperOrient = Konv.ObjVoStr(Zemi.ZemiKonfig("SPaperOrient"))

        STopMarg = Konv.TxtVoInt(Zemi.ZemiKonfig("STopMarg"))
        SLeftMarg = Konv.TxtVoInt(Zemi.ZemiKonfig("SLeftMarg"))
        SVisinaBar = Konv.TxtVoInt(Zemi.ZemiKonfig("SVisinaBar"))
        SSirinaBar = Konv.TxtVoInt(Zemi.ZemiKonfig("SSirinaBar"))

        ' Grid values for the S layout.
        bBrEtikHorS = Konv.TxtVoInt(Zemi.ZemiKonfig("BrEtikHorS"))
        bBrEtikVertS = Konv.TxtVoInt(Zemi.ZemiKonfig("BrEtikVertS"))
        bEtikHorOffS = Konv.TxtVoInt(Zemi.ZemiKonfig("EtikHorOffS"))
        bEtikVertOffS = Konv.TxtVoInt(Zemi.ZemiKonfig("EtikVertOffS"))

        ' The S pairs run from 1 to 7, with no S0 pair. The R and AR sets above start at index 0,
        ' so there are seven S pairs against eight in each of those.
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

        ' Four font pairs for the S layout, using the F and GF prefixes with an S suffix.
        FSifArtS = Konv.ObjVoStr(Zemi.ZemiKonfig("FSifArtS"))
        GFSifArtS = Konv.TxtVoSingle(Zemi.ZemiKonfig("GFSifArtS"))
        FImeArtS = Konv.ObjVoStr(Zemi.ZemiKonfig("FImeArtS"))
        GFImeArtS = Konv.TxtVoSingle(Zemi.ZemiKonfig("GFImeArtS"))
        FNslS = Konv.ObjVoStr(Zemi.ZemiKonfig("FNslS"))
        GFNslS = Konv.TxtVoSingle(Zemi.ZemiKonfig("GFNslS"))
        FCena2S = Konv.ObjVoStr(Zemi.ZemiKonfig("FCena2S"))
        GFCena2S = Konv.TxtVoSingle(Zemi.ZemiKonfig("GFCena2S"))

        ' Each S element has an X and a Y key. Caption elements carry Nsl in the key, so each
        ' value and its caption are placed separately.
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

        '*******************
        ' LANRAVAN mali etiketi
        '*******************

        bBrEtikHorLANRAVAN = Konv.TxtVoInt(Zemi.ZemiKonfig("BrEtikHorLANRAVAN"))
        ' Grid values for the first small-label layout. None of its positions use the LMarg key
        ' naming.
        bBrEtikVertLANRAVAN = Konv.TxtVoInt(Zemi.ZemiKonfig("BrEtikVertLANRAVAN"))
        bEtikHorOffLANRAVAN = Konv.TxtVoInt(Zemi.ZemiKonfig("EtikHorOffLANRAVAN"))
        bEtikVertOffLANRAVAN = Konv.TxtVoInt(Zemi.ZemiKonfig("EtikVertOffLANRAVAN"))

        iTMargLANRAVAN = Konv.TxtVoInt(Zemi.ZemiKonfig("TMargLANRAVAN"))
        iLMargLANRAVAN = Konv.TxtVoInt(Zemi.ZemiKonfig("LMargLANRAVAN"))
        ' As with 128B, the LANRAVAN bar height and width are read as Single.
        iVisBarLANRAVAN = Konv.TxtVoSingle(Zemi.ZemiKonfig("VisinaBarLANRAVAN"))
        iSirBarLANRAVAN = Konv.TxtVoSingle(Zemi.ZemiKonfig("SirinaBarLANRAVAN"))

        ' A box width and height for the name, read as whole numbers like the 128B box.
        bRectImeSirLANRAVAN = Konv.TxtVoInt(Zemi.ZemiKonfig("RectImeSirLANRAVAN"))
        bRectImeVisLANRAVAN = Konv.TxtVoInt(Zemi.ZemiKonfig("RectImeVisLANRAVAN"))

        ' Two font pairs, for the name and for the quantity, each with a Single size.
        FontImeArtLANRAVAN = Konv.ObjVoStr(Zemi.ZemiKonfig("FontImeArtLANRAVAN"))
        GFontImeArtLANRAVAN = Konv.TxtVoSingle(Zemi.ZemiKonfig("GFontImeArtLANRAVAN"))
        FontKolicLANRAVAN = Konv.ObjVoStr(Zemi.ZemiKonfig("FontKolicLANRAVAN"))
        GFontKolicLANRAVAN = Konv.TxtVoSingle(Zemi.ZemiKonfig("GFontKolicLANRAVAN"))

        ' All MIK positions go through ObjVoInt, following the 128B position convention rather
        ' than TxtVoInt.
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

        ' The suffix-2 small-label layout repeats the first set key for key, with 2 appended to
        ' every key.
        bBrEtikHorLANRAVAN2 = Konv.TxtVoInt(Zemi.ZemiKonfig("BrEtikHorLANRAVAN2"))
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

        ' The Nom position and its two text switches appear only in the suffix-2 set, not in the
        ' first small-label set.
        iNomMIKX2 = Konv.ObjVoInt(Zemi.ZemiKonfig("NomMIKX2"))
        iNomMIKY2 = Konv.ObjVoInt(Zemi.ZemiKonfig("NomMIKY2"))
        PecNomLANRAVAN2 = Konv.ObjVoStr(Zemi.ZemiKonfig("PecNomLANRAVAN2"))
        PecEAN13LANRAVAN2 = Konv.ObjVoStr(Zemi.ZemiKonfig("PecEAN13LANRAVAN2"))

        ' The suffix-2 small labels add a font, a box and a position for the company name, which
        ' the first set lacks.
        FontImePretLANRAVAN2 = Konv.ObjVoStr(Zemi.ZemiKonfig("FontImePretLANRAVAN2"))
        GFontImePretLANRAVAN2 = Konv.TxtVoSingle(Zemi.ZemiKonfig("GFontImePretLANRAVAN2"))

        bRectImePretSirLANRAVAN2 = Konv.TxtVoInt(Zemi.ZemiKonfig("RectImePretSirLANRAVAN2"))
        bRectImePretVisLANRAVAN2 = Konv.TxtVoInt(Zemi.ZemiKonfig("RectImePretVisLANRAVAN2"))

        iImePretMIKX2 = Konv.ObjVoInt(Zemi.ZemiKonfig("ImePretMIKX2"))
        iImePretMIKY2 = Konv.ObjVoInt(Zemi.ZemiKonfig("ImePretMIKY2"))

        ' A logo position, read as whole numbers through ObjVoInt like the other MIK values.
        iLogoMIKX2 = Konv.ObjVoInt(Zemi.ZemiKonfig("LogoMIKX2"))
        iLogoMIKY2 = Konv.ObjVoInt(Zemi.ZemiKonfig("LogoMIKY2"))

        '********* Kor ****************

        slobBrEtikHor = 0 ' vo etiketiranje
        ' Both values are set to 0 here and not read from configuration, unlike every other grid
        ' value in this constructor.
        slobBrEtikVert = 0

        ' Grid values for the Kor layout, then its margins, name box and one font pair.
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

        ' Both Kor positions use ObjVoInt, like the MIK and 128B positions.
        iKorX = Konv.ObjVoInt(Zemi.ZemiKonfig("KorX"))
        iKorY = Konv.ObjVoInt(Zemi.ZemiKonfig("KorY"))

        iRbrKorX = Konv.ObjVoInt(Zemi.ZemiKonfig("RbrKorX"))
        iRbrKorY = Konv.ObjVoInt(Zemi.ZemiKonfig("RbrKorY"))

        ' Grid values for the F layout.
        bBrEtikHorF = Konv.TxtVoInt(Zemi.ZemiKonfig("BrEtikHorF"))
        bBrEtikVertF = Konv.TxtVoInt(Zemi.ZemiKonfig("BrEtikVertF"))
        bEtikHorOffF = Konv.TxtVoInt(Zemi.ZemiKonfig("EtikHorOffF"))
        bEtikVertOffF = Konv.TxtVoInt(Zemi.ZemiKonfig("EtikVertOffF"))

        ' F positions follow the basic naming, LMarg for X and Y for Y, with an F suffix.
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

        ' Two font pairs for the F name and price, and a third pair for its free text below.
        FontImeArtF = Konv.ObjVoStr(Zemi.ZemiKonfig("FontImeArtF"))
        GFontImeArtF = Konv.TxtVoSingle(Zemi.ZemiKonfig("GFontImeArtF"))
        FontCenaF = Konv.ObjVoStr(Zemi.ZemiKonfig("FontCenaF"))
        GFontCenaF = Konv.TxtVoSingle(Zemi.ZemiKonfig("GFontCenaF"))

        ' Positions for a picture and a text element on the F layout, read as whole numbers.
        iSlikaXF = Konv.TxtVoInt(Zemi.ZemiKonfig("SlikaXF"))
        iSlikaYF = Konv.TxtVoInt(Zemi.ZemiKonfig("SlikaYF"))
        iTekstXF = Konv.TxtVoInt(Zemi.ZemiKonfig("TekstXF"))
        iTekstYF = Konv.TxtVoInt(Zemi.ZemiKonfig("TekstYF"))

        FontTekstF = Konv.ObjVoStr(Zemi.ZemiKonfig("FontTekstF"))
        GFontTekstF = Konv.TxtVoSingle(Zemi.ZemiKonfig("GFontTekstF"))

        ' Widths and heights for the F name and text boxes, all whole numbers.
        iSirImeArtF = Konv.TxtVoInt(Zemi.ZemiKonfig("SirImeArtF"))
        iVisImeArtF = Konv.TxtVoInt(Zemi.ZemiKonfig("VisImeArtF"))
        iSirTekstF = Konv.TxtVoInt(Zemi.ZemiKonfig("SirTekstF"))
        iVisTekstF = Konv.TxtVoInt(Zemi.ZemiKonfig("VisTekstF"))

        ' Both F switches are kept as text. Their values are interpreted by the code that reads
        ' them.
        OrientF = Konv.ObjVoStr(Zemi.ZemiKonfig("OrientF"))
        PecSifArtF = Konv.ObjVoStr(Zemi.ZemiKonfig("PecSifArtF"))

        '****************** etiketa G

        iSifArtXG = Konv.TxtVoInt(Zemi.ZemiKonfig("SifArtLMargG"))
        ' G positions follow the LMarg naming with a G suffix. The pack position is the one
        ' exception in this group.
        iImeArtXG = Konv.TxtVoInt(Zemi.ZemiKonfig("ImeArtLMargG"))
        iDenariXG = Konv.TxtVoInt(Zemi.ZemiKonfig("DenariLMargG"))
        iPariXG = Konv.TxtVoInt(Zemi.ZemiKonfig("PariLMargG"))
        iSifBarXG = Konv.TxtVoInt(Zemi.ZemiKonfig("SifBarLMargG"))
        ' This X value comes from key PakuvG, without the X or LMarg the other keys here carry,
        ' while its Y partner is PakuvYG. A configuration entry must use these exact names.
        iPakuvXG = Konv.TxtVoInt(Zemi.ZemiKonfig("PakuvG"))

        iSifArtYG = Konv.TxtVoInt(Zemi.ZemiKonfig("SifArtYG"))
        iImeArtYG = Konv.TxtVoInt(Zemi.ZemiKonfig("ImeArtYG"))
        iDenariYG = Konv.TxtVoInt(Zemi.ZemiKonfig("DenariYG"))
        iPariYG = Konv.TxtVoInt(Zemi.ZemiKonfig("PariYG"))
        iSifBarYG = Konv.TxtVoInt(Zemi.ZemiKonfig("SifBarYG"))
        iPakuvYG = Konv.TxtVoInt(Zemi.ZemiKonfig("PakuvYG"))

        FontImeArtG = Konv.ObjVoStr(Zemi.ZemiKonfig("FontImeArtG"))
        GFontImeArtG = Konv.TxtVoSingle(Zemi.ZemiKonfig("GFontImeArtG"))
        ' One font name, FontDenPariG, is shared by two sizes, GFontDenG and GFontPariG. Both
        ' price parts use the same face at different sizes.
        FontDenPariG = Konv.ObjVoStr(Zemi.ZemiKonfig("FontDenPariG"))
        GFontDenG = Konv.TxtVoSingle(Zemi.ZemiKonfig("GFontDenG"))
        GFontPariG = Konv.TxtVoSingle(Zemi.ZemiKonfig("GFontPariG"))
        FontSifArtPakuvG = Konv.ObjVoStr(Zemi.ZemiKonfig("FontSifArtPakuvG"))
        GFontSifArtPakuvG = Konv.TxtVoSingle(Zemi.ZemiKonfig("GFontSifArtPakuvG"))

        ' The G free-text position, matching the suffix-2 free-text key pattern.
        iSlobTekstXG = Konv.TxtVoInt(Zemi.ZemiKonfig("SlobTekstLMargG"))
        iSlobTekstYG = Konv.TxtVoInt(Zemi.ZemiKonfig("SlobTekstYG"))

        ' Two boxes for the G layout, one for the name and one for the price part, with the grid
        ' values read between them.
        bRectImeSirG = Konv.TxtVoInt(Zemi.ZemiKonfig("RectImeSirG"))
        bRectImeVisG = Konv.TxtVoInt(Zemi.ZemiKonfig("RectImeVisG"))

        bBrEtikHorG = Konv.TxtVoInt(Zemi.ZemiKonfig("BrEtikHorG"))
        bBrEtikVertG = Konv.TxtVoInt(Zemi.ZemiKonfig("BrEtikVertG"))
        bEtikHorOffG = Konv.TxtVoInt(Zemi.ZemiKonfig("EtikHorOffG"))
        bEtikVertOffG = Konv.TxtVoInt(Zemi.ZemiKonfig("EtikVertOffG"))

        bRectDenSirG = Konv.TxtVoInt(Zemi.ZemiKonfig("RectDenSirG"))
        bRectDenVisG = Konv.TxtVoInt(Zemi.ZemiKonfig("RectDenVisG"))

        ' Two prefix strings kept as text from configuration. This constructor does not combine
        ' them with anything.
        Prefix_MKProiz = Konv.ObjVoStr(Zemi.ZemiKonfig("Prefix_MKProiz"))
        Prefix_MKZaSite = Konv.ObjVoStr(Zemi.ZemiKonfig("Prefix_MKZaSite"))

        ' Both shortening switches are kept as text.
        sokriValuta = Konv.ObjVoStr(Zemi.ZemiKonfig("SokriValuta"))
        sokriDeni = Konv.ObjVoStr(Zemi.ZemiKonfig("SokriDeni"))

        ' The price captions come from TekParam, not from the label configuration, so they follow
        ' the general price setup rather than any layout key.
        ImeMalCena = TekParam.CenaNaslov2
        ' The caption numbering does not follow the field order: ImeMalCena takes CenaNaslov2,
        ' ImeDogCena takes CenaNaslov1 and ImeGotCena takes CenaNaslov3. Swapping them would label
        ' prices with the wrong captions.
        ImeDogCena = TekParam.CenaNaslov1
        ImeGotCena = TekParam.CenaNaslov3
        ImeSpeCena = TekParam.CenaNaslovSpe

        ' These are fixed defaults for the text printed under the barcode. Human-readable
        ' characters are on, at size 9, with a vertical gap of 2 before them, in the same font
        ' family as fLatMal.
        bDaliCoveckiZnaci = True
        bGoleminaFont = 9
        bImeFont = TekProm.fontTekNum
        bOffYPredCovecki = 2

        ' Name, barcode and declaration printing all start switched on. No configuration key is
        ' read for them here.
        bPecIme = DaNe.Da
        ' These overwrite nothing from configuration. The ArtEtiketi constructor instead takes the
        ' first two as parameters and sets the third to DaNe.Ne.
        bPecBarKod = DaNe.Da
        bPecDekl = DaNe.Da

        ' Each row holds seven integers, and its first value equals its own index, 0 to 102, so
        ' position and leading value always agree. The start rows below continue that numbering at
        ' 103 to 105.
        aSiteCode = New Integer()() { _
            New Integer() {0, 1, 2, 4, 2, 8, 2}, _
            New Integer() {1, 1, 2, 5, 2, 8, 2}, _
            New Integer() {2, 1, 2, 5, 2, 9, 2}, _
            New Integer() {3, 1, 1, 4, 1, 7, 2}, _
            New Integer() {4, 1, 1, 4, 1, 8, 2}, _
            New Integer() {5, 1, 1, 5, 1, 8, 2}, _
            New Integer() {6, 1, 1, 4, 2, 8, 1}, _
            New Integer() {7, 1, 1, 4, 2, 9, 1}, _
            New Integer() {8, 1, 1, 5, 2, 9, 1}, _
            New Integer() {9, 1, 2, 5, 1, 8, 1}, _
            New Integer() {10, 1, 2, 5, 1, 9, 1}, _
            New Integer() {11, 1, 2, 6, 1, 9, 1}, _
            New Integer() {12, 1, 1, 3, 2, 7, 3}, _
            New Integer() {13, 1, 1, 4, 2, 7, 3}, _
            New Integer() {14, 1, 1, 4, 2, 8, 3}, _
            New Integer() {15, 1, 1, 3, 3, 8, 2}, _
            New Integer() {16, 1, 1, 4, 3, 8, 2}, _
            New Integer() {17, 1, 1, 4, 3, 9, 2}, _
            New Integer() {18, 1, 2, 5, 3, 10, 1}, _
            New Integer() {19, 1, 2, 5, 1, 7, 3}, _
            New Integer() {20, 1, 2, 5, 1, 8, 3}, _
            New Integer() {21, 1, 2, 4, 3, 9, 1}, _
            New Integer() {22, 1, 2, 5, 3, 9, 1}, _
            New Integer() {23, 1, 3, 5, 2, 8, 3}, _
            New Integer() {24, 1, 3, 5, 1, 8, 2}, _
            New Integer() {25, 1, 3, 6, 1, 8, 2}, _
            New Integer() {26, 1, 3, 6, 1, 9, 2}, _
            New Integer() {27, 1, 3, 5, 2, 9, 1}, _
            New Integer() {28, 1, 3, 6, 2, 9, 1}, _
            New Integer() {29, 1, 3, 6, 2, 10, 1}, _
            New Integer() {30, 1, 2, 4, 2, 7, 2}, _
            New Integer() {31, 1, 2, 4, 2, 9, 2}, _
            New Integer() {32, 1, 2, 6, 2, 9, 2}, _
            New Integer() {33, 1, 1, 3, 1, 7, 2}, _
            New Integer() {34, 1, 1, 5, 1, 7, 2}, _
            New Integer() {35, 1, 1, 5, 1, 9, 2}, _
            New Integer() {36, 1, 1, 3, 2, 8, 1}, _
            New Integer() {37, 1, 1, 5, 2, 8, 1}, _
            New Integer() {38, 1, 1, 5, 2, 10, 1}, _
            New Integer() {39, 1, 2, 4, 1, 8, 1}, _
            New Integer() {40, 1, 2, 6, 1, 8, 1}, _
            New Integer() {41, 1, 2, 6, 1, 10, 1}, _
            New Integer() {42, 1, 1, 3, 2, 6, 3}, _
            New Integer() {43, 1, 1, 3, 2, 8, 3}, _
            New Integer() {44, 1, 1, 5, 2, 8, 3}, _
            New Integer() {45, 1, 1, 3, 3, 7, 2}, _
            New Integer() {46, 1, 1, 3, 3, 9, 2}, _
            New Integer() {47, 1, 1, 5, 3, 9, 2}, _
            New Integer() {48, 1, 3, 5, 3, 9, 2}, _
            New Integer() {49, 1, 2, 4, 1, 8, 3}, _
            New Integer() {50, 1, 2, 6, 1, 8, 3}, _
            New Integer() {51, 1, 2, 4, 3, 8, 1}, _
            New Integer() {52, 1, 2, 4, 3, 10, 1}, _
            New Integer() {53, 1, 2, 4, 3, 8, 3}, _
            New Integer() {54, 1, 3, 5, 1, 7, 2}, _
            New Integer() {55, 1, 3, 5, 1, 9, 2}, _
            New Integer() {56, 1, 3, 7, 1, 9, 2}, _
            New Integer() {57, 1, 3, 5, 2, 8, 1}, _
            New Integer() {58, 1, 3, 5, 2, 10, 1}, _
            New Integer() {59, 1, 3, 7, 2, 10, 1}, _
            New Integer() {60, 1, 3, 5, 4, 10, 1}, _
            New Integer() {61, 1, 2, 5, 1, 10, 1}, _
            New Integer() {62, 1, 4, 8, 1, 10, 1}, _
            New Integer() {63, 1, 1, 3, 1, 6, 2}, _
            New Integer() {64, 1, 1, 3, 1, 8, 2}, _
            New Integer() {65, 1, 1, 4, 1, 6, 2}, _
            New Integer() {66, 1, 1, 4, 1, 9, 2}, _
            New Integer() {67, 1, 1, 6, 1, 8, 2}, _
            New Integer() {68, 1, 1, 6, 1, 9, 2}, _
            New Integer() {69, 1, 1, 3, 2, 7, 1}, _
            New Integer() {70, 1, 1, 3, 2, 9, 1}, _
            New Integer() {71, 1, 1, 4, 2, 7, 1}, _
            New Integer() {72, 1, 1, 4, 2, 10, 1}, _
            New Integer() {73, 1, 1, 6, 2, 9, 1}, _
            New Integer() {74, 1, 1, 6, 2, 10, 1}, _
            New Integer() {75, 1, 2, 7, 1, 10, 1}, _
            New Integer() {76, 1, 2, 5, 1, 7, 1}, _
            New Integer() {77, 1, 4, 6, 3, 10, 1}, _
            New Integer() {78, 1, 2, 7, 1, 9, 1}, _
            New Integer() {79, 1, 1, 5, 4, 10, 1}, _
            New Integer() {80, 1, 1, 3, 1, 6, 4}, _
            New Integer() {81, 1, 1, 4, 1, 6, 4}, _
            New Integer() {82, 1, 1, 4, 1, 7, 4}, _
            New Integer() {83, 1, 1, 3, 4, 9, 1}, _
            New Integer() {84, 1, 1, 4, 4, 9, 1}, _
            New Integer() {85, 1, 1, 4, 4, 10, 1}, _
            New Integer() {86, 1, 4, 6, 1, 9, 1}, _
            New Integer() {87, 1, 4, 7, 1, 9, 1}, _
            New Integer() {88, 1, 4, 7, 1, 10, 1}, _
            New Integer() {89, 1, 2, 4, 2, 7, 4}, _
            New Integer() {90, 1, 2, 4, 4, 9, 2}, _
            New Integer() {91, 1, 4, 6, 2, 9, 2}, _
            New Integer() {92, 1, 1, 3, 1, 5, 4}, _
            New Integer() {93, 1, 1, 3, 1, 7, 4}, _
            New Integer() {94, 1, 1, 5, 1, 7, 4}, _
            New Integer() {95, 1, 1, 3, 4, 8, 1}, _
            New Integer() {96, 1, 1, 3, 4, 10, 1}, _
            New Integer() {97, 1, 4, 6, 1, 8, 1}, _
            New Integer() {98, 1, 4, 6, 1, 10, 1}, _
            New Integer() {99, 1, 1, 3, 3, 7, 4}, _
            New Integer() {100, 1, 1, 3, 4, 8, 3}, _
            New Integer() {101, 1, 3, 5, 1, 7, 4}, _
            New Integer() {102, 1, 4, 6, 1, 8, 3}}

        ' START A
        aStartA = New Integer() {103, 1, 2, 4, 1, 9, 1}

        ' START B
        aStartB = New Integer() {104, 1, 2, 4, 1, 7, 1}

        ' START C
        aStartC = New Integer() {105, 1, 2, 4, 1, 7, 3}

        '   Stop Code
        aStop = New Integer() {0, 1, 2, 6, 3, 10, 1}

        '   Term Bar --  Store Values as StartC
        aTerm = New Integer() {0, 1, 2, 0, 0, 0, 0}

        '   Shift Data  (Store from startC ? )
        aShiftB = New Integer() {100, 1, 1, 3, 4, 8, 3}

        ' aShiftC holds the same values as aSiteCode row 99, and aShiftB holds the same values as
        ' row 100. If either table changes, these must change with it.
        aShiftC = New Integer() {99, 1, 1, 3, 3, 7, 4}

        ' Each of these tables has 10 entries indexed by the digit 0 to 9, and each entry is 7
        ' characters. Every Right_Hand pattern is the bitwise inverse of the LeftHand_Odd pattern
        ' for the same digit. Every LeftHand_Even pattern is the Right_Hand pattern read
        ' backwards, so 1110010 becomes 0100111. Each Parity string has 6 letters and always
        ' starts with O. Editing one table without the others breaks these relations.
        LeftHand_Odd = New String() {"0001101", "0011001", "0010011", "0111101", "0100011", _
            "0110001", "0101111", "0111011", "0110111", "0001011"}
        '-----
        LeftHand_Even = New String() {"0100111", "0110011", "0011011", "0100001", "0011101", _
            "0111001", "0000101", "0010001", "0001001", "0010111"}
        '-----
        Right_Hand = New String() {"1110010", "1100110", "1101100", "1000010", "1011100", _
            "1001110", "1010000", "1000100", "1001000", "1110100"}
        '
        'Parity
        Parity = New String() {"OOOOOO", "OOEOEE", "OOEEOE", "OOEEEO", "OEOOEE", _
            "OEEOOE", "OEEEOO", "OEOEOE", "OEOEEO", "OEEOEO"}

        ' This holds printable ASCII from space to tilde, 95 characters in all; the character at
        ' 0-based position n has code 32 + n. A character outside that range, such as a non-ASCII
        ' letter, has no position in this string.
        sKarakteri = " !""#$%&'()*+,-./0123456789:;<=>?@ABCDEFGHIJKLMNOPQRSTUVWXYZ[\]^_`abcdefghijklmnopqrstuvwxyz{|}~"

        ' B  
        Code_B = New String() { _
            "11011001100", "11001101100", "11001100110", "10010011000", "10010001100", _
            "10001001100", "10011001000", "10011000100", "10001100100", "11001001000", _
            "11001000100", "11000100100", "10110011100", "10011011100", "10011001110", _
            "10111001100", "10011101100", "10011100110", "11001110010", "11001011100", _
            "11001001110", "11011100100", "11001110100", "11101101110", "11101001100", _
            "11100101100", "11100100110", "11101100100", "11100110100", "11100110010", _
            "11011011000", "11011000110", "11000110110", "10100011000", "10001011000", _
            "10001000110", "10110001000", "10001101000", "10001100010", "11010001000", _
            "11000101000", "11000100010", "10110111000", "10110001110", "10001101110", _
            "10111011000", "10111000110", "10001110110", "11101110110", "11010001110", _
            "11000101110", "11011101000", "11011100010", "11011101110", "11101011000", _
            "11101000110", "11100010110", "11101101000", "11101100010", "11100011010", _
            "11101111010", "11001000010", "11110001010", "10100110000", "10100001100", _
            "10010110000", "10010000110", "10000101100", "10000100110", "10110010000", _
            "10110000100", "10011010000", "10011000010", "10000110100", "10000110010", _
            "11000010010", "11001010000", "11110111010", "11000010100", "10001111010", _
            "10100111100", "10010111100", "10010011110", "10111100100", "10011110100", _
            "10011110010", "11110100100", "11110010100", "11110010010", "11011011110", _
            "11011110110", "11110110110", "10101111000", "10100011110", "10001011110", _
            "10111101000", "10111100010", "11110101000", "11110100010", "10111011110", _
            "10111101110", "11101011110", "11110101110", "11010000100", "11010010000", _
            "11010011100"}

        ' All running counters and grid positions are reset here, before PecatiOpst is called, so
        ' each new form starts filling from the first label position.
        iBrojac = 0
        ' The running totals start at zero for every form, so a count never carries over from an
        ' earlier print.
        iBrojacDosegaVkupno = 0

        ' Every layout has its own horizontal and vertical counter pair, so filling one grid never
        ' moves another.
        iBrEtikHor = 0
        iBrEtikVert = 0

        iBrEtikHorFriz = 0
        iBrEtikVertFriz = 0

        iBrEtikHorK = 0
        iBrEtikVertK = 0

        ' The Dek layout's counters are named with De, not Dek, even though its configuration
        ' fields use Dek.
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

        ' The labels per sheet is columns times rows, so BrEtikHor 3 and BrEtikVert 8 give 24. A
        ' missing or zero key for either value makes the product 0. Only these three layouts get a
        ' product computed here.
        bBrojacEtik = bBrEtikHor * bBrEtikVert
        bBrojacEtikFriz = bBrEtikHorFriz * bBrEtikVertFriz
        bBrojacEtikK = bBrEtikHorK * bBrEtikVertK

        ' The starting label number is reset to zero along with the counters.
        iOdEtikBr = 0

        ' These four fonts are built once per form. fLatGol and fLatMid name Arial Narrow directly
        ' instead of a configured font.
        fKirGol = New System.Drawing.Font(TekProm.fontTek, 16, FontStyle.Regular)
        ' The small font uses TekProm.fontTekNum, the same family given to bImeFont above for the
        ' human-readable barcode text, but at size 8 instead of 9.
        fLatMal = New System.Drawing.Font(TekProm.fontTekNum, 8, FontStyle.Regular)

        fLatGol = New System.Drawing.Font("Arial Narrow", 42, FontStyle.Bold)
        fLatMid = New System.Drawing.Font("Arial Narrow", 21, FontStyle.Bold)

        ' ImeArt2 and SifBar2 get no starting value, so they stay Nothing when the article lookup
        ' below fails.
        Dim ImeArt2, IzgledDatRok_, IzgledDeklArt As String
        ' Holds the article's RokTraDen as whole days. It stays 0 when the lookup fails, which
        ' later skips the expiry calculation.
        Dim iPrevzemanjeImart As Integer
        Dim DeklArt, EdMera As String
        Dim DaliRokSeStavaVoEtiketa As String
        ' Left at the Date default when LotBr is blank. Every later use of it is inside a branch
        ' that requires bVoPre, so that default is never printed.
        Dim IzgledDatum As Date
        Dim SifBar2 As String


        ' Both date texts start empty, so a blank lot or a failed expiry condition leaves empty
        ' strings in the record rather than Nothing.
        IzgledDatRok_ = ""
        iPrevzemanjeImart = 0
        DeklArt = ""
        EdMera = ""
        IzgledDeklArt = ""

        ' Records that a lot date was parsed. The expiry step below needs it, because it adds days
        ' to that parsed date.
        Dim bVoPre As Boolean = False

        ' Only an exact "N" hides the lot-date text; an empty or any other value shows it.
        DaliRokSeStavaVoEtiketa = TekParam.ZemiStr("EMag_DaliDatum")

        ' LotBr must not be Nothing, because Trim is called on it directly. The check uses the
        ' trimmed text, but the Substring calls below use the untrimmed text, so leading spaces
        ' shift the date fields.
        If LotBr.Trim() <> "" Then
            ' Set before the date is parsed, so any lot with non-blank text counts as having a
            ' date when the expiry condition is checked.
            bVoPre = True

            ' The first six characters of LotBr are read as yymmdd and rearranged into dd.mm.yy
            ' for the conversion. A non-blank LotBr shorter than 6 characters makes Substring
            ' throw ArgumentOutOfRangeException.
            IzgledDatum = Konv.ObjVoDate(LotBr.Substring(4, 2) & "." & LotBr.Substring(2, 2) & "." & LotBr.Substring(0, 2))
            Dim pomD, pomM, pomG As String
            ' PadLeft makes single digits two characters wide, so day 5 becomes "05" and month 3
            ' becomes "03".
            pomD = IzgledDatum.Day.ToString.PadLeft(2, "0"c)
            pomM = IzgledDatum.Month.ToString.PadLeft(2, "0"c)
            ' This takes the last two digits of the four-digit year, so the result is always
            ' ddmmyy with zero-padded day and month.
            pomG = (IzgledDatum.Year.ToString).Substring(2, 2)
            ' The parsed date is written back as ddmmyy, the reverse of the yymmdd order at the
            ' start of LotBr. A lot beginning yymmdd yields ddmmyy here.
            Dim LotBrDat As String = pomD & pomM & pomG
            ' This appends characters 14 to 16 of SpecOzn to the lot date. Mid is 1-based and
            ' returns a shorter or empty string when SpecOzn is too short, so no exception occurs
            ' here.
            IzgledDeklArt = LotBrDat & Mid(SpecOzn, 14, 3)
        End If

        ' The calling form is kept for later use; this constructor does not read from it.
        bVoForm = VoForma

        ' The label type is always fixed to "lanravan" here, whatever the configured layouts are.
        bKojaEtiketa = "lanravan"

        ' A new article object is created for this form only. Podigni fills it from SifArt.
        Dim BArtD As New BazaArtikl
        Dim GreskaB As Greski
        ' Stays False unless Podigni succeeds. It is the second condition for printing at the end.
        Dim bArtNajden As Boolean = False

        ' If the article is not found, the error in GreskaB is not read. The name and Nom stay
        ' Nothing, DeklArt and EdMera stay empty, and RokTraDen stays 0, so no expiry date is
        ' produced.
        If BArtD.Podigni(SifArt, PodigniOpcii.Postoecki, GreskaB) Then
            ' Naziv Artikal
            ImeArt2 = BArtD.ImeArt.Trim

            ' The declaration text is trimmed here but may still be dropped later, depending on
            ' the firm check before it is copied into the record.
            DeklArt = BArtD.DeklArt.Trim
            ' Converted to a whole number of days. A value of 0 or below means no expiry date is
            ' built.
            iPrevzemanjeImart = Konv.ObjVoInt(BArtD.RokTraDen)
            ' The unit of measure is trimmed and copied into the record unchanged.
            EdMera = BArtD.EdM.Trim

            ' Unlike the name and declaration, Nom is not trimmed before it goes into the record.
            SifBar2 = BArtD.Nom
            bArtNajden = True

        End If

        ' An expiry date is produced only when there is a lot number and RokTraDen is above 0.
        ' Otherwise IzgledDatRok_ stays empty. The days are added to the lot date, so a lot date
        ' plus 30 days gives the expiry in the same ddmmyy form.
        If iPrevzemanjeImart > 0 AndAlso bVoPre = True Then
            ' DateAdd rolls over months and years, so adding days near a month or year end gives
            ' the correct following month and year.
            IzgledDatum = DateAdd(DateInterval.Day, CDbl(iPrevzemanjeImart), IzgledDatum)
            ' The same ddmmyy formatting as the lot date, so both texts on the label share one
            ' layout.
            Dim smD, smM, smG As String
            smD = IzgledDatum.Day.ToString.PadLeft(2, "0"c)
            smM = IzgledDatum.Month.ToString.PadLeft(2, "0"c)
            smG = (IzgledDatum.Year.ToString).Substring(2, 2)
            IzgledDatRok_ = smD & smM & smG
        End If

        ' ReDim with upper bound 0 gives exactly one record, at index 0, and drops any earlier
        ' contents. Every label printed from this form uses this one record.
        ReDim KojTekstEtiketa(0)

        ' The index is fixed at 0, the only slot of the one-record array.
        Dim Bef As Integer
        Bef = 0
        ' The article name is stored as trimmed by the lookup. Unlike the ArtEtiketi constructor,
        ' it is not upper-cased.
        KojTekstEtiketa(Bef).bImeart = ImeArt2

        ' The second text line carries the lot-date text only when the EMag_DaliDatum check allows
        ' it.
        If DaliRokSeStavaVoEtiketa <> "N" Then
            ' Trimmed again here, though its parts are already fixed-width text. A short SpecOzn
            ' can leave it shorter than nine characters.
            KojTekstEtiketa(Bef).bImeArt2 = IzgledDeklArt.Trim
        Else
            ' An empty string, not Nothing, so code reading bImeArt2 always gets text.
            KojTekstEtiketa(Bef).bImeArt2 = ""
        End If

        ' The whole SpecOzn, untrimmed, becomes the barcode text. The article code is then cut
        ' from fixed positions of this same value.
        KojTekstEtiketa(Bef).bSif_bar = SpecOzn
        ' For the LANRAVAN company, bDeklArt is not assigned, so it keeps the structure's default value
        ' instead of the article declaration.
        If TekParam.KojaFirma.Trim <> "LANRAVAN" Then
            KojTekstEtiketa(Bef).bDeklArt = DeklArt
        End If
        ' Empty unless both the lot date and a positive RokTraDen were present.
        KojTekstEtiketa(Bef).bDatRok = IzgledDatRok_
        KojTekstEtiketa(Bef).bEdMera = EdMera

        ' Holds the slice of SpecOzn while it is converted into the article code.
        Dim ISpecOzn As String
        ' This takes characters 17 to 23 of SpecOzn. If SpecOzn is shorter than that, Mid returns
        ' a shorter or empty string rather than throwing.
        ISpecOzn = Mid(KojTekstEtiketa(Bef).bSif_bar, 17, 7)
        ' With a leading P, the six characters after it go through an integer conversion and back
        ' to text. Leading zeros are lost, so P000125 yields 125.
        If Mid(ISpecOzn, 1, 1) = "P" Then
            ISpecOzn = Konv.ObjVoStr(Konv.ObjVoInt(Mid(ISpecOzn, 2, 6)))
        Else
            ' Without a leading P, all seven characters go through a decimal conversion instead,
            ' so a fractional part can survive.
            ISpecOzn = Konv.ObjVoStr(Konv.ObjVoDec(Mid(ISpecOzn, 1, 7)))
        End If
        ' The record's article code comes from SpecOzn, not from the SifArt parameter. SifArt is
        ' used only for the lookup and is never stored in the record.
        KojTekstEtiketa(Bef).bSif_art = ISpecOzn
        ' This is the article's Nom, or Nothing if the lookup failed.
        KojTekstEtiketa(Bef).bSif_bar2 = SifBar2

        ' A negative count or a failed article lookup skips printing entirely. Zero still calls PecatiOpst.
        If KolkuEtik >= 0 AndAlso bArtNajden Then
            ' The count is passed straight through. The ArtEtiketi constructor always passes 1
            ' instead.
            PecatiOpst(KolkuEtik)
        End If

    End Sub

End Class

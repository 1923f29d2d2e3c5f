' Reads every label-layout setting from configuration and then prints a list of customer label
' entries. The constructor creates the PrintDocument and reads positions, fonts, grid sizes and
' on/off flags into fields, mostly through Zemi.ZemiKonfig and partly from TekParam. It then fills
' the barcode lookup tables, zeroes the grid counter of each layout and copies the incoming
' entries into KojTekstEtiketa. The last step calls PecatiOpst(1), and only when at least one
' entry was copied. That call comes after all the setup, so every field this constructor sets
' already holds its value when printing begins.
Imports System.Drawing.Printing
Imports WTrgP.Funkcii
Imports WTrgP.Tipovi
Imports System.Drawing.Text

Partial Public Class PecEtik
    Inherits System.Windows.Forms.Form

''' <summary>
''' VoForma is kept in bVoForm and polled through SakaPrekin while entries are copied, so the
''' calling screen can stop the copy. LMarg and OdEtikBr arrive as text and are converted near the
''' end. OdEtikBr must not be Nothing, because Trim is called on it directly.
''' </summary>
Sub New(ByVal VoForma As EkranOpst, ByVal sKojaEtiketa As String, ByVal KomEtiketi() As PodgPregKomint.TxtEtik, ByVal LMarg As String, ByVal OdEtikBr As String)
        ' The general orientation starts as "P". Layouts A, BA, S, B and F read their own
        ' orientation strings further down (APaperOrient, BAPaperOrient, SPaperOrient, POrientB,
        ' OrientF), so this value does not cover them.
        PaperOrient = "P"
        ' A single PrintDocument is created for this form; all printing started from this instance
        ' goes through pd.
        pd = New PrintDocument()
        ' An instance of Zemi is kept in ProcitajKonfig, while the reads in this constructor all
        ' call the shared Zemi.ZemiKonfig.
        ProcitajKonfig = New Zemi()
        ' The value is fixed here rather than read from configuration; 11 is also the length of
        ' the Code_B patterns defined below.
        bFixKolkuElem = 11

        ' Trimmed so that trailing spaces in the parameter do not change later comparisons with
        ' KojaFirma.
        KojaFirma = TekParam.KojaFirma.Trim()
        ' These two values come from TekParam.ZemiStr, not from the label configuration that the
        ' rest of the constructor reads.
        SifArt_Barkod = TekParam.ZemiStr("Etik_SifArt_Barkod")
        PecEtikImePretLANRAVAN2 = TekParam.ZemiStr("PecEtikImePretLANRAVAN2")

        ' GOLEMI
        sImePret = Konv.ObjVoStr(Zemi.ZemiKonfig("IMEPRET"))
        ' The header texts are converted with ObjVoStr and kept as plain strings.
        sAdresa = Konv.ObjVoStr(Zemi.ZemiKonfig("ADRESA"))
        sMesto = Konv.ObjVoStr(Zemi.ZemiKonfig("SMESTO"))

        ' Left offsets for the large label, each read as text and converted with TxtVoInt.
        iSifArtX = Konv.TxtVoInt(Zemi.ZemiKonfig("SifArtLMarg"))
        iImeArtX = Konv.TxtVoInt(Zemi.ZemiKonfig("ImeArtLMarg"))
        iDenariX = Konv.TxtVoInt(Zemi.ZemiKonfig("DenariLMarg"))
        iPariX = Konv.TxtVoInt(Zemi.ZemiKonfig("PariLMarg"))
        iSifBarX = Konv.TxtVoInt(Zemi.ZemiKonfig("SifBarLMarg"))

        ' Vertical positions that pair with the left offsets above, element by element.
        iSifArtY = Konv.TxtVoInt(Zemi.ZemiKonfig("SifArtY"))
        iImeArtY = Konv.TxtVoInt(Zemi.ZemiKonfig("ImeArtY"))
        iDenariY = Konv.TxtVoInt(Zemi.ZemiKonfig("DenariY"))
        iPariY = Konv.TxtVoInt(Zemi.ZemiKonfig("PariY"))

        iSifBarY = Konv.TxtVoInt(Zemi.ZemiKonfig("SifBarY"))

        ' iTMarg is the single top margin of the large layout; the other layouts read their own
        ' top margins under suffixed keys.
        iTMarg = Konv.TxtVoInt(Zemi.ZemiKonfig("TMarg"))


        ' Bar height is stored as an integer and bar width as a Single, so the width setting can
        ' hold a fractional value such as 1.5.
        bVisinaLenta = Konv.TxtVoInt(Zemi.ZemiKonfig("VisinaBar"))
        bSirinaElem = Konv.TxtVoSingle(Zemi.ZemiKonfig("SirinaBar"))

        ' Despite its s prefix, sGKirMal holds a Single size produced by TxtVoSingle; the font
        ' name is in sFKirMal.
        sFKirMal = Konv.ObjVoStr(Zemi.ZemiKonfig("FKirMal"))
        sGKirMal = Konv.TxtVoSingle(Zemi.ZemiKonfig("GKirMal"))

        ' Each font in this constructor is described by two fields: a family name read with
        ' ObjVoStr and a size read with TxtVoSingle under a key starting with G.
        FontDenGol = Konv.ObjVoStr(Zemi.ZemiKonfig("FontDenGol"))
        GFontDenGol = Konv.TxtVoSingle(Zemi.ZemiKonfig("GFontDenGol"))

        FontPariGol = Konv.ObjVoStr(Zemi.ZemiKonfig("FontPariGol"))
        GFontPariGol = Konv.TxtVoSingle(Zemi.ZemiKonfig("GFontPariGol"))

        ' Stampac takes the configuration value as returned, with no Konv conversion, unlike every
        ' other setting read here.
        Stampac = Zemi.ZemiKonfig("Stampac")

        FontDekl = Konv.ObjVoStr(Zemi.ZemiKonfig("FontDekl"))
        GFontDekl = Konv.TxtVoSingle(Zemi.ZemiKonfig("GFontDekl"))

        ' Switches such as PecDekl, PecEAN13 and PecAltImeArt are kept as strings, not Booleans,
        ' so any test of them compares text.
        PecDekl = Konv.ObjVoStr(Zemi.ZemiKonfig("PecDekl"))

        iDeklLMarg = Konv.TxtVoInt(Zemi.ZemiKonfig("DeklLMarg"))
        iDeklY = Konv.TxtVoInt(Zemi.ZemiKonfig("DeklY"))

        PecEAN13 = Konv.ObjVoStr(Zemi.ZemiKonfig("PecEAN13"))

        PecAltImeArt = Konv.ObjVoStr(Zemi.ZemiKonfig("PecAltImeArt"))
        ' ImeVal is read under the key "EtikImeVal", which differs from the field name; keep the
        ' key when renaming the field.
        ImeVal = Konv.ObjVoStr(Zemi.ZemiKonfig("EtikImeVal"))

        EtikPecPari = Konv.ObjVoStr(Zemi.ZemiKonfig("EtikPecPari"))
        ' Second-price printing has its own flag, position and font, so it can be placed
        ' independently of the main price.
        EtikVtoraCena = Konv.ObjVoStr(Zemi.ZemiKonfig("EtikVtoraCena"))
        iVtoraCenaX = Konv.TxtVoInt(Zemi.ZemiKonfig("VtoraCenaLMarg"))
        iVtoraCenaY = Konv.TxtVoInt(Zemi.ZemiKonfig("VtoraCenaY"))

        FontVtoraCena = Konv.ObjVoStr(Zemi.ZemiKonfig("FontVtoraCena"))
        GFontVtoraCena = Konv.TxtVoSingle(Zemi.ZemiKonfig("GFontVtoraCena"))


        ' Read as a Single, like the font sizes.
        EtikDenSir = Konv.TxtVoSingle(Zemi.ZemiKonfig("EtikDenSir"))

        ' malo
        iSifArtX2 = Konv.TxtVoInt(Zemi.ZemiKonfig("SifArtLMarg2"))
        ' The settings marked with the suffix 2 belong to the small layout, and mirror the large
        ' one with the addition of a declaration position.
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

        ' The small layout has its own article-name and price fonts, so changing the large-layout
        ' fonts does not affect it.
        FontImeArt2 = Konv.ObjVoStr(Zemi.ZemiKonfig("FontImeArt2"))
        GFontImeArt2 = Konv.TxtVoSingle(Zemi.ZemiKonfig("GFontImeArt2"))

        FontCena2 = Konv.ObjVoStr(Zemi.ZemiKonfig("FontCena2"))
        GFontCena2 = Konv.TxtVoSingle(Zemi.ZemiKonfig("GFontCena2"))

        FontDekl2 = Konv.ObjVoStr(Zemi.ZemiKonfig("FontDekl2"))
        GFontDekl2 = Konv.TxtVoSingle(Zemi.ZemiKonfig("GFontDekl2"))

        PecDekl2 = Konv.ObjVoStr(Zemi.ZemiKonfig("PecDekl2"))
        ' Rect2 is a text switch read with ObjVoStr, handled like the other Pec... flags.
        Rect2 = Konv.ObjVoStr(Zemi.ZemiKonfig("Rect2"))

        ' Position of free text on the small layout.
        iSlobTekstX2 = Konv.TxtVoInt(Zemi.ZemiKonfig("SlobTekstLMarg2"))
        iSlobTekstY2 = Konv.TxtVoInt(Zemi.ZemiKonfig("SlobTekstY2"))

        ' Korisnicki
        bBrEtikHor = Konv.TxtVoInt(Zemi.ZemiKonfig("BrEtikHor"))
        ' The base grid: labels across, labels down and the two offsets between labels.
        ' bBrojacEtik is computed from the first two further down.
        bBrEtikVert = Konv.TxtVoInt(Zemi.ZemiKonfig("BrEtikVert"))
        bEtikHorOff = Konv.TxtVoInt(Zemi.ZemiKonfig("EtikHorOff"))
        bEtikVertOff = Konv.TxtVoInt(Zemi.ZemiKonfig("EtikVertOff"))

        ' Each layout repeats the same four grid keys with its own suffix (2, Friz, K, Dek, 128B,
        ' D, A, BA, B, S, LANRAVAN, LANRAVAN2, Kor, F, G). The suffix is part of the key string, so a
        ' setting for one layout never changes another.
        bBrEtikHor2 = Konv.TxtVoInt(Zemi.ZemiKonfig("BrEtikHor2"))
        bBrEtikVert2 = Konv.TxtVoInt(Zemi.ZemiKonfig("BrEtikVert2"))
        bEtikHorOff2 = Konv.TxtVoInt(Zemi.ZemiKonfig("EtikHorOff2"))
        bEtikVertOff2 = Konv.TxtVoInt(Zemi.ZemiKonfig("EtikVertOff2"))

        ' The Friz grid; bBrojacEtikFriz is later derived from its two counts.
        bBrEtikHorFriz = Konv.TxtVoInt(Zemi.ZemiKonfig("BrEtikHorFriz"))
        bBrEtikVertFriz = Konv.TxtVoInt(Zemi.ZemiKonfig("BrEtikVertFriz"))
        bEtikHorOffFriz = Konv.TxtVoInt(Zemi.ZemiKonfig("EtikHorOffFriz"))
        bEtikVertOffFriz = Konv.TxtVoInt(Zemi.ZemiKonfig("EtikVertOffFriz"))

        ' Company-name position and font, with the size read under "GolFontImeFirma", which uses a
        ' Gol prefix instead of G.
        iImeFirmaX = Konv.TxtVoInt(Zemi.ZemiKonfig("ImeFirmaX"))
        iImeFirmaY = Konv.TxtVoInt(Zemi.ZemiKonfig("ImeFirmaY"))

        FontImeFirma = Konv.ObjVoStr(Zemi.ZemiKonfig("FontImeFirma"))
        GolFontImeFirma = Konv.TxtVoSingle(Zemi.ZemiKonfig("GolFontImeFirma"))

        iBarKodX = Konv.TxtVoInt(Zemi.ZemiKonfig("BarKodX"))
        iBarKodY = Konv.TxtVoInt(Zemi.ZemiKonfig("BarKodY"))

        ' The K grid, whose per-page total becomes bBrojacEtikK.
        bBrEtikHorK = Konv.TxtVoInt(Zemi.ZemiKonfig("BrEtikHorK"))
        bBrEtikVertK = Konv.TxtVoInt(Zemi.ZemiKonfig("BrEtikVertK"))
        bEtikHorOffK = Konv.TxtVoInt(Zemi.ZemiKonfig("EtikHorOffK"))
        bEtikVertOffK = Konv.TxtVoInt(Zemi.ZemiKonfig("EtikVertOffK"))

        ' Customer code and name positions for the K layout.
        iSifKomX = Konv.TxtVoInt(Zemi.ZemiKonfig("SifKomLMarg"))
        iImeKomX = Konv.TxtVoInt(Zemi.ZemiKonfig("ImeKomLMarg"))
        iSifKomY = Konv.TxtVoInt(Zemi.ZemiKonfig("SifKomY"))
        iImeKomY = Konv.TxtVoInt(Zemi.ZemiKonfig("ImeKomY"))

        ' The width and height of the box that holds the customer name.
        iSirImeKom = Konv.TxtVoInt(Zemi.ZemiKonfig("SirImeKom"))
        iVisImeKom = Konv.TxtVoInt(Zemi.ZemiKonfig("VisImeKom"))

        FontImeKom = Konv.ObjVoStr(Zemi.ZemiKonfig("FontImeKom"))
        GolFontImeKom = Konv.TxtVoSingle(Zemi.ZemiKonfig("GolFontImeKom"))

        TopMargK = Konv.TxtVoInt(Zemi.ZemiKonfig("TopMargK"))
        ' Read as a string, not a number.
        SifKomBrojK = Konv.ObjVoStr(Zemi.ZemiKonfig("SifKomBrojK"))

        bBrEtikHorDek = Konv.TxtVoInt(Zemi.ZemiKonfig("BrEtikHorDek"))
        ' VB identifiers are case-insensitive, so bBrEtikVertdek is the same field as any
        ' bBrEtikVertDek written elsewhere.
        bBrEtikVertdek = Konv.TxtVoInt(Zemi.ZemiKonfig("BrEtikVertDek"))
        bEtikHorOffDek = Konv.TxtVoInt(Zemi.ZemiKonfig("EtikHorOffDek"))
        bEtikVertOffDek = Konv.TxtVoInt(Zemi.ZemiKonfig("EtikVertOffDek"))

        ' The Dek layout has one font plus its own top and left margins.
        FontDek = Konv.ObjVoStr(Zemi.ZemiKonfig("FontDek"))
        GFontDek = Konv.TxtVoSingle(Zemi.ZemiKonfig("GFontDek"))

        TMargDek = Konv.TxtVoInt(Zemi.ZemiKonfig("TMargDek"))
        LMargDek = Konv.TxtVoInt(Zemi.ZemiKonfig("LMargDek"))


        ' Captions for the declaration fields, each kept as text.
        NslProizvod = Konv.ObjVoStr(Zemi.ZemiKonfig("NslProizvod"))
        NslModel = Konv.ObjVoStr(Zemi.ZemiKonfig("NslModel"))
        NslProizvoditel = Konv.ObjVoStr(Zemi.ZemiKonfig("NslProizvoditel"))
        NslUvoznik = Konv.ObjVoStr(Zemi.ZemiKonfig("NslUvoznik"))
        NslStandard = Konv.ObjVoStr(Zemi.ZemiKonfig("NslStandard"))
        ' Barcode and frame printing on the Dek layout are two separate text switches.
        PecBarKodDek = Konv.ObjVoStr(Zemi.ZemiKonfig("PecBarKodDek"))

        PecRamkaDekl = Konv.ObjVoStr(Zemi.ZemiKonfig("PecRamkaDekl"))

        ' The 128B grid and its label-area settings.
        bBrEtikHor128B = Konv.TxtVoInt(Zemi.ZemiKonfig("BrEtikHor128B"))
        bBrEtikVert128B = Konv.TxtVoInt(Zemi.ZemiKonfig("BrEtikVert128B"))
        bEtikHorOff128B = Konv.TxtVoInt(Zemi.ZemiKonfig("EtikHorOff128B"))
        bEtikVertOff128B = Konv.TxtVoInt(Zemi.ZemiKonfig("EtikVertOff128B"))

        ' Width and height of the article-name box on the 128B layout.
        bRectImeSir128B = Konv.TxtVoInt(Zemi.ZemiKonfig("RectImeSir128B"))
        bRectImeVis128B = Konv.TxtVoInt(Zemi.ZemiKonfig("RectImeVis128B"))

        iTMarg128B = Konv.TxtVoInt(Zemi.ZemiKonfig("TMarg128B"))
        iLMarg128B = Konv.TxtVoInt(Zemi.ZemiKonfig("LMarg128B"))

        ' Barcode height and width here are Singles, unlike the integer AVisinaBar and BAVisinaBar
        ' read further down.
        iVisBar128B = Konv.TxtVoSingle(Zemi.ZemiKonfig("VisinaBar128B"))
        iSirBar128B = Konv.TxtVoSingle(Zemi.ZemiKonfig("SirinaBar128B"))

        ' The 128B layout has three separate fonts: article name, alternate name and price.
        FontImeArt128B = Konv.ObjVoStr(Zemi.ZemiKonfig("FontImeArt128B"))
        GFontImeArt128B = Konv.TxtVoSingle(Zemi.ZemiKonfig("GFontImeArt128B"))

        FontImeAlt128B = Konv.ObjVoStr(Zemi.ZemiKonfig("FontImeAlt128B"))
        GFontImeAlt128B = Konv.TxtVoSingle(Zemi.ZemiKonfig("GFontImeAlt128B"))

        FontCena128B = Konv.ObjVoStr(Zemi.ZemiKonfig("FontCena128B"))
        GFontCena128B = Konv.TxtVoSingle(Zemi.ZemiKonfig("GFontCena128B"))

        ' The 128B, LANRAVAN, LANRAVAN2 and Kor positions are converted with ObjVoInt, while most other
        ' positions use TxtVoInt.
        iImeArt128BX = Konv.ObjVoInt(Zemi.ZemiKonfig("ImeArt128BX"))
        iImeArt128BY = Konv.ObjVoInt(Zemi.ZemiKonfig("ImeArt128BY"))
        iImeAlt128BX = Konv.ObjVoInt(Zemi.ZemiKonfig("ImeAlt128BX"))
        iImeAlt128BY = Konv.ObjVoInt(Zemi.ZemiKonfig("ImeAlt128BY"))
        iCena128BX = Konv.ObjVoInt(Zemi.ZemiKonfig("Cena128BX"))
        iCena128BY = Konv.ObjVoInt(Zemi.ZemiKonfig("Cena128BY"))
        iBarKod128BX = Konv.ObjVoInt(Zemi.ZemiKonfig("BarKod128BX"))
        ' iBarKOd128BY has an irregular capital O, but VB matches identifiers case-insensitively,
        ' so the field is still named correctly.
        iBarKOd128BY = Konv.ObjVoInt(Zemi.ZemiKonfig("BarKod128BY"))

        ' The D layout grid, followed by its own top margin.
        bBrEtikHorD = Konv.TxtVoInt(Zemi.ZemiKonfig("BrEtikHorD"))
        bBrEtikVertD = Konv.TxtVoInt(Zemi.ZemiKonfig("BrEtikVertD"))
        bEtikHorOffD = Konv.TxtVoInt(Zemi.ZemiKonfig("EtikHorOffD"))
        bEtikVertOffD = Konv.TxtVoInt(Zemi.ZemiKonfig("EtikVertOffD"))

        TopMargD = Konv.TxtVoInt(Zemi.ZemiKonfig("TopMargD"))

        ' Eight numbered pairs, 0 to 7, each with a V value and an S value, read under keys R0V to
        ' R7S.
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


        ' Fonts for the D layout: article name, heading and three price fonts, each with its size.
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

        ' The D layout element positions are split into the N... and D... groups, each given as an
        ' X and Y pair.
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

        ' Layout A repeats the D settings under keys with an A prefix, starting with its own
        ' orientation and margins.
        APaperOrient = Konv.ObjVoStr(Zemi.ZemiKonfig("APaperOrient"))

        ATopMarg = Konv.TxtVoInt(Zemi.ZemiKonfig("ATopMarg"))
        ALeftMarg = Konv.TxtVoInt(Zemi.ZemiKonfig("ALeftMarg"))

        ' The A grid.
        bBrEtikHorA = Konv.TxtVoInt(Zemi.ZemiKonfig("BrEtikHorA"))
        bBrEtikVertA = Konv.TxtVoInt(Zemi.ZemiKonfig("BrEtikVertA"))
        bEtikHorOffA = Konv.TxtVoInt(Zemi.ZemiKonfig("EtikHorOffA"))
        bEtikVertOffA = Konv.TxtVoInt(Zemi.ZemiKonfig("EtikVertOffA"))

        AVisinaBar = Konv.TxtVoInt(Zemi.ZemiKonfig("AVisinaBar"))
        ' ASirinaBar goes through TxtVoInt, while the base SirinaBar goes through TxtVoSingle, so
        ' layout A accepts only whole widths.
        ASirinaBar = Konv.TxtVoInt(Zemi.ZemiKonfig("ASirinaBar"))

        ' The same eight numbered V and S pairs as the R group, read under AR-prefixed keys into
        ' aR fields.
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

        ' Fonts for layout A, mirroring FImeArt to FCenaM.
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


        ' Positions for layout A, mirroring the D layout positions one for one.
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

        ' The BA layout: orientation, one V and S pair, grid, top margin, three fonts, element
        ' positions and barcode size.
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

        ' BAV and BAS come under their own keys, separate from RBAV and RBAS above.
        BAV = Konv.TxtVoInt(Zemi.ZemiKonfig("BAV"))
        BAS = Konv.TxtVoInt(Zemi.ZemiKonfig("BAS"))

        ' The B layout grid, its top margin and its orientation.
        bBrEtikHorB = Konv.TxtVoInt(Zemi.ZemiKonfig("BrEtikHorB"))
        bBrEtikVertB = Konv.TxtVoInt(Zemi.ZemiKonfig("BrEtikVertB"))
        bEtikHorOffB = Konv.TxtVoInt(Zemi.ZemiKonfig("EtikHorOffB"))
        bEtikVertOffB = Konv.TxtVoInt(Zemi.ZemiKonfig("EtikVertOffB"))

        TopMargB = Konv.TxtVoInt(Zemi.ZemiKonfig("TopMargB"))
        POrientB = Konv.ObjVoStr(Zemi.ZemiKonfig("POrientB"))

        ' Each B element has an X and Y position, a font name, a size and a third string read
        ' under a key starting with SF.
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

        ' Metricka Cena
        SirCenaB = Konv.TxtVoInt(Zemi.ZemiKonfig("SirCenaB"))
        ' The box for the metric price on layout B: width, height and caption font.
        VisCenaB = Konv.TxtVoInt(Zemi.ZemiKonfig("VisCenaB"))
        FNslCenaB = Konv.ObjVoStr(Zemi.ZemiKonfig("FNslCenaB"))
        GFNslCenaB = Konv.TxtVoSingle(Zemi.ZemiKonfig("GFNslCenaB"))
        SFNslCenaB = Konv.ObjVoStr(Zemi.ZemiKonfig("SFNslCenaB"))

        ' Stranska 
        SPaperOrient = Konv.ObjVoStr(Zemi.ZemiKonfig("SPaperOrient"))

        ' The S layout: orientation, margins, barcode size, grid, numbered pairs, fonts and
        ' positions.
        STopMarg = Konv.TxtVoInt(Zemi.ZemiKonfig("STopMarg"))
        SLeftMarg = Konv.TxtVoInt(Zemi.ZemiKonfig("SLeftMarg"))
        SVisinaBar = Konv.TxtVoInt(Zemi.ZemiKonfig("SVisinaBar"))
        SSirinaBar = Konv.TxtVoInt(Zemi.ZemiKonfig("SSirinaBar"))

        bBrEtikHorS = Konv.TxtVoInt(Zemi.ZemiKonfig("BrEtikHorS"))
        bBrEtikVertS = Konv.TxtVoInt(Zemi.ZemiKonfig("BrEtikVertS"))
        bEtikHorOffS = Konv.TxtVoInt(Zemi.ZemiKonfig("EtikHorOffS"))
        bEtikVertOffS = Konv.TxtVoInt(Zemi.ZemiKonfig("EtikVertOffS"))

        ' Here the numbered V and S pairs run from 1 to 7, not from 0 like the R and AR groups.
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

        ' Four fonts for layout S, for the code, the name, the captions and the second price.
        FSifArtS = Konv.ObjVoStr(Zemi.ZemiKonfig("FSifArtS"))
        GFSifArtS = Konv.TxtVoSingle(Zemi.ZemiKonfig("GFSifArtS"))

        FImeArtS = Konv.ObjVoStr(Zemi.ZemiKonfig("FImeArtS"))
        GFImeArtS = Konv.TxtVoSingle(Zemi.ZemiKonfig("GFImeArtS"))

        FNslS = Konv.ObjVoStr(Zemi.ZemiKonfig("FNslS"))
        GFNslS = Konv.TxtVoSingle(Zemi.ZemiKonfig("GFNslS"))

        FCena2S = Konv.ObjVoStr(Zemi.ZemiKonfig("FCena2S"))
        GFCena2S = Konv.TxtVoSingle(Zemi.ZemiKonfig("GFCena2S"))

        ' Each price and tax value on layout S has a position for its value and a separate
        ' position for its caption.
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

        ' The LANRAVAN grid, margins, barcode size, name box and fonts.
        bBrEtikHorLANRAVAN = Konv.TxtVoInt(Zemi.ZemiKonfig("BrEtikHorLANRAVAN"))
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

        ' The MIK positions place the name, quantity, barcode, lot number, date and declaration.
        ' Like the 128B positions, they use ObjVoInt.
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

        ' LANRAVAN2
        bBrEtikHorLANRAVAN2 = Konv.TxtVoInt(Zemi.ZemiKonfig("BrEtikHorLANRAVAN2"))
        ' LANRAVAN2 repeats the LANRAVAN settings with the suffix 2 and adds the nominal value,
        ' EAN-13 switch, company-name box and logo.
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

        ' The nominal-value position; PecNomLANRAVAN2 below switches that item on or off.
        iNomMIKX2 = Konv.ObjVoInt(Zemi.ZemiKonfig("NomMIKX2"))
        iNomMIKY2 = Konv.ObjVoInt(Zemi.ZemiKonfig("NomMIKY2"))

        PecNomLANRAVAN2 = Konv.ObjVoStr(Zemi.ZemiKonfig("PecNomLANRAVAN2"))
        PecEAN13LANRAVAN2 = Konv.ObjVoStr(Zemi.ZemiKonfig("PecEAN13LANRAVAN2"))

        ' Company-name font and box for LANRAVAN2. The switch for printing it,
        ' PecEtikImePretLANRAVAN2, was read from TekParam at the start.
        FontImePretLANRAVAN2 = Konv.ObjVoStr(Zemi.ZemiKonfig("FontImePretLANRAVAN2"))
        GFontImePretLANRAVAN2 = Konv.TxtVoSingle(Zemi.ZemiKonfig("GFontImePretLANRAVAN2"))

        bRectImePretSirLANRAVAN2 = Konv.TxtVoInt(Zemi.ZemiKonfig("RectImePretSirLANRAVAN2"))
        bRectImePretVisLANRAVAN2 = Konv.TxtVoInt(Zemi.ZemiKonfig("RectImePretVisLANRAVAN2"))

        iImePretMIKX2 = Konv.ObjVoInt(Zemi.ZemiKonfig("ImePretMIKX2"))
        iImePretMIKY2 = Konv.ObjVoInt(Zemi.ZemiKonfig("ImePretMIKY2"))

        ' The logo position on LANRAVAN2.
        iLogoMIKX2 = Konv.ObjVoInt(Zemi.ZemiKonfig("LogoMIKX2"))
        iLogoMIKY2 = Konv.ObjVoInt(Zemi.ZemiKonfig("LogoMIKY2"))


        ' The slob grid counts are not read from configuration; both start at zero.
        slobBrEtikHor = 0
        slobBrEtikVert = 0

        ' KorisnickaEtik
        bBrEtikHorKor = Konv.TxtVoInt(Zemi.ZemiKonfig("BrEtikHorKor"))
        ' The Kor grid, margins, name box, font and two positions.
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

        ' The F grid, with element positions that follow the suffix-free layout but carry an F.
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

        ' Picture and text positions for layout F; the text and article name each get a width and
        ' height box below.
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
        ' OrientF and PecSifArtF are text settings for orientation and code printing on layout F.
        OrientF = Konv.ObjVoStr(Zemi.ZemiKonfig("OrientF"))
        PecSifArtF = Konv.ObjVoStr(Zemi.ZemiKonfig("PecSifArtF"))

        ' The G layout positions. The X key of the packaging value is "PakuvG", not a ...LMargG
        ' name, so the configuration must use exactly that key.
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
        ' One font family, FontDenPariG, serves two sizes, GFontDenG and GFontPariG.
        FontDenPariG = Konv.ObjVoStr(Zemi.ZemiKonfig("FontDenPariG"))
        GFontDenG = Konv.TxtVoSingle(Zemi.ZemiKonfig("GFontDenG"))
        GFontPariG = Konv.TxtVoSingle(Zemi.ZemiKonfig("GFontPariG"))
        FontSifArtPakuvG = Konv.ObjVoStr(Zemi.ZemiKonfig("FontSifArtPakuvG"))
        GFontSifArtPakuvG = Konv.TxtVoSingle(Zemi.ZemiKonfig("GFontSifArtPakuvG"))

        iSlobTekstXG = Konv.TxtVoInt(Zemi.ZemiKonfig("SlobTekstLMargG"))
        iSlobTekstYG = Konv.TxtVoInt(Zemi.ZemiKonfig("SlobTekstYG"))

        ' Two boxes on layout G, one for the article name and one for the denari value.
        bRectImeSirG = Konv.TxtVoInt(Zemi.ZemiKonfig("RectImeSirG"))
        bRectImeVisG = Konv.TxtVoInt(Zemi.ZemiKonfig("RectImeVisG"))

        ' The G grid.
        bBrEtikHorG = Konv.TxtVoInt(Zemi.ZemiKonfig("BrEtikHorG"))
        bBrEtikVertG = Konv.TxtVoInt(Zemi.ZemiKonfig("BrEtikVertG"))
        bEtikHorOffG = Konv.TxtVoInt(Zemi.ZemiKonfig("EtikHorOffG"))
        bEtikVertOffG = Konv.TxtVoInt(Zemi.ZemiKonfig("EtikVertOffG"))

        bRectDenSirG = Konv.TxtVoInt(Zemi.ZemiKonfig("RectDenSirG"))
        bRectDenVisG = Konv.TxtVoInt(Zemi.ZemiKonfig("RectDenVisG"))

        ' Two prefix strings are read here; they are kept as text.
        Prefix_MKProiz = Konv.ObjVoStr(Zemi.ZemiKonfig("Prefix_MKProiz"))
        Prefix_MKZaSite = Konv.ObjVoStr(Zemi.ZemiKonfig("Prefix_MKZaSite"))

        ' Two abbreviation strings for the currency.
        sokriValuta = Konv.ObjVoStr(Zemi.ZemiKonfig("SokriValuta"))
        sokriDeni = Konv.ObjVoStr(Zemi.ZemiKonfig("SokriDeni"))

        ' The captions map crosswise: ImeMalCena takes CenaNaslov2, ImeDogCena takes CenaNaslov1
        ' and ImeGotCena takes CenaNaslov3.
        ImeMalCena = TekParam.CenaNaslov2
        ImeDogCena = TekParam.CenaNaslov1
        ImeGotCena = TekParam.CenaNaslov3
        ImeSpeCena = TekParam.CenaNaslovSpe

        ' These defaults are fixed in code, not read from configuration.
        bDaliCoveckiZnaci = True

        bGoleminaFont = 9
        ' bImeFont uses the same font family as fLatMal below, TekProm.fontTekNum.
        bImeFont = TekProm.fontTekNum

        bOffYPredCovecki = 2
        ' Name, barcode and declaration printing all start switched on.
        bPecIme = DaNe.Da
        bPecBarKod = DaNe.Da
        bPecDekl = DaNe.Da

        ' 103 rows, indexed 0 to 102, each with seven integers. Each row's first value equals its
        ' own index, so aSiteCode(42)(0) is 42.
        aSiteCode = New Integer(102)() _
        {
        New Integer(6) {0, 1, 2, 4, 2, 8, 2}, New Integer(6) {1, 1, 2, 5, 2, 8, 2}, New Integer(6) {2, 1, 2, 5, 2, 9, 2}, New Integer(6) {3, 1, 1, 4, 1, 7, 2}, New Integer(6) {4, 1, 1, 4, 1, 8, 2}, New Integer(6) {5, 1, 1, 5, 1, 8, 2}, New Integer(6) {6, 1, 1, 4, 2, 8, 1}, New Integer(6) {7, 1, 1, 4, 2, 9, 1}, New Integer(6) {8, 1, 1, 5, 2, 9, 1}, New Integer(6) {9, 1, 2, 5, 1, 8, 1}, New Integer(6) {10, 1, 2, 5, 1, 9, 1}, New Integer(6) {11, 1, 2, 6, 1, 9, 1}, New Integer(6) {12, 1, 1, 3, 2, 7, 3}, New Integer(6) {13, 1, 1, 4, 2, 7, 3}, New Integer(6) {14, 1, 1, 4, 2, 8, 3}, New Integer(6) {15, 1, 1, 3, 3, 8, 2}, New Integer(6) {16, 1, 1, 4, 3, 8, 2}, New Integer(6) {17, 1, 1, 4, 3, 9, 2}, New Integer(6) {18, 1, 2, 5, 3, 10, 1}, New Integer(6) {19, 1, 2, 5, 1, 7, 3}, New Integer(6) {20, 1, 2, 5, 1, 8, 3}, New Integer(6) {21, 1, 2, 4, 3, 9, 1}, New Integer(6) {22, 1, 2, 5, 3, 9, 1}, New Integer(6) {23, 1, 3, 5, 2, 8, 3}, New Integer(6) {24, 1, 3, 5, 1, 8, 2}, New Integer(6) {25, 1, 3, 6, 1, 8, 2}, New Integer(6) {26, 1, 3, 6, 1, 9, 2}, New Integer(6) {27, 1, 3, 5, 2, 9, 1}, New Integer(6) {28, 1, 3, 6, 2, 9, 1}, New Integer(6) {29, 1, 3, 6, 2, 10, 1}, New Integer(6) {30, 1, 2, 4, 2, 7, 2}, New Integer(6) {31, 1, 2, 4, 2, 9, 2}, New Integer(6) {32, 1, 2, 6, 2, 9, 2}, New Integer(6) {33, 1, 1, 3, 1, 7, 2}, New Integer(6) {34, 1, 1, 5, 1, 7, 2}, New Integer(6) {35, 1, 1, 5, 1, 9, 2}, New Integer(6) {36, 1, 1, 3, 2, 8, 1}, New Integer(6) {37, 1, 1, 5, 2, 8, 1}, New Integer(6) {38, 1, 1, 5, 2, 10, 1}, New Integer(6) {39, 1, 2, 4, 1, 8, 1}, New Integer(6) {40, 1, 2, 6, 1, 8, 1}, New Integer(6) {41, 1, 2, 6, 1, 10, 1}, New Integer(6) {42, 1, 1, 3, 2, 6, 3}, New Integer(6) {43, 1, 1, 3, 2, 8, 3}, New Integer(6) {44, 1, 1, 5, 2, 8, 3}, New Integer(6) {45, 1, 1, 3, 3, 7, 2}, New Integer(6) {46, 1, 1, 3, 3, 9, 2}, New Integer(6) {47, 1, 1, 5, 3, 9, 2}, New Integer(6) {48, 1, 3, 5, 3, 9, 2}, New Integer(6) {49, 1, 2, 4, 1, 8, 3}, New Integer(6) {50, 1, 2, 6, 1, 8, 3}, New Integer(6) {51, 1, 2, 4, 3, 8, 1}, New Integer(6) {52, 1, 2, 4, 3, 10, 1}, New Integer(6) {53, 1, 2, 4, 3, 8, 3}, New Integer(6) {54, 1, 3, 5, 1, 7, 2}, New Integer(6) {55, 1, 3, 5, 1, 9, 2}, New Integer(6) {56, 1, 3, 7, 1, 9, 2}, New Integer(6) {57, 1, 3, 5, 2, 8, 1}, New Integer(6) {58, 1, 3, 5, 2, 10, 1}, New Integer(6) {59, 1, 3, 7, 2, 10, 1}, New Integer(6) {60, 1, 3, 5, 4, 10, 1}, New Integer(6) {61, 1, 2, 5, 1, 10, 1}, New Integer(6) {62, 1, 4, 8, 1, 10, 1}, New Integer(6) {63, 1, 1, 3, 1, 6, 2}, New Integer(6) {64, 1, 1, 3, 1, 8, 2}, New Integer(6) {65, 1, 1, 4, 1, 6, 2}, New Integer(6) {66, 1, 1, 4, 1, 9, 2}, New Integer(6) {67, 1, 1, 6, 1, 8, 2}, New Integer(6) {68, 1, 1, 6, 1, 9, 2}, New Integer(6) {69, 1, 1, 3, 2, 7, 1}, New Integer(6) {70, 1, 1, 3, 2, 9, 1}, New Integer(6) {71, 1, 1, 4, 2, 7, 1}, New Integer(6) {72, 1, 1, 4, 2, 10, 1}, New Integer(6) {73, 1, 1, 6, 2, 9, 1}, New Integer(6) {74, 1, 1, 6, 2, 10, 1}, New Integer(6) {75, 1, 2, 7, 1, 10, 1}, New Integer(6) {76, 1, 2, 5, 1, 7, 1}, New Integer(6) {77, 1, 4, 6, 3, 10, 1}, New Integer(6) {78, 1, 2, 7, 1, 9, 1}, New Integer(6) {79, 1, 1, 5, 4, 10, 1}, New Integer(6) {80, 1, 1, 3, 1, 6, 4}, New Integer(6) {81, 1, 1, 4, 1, 6, 4}, New Integer(6) {82, 1, 1, 4, 1, 7, 4}, New Integer(6) {83, 1, 1, 3, 4, 9, 1}, New Integer(6) {84, 1, 1, 4, 4, 9, 1}, New Integer(6) {85, 1, 1, 4, 4, 10, 1}, New Integer(6) {86, 1, 4, 6, 1, 9, 1}, New Integer(6) {87, 1, 4, 7, 1, 9, 1}, New Integer(6) {88, 1, 4, 7, 1, 10, 1}, New Integer(6) {89, 1, 2, 4, 2, 7, 4}, New Integer(6) {90, 1, 2, 4, 4, 9, 2}, New Integer(6) {91, 1, 4, 6, 2, 9, 2}, New Integer(6) {92, 1, 1, 3, 1, 5, 4}, New Integer(6) {93, 1, 1, 3, 1, 7, 4}, New Integer(6) {94, 1, 1, 5, 1, 7, 4}, New Integer(6) {95, 1, 1, 3, 4, 8, 1}, New Integer(6) {96, 1, 1, 3, 4, 10, 1}, New Integer(6) {97, 1, 4, 6, 1, 8, 1}, New Integer(6) {98, 1, 4, 6, 1, 10, 1}, New Integer(6) {99, 1, 1, 3, 3, 7, 4}, New Integer(6) {100, 1, 1, 3, 4, 8, 3}, New Integer(6) {101, 1, 3, 5, 1, 7, 4}, New Integer(6) {102, 1, 4, 6, 1, 8, 3}
        }


        ' The start rows continue the numbering of aSiteCode at 103, 104 and 105. aShiftB and
        ' aShiftC copy aSiteCode rows 100 and 99 exactly, and aStop and aTerm begin with 0.
        aStartA = New Integer(6) {103, 1, 2, 4, 1, 9, 1}
        aStartB = New Integer(6) {104, 1, 2, 4, 1, 7, 1}
        aStartC = New Integer(6) {105, 1, 2, 4, 1, 7, 3}
        aStop = New Integer(6) {0, 1, 2, 6, 3, 10, 1}
        aTerm = New Integer(6) {0, 1, 2, 0, 0, 0, 0}
        aShiftB = New Integer(6) {100, 1, 1, 3, 4, 8, 3}
        aShiftC = New Integer(6) {99, 1, 1, 3, 3, 7, 4}


        ' Ten seven-character patterns, indexed 0 to 9. Each Right_Hand entry is the bitwise
        ' complement of the LeftHand_Odd entry at the same index (0001101 and 1110010). Keep the
        ' tables consistent when editing.
        LeftHand_Odd = New String(9) _
         {
         "0001101", _
         "0011001", _
         "0010011", _
         "0111101", _
         "0100011", _
         "0110001", _
         "0101111", _
         "0111011", _
         "0110111", _
         "0001011"}

        ' Each entry is the Right_Hand entry at the same index written backwards: Right_Hand(0)
        ' "1110010" reversed gives "0100111".
        LeftHand_Even = New String(9) _
        {
        "0100111", _
        "0110011", _
        "0011011", _
        "0100001", _
        "0011101", _
        "0111001", _
        "0000101", _
        "0010001", _
        "0001001", _
        "0010111"}

        Right_Hand = New String(9) _
        {
        "1110010", _
        "1100110", _
        "1101100", _
        "1000010", _
        "1011100", _
        "1001110", _
        "1010000", _
        "1000100", _
        "1001000", _
        "1110100"}


        ' Ten strings of six letters, indexed 0 to 9, all starting with O. By name, the letters O
        ' and E match the LeftHand_Odd and LeftHand_Even tables.
        Parity = New String(9) _
        {
        "OOOOOO", _
        "OOEOEE", _
        "OOEEOE", _
        "OOEEEO", _
        "OEOOEE", _
        "OEEOOE", _
        "OEEEOO", _
        "OEOEOE", _
        "OEOEEO", _
        "OEEOEO"}

        ' The 95 printable ASCII characters from space to tilde in order; the doubled quote is
        ' VB's escape for one quote character. A character's position is its ASCII code minus 32,
        ' for example "A" at 65 − 32 = 33.
        sKarakteri = " !""#$%&'()*+,-./0123456789:;<=>?@ABCDEFGHIJKLMNOPQRSTUVWXYZ[\]^_`abcdefghijklmnopqrstuvwxyz{|}~"

        ' 106 patterns, indexed 0 to 105. VB requires the declared bound and the initializer count
        ' to match, and 106 equals the 103 aSiteCode rows plus the three start values.
        Code_B = New String(105) _
        {
        "11011001100", _
        "11001101100", _
        "11001100110", _
        "10010011000", _
        "10010001100", _
        "10001001100", _
        "10011001000", _
        "10011000100", _
        "10001100100", _
        "11001001000", _
        "11001000100", _
        "11000100100", _
        "10110011100", _
        "10011011100", _
        "10011001110", _
        "10111001100", _
        "10011101100", _
        "10011100110", _
        "11001110010", _
        "11001011100", _
        "11001001110", _
        "11011100100", _
        "11001110100", _
        "11101101110", _
        "11101001100", _
        "11100101100", _
        "11100100110", _
        "11101100100", _
        "11100110100", _
        "11100110010", _
        "11011011000", _
        "11011000110", _
        "11000110110", _
        "10100011000", _
        "10001011000", _
        "10001000110", _
        "10110001000", _
        "10001101000", _
        "10001100010", _
        "11010001000", _
        "11000101000", _
        "11000100010", _
        "10110111000", _
        "10110001110", _
        "10001101110", _
        "10111011000", _
        "10111000110", _
        "10001110110", _
        "11101110110", _
        "11010001110", _
        "11000101110", _
        "11011101000", _
        "11011100010", _
        "11011101110", _
        "11101011000", _
        "11101000110", _
        "11100010110", _
        "11101101000", _
        "11101100010", _
        "11100011010", _
        "11101111010", _
        "11001000010", _
        "11110001010", _
        "10100110000", _
        "10100001100", _
        "10010110000", _
        "10010000110", _
        "10000101100", _
        "10000100110", _
        "10110010000", _
        "10110000100", _
        "10011010000", _
        "10011000010", _
        "10000110100", _
        "10000110010", _
        "11000010010", _
        "11001010000", _
        "11110111010", _
        "11000010100", _
        "10001111010", _
        "10100111100", _
        "10010111100", _
        "10010011110", _
        "10111100100", _
        "10011110100", _
        "10011110010", _
        "11110100100", _
        "11110010100", _
        "11110010010", _
        "11011011110", _
        "11011110110", _
        "11110110110", _
        "10101111000", _
        "10100011110", _
        "10001011110", _
        "10111101000", _
        "10111100010", _
        "11110101000", _
        "11110100010", _
        "10111011110", _
        "10111101110", _
        "11101011110", _
        "11110101110", _
        "11010000100", _
        "11010010000", _
        "11010011100"}

        ' Running counters start at zero for each new form.
        iBrojac = 0
        iBrojacDosegaVkupno = 0

        ' Each layout keeps its own across and down position; resetting them all makes every
        ' layout start at its first cell.
        iBrEtikHor = 0
        iBrEtikVert = 0

        iBrEtikHorFriz = 0
        iBrEtikVertFriz = 0

        iBrEtikHorK = 0
        iBrEtikVertK = 0

        ' The Dek counters are named iBrEtikHorDe and iBrEtikVertDe, shorter than the
        ' bBrEtik...Dek settings they pair with.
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

        ' Labels per page for three grids, for example 3 across × 8 down = 24. If either count is
        ' 0, the product is 0. These lines must come after the counts are read.
        bBrojacEtik = bBrEtikHor * bBrEtikVert
        bBrojacEtikFriz = bBrEtikHorFriz * bBrEtikVertFriz
        bBrojacEtikK = bBrEtikHorK * bBrEtikVertK

        ' The default when no starting label number is supplied.
        iOdEtikBr = 0


        ' Fontovi za pravoagolnata etiketa 
        fKirGol = New Font(TekProm.fontTek, 16, FontStyle.Regular)
        fLatMal = New Font(TekProm.fontTekNum, 8, FontStyle.Regular)


        ' These two fonts are fixed to the Arial Narrow family in bold, regardless of
        ' configuration.
        fLatGol = New Font("Arial Narrow", 42, FontStyle.Bold)
        fLatMid = New Font("Arial Narrow", 21, FontStyle.Bold)

        ' The caller's form and the chosen label type are stored for the rest of the class.
        bVoForm = VoForma
        bKojaEtiketa = sKojaEtiketa
        ' The left margin arrives as text and is converted with ObjVoInt.
        bLMarg = Konv.ObjVoInt(LMarg)

        ' Trim makes a whitespace-only value count as blank, leaving iOdEtikBr at 0. Any other
        ' text, such as "5", is converted with ObjVoInt.
        If OdEtikBr.Trim() <> "" Then
            iOdEtikBr = Konv.ObjVoInt(OdEtikBr)
        End If

        ' -1 means nothing has been copied yet, and the test after the loop relies on that.
        Dim bBrEtiketa As Integer = -1

        ' For an empty array UBound returns -1, so the loop body never runs and bBrEtiketa stays
        ' -1.
        For i As Integer = 0 To UBound(KomEtiketi)

            ' The counter rises in step with i, so bBrEtiketa always equals the current index and
            ' both arrays are read and written at the same position.
            bBrEtiketa = bBrEtiketa + 1

            ' The first pass allocates KojTekstEtiketa; later passes grow it by one and keep the
            ' entries already copied.
            If KojTekstEtiketa Is Nothing Then
                ReDim KojTekstEtiketa(bBrEtiketa)
            Else

                ReDim Preserve KojTekstEtiketa(bBrEtiketa)
            End If

            ' Three fields are copied per entry. The article name is uppercased and trimmed, so "
            ' mleko " becomes "MLEKO".
            With KojTekstEtiketa(bBrEtiketa)
                .bSif_bar = KomEtiketi(bBrEtiketa).bSif_bar
                .bImeart = UCase(KomEtiketi(bBrEtiketa).bImeart).Trim
                .bImeObj = KomEtiketi(bBrEtiketa).bImeObj
            End With

            ' The check comes after the copy, so the entry being handled when a stop is requested
            ' is kept. A stop on the first entry still leaves one entry to print.
            If bVoForm.SakaPrekin() Then Exit For

        Next

        ' Printing starts whenever at least one entry was copied, including after an early stop.
        ' With an empty input nothing is printed.
        If bBrEtiketa >= 0 Then
            PecatiOpst(1)
        End If

    End Sub

End Class

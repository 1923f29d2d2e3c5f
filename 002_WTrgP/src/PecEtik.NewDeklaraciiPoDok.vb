' Turns one document into printable label texts. The constructor first copies many layout, font
' and caption settings into form fields, fills fixed lookup tables, resets the row and column
' counters of most layouts and creates shared fonts. It then checks SifOrgEd, SifraDok and BrojDok
' and runs sp_Deklaracii_PoDok on the connection cn. For each returned row it adds KojTekstEtiketa
' entries, one per label, and the number of labels comes from the row's Kolic, KolicPoDok and
' brEtik. Settings and tables are set before validation, so they exist even after an early return,
' and PecatiOpst(1) runs only after the reader is closed and at least one entry exists.
Imports System.Data.SqlClient
Imports WTrgP.Statusen
Imports WTrgP.Konv
Imports WTrgP.Msg

Partial Public Class PecEtik
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Builds the label layout from configuration, checks the document key, loads the document's
    ''' items and fills one entry of KojTekstEtiketa per label before printing. When SifOrgEd,
    ''' SifraDok or BrojDok is empty, a message is shown and the form is left with its settings read
    ''' but with nothing loaded or printed.
    ''' </summary>
    Public Sub New(ByVal VoForma As EkranOpst, ByVal SifOrgEd As String _
    , ByVal SifraDok As String, ByVal BrojDok As String, ByVal DobavOd As String _
    , ByVal brEtik As Integer, ByVal sKojaEtiketa As String _
    , ByVal KolicPoDok As DaNe)

        ' Portrait orientation and a new PrintDocument are set before any configuration is read. A
        ' later setting may still override them when printing.
        PaperOrient = "P"
        ' pd is created before any argument is checked, so a form whose constructor returns early
        ' still holds a fresh PrintDocument rather than Nothing.
        pd = New System.Drawing.Printing.PrintDocument
        ' The settings below are read through Zemi.ZemiKonfig by the type name, not through this
        ' ProcitajKonfig instance, so replacing ProcitajKonfig does not change where these values
        ' come from.
        ProcitajKonfig = New Zemi
        ' bFixKolkuElem is fixed at 11 in code. Unlike the layout values below, no configuration
        ' key changes it, so altering it means editing this line.
        bFixKolkuElem = 11

        ' KojaFirma is stored trimmed, so comparisons against it must not rely on surrounding
        ' spaces.
        KojaFirma = TekParam.KojaFirma.Trim


        ' These two settings come from TekParam.ZemiStr rather than Zemi.ZemiKonfig, so they live
        ' in a different settings source from the layout values below.
        SifArt_Barkod = TekParam.ZemiStr("Etik_SifArt_Barkod")


        PecEtikImePretLANRAVAN2 = TekParam.ZemiStr("PecEtikImePretLANRAVAN2")
        ' The company name, address and place are stored as ObjVoStr returns them. They are
        ' upper-cased and trimmed only where the importer line is built in the loop below, so
        ' their case here does not change the printed text.
        sImePret = Konv.ObjVoStr(Zemi.ZemiKonfig("IMEPRET"))
        sAdresa = Konv.ObjVoStr(Zemi.ZemiKonfig("ADRESA"))
        sMesto = Konv.ObjVoStr(Zemi.ZemiKonfig("SMESTO"))


        'cena
        iSifArtX = Konv.TxtVoInt(Zemi.ZemiKonfig("SifArtLMarg"))
        ' Positions are split into an X half and a Y half read from separate keys, X from a key
        ' ending in LMarg and Y from one ending in Y, e.g. ImeArtLMarg and ImeArtY. Moving one
        ' element on the label means changing both keys.
        iImeArtX = Konv.TxtVoInt(Zemi.ZemiKonfig("ImeArtLMarg"))
        iDenariX = Konv.TxtVoInt(Zemi.ZemiKonfig("DenariLMarg"))
        iPariX = Konv.TxtVoInt(Zemi.ZemiKonfig("PariLMarg"))
        iSifBarX = Konv.TxtVoInt(Zemi.ZemiKonfig("SifBarLMarg"))
        iSifArtY = Konv.TxtVoInt(Zemi.ZemiKonfig("SifArtY"))
        iImeArtY = Konv.TxtVoInt(Zemi.ZemiKonfig("ImeArtY"))
        iDenariY = Konv.TxtVoInt(Zemi.ZemiKonfig("DenariY"))
        iPariY = Konv.TxtVoInt(Zemi.ZemiKonfig("PariY"))
        iSifBarY = Konv.TxtVoInt(Zemi.ZemiKonfig("SifBarY"))
        ' TMarg belongs to this first layout only. Other layouts read their own top margins, such
        ' as TMarg128B, TMargDek, TopMargK or TopMargD, so changing TMarg does not shift them.
        iTMarg = Konv.TxtVoInt(Zemi.ZemiKonfig("TMarg"))
        ' Other layouts read the same two bar-size keys with a suffix, e.g. VisinaBar128B and
        ' SirinaBarLANRAVAN, so each layout sizes its bars separately from this one.
        bVisinaLenta = Konv.TxtVoInt(Zemi.ZemiKonfig("VisinaBar"))
        bSirinaElem = Konv.TxtVoSingle(Zemi.ZemiKonfig("SirinaBar"))

        ' Fonts are read as pairs: a name through ObjVoStr and a size through TxtVoSingle from a
        ' key with an extra G, e.g. FKirMal with GKirMal and FontDenGol with GFontDenGol. The same
        ' pairing recurs through the blocks below, so a new text element needs both keys.
        sFKirMal = Konv.ObjVoStr(Zemi.ZemiKonfig("FKirMal"))
        sGKirMal = Konv.TxtVoSingle(Zemi.ZemiKonfig("GKirMal"))

        FontDenGol = Konv.ObjVoStr(Zemi.ZemiKonfig("FontDenGol"))
        GFontDenGol = Konv.TxtVoSingle(Zemi.ZemiKonfig("GFontDenGol"))
        FontPariGol = Konv.ObjVoStr(Zemi.ZemiKonfig("FontPariGol"))
        GFontPariGol = Konv.TxtVoSingle(Zemi.ZemiKonfig("GFontPariGol"))

        ' Stampac is taken as returned, without any Konv conversion.
        Stampac = Zemi.ZemiKonfig("Stampac")

        'deklaracija
        FontDekl = Konv.ObjVoStr(Zemi.ZemiKonfig("FontDekl"))
        GFontDekl = Konv.TxtVoSingle(Zemi.ZemiKonfig("GFontDekl"))
        ' PecDekl, PecEAN13 and PecAltImeArt are kept as strings from ObjVoStr, in the same way as
        ' PecBarKodDek, which this constructor later compares with the text "D".
        PecDekl = Konv.ObjVoStr(Zemi.ZemiKonfig("PecDekl"))
        iDeklLMarg = Konv.TxtVoInt(Zemi.ZemiKonfig("DeklLMarg"))
        iDeklY = Konv.TxtVoInt(Zemi.ZemiKonfig("DeklY"))
        PecEAN13 = Konv.ObjVoStr(Zemi.ZemiKonfig("PecEAN13"))
        PecAltImeArt = Konv.ObjVoStr(Zemi.ZemiKonfig("PecAltImeArt"))
        ' The field ImeVal is read from the key EtikImeVal, so the field name and the key name
        ' differ and a search for only one of them misses the other.
        ImeVal = Konv.ObjVoStr(Zemi.ZemiKonfig("EtikImeVal"))

        EtikPecPari = Konv.ObjVoStr(Zemi.ZemiKonfig("EtikPecPari"))

        'vtora cena
        EtikVtoraCena = Konv.ObjVoStr(Zemi.ZemiKonfig("EtikVtoraCena"))
        ' The second price has its own X, Y and font pair. Changing the Denari or Pari settings
        ' above leaves it where it is, and EtikVtoraCena is kept as a string beside these numbers.
        iVtoraCenaX = Konv.TxtVoInt(Zemi.ZemiKonfig("VtoraCenaLMarg"))
        iVtoraCenaY = Konv.TxtVoInt(Zemi.ZemiKonfig("VtoraCenaY"))
        FontVtoraCena = Konv.ObjVoStr(Zemi.ZemiKonfig("FontVtoraCena"))
        GFontVtoraCena = Konv.TxtVoSingle(Zemi.ZemiKonfig("GFontVtoraCena"))
        EtikDenSir = Konv.TxtVoSingle(Zemi.ZemiKonfig("EtikDenSir"))

        'druga etiketa
        iSifArtX2 = Konv.TxtVoInt(Zemi.ZemiKonfig("SifArtLMarg2"))
        ' Keys ending in 2 give the second label its own copy of each position, so changing
        ' ImeArtLMarg does not move ImeArtLMarg2. SlobTekstLMarg2 has no unsuffixed counterpart
        ' read in this constructor.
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

        ' The second label uses its own font pairs for the name, price and declaration, so the
        ' fonts of the first label do not carry over to it.
        FontImeArt2 = Konv.ObjVoStr(Zemi.ZemiKonfig("FontImeArt2"))
        GFontImeArt2 = Konv.TxtVoSingle(Zemi.ZemiKonfig("GFontImeArt2"))
        FontCena2 = Konv.ObjVoStr(Zemi.ZemiKonfig("FontCena2"))
        GFontCena2 = Konv.TxtVoSingle(Zemi.ZemiKonfig("GFontCena2"))
        FontDekl2 = Konv.ObjVoStr(Zemi.ZemiKonfig("FontDekl2"))
        GFontDekl2 = Konv.TxtVoSingle(Zemi.ZemiKonfig("GFontDekl2"))

        PecDekl2 = Konv.ObjVoStr(Zemi.ZemiKonfig("PecDekl2"))

        ' Rect2 and PecDekl2 are stored as strings through ObjVoStr, like the other switch-like
        ' settings, not converted to numbers.
        Rect2 = Konv.ObjVoStr(Zemi.ZemiKonfig("Rect2"))

        iSlobTekstX2 = Konv.TxtVoInt(Zemi.ZemiKonfig("SlobTekstLMarg2"))
        iSlobTekstY2 = Konv.TxtVoInt(Zemi.ZemiKonfig("SlobTekstY2"))

        ' Each label layout reads the same four grid keys, BrEtikHor, BrEtikVert, EtikHorOff and
        ' EtikVertOff, under its own suffix. The groups below repeat them for 2, Friz, K, Dek,
        ' 128B, D, A, BA, B, S, LANRAVAN, LANRAVAN2, Kor, F and G, so a new layout needs all four
        ' keys.
        bBrEtikHor = Konv.TxtVoInt(Zemi.ZemiKonfig("BrEtikHor"))
        bBrEtikVert = Konv.TxtVoInt(Zemi.ZemiKonfig("BrEtikVert"))
        bEtikHorOff = Konv.TxtVoInt(Zemi.ZemiKonfig("EtikHorOff"))
        bEtikVertOff = Konv.TxtVoInt(Zemi.ZemiKonfig("EtikVertOff"))

        bBrEtikHor2 = Konv.TxtVoInt(Zemi.ZemiKonfig("BrEtikHor2"))
        bBrEtikVert2 = Konv.TxtVoInt(Zemi.ZemiKonfig("BrEtikVert2"))
        bEtikHorOff2 = Konv.TxtVoInt(Zemi.ZemiKonfig("EtikHorOff2"))
        bEtikVertOff2 = Konv.TxtVoInt(Zemi.ZemiKonfig("EtikVertOff2"))


        ' The Friz grid is one of the three whose horizontal and vertical counts are multiplied
        ' further down into a per-sheet total, together with the first layout and K.
        bBrEtikHorFriz = Konv.TxtVoInt(Zemi.ZemiKonfig("BrEtikHorFriz"))
        bBrEtikVertFriz = Konv.TxtVoInt(Zemi.ZemiKonfig("BrEtikVertFriz"))
        bEtikHorOffFriz = Konv.TxtVoInt(Zemi.ZemiKonfig("EtikHorOffFriz"))
        bEtikVertOffFriz = Konv.TxtVoInt(Zemi.ZemiKonfig("EtikVertOffFriz"))

        ' The company-name position uses keys ending in X and Y instead of LMarg, and its size key
        ' begins with Gol rather than G, e.g. GolFontImeFirma.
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

        ' The K layout places its two Kom elements with separate X and Y keys, and it also reads a
        ' name box size, SirImeKom by VisImeKom, and its own top margin TopMargK.
        iSifKomX = Konv.TxtVoInt(Zemi.ZemiKonfig("SifKomLMarg"))
        iImeKomX = Konv.TxtVoInt(Zemi.ZemiKonfig("ImeKomLMarg"))
        iSifKomY = Konv.TxtVoInt(Zemi.ZemiKonfig("SifKomY"))
        iImeKomY = Konv.TxtVoInt(Zemi.ZemiKonfig("ImeKomY"))
        iSirImeKom = Konv.TxtVoInt(Zemi.ZemiKonfig("SirImeKom"))
        iVisImeKom = Konv.TxtVoInt(Zemi.ZemiKonfig("VisImeKom"))
        FontImeKom = Konv.ObjVoStr(Zemi.ZemiKonfig("FontImeKom"))
        GolFontImeKom = Konv.TxtVoSingle(Zemi.ZemiKonfig("GolFontImeKom"))
        TopMargK = Konv.TxtVoInt(Zemi.ZemiKonfig("TopMargK"))

        ' SifKomBrojK is kept as a string from ObjVoStr, not converted like the K positions around
        ' it.
        SifKomBrojK = Konv.ObjVoStr(Zemi.ZemiKonfig("SifKomBrojK"))

        'Deklaracija
        bBrEtikHorDek = Konv.TxtVoInt(Zemi.ZemiKonfig("BrEtikHorDek"))
        ' The field bBrEtikVertdek differs from bBrEtikVertDek only in letter case, which VB
        ' ignores, so both spellings name the same field.
        bBrEtikVertdek = Konv.TxtVoInt(Zemi.ZemiKonfig("BrEtikVertDek"))
        bEtikHorOffDek = Konv.TxtVoInt(Zemi.ZemiKonfig("EtikHorOffDek"))
        bEtikVertOffDek = Konv.TxtVoInt(Zemi.ZemiKonfig("EtikVertOffDek"))
        FontDek = Konv.ObjVoStr(Zemi.ZemiKonfig("FontDek"))
        GFontDek = Konv.TxtVoSingle(Zemi.ZemiKonfig("GFontDek"))
        TMargDek = Konv.TxtVoInt(Zemi.ZemiKonfig("TMargDek"))
        LMargDek = Konv.TxtVoInt(Zemi.ZemiKonfig("LMargDek"))

        ' These five captions decide which lines the item text gets in the loop below. A caption
        ' that is empty or only spaces drops its whole line, because each one is tested with Trim
        ' before use.
        NslProizvod = Konv.ObjVoStr(Zemi.ZemiKonfig("NslProizvod"))
        NslModel = Konv.ObjVoStr(Zemi.ZemiKonfig("NslModel"))
        NslProizvoditel = Konv.ObjVoStr(Zemi.ZemiKonfig("NslProizvoditel"))
        NslUvoznik = Konv.ObjVoStr(Zemi.ZemiKonfig("NslUvoznik"))
        NslStandard = Konv.ObjVoStr(Zemi.ZemiKonfig("NslStandard"))
        ' Only when PecBarKodDek equals "D" does the loop below append the Nomen value to
        ' bSif_bar. Any other text leaves that field untouched.
        PecBarKodDek = Konv.ObjVoStr(Zemi.ZemiKonfig("PecBarKodDek"))
        PecRamkaDekl = Konv.ObjVoStr(Zemi.ZemiKonfig("PecRamkaDekl"))


        ' The 128B layout keeps its own name box, RectImeSir128B by RectImeVis128B, and its own
        ' margins, so its text wraps independently of the other layouts.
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
        ' 128B reads three font pairs, for the item name, the alternate name and the price, each
        ' with its own size key beginning with G.
        FontImeArt128B = Konv.ObjVoStr(Zemi.ZemiKonfig("FontImeArt128B"))
        GFontImeArt128B = Konv.TxtVoSingle(Zemi.ZemiKonfig("GFontImeArt128B"))
        FontImeAlt128B = Konv.ObjVoStr(Zemi.ZemiKonfig("FontImeAlt128B"))
        GFontImeAlt128B = Konv.TxtVoSingle(Zemi.ZemiKonfig("GFontImeAlt128B"))
        FontCena128B = Konv.ObjVoStr(Zemi.ZemiKonfig("FontCena128B"))
        GFontCena128B = Konv.TxtVoSingle(Zemi.ZemiKonfig("GFontCena128B"))

        ' These positions go through ObjVoInt rather than TxtVoInt, unlike most other coordinates.
        iImeArt128BX = Konv.ObjVoInt(Zemi.ZemiKonfig("ImeArt128BX"))
        iImeArt128BY = Konv.ObjVoInt(Zemi.ZemiKonfig("ImeArt128BY"))
        iImeAlt128BX = Konv.ObjVoInt(Zemi.ZemiKonfig("ImeAlt128BX"))
        iImeAlt128BY = Konv.ObjVoInt(Zemi.ZemiKonfig("ImeAlt128BY"))
        iCena128BX = Konv.ObjVoInt(Zemi.ZemiKonfig("Cena128BX"))
        iCena128BY = Konv.ObjVoInt(Zemi.ZemiKonfig("Cena128BY"))
        iBarKod128BX = Konv.ObjVoInt(Zemi.ZemiKonfig("BarKod128BX"))
        iBarKOd128BY = Konv.ObjVoInt(Zemi.ZemiKonfig("BarKod128BY"))


        'Deklaracija
        bBrEtikHorD = Konv.TxtVoInt(Zemi.ZemiKonfig("BrEtikHorD"))
        bBrEtikVertD = Konv.TxtVoInt(Zemi.ZemiKonfig("BrEtikVertD"))
        bEtikHorOffD = Konv.TxtVoInt(Zemi.ZemiKonfig("EtikHorOffD"))
        bEtikVertOffD = Konv.TxtVoInt(Zemi.ZemiKonfig("EtikVertOffD"))
        TopMargD = Konv.TxtVoInt(Zemi.ZemiKonfig("TopMargD"))
        ' Eight V and S pairs numbered 0 to 7 are read for this layout. The A layout below reads
        ' its own eight under AR keys and the S layout seven numbered 1 to 7, so each layout
        ' changes these without affecting the others.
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

        ' The D layout names its fonts with a short F prefix and sizes with GF, e.g. FImeArt with
        ' GFImeArt, instead of the Font and GFont prefixes used above.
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

        ' The N keys and D keys overlap on CenaBez, CenaSo, CenaPak, SifArt and DDV, but Karton
        ' has only an N position and ParcPak and SifBar have only D positions. Each one is moved
        ' by its own X and Y pair.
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
        ' Several layouts read their own orientation: APaperOrient here, and BAPaperOrient,
        ' POrientB, SPaperOrient and OrientF below. PaperOrient, set at the top, is only the
        ' starting value.
        APaperOrient = Konv.ObjVoStr(Zemi.ZemiKonfig("APaperOrient"))
        ATopMarg = Konv.TxtVoInt(Zemi.ZemiKonfig("ATopMarg"))
        ALeftMarg = Konv.TxtVoInt(Zemi.ZemiKonfig("ALeftMarg"))

        ' The A block repeats the D-block keys with an A prefix, e.g. DImeArtX becomes ADImeArtX
        ' and R0V becomes AR0V. It uses ATopMarg and ALeftMarg where D has only TopMargD.
        bBrEtikHorA = Konv.TxtVoInt(Zemi.ZemiKonfig("BrEtikHorA"))
        bBrEtikVertA = Konv.TxtVoInt(Zemi.ZemiKonfig("BrEtikVertA"))
        bEtikHorOffA = Konv.TxtVoInt(Zemi.ZemiKonfig("EtikHorOffA"))
        bEtikVertOffA = Konv.TxtVoInt(Zemi.ZemiKonfig("EtikVertOffA"))

        ' The A, BA and S bar sizes go through TxtVoInt, while the first layout's width, the 128B
        ' sizes and the LANRAVAN sizes go through TxtVoSingle.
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

        ' The A font pairs mirror the D pairs exactly, e.g. AFCenaG with AGFCenaG against FCenaG
        ' with GFCenaG, so each layout's text size is set on its own.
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

        'BA
        BAPaperOrient = Konv.ObjVoStr(Zemi.ZemiKonfig("BAPaperOrient"))
        ' BA reads a single V and S pair, RBAV and RBAS, plus BAV and BAS below, instead of the
        ' numbered pairs read for the D and A layouts.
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

        ' The BA layout places only four elements, the item name, price, SifBar and SifArt, each
        ' with its own X and Y key.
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

        'B
        bBrEtikHorB = Konv.TxtVoInt(Zemi.ZemiKonfig("BrEtikHorB"))
        bBrEtikVertB = Konv.TxtVoInt(Zemi.ZemiKonfig("BrEtikVertB"))
        bEtikHorOffB = Konv.TxtVoInt(Zemi.ZemiKonfig("EtikHorOffB"))
        bEtikVertOffB = Konv.TxtVoInt(Zemi.ZemiKonfig("EtikVertOffB"))

        ' The B layout reads its top margin and orientation string directly after its grid, before
        ' any of its text positions.
        TopMargB = Konv.TxtVoInt(Zemi.ZemiKonfig("TopMargB"))
        POrientB = Konv.ObjVoStr(Zemi.ZemiKonfig("POrientB"))

        ImeArtBX = Konv.TxtVoInt(Zemi.ZemiKonfig("ImeArtBX"))
        ImeArtBY = Konv.TxtVoInt(Zemi.ZemiKonfig("ImeArtBY"))
        FImeArtB = Konv.ObjVoStr(Zemi.ZemiKonfig("FImeArtB"))
        GFImeArtB = Konv.TxtVoSingle(Zemi.ZemiKonfig("GFImeArtB"))
        ' The B layout adds a third key per text element, an SF string read with ObjVoStr beside
        ' the font name and size. ImeArt, Paket, CenaPak, CenaPar, CenaEd, SlTxt and NslCena each
        ' follow this pattern.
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

        'S
        SPaperOrient = Konv.ObjVoStr(Zemi.ZemiKonfig("SPaperOrient"))
        ' The S layout reads a top and left margin pair, like the A layout, instead of the single
        ' top margin used by BA and B.
        STopMarg = Konv.TxtVoInt(Zemi.ZemiKonfig("STopMarg"))
        SLeftMarg = Konv.TxtVoInt(Zemi.ZemiKonfig("SLeftMarg"))

        SVisinaBar = Konv.TxtVoInt(Zemi.ZemiKonfig("SVisinaBar"))
        SSirinaBar = Konv.TxtVoInt(Zemi.ZemiKonfig("SSirinaBar"))

        bBrEtikHorS = Konv.TxtVoInt(Zemi.ZemiKonfig("BrEtikHorS"))
        bBrEtikVertS = Konv.TxtVoInt(Zemi.ZemiKonfig("BrEtikVertS"))
        bEtikHorOffS = Konv.TxtVoInt(Zemi.ZemiKonfig("EtikHorOffS"))
        bEtikVertOffS = Konv.TxtVoInt(Zemi.ZemiKonfig("EtikVertOffS"))

        ' The S pairs start at 1, not 0 as in the D and A blocks, so S has seven pairs where those
        ' two have eight.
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

        ' Each S price, the DDV value and the Parc value has a second position under an Nsl key,
        ' so the two parts of each item are moved separately.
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

        ' LANRAVAN reads a name box, RectImeSirLANRAVAN by RectImeVisLANRAVAN, and two font pairs,
        ' one for the item name and one for Kolic.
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


        ' Like the 128B positions, these MIK coordinates go through ObjVoInt rather than TxtVoInt.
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


        ' The set ending in 2 repeats the first MIK positions and adds Nom, ImePret and Logo
        ' positions, which have no unsuffixed counterpart read in this constructor.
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

        ' The ImePret font for LANRAVAN2 comes from Zemi.ZemiKonfig, but PecEtikImePretLANRAVAN2
        ' was read from TekParam.ZemiStr at the top, so the font and the setting with the same
        ' name live in different sources.
        FontImePretLANRAVAN2 = Konv.ObjVoStr(Zemi.ZemiKonfig("FontImePretLANRAVAN2"))
        GFontImePretLANRAVAN2 = Konv.TxtVoSingle(Zemi.ZemiKonfig("GFontImePretLANRAVAN2"))

        bRectImePretSirLANRAVAN2 = Konv.TxtVoInt(Zemi.ZemiKonfig("RectImePretSirLANRAVAN2"))
        bRectImePretVisLANRAVAN2 = Konv.TxtVoInt(Zemi.ZemiKonfig("RectImePretVisLANRAVAN2"))


        iImePretMIKX2 = Konv.ObjVoInt(Zemi.ZemiKonfig("ImePretMIKX2"))
        iImePretMIKY2 = Konv.ObjVoInt(Zemi.ZemiKonfig("ImePretMIKY2"))

        iLogoMIKX2 = Konv.ObjVoInt(Zemi.ZemiKonfig("LogoMIKX2"))
        iLogoMIKY2 = Konv.ObjVoInt(Zemi.ZemiKonfig("LogoMIKY2"))


        ' Unlike the other layouts, these two counts are not read from configuration. They always
        ' start at zero.
        slobBrEtikHor = 0
        slobBrEtikVert = 0

        'Korektivni etiketi
        bBrEtikHorKor = Konv.TxtVoInt(Zemi.ZemiKonfig("BrEtikHorKor"))
        bBrEtikVertKor = Konv.TxtVoInt(Zemi.ZemiKonfig("BrEtikVertKor"))
        bEtikHorOffKor = Konv.TxtVoInt(Zemi.ZemiKonfig("EtikHorOffKor"))
        bEtikVertOffKor = Konv.TxtVoInt(Zemi.ZemiKonfig("EtikVertOffKor"))

        ' The Kor layout has its own margins, name box and font pair. Its two positions, Kor and
        ' RbrKor, go through ObjVoInt like the MIK ones.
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

        'Lenta F
        bBrEtikHorF = Konv.TxtVoInt(Zemi.ZemiKonfig("BrEtikHorF"))
        bBrEtikVertF = Konv.TxtVoInt(Zemi.ZemiKonfig("BrEtikVertF"))
        bEtikHorOffF = Konv.TxtVoInt(Zemi.ZemiKonfig("EtikHorOffF"))
        bEtikVertOffF = Konv.TxtVoInt(Zemi.ZemiKonfig("EtikVertOffF"))


        ' The F block repeats the first block's ten position keys with an F suffix, e.g.
        ' SifArtLMargF, so the F layout is placed independently of the first one.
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

        ' The F layout reads two box sizes, one for the item name and one for the text, each as a
        ' width key beginning with Sir and a height key beginning with Vis.
        iSirImeArtF = Konv.TxtVoInt(Zemi.ZemiKonfig("SirImeArtF"))
        iVisImeArtF = Konv.TxtVoInt(Zemi.ZemiKonfig("VisImeArtF"))
        iSirTekstF = Konv.TxtVoInt(Zemi.ZemiKonfig("SirTekstF"))
        iVisTekstF = Konv.TxtVoInt(Zemi.ZemiKonfig("VisTekstF"))

        OrientF = Konv.ObjVoStr(Zemi.ZemiKonfig("OrientF"))
        PecSifArtF = Konv.ObjVoStr(Zemi.ZemiKonfig("PecSifArtF"))

        'Lenta G
        iSifArtXG = Konv.TxtVoInt(Zemi.ZemiKonfig("SifArtLMargG"))
        iImeArtXG = Konv.TxtVoInt(Zemi.ZemiKonfig("ImeArtLMargG"))
        iDenariXG = Konv.TxtVoInt(Zemi.ZemiKonfig("DenariLMargG"))
        iPariXG = Konv.TxtVoInt(Zemi.ZemiKonfig("PariLMargG"))
        iSifBarXG = Konv.TxtVoInt(Zemi.ZemiKonfig("SifBarLMargG"))
        ' iPakuvXG is read from the key PakuvG, not from a key ending in LMargG like the other G X
        ' positions, while its Y uses PakuvYG.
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
        ' One font name, FontDenPariG, serves both Den and Pari in the G layout, with two separate
        ' sizes, GFontDenG and GFontPariG.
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

        ' G reads two boxes, one for the name and one for Den, each given as a width key with Sir
        ' and a height key with Vis.
        bRectDenSirG = Konv.TxtVoInt(Zemi.ZemiKonfig("RectDenSirG"))
        bRectDenVisG = Konv.TxtVoInt(Zemi.ZemiKonfig("RectDenVisG"))

        Prefix_MKProiz = Konv.ObjVoStr(Zemi.ZemiKonfig("Prefix_MKProiz"))
        Prefix_MKZaSite = Konv.ObjVoStr(Zemi.ZemiKonfig("Prefix_MKZaSite"))

        sokriValuta = Konv.ObjVoStr(Zemi.ZemiKonfig("SokriValuta"))
        sokriDeni = Konv.ObjVoStr(Zemi.ZemiKonfig("SokriDeni"))

        ' The price captions are copied from the current parameters, not from label configuration.
        ImeMalCena = TekParam.CenaNaslov2
        ImeDogCena = TekParam.CenaNaslov1
        ImeGotCena = TekParam.CenaNaslov3
        ImeSpeCena = TekParam.CenaNaslovSpe

        'Karakteri
        bDaliCoveckiZnaci = True  'True ja mesta so ~, a False so XX

        'Generalni promenlivi
        bGoleminaFont = 9
        ' bImeFont takes the same TekProm.fontTekNum family that fLatMal is built from below,
        ' while fKirGol uses TekProm.fontTek.
        bImeFont = TekProm.fontTekNum
        bOffYPredCovecki = 2 'Off od y podatokot koga se stava vo red pokraj covecki zn.

        ' Name, barcode and declaration printing all start switched on. Configuration read above
        ' does not change them here.
        bPecIme = DaNe.Da
        bPecBarKod = DaNe.Da
        bPecDekl = DaNe.Da

        ' The first entry of each row equals its index, 0 to 102. The start rows below continue
        ' the count at 103, 104 and 105, and every row has seven entries.
        aSiteCode = New Integer()() {
            New Integer() {0, 1, 2, 4, 2, 8, 2},
            New Integer() {1, 1, 2, 5, 2, 8, 2},
            New Integer() {2, 1, 2, 5, 2, 9, 2},
            New Integer() {3, 1, 1, 4, 1, 7, 2},
            New Integer() {4, 1, 1, 4, 1, 8, 2},
            New Integer() {5, 1, 1, 5, 1, 8, 2},
            New Integer() {6, 1, 1, 4, 2, 8, 1},
            New Integer() {7, 1, 1, 4, 2, 9, 1},
            New Integer() {8, 1, 1, 5, 2, 9, 1},
            New Integer() {9, 1, 2, 5, 1, 8, 1},
            New Integer() {10, 1, 2, 5, 1, 9, 1},
            New Integer() {11, 1, 2, 6, 1, 9, 1},
            New Integer() {12, 1, 1, 3, 2, 7, 3},
            New Integer() {13, 1, 1, 4, 2, 7, 3},
            New Integer() {14, 1, 1, 4, 2, 8, 3},
            New Integer() {15, 1, 1, 3, 3, 8, 2},
            New Integer() {16, 1, 1, 4, 3, 8, 2},
            New Integer() {17, 1, 1, 4, 3, 9, 2},
            New Integer() {18, 1, 2, 5, 3, 10, 1},
            New Integer() {19, 1, 2, 5, 1, 7, 3},
            New Integer() {20, 1, 2, 5, 1, 8, 3},
            New Integer() {21, 1, 2, 4, 3, 9, 1},
            New Integer() {22, 1, 2, 5, 3, 9, 1},
            New Integer() {23, 1, 3, 5, 2, 8, 3},
            New Integer() {24, 1, 3, 5, 1, 8, 2},
            New Integer() {25, 1, 3, 6, 1, 8, 2},
            New Integer() {26, 1, 3, 6, 1, 9, 2},
            New Integer() {27, 1, 3, 5, 2, 9, 1},
            New Integer() {28, 1, 3, 6, 2, 9, 1},
            New Integer() {29, 1, 3, 6, 2, 10, 1},
            New Integer() {30, 1, 2, 4, 2, 7, 2},
            New Integer() {31, 1, 2, 4, 2, 9, 2},
            New Integer() {32, 1, 2, 6, 2, 9, 2},
            New Integer() {33, 1, 1, 3, 1, 7, 2},
            New Integer() {34, 1, 1, 5, 1, 7, 2},
            New Integer() {35, 1, 1, 5, 1, 9, 2},
            New Integer() {36, 1, 1, 3, 2, 8, 1},
            New Integer() {37, 1, 1, 5, 2, 8, 1},
            New Integer() {38, 1, 1, 5, 2, 10, 1},
            New Integer() {39, 1, 2, 4, 1, 8, 1},
            New Integer() {40, 1, 2, 6, 1, 8, 1},
            New Integer() {41, 1, 2, 6, 1, 10, 1},
            New Integer() {42, 1, 1, 3, 2, 6, 3},
            New Integer() {43, 1, 1, 3, 2, 8, 3},
            New Integer() {44, 1, 1, 5, 2, 8, 3},
            New Integer() {45, 1, 1, 3, 3, 7, 2},
            New Integer() {46, 1, 1, 3, 3, 9, 2},
            New Integer() {47, 1, 1, 5, 3, 9, 2},
            New Integer() {48, 1, 3, 5, 3, 9, 2},
            New Integer() {49, 1, 2, 4, 1, 8, 3},
            New Integer() {50, 1, 2, 6, 1, 8, 3},
            New Integer() {51, 1, 2, 4, 3, 8, 1},
            New Integer() {52, 1, 2, 4, 3, 10, 1},
            New Integer() {53, 1, 2, 4, 3, 8, 3},
            New Integer() {54, 1, 3, 5, 1, 7, 2},
            New Integer() {55, 1, 3, 5, 1, 9, 2},
            New Integer() {56, 1, 3, 7, 1, 9, 2},
            New Integer() {57, 1, 3, 5, 2, 8, 1},
            New Integer() {58, 1, 3, 5, 2, 10, 1},
            New Integer() {59, 1, 3, 7, 2, 10, 1},
            New Integer() {60, 1, 3, 5, 4, 10, 1},
            New Integer() {61, 1, 2, 5, 1, 10, 1},
            New Integer() {62, 1, 4, 8, 1, 10, 1},
            New Integer() {63, 1, 1, 3, 1, 6, 2},
            New Integer() {64, 1, 1, 3, 1, 8, 2},
            New Integer() {65, 1, 1, 4, 1, 6, 2},
            New Integer() {66, 1, 1, 4, 1, 9, 2},
            New Integer() {67, 1, 1, 6, 1, 8, 2},
            New Integer() {68, 1, 1, 6, 1, 9, 2},
            New Integer() {69, 1, 1, 3, 2, 7, 1},
            New Integer() {70, 1, 1, 3, 2, 9, 1},
            New Integer() {71, 1, 1, 4, 2, 7, 1},
            New Integer() {72, 1, 1, 4, 2, 10, 1},
            New Integer() {73, 1, 1, 6, 2, 9, 1},
            New Integer() {74, 1, 1, 6, 2, 10, 1},
            New Integer() {75, 1, 2, 7, 1, 10, 1},
            New Integer() {76, 1, 2, 5, 1, 7, 1},
            New Integer() {77, 1, 4, 6, 3, 10, 1},
            New Integer() {78, 1, 2, 7, 1, 9, 1},
            New Integer() {79, 1, 1, 5, 4, 10, 1},
            New Integer() {80, 1, 1, 3, 1, 6, 4},
            New Integer() {81, 1, 1, 4, 1, 6, 4},
            New Integer() {82, 1, 1, 4, 1, 7, 4},
            New Integer() {83, 1, 1, 3, 4, 9, 1},
            New Integer() {84, 1, 1, 4, 4, 9, 1},
            New Integer() {85, 1, 1, 4, 4, 10, 1},
            New Integer() {86, 1, 4, 6, 1, 9, 1},
            New Integer() {87, 1, 4, 7, 1, 9, 1},
            New Integer() {88, 1, 4, 7, 1, 10, 1},
            New Integer() {89, 1, 2, 4, 2, 7, 4},
            New Integer() {90, 1, 2, 4, 4, 9, 2},
            New Integer() {91, 1, 4, 6, 2, 9, 2},
            New Integer() {92, 1, 1, 3, 1, 5, 4},
            New Integer() {93, 1, 1, 3, 1, 7, 4},
            New Integer() {94, 1, 1, 5, 1, 7, 4},
            New Integer() {95, 1, 1, 3, 4, 8, 1},
            New Integer() {96, 1, 1, 3, 4, 10, 1},
            New Integer() {97, 1, 4, 6, 1, 8, 1},
            New Integer() {98, 1, 4, 6, 1, 10, 1},
            New Integer() {99, 1, 1, 3, 3, 7, 4},
            New Integer() {100, 1, 1, 3, 4, 8, 3},
            New Integer() {101, 1, 3, 5, 1, 7, 4},
            New Integer() {102, 1, 4, 6, 1, 8, 3}}
        ' With aSiteCode's 103 rows, indices 0 to 102, the three start rows continue the count to
        ' 105, which matches the 106 patterns of Code_B, indices 0 to 105.
        aStartA = New Integer() {103, 1, 2, 4, 1, 9, 1}
        aStartB = New Integer() {104, 1, 2, 4, 1, 7, 1}
        aStartC = New Integer() {105, 1, 2, 4, 1, 7, 3}
        ' aStop and aTerm break the running index: both begin with 0, like row 0 of aSiteCode.
        ' aTerm keeps only its first three entries nonzero, 0, 1 and 2. Every row here and in
        ' aSiteCode has 1 as its second entry.
        aStop = New Integer() {0, 1, 2, 6, 3, 10, 1}
        aTerm = New Integer() {0, 1, 2, 0, 0, 0, 0}
        ' aShiftB repeats row 100 of aSiteCode and aShiftC repeats row 99. Editing a row without
        ' editing its copy makes the two disagree.
        aShiftB = New Integer() {100, 1, 1, 3, 4, 8, 3}
        aShiftC = New Integer() {99, 1, 1, 3, 3, 7, 4}

        ' Each LeftHand_Odd pattern has an odd number of 1s, e.g. 0001101 has three, and each
        ' LeftHand_Even pattern has an even number, e.g. 0100111 has four. Both tables start every
        ' pattern with 0.
        LeftHand_Odd = New String() {"0001101", "0011001", "0010011", "0111101", "0100011",
            "0110001", "0101111", "0111011", "0110111", "0001011"}
        LeftHand_Even = New String() {"0100111", "0110011", "0011011", "0100001", "0011101",
            "0111001", "0000101", "0010001", "0001001", "0010111"}
        ' Each Right_Hand entry is the bitwise inverse of the LeftHand_Odd entry at the same
        ' index, e.g. 0001101 and 1110010. Each LeftHand_Even entry is the reverse of the
        ' Right_Hand entry, e.g. 1110010 and 0100111. All three tables hold ten seven-character
        ' patterns, and Parity holds ten six-letter strings.
        Right_Hand = New String() {"1110010", "1100110", "1101100", "1000010", "1011100",
            "1001110", "1010000", "1000100", "1001000", "1110100"}
        ' Every Parity string begins with O, and all except the first hold exactly three E, e.g.
        ' OOEOEE.
        Parity = New String() {"OOOOOO", "OOEOEE", "OOEEOE", "OOEEEO", "OEOOEE",
            "OEEOOE", "OEEEOO", "OEOEOE", "OEOEEO", "OEEOEO"}

        ' The characters run from space to tilde in character-code order, so a character's index
        ' is its code minus 32, e.g. "A" (65) is at 33.
        sKarakteri = " !""#$%&'()*+,-./0123456789:;<=>?@ABCDEFGHIJKLMNOPQRSTUVWXYZ[\]^_`abcdefghijklmnopqrstuvwxyz{|}~"

        ' Every pattern here has exactly 11 characters.
        Code_B = New String() {
            "11011001100", "11001101100", "11001100110", "10010011000", "10010001100",
            "10001001100", "10011001000", "10011000100", "10001100100", "11001001000",
            "11001000100", "11000100100", "10110011100", "10011011100", "10011001110",
            "10111001100", "10011101100", "10011100110", "11001110010", "11001011100",
            "11001001110", "11011100100", "11001110100", "11101101110", "11101001100",
            "11100101100", "11100100110", "11101100100", "11100110100", "11100110010",
            "11011011000", "11011000110", "11000110110", "10100011000", "10001011000",
            "10001000110", "10110001000", "10001101000", "10001100010", "11010001000",
            "11000101000", "11000100010", "10110111000", "10110001110", "10001101110",
            "10111011000", "10111000110", "10001110110", "11101110110", "11010001110",
            "11000101110", "11011101000", "11011100010", "11011101110", "11101011000",
            "11101000110", "11100010110", "11101101000", "11101100010", "11100011010",
            "11101111010", "11001000010", "11110001010", "10100110000", "10100001100",
            "10010110000", "10010000110", "10000101100", "10000100110", "10110010000",
            "10110000100", "10011010000", "10011000010", "10000110100", "10000110010",
            "11000010010", "11001010000", "11110111010", "11000010100", "10001111010",
            "10100111100", "10010111100", "10010011110", "10111100100", "10011110100",
            "10011110010", "11110100100", "11110010100", "11110010010", "11011011110",
            "11011110110", "11110110110", "10101111000", "10100011110", "10001011110",
            "10111101000", "10111100010", "11110101000", "11110100010", "10111011110",
            "10111101110", "11101011110", "11110101110", "11010000100", "11010010000",
            "11010011100"}

        'Inicijalizacija
        '----------------

        Dim KolicinaVkDk As System.Decimal
        Dim PromKol As Decimal
        ' iPromKol holds the highest filled index of KojTekstEtiketa, not a count, so the number
        ' of labels built is iPromKol + 1.
        Dim iPromKol As Integer

        ' Every layout's running row and column counters start at zero here, before any label is
        ' produced, so printing begins from the first position of each layout.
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

        'Hor i Vert da sabere prvo
        bBrojacEtik = bBrEtikHor * bBrEtikVert
        ' Only the first layout, Friz and K get a per-sheet total here, e.g. 3 across by 8 down
        ' gives 24. The counts are multiplied as read, so a zero in either key makes that total 0.
        bBrojacEtikFriz = bBrEtikHorFriz * bBrEtikVertFriz
        bBrojacEtikK = bBrEtikHorK * bBrEtikVertK

        iOdEtikBr = 0

        'Font za ostanati vrednosti
        fKirGol = New System.Drawing.Font(TekProm.fontTek, 16, FontStyle.Regular)
        fLatMal = New System.Drawing.Font(TekProm.fontTekNum, 8, FontStyle.Regular)
        fLatGol = New System.Drawing.Font("Arial Narrow", 42, FontStyle.Bold)
        fLatMid = New System.Drawing.Font("Arial Narrow", 21, FontStyle.Bold)

        '**********Zemanje podatoci************

        Dim sp_naziv As String
        Dim cmd As SqlCommand

        ' The procedure name is used as the CommandText of Dwdk below, with CommandType set to
        ' StoredProcedure, so it must be a stored procedure name, not SQL text.
        sp_naziv = "sp_Deklaracii_PoDok"

        cmd = New SqlCommand


        ' The screen form is stored before validation because the read loop polls its SakaPrekin
        ' flag. It must not be Nothing whenever the procedure returns rows.
        bVoForm = VoForma

        ' VB string comparison treats Nothing as equal to "", so a Nothing argument is rejected
        ' here too. Whitespace-only values pass, and DobavOd is not checked at all.
        If SifOrgEd = "" Then
            ' Each check passes its own key to Por and returns at once, so only the first empty
            ' argument is reported, e.g. with SifOrgEd and SifraDok both empty only VnOrgEd is
            ' shown.
            Por("VnOrgEd")
            Return
        End If

        If SifraDok = "" Then
            Por("VnTipDok")
            Return
        End If

        If BrojDok = "" Then
            Por("VnBrDok")
            Return
        End If

        ' These assignments run only after validation. On an early return, bKojaEtiketa and
        ' iiiBrEtik keep whatever they held before.
        bKojaEtiketa = sKojaEtiketa


        ' The loop below multiplies by the brEtik argument, not by iiiBrEtik, so the value stored
        ' here does not change how many entries this constructor builds.
        iiiBrEtik = brEtik


        Dim Dwdk As New SqlCommand

        With Dwdk
            ' cn is used as it stands. ExecuteReader needs an open connection, and this
            ' constructor neither opens nor closes it.
            .Connection = cn
            .CommandType = CommandType.StoredProcedure
            .CommandText = sp_naziv
            .Parameters.Clear()
            ' The unit and document type are converted to 16-bit integers and the document number
            ' to a 32-bit integer. DobavOd is passed as the raw string.
            .Parameters.Add(New SqlParameter("@Sifra_OE", Konv.TxtVoInt16(SifOrgEd)))
            .Parameters.Add(New SqlParameter("@Sifra_Dok", Konv.TxtVoInt16(SifraDok)))
            .Parameters.Add(New SqlParameter("@Broj_Dok", Konv.TxtVoInt(BrojDok)))
            ' When DobavOd is Nothing, the parameter's Value is Nothing, and ADO.NET then sends no
            ' value for it, so the procedure's own default applies. Only DBNull.Value sends SQL
            ' NULL.
            .Parameters.Add(New SqlParameter("@DobavOd", DobavOd))
        End With

        Dim drDek As SqlClient.SqlDataReader
        ' Each row is read by the column names Kolic, Ime_Podg, Imeart, ImeKup, Alt_Ime2 and
        ' Nomen, so the procedure's result set must keep those names. A missing column fails at
        ' the first row that reads it.
        drDek = Dwdk.ExecuteReader

        ' Starting at -1 lets the first increment give index 0, so the array's upper bound always
        ' equals the number of labels minus one.
        iPromKol = -1

        ' Rows are handled in the order the procedure returns them, so the order of the entries in
        ' KojTekstEtiketa follows that order, with all the labels of one row kept together.
        Do While drDek.Read

            ' The absolute value is used, so a negative quantity still gives labels, e.g. -3 gives
            ' 3.
            PromKol = Math.Abs(Konv.ObjVoDec(drDek.Item("Kolic")))

            'ako kolicinata e .5
            If PromKol < 1 Then
                ' Any quantity below 1, including 0 and 0.5, is raised to 1 before brEtik is
                ' applied. For example, 0.5 with brEtik 2 gives 2 labels, but a brEtik of 0 or
                ' less keeps PromKol below 1, so that row gives none.
                PromKol = 1
            End If

            ' When per-document quantities are off, every row gives exactly one label (times
            ' brEtik), whatever its quantity.
            If KolicPoDok = DaNe.Ne Then
                PromKol = 1
            End If

            'ako treba pecati poveke etiketi
            PromKol = PromKol * brEtik

            ' The Decimal counter runs in whole steps up to PromKol, so a fraction above 1 is cut
            ' off, e.g. 2.5 gives labels at 1 and 2 only. The upper limit is evaluated once,
            ' before the first pass.
            For KolicinaVkDk = 1 To PromKol

                'zgolemuvanje na brojot na etiketi
                iPromKol = iPromKol + 1
                'Resize KojTekstEtiketa
                If KojTekstEtiketa Is Nothing Then
                    ' When KojTekstEtiketa is still Nothing, ReDim allocates indices 0 to
                    ' iPromKol. Otherwise ReDim Preserve copies the earlier entries into a new
                    ' array one element longer, so building n labels copies the array up to n − 1
                    ' times.
                    ReDim KojTekstEtiketa(iPromKol)
                Else
                    ReDim Preserve KojTekstEtiketa(iPromKol)
                End If

                Dim ip As Integer
                ' ip is only a shorter alias for the index of the label being filled.
                ip = iPromKol
                'Polnenje na Imeartiklot
                If NslProizvod.Trim <> "" Then
                    ' This first line assigns bImeart instead of appending to it, while every
                    ' later line appends, so the product line decides how the text starts.
                    KojTekstEtiketa(ip).bImeart = NslProizvod & " " & UCase(Konv.ObjVoStr(drDek.Item("Ime_Podg"))).Trim
                End If
                ' Lines after the first are appended with CrLf. When NslProizvod is blank, the
                ' text therefore begins with a line break.
                If NslModel.Trim <> "" Then
                    ' For example, NslProizvod "P:" with Ime_Podg "shirt", and NslModel "M:" with
                    ' Imeart " x1 ", give "P: SHIRT", then CrLf, then "M: X1". The column text is
                    ' upper-cased first and then trimmed.
                    KojTekstEtiketa(ip).bImeart = KojTekstEtiketa(ip).bImeart & vbCrLf & NslModel & Chr(32) & UCase(Konv.ObjVoStr(drDek.Item("Imeart"))).Trim
                End If
                If NslProizvoditel.Trim <> "" Then
                    KojTekstEtiketa(ip).bImeart = KojTekstEtiketa(ip).bImeart & vbCrLf & NslProizvoditel & Chr(32) & UCase(Konv.ObjVoStr(drDek.Item("ImeKup"))).Trim
                End If
                If NslUvoznik.Trim <> "" Then
                    ' The importer line uses the company name, address and place read once from
                    ' configuration. It is the same on every label, unlike the other lines, which
                    ' come from the current row.
                    KojTekstEtiketa(ip).bImeart = KojTekstEtiketa(ip).bImeart & vbCrLf & NslUvoznik & Chr(32) & UCase(sImePret).Trim & Chr(32) & UCase(sAdresa).Trim & ", " & UCase(sMesto).Trim
                End If

                ' The line order is fixed by these If blocks: NslProizvod, NslModel,
                ' NslProizvoditel, NslUvoznik, NslStandard. A blank caption drops its line without
                ' leaving an empty line in its place.
                If NslStandard.Trim <> "" Then
                    KojTekstEtiketa(ip).bImeart = KojTekstEtiketa(ip).bImeart & vbCrLf & NslStandard & Chr(32) & UCase(Konv.ObjVoStr(drDek.Item("Alt_Ime2"))).Trim
                End If

                'ako se pecati i barkodot
                If PecBarKodDek = "D" Then
                    ' The Nomen value is appended after a CrLf to whatever bSif_bar held, so with
                    ' a new entry the text begins with a line break before the trimmed value.
                    KojTekstEtiketa(ip).bSif_bar = KojTekstEtiketa(ip).bSif_bar & vbCrLf & Konv.ObjVoStr(drDek.Item("Nomen")).Trim
                End If

                ' The stop request is checked once per label. Exit Do leaves both the quantity
                ' loop and the row loop, but every label already built, including the current one,
                ' is still printed below.
                If bVoForm.SakaPrekin = True Then Exit Do 'Prekini

            Next
        Loop
        ' The reader is closed before printing. Without multiple active result sets, a
        ' SqlConnection allows only one open reader, so the connection is free for later commands
        ' only after this.
        drDek.Close()

        ' iPromKol stays at -1 only when the procedure returned no rows or every row produced zero
        ' labels. In that case PecatiOpst is never called.
        If iPromKol >= 0 Then
            'pecati
            PecatiOpst(1)
        End If

    End Sub
End Class

' Builds a label-printing form and, from its own constructor, prints labels for the stock selected
' by SifOrgEd and the caller's filters. Settings for every label layout are pulled one key at a
' time from Zemi.ZemiKonfig into form fields, followed by fixed pattern tables, zeroed per-layout
' counters and fonts. The filters then become parameters of a stored procedure run on the shared
' connection modPrv.cn. Each returned row is copied into KojTekstEtiketa once per requested label,
' with net, gross, package and old prices worked out from the row, VAT flags from TekParam and,
' optionally, register prices from DosIfc.ZemiCenaOdKasa. All fields have to be loaded before that
' loop, and the reader is closed before PecatiOpst(1) prints what was gathered.
Imports System.Drawing.Printing
Imports System.Data.SqlClient

Partial Public Class PecEtik
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Loads every label layout from the configuration, runs sp_lanvenex_zaliha_oe for the chosen unit
    ''' and filters, and builds one entry per label copy with current and old prices. Printing runs
    ''' from here if any entry was built, so it happens before the form is shown.
    ''' </summary>
    Public Sub New(ByVal VoForma As EkranOpst, ByVal SifOrgEd As String, ByVal KoiArtikli As KojaZaliha, ByVal ArtikalOd As String, ByVal ArtikalDo As String, ByVal Komintent As String, ByVal Podreduv As Podreduvanje, ByVal Grupa As String, ByVal Podgrupa As String, ByVal Lokacija As String, ByVal LMarg As Integer, ByVal brEtik As Integer, ByVal sKojaEtiketa As String, ByVal PecCeni As DaNe, ByVal PocnuvaSo As DaNe, ByVal KolkuMesta As String, ByVal PecIme As DaNe, ByVal PecBarKod As DaNe, ByVal dKojaCena As KojaCena, ByVal SlTxt As String, ByVal BrEtikPoZaliha As DaNe, ByVal CeniOdKasa As DaNe, ByVal PecStaraCena As DaNe, ByVal dKojaCenaSt As KojaCena, ByVal StariCeniOdKasa As DaNe, ByVal PecDekl As DaNe)
        ' The base Form constructor runs first, so every field assignment below acts on an already
        ' constructed Form.
        MyBase.New()

        ' A fixed orientation letter that is not read from the configuration. Several layouts read
        ' their own orientation letters further down, in APaperOrient, BAPaperOrient, POrientB,
        ' SPaperOrient and OrientF, and changing this value does not affect them.
        PaperOrient = "P"
        ' One PrintDocument is created per form, so it already exists when PecatiOpst(1) runs at
        ' the end of the constructor.
        pd = New PrintDocument
        ' The reads below call ZemiKonfig through the type name Zemi, not through this instance.
        ProcitajKonfig = New Zemi
        ' A fixed 11, set in code rather than read from the configuration like the layout values
        ' below.
        bFixKolkuElem = 11

        ' Trimmed because KojaFirma is compared exactly with "TAC" and "BIL" when the bar code
        ' text is chosen.
        KojaFirma = TekParam.KojaFirma.Trim
        ' "D" here makes an item without Nomen use its own code as bar code text, for companies
        ' other than TAC and BIL.
        SifArt_Barkod = TekParam.ZemiStr("Etik_SifArt_Barkod")
        ' This one is read through TekParam.ZemiStr, like SifArt_Barkod, and not through
        ' Zemi.ZemiKonfig like the layout values that follow, so it comes from a different
        ' settings source.
        PecEtikImePretLANRAVAN2 = TekParam.ZemiStr("PecEtikImePretLANRAVAN2")

        ' Every layout value is read from the configuration once, when the form is built. A
        ' changed setting applies only to a form opened afterwards.
        sImePret = Konv.ObjVoStr(Zemi.ZemiKonfig("IMEPRET"))
        ' Text settings go through Konv.ObjVoStr, whole numbers through Konv.TxtVoInt, and font
        ' sizes and some bar sizes through Konv.TxtVoSingle. A key added later has to use the
        ' converter that matches the field it fills.
        sAdresa = Konv.ObjVoStr(Zemi.ZemiKonfig("ADRESA"))
        sMesto = Konv.ObjVoStr(Zemi.ZemiKonfig("SMESTO"))

        ' Key names must match the stored setting names exactly, including layout suffixes such as
        ' 2, F, G, LANRAVAN or LANRAVAN2.
        iSifArtX = Konv.TxtVoInt(Zemi.ZemiKonfig("SifArtLMarg"))
        ' The basic layout gives its X keys an LMarg suffix and its Y keys a Y suffix. The field
        ' iSifArtX is therefore filled from SifArtLMarg, not from a key named SifArtX.
        iImeArtX = Konv.TxtVoInt(Zemi.ZemiKonfig("ImeArtLMarg"))
        iDenariX = Konv.TxtVoInt(Zemi.ZemiKonfig("DenariLMarg"))
        iPariX = Konv.TxtVoInt(Zemi.ZemiKonfig("PariLMarg"))
        iSifBarX = Konv.TxtVoInt(Zemi.ZemiKonfig("SifBarLMarg"))

        ' The Y values are read in the same order as the X values above: SifArt, ImeArt, Denari,
        ' Pari and SifBar.
        iSifArtY = Konv.TxtVoInt(Zemi.ZemiKonfig("SifArtY"))
        iImeArtY = Konv.TxtVoInt(Zemi.ZemiKonfig("ImeArtY"))
        iDenariY = Konv.TxtVoInt(Zemi.ZemiKonfig("DenariY"))
        iPariY = Konv.TxtVoInt(Zemi.ZemiKonfig("PariY"))
        iSifBarY = Konv.TxtVoInt(Zemi.ZemiKonfig("SifBarY"))

        ' Other layouts read their own top values under separate keys such as TMarg128B, ATopMarg,
        ' TopMargK and TMargDek, so changing TMarg affects none of them.
        iTMarg = Konv.TxtVoInt(Zemi.ZemiKonfig("TMarg"))

        ' These field names differ from their keys: bVisinaLenta comes from VisinaBar and
        ' bSirinaElem from SirinaBar. Only the second one goes through the Single conversion. The
        ' first is reduced to a whole number by TxtVoInt.
        bVisinaLenta = (Konv.TxtVoInt(Zemi.ZemiKonfig("VisinaBar")))
        bSirinaElem = (Konv.TxtVoSingle(Zemi.ZemiKonfig("SirinaBar")))

        ' Fonts are stored as pairs: a family name read with ObjVoStr and a size read with
        ' TxtVoSingle. Here the pairs are sFKirMal with sGKirMal, FontDenGol with GFontDenGol, and
        ' FontPariGol with GFontPariGol.
        sFKirMal = Konv.ObjVoStr(Zemi.ZemiKonfig("FKirMal"))
        sGKirMal = Konv.TxtVoSingle(Zemi.ZemiKonfig("GKirMal"))
        FontDenGol = Konv.ObjVoStr(Zemi.ZemiKonfig("FontDenGol"))
        GFontDenGol = Konv.TxtVoSingle(Zemi.ZemiKonfig("GFontDenGol"))
        FontPariGol = Konv.ObjVoStr(Zemi.ZemiKonfig("FontPariGol"))
        GFontPariGol = Konv.TxtVoSingle(Zemi.ZemiKonfig("GFontPariGol"))

        ' Stampac is the only value in this block stored without a Konv conversion, so the field
        ' receives whatever ZemiKonfig returns, unconverted.
        Stampac = Zemi.ZemiKonfig("Stampac")
        FontDekl = Konv.ObjVoStr(Zemi.ZemiKonfig("FontDekl"))
        GFontDekl = Konv.TxtVoSingle(Zemi.ZemiKonfig("GFontDekl"))
        ' Me. is required because the parameter PecDekl hides the field of the same name. Without
        ' it, the configuration text would be stored in the parameter. The parameter itself is
        ' copied to bPecDekl further down.
        Me.PecDekl = Konv.ObjVoStr(Zemi.ZemiKonfig("PecDekl"))
        ' The declaration position for this layout comes from DeklLMarg and DeklY. The
        ' second-printer group below reads DeklLMarg2 and DeklY2 into separate fields.
        iDeklLMarg = Konv.TxtVoInt(Zemi.ZemiKonfig("DeklLMarg"))
        iDeklY = Konv.TxtVoInt(Zemi.ZemiKonfig("DeklY"))

        ' PecEAN13 and PecAltImeArt are kept as the text read from the configuration. They are not
        ' converted to DaNe like the switches passed into the constructor.
        PecEAN13 = Konv.ObjVoStr(Zemi.ZemiKonfig("PecEAN13"))
        PecAltImeArt = Konv.ObjVoStr(Zemi.ZemiKonfig("PecAltImeArt"))

        ' The field ImeVal is filled from the key EtikImeVal, so a search for the key by the field
        ' name will not find it.
        ImeVal = Konv.ObjVoStr(Zemi.ZemiKonfig("EtikImeVal"))
        EtikPecPari = Konv.ObjVoStr(Zemi.ZemiKonfig("EtikPecPari"))

        EtikVtoraCena = Konv.ObjVoStr(Zemi.ZemiKonfig("EtikVtoraCena"))
        iVtoraCenaX = Konv.TxtVoInt(Zemi.ZemiKonfig("VtoraCenaLMarg"))
        iVtoraCenaY = Konv.TxtVoInt(Zemi.ZemiKonfig("VtoraCenaY"))
        FontVtoraCena = Konv.ObjVoStr(Zemi.ZemiKonfig("FontVtoraCena"))
        GFontVtoraCena = Konv.TxtVoSingle(Zemi.ZemiKonfig("GFontVtoraCena"))

        EtikDenSir = Konv.TxtVoSingle(Zemi.ZemiKonfig("EtikDenSir"))

        '2nd Printer
        iSifArtX2 = Konv.TxtVoInt(Zemi.ZemiKonfig("SifArtLMarg2"))
        ' Every key in this group ends in 2 and fills a field ending in 2, so the basic layout's
        ' values read above are left as they are.
        iImeArtX2 = Konv.TxtVoInt(Zemi.ZemiKonfig("ImeArtLMarg2"))
        iDenariX2 = Konv.TxtVoInt(Zemi.ZemiKonfig("DenariLMarg2"))
        iPariX2 = Konv.TxtVoInt(Zemi.ZemiKonfig("PariLMarg2"))
        iSifBarX2 = Konv.TxtVoInt(Zemi.ZemiKonfig("SifBarLMarg2"))
        ' The X key for this declaration is DeklLMarg2, which follows the LMarg naming used by the
        ' other X keys.
        iDeklX2 = Konv.TxtVoInt(Zemi.ZemiKonfig("DeklLMarg2"))

        iSifArtY2 = Konv.TxtVoInt(Zemi.ZemiKonfig("SifArtY2"))
        iImeArtY2 = Konv.TxtVoInt(Zemi.ZemiKonfig("ImeArtY2"))
        iDenariY2 = Konv.TxtVoInt(Zemi.ZemiKonfig("DenariY2"))
        iPariY2 = Konv.TxtVoInt(Zemi.ZemiKonfig("PariY2"))
        iSifBarY2 = Konv.TxtVoInt(Zemi.ZemiKonfig("SifBarY2"))
        iDeklY2 = Konv.TxtVoInt(Zemi.ZemiKonfig("DeklY2"))

        ' Layout 2 reads its own name and price fonts as name and size pairs instead of reusing
        ' the basic layout's font settings.
        FontImeArt2 = Konv.ObjVoStr(Zemi.ZemiKonfig("FontImeArt2"))
        GFontImeArt2 = Konv.TxtVoSingle(Zemi.ZemiKonfig("GFontImeArt2"))

        FontCena2 = Konv.ObjVoStr(Zemi.ZemiKonfig("FontCena2"))
        GFontCena2 = Konv.TxtVoSingle(Zemi.ZemiKonfig("GFontCena2"))

        FontDekl2 = Konv.ObjVoStr(Zemi.ZemiKonfig("FontDekl2"))
        GFontDekl2 = Konv.TxtVoSingle(Zemi.ZemiKonfig("GFontDekl2"))
        ' PecDekl2 is separate text for layout 2. It is independent of both the PecDekl text read
        ' above and the PecDekl parameter.
        PecDekl2 = Konv.ObjVoStr(Zemi.ZemiKonfig("PecDekl2"))

        ' Rect2 is kept as text and is not converted to a number.
        Rect2 = Konv.ObjVoStr(Zemi.ZemiKonfig("Rect2"))

        iSlobTekstX2 = Konv.TxtVoInt(Zemi.ZemiKonfig("SlobTekstLMarg2"))
        iSlobTekstY2 = Konv.TxtVoInt(Zemi.ZemiKonfig("SlobTekstY2"))

        ' These are the sheet grid values for the basic layout. The across and down counts are
        ' multiplied into bBrojacEtik further down.
        bBrEtikHor = Konv.TxtVoInt(Zemi.ZemiKonfig("BrEtikHor"))
        bBrEtikVert = Konv.TxtVoInt(Zemi.ZemiKonfig("BrEtikVert"))
        bEtikHorOff = Konv.TxtVoInt(Zemi.ZemiKonfig("EtikHorOff"))
        bEtikVertOff = Konv.TxtVoInt(Zemi.ZemiKonfig("EtikVertOff"))

        ' Layout 2 keeps its own grid, read under the same four key names with a 2 suffix.
        bBrEtikHor2 = Konv.TxtVoInt(Zemi.ZemiKonfig("BrEtikHor2"))
        bBrEtikVert2 = Konv.TxtVoInt(Zemi.ZemiKonfig("BrEtikVert2"))
        bEtikHorOff2 = Konv.TxtVoInt(Zemi.ZemiKonfig("EtikHorOff2"))
        bEtikVertOff2 = Konv.TxtVoInt(Zemi.ZemiKonfig("EtikVertOff2"))

        '20050512
        bBrEtikHorFriz = Konv.TxtVoInt(Zemi.ZemiKonfig("BrEtikHorFriz"))
        ' The Friz grid's across and down counts feed bBrojacEtikFriz further down.
        bBrEtikVertFriz = Konv.TxtVoInt(Zemi.ZemiKonfig("BrEtikVertFriz"))
        bEtikHorOffFriz = Konv.TxtVoInt(Zemi.ZemiKonfig("EtikHorOffFriz"))
        bEtikVertOffFriz = Konv.TxtVoInt(Zemi.ZemiKonfig("EtikVertOffFriz"))

        ' ImeFirma has a position, a family and a size. The size field uses a Gol prefix, not the
        ' G prefix that most size fields use.
        iImeFirmaX = Konv.TxtVoInt(Zemi.ZemiKonfig("ImeFirmaX"))
        iImeFirmaY = Konv.TxtVoInt(Zemi.ZemiKonfig("ImeFirmaY"))
        FontImeFirma = Konv.ObjVoStr(Zemi.ZemiKonfig("FontImeFirma"))
        GolFontImeFirma = Konv.TxtVoSingle(Zemi.ZemiKonfig("GolFontImeFirma"))

        iBarKodX = Konv.TxtVoInt(Zemi.ZemiKonfig("BarKodX"))
        iBarKodY = Konv.TxtVoInt(Zemi.ZemiKonfig("BarKodY"))

        ' The K grid's counts feed bBrojacEtikK further down. TopMargK is read separately, after
        ' the Kom settings.
        bBrEtikHorK = Konv.TxtVoInt(Zemi.ZemiKonfig("BrEtikHorK"))
        bBrEtikVertK = Konv.TxtVoInt(Zemi.ZemiKonfig("BrEtikVertK"))
        bEtikHorOffK = Konv.TxtVoInt(Zemi.ZemiKonfig("EtikHorOffK"))
        bEtikVertOffK = Konv.TxtVoInt(Zemi.ZemiKonfig("EtikVertOffK"))

        ' The Kom block mixes two naming schemes. X positions come from keys ending in LMarg and Y
        ' positions from keys ending in Y, while SirImeKom and VisImeKom are plain integers.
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

        ' This is the Dek grid. The down-count field is spelled bBrEtikVertdek with a lower-case d
        ' while the key is BrEtikVertDek. VB ignores case in identifiers, but the key string is
        ' passed exactly as written.
        bBrEtikHorDek = Konv.TxtVoInt(Zemi.ZemiKonfig("BrEtikHorDek"))
        bBrEtikVertdek = Konv.TxtVoInt(Zemi.ZemiKonfig("BrEtikVertDek"))
        bEtikHorOffDek = Konv.TxtVoInt(Zemi.ZemiKonfig("EtikHorOffDek"))
        bEtikVertOffDek = Konv.TxtVoInt(Zemi.ZemiKonfig("EtikVertOffDek"))

        FontDek = Konv.ObjVoStr(Zemi.ZemiKonfig("FontDek"))
        GFontDek = Konv.TxtVoSingle(Zemi.ZemiKonfig("GFontDek"))

        TMargDek = Konv.TxtVoInt(Zemi.ZemiKonfig("TMargDek"))
        LMargDek = Konv.TxtVoInt(Zemi.ZemiKonfig("LMargDek"))

        ' The five Nsl values are text read once here. They are not re-read for each label.
        NslProizvod = Konv.ObjVoStr(Zemi.ZemiKonfig("NslProizvod"))
        NslModel = Konv.ObjVoStr(Zemi.ZemiKonfig("NslModel"))
        NslProizvoditel = Konv.ObjVoStr(Zemi.ZemiKonfig("NslProizvoditel"))
        NslUvoznik = Konv.ObjVoStr(Zemi.ZemiKonfig("NslUvoznik"))
        NslStandard = Konv.ObjVoStr(Zemi.ZemiKonfig("NslStandard"))

        ' PecBarKodDek and PecRamkaDekl are kept as text, not as DaNe values.
        PecBarKodDek = Konv.ObjVoStr(Zemi.ZemiKonfig("PecBarKodDek"))
        PecRamkaDekl = Konv.ObjVoStr(Zemi.ZemiKonfig("PecRamkaDekl"))


        ' The 128B grid uses the same four names with a 128B suffix.
        bBrEtikHor128B = Konv.TxtVoInt(Zemi.ZemiKonfig("BrEtikHor128B"))
        bBrEtikVert128B = Konv.TxtVoInt(Zemi.ZemiKonfig("BrEtikVert128B"))
        bEtikHorOff128B = Konv.TxtVoInt(Zemi.ZemiKonfig("EtikHorOff128B"))
        bEtikVertOff128B = Konv.TxtVoInt(Zemi.ZemiKonfig("EtikVertOff128B"))

        bRectImeSir128B = Konv.TxtVoInt(Zemi.ZemiKonfig("RectImeSir128B"))
        bRectImeVis128B = Konv.TxtVoInt(Zemi.ZemiKonfig("RectImeVis128B"))

        ' TMarg128B and LMarg128B go through TxtVoInt. The bar keys VisinaBar128B and
        ' SirinaBar128B go through TxtVoSingle, even though their fields start with i.
        iTMarg128B = (Konv.TxtVoInt(Zemi.ZemiKonfig("TMarg128B")))
        iLMarg128B = (Konv.TxtVoInt(Zemi.ZemiKonfig("LMarg128B")))
        iVisBar128B = (Konv.TxtVoSingle(Zemi.ZemiKonfig("VisinaBar128B")))
        iSirBar128B = (Konv.TxtVoSingle(Zemi.ZemiKonfig("SirinaBar128B")))

        FontImeArt128B = Konv.ObjVoStr(Zemi.ZemiKonfig("FontImeArt128B"))
        GFontImeArt128B = Konv.TxtVoSingle(Zemi.ZemiKonfig("GFontImeArt128B"))

        FontImeAlt128B = Konv.ObjVoStr(Zemi.ZemiKonfig("FontImeAlt128B"))
        GFontImeAlt128B = Konv.TxtVoSingle(Zemi.ZemiKonfig("GFontImeAlt128B"))

        FontCena128B = Konv.ObjVoStr(Zemi.ZemiKonfig("FontCena128B"))
        GFontCena128B = Konv.TxtVoSingle(Zemi.ZemiKonfig("GFontCena128B"))

        ' The 128B positions use Konv.ObjVoInt wrapped in CType(..., Integer) instead of TxtVoInt,
        ' so each field is handed an Integer whatever ObjVoInt returns.
        iImeArt128BX = CType(Konv.ObjVoInt(Zemi.ZemiKonfig("ImeArt128BX")), Integer)
        iImeArt128BY = CType(Konv.ObjVoInt(Zemi.ZemiKonfig("ImeArt128BY")), Integer)
        iImeAlt128BX = CType(Konv.ObjVoInt(Zemi.ZemiKonfig("ImeAlt128BX")), Integer)
        iImeAlt128BY = CType(Konv.ObjVoInt(Zemi.ZemiKonfig("ImeAlt128BY")), Integer)
        iCena128BX = CType(Konv.ObjVoInt(Zemi.ZemiKonfig("Cena128BX")), Integer)
        iCena128BY = CType(Konv.ObjVoInt(Zemi.ZemiKonfig("Cena128BY")), Integer)
        iBarKod128BX = CType(Konv.ObjVoInt(Zemi.ZemiKonfig("BarKod128BX")), Integer)
        ' The field is spelled iBarKOd128BY with a capital O, while the key is BarKod128BY. Only
        ' the key string has to match the stored setting name.
        iBarKOd128BY = CType(Konv.ObjVoInt(Zemi.ZemiKonfig("BarKod128BY")), Integer)


        ' The D grid is followed by its own TopMargD. The per-form counters iBrEtikHorD and
        ' iBrEtikVertD are reset to zero further down.
        bBrEtikHorD = Konv.TxtVoInt(Zemi.ZemiKonfig("BrEtikHorD"))
        bBrEtikVertD = Konv.TxtVoInt(Zemi.ZemiKonfig("BrEtikVertD"))
        bEtikHorOffD = Konv.TxtVoInt(Zemi.ZemiKonfig("EtikHorOffD"))
        bEtikVertOffD = Konv.TxtVoInt(Zemi.ZemiKonfig("EtikVertOffD"))
        TopMargD = Konv.TxtVoInt(Zemi.ZemiKonfig("TopMargD"))


        ' These are eight numbered pairs, 0 to 7, each with a V key and an S key. The A layout
        ' reads the same sixteen keys with an A prefix into aR0V to aR7S.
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

        ' The font name and size pairs here are FImeArt, FNaslov, FCenaG, FCenaS and FCenaM, each
        ' with its size under a key carrying a G prefix.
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

        ' The positions here are grouped by a leading letter. The D keys cover DImeArt, DCena,
        ' DParcPak, DSifArt, DSifBar and DDDV, and the N keys cover NCena, NKarton, NSifArt and
        ' NDDV. Each pair is an X key and a Y key.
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

        ' The A layout reads its own orientation letter and its own top and left values instead of
        ' sharing PaperOrient and iTMarg.
        APaperOrient = Konv.ObjVoStr(Zemi.ZemiKonfig("APaperOrient"))
        ATopMarg = Konv.TxtVoInt(Zemi.ZemiKonfig("ATopMarg"))
        ALeftMarg = Konv.TxtVoInt(Zemi.ZemiKonfig("ALeftMarg"))
        bBrEtikHorA = Konv.TxtVoInt(Zemi.ZemiKonfig("BrEtikHorA"))
        bBrEtikVertA = Konv.TxtVoInt(Zemi.ZemiKonfig("BrEtikVertA"))
        bEtikHorOffA = Konv.TxtVoInt(Zemi.ZemiKonfig("EtikHorOffA"))
        bEtikVertOffA = Konv.TxtVoInt(Zemi.ZemiKonfig("EtikVertOffA"))

        ' Both AVisinaBar and ASirinaBar are converted with TxtVoInt, so this layout's bar sizes
        ' are whole numbers. The basic layout's SirinaBar, by contrast, goes through TxtVoSingle.
        AVisinaBar = (Konv.TxtVoInt(Zemi.ZemiKonfig("AVisinaBar")))
        ASirinaBar = (Konv.TxtVoInt(Zemi.ZemiKonfig("ASirinaBar")))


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

        ' Every key from here down to ADDDVY is a key from the FImeArt to DDDVY block with an A
        ' prefix. Each setting of that block therefore has an independent counterpart for the A
        ' layout.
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


        ' BA has its own orientation letter and two RBA values, read before its grid.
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

        ' BAVisinaBar and BASirinaBar are whole numbers, like the A layout's bar sizes.
        BAVisinaBar = (Konv.TxtVoInt(Zemi.ZemiKonfig("BAVisinaBar")))
        BASirinaBar = (Konv.TxtVoInt(Zemi.ZemiKonfig("BASirinaBar")))
        BAV = Konv.TxtVoInt(Zemi.ZemiKonfig("BAV"))
        BAS = Konv.TxtVoInt(Zemi.ZemiKonfig("BAS"))

        ' The B layout's grid is followed by TopMargB and an orientation letter under the key
        ' POrientB. That key does not use the PaperOrient name used by the A, BA and S layouts.
        bBrEtikHorB = Konv.TxtVoInt(Zemi.ZemiKonfig("BrEtikHorB"))
        bBrEtikVertB = Konv.TxtVoInt(Zemi.ZemiKonfig("BrEtikVertB"))
        bEtikHorOffB = Konv.TxtVoInt(Zemi.ZemiKonfig("EtikHorOffB"))
        bEtikVertOffB = Konv.TxtVoInt(Zemi.ZemiKonfig("EtikVertOffB"))
        TopMargB = Konv.TxtVoInt(Zemi.ZemiKonfig("TopMargB"))
        POrientB = Konv.ObjVoStr(Zemi.ZemiKonfig("POrientB"))

        ImeArtBX = Konv.TxtVoInt(Zemi.ZemiKonfig("ImeArtBX"))
        ImeArtBY = Konv.TxtVoInt(Zemi.ZemiKonfig("ImeArtBY"))
        ' Each text item of the B layout reads three font settings: an F key through ObjVoStr, a
        ' GF key through TxtVoSingle and an SF key through ObjVoStr. The same pattern repeats for
        ' ImeArt, Paket, CenaPak, CenaPar, CenaEd, SlTxt and NslCena.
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

        ' The S layout starts with its own orientation letter and margins. Its grid is read after
        ' the bar sizes rather than before them.
        SPaperOrient = Konv.ObjVoStr(Zemi.ZemiKonfig("SPaperOrient"))
        STopMarg = Konv.TxtVoInt(Zemi.ZemiKonfig("STopMarg"))
        SLeftMarg = Konv.TxtVoInt(Zemi.ZemiKonfig("SLeftMarg"))


        SVisinaBar = (Konv.TxtVoInt(Zemi.ZemiKonfig("SVisinaBar")))
        SSirinaBar = (Konv.TxtVoInt(Zemi.ZemiKonfig("SSirinaBar")))

        '20050601
        bBrEtikHorS = Konv.TxtVoInt(Zemi.ZemiKonfig("BrEtikHorS"))
        bBrEtikVertS = Konv.TxtVoInt(Zemi.ZemiKonfig("BrEtikVertS"))
        bEtikHorOffS = Konv.TxtVoInt(Zemi.ZemiKonfig("EtikHorOffS"))
        bEtikVertOffS = Konv.TxtVoInt(Zemi.ZemiKonfig("EtikVertOffS"))

        ' The S pairs run from 1 to 7, while bR and aR run from 0 to 7. This set therefore has
        ' seven V and S pairs, not eight.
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

        ' S layout positions are read as X and Y pairs, one pair per item, each key with an S
        ' prefix.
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
        ' Each Nsl position is read next to the value it belongs with: SCena1Nsl after SCena1 and
        ' SCena2Nsl after SCena2. SDDVNsl and SParcNsl follow the same pattern.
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

        ' These are the LANRAVAN grid and margins. LANRAVAN2 further down reads the same names
        ' with a 2 added after LANRAVAN.
        bBrEtikHorLANRAVAN = Konv.TxtVoInt(Zemi.ZemiKonfig("BrEtikHorLANRAVAN"))
        bBrEtikVertLANRAVAN = Konv.TxtVoInt(Zemi.ZemiKonfig("BrEtikVertLANRAVAN"))
        bEtikHorOffLANRAVAN = Konv.TxtVoInt(Zemi.ZemiKonfig("EtikHorOffLANRAVAN"))
        bEtikVertOffLANRAVAN = Konv.TxtVoInt(Zemi.ZemiKonfig("EtikVertOffLANRAVAN"))

        iTMargLANRAVAN = Konv.TxtVoInt(Zemi.ZemiKonfig("TMargLANRAVAN"))
        iLMargLANRAVAN = Konv.TxtVoInt(Zemi.ZemiKonfig("LMargLANRAVAN"))

        ' The bar keys here are VisinaBarLANRAVAN and SirinaBarLANRAVAN, stored in fields named
        ' iVisBarLANRAVAN and iSirBarLANRAVAN. Both go through TxtVoSingle.
        iVisBarLANRAVAN = (Konv.TxtVoSingle(Zemi.ZemiKonfig("VisinaBarLANRAVAN")))
        iSirBarLANRAVAN = (Konv.TxtVoSingle(Zemi.ZemiKonfig("SirinaBarLANRAVAN")))

        bRectImeSirLANRAVAN = Konv.TxtVoInt(Zemi.ZemiKonfig("RectImeSirLANRAVAN"))
        bRectImeVisLANRAVAN = Konv.TxtVoInt(Zemi.ZemiKonfig("RectImeVisLANRAVAN"))

        FontImeArtLANRAVAN = Konv.ObjVoStr(Zemi.ZemiKonfig("FontImeArtLANRAVAN"))
        GFontImeArtLANRAVAN = Konv.TxtVoSingle(Zemi.ZemiKonfig("GFontImeArtLANRAVAN"))

        FontKolicLANRAVAN = Konv.ObjVoStr(Zemi.ZemiKonfig("FontKolicLANRAVAN"))
        GFontKolicLANRAVAN = Konv.TxtVoSingle(Zemi.ZemiKonfig("GFontKolicLANRAVAN"))

        ' The LANRAVAN item positions use MIK in their key names, not LANRAVAN. As for 128B, they
        ' are converted with ObjVoInt inside CType.
        iImeArtMIKX = CType(Konv.ObjVoInt(Zemi.ZemiKonfig("ImeArtMIKX")), Integer)
        iImeArtMIKY = CType(Konv.ObjVoInt(Zemi.ZemiKonfig("ImeArtMIKY")), Integer)
        iKolicMIKX = CType(Konv.ObjVoInt(Zemi.ZemiKonfig("KolicMIKX")), Integer)
        iKolicMIKY = CType(Konv.ObjVoInt(Zemi.ZemiKonfig("KolicMIKY")), Integer)
        iBarKodMIKX = CType(Konv.ObjVoInt(Zemi.ZemiKonfig("BarKodMIKX")), Integer)
        iBarKOdMIKY = CType(Konv.ObjVoInt(Zemi.ZemiKonfig("BarKodMIKY")), Integer)

        ' Lot and Rok positions are read here, but the label entries built in this constructor
        ' carry no lot or Rok values.
        iLotBrMIKX = CType(Konv.ObjVoInt(Zemi.ZemiKonfig("LotBrMIKX")), Integer)
        iLotBrMIKY = CType(Konv.ObjVoInt(Zemi.ZemiKonfig("LotBrMIKY")), Integer)
        iRokMIKX = CType(Konv.ObjVoInt(Zemi.ZemiKonfig("RokMIKX")), Integer)
        iRokMIKY = CType(Konv.ObjVoInt(Zemi.ZemiKonfig("RokMIKY")), Integer)

        iDeklArtMIKX = CType(Konv.ObjVoInt(Zemi.ZemiKonfig("DeklArtMIKX")), Integer)
        iDeklArtMIKY = CType(Konv.ObjVoInt(Zemi.ZemiKonfig("DeklArtMIKY")), Integer)

        bBrEtikHorLANRAVAN2 = Konv.TxtVoInt(Zemi.ZemiKonfig("BrEtikHorLANRAVAN2"))
        bBrEtikVertLANRAVAN2 = Konv.TxtVoInt(Zemi.ZemiKonfig("BrEtikVertLANRAVAN2"))
        bEtikHorOffLANRAVAN2 = Konv.TxtVoInt(Zemi.ZemiKonfig("EtikHorOffLANRAVAN2"))
        bEtikVertOffLANRAVAN2 = Konv.TxtVoInt(Zemi.ZemiKonfig("EtikVertOffLANRAVAN2"))

        iTMargLANRAVAN2 = Konv.TxtVoInt(Zemi.ZemiKonfig("TMargLANRAVAN2"))
        iLMargLANRAVAN2 = Konv.TxtVoInt(Zemi.ZemiKonfig("LMargLANRAVAN2"))

        iVisBarLANRAVAN2 = (Konv.TxtVoSingle(Zemi.ZemiKonfig("VisinaBarLANRAVAN2")))
        iSirBarLANRAVAN2 = (Konv.TxtVoSingle(Zemi.ZemiKonfig("SirinaBarLANRAVAN2")))

        bRectImeSirLANRAVAN2 = Konv.TxtVoInt(Zemi.ZemiKonfig("RectImeSirLANRAVAN2"))
        bRectImeVisLANRAVAN2 = Konv.TxtVoInt(Zemi.ZemiKonfig("RectImeVisLANRAVAN2"))

        FontImeArtLANRAVAN2 = Konv.ObjVoStr(Zemi.ZemiKonfig("FontImeArtLANRAVAN2"))
        GFontImeArtLANRAVAN2 = Konv.TxtVoSingle(Zemi.ZemiKonfig("GFontImeArtLANRAVAN2"))

        FontKolicLANRAVAN2 = Konv.ObjVoStr(Zemi.ZemiKonfig("FontKolicLANRAVAN2"))
        GFontKolicLANRAVAN2 = Konv.TxtVoSingle(Zemi.ZemiKonfig("GFontKolicLANRAVAN2"))

        ' These positions assign Konv.ObjVoInt directly, without the CType(..., Integer) wrapper
        ' used for the LANRAVAN positions above.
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

        ' The Nom position and the PecNomLANRAVAN2 and PecEAN13LANRAVAN2 switches are read for
        ' LANRAVAN2 only. LANRAVAN has no counterpart keys.
        iNomMIKX2 = Konv.ObjVoInt(Zemi.ZemiKonfig("NomMIKX2"))
        iNomMIKY2 = Konv.ObjVoInt(Zemi.ZemiKonfig("NomMIKY2"))
        PecNomLANRAVAN2 = Konv.ObjVoStr(Zemi.ZemiKonfig("PecNomLANRAVAN2"))
        PecEAN13LANRAVAN2 = Konv.ObjVoStr(Zemi.ZemiKonfig("PecEAN13LANRAVAN2"))

        ' The ImePret font, rectangle and position for LANRAVAN2 are read here. The
        ' PecEtikImePretLANRAVAN2 switch came from TekParam at the top instead.
        FontImePretLANRAVAN2 = Konv.ObjVoStr(Zemi.ZemiKonfig("FontImePretLANRAVAN2"))
        GFontImePretLANRAVAN2 = Konv.TxtVoSingle(Zemi.ZemiKonfig("GFontImePretLANRAVAN2"))

        bRectImePretSirLANRAVAN2 = Konv.TxtVoInt(Zemi.ZemiKonfig("RectImePretSirLANRAVAN2"))
        bRectImePretVisLANRAVAN2 = Konv.TxtVoInt(Zemi.ZemiKonfig("RectImePretVisLANRAVAN2"))

        iImePretMIKX2 = Konv.ObjVoInt(Zemi.ZemiKonfig("ImePretMIKX2"))
        iImePretMIKY2 = Konv.ObjVoInt(Zemi.ZemiKonfig("ImePretMIKY2"))
        ' The Logo position is read as two numbers. No image is loaded in this constructor.
        iLogoMIKX2 = Konv.ObjVoInt(Zemi.ZemiKonfig("LogoMIKX2"))
        iLogoMIKY2 = Konv.ObjVoInt(Zemi.ZemiKonfig("LogoMIKY2"))

        ' These two are set to zero here instead of being read from the configuration.
        slobBrEtikHor = 0
        slobBrEtikVert = 0


        ' The Kor block reads its grid, margins, a rectangle pair and one font. Its positions are
        ' then read through CType around ObjVoInt, as for 128B.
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

        iKorX = CType(Konv.ObjVoInt(Zemi.ZemiKonfig("KorX")), Integer)
        iKorY = CType(Konv.ObjVoInt(Zemi.ZemiKonfig("KorY")), Integer)
        iRbrKorX = CType(Konv.ObjVoInt(Zemi.ZemiKonfig("RbrKorX")), Integer)
        iRbrKorY = CType(Konv.ObjVoInt(Zemi.ZemiKonfig("RbrKorY")), Integer)

        ' The F layout reads its grid first, then positions under keys ending in LMargF and YF,
        ' following the basic layout's naming with an F suffix.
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

        ' These F values wrap TxtVoInt in CType(..., Integer). The F positions above use TxtVoInt
        ' alone.
        iSlikaXF = CType(Konv.TxtVoInt(Zemi.ZemiKonfig("SlikaXF")), Integer)
        iSlikaYF = CType(Konv.TxtVoInt(Zemi.ZemiKonfig("SlikaYF")), Integer)
        iTekstXF = CType(Konv.TxtVoInt(Zemi.ZemiKonfig("TekstXF")), Integer)
        iTekstYF = CType(Konv.TxtVoInt(Zemi.ZemiKonfig("TekstYF")), Integer)
        FontTekstF = Konv.ObjVoStr(Zemi.ZemiKonfig("FontTekstF"))
        GFontTekstF = Konv.TxtVoSingle(Zemi.ZemiKonfig("GFontTekstF"))
        iSirImeArtF = CType(Konv.TxtVoInt(Zemi.ZemiKonfig("SirImeArtF")), Integer)
        iVisImeArtF = CType(Konv.TxtVoInt(Zemi.ZemiKonfig("VisImeArtF")), Integer)
        iSirTekstF = CType(Konv.TxtVoInt(Zemi.ZemiKonfig("SirTekstF")), Integer)
        iVisTekstF = CType(Konv.TxtVoInt(Zemi.ZemiKonfig("VisTekstF")), Integer)
        ' OrientF is the F layout's orientation letter, and PecSifArtF is another text switch.
        ' Both are kept as text.
        OrientF = Konv.ObjVoStr(Zemi.ZemiKonfig("OrientF"))
        PecSifArtF = Konv.ObjVoStr(Zemi.ZemiKonfig("PecSifArtF"))

        ' The G layout follows the basic layout's naming with a G suffix.
        iSifArtXG = Konv.TxtVoInt(Zemi.ZemiKonfig("SifArtLMargG"))
        iImeArtXG = Konv.TxtVoInt(Zemi.ZemiKonfig("ImeArtLMargG"))
        iDenariXG = Konv.TxtVoInt(Zemi.ZemiKonfig("DenariLMargG"))
        iPariXG = Konv.TxtVoInt(Zemi.ZemiKonfig("PariLMargG"))
        iSifBarXG = Konv.TxtVoInt(Zemi.ZemiKonfig("SifBarLMargG"))
        ' The X key here is PakuvG, while its Y key is PakuvYG. The stored setting for this X
        ' position must therefore be named PakuvG, not PakuvXG or PakuvLMargG.
        iPakuvXG = Konv.TxtVoInt(Zemi.ZemiKonfig("PakuvG"))

        iSifArtYG = Konv.TxtVoInt(Zemi.ZemiKonfig("SifArtYG"))
        iImeArtYG = Konv.TxtVoInt(Zemi.ZemiKonfig("ImeArtYG"))
        iDenariYG = Konv.TxtVoInt(Zemi.ZemiKonfig("DenariYG"))
        iPariYG = Konv.TxtVoInt(Zemi.ZemiKonfig("PariYG"))
        iSifBarYG = Konv.TxtVoInt(Zemi.ZemiKonfig("SifBarYG"))
        iPakuvYG = Konv.TxtVoInt(Zemi.ZemiKonfig("PakuvYG"))

        FontImeArtG = Konv.ObjVoStr(Zemi.ZemiKonfig("FontImeArtG"))
        GFontImeArtG = Konv.TxtVoSingle(Zemi.ZemiKonfig("GFontImeArtG"))

        ' Denari and Pari share one family, FontDenPariG, but take separate sizes from GFontDenG
        ' and GFontPariG.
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

        ' Both prefixes are kept without Trim. The label loop trims Prefix_MKProiz only for its
        ' blank test and prepends it as stored, so spaces in the setting appear in the name.
        ' Prefix_MKZaSite is compared exactly with "D", so a stored "D " does not match.
        Prefix_MKProiz = Konv.ObjVoStr(Zemi.ZemiKonfig("Prefix_MKProiz"))
        Prefix_MKZaSite = Konv.ObjVoStr(Zemi.ZemiKonfig("Prefix_MKZaSite"))

        sokriValuta = Konv.ObjVoStr(Zemi.ZemiKonfig("SokriValuta"))
        sokriDeni = Konv.ObjVoStr(Zemi.ZemiKonfig("SokriDeni"))


        ' The price titles follow the same numbering as the VAT flags: list 1 goes with DogCena
        ' and list 2 with MalCena.
        ImeMalCena = TekParam.CenaNaslov2
        ImeDogCena = TekParam.CenaNaslov1
        ' The GotCena and SpeCena titles come from CenaNaslov3 and CenaNaslovSpe. These pair with
        ' the Cena3SoDanok and CenaSpeSoDanok flags used for cc and sc below.
        ImeGotCena = TekParam.CenaNaslov3
        ImeSpeCena = TekParam.CenaNaslovSpe

        ' These four are fixed on every form and not read from the configuration. bImeFont takes
        ' the same TekProm.fontTekNum family that fLatMal uses below.
        bDaliCoveckiZnaci = True
        bGoleminaFont = 9
        bImeFont = TekProm.fontTekNum
        bOffYPredCovecki = 2
        ' These defaults are overwritten from the parameters after the SifOrgEd check. They only
        ' remain in effect when the constructor exits early at that check.
        bPecIme = DaNe.Da
        bPecBarKod = DaNe.Da

        bPecDekl = DaNe.Da

        ' There are 103 rows, and the first value of each row equals its position, 0 to 102. Rows
        ' must stay in this order.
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

        ' The start rows continue the numbering after aSiteCode with 103, 104 and 105.
        aStartA = New Integer() {103, 1, 2, 4, 1, 9, 1}
        ' The three start rows share their values after the first, except that aStartA and aStartB
        ' differ in the sixth value, and aStartB and aStartC differ in the seventh.
        aStartB = New Integer() {104, 1, 2, 4, 1, 7, 1}
        aStartC = New Integer() {105, 1, 2, 4, 1, 7, 3}
        ' aStop and aTerm hold 0 in the first slot instead of a continuing position.
        aStop = New Integer() {0, 1, 2, 6, 3, 10, 1}
        aTerm = New Integer() {0, 1, 2, 0, 0, 0, 0}
        ' aShiftB and aShiftC repeat rows 100 and 99 of aSiteCode value for value. A change to one
        ' has to be made in both places.
        aShiftB = New Integer() {100, 1, 1, 3, 4, 8, 3}
        aShiftC = New Integer() {99, 1, 1, 3, 3, 7, 4}

        ' Each of these three tables holds ten patterns of seven characters, and Parity holds ten
        ' six-letter strings of O and E. Entries are matched by position across the tables.
        LeftHand_Odd = New String() {"0001101", "0011001", "0010011", "0111101", "0100011", "0110001", "0101111", "0111011", "0110111", "0001011"}
        LeftHand_Even = New String() {"0100111", "0110011", "0011011", "0100001", "0011101", "0111001", "0000101", "0010001", "0001001", "0010111"}
        Right_Hand = New String() {"1110010", "1100110", "1101100", "1000010", "1011100", "1001110", "1010000", "1000100", "1001000", "1110100"}
        ' With ten entries in every one of these four tables, any index from 0 to 9 is valid in
        ' all of them at once.
        Parity = New String() {"OOOOOO", "OOEOEE", "OOEEOE", "OOEEEO", "OEOOEE", "OEEOOE", "OEEEOO", "OEOEOE", "OEOEEO", "OEEOEO"}

        ' The printable characters from space to tilde in character-code order, so a character's
        ' position is its code minus 32. The doubled quote is a single quote character in VB.
        sKarakteri = " !""#$%&'()*+,-./0123456789:;<=>?@ABCDEFGHIJKLMNOPQRSTUVWXYZ[\]^_`abcdefghijklmnopqrstuvwxyz{|}~"

        ' Every pattern is eleven characters of 0 and 1, and the order of the entries is fixed by
        ' position.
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

        ' Every per-layout counter starts at zero for a new form.
        iBrojac = 0
        ' iBrojac and iBrojacDosegaVkupno start at zero here. The label loop below does not change
        ' them, because it counts entries with TekEtikBroj instead.
        iBrojacDosegaVkupno = 0
        iBrEtikHor = 0
        iBrEtikVert = 0
        iBrEtikHorFriz = 0
        iBrEtikVertFriz = 0
        iBrEtikHorK = 0
        iBrEtikVertK = 0
        ' The Dek grid was read into bBrEtikHorDek and bBrEtikVertdek, but its counters are named
        ' iBrEtikHorDe and iBrEtikVertDe, without the k.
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

        ' Labels per sheet are across times down, so 3 across and 8 down give 24. A zero in either
        ' count gives zero. Only these three layouts get a precomputed total here.
        bBrojacEtik = bBrEtikHor * bBrEtikVert
        bBrojacEtikFriz = bBrEtikHorFriz * bBrEtikVertFriz
        bBrojacEtikK = bBrEtikHorK * bBrEtikVertK
        ' iOdEtikBr is set to zero here and is not changed later in the constructor.
        iOdEtikBr = 0

        ' Arial Narrow is named directly. If that family is not installed, System.Drawing
        ' substitutes another font, and text widths on the label change.
        fKirGol = New System.Drawing.Font(TekProm.fontTek, 16.0F, FontStyle.Regular)
        ' fKirGol uses TekProm.fontTek at 16 points and fLatMal uses TekProm.fontTekNum at 8
        ' points. Both depend on TekProm, while the two fonts below use a family named in code.
        fLatMal = New System.Drawing.Font(TekProm.fontTekNum, 8.0F, FontStyle.Regular)
        fLatGol = New System.Drawing.Font("Arial Narrow", 42.0F, FontStyle.Bold)
        ' fLatMid is exactly half of fLatGol's 42 points, in the same family and the same bold
        ' style.
        fLatMid = New System.Drawing.Font("Arial Narrow", 21.0F, FontStyle.Bold)

        Dim dc As String, mc As String


        Dim cn As SqlClient.SqlCommand
        ' Only the procedure name is given. CommandType.StoredProcedure, set below, makes the
        ' command call it with named parameters rather than run it as SQL text.
        Dim KomSqlStr As String = "sp_lanvenex_zaliha_oe"
        Dim cc As String, mag As String, gc As String, sc As String
        Dim Sifra_OE As String
        ' @Tip_Podr receives "S" in every call. This initial value and the repeat assignment after
        ' the SifOrgEd check are the only values it is given.
        Dim pdreduvanje As String = "S"
        ' dc holds the Cena2SoDanok flag used with MalCena, and mc holds the Cena1SoDanok flag
        ' used with DogCena. Both are read once for the whole run.
        dc = TekParam.Cena2SoDanok.ToString.Trim
        mc = TekParam.Cena1SoDanok.ToString.Trim

        ' The constructor ends here with the form created and every layout value loaded, but no
        ' query run and no labels queued.
        If SifOrgEd = "" Then
            ' The test compares with "" exactly, so a code made only of spaces passes it and goes
            ' on to the integer conversion for @Sifra_OE.
            Msg.Por("VnOrgEd")
            Exit Sub
        End If

        ' A blank upper code narrows the range to the single starting code. If both codes are
        ' blank, both go to the procedure as DBNull.
        If ArtikalDo.Trim = "" Then
            ' ArtikalOd itself is never trimmed, so it goes to @Sifra_Od exactly as passed. The
            ' test for DBNull there is again an exact comparison with "".
            ArtikalDo = ArtikalOd
        End If

        ' These copies come after the SifOrgEd check. On the early exit, bKojaEtiketa, bSpecOpis
        ' and bVoForm are never assigned.
        bKojaEtiketa = sKojaEtiketa
        bPecIme = PecIme
        bPecBarKod = PecBarKod
        bPecDekl = PecDekl
        bSpecOpis = SlTxt
        ' iiiBrEtik keeps the requested copies per item. brEtik can be replaced by the stock-based
        ' count inside the loop, so the multiplier has to be read from here.
        iiiBrEtik = brEtik
        ' bVoForm must be set before the loop, because every label copy reads
        ' Me.bVoForm.SakaPrekin to decide whether to stop.
        bVoForm = VoForma

        pdreduvanje = "S"

        If KoiArtikli = KojaZaliha.NeNula Then
            Sifra_OE = "S"
        ElseIf KoiArtikli = KojaZaliha.Negativni Then
            Sifra_OE = "N"
        ElseIf KoiArtikli = KojaZaliha.Pozitivni Then
            Sifra_OE = "P"
        End If

        ' cc stays "N" for the basic price. That branch reads the row's own DanCena instead, so cc
        ' is only consulted for DogCena, MalCena, GotCena and SpeCena.
        cc = "N"
        If dKojaCena = KojaCena.DogCena Then
            ' Each flag is turned into text and trimmed, so a stored flag with surrounding spaces
            ' still compares equal to "D" in the price code.
            cc = TekParam.Cena1SoDanok.ToString.Trim
        ElseIf dKojaCena = KojaCena.MalCena Then
            cc = TekParam.Cena2SoDanok.ToString.Trim
        ElseIf dKojaCena = KojaCena.GotCena Then
            cc = TekParam.Cena3SoDanok.ToString.Trim
        ElseIf dKojaCena = KojaCena.SpeCena Then
            cc = TekParam.CenaSpeSoDanok.ToString.Trim
        End If
        ' mag and gc repeat the Cena2SoDanok and Cena1SoDanok flags for the old-price block.
        mag = TekParam.Cena2SoDanok.ToString.Trim
        gc = TekParam.Cena1SoDanok.ToString.Trim

        ' sc maps the old-price list exactly as cc maps the current one, and stays "N" for the
        ' basic price.
        sc = "N"
        If dKojaCenaSt = KojaCena.DogCena Then
            ' sc is worked out from dKojaCenaSt, which the caller may set to a different list from
            ' dKojaCena. Current and old prices can therefore come from different lists and use
            ' different VAT flags.
            sc = TekParam.Cena1SoDanok.ToString.Trim
        ElseIf dKojaCenaSt = KojaCena.MalCena Then
            sc = TekParam.Cena2SoDanok.ToString.Trim
        ElseIf dKojaCenaSt = KojaCena.GotCena Then
            sc = TekParam.Cena3SoDanok.ToString.Trim
        ElseIf dKojaCenaSt = KojaCena.SpeCena Then
            sc = TekParam.CenaSpeSoDanok.ToString.Trim
        End If


        ' The new command uses the shared modPrv.cn and does not open it. That connection has to
        ' be open already, or ExecuteReader throws an InvalidOperationException.
        cn = New SqlClient.SqlCommand

        With cn
            .Connection = modPrv.cn
            ' For a stored procedure, SqlClient passes the parameters by name. The order of the
            ' Add calls below does not matter, and a parameter left out lets the procedure use its
            ' own default.
            .CommandType = CommandType.StoredProcedure
            .CommandText = KomSqlStr
            .Parameters.Clear()
            ' SifOrgEd is known to be non-empty at this point and goes to the procedure as an
            ' integer.
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OE", CType(Konv.ObjVoInt(SifOrgEd), Integer)))
            ' A KoiArtikli value other than the three handled above leaves Sifra_OE as Nothing.
            ' VB's = treats Nothing as equal to "", so @Koi_Artikli is then sent as DBNull.
            If Sifra_OE = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Koi_Artikli", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Koi_Artikli", Sifra_OE))
            End If
            .Parameters.Add(New SqlClient.SqlParameter("@Tip_Podr", pdreduvanje))
            ' Each empty filter string goes to the procedure as DBNull, not as empty text.
            If ArtikalOd = "" Then
                ' A parameter built from a String value is typed as NVarChar, with its size taken
                ' from the string's length.
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Od", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Od", ArtikalOd))
            End If
            If ArtikalDo = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Do", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Do", ArtikalDo))
            End If
            If Komintent = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Kto", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Kto", Komintent))
            End If
            If Grupa = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Gr", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Gr", Grupa))
            End If
            If Podgrupa = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Podg", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Podg", Podgrupa))
            End If
            ' These three parameters are added only when PocnuvaSo is Da. Otherwise they are left
            ' out of the call altogether, not sent as DBNull.
            If PocnuvaSo = DaNe.Da Then
                .Parameters.Add(New SqlClient.SqlParameter("@SoPodgrupi", "D"))
                .Parameters.Add(New SqlClient.SqlParameter("@PocnuvaSo", "D"))
                ' KolkuMesta is passed as given, even when it is empty. Unlike the filters around
                ' it, it is never replaced with DBNull.
                .Parameters.Add(New SqlClient.SqlParameter("@KolkuMesta", KolkuMesta))
            End If
            If Lokacija = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Lokacija", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Lokacija", Lokacija))
            End If
        End With

        Dim rs As SqlClient.SqlDataReader
        ' The reader is forward-only and stays open for the whole loop, including one register
        ' lookup per label copy when either register option is on.
        rs = cn.ExecuteReader()
        Dim i As Integer
        ' All three start at 0 and are set and read only when BrEtikPoZaliha is Da.
        Dim Vlez, Izlez, EtikBroj As Integer
        ' The value stays -1 when no row produces a copy, and the test after the loop checks
        ' exactly that before printing.
        Dim TekEtikBroj As Integer = -1
        ' LMarg is copied to bLMarg here and is not read again in this constructor.
        bLMarg = LMarg

        ' Each row is one item. Entries are appended in the order the procedure returns its rows,
        ' so that order is also the order of KojTekstEtiketa.
        Do While rs.Read
            ' brEtik is a ByVal parameter, so reassigning it does not touch the caller's variable.
            ' With BrEtikPoZaliha off, every row uses the value passed in. With it on, every row
            ' sets brEtik before its copies are made.
            If BrEtikPoZaliha = DaNe.Da Then
                Vlez = Konv.ObjVoInt(rs.Item("Vlez"))
                Izlez = Konv.ObjVoInt(rs.Item("Izlez"))
                ' This is integer subtraction, so a row whose Izlez exceeds Vlez gives a negative
                ' balance, for example 4 - 10 = -6.
                EtikBroj = Vlez - Izlez
                ' Labels follow stock only for a balance from 1 to 31999. For example, 3 copies
                ' requested with Vlez 10 and Izlez 4 gives 3 * 6 = 18 labels. A zero, negative or
                ' larger balance uses the requested copies.
                If EtikBroj > 0 AndAlso EtikBroj < 32000 Then
                    ' With the balance capped below 32000, the Integer product stays in range
                    ' while iiiBrEtik is at most 67,110: 67,110 * 31,999 = 2,147,452,890, just
                    ' under Integer.MaxValue of 2,147,483,647.
                    brEtik = iiiBrEtik * EtikBroj
                Else
                    brEtik = iiiBrEtik
                End If
            End If
            ' A brEtik of zero or less skips the loop body, so the row adds no entries at all.
            For i = 1 To brEtik
                TekEtikBroj = TekEtikBroj + 1
                ' The array grows by one entry per label copy, not per item, so an item printed 18
                ' times has 18 entries with the same data. TekEtikBroj starts at -1, so the first
                ' entry is index 0 and the total is TekEtikBroj + 1.
                ReDim Preserve KojTekstEtiketa(TekEtikBroj)
                ' Inside this With block, the short .field form and the full
                ' Me.KojTekstEtiketa(TekEtikBroj).field form name the same entry. Both forms are
                ' used below.
                With Me.KojTekstEtiketa(TekEtikBroj)
                    ' Trimmed once here, because the same code becomes bar code text, is tested
                    ' for the "531" start and is passed to the register lookup.
                    .bSif_art = Konv.ObjVoStr(rs.Item("Sifra_Art")).Trim

                    ' TAC always uses the item code as bar code text. BIL uses Nomen and falls
                    ' back to the item code when Nomen is blank. Every other company falls back
                    ' only when SifArt_Barkod is "D", and otherwise keeps an empty bar code text.
                    If KojaFirma = "TAC" Then
                        .bSif_bar = Me.KojTekstEtiketa(TekEtikBroj).bSif_art
                    ElseIf KojaFirma = "BIL" Then
                        ' Nomen is trimmed before the blank test, so a Nomen made only of spaces
                        ' counts as blank and falls back to the item code.
                        .bSif_bar = Konv.ObjVoStr(rs.Item("Nomen")).Trim

                        If Me.KojTekstEtiketa(TekEtikBroj).bSif_bar = "" Then
                            Me.KojTekstEtiketa(TekEtikBroj).bSif_bar = Me.KojTekstEtiketa(TekEtikBroj).bSif_art
                        End If
                    Else
                        Me.KojTekstEtiketa(TekEtikBroj).bSif_bar = Konv.ObjVoStr(rs.Item("Nomen")).Trim
                        ' SifArt_Barkod was read without Trim and is compared exactly with "D", so
                        ' a stored "D " leaves the bar code text empty.
                        If Me.KojTekstEtiketa(TekEtikBroj).bSif_bar = "" AndAlso SifArt_Barkod = "D" Then
                            Me.KojTekstEtiketa(TekEtikBroj).bSif_bar = Me.KojTekstEtiketa(TekEtikBroj).bSif_art
                        End If
                    End If

                    ' The name is upper-cased before the prefix is added, so the prefix keeps its
                    ' own case.
                    .bImeart = UCase(Konv.ObjVoStr(rs.Item("ImeArt"))).Trim

                    ' AndAlso binds tighter than OrElse, so this reads as (prefix set AndAlso code
                    ' starts with "531") OrElse Prefix_MKZaSite = "D". With Prefix_MKZaSite = "D",
                    ' every name gets the prefix whatever its bar code. If Prefix_MKProiz is blank
                    ' in that case, the name is left unchanged.
                    If Me.Prefix_MKProiz.Trim <> "" AndAlso Me.KojTekstEtiketa(TekEtikBroj).bSif_bar.StartsWith("531") OrElse Me.Prefix_MKZaSite = "D" Then
                        ' The prefix test reads bSif_bar, so it depends on the company branch
                        ' above having filled it: the item code for TAC, and Nomen or its fallback
                        ' for the others.
                        Me.KojTekstEtiketa(TekEtikBroj).bImeart = Me.Prefix_MKProiz & Me.KojTekstEtiketa(TekEtikBroj).bImeart
                    End If

                    ' ImeArt2 is upper-cased and trimmed like ImeArt, but it never receives the
                    ' prefix.
                    .bImeArt2 = UCase(Konv.ObjVoStr(rs.Item("ImeArt2"))).Trim
                    ' ImaKomerc is the multiplier behind both package prices below. ImaBroevi is
                    ' stored but not used in this constructor.
                    .bImaKomerc = Konv.ObjVoDouble(rs.Item("ImaKomerc"))
                    .bImaBroevi = Konv.ObjVoDouble(rs.Item("ImaBroevi"))

                    ' ProcOsn is a percentage: 18 gives the factor 1 + 18 / 100 = 1.18 used in
                    ' every price below.
                    .bDDVProc = Konv.ObjVoDouble(rs.Item("ProcOsn"))
                    ' DeklArt and Alt_ime are trimmed but keep their case, unlike ImeArt and
                    ' ImeArt2.
                    .bDeklArt = Konv.ObjVoStr(rs.Item("DeklArt")).Trim

                    .bAltImeArt = Konv.ObjVoStr(rs.Item("Alt_ime")).Trim

                    ' With PecCeni off, this branch is skipped entirely, so price columns such as
                    ' Cena or MalCena are not read for the entry.
                    If PecCeni = DaNe.Da Then
                        If dKojaCena = KojaCena.Osnovna Then
                            ' bCena keeps the raw stored value without rounding, while the net and
                            ' gross fields below are rounded to two decimals.
                            .bCena = Konv.ObjVoDouble(rs.Item("Cena"))
                            ' DanCena is compared without Trim, so only the exact text "D" selects
                            ' the VAT-included branch.
                            If Konv.ObjVoStr(rs.Item("DanCena")) = "D" Then
                                ' DanCena "D" means the stored Cena already includes VAT, so the
                                ' net price is backed out. For example, 118.00 at 18 percent gives
                                ' 118 / 1.18 = 100.00. Otherwise the stored value is net and VAT
                                ' is added, so 100.00 becomes 118.00.
                                .bCenaBezDDV = Math.Round(Konv.ObjVoDouble(rs.Item("Cena")) / (1 + (Me.KojTekstEtiketa(TekEtikBroj).bDDVProc / 100)), 2)
                                ' Math.Round with two digits rounds a midpoint to the even cent by
                                ' default: 0.125 becomes 0.12, not 0.13.
                                .bCenaSoDDV = Math.Round(Konv.ObjVoDouble(rs.Item("Cena")), 2)
                            Else
                                .bCenaBezDDV = Math.Round(Konv.ObjVoDouble(rs.Item("Cena")), 2)
                                ' The gross price is rounded once, after the multiplication. For
                                ' example, 99.99 at 18 percent is 117.9882, stored as 117.99.
                                .bCenaSoDDV = Math.Round(Konv.ObjVoDouble(rs.Item("Cena")) * (1 + (Me.KojTekstEtiketa(TekEtikBroj).bDDVProc / 100)), 2)
                            End If

                        ElseIf dKojaCena = KojaCena.DogCena Then
                            ' For DogCena, cc holds the same Cena1SoDanok flag that mc holds. When
                            ' DogCena is the chosen list, bCenaSoDDV and bDogCena come out equal.
                            .bCena = Konv.ObjVoDouble(rs.Item("DogCena"))
                            ' For the four named lists, the VAT flag comes from cc, a single
                            ' setting per list, not from the row as with the basic price. A
                            ' ProcOsn of zero makes net and gross equal.
                            If cc = "D" Then
                                .bCenaBezDDV = Math.Round(Konv.ObjVoDouble(rs.Item("DogCena")) / (1 + (Me.KojTekstEtiketa(TekEtikBroj).bDDVProc / 100)), 2)
                                .bCenaSoDDV = Math.Round(Konv.ObjVoDouble(rs.Item("DogCena")), 2)
                            Else
                                .bCenaBezDDV = Math.Round(Konv.ObjVoDouble(rs.Item("DogCena")), 2)
                                .bCenaSoDDV = Math.Round(Konv.ObjVoDouble(rs.Item("DogCena")) * (1 + (Me.KojTekstEtiketa(TekEtikBroj).bDDVProc / 100)), 2)
                            End If
                        ElseIf dKojaCena = KojaCena.MalCena Then
                            ' For MalCena, cc holds the Cena2SoDanok flag that dc also holds, so
                            ' bCenaSoDDV and bMalCena come out equal for this list.
                            .bCena = Konv.ObjVoDouble(rs.Item("MalCena"))
                            If cc = "D" Then
                                .bCenaBezDDV = Math.Round(Konv.ObjVoDouble(rs.Item("MalCena")) / (1 + (Me.KojTekstEtiketa(TekEtikBroj).bDDVProc / 100)), 2)
                                .bCenaSoDDV = Math.Round(Konv.ObjVoDouble(rs.Item("MalCena")), 2)
                            Else
                                .bCenaBezDDV = Math.Round(Konv.ObjVoDouble(rs.Item("MalCena")), 2)
                                .bCenaSoDDV = Math.Round(Konv.ObjVoDouble(rs.Item("MalCena")) * (1 + (Me.KojTekstEtiketa(TekEtikBroj).bDDVProc / 100)), 2)
                            End If

                        ElseIf dKojaCena = KojaCena.GotCena Then
                            ' For GotCena, cc holds Cena3SoDanok, a flag that no other price field
                            ' here uses.
                            .bCena = Konv.ObjVoDouble(rs.Item("GotCena"))
                            If cc = "D" Then
                                .bCenaBezDDV = Math.Round(Konv.ObjVoDouble(rs.Item("GotCena")) / (1 + (Me.KojTekstEtiketa(TekEtikBroj).bDDVProc / 100)), 2)
                                .bCenaSoDDV = Math.Round(Konv.ObjVoDouble(rs.Item("GotCena")), 2)
                            Else
                                .bCenaBezDDV = Math.Round(Konv.ObjVoDouble(rs.Item("GotCena")), 2)
                                .bCenaSoDDV = Math.Round(Konv.ObjVoDouble(rs.Item("GotCena")) * (1 + (Me.KojTekstEtiketa(TekEtikBroj).bDDVProc / 100)), 2)
                            End If

                        ElseIf dKojaCena = KojaCena.SpeCena Then
                            ' For SpeCena, cc holds CenaSpeSoDanok, which is likewise used only
                            ' for this list and for sc.
                            .bCena = Konv.ObjVoDouble(rs.Item("SpeCena"))
                            If cc = "D" Then
                                .bCenaBezDDV = Math.Round(Konv.ObjVoDouble(rs.Item("SpeCena")) / (1 + (Me.KojTekstEtiketa(TekEtikBroj).bDDVProc / 100)), 2)
                                .bCenaSoDDV = Math.Round(Konv.ObjVoDouble(rs.Item("SpeCena")), 2)
                            Else
                                .bCenaBezDDV = Math.Round(Konv.ObjVoDouble(rs.Item("SpeCena")), 2)
                                .bCenaSoDDV = Math.Round(Konv.ObjVoDouble(rs.Item("SpeCena")) * (1 + (Me.KojTekstEtiketa(TekEtikBroj).bDDVProc / 100)), 2)
                            End If
                        End If
                        ' The package price is the rounded gross price times ImaKomerc: 118.00 * 6
                        ' = 708.00. Because it starts from an already rounded value, a cent of
                        ' rounding is multiplied by the package size.
                        .bCenaPak = System.Math.Round(Me.KojTekstEtiketa(TekEtikBroj).bCenaSoDDV * Me.KojTekstEtiketa(TekEtikBroj).bImaKomerc, 2)
                        ' dc carries the Cena2SoDanok flag, the one that cc uses for MalCena, and
                        ' mc the Cena1SoDanok flag used for DogCena. Both prices are stored here
                        ' with VAT, whichever list was chosen for bCena.
                        If dc = "D" Then
                            .bMalCena = Math.Round(Konv.ObjVoDouble(rs.Item("MalCena")), 2)
                        Else
                            ' For example, a MalCena of 100.00 with dc not "D" and a ProcOsn of 18
                            ' is stored as 118.00.
                            .bMalCena = Math.Round(Konv.ObjVoDouble(rs.Item("MalCena")) * (1 + (Me.KojTekstEtiketa(TekEtikBroj).bDDVProc / 100)), 2)
                        End If

                        If mc = "D" Then
                            ' math.round is the same Math.Round call, since VB ignores case in
                            ' identifiers.
                            .bDogCena = math.round(Konv.ObjVoDouble(rs.Item("DogCena")), 2)
                        Else
                            .bDogCena = math.round(Konv.ObjVoDouble(rs.Item("DogCena")) * (1 + (Me.KojTekstEtiketa(TekEtikBroj).bDDVProc / 100)), 2)
                        End If
                    Else
                        ' With prices off, only bCena is set to zero. The net, gross, package,
                        ' MalCena and DogCena fields are not filled for this entry.
                        .bCena = 0
                    End If

                    ' Same rules as the current price, with sc in place of cc and the bStara
                    ' fields as targets.
                    If PecStaraCena = DaNe.Da Then
                        If dKojaCenaSt = KojaCena.Osnovna Then
                            ' Like bCena, bStaraCena keeps the unrounded stored value.
                            .bStaraCena = Konv.ObjVoDouble(rs.Item("Cena"))
                            ' DanCena decides VAT for the basic old price exactly as for the
                            ' current one. When both lists are Osnovna, the old net and gross
                            ' fields match the current ones.
                            If Konv.ObjVoStr(rs.Item("DanCena")) = "D" Then
                                .bStaraCenaBezDDV = math.round(Konv.ObjVoDouble(rs.Item("Cena")) / (1 + (Me.KojTekstEtiketa(TekEtikBroj).bDDVProc / 100)), 2)
                                .bStaraCenaSoDDV = math.round(Konv.ObjVoDouble(rs.Item("Cena")), 2)
                            Else
                                .bStaraCenaBezDDV = math.round(Konv.ObjVoDouble(rs.Item("Cena")), 2)
                                .bStaraCenaSoDDV = math.round(Konv.ObjVoDouble(rs.Item("Cena")) * (1 + (Me.KojTekstEtiketa(TekEtikBroj).bDDVProc / 100)), 2)
                            End If

                        ElseIf dKojaCenaSt = KojaCena.DogCena Then
                            .bStaraCena = Konv.ObjVoDouble(rs.Item("DogCena"))
                            If sc = "D" Then
                                .bStaraCenaBezDDV = math.round(Konv.ObjVoDouble(rs.Item("DogCena")) / (1 + (Me.KojTekstEtiketa(TekEtikBroj).bDDVProc / 100)), 2)
                                .bStaraCenaSoDDV = math.round(Konv.ObjVoDouble(rs.Item("DogCena")), 2)
                            Else
                                .bStaraCenaBezDDV = math.round(Konv.ObjVoDouble(rs.Item("DogCena")), 2)
                                .bStaraCenaSoDDV = math.round(Konv.ObjVoDouble(rs.Item("DogCena")) * (1 + (Me.KojTekstEtiketa(TekEtikBroj).bDDVProc / 100)), 2)
                            End If
                        ElseIf dKojaCenaSt = KojaCena.MalCena Then
                            .bStaraCena = Konv.ObjVoDouble(rs.Item("MalCena"))
                            If sc = "D" Then
                                .bStaraCenaBezDDV = math.round(Konv.ObjVoDouble(rs.Item("MalCena")) / (1 + (Me.KojTekstEtiketa(TekEtikBroj).bDDVProc / 100)), 2)
                                .bStaraCenaSoDDV = math.round(Konv.ObjVoDouble(rs.Item("MalCena")), 2)
                            Else
                                .bStaraCenaBezDDV = math.round(Konv.ObjVoDouble(rs.Item("MalCena")), 2)
                                .bStaraCenaSoDDV = math.round(Konv.ObjVoDouble(rs.Item("MalCena")) * (1 + (Me.KojTekstEtiketa(TekEtikBroj).bDDVProc / 100)), 2)
                            End If
                        ElseIf dKojaCenaSt = KojaCena.GotCena Then
                            .bStaraCena = Konv.ObjVoDouble(rs.Item("GotCena"))
                            If sc = "D" Then
                                .bStaraCenaBezDDV = math.round(Konv.ObjVoDouble(rs.Item("GotCena")) / (1 + (Me.KojTekstEtiketa(TekEtikBroj).bDDVProc / 100)), 2)
                                .bStaraCenaSoDDV = math.round(Konv.ObjVoDouble(rs.Item("GotCena")), 2)
                            Else
                                .bStaraCenaBezDDV = math.round(Konv.ObjVoDouble(rs.Item("GotCena")), 2)
                                .bStaraCenaSoDDV = math.round(Konv.ObjVoDouble(rs.Item("GotCena")) * (1 + (Me.KojTekstEtiketa(TekEtikBroj).bDDVProc / 100)), 2)
                            End If
                        ElseIf dKojaCenaSt = KojaCena.SpeCena Then
                            .bStaraCena = Konv.ObjVoDouble(rs.Item("SpeCena"))
                            If sc = "D" Then
                                .bStaraCenaBezDDV = math.round(Konv.ObjVoDouble(rs.Item("SpeCena")) / (1 + (Me.KojTekstEtiketa(TekEtikBroj).bDDVProc / 100)), 2)
                                .bStaraCenaSoDDV = math.round(Konv.ObjVoDouble(rs.Item("SpeCena")), 2)
                            Else
                                .bStaraCenaBezDDV = math.round(Konv.ObjVoDouble(rs.Item("SpeCena")), 2)
                                .bStaraCenaSoDDV = math.round(Konv.ObjVoDouble(rs.Item("SpeCena")) * (1 + (Me.KojTekstEtiketa(TekEtikBroj).bDDVProc / 100)), 2)
                            End If
                        End If
                        ' For example, an old gross price of 59.00 with ImaKomerc 12 gives a
                        ' package price of 708.00.
                        .bStaraCenaPak = System.Math.Round(Me.KojTekstEtiketa(TekEtikBroj).bStaraCenaSoDDV * Me.KojTekstEtiketa(TekEtikBroj).bImaKomerc, 2)
                        ' mag and gc are the same flags as dc and mc, so MalCena and DogCena get
                        ' VAT treatment here exactly as above.
                        If mag = "D" Then
                            ' Because both read the same row columns with the same flags,
                            ' bStaraMalCena equals bMalCena and bStaraDogCena equals bDogCena
                            ' whenever both price options are on.
                            .bStaraMalCena = math.round(Konv.ObjVoDouble(rs.Item("MalCena")), 2)
                        Else
                            .bStaraMalCena = math.round(Konv.ObjVoDouble(rs.Item("MalCena")) * (1 + (Me.KojTekstEtiketa(TekEtikBroj).bDDVProc / 100)), 2)
                        End If
                        If gc = "D" Then
                            .bStaraDogCena = math.round(Konv.ObjVoDouble(rs.Item("DogCena")), 2)
                        Else
                            .bStaraDogCena = math.round(Konv.ObjVoDouble(rs.Item("DogCena")) * (1 + (Me.KojTekstEtiketa(TekEtikBroj).bDDVProc / 100)), 2)
                        End If
                    Else
                        ' With old prices off, only bStaraCena is set to zero. The other old-price
                        ' fields are not filled.
                        .bStaraCena = 0
                    End If

                    ' The register price replaces bCena only, and it is applied even when PecCeni
                    ' is off. bCenaSoDDV, bCenaBezDDV and bCenaPak keep the values worked out from
                    ' the stock row.
                    If CeniOdKasa = DaNe.Da Then
                        ' The register result goes through ObjVoDouble and is rounded to two
                        ' decimals. Unlike the bCena taken from the stock row, a register price is
                        ' always rounded.
                        .bCena = math.round(Konv.ObjVoDouble(DosIfc.ZemiCenaOdKasa(Me.KojTekstEtiketa(TekEtikBroj).bSif_art)), 2)
                    End If
                    ' The old price comes from the same register lookup by item code. With both
                    ' options on, bCena and bStaraCena end up equal.
                    If StariCeniOdKasa = DaNe.Da Then
                        ' This is a second register call, separate from the one above, so with
                        ' both options on each copy makes two lookups with the same code.
                        .bStaraCena = math.round(Konv.ObjVoDouble(DosIfc.ZemiCenaOdKasa(Me.KojTekstEtiketa(TekEtikBroj).bSif_art)), 2)
                    End If

                    ' Cancellation is checked once per label copy. GoTo x leaves both loops at
                    ' once, and the entries gathered so far are still printed below.
                    If Me.bVoForm.SakaPrekin = True Then
                        ' The check runs only after the entry has been completely filled, so the
                        ' last entry before cancelling is complete. Cancellation has to be
                        ' signalled on the form passed in as VoForma.
                        GoTo x
                    End If
                End With
            Next
        Loop
' TekEtikBroj here is the last filled index: 17 after a single item with 18 copies, or -1 if
' nothing was added.
x:
        ' Reached both after the last row and after cancellation, so the reader on modPrv.cn is
        ' closed before printing starts. Another command on that connection cannot run while the
        ' reader is open unless multiple active result sets are enabled.
        rs.Close()
        ' No matching rows, or every row giving zero copies, means nothing is sent to printing.
        If TekEtikBroj >= 0 Then

            ' Printing is started inside the constructor with the argument 1. It finishes before
            ' New returns, and any exception it raises reaches the caller at New.
            PecatiOpst(1)
        End If
    End Sub

End Class

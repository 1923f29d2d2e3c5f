' Loads label layout settings, builds barcode encoding tables, runs a customer query through a
' stored procedure and then prints, all from the constructor of the PecEtik form. Most settings
' come from Zemi.ZemiKonfig and are converted by Konv into text, whole numbers or singles, then
' stored in fields of the form, one block per label kind. Next come fixed tables for Code 128 and
' EAN-13 patterns, the per-layout counters and four fonts. The filters passed to New become
' parameters of sp_PregledKorisnici. Each returned row's name, address, postal code and place are
' joined into one text in KojTekstEtiketa. After the reader is closed, PecatiOpst(1) is called if
' at least one row came back.
Imports System.Data.SqlClient
Partial Public Class PecEtik
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Does all the work of the form in one pass: it loads every label layout from the
    ''' configuration, builds the barcode tables, runs the customer query with the given filters
    ''' and, if at least one customer is returned, prints. Because the filter values arrive as
    ''' strings, an empty string in any of them means that filter is passed to the procedure as
    ''' NULL.
    ''' </summary>
    Public Sub New(ByVal VoForma As EkranOpst, ByVal sKojaEtiketa As String, ByVal brEtik As Integer, ByVal OrgEd As String, ByVal GOrgEd As String, ByVal Kom As String, ByVal Aktiven As String, ByVal Podred As Podreduvanje, ByVal TipKartKor As String, ByVal KorOd As String, ByVal KorDo As String, ByVal DatZacOd As String, ByVal DatZacDo As String, ByVal KorSoProm As DaNe, ByVal DatPromOd As String, ByVal DatPromDo As String, ByVal DenOd As String, ByVal DenDo As String, ByVal MesOd As String, ByVal MesDo As String, ByVal PromOd As String, ByVal PromDo As String)
        ' The base form has to be built before any of the fields below are filled.
        MyBase.New()
        ' Trim is called straight on the value, so TekParam.KojaFirma has to be set before this
        ' form is created.
        KojaFirma = TekParam.KojaFirma.Trim
        ' These two values come from TekParam, while everything from here down to the price titles
        ' comes from Zemi.ZemiKonfig.
        SifArt_Barkod = TekParam.ZemiStr("Etik_SifArt_Barkod")
        ' Like SifArt_Barkod, this value is read with TekParam.ZemiStr rather than
        ' Zemi.ZemiKonfig, so it goes through no Konv conversion.
        PecEtikImePretLANRAVAN2 = TekParam.ZemiStr("PecEtikImePretLANRAVAN2")
        ' From here on, text settings such as names and font names go through Konv.ObjVoStr,
        ' positions and counts through TxtVoInt, and font sizes through TxtVoSingle. When adding a
        ' key, use the same converter as its neighbours of the same kind.
        sImePret = Konv.ObjVoStr(Zemi.ZemiKonfig("IMEPRET"))
        sAdresa = Konv.ObjVoStr(Zemi.ZemiKonfig("ADRESA"))
        sMesto = Konv.ObjVoStr(Zemi.ZemiKonfig("SMESTO"))

        ' Each X field in this group reads a key ending in LMarg. For example, iSifArtX reads
        ' "SifArtLMarg", while the matching Y fields below read keys ending in Y. Search the
        ' configuration by these key strings, not by field names.
        iSifArtX = Konv.TxtVoInt(Zemi.ZemiKonfig("SifArtLMarg"))
        iImeArtX = Konv.TxtVoInt(Zemi.ZemiKonfig("ImeArtLMarg"))
        iDenariX = Konv.TxtVoInt(Zemi.ZemiKonfig("DenariLMarg"))
        iPariX = Konv.TxtVoInt(Zemi.ZemiKonfig("PariLMarg"))
        iSifBarX = Konv.TxtVoInt(Zemi.ZemiKonfig("SifBarLMarg"))

        ' These Y values pair one to one with the five X values above: SifArt, ImeArt, Denari,
        ' Pari and SifBar.
        iSifArtY = Konv.TxtVoInt(Zemi.ZemiKonfig("SifArtY"))
        iImeArtY = Konv.TxtVoInt(Zemi.ZemiKonfig("ImeArtY"))
        iDenariY = Konv.TxtVoInt(Zemi.ZemiKonfig("DenariY"))
        iPariY = Konv.TxtVoInt(Zemi.ZemiKonfig("PariY"))
        iSifBarY = Konv.TxtVoInt(Zemi.ZemiKonfig("SifBarY"))
        ' iTMarg is the only top margin read for this plain layout. Other layouts read their own,
        ' under keys such as TMargDek, TopMargK, TopMargD or TMarg128B.
        iTMarg = Konv.TxtVoInt(Zemi.ZemiKonfig("TMarg"))
        ' The bar height is read as an integer, but the element width goes through TxtVoSingle, so
        ' it can hold a fraction.
        bVisinaLenta = Konv.TxtVoInt(Zemi.ZemiKonfig("VisinaBar"))
        bSirinaElem = Konv.TxtVoSingle(Zemi.ZemiKonfig("SirinaBar"))
        ' Font settings come in pairs: a name read as text, then a size read with TxtVoSingle.
        ' sGKirMal reads "GKirMal" with TxtVoSingle, the converter used for every G size key, even
        ' though its name starts with s.
        sFKirMal = Konv.ObjVoStr(Zemi.ZemiKonfig("FKirMal"))
        sGKirMal = Konv.TxtVoSingle(Zemi.ZemiKonfig("GKirMal"))
        ' The same name-then-size pattern holds for FontDenGol with GFontDenGol and for
        ' FontPariGol with GFontPariGol. The G key holds the size for the font named just before
        ' it.
        FontDenGol = Konv.ObjVoStr(Zemi.ZemiKonfig("FontDenGol"))
        GFontDenGol = Konv.TxtVoSingle(Zemi.ZemiKonfig("GFontDenGol"))
        FontPariGol = Konv.ObjVoStr(Zemi.ZemiKonfig("FontPariGol"))
        GFontPariGol = Konv.TxtVoSingle(Zemi.ZemiKonfig("GFontPariGol"))
        ' This is the only value stored exactly as ZemiKonfig returns it, with no Konv conversion,
        ' so its type is whatever that call gives.
        Stampac = Zemi.ZemiKonfig("Stampac")
        ' FontDekl and GFontDekl give the declaration font for the plain layout. The DeklLMarg and
        ' DeklY keys a few lines down give its position, again with LMarg for X.
        FontDekl = Konv.ObjVoStr(Zemi.ZemiKonfig("FontDekl"))
        GFontDekl = Konv.TxtVoSingle(Zemi.ZemiKonfig("GFontDekl"))
        ' Settings whose keys start with Pec, such as PecDekl and PecEAN13, are kept as strings
        ' from ObjVoStr. They are separate from the DaNe values such as bPecDekl that are fixed
        ' further down.
        PecDekl = Konv.ObjVoStr(Zemi.ZemiKonfig("PecDekl"))
        iDeklLMarg = Konv.TxtVoInt(Zemi.ZemiKonfig("DeklLMarg"))
        iDeklY = Konv.TxtVoInt(Zemi.ZemiKonfig("DeklY"))
        PecEAN13 = Konv.ObjVoStr(Zemi.ZemiKonfig("PecEAN13"))
        PecAltImeArt = Konv.ObjVoStr(Zemi.ZemiKonfig("PecAltImeArt"))
        ' ImeVal reads the key "EtikImeVal", while EtikPecPari and EtikVtoraCena keep their key
        ' names unchanged. All three are stored as text.
        ImeVal = Konv.ObjVoStr(Zemi.ZemiKonfig("EtikImeVal"))
        EtikPecPari = Konv.ObjVoStr(Zemi.ZemiKonfig("EtikPecPari"))
        EtikVtoraCena = Konv.ObjVoStr(Zemi.ZemiKonfig("EtikVtoraCena"))
        ' The second price position comes from keys named VtoraCenaLMarg and VtoraCenaY, and its
        ' font from FontVtoraCena with GFontVtoraCena.
        iVtoraCenaX = Konv.TxtVoInt(Zemi.ZemiKonfig("VtoraCenaLMarg"))
        iVtoraCenaY = Konv.TxtVoInt(Zemi.ZemiKonfig("VtoraCenaY"))
        FontVtoraCena = Konv.ObjVoStr(Zemi.ZemiKonfig("FontVtoraCena"))
        GFontVtoraCena = Konv.TxtVoSingle(Zemi.ZemiKonfig("GFontVtoraCena"))
        ' EtikDenSir goes through TxtVoSingle, so unlike the TxtVoInt positions around it, it can
        ' hold a fraction.
        EtikDenSir = Konv.TxtVoSingle(Zemi.ZemiKonfig("EtikDenSir"))
        ' The fields ending in 2 form a second set of positions and fonts. Their keys follow the
        ' same naming with 2 appended: iSifArtX2 reads "SifArtLMarg2" and iSifArtY2 reads
        ' "SifArtY2".
        iSifArtX2 = Konv.TxtVoInt(Zemi.ZemiKonfig("SifArtLMarg2"))
        iImeArtX2 = Konv.TxtVoInt(Zemi.ZemiKonfig("ImeArtLMarg2"))
        iDenariX2 = Konv.TxtVoInt(Zemi.ZemiKonfig("DenariLMarg2"))
        iPariX2 = Konv.TxtVoInt(Zemi.ZemiKonfig("PariLMarg2"))
        iSifBarX2 = Konv.TxtVoInt(Zemi.ZemiKonfig("SifBarLMarg2"))
        ' The 2 set has its own declaration position, iDeklX2 and iDeklY2, read from "DeklLMarg2"
        ' and "DeklY2". Its own declaration font and PecDekl2 text follow below.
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
        ' Rect2 goes through ObjVoStr, so it is held as text. The RectIme values of the 128B,
        ' LANRAVAN, Kor and G layouts are instead read as whole numbers with TxtVoInt.
        Rect2 = Konv.ObjVoStr(Zemi.ZemiKonfig("Rect2"))
        ' The free-text position of the 2 set reads "SlobTekstLMarg2" for X, keeping the LMarg
        ' pattern, and "SlobTekstY2" for Y.
        iSlobTekstX2 = Konv.TxtVoInt(Zemi.ZemiKonfig("SlobTekstLMarg2"))
        iSlobTekstY2 = Konv.TxtVoInt(Zemi.ZemiKonfig("SlobTekstY2"))

        ' Each label kind has its own block of across count, down count, and horizontal and
        ' vertical offset. The key suffix picks the kind: none, 2, Friz, K, Dek, 128B, D, A, BA,
        ' B, S, LANRAVAN, LANRAVAN2, Kor, F, G. A block only affects the kind it belongs to.
        bBrEtikHor = Konv.TxtVoInt(Zemi.ZemiKonfig("BrEtikHor"))
        ' The plain layout's keys carry no suffix. BrEtikHor and BrEtikVert are the two counts
        ' later multiplied into bBrojacEtik.
        bBrEtikVert = Konv.TxtVoInt(Zemi.ZemiKonfig("BrEtikVert"))
        bEtikHorOff = Konv.TxtVoInt(Zemi.ZemiKonfig("EtikHorOff"))
        bEtikVertOff = Konv.TxtVoInt(Zemi.ZemiKonfig("EtikVertOff"))

        ' The 2 layout's four values go into fields ending in 2. A layout's counts and offsets
        ' come only from keys carrying its own suffix.
        bBrEtikHor2 = Konv.TxtVoInt(Zemi.ZemiKonfig("BrEtikHor2"))
        bBrEtikVert2 = Konv.TxtVoInt(Zemi.ZemiKonfig("BrEtikVert2"))
        bEtikHorOff2 = Konv.TxtVoInt(Zemi.ZemiKonfig("EtikHorOff2"))
        bEtikVertOff2 = Konv.TxtVoInt(Zemi.ZemiKonfig("EtikVertOff2"))

        ' The Friz counts feed bBrojacEtikFriz further down, so a 0 in either key makes that total
        ' 0.
        bBrEtikHorFriz = Konv.TxtVoInt(Zemi.ZemiKonfig("BrEtikHorFriz"))
        bBrEtikVertFriz = Konv.TxtVoInt(Zemi.ZemiKonfig("BrEtikVertFriz"))
        bEtikHorOffFriz = Konv.TxtVoInt(Zemi.ZemiKonfig("EtikHorOffFriz"))
        bEtikVertOffFriz = Konv.TxtVoInt(Zemi.ZemiKonfig("EtikVertOffFriz"))

        ' The firm name and barcode position keys, ImeFirmaX, ImeFirmaY, BarKodX and BarKodY,
        ' carry no layout suffix. They use X and Y rather than LMarg.
        iImeFirmaX = Konv.TxtVoInt(Zemi.ZemiKonfig("ImeFirmaX"))
        iImeFirmaY = Konv.TxtVoInt(Zemi.ZemiKonfig("ImeFirmaY"))
        ' The firm name font takes its size from a key starting with GolFont rather than G. The K
        ' customer name font below, GolFontImeKom, does the same.
        FontImeFirma = Konv.ObjVoStr(Zemi.ZemiKonfig("FontImeFirma"))
        GolFontImeFirma = Konv.TxtVoSingle(Zemi.ZemiKonfig("GolFontImeFirma"))
        iBarKodX = Konv.TxtVoInt(Zemi.ZemiKonfig("BarKodX"))
        iBarKodY = Konv.TxtVoInt(Zemi.ZemiKonfig("BarKodY"))

        ' The K counts feed bBrojacEtikK further down.
        bBrEtikHorK = Konv.TxtVoInt(Zemi.ZemiKonfig("BrEtikHorK"))
        bBrEtikVertK = Konv.TxtVoInt(Zemi.ZemiKonfig("BrEtikVertK"))
        bEtikHorOffK = Konv.TxtVoInt(Zemi.ZemiKonfig("EtikHorOffK"))
        bEtikVertOffK = Konv.TxtVoInt(Zemi.ZemiKonfig("EtikVertOffK"))

        ' The K layout places the Kom code and name. Their X values read "SifKomLMarg" and
        ' "ImeKomLMarg", while their Y values read "SifKomY" and "ImeKomY".
        iSifKomX = Konv.TxtVoInt(Zemi.ZemiKonfig("SifKomLMarg"))
        iImeKomX = Konv.TxtVoInt(Zemi.ZemiKonfig("ImeKomLMarg"))
        iSifKomY = Konv.TxtVoInt(Zemi.ZemiKonfig("SifKomY"))
        iImeKomY = Konv.TxtVoInt(Zemi.ZemiKonfig("ImeKomY"))
        ' iSirImeKom and iVisImeKom are whole numbers from TxtVoInt, read from "SirImeKom" and
        ' "VisImeKom".
        iSirImeKom = Konv.TxtVoInt(Zemi.ZemiKonfig("SirImeKom"))
        iVisImeKom = Konv.TxtVoInt(Zemi.ZemiKonfig("VisImeKom"))
        FontImeKom = Konv.ObjVoStr(Zemi.ZemiKonfig("FontImeKom"))
        GolFontImeKom = Konv.TxtVoSingle(Zemi.ZemiKonfig("GolFontImeKom"))
        ' TopMargK and SifKomBrojK have no i or b prefix on their field names. SifKomBrojK is text
        ' from ObjVoStr.
        TopMargK = Konv.TxtVoInt(Zemi.ZemiKonfig("TopMargK"))
        SifKomBrojK = Konv.ObjVoStr(Zemi.ZemiKonfig("SifKomBrojK"))

        ' Besides counts and offsets, the Dek block reads its own font and size, TMargDek and
        ' LMargDek, five heading texts whose keys start with Nsl, and two Pec text values.
        bBrEtikHorDek = Konv.TxtVoInt(Zemi.ZemiKonfig("BrEtikHorDek"))
        ' The field is spelled bBrEtikVertdek, but the key it reads is "BrEtikVertDek". When
        ' searching the configuration, go by the key string, not the field name.
        bBrEtikVertdek = Konv.TxtVoInt(Zemi.ZemiKonfig("BrEtikVertDek"))
        bEtikHorOffDek = Konv.TxtVoInt(Zemi.ZemiKonfig("EtikHorOffDek"))
        bEtikVertOffDek = Konv.TxtVoInt(Zemi.ZemiKonfig("EtikVertOffDek"))
        FontDek = Konv.ObjVoStr(Zemi.ZemiKonfig("FontDek"))
        GFontDek = Konv.TxtVoSingle(Zemi.ZemiKonfig("GFontDek"))
        TMargDek = Konv.TxtVoInt(Zemi.ZemiKonfig("TMargDek"))
        LMargDek = Konv.TxtVoInt(Zemi.ZemiKonfig("LMargDek"))
        NslProizvod = Konv.ObjVoStr(Zemi.ZemiKonfig("NslProizvod"))
        NslModel = Konv.ObjVoStr(Zemi.ZemiKonfig("NslModel"))
        NslProizvoditel = Konv.ObjVoStr(Zemi.ZemiKonfig("NslProizvoditel"))
        NslUvoznik = Konv.ObjVoStr(Zemi.ZemiKonfig("NslUvoznik"))
        NslStandard = Konv.ObjVoStr(Zemi.ZemiKonfig("NslStandard"))
        ' PecBarKodDek and PecRamkaDekl are text, like the other Pec values.
        PecBarKodDek = Konv.ObjVoStr(Zemi.ZemiKonfig("PecBarKodDek"))
        PecRamkaDekl = Konv.ObjVoStr(Zemi.ZemiKonfig("PecRamkaDekl"))

        ' The 128B block reads counts, offsets, a name rectangle, margins, bar values and three
        ' fonts, and only then its element positions.
        bBrEtikHor128B = Konv.TxtVoInt(Zemi.ZemiKonfig("BrEtikHor128B"))
        bBrEtikVert128B = Konv.TxtVoInt(Zemi.ZemiKonfig("BrEtikVert128B"))
        bEtikHorOff128B = Konv.TxtVoInt(Zemi.ZemiKonfig("EtikHorOff128B"))
        bEtikVertOff128B = Konv.TxtVoInt(Zemi.ZemiKonfig("EtikVertOff128B"))
        ' The rectangle values use TxtVoInt. Only the position keys after the fonts switch to
        ' ObjVoInt.
        bRectImeSir128B = Konv.TxtVoInt(Zemi.ZemiKonfig("RectImeSir128B"))
        bRectImeVis128B = Konv.TxtVoInt(Zemi.ZemiKonfig("RectImeVis128B"))
        iTMarg128B = Konv.TxtVoInt(Zemi.ZemiKonfig("TMarg128B"))
        iLMarg128B = Konv.TxtVoInt(Zemi.ZemiKonfig("LMarg128B"))
        ' Despite the i prefix, iVisBar128B and iSirBar128B go through TxtVoSingle, so like
        ' bSirinaElem they can hold fractions.
        iVisBar128B = Konv.TxtVoSingle(Zemi.ZemiKonfig("VisinaBar128B"))
        iSirBar128B = Konv.TxtVoSingle(Zemi.ZemiKonfig("SirinaBar128B"))
        ' The 128B layout has separate fonts for the name, the alternative name and the price,
        ' each paired with its own G size key.
        FontImeArt128B = Konv.ObjVoStr(Zemi.ZemiKonfig("FontImeArt128B"))
        GFontImeArt128B = Konv.TxtVoSingle(Zemi.ZemiKonfig("GFontImeArt128B"))
        FontImeAlt128B = Konv.ObjVoStr(Zemi.ZemiKonfig("FontImeAlt128B"))
        GFontImeAlt128B = Konv.TxtVoSingle(Zemi.ZemiKonfig("GFontImeAlt128B"))
        FontCena128B = Konv.ObjVoStr(Zemi.ZemiKonfig("FontCena128B"))
        GFontCena128B = Konv.TxtVoSingle(Zemi.ZemiKonfig("GFontCena128B"))

        ' This block and the LANRAVAN, LANRAVAN2 and Kor position blocks convert with ObjVoInt, while most
        ' other positions use TxtVoInt. Keep whichever converter a block already uses when adding
        ' a key to it.
        iImeArt128BX = Konv.ObjVoInt(Zemi.ZemiKonfig("ImeArt128BX"))
        iImeArt128BY = Konv.ObjVoInt(Zemi.ZemiKonfig("ImeArt128BY"))
        ' The alternative name position, iImeAlt128BX and iImeAlt128BY, goes with FontImeAlt128B
        ' above.
        iImeAlt128BX = Konv.ObjVoInt(Zemi.ZemiKonfig("ImeAlt128BX"))
        iImeAlt128BY = Konv.ObjVoInt(Zemi.ZemiKonfig("ImeAlt128BY"))
        iCena128BX = Konv.ObjVoInt(Zemi.ZemiKonfig("Cena128BX"))
        iCena128BY = Konv.ObjVoInt(Zemi.ZemiKonfig("Cena128BY"))
        iBarKod128BX = Konv.ObjVoInt(Zemi.ZemiKonfig("BarKod128BX"))
        ' The field uses a capital O (iBarKOd128BY), but the key it reads is "BarKod128BY".
        iBarKOd128BY = Konv.ObjVoInt(Zemi.ZemiKonfig("BarKod128BY"))

        ' The D block starts with counts, offsets and TopMargD, followed by its row values.
        bBrEtikHorD = Konv.TxtVoInt(Zemi.ZemiKonfig("BrEtikHorD"))
        bBrEtikVertD = Konv.TxtVoInt(Zemi.ZemiKonfig("BrEtikVertD"))
        bEtikHorOffD = Konv.TxtVoInt(Zemi.ZemiKonfig("EtikHorOffD"))
        bEtikVertOffD = Konv.TxtVoInt(Zemi.ZemiKonfig("EtikVertOffD"))
        TopMargD = Konv.TxtVoInt(Zemi.ZemiKonfig("TopMargD"))
        ' The D layout reads eight V/S pairs, R0 through R7. The A layout (AR0 to AR7) has the
        ' same shape, while the S layout only reads S1 through S7.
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
        ' The D layout's font keys carry no D: "FImeArt", "FNaslov" and the three FCena keys. The
        ' A layout uses the same names with an A in front, such as "AFImeArt".
        FImeArt = Konv.ObjVoStr(Zemi.ZemiKonfig("FImeArt"))
        GFImeArt = Konv.TxtVoSingle(Zemi.ZemiKonfig("GFImeArt"))
        FNaslov = Konv.ObjVoStr(Zemi.ZemiKonfig("FNaslov"))
        GFNaslov = Konv.TxtVoSingle(Zemi.ZemiKonfig("GFNaslov"))
        ' The three price fonts, G, S and M, each have their own size key: GFCenaG, GFCenaS and
        ' GFCenaM.
        FCenaG = Konv.ObjVoStr(Zemi.ZemiKonfig("FCenaG"))
        GFCenaG = Konv.TxtVoSingle(Zemi.ZemiKonfig("GFCenaG"))
        FCenaS = Konv.ObjVoStr(Zemi.ZemiKonfig("FCenaS"))
        GFCenaS = Konv.TxtVoSingle(Zemi.ZemiKonfig("GFCenaS"))
        FCenaM = Konv.ObjVoStr(Zemi.ZemiKonfig("FCenaM"))
        GFCenaM = Konv.TxtVoSingle(Zemi.ZemiKonfig("GFCenaM"))

        ' D positions come in groups prefixed N and D, such as NCenaBez and DCenaBez, and all are
        ' whole numbers from TxtVoInt. The D group has ImeArt, ParcPak and SifBar with no N
        ' partner, while NKarton has no D partner.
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

        ' Each layout names its orientation key differently: APaperOrient, BAPaperOrient,
        ' SPaperOrient, POrientB and OrientF. All are read as text with ObjVoStr.
        APaperOrient = Konv.ObjVoStr(Zemi.ZemiKonfig("APaperOrient"))
        ' The A layout reads its margins under ATopMarg and ALeftMarg, separately from its count
        ' and offset keys below.
        ATopMarg = Konv.TxtVoInt(Zemi.ZemiKonfig("ATopMarg"))
        ALeftMarg = Konv.TxtVoInt(Zemi.ZemiKonfig("ALeftMarg"))

        ' The A counts and offsets come after the A margins. The order has no effect, since each
        ' line sets a separate field.
        bBrEtikHorA = Konv.TxtVoInt(Zemi.ZemiKonfig("BrEtikHorA"))
        bBrEtikVertA = Konv.TxtVoInt(Zemi.ZemiKonfig("BrEtikVertA"))
        bEtikHorOffA = Konv.TxtVoInt(Zemi.ZemiKonfig("EtikHorOffA"))
        bEtikVertOffA = Konv.TxtVoInt(Zemi.ZemiKonfig("EtikVertOffA"))

        ' AVisinaBar and ASirinaBar use TxtVoInt. Unlike bSirinaElem or the 128B bar values, they
        ' hold whole numbers only.
        AVisinaBar = Konv.TxtVoInt(Zemi.ZemiKonfig("AVisinaBar"))
        ASirinaBar = Konv.TxtVoInt(Zemi.ZemiKonfig("ASirinaBar"))
        ' The A row fields start with a lowercase a, while their keys start with AR; for example,
        ' aR0V reads "AR0V". They stay apart from bR0V because the first letter differs, not
        ' merely its case.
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
        ' The A fonts mirror the D fonts, with an A prefix on both the name keys and the size
        ' keys.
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

        ' The A positions copy the D position list key for key with A in front, from ADImeArtX
        ' through ADDDVY.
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

        ' The BA layout reads one row pair, RBAV and RBAS, rather than the eight R pairs used by D
        ' and A.
        BAPaperOrient = Konv.ObjVoStr(Zemi.ZemiKonfig("BAPaperOrient"))
        RBAV = Konv.TxtVoInt(Zemi.ZemiKonfig("RBAV"))
        RBAS = Konv.TxtVoInt(Zemi.ZemiKonfig("RBAS"))
        bBrEtikHorBA = Konv.TxtVoInt(Zemi.ZemiKonfig("BrEtikHorBA"))
        bBrEtikVertBA = Konv.TxtVoInt(Zemi.ZemiKonfig("BrEtikVertBA"))
        bEtikHorOffBA = Konv.TxtVoInt(Zemi.ZemiKonfig("EtikHorOffBA"))
        bEtikVertOffBA = Konv.TxtVoInt(Zemi.ZemiKonfig("EtikVertOffBA"))
        ' TopMargBA is the only margin BA reads.
        TopMargBA = Konv.TxtVoInt(Zemi.ZemiKonfig("TopMargBA"))

        ' The BA fonts cover the name, the price and the article code, each with its G size.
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
        ' The BA bar values are whole numbers from TxtVoInt.
        BAVisinaBar = Konv.TxtVoInt(Zemi.ZemiKonfig("BAVisinaBar"))
        BASirinaBar = Konv.TxtVoInt(Zemi.ZemiKonfig("BASirinaBar"))
        ' BAV and BAS are a second pair, read separately from RBAV and RBAS.
        BAV = Konv.TxtVoInt(Zemi.ZemiKonfig("BAV"))
        BAS = Konv.TxtVoInt(Zemi.ZemiKonfig("BAS"))

        ' The B block reads counts, offsets, TopMargB and POrientB. It then reads each printed
        ' item as an X, a Y, a font name, a G size and an SF value.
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
        ' Every SF key, such as SFImeArtB, is read with ObjVoStr, so it is kept as text, not as a
        ' number.
        SFImeArtB = Konv.ObjVoStr(Zemi.ZemiKonfig("SFImeArtB"))
        PaketBX = Konv.TxtVoInt(Zemi.ZemiKonfig("PaketBX"))
        PaketBY = Konv.TxtVoInt(Zemi.ZemiKonfig("PaketBY"))
        FPaketB = Konv.ObjVoStr(Zemi.ZemiKonfig("FPaketB"))
        GFPaketB = Konv.TxtVoSingle(Zemi.ZemiKonfig("GFPaketB"))
        SFPaketB = Konv.ObjVoStr(Zemi.ZemiKonfig("SFPaketB"))
        ' CenaPakB, CenaParB and CenaEdB follow the same five-key pattern as ImeArtB and PaketB.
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

        ' The B free text uses keys starting with SlTxt, not SlobTekst as in the 2 and G layouts.
        SlTxtBX = Konv.TxtVoInt(Zemi.ZemiKonfig("SlTxtBX"))
        SlTxtBY = Konv.TxtVoInt(Zemi.ZemiKonfig("SlTxtBY"))
        FSlTxtB = Konv.ObjVoStr(Zemi.ZemiKonfig("FSlTxtB"))
        GFSlTxtB = Konv.TxtVoSingle(Zemi.ZemiKonfig("GFSlTxtB"))
        SFSlTxtB = Konv.ObjVoStr(Zemi.ZemiKonfig("SFSlTxtB"))
        ' SirCenaB and VisCenaB are whole numbers. They are followed by the font name, size and SF
        ' value for the NslCenaB heading.
        SirCenaB = Konv.TxtVoInt(Zemi.ZemiKonfig("SirCenaB"))
        VisCenaB = Konv.TxtVoInt(Zemi.ZemiKonfig("VisCenaB"))
        FNslCenaB = Konv.ObjVoStr(Zemi.ZemiKonfig("FNslCenaB"))
        GFNslCenaB = Konv.TxtVoSingle(Zemi.ZemiKonfig("GFNslCenaB"))
        SFNslCenaB = Konv.ObjVoStr(Zemi.ZemiKonfig("SFNslCenaB"))

        ' The S layout reads orientation, margins and bar values before its counts and offsets.
        ' Its bar values are whole numbers.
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

        ' The S fonts cover the article code, the name, the headings and the second price, each
        ' with its G size.
        FSifArtS = Konv.ObjVoStr(Zemi.ZemiKonfig("FSifArtS"))
        GFSifArtS = Konv.TxtVoSingle(Zemi.ZemiKonfig("GFSifArtS"))
        FImeArtS = Konv.ObjVoStr(Zemi.ZemiKonfig("FImeArtS"))
        GFImeArtS = Konv.TxtVoSingle(Zemi.ZemiKonfig("GFImeArtS"))
        FNslS = Konv.ObjVoStr(Zemi.ZemiKonfig("FNslS"))
        GFNslS = Konv.TxtVoSingle(Zemi.ZemiKonfig("GFNslS"))
        FCena2S = Konv.ObjVoStr(Zemi.ZemiKonfig("FCena2S"))
        GFCena2S = Konv.TxtVoSingle(Zemi.ZemiKonfig("GFCena2S"))

        ' The S positions for code, name and barcode each read an X key and a Y key.
        SSifArtX = Konv.TxtVoInt(Zemi.ZemiKonfig("SSifArtX"))
        SSifArtY = Konv.TxtVoInt(Zemi.ZemiKonfig("SSifArtY"))
        SImeArtX = Konv.TxtVoInt(Zemi.ZemiKonfig("SImeArtX"))
        SImeArtY = Konv.TxtVoInt(Zemi.ZemiKonfig("SImeArtY"))
        SSifBarX = Konv.TxtVoInt(Zemi.ZemiKonfig("SSifBarX"))
        SSifBarY = Konv.TxtVoInt(Zemi.ZemiKonfig("SSifBarY"))

        ' Each price, DDV and Parc item has a value position and a separate position for its
        ' heading, whose key contains Nsl. For example, SCena1X sits beside SCena1NslX.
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

        ' The LANRAVAN block reads counts, offsets, margins, bar values, a name rectangle and two
        ' fonts, then the element positions.
        bBrEtikHorLANRAVAN = Konv.TxtVoInt(Zemi.ZemiKonfig("BrEtikHorLANRAVAN"))
        bBrEtikVertLANRAVAN = Konv.TxtVoInt(Zemi.ZemiKonfig("BrEtikVertLANRAVAN"))
        bEtikHorOffLANRAVAN = Konv.TxtVoInt(Zemi.ZemiKonfig("EtikHorOffLANRAVAN"))
        bEtikVertOffLANRAVAN = Konv.TxtVoInt(Zemi.ZemiKonfig("EtikVertOffLANRAVAN"))
        iTMargLANRAVAN = Konv.TxtVoInt(Zemi.ZemiKonfig("TMargLANRAVAN"))
        iLMargLANRAVAN = Konv.TxtVoInt(Zemi.ZemiKonfig("LMargLANRAVAN"))
        ' iVisBarLANRAVAN and iSirBarLANRAVAN read "VisinaBarLANRAVAN" and "SirinaBarLANRAVAN"
        ' with TxtVoSingle, so the keys spell out more than the field names do.
        iVisBarLANRAVAN = Konv.TxtVoSingle(Zemi.ZemiKonfig("VisinaBarLANRAVAN"))
        iSirBarLANRAVAN = Konv.TxtVoSingle(Zemi.ZemiKonfig("SirinaBarLANRAVAN"))
        bRectImeSirLANRAVAN = Konv.TxtVoInt(Zemi.ZemiKonfig("RectImeSirLANRAVAN"))
        bRectImeVisLANRAVAN = Konv.TxtVoInt(Zemi.ZemiKonfig("RectImeVisLANRAVAN"))
        FontImeArtLANRAVAN = Konv.ObjVoStr(Zemi.ZemiKonfig("FontImeArtLANRAVAN"))
        GFontImeArtLANRAVAN = Konv.TxtVoSingle(Zemi.ZemiKonfig("GFontImeArtLANRAVAN"))
        FontKolicLANRAVAN = Konv.ObjVoStr(Zemi.ZemiKonfig("FontKolicLANRAVAN"))
        GFontKolicLANRAVAN = Konv.TxtVoSingle(Zemi.ZemiKonfig("GFontKolicLANRAVAN"))
        ' The LANRAVAN element positions read keys containing MIK instead of LANRAVAN, such as
        ' "ImeArtMIKX". Search for MIK to find them in the configuration.
        iImeArtMIKX = Konv.ObjVoInt(Zemi.ZemiKonfig("ImeArtMIKX"))
        iImeArtMIKY = Konv.ObjVoInt(Zemi.ZemiKonfig("ImeArtMIKY"))
        iKolicMIKX = Konv.ObjVoInt(Zemi.ZemiKonfig("KolicMIKX"))
        iKolicMIKY = Konv.ObjVoInt(Zemi.ZemiKonfig("KolicMIKY"))
        iBarKodMIKX = Konv.ObjVoInt(Zemi.ZemiKonfig("BarKodMIKX"))
        ' Visual Basic identifiers ignore case, so iBarKOdMIKY names the same field as iBarKodMIKY
        ' would. The same holds for iBarKOd128BY and bBrEtikVertdek above.
        iBarKOdMIKY = Konv.ObjVoInt(Zemi.ZemiKonfig("BarKodMIKY"))
        iLotBrMIKX = Konv.ObjVoInt(Zemi.ZemiKonfig("LotBrMIKX"))
        iLotBrMIKY = Konv.ObjVoInt(Zemi.ZemiKonfig("LotBrMIKY"))
        iRokMIKX = Konv.ObjVoInt(Zemi.ZemiKonfig("RokMIKX"))
        iRokMIKY = Konv.ObjVoInt(Zemi.ZemiKonfig("RokMIKY"))
        iDeklArtMIKX = Konv.ObjVoInt(Zemi.ZemiKonfig("DeklArtMIKX"))
        iDeklArtMIKY = Konv.ObjVoInt(Zemi.ZemiKonfig("DeklArtMIKY"))

        ' LANRAVAN2 repeats the LANRAVAN keys with a 2 at the end, including the MIK positions
        ' such as "ImeArtMIKX2".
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
        ' NomMIK positions are read only for LANRAVAN2; no such key is read for LANRAVAN.
        iNomMIKX2 = Konv.ObjVoInt(Zemi.ZemiKonfig("NomMIKX2"))
        iNomMIKY2 = Konv.ObjVoInt(Zemi.ZemiKonfig("NomMIKY2"))

        ' PecNomLANRAVAN2 and PecEAN13LANRAVAN2 are text values belonging to this layout alone.
        PecNomLANRAVAN2 = Konv.ObjVoStr(Zemi.ZemiKonfig("PecNomLANRAVAN2"))
        PecEAN13LANRAVAN2 = Konv.ObjVoStr(Zemi.ZemiKonfig("PecEAN13LANRAVAN2"))
        ' The ImePret font, rectangle and position, and the logo position, are read only for
        ' LANRAVAN2. PecEtikImePretLANRAVAN2, taken from TekParam at the top, sits alongside them.
        FontImePretLANRAVAN2 = Konv.ObjVoStr(Zemi.ZemiKonfig("FontImePretLANRAVAN2"))
        GFontImePretLANRAVAN2 = Konv.TxtVoSingle(Zemi.ZemiKonfig("GFontImePretLANRAVAN2"))
        bRectImePretSirLANRAVAN2 = Konv.TxtVoInt(Zemi.ZemiKonfig("RectImePretSirLANRAVAN2"))
        bRectImePretVisLANRAVAN2 = Konv.TxtVoInt(Zemi.ZemiKonfig("RectImePretVisLANRAVAN2"))
        iImePretMIKX2 = Konv.ObjVoInt(Zemi.ZemiKonfig("ImePretMIKX2"))
        iImePretMIKY2 = Konv.ObjVoInt(Zemi.ZemiKonfig("ImePretMIKY2"))
        iLogoMIKX2 = Konv.ObjVoInt(Zemi.ZemiKonfig("LogoMIKX2"))
        iLogoMIKY2 = Konv.ObjVoInt(Zemi.ZemiKonfig("LogoMIKY2"))

        ' The free-text counts are set to 0 here rather than read from the configuration.
        slobBrEtikHor = 0
        slobBrEtikVert = 0
        ' The Kor counts and offsets use keys ending in Kor.
        bBrEtikHorKor = Konv.TxtVoInt(Zemi.ZemiKonfig("BrEtikHorKor"))
        bBrEtikVertKor = Konv.TxtVoInt(Zemi.ZemiKonfig("BrEtikVertKor"))
        bEtikHorOffKor = Konv.TxtVoInt(Zemi.ZemiKonfig("EtikHorOffKor"))
        bEtikVertOffKor = Konv.TxtVoInt(Zemi.ZemiKonfig("EtikVertOffKor"))

        ' The Kor layout reads its margins, a name rectangle and one font. It then reads two
        ' positions with ObjVoInt, from keys KorX, KorY, RbrKorX and RbrKorY.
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

        ' The F counts and offsets are read here, but this constructor computes no per-sheet
        ' product for F and resets no F counter.
        bBrEtikHorF = Konv.TxtVoInt(Zemi.ZemiKonfig("BrEtikHorF"))
        bBrEtikVertF = Konv.TxtVoInt(Zemi.ZemiKonfig("BrEtikVertF"))
        bEtikHorOffF = Konv.TxtVoInt(Zemi.ZemiKonfig("EtikHorOffF"))
        bEtikVertOffF = Konv.TxtVoInt(Zemi.ZemiKonfig("EtikVertOffF"))

        ' The F position fields put F after X or Y, as in iSifArtXF, while the keys put it at the
        ' end, as in "SifArtLMargF" and "SifArtYF".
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
        ' The F name and price fonts each pair a name with a G size.
        FontImeArtF = Konv.ObjVoStr(Zemi.ZemiKonfig("FontImeArtF"))
        GFontImeArtF = Konv.TxtVoSingle(Zemi.ZemiKonfig("GFontImeArtF"))
        FontCenaF = Konv.ObjVoStr(Zemi.ZemiKonfig("FontCenaF"))
        GFontCenaF = Konv.TxtVoSingle(Zemi.ZemiKonfig("GFontCenaF"))
        ' F also has a picture position from SlikaXF and SlikaYF, and a text position from TekstXF
        ' and TekstYF. The text has its own font and size.
        iSlikaXF = Konv.TxtVoInt(Zemi.ZemiKonfig("SlikaXF"))
        iSlikaYF = Konv.TxtVoInt(Zemi.ZemiKonfig("SlikaYF"))
        iTekstXF = Konv.TxtVoInt(Zemi.ZemiKonfig("TekstXF"))
        iTekstYF = Konv.TxtVoInt(Zemi.ZemiKonfig("TekstYF"))
        FontTekstF = Konv.ObjVoStr(Zemi.ZemiKonfig("FontTekstF"))
        GFontTekstF = Konv.TxtVoSingle(Zemi.ZemiKonfig("GFontTekstF"))
        ' The sizes of the F name and text areas are whole numbers from TxtVoInt.
        iSirImeArtF = Konv.TxtVoInt(Zemi.ZemiKonfig("SirImeArtF"))
        iVisImeArtF = Konv.TxtVoInt(Zemi.ZemiKonfig("VisImeArtF"))
        iSirTekstF = Konv.TxtVoInt(Zemi.ZemiKonfig("SirTekstF"))
        iVisTekstF = Konv.TxtVoInt(Zemi.ZemiKonfig("VisTekstF"))
        ' OrientF and PecSifArtF are text.
        OrientF = Konv.ObjVoStr(Zemi.ZemiKonfig("OrientF"))
        PecSifArtF = Konv.ObjVoStr(Zemi.ZemiKonfig("PecSifArtF"))

        ' The G layout reads its positions first and its counts and offsets at the end of the
        ' block. The order has no effect, since each line sets its own field.
        iSifArtXG = Konv.TxtVoInt(Zemi.ZemiKonfig("SifArtLMargG"))
        iImeArtXG = Konv.TxtVoInt(Zemi.ZemiKonfig("ImeArtLMargG"))
        iDenariXG = Konv.TxtVoInt(Zemi.ZemiKonfig("DenariLMargG"))
        iPariXG = Konv.TxtVoInt(Zemi.ZemiKonfig("PariLMargG"))
        iSifBarXG = Konv.TxtVoInt(Zemi.ZemiKonfig("SifBarLMargG"))
        ' This key is "PakuvG", not "PakuvLMargG" as the other X positions in this block would
        ' suggest.
        iPakuvXG = Konv.TxtVoInt(Zemi.ZemiKonfig("PakuvG"))

        iSifArtYG = Konv.TxtVoInt(Zemi.ZemiKonfig("SifArtYG"))
        iImeArtYG = Konv.TxtVoInt(Zemi.ZemiKonfig("ImeArtYG"))
        iDenariYG = Konv.TxtVoInt(Zemi.ZemiKonfig("DenariYG"))
        iPariYG = Konv.TxtVoInt(Zemi.ZemiKonfig("PariYG"))
        iSifBarYG = Konv.TxtVoInt(Zemi.ZemiKonfig("SifBarYG"))
        iPakuvYG = Konv.TxtVoInt(Zemi.ZemiKonfig("PakuvYG"))

        FontImeArtG = Konv.ObjVoStr(Zemi.ZemiKonfig("FontImeArtG"))
        GFontImeArtG = Konv.TxtVoSingle(Zemi.ZemiKonfig("GFontImeArtG"))
        ' One font name, FontDenPariG, serves both Den and Pari in G, with separate sizes in
        ' GFontDenG and GFontPariG. Likewise, FontSifArtPakuvG with one size serves both SifArt
        ' and Pakuv.
        FontDenPariG = Konv.ObjVoStr(Zemi.ZemiKonfig("FontDenPariG"))
        GFontDenG = Konv.TxtVoSingle(Zemi.ZemiKonfig("GFontDenG"))
        GFontPariG = Konv.TxtVoSingle(Zemi.ZemiKonfig("GFontPariG"))
        FontSifArtPakuvG = Konv.ObjVoStr(Zemi.ZemiKonfig("FontSifArtPakuvG"))
        GFontSifArtPakuvG = Konv.TxtVoSingle(Zemi.ZemiKonfig("GFontSifArtPakuvG"))
        ' The G free text reads "SlobTekstLMargG" for X, the same pattern the 2 layout uses.
        iSlobTekstXG = Konv.TxtVoInt(Zemi.ZemiKonfig("SlobTekstLMargG"))
        iSlobTekstYG = Konv.TxtVoInt(Zemi.ZemiKonfig("SlobTekstYG"))
        bRectImeSirG = Konv.TxtVoInt(Zemi.ZemiKonfig("RectImeSirG"))
        bRectImeVisG = Konv.TxtVoInt(Zemi.ZemiKonfig("RectImeVisG"))

        bBrEtikHorG = Konv.TxtVoInt(Zemi.ZemiKonfig("BrEtikHorG"))
        bBrEtikVertG = Konv.TxtVoInt(Zemi.ZemiKonfig("BrEtikVertG"))
        bEtikHorOffG = Konv.TxtVoInt(Zemi.ZemiKonfig("EtikHorOffG"))
        bEtikVertOffG = Konv.TxtVoInt(Zemi.ZemiKonfig("EtikVertOffG"))
        ' The RectDen values are read only for G.
        bRectDenSirG = Konv.TxtVoInt(Zemi.ZemiKonfig("RectDenSirG"))
        bRectDenVisG = Konv.TxtVoInt(Zemi.ZemiKonfig("RectDenVisG"))

        ' The two Prefix values are read as text.
        Prefix_MKProiz = Konv.ObjVoStr(Zemi.ZemiKonfig("Prefix_MKProiz"))
        Prefix_MKZaSite = Konv.ObjVoStr(Zemi.ZemiKonfig("Prefix_MKZaSite"))

        ' The field names begin with a lowercase sokri, while the keys read are "SokriValuta" and
        ' "SokriDeni".
        sokriValuta = Konv.ObjVoStr(Zemi.ZemiKonfig("SokriValuta"))
        sokriDeni = Konv.ObjVoStr(Zemi.ZemiKonfig("SokriDeni"))

        ' The four price titles come from TekParam, not from the configuration.
        ImeMalCena = TekParam.CenaNaslov2
        ' The numbers do not follow the field order: ImeMalCena takes CenaNaslov2, ImeDogCena
        ' takes CenaNaslov1 and ImeGotCena takes CenaNaslov3.
        ImeDogCena = TekParam.CenaNaslov1
        ImeGotCena = TekParam.CenaNaslov3
        ImeSpeCena = TekParam.CenaNaslovSpe
        ' These flags and the font are fixed on every start and are not read from the
        ' configuration, so changing them in the configuration has no effect.
        bDaliCoveckiZnaci = True
        ' bGoleminaFont is fixed at 9, and bImeFont takes TekProm.fontTekNum, the same family
        ' fLatMal uses below.
        bGoleminaFont = 9
        bImeFont = TekProm.fontTekNum
        ' bOffYPredCovecki is fixed at 2.
        bOffYPredCovecki = 2
        ' The three print values are set from the DaNe enumeration, while bDaliCoveckiZnaci above
        ' takes the Boolean True.
        bPecIme = DaNe.Da
        bPecBarKod = DaNe.Da
        bPecDekl = DaNe.Da

        ''elementi za iscrtuvanje na etiketa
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
        ' The first number in each row of aSiteCode equals its position in the table, 0 through
        ' 102. The three start rows carry on that numbering as 103, 104 and 105.
        aStartA = New Integer() {103, 1, 2, 4, 1, 9, 1}
        ' Each start row has seven values, like every row of aSiteCode. The three start rows share
        ' their second to fourth values, 1, 2 and 4, and differ after that.
        aStartB = New Integer() {104, 1, 2, 4, 1, 7, 1}
        aStartC = New Integer() {105, 1, 2, 4, 1, 7, 3}
        ' The first value is 0 in both the stop row and the term row, so it cannot serve as an
        ' index into aSiteCode the way the first value of the start rows does.
        aStop = New Integer() {0, 1, 2, 6, 3, 10, 1}
        aTerm = New Integer() {0, 1, 2, 0, 0, 0, 0}
        ' This row is identical to aSiteCode(100), so changing one without the other makes them
        ' disagree.
        aShiftB = New Integer() {100, 1, 1, 3, 4, 8, 3}
        ' This row is identical to aSiteCode(99).
        aShiftC = New Integer() {99, 1, 1, 3, 3, 7, 4}
        ' Define the left hand codes
        ' These are reversed for left hand side odd or even codes.
        LeftHand_Odd = New String() {"0001101", "0011001", "0010011", "0111101", "0100011", "0110001", "0101111", "0111011", "0110111", "0001011"}
        ' Each entry is the matching Right_Hand string read backwards. For example, Right_Hand(0)
        ' "1110010" reversed gives "0100111". Each Right_Hand entry is LeftHand_Odd with every bit
        ' flipped, so the three tables have to be edited together.
        LeftHand_Even = New String() {"0100111", "0110011", "0011011", "0100001", "0011101", "0111001", "0000101", "0010001", "0001001", "0010111"}
        ' Define the Right hand side codes
        ' These are invered Odd codes
        Right_Hand = New String() {"1110010", "1100110", "1101100", "1000010", "1011100", "1001110", "1010000", "1000100", "1001000", "1110100"}
        ' Define the parity sequences
        Parity = New String() {"OOOOOO", "OOEOEE", "OOEEOE", "OOEEEO", "OEOOEE", "OEEOOE", "OEEEOO", "OEOEOE", "OEOEEO", "OEEOEO"}

        'The character set we can cope with.
        sKarakteri = " !""#$%&'()*+,-./0123456789:;<=>?@ABCDEFGHIJKLMNOPQRSTUVWXYZ[\]^_`abcdefghijklmnopqrstuvwxyz{|}~"

        'These are the binary values for CODE 128
        Code_B = New String() {"11011001100", "11001101100", "11001100110", "10010011000", "10010001100", "10001001100", _
            "10011001000", "10011000100", "10001100100", "11001001000", "11001000100", "11000100100", _
            "10110011100", "10011011100", "10011001110", "10111001100", "10011101100", "10011100110", _
            "11001110010", "11001011100", "11001001110", "11011100100", "11001110100", "11101101110", _
            "11101001100", "11100101100", "11100100110", "11101100100", "11100110100", "11100110010", _
            "11011011000", "11011000110", "11000110110", "10100011000", "10001011000", "10001000110", _
            "10110001000", "10001101000", "10001100010", "11010001000", "11000101000", "11000100010", _
            "10110111000", "10110001110", "10001101110", "10111011000", "10111000110", "10001110110", _
            "11101110110", "11010001110", "11000101110", "11011101000", "11011100010", "11011101110", _
            "11101011000", "11101000110", "11100010110", "11101101000", "11101100010", "11100011010", _
            "11101111010", "11001000010", "11110001010", "10100110000", "10100001100", "10010110000", _
            "10010000110", "10000101100", "10000100110", "10110010000", "10110000100", "10011010000", _
            "10011000010", "10000110100", "10000110010", "11000010010", "11001010000", "11110111010", _
            "11000010100", "10001111010", "10100111100", "10010111100", "10010011110", "10111100100", _
            "10011110100", "10011110010", "11110100100", "11110010100", "11110010010", "11011011110", _
            "11011110110", "11110110110", "10101111000", "10100011110", "10001011110", "10111101000", _
            "10111100010", "11110101000", "11110100010", "10111011110", "10111101110", "11101011110", _
            "11110101110", "11010000100", "11010010000", "11010011100"}

        ' Every per-layout position counter starts at 0 for each new form. Note that the Dek
        ' layout's counters are named iBrEtikHorDe and iBrEtikVertDe.
        iBrojac = 0
        iBrojacDosegaVkupno = 0
        ' Counters are reset here for the plain, Friz, K, Dek, 128B, LANRAVAN, LANRAVAN2, Kor, D,
        ' A, BA, B, S and G layouts. The 2 and F layouts read counts above but have no counter in
        ' this list.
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

        ' This is the number of labels per sheet for the plain layout. For example, 3 across and 8
        ' down gives 24. A 0 in either count makes the product 0. Only this layout, Friz and K get
        ' such a product computed here.
        bBrojacEtik = bBrEtikHor * bBrEtikVert
        ' Example: BrEtikHorFriz 2 and BrEtikVertFriz 5 give bBrojacEtikFriz 10.
        bBrojacEtikFriz = bBrEtikHorFriz * bBrEtikVertFriz
        ' Example: 4 across and 10 down for K give bBrojacEtikK 40.
        bBrojacEtikK = bBrEtikHorK * bBrEtikVertK
        ' iOdEtikBr starts at 0 for each new form.
        iOdEtikBr = 0
        ' fKirGol and fLatMal follow the fonts configured in TekProm, while fLatGol and fLatMid
        ' always ask for "Arial Narrow" at fixed sizes.
        fKirGol = New Font(TekProm.fontTek, 16, FontStyle.Regular)
        fLatMal = New Font(TekProm.fontTekNum, 8, FontStyle.Regular)
        ' The sizes passed to these Font constructors are in points, the unit that overload uses
        ' by default. For example, 42 here means a 42-point bold face.
        fLatGol = New Font("Arial Narrow", 42, FontStyle.Bold)
        fLatMid = New Font("Arial Narrow", 21, FontStyle.Bold)

        ' The command is declared here but created only after all form fields have been set.
        Dim sqlCnPr As SqlCommand
        ' iBrPrintTab ends up as the index of the last row read, or -1 when no row was read.
        Dim iBrPrintTab As Integer
        Dim KorSoOE As String = TekParam.ZemiStr("KorSoOE")
        ' "S" is sent when the sort choice is neither by name ("A") nor by customer ("K").
        Dim sPo As String = "S"
        ' "S" is sent only when KorSoProm is neither Da ("P") nor Ne ("N").
        Dim sKor As String = "S"
        ' Example: PoIme sends "A" and PoKomintent sends "K". Any other Podreduvanje value leaves
        ' the default "S".
        If Podred = Podreduvanje.PoIme Then
            sPo = "A"
        ElseIf Podred = Podreduvanje.PoKomintent Then
            sPo = "K"
        End If
        ' Example: KorSoProm Da sends "P" and Ne sends "N". Any other value leaves "S".
        If KorSoProm = DaNe.Da Then
            sKor = "P"
        ElseIf KorSoProm = DaNe.Ne Then
            sKor = "N"
        End If
        ' The calling form is kept so the read loop can check SakaPrekin on it.
        bVoForm = VoForma
        ' The label kind and the brEtik count are copied into fields of the form before the query
        ' runs.
        bKojaEtiketa = sKojaEtiketa
        iiiBrEtik = brEtik
        ' A new command is made for each form. Its connection, timeout and parameters are set in
        ' the With block below.
        sqlCnPr = New SqlCommand
        With sqlCnPr
            ' The shared connection cn must already be open, because ExecuteReader on a closed
            ' connection throws. The connection stays busy with the reader until it is closed
            ' below.
            .Connection = cn
            ' CommandTimeout is in seconds; a value of 0 would let the call wait without limit.
            .CommandTimeout = TekOpc.TimeOutStd
            ' With StoredProcedure, CommandText holds a procedure name rather than SQL text.
            .CommandType = CommandType.StoredProcedure
            ' With CommandType.StoredProcedure, SqlClient binds the parameters by name. The names
            ' below must match those of sp_PregledKorisnici, but their order does not matter.
            .CommandText = "sp_PregledKorisnici"
            ' An empty unit code is sent as NULL. Otherwise the code is converted to an integer
            ' before it is sent.
            If OrgEd = "" Then
                ' SqlClient sends DBNull.Value as SQL NULL, whereas a parameter whose value is
                ' Nothing is treated as not supplied. That is why every empty filter uses
                ' DBNull.Value.
                .Parameters.Add(New SqlParameter("@Sifra_OE", DBNull.Value))
            Else
                ' SqlClient infers the SQL type from the value's runtime type, so the Integer from
                ' ObjVoInt is sent as int. For example, OrgEd "12" is sent as 12.
                .Parameters.Add(New SqlParameter("@Sifra_OE", Konv.ObjVoInt(OrgEd)))
            End If
            If GOrgEd = "" Then
                ' The second unit filter follows the same rule: an empty string gives NULL,
                ' anything else an integer from ObjVoInt.
                .Parameters.Add(New SqlParameter("@KoiOE", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@KoiOE", Konv.ObjVoInt(GOrgEd)))
            End If
            If Kom = "" Then
                ' An empty customer code sends NULL; a non-empty one goes through as text.
                .Parameters.Add(New SqlParameter("@Sifra_Kup", DBNull.Value))
            Else
                ' Unlike the unit codes, the customer code is sent as the string it was given,
                ' without conversion.
                .Parameters.Add(New SqlParameter("@Sifra_Kup", Kom))
            End If
            ' The value "S" is turned into NULL; any other value is passed through unchanged.
            .Parameters.Add(New SqlParameter("@Aktiven", IIf(Aktiven = "S", DBNull.Value, Aktiven)))
            ' sPo is never empty, so @Podred always gets one of "A", "K" or "S" and is never NULL.
            .Parameters.Add(New SqlParameter("@Podred", sPo))
            If TipKartKor = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_TipKartKor", DBNull.Value))
            Else
                ' When present, the card type code is converted to an integer, like the unit
                ' codes.
                .Parameters.Add(New SqlParameter("@Sifra_TipKartKor", Konv.ObjVoInt(TipKartKor)))
            End If
            ' The customer range bounds are also sent as plain strings.
            .Parameters.Add(New SqlParameter("@Sifra_Kor_Od", IIf(KorOd = "", DBNull.Value, KorOd)))
            ' Example: KorOd "100" and KorDo "" send the text "100" and NULL.
            .Parameters.Add(New SqlParameter("@Sifra_Kor_Do", IIf(KorDo = "", DBNull.Value, KorDo)))
            ' IIf evaluates both branches, so Konv.ObjVoDate runs even when the string is empty.
            ' Its result is then thrown away and NULL is sent. The same holds for every IIf
            ' conversion below.
            .Parameters.Add(New SqlParameter("@Dat_Zacl_Od", IIf(DatZacOd = "", DBNull.Value, Konv.ObjVoDate(DatZacOd))))
            ' IIf returns Object, but the value inside keeps its runtime type. SqlClient therefore
            ' types the parameter by the Date that ObjVoDate returns.
            .Parameters.Add(New SqlParameter("@Dat_Zacl_Do", IIf(DatZacDo = "", DBNull.Value, Konv.ObjVoDate(DatZacDo))))
            ' Like @Podred, @KorSoPromet always gets one of three letters and is never NULL.
            .Parameters.Add(New SqlParameter("@KorSoPromet", sKor))
            ' The turnover date range follows the same empty-means-NULL rule as the closing date
            ' range above.
            .Parameters.Add(New SqlParameter("@Dat_Promet_Od", IIf(DatPromOd = "", DBNull.Value, Konv.ObjVoDate(DatPromOd))))
            .Parameters.Add(New SqlParameter("@Dat_Promet_Do", IIf(DatPromDo = "", DBNull.Value, Konv.ObjVoDate(DatPromDo))))
            ' The day and month of birth are sent as separate ranges, so a birthday filter does
            ' not depend on the year.
            .Parameters.Add(New SqlParameter("@Den_Raganje_Od", IIf(DenOd = "", DBNull.Value, Konv.ObjVoInt(DenOd))))
            ' Example: DenOd "5" and DenDo "" send 5 and NULL.
            .Parameters.Add(New SqlParameter("@Den_Raganje_Do", IIf(DenDo = "", DBNull.Value, Konv.ObjVoInt(DenDo))))
            ' The month bounds are converted with ObjVoInt, like the day bounds.
            .Parameters.Add(New SqlParameter("@Mesec_Raganje_Od", IIf(MesOd = "", DBNull.Value, Konv.ObjVoInt(MesOd))))
            .Parameters.Add(New SqlParameter("@Mesec_Raganje_Do", IIf(MesDo = "", DBNull.Value, Konv.ObjVoInt(MesDo))))
            ' The turnover bounds are converted with ObjVoDec, so they are sent as decimals.
            .Parameters.Add(New SqlParameter("@Promet_Od", IIf(PromOd = "", DBNull.Value, Konv.ObjVoDec(PromOd))))
            ' Example: PromOd "" sends NULL, while a non-empty PromDo sends whatever decimal
            ' ObjVoDec makes of the text.
            .Parameters.Add(New SqlParameter("@Promet_Do", IIf(PromDo = "", DBNull.Value, Konv.ObjVoDec(PromDo))))
        End With
        ' The reader is declared here and filled by ExecuteReader on the next line.
        Dim vrKor As SqlDataReader
        ' If the procedure call throws, the exception leaves New and the caller gets no form. With
        ' the default CommandBehavior used here, closing the reader later leaves the connection
        ' open.
        vrKor = sqlCnPr.ExecuteReader
        ' Starting at -1 makes the first row land at index 0. If the query returns no rows, the
        ' value stays -1 and nothing is printed.
        iBrPrintTab = -1
        ' Read moves to the next row and returns False after the last one, which ends the loop.
        While vrKor.Read = True
            ' The counter is raised before the row is stored, so the first row uses index 0 and
            ' the second index 1.
            iBrPrintTab += 1
            ' The array grows by exactly one element per row, so its upper bound always equals the
            ' index of the row just read.
            If KojTekstEtiketa Is Nothing Then
                ' On the first row the array is created with one element, at index 0.
                ReDim KojTekstEtiketa(iBrPrintTab)
            Else
                ' ReDim Preserve copies the existing elements into an array one larger. For the
                ' third row the bound becomes 2, and indexes 0 and 1 keep their text. If the array
                ' already held elements, the first resize here cuts it down to one element.
                ReDim Preserve KojTekstEtiketa(iBrPrintTab)
            End If
            ' idx holds the row's index for the three assignments below.
            Dim idx As Integer = iBrPrintTab
            ' Each label gets three lines separated by vbCrLf: the name in upper case, then the
            ' address, then the postal code, two spaces and the place, e.g. "1000  Place". The
            ' columns ImeKor, Adresa, Posta and SMesto must be present in the procedure result,
            ' because reading a missing column by name throws.
            KojTekstEtiketa(idx).bImeart = UCase(Konv.ObjVoStr(vrKor("ImeKor"))).Trim
            ' UCase runs before Trim. For example, "  north shop " becomes "  NORTH SHOP " and
            ' then "NORTH SHOP".
            KojTekstEtiketa(idx).bImeart = KojTekstEtiketa(idx).bImeart & vbCrLf & Konv.ObjVoStr(vrKor("Adresa")).Trim
            ' The address is trimmed but keeps its own case.
            With KojTekstEtiketa(idx)
                ' Example: name "north shop", address "main street 5", Posta "1000" and SMesto
                ' "place" give the text "NORTH SHOP", "main street 5" and "1000  place", joined by
                ' vbCrLf.
                .bImeart = KojTekstEtiketa(idx).bImeart & vbCrLf & Konv.ObjVoStr(vrKor("Posta")).Trim & "  " & Konv.ObjVoStr(vrKor("SMesto")).Trim
            End With
            ' Cancelling stops reading, but rows already collected stay in the array. Since
            ' iBrPrintTab is then at least 0, those labels are still printed.
            If bVoForm.SakaPrekin = True Then Exit While
        End While
        ' The reader is closed before printing starts, which frees cn for any command run during
        ' printing.
        vrKor.Close()
        ' Printing only runs when at least one customer was read.
        If iBrPrintTab >= 0 Then
            ' The call is made before New returns, so the caller only gets the form back after
            ' PecatiOpst(1) has finished.
            PecatiOpst(1)
        End If
    End Sub

End Class

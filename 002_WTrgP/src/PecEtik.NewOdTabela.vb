' Sets up a PecEtik form that prints labels from a DataTable, and the printing finishes before the
' constructor returns. It first copies a long list of layout settings for many label styles from
' the configuration into form fields. It then sets fixed defaults, fills the EAN-13 and Code 128
' pattern tables and resets the position counters of each style to zero. Only after that does it
' turn each row of wTabela into KojTekstEtiketa entries and call PecatiOpst, so the tables and
' settings are in place when printing starts. The document-based constructor of the same class
' fills the same KojTekstEtiketa array, bKojaEtiketa, bLMarg, iiiBrEtik and bVoForm, but takes its
' data from a stored procedure instead of a table.
Imports VB = Microsoft.VisualBasic
Imports System
Imports System.Data.OleDb
Imports ADODB
Imports System.Data
Imports System.Drawing.Printing
Imports System.Windows.Forms
Imports System.Drawing.Font
Imports System.Drawing.FontStyle
Imports CrystalDecisions.CrystalReports
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared

Partial Public Class PecEtik
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Loads the layout settings for every label style, fills the EAN-13 and Code 128 tables,
    ''' builds the entry list from wTabela and then prints. LMarg and brEtik arrive as text and are
    ''' converted to integers.
    ''' </summary>
    Sub New(ByVal VoForma As EkranOpst, ByVal wTabela As DataTable, ByVal sKojaEtiketa As String, ByVal LMarg As String, ByVal brEtik As String)

        ' Class field initializers run right after this call. fKirGol, fLatMal, fLatGol, fLatMid
        ' and bOffYPredCovecki therefore already hold their declared values before the first
        ' configuration read below. This constructor does not check its arguments before loading
        ' the configuration, unlike the document constructor, which rejects blank keys first.
        MyBase.New()
        ' vi holds the index of the last entry added and is set to -1 before the loop. i is set
        ' equal to vi before each entry is filled, and b counts the copies made for the current
        ' row. All three are locals and do not touch the form's iBrojac field.
        Dim vi, i, b As Integer
        ' red takes each row of wTabela.Rows in turn. Only its Sifra_Mest column is read.
        Dim red As DataRow
        ' The company identifier is trimmed before it is stored.
        KojaFirma = TekParam.KojaFirma.Trim
        ' KojaFirma, stored on the line above, is the value the document constructor compares with
        ' TAC and BIL to choose the barcode source. This setting and the next are read through
        ' TekParam.ZemiStr instead of Zemi.ZemiKonfig and are stored without any Konv conversion.
        SifArt_Barkod = TekParam.ZemiStr("Etik_SifArt_Barkod")
        PecEtikImePretLANRAVAN2 = TekParam.ZemiStr("PecEtikImePretLANRAVAN2")

        ' Each layout value is read by key from the configuration. Positions and counts are
        ' converted with TxtVoInt or ObjVoInt, font sizes and bar widths with TxtVoSingle, and
        ' font names and switches with ObjVoStr.
        sImePret = Konv.ObjVoStr(Zemi.ZemiKonfig("IMEPRET"))
        ' sAdresa and sMesto are read as text through ObjVoStr, like sImePret.
        sAdresa = Konv.ObjVoStr(Zemi.ZemiKonfig("ADRESA"))
        sMesto = Konv.ObjVoStr(Zemi.ZemiKonfig("SMESTO"))
        ' The main style takes horizontal positions from keys ending in LMarg and the matching
        ' vertical positions from keys ending in Y. SifArtLMarg pairs with SifArtY, ImeArtLMarg
        ' with ImeArtY, and likewise for Denari, Pari and SifBar. Renaming a key means changing
        ' both the configuration and the matching line here.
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
        ' iTMarg serves the main style only. Other styles read their own margin keys further down,
        ' such as TMarg128B, TMargLANRAVAN, TMargKor and TMargDek.
        iTMarg = Konv.TxtVoInt(Zemi.ZemiKonfig("TMarg"))
        ' bVisinaLenta goes through TxtVoInt, while bSirinaElem on the next line goes through
        ' TxtVoSingle. Of the two, only the value from SirinaBar can carry a fraction into the
        ' layout.
        bVisinaLenta = Konv.TxtVoInt(Zemi.ZemiKonfig("VisinaBar"))
        bSirinaElem = Konv.TxtVoSingle(Zemi.ZemiKonfig("SirinaBar"))
        ' Each font is stored as two settings: a face name read as text and a size read with
        ' TxtVoSingle. The size key is usually the face key with a G prefix, as with FKirMal and
        ' GKirMal or FontDenGol and GFontDenGol. FontImeFirma and FontImeKom further down use a
        ' Gol prefix instead.
        sFKirMal = Konv.ObjVoStr(Zemi.ZemiKonfig("FKirMal"))
        sGKirMal = Konv.TxtVoSingle(Zemi.ZemiKonfig("GKirMal"))
        FontDenGol = Konv.ObjVoStr(Zemi.ZemiKonfig("FontDenGol"))
        GFontDenGol = Konv.TxtVoSingle(Zemi.ZemiKonfig("GFontDenGol"))
        FontPariGol = Konv.ObjVoStr(Zemi.ZemiKonfig("FontPariGol"))
        GFontPariGol = Konv.TxtVoSingle(Zemi.ZemiKonfig("GFontPariGol"))
        ' The printer setting is stored exactly as ZemiKonfig returns it, with no Konv conversion,
        ' unlike every other setting here.
        Stampac = Zemi.ZemiKonfig("Stampac")
        ' FontDekl and GFontDekl follow the face-and-size pattern. PecDekl is a text switch and a
        ' separate field from bPecDekl, which is set to Da near the end of this constructor
        ' whatever the configuration holds.
        FontDekl = Konv.ObjVoStr(Zemi.ZemiKonfig("FontDekl"))
        GFontDekl = Konv.TxtVoSingle(Zemi.ZemiKonfig("GFontDekl"))
        PecDekl = Konv.ObjVoStr(Zemi.ZemiKonfig("PecDekl"))
        iDeklLMarg = Konv.TxtVoInt(Zemi.ZemiKonfig("DeklLMarg"))
        iDeklY = Konv.TxtVoInt(Zemi.ZemiKonfig("DeklY"))
        ' PecEAN13 and PecAltImeArt keep the raw text of their settings. This constructor never
        ' compares them to a value, so their meaning is decided where they are read.
        PecEAN13 = Konv.ObjVoStr(Zemi.ZemiKonfig("PecEAN13"))
        PecAltImeArt = Konv.ObjVoStr(Zemi.ZemiKonfig("PecAltImeArt"))
        ImeVal = Konv.ObjVoStr(Zemi.ZemiKonfig("EtikImeVal"))


        ' EtikPecPari and EtikVtoraCena are text switches. The four lines after them give the X
        ' and Y position and the font face and size stored under the VtoraCena keys.
        EtikPecPari = Konv.ObjVoStr(Zemi.ZemiKonfig("EtikPecPari"))
        EtikVtoraCena = Konv.ObjVoStr(Zemi.ZemiKonfig("EtikVtoraCena"))
        iVtoraCenaX = Konv.TxtVoInt(Zemi.ZemiKonfig("VtoraCenaLMarg"))
        iVtoraCenaY = Konv.TxtVoInt(Zemi.ZemiKonfig("VtoraCenaY"))
        FontVtoraCena = Konv.ObjVoStr(Zemi.ZemiKonfig("FontVtoraCena"))
        GFontVtoraCena = Konv.TxtVoSingle(Zemi.ZemiKonfig("GFontVtoraCena"))
        ' EtikDenSir is read as a Single, unlike the integer positions around it, so it can keep a
        ' fractional value.
        EtikDenSir = Konv.TxtVoSingle(Zemi.ZemiKonfig("EtikDenSir"))
        '-----------------------------------------
        ' **  varijabli za etiketa2
        iSifArtX2 = Konv.TxtVoInt(Zemi.ZemiKonfig("SifArtLMarg2"))
        ' The keys of the second style are the main style's keys with a 2 suffix, such as
        ' SifArtLMarg2 and SifArtY2. DeklLMarg2 and DeklY2 are added, and the main style stores
        ' their counterparts as iDeklLMarg and iDeklY. The fields of this style also end in 2.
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

        ' Fonts of the second style follow the face-and-size pattern with the 2 suffix. PecDekl2
        ' is a separate text switch, independent of PecDekl.
        FontImeArt2 = Konv.ObjVoStr(Zemi.ZemiKonfig("FontImeArt2"))
        GFontImeArt2 = Konv.TxtVoSingle(Zemi.ZemiKonfig("GFontImeArt2"))
        FontCena2 = Konv.ObjVoStr(Zemi.ZemiKonfig("FontCena2"))
        GFontCena2 = Konv.TxtVoSingle(Zemi.ZemiKonfig("GFontCena2"))
        FontDekl2 = Konv.ObjVoStr(Zemi.ZemiKonfig("FontDekl2"))
        GFontDekl2 = Konv.TxtVoSingle(Zemi.ZemiKonfig("GFontDekl2"))
        PecDekl2 = Konv.ObjVoStr(Zemi.ZemiKonfig("PecDekl2"))
        ' Rect2 is read with ObjVoStr, so it reaches the form as a String. The RectIme values of
        ' later styles are read as integers.
        Rect2 = Konv.ObjVoStr(Zemi.ZemiKonfig("Rect2"))
        iSlobTekstX2 = Konv.TxtVoInt(Zemi.ZemiKonfig("SlobTekstLMarg2"))
        iSlobTekstY2 = Konv.TxtVoInt(Zemi.ZemiKonfig("SlobTekstY2"))


        ' Grid of the main style: labels across, labels down, and the horizontal and vertical
        ' offsets. Every style below repeats this four-value pattern under its own key suffix.
        bBrEtikHor = Konv.TxtVoInt(Zemi.ZemiKonfig("BrEtikHor"))
        bBrEtikVert = Konv.TxtVoInt(Zemi.ZemiKonfig("BrEtikVert"))
        bEtikHorOff = Konv.TxtVoInt(Zemi.ZemiKonfig("EtikHorOff"))
        bEtikVertOff = Konv.TxtVoInt(Zemi.ZemiKonfig("EtikVertOff"))


        ' The grid of the second style repeats the four-value pattern with a 2 suffix. No per-page
        ' product is computed for it here: only bBrojacEtik, bBrojacEtikFriz and bBrojacEtikK are
        ' set further down.
        bBrEtikHor2 = Konv.TxtVoInt(Zemi.ZemiKonfig("BrEtikHor2"))
        bBrEtikVert2 = Konv.TxtVoInt(Zemi.ZemiKonfig("BrEtikVert2"))
        bEtikHorOff2 = Konv.TxtVoInt(Zemi.ZemiKonfig("EtikHorOff2"))
        bEtikVertOff2 = Konv.TxtVoInt(Zemi.ZemiKonfig("EtikVertOff2"))

        ' The Friz grid feeds bBrojacEtikFriz further down. For example, 4 across and 10 down give
        ' 40 per page, and a 0 in either value makes the product 0.
        bBrEtikHorFriz = Konv.TxtVoInt(Zemi.ZemiKonfig("BrEtikHorFriz"))
        bBrEtikVertFriz = Konv.TxtVoInt(Zemi.ZemiKonfig("BrEtikVertFriz"))
        bEtikHorOffFriz = Konv.TxtVoInt(Zemi.ZemiKonfig("EtikHorOffFriz"))
        bEtikVertOffFriz = Konv.TxtVoInt(Zemi.ZemiKonfig("EtikVertOffFriz"))

        ' The ImeFirma position and font are read here. Its size key is GolFontImeFirma, not the
        ' usual G-prefixed form.
        iImeFirmaX = Konv.TxtVoInt(Zemi.ZemiKonfig("ImeFirmaX"))
        iImeFirmaY = Konv.TxtVoInt(Zemi.ZemiKonfig("ImeFirmaY"))
        FontImeFirma = Konv.ObjVoStr(Zemi.ZemiKonfig("FontImeFirma"))
        GolFontImeFirma = Konv.TxtVoSingle(Zemi.ZemiKonfig("GolFontImeFirma"))

        ' iBarKodX and iBarKodY are read with TxtVoInt. The 128B and MIK barcode positions further
        ' down are read with ObjVoInt.
        iBarKodX = Konv.TxtVoInt(Zemi.ZemiKonfig("BarKodX"))
        iBarKodY = Konv.TxtVoInt(Zemi.ZemiKonfig("BarKodY"))
        '-----------------------------------------

        bBrEtikHorK = Konv.TxtVoInt(Zemi.ZemiKonfig("BrEtikHorK"))
        ' The K grid feeds bBrojacEtikK. Like the main and Friz grids, it is one of the three
        ' whose per-page count this constructor computes.
        bBrEtikVertK = Konv.TxtVoInt(Zemi.ZemiKonfig("BrEtikVertK"))
        bEtikHorOffK = Konv.TxtVoInt(Zemi.ZemiKonfig("EtikHorOffK"))
        bEtikVertOffK = Konv.TxtVoInt(Zemi.ZemiKonfig("EtikVertOffK"))

        ' The K style follows the LMarg and Y key endings of the main style. SirImeKom and
        ' VisImeKom are read as integers beside them, and the font size key is GolFontImeKom.
        iSifKomX = Konv.TxtVoInt(Zemi.ZemiKonfig("SifKomLMarg"))
        iImeKomX = Konv.TxtVoInt(Zemi.ZemiKonfig("ImeKomLMarg"))
        iSifKomY = Konv.TxtVoInt(Zemi.ZemiKonfig("SifKomY"))
        iImeKomY = Konv.TxtVoInt(Zemi.ZemiKonfig("ImeKomY"))
        iSirImeKom = Konv.TxtVoInt(Zemi.ZemiKonfig("SirImeKom"))
        iVisImeKom = Konv.TxtVoInt(Zemi.ZemiKonfig("VisImeKom"))
        FontImeKom = Konv.ObjVoStr(Zemi.ZemiKonfig("FontImeKom"))
        GolFontImeKom = Konv.TxtVoSingle(Zemi.ZemiKonfig("GolFontImeKom"))
        TopMargK = Konv.TxtVoInt(Zemi.ZemiKonfig("TopMargK"))
        ' SifKomBrojK is kept as text, so any choice it controls is made where it is read, not
        ' here.
        SifKomBrojK = Konv.ObjVoStr(Zemi.ZemiKonfig("SifKomBrojK"))

        ' Visual Basic identifiers are not case-sensitive, so bBrEtikVertdek on the next line
        ' names the same field as any spelling such as bBrEtikVertDek elsewhere. The key itself is
        ' BrEtikVertDek.
        bBrEtikHorDek = Konv.TxtVoInt(Zemi.ZemiKonfig("BrEtikHorDek"))
        bBrEtikVertdek = Konv.TxtVoInt(Zemi.ZemiKonfig("BrEtikVertDek"))
        bEtikHorOffDek = Konv.TxtVoInt(Zemi.ZemiKonfig("EtikHorOffDek"))
        bEtikVertOffDek = Konv.TxtVoInt(Zemi.ZemiKonfig("EtikVertOffDek"))

        FontDek = Konv.ObjVoStr(Zemi.ZemiKonfig("FontDek"))
        GFontDek = Konv.TxtVoSingle(Zemi.ZemiKonfig("GFontDek"))
        TMargDek = Konv.TxtVoInt(Zemi.ZemiKonfig("TMargDek"))
        LMargDek = Konv.TxtVoInt(Zemi.ZemiKonfig("LMargDek"))
        ' The five Nsl values and the PecBarKodDek and PecRamkaDekl switches are all text. None of
        ' them is compared or trimmed by this constructor.
        NslProizvod = Konv.ObjVoStr(Zemi.ZemiKonfig("NslProizvod"))
        NslModel = Konv.ObjVoStr(Zemi.ZemiKonfig("NslModel"))
        NslProizvoditel = Konv.ObjVoStr(Zemi.ZemiKonfig("NslProizvoditel"))
        NslUvoznik = Konv.ObjVoStr(Zemi.ZemiKonfig("NslUvoznik"))
        NslStandard = Konv.ObjVoStr(Zemi.ZemiKonfig("NslStandard"))
        PecBarKodDek = Konv.ObjVoStr(Zemi.ZemiKonfig("PecBarKodDek"))
        PecRamkaDekl = Konv.ObjVoStr(Zemi.ZemiKonfig("PecRamkaDekl"))

        ' The 128B grid repeats the four-value pattern. The RectIme sizes and the margins that
        ' follow are integers read with TxtVoInt.
        bBrEtikHor128B = Konv.TxtVoInt(Zemi.ZemiKonfig("BrEtikHor128B"))
        bBrEtikVert128B = Konv.TxtVoInt(Zemi.ZemiKonfig("BrEtikVert128B"))
        bEtikHorOff128B = Konv.TxtVoInt(Zemi.ZemiKonfig("EtikHorOff128B"))
        bEtikVertOff128B = Konv.TxtVoInt(Zemi.ZemiKonfig("EtikVertOff128B"))

        bRectImeSir128B = Konv.TxtVoInt(Zemi.ZemiKonfig("RectImeSir128B"))
        bRectImeVis128B = Konv.TxtVoInt(Zemi.ZemiKonfig("RectImeVis128B"))

        iTMarg128B = Konv.TxtVoInt(Zemi.ZemiKonfig("TMarg128B"))
        iLMarg128B = Konv.TxtVoInt(Zemi.ZemiKonfig("LMarg128B"))

        ' VisinaBar128B and SirinaBar128B are read with TxtVoSingle even though their fields carry
        ' an i prefix, so fractional values reach these fields.
        iVisBar128B = Konv.TxtVoSingle(Zemi.ZemiKonfig("VisinaBar128B"))
        iSirBar128B = Konv.TxtVoSingle(Zemi.ZemiKonfig("SirinaBar128B"))

        ' The 128B style has separate fonts for ImeArt and ImeAlt, each with its own face and
        ' G-prefixed size.
        FontImeArt128B = Konv.ObjVoStr(Zemi.ZemiKonfig("FontImeArt128B"))
        GFontImeArt128B = Konv.TxtVoSingle(Zemi.ZemiKonfig("GFontImeArt128B"))
        FontImeAlt128B = Konv.ObjVoStr(Zemi.ZemiKonfig("FontImeAlt128B"))
        GFontImeAlt128B = Konv.TxtVoSingle(Zemi.ZemiKonfig("GFontImeAlt128B"))


        FontCena128B = Konv.ObjVoStr(Zemi.ZemiKonfig("FontCena128B"))
        GFontCena128B = Konv.TxtVoSingle(Zemi.ZemiKonfig("GFontCena128B"))

        ' These 128B positions are converted with ObjVoInt, while the margins above use TxtVoInt.
        iImeArt128BX = Konv.ObjVoInt(Zemi.ZemiKonfig("ImeArt128BX"))
        iImeArt128BY = Konv.ObjVoInt(Zemi.ZemiKonfig("ImeArt128BY"))
        iImeAlt128BX = Konv.ObjVoInt(Zemi.ZemiKonfig("ImeAlt128BX"))
        iImeAlt128BY = Konv.ObjVoInt(Zemi.ZemiKonfig("ImeAlt128BY"))
        iCena128BX = Konv.ObjVoInt(Zemi.ZemiKonfig("Cena128BX"))
        iCena128BY = Konv.ObjVoInt(Zemi.ZemiKonfig("Cena128BY"))
        iBarKod128BX = Konv.ObjVoInt(Zemi.ZemiKonfig("BarKod128BX"))
        ' The field iBarKOd128BY differs in case from its key BarKod128BY. Visual Basic ignores
        ' case in identifiers, so every spelling of the field refers to the same member.
        iBarKOd128BY = Konv.ObjVoInt(Zemi.ZemiKonfig("BarKod128BY"))

        ' The D grid repeats the four-value pattern and has its own top margin, TopMargD, read
        ' just after it.
        bBrEtikHorD = Konv.TxtVoInt(Zemi.ZemiKonfig("BrEtikHorD"))
        bBrEtikVertD = Konv.TxtVoInt(Zemi.ZemiKonfig("BrEtikVertD"))
        bEtikHorOffD = Konv.TxtVoInt(Zemi.ZemiKonfig("EtikHorOffD"))
        bEtikVertOffD = Konv.TxtVoInt(Zemi.ZemiKonfig("EtikVertOffD"))


        TopMargD = Konv.TxtVoInt(Zemi.ZemiKonfig("TopMargD"))


        ' Eight pairs, R0 to R7, are each read from a V key and an S key. The A style repeats this
        ' pattern into the aR fields with an AR key prefix. The S style uses S1 to S7, which makes
        ' seven pairs, not eight.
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

        ' Five fonts with G-prefixed sizes are read here: FImeArt, FNaslov and the three FCena
        ' variants G, S and M. The A style reads the same five under keys with an A prefix.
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

        ' Positions in this block and the next two come in X and Y pairs under D and N prefixes.
        ' The A style repeats these groups with an extra A, as in ANCenaBezX and ADCenaBezX.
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


        '------- Aptekarska hartija -------------
        APaperOrient = Konv.ObjVoStr(Zemi.ZemiKonfig("APaperOrient"))
        ' The A style keeps its orientation as text and its top and left margins as integers. The
        ' S and BA styles read their own orientation keys, SPaperOrient and BAPaperOrient.
        ATopMarg = Konv.TxtVoInt(Zemi.ZemiKonfig("ATopMarg"))
        ALeftMarg = Konv.TxtVoInt(Zemi.ZemiKonfig("ALeftMarg"))

        bBrEtikHorA = Konv.TxtVoInt(Zemi.ZemiKonfig("BrEtikHorA"))
        bBrEtikVertA = Konv.TxtVoInt(Zemi.ZemiKonfig("BrEtikVertA"))
        bEtikHorOffA = Konv.TxtVoInt(Zemi.ZemiKonfig("EtikHorOffA"))
        bEtikVertOffA = Konv.TxtVoInt(Zemi.ZemiKonfig("EtikVertOffA"))

        ' AVisinaBar and ASirinaBar are read with TxtVoInt, while the main style reads SirinaBar
        ' with TxtVoSingle. The values reaching this style from ASirinaBar are therefore whole
        ' numbers.
        AVisinaBar = Konv.TxtVoInt(Zemi.ZemiKonfig("AVisinaBar"))
        ASirinaBar = Konv.TxtVoInt(Zemi.ZemiKonfig("ASirinaBar"))

        ' The fields use a lower-case a prefix while the keys use AR, so AR0V fills aR0V.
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


        ' Each A font pairs a face such as AFImeArt with a size such as AGFImeArt, where the G
        ' comes after the A prefix.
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


        ' The ADCena, ADParcPak, ADSifArt, ADSifBar and ADDDV positions mirror the D-prefixed
        ' group of the non-A block one for one.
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

        '--- samo imeart i barkod

        BAPaperOrient = Konv.ObjVoStr(Zemi.ZemiKonfig("BAPaperOrient"))
        ' RBAV and RBAS form a single V and S pair for the BA style, unlike the eight R0 to R7
        ' pairs read earlier.
        RBAV = Konv.TxtVoInt(Zemi.ZemiKonfig("RBAV"))
        RBAS = Konv.TxtVoInt(Zemi.ZemiKonfig("RBAS"))

        ' The BA grid repeats the four-value pattern, and TopMargBA below gives its own top
        ' margin.
        bBrEtikHorBA = Konv.TxtVoInt(Zemi.ZemiKonfig("BrEtikHorBA"))
        bBrEtikVertBA = Konv.TxtVoInt(Zemi.ZemiKonfig("BrEtikVertBA"))
        bEtikHorOffBA = Konv.TxtVoInt(Zemi.ZemiKonfig("EtikHorOffBA"))
        bEtikVertOffBA = Konv.TxtVoInt(Zemi.ZemiKonfig("EtikVertOffBA"))

        TopMargBA = Konv.TxtVoInt(Zemi.ZemiKonfig("TopMargBA"))

        ' The three BA fonts, FImeArtBA, FCenaBA and FSifArtBA, each pair a face with a G-prefixed
        ' size.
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
        ' BAVisinaBar and BASirinaBar are integers, as in the A style. BAV and BAS after them form
        ' one more V and S pair.
        BAVisinaBar = Konv.TxtVoInt(Zemi.ZemiKonfig("BAVisinaBar"))
        BASirinaBar = Konv.TxtVoInt(Zemi.ZemiKonfig("BASirinaBar"))

        BAV = Konv.TxtVoInt(Zemi.ZemiKonfig("BAV"))
        BAS = Konv.TxtVoInt(Zemi.ZemiKonfig("BAS"))


        '========== etiketa B
        bBrEtikHorB = Konv.TxtVoInt(Zemi.ZemiKonfig("BrEtikHorB"))
        ' The B grid takes its own top margin, TopMargB, and keeps its orientation POrientB as
        ' text.
        bBrEtikVertB = Konv.TxtVoInt(Zemi.ZemiKonfig("BrEtikVertB"))
        bEtikHorOffB = Konv.TxtVoInt(Zemi.ZemiKonfig("EtikHorOffB"))
        bEtikVertOffB = Konv.TxtVoInt(Zemi.ZemiKonfig("EtikVertOffB"))

        TopMargB = Konv.TxtVoInt(Zemi.ZemiKonfig("TopMargB"))

        POrientB = Konv.ObjVoStr(Zemi.ZemiKonfig("POrientB"))

        ' Each element of the B style comes as a group: X, Y, a face, a size, and an extra text
        ' key with an S prefix such as SFImeArtB. ImeArt, Paket, CenaPak, CenaPar, CenaEd and
        ' SlTxt all follow this shape. NslCena has SirCenaB and VisCenaB instead of its own X and
        ' Y.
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

        ' The S style keeps its orientation as text and its margins as integers. SVisinaBar and
        ' SSirinaBar are integers too, as in the A and BA styles.
        SPaperOrient = Konv.ObjVoStr(Zemi.ZemiKonfig("SPaperOrient"))
        STopMarg = Konv.TxtVoInt(Zemi.ZemiKonfig("STopMarg"))
        SLeftMarg = Konv.TxtVoInt(Zemi.ZemiKonfig("SLeftMarg"))
        SVisinaBar = Konv.TxtVoInt(Zemi.ZemiKonfig("SVisinaBar"))
        SSirinaBar = Konv.TxtVoInt(Zemi.ZemiKonfig("SSirinaBar"))

        ' The S grid repeats the four-value pattern with an S suffix on the keys.
        bBrEtikHorS = Konv.TxtVoInt(Zemi.ZemiKonfig("BrEtikHorS"))
        bBrEtikVertS = Konv.TxtVoInt(Zemi.ZemiKonfig("BrEtikVertS"))
        bEtikHorOffS = Konv.TxtVoInt(Zemi.ZemiKonfig("EtikHorOffS"))
        bEtikVertOffS = Konv.TxtVoInt(Zemi.ZemiKonfig("EtikVertOffS"))

        ' S1 to S7 give seven V and S pairs. No S0 key is read.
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

        ' Four S fonts, for SifArt, ImeArt, Nsl and Cena2, each pair a face with a G-prefixed
        ' size.
        FSifArtS = Konv.ObjVoStr(Zemi.ZemiKonfig("FSifArtS"))
        GFSifArtS = Konv.TxtVoSingle(Zemi.ZemiKonfig("GFSifArtS"))

        FImeArtS = Konv.ObjVoStr(Zemi.ZemiKonfig("FImeArtS"))
        GFImeArtS = Konv.TxtVoSingle(Zemi.ZemiKonfig("GFImeArtS"))

        FNslS = Konv.ObjVoStr(Zemi.ZemiKonfig("FNslS"))
        GFNslS = Konv.TxtVoSingle(Zemi.ZemiKonfig("GFNslS"))

        FCena2S = Konv.ObjVoStr(Zemi.ZemiKonfig("FCena2S"))
        GFCena2S = Konv.TxtVoSingle(Zemi.ZemiKonfig("GFCena2S"))


        ' S style positions are X and Y pairs. Cena1, Cena2, DDV and Parc each have a second pair
        ' whose key adds Nsl, as SCena1X with SCena1NslX.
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

        ' The LANRAVAN grid repeats the four-value pattern. Its margins follow and are read with
        ' TxtVoInt.
        bBrEtikHorLANRAVAN = Konv.TxtVoInt(Zemi.ZemiKonfig("BrEtikHorLANRAVAN"))
        bBrEtikVertLANRAVAN = Konv.TxtVoInt(Zemi.ZemiKonfig("BrEtikVertLANRAVAN"))
        bEtikHorOffLANRAVAN = Konv.TxtVoInt(Zemi.ZemiKonfig("EtikHorOffLANRAVAN"))
        bEtikVertOffLANRAVAN = Konv.TxtVoInt(Zemi.ZemiKonfig("EtikVertOffLANRAVAN"))

        iTMargLANRAVAN = Konv.TxtVoInt(Zemi.ZemiKonfig("TMargLANRAVAN"))
        iLMargLANRAVAN = Konv.TxtVoInt(Zemi.ZemiKonfig("LMargLANRAVAN"))
        ' As with 128B, the LANRAVAN bar values are read as Singles even though the fields start
        ' with i.
        iVisBarLANRAVAN = Konv.TxtVoSingle(Zemi.ZemiKonfig("VisinaBarLANRAVAN"))
        iSirBarLANRAVAN = Konv.TxtVoSingle(Zemi.ZemiKonfig("SirinaBarLANRAVAN"))

        bRectImeSirLANRAVAN = Konv.TxtVoInt(Zemi.ZemiKonfig("RectImeSirLANRAVAN"))
        bRectImeVisLANRAVAN = Konv.TxtVoInt(Zemi.ZemiKonfig("RectImeVisLANRAVAN"))

        ' LANRAVAN has fonts for ImeArt and Kolic, each as a face and a G-prefixed size.
        FontImeArtLANRAVAN = Konv.ObjVoStr(Zemi.ZemiKonfig("FontImeArtLANRAVAN"))
        GFontImeArtLANRAVAN = Konv.TxtVoSingle(Zemi.ZemiKonfig("GFontImeArtLANRAVAN"))

        FontKolicLANRAVAN = Konv.ObjVoStr(Zemi.ZemiKonfig("FontKolicLANRAVAN"))
        GFontKolicLANRAVAN = Konv.TxtVoSingle(Zemi.ZemiKonfig("GFontKolicLANRAVAN"))

        ' Positions ending in MIK are converted with ObjVoInt, the same conversion used for the
        ' 128B positions. The LANRAVAN margins above use TxtVoInt.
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


        ' LANRAVAN2 repeats the LANRAVAN keys with a 2 suffix. It adds positions for Nom, ImePret
        ' and Logo, which the first LANRAVAN style does not read.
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

        iNomMIKX2 = Konv.ObjVoInt(Zemi.ZemiKonfig("NomMIKX2"))
        iNomMIKY2 = Konv.ObjVoInt(Zemi.ZemiKonfig("NomMIKY2"))

        ' PecNomLANRAVAN2 and PecEAN13LANRAVAN2 are text switches for this style only. The main
        ' style's PecEAN13 is a separate field.
        PecNomLANRAVAN2 = Konv.ObjVoStr(Zemi.ZemiKonfig("PecNomLANRAVAN2"))
        PecEAN13LANRAVAN2 = Konv.ObjVoStr(Zemi.ZemiKonfig("PecEAN13LANRAVAN2"))

        ' FontImePretLANRAVAN2 and its RectImePret sizes come from the label configuration.
        ' PecEtikImePretLANRAVAN2, near the top of the constructor, comes from TekParam.ZemiStr.
        FontImePretLANRAVAN2 = Konv.ObjVoStr(Zemi.ZemiKonfig("FontImePretLANRAVAN2"))
        GFontImePretLANRAVAN2 = Konv.TxtVoSingle(Zemi.ZemiKonfig("GFontImePretLANRAVAN2"))
        bRectImePretSirLANRAVAN2 = Konv.TxtVoInt(Zemi.ZemiKonfig("RectImePretSirLANRAVAN2"))
        bRectImePretVisLANRAVAN2 = Konv.TxtVoInt(Zemi.ZemiKonfig("RectImePretVisLANRAVAN2"))
        iImePretMIKX2 = Konv.ObjVoInt(Zemi.ZemiKonfig("ImePretMIKX2"))
        iImePretMIKY2 = Konv.ObjVoInt(Zemi.ZemiKonfig("ImePretMIKY2"))
        iLogoMIKX2 = Konv.ObjVoInt(Zemi.ZemiKonfig("LogoMIKX2"))
        iLogoMIKY2 = Konv.ObjVoInt(Zemi.ZemiKonfig("LogoMIKY2"))


        ' The free-grid counters are fixed at zero here and are not read from the configuration.
        slobBrEtikHor = 0
        slobBrEtikVert = 0

        ' The Kor grid repeats the four-value pattern, followed by its own top and left margins.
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

        ' Kor and RbrKor positions use ObjVoInt, like the MIK and 128B positions.
        iKorX = Konv.ObjVoInt(Zemi.ZemiKonfig("KorX"))
        iKorY = Konv.ObjVoInt(Zemi.ZemiKonfig("KorY"))
        iRbrKorX = Konv.ObjVoInt(Zemi.ZemiKonfig("RbrKorX"))
        iRbrKorY = Konv.ObjVoInt(Zemi.ZemiKonfig("RbrKorY"))

        '--- Etiketa fina maloprodazna

        bBrEtikHorF = Konv.TxtVoInt(Zemi.ZemiKonfig("BrEtikHorF"))
        ' The F grid repeats the four-value pattern with an F suffix on the keys.
        bBrEtikVertF = Konv.TxtVoInt(Zemi.ZemiKonfig("BrEtikVertF"))
        bEtikHorOffF = Konv.TxtVoInt(Zemi.ZemiKonfig("EtikHorOffF"))
        bEtikVertOffF = Konv.TxtVoInt(Zemi.ZemiKonfig("EtikVertOffF"))

        ' F positions follow the main style's key shapes with an F suffix: SifArtLMargF for X and
        ' SifArtYF for Y.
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

        ' The Slika and Tekst positions of the F style are integers. FontTekstF and GFontTekstF
        ' give the face and size used with the Tekst keys.
        iTekstXF = Konv.TxtVoInt(Zemi.ZemiKonfig("TekstXF"))
        iTekstYF = Konv.TxtVoInt(Zemi.ZemiKonfig("TekstYF"))
        FontTekstF = Konv.ObjVoStr(Zemi.ZemiKonfig("FontTekstF"))
        GFontTekstF = Konv.TxtVoSingle(Zemi.ZemiKonfig("GFontTekstF"))

        ' The Sir and Vis values of the F style come in pairs for ImeArt and Tekst and are read as
        ' integers.
        iSirImeArtF = Konv.TxtVoInt(Zemi.ZemiKonfig("SirImeArtF"))
        iVisImeArtF = Konv.TxtVoInt(Zemi.ZemiKonfig("VisImeArtF"))
        iSirTekstF = Konv.TxtVoInt(Zemi.ZemiKonfig("SirTekstF"))
        iVisTekstF = Konv.TxtVoInt(Zemi.ZemiKonfig("VisTekstF"))
        ' OrientF and PecSifArtF are kept as text. The F block reads no separate top-margin key.
        OrientF = Konv.ObjVoStr(Zemi.ZemiKonfig("OrientF"))
        PecSifArtF = Konv.ObjVoStr(Zemi.ZemiKonfig("PecSifArtF"))
        '--- Etiketa goleminka

        iSifArtXG = Konv.TxtVoInt(Zemi.ZemiKonfig("SifArtLMargG"))
        ' G positions follow the main style's key shapes with a G suffix, such as ImeArtLMargG
        ' with ImeArtYG.
        iImeArtXG = Konv.TxtVoInt(Zemi.ZemiKonfig("ImeArtLMargG"))
        iDenariXG = Konv.TxtVoInt(Zemi.ZemiKonfig("DenariLMargG"))
        iPariXG = Konv.TxtVoInt(Zemi.ZemiKonfig("PariLMargG"))
        iSifBarXG = Konv.TxtVoInt(Zemi.ZemiKonfig("SifBarLMargG"))
        ' This key breaks the pattern: iPakuvXG reads PakuvG, while its partner iPakuvYG reads
        ' PakuvYG.
        iPakuvXG = Konv.TxtVoInt(Zemi.ZemiKonfig("PakuvG"))

        iSifArtYG = Konv.TxtVoInt(Zemi.ZemiKonfig("SifArtYG"))
        iImeArtYG = Konv.TxtVoInt(Zemi.ZemiKonfig("ImeArtYG"))
        iDenariYG = Konv.TxtVoInt(Zemi.ZemiKonfig("DenariYG"))
        iPariYG = Konv.TxtVoInt(Zemi.ZemiKonfig("PariYG"))
        iSifBarYG = Konv.TxtVoInt(Zemi.ZemiKonfig("SifBarYG"))
        iPakuvYG = Konv.TxtVoInt(Zemi.ZemiKonfig("PakuvYG"))

        FontImeArtG = Konv.ObjVoStr(Zemi.ZemiKonfig("FontImeArtG"))
        GFontImeArtG = Konv.TxtVoSingle(Zemi.ZemiKonfig("GFontImeArtG"))

        ' FontDenPariG gives one face for two elements, with separate sizes GFontDenG and
        ' GFontPariG.
        FontDenPariG = Konv.ObjVoStr(Zemi.ZemiKonfig("FontDenPariG"))
        GFontDenG = Konv.TxtVoSingle(Zemi.ZemiKonfig("GFontDenG"))
        GFontPariG = Konv.TxtVoSingle(Zemi.ZemiKonfig("GFontPariG"))

        FontSifArtPakuvG = Konv.ObjVoStr(Zemi.ZemiKonfig("FontSifArtPakuvG"))
        GFontSifArtPakuvG = Konv.TxtVoSingle(Zemi.ZemiKonfig("GFontSifArtPakuvG"))

        iSlobTekstXG = Konv.TxtVoInt(Zemi.ZemiKonfig("SlobTekstLMargG"))
        iSlobTekstYG = Konv.TxtVoInt(Zemi.ZemiKonfig("SlobTekstYG"))

        ' The G grid is read after the style's Rect sizes, not before its positions as in other
        ' styles. Each line is an independent assignment, so the order of these reads has no
        ' effect.
        bRectImeSirG = Konv.TxtVoInt(Zemi.ZemiKonfig("RectImeSirG"))
        bRectImeVisG = Konv.TxtVoInt(Zemi.ZemiKonfig("RectImeVisG"))
        bBrEtikHorG = Konv.TxtVoInt(Zemi.ZemiKonfig("BrEtikHorG"))
        bBrEtikVertG = Konv.TxtVoInt(Zemi.ZemiKonfig("BrEtikVertG"))
        bEtikHorOffG = Konv.TxtVoInt(Zemi.ZemiKonfig("EtikHorOffG"))
        bEtikVertOffG = Konv.TxtVoInt(Zemi.ZemiKonfig("EtikVertOffG"))
        bRectDenSirG = Konv.TxtVoInt(Zemi.ZemiKonfig("RectDenSirG"))
        bRectDenVisG = Konv.TxtVoInt(Zemi.ZemiKonfig("RectDenVisG"))


        ' These four text values are stored without trimming or checking in this constructor.
        Prefix_MKProiz = Konv.ObjVoStr(Zemi.ZemiKonfig("Prefix_MKProiz"))
        Prefix_MKZaSite = Konv.ObjVoStr(Zemi.ZemiKonfig("Prefix_MKZaSite"))
        sokriValuta = Konv.ObjVoStr(Zemi.ZemiKonfig("SokriValuta"))
        sokriDeni = Konv.ObjVoStr(Zemi.ZemiKonfig("SokriDeni"))

        ' The price headings come from TekParam, not from the label configuration.
        ImeMalCena = TekParam.CenaNaslov2
        ' The headings do not follow the numbering: ImeMalCena takes CenaNaslov2, ImeDogCena takes
        ' CenaNaslov1 and ImeGotCena takes CenaNaslov3.
        ImeDogCena = TekParam.CenaNaslov1
        ImeGotCena = TekParam.CenaNaslov3
        ImeSpeCena = TekParam.CenaNaslovSpe
        ' Fixed defaults that no configuration key changes: the font size is 9, and the name,
        ' barcode and declaration flags are always Da.
        bDaliCoveckiZnaci = True
        ' This size is fixed at 9 for every style.
        bGoleminaFont = 9
        ' bImeFont takes the same family as fLatMal, TekProm.fontTekNum.
        bImeFont = TekProm.fontTekNum
        ' bOffYPredCovecki already starts at 2 from its field initializer, so this line leaves the
        ' value unchanged.
        bOffYPredCovecki = 2
        bPecIme = DaNe.Da
        bPecBarKod = DaNe.Da
        bPecDekl = DaNe.Da

        ' Each row begins with its own index 0 to 102, so a symbol value can be used directly as
        ' the row number. The remaining six numbers of each row are used as they stand.
        Dim aStartAStir()() As Integer = _
        New Integer()() _
        {New Integer() {0, 1, 2, 4, 2, 8, 2}, _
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
        ' The tables are stored in form fields before PecatiOpst runs, since printing happens at
        ' the end of this constructor.
        aSiteCode = aStartAStir
        ' The start rows carry values 103, 104 and 105, which continue the numbering after row 102
        ' of aSiteCode.
        Dim aStartAStip() As Integer = New Integer() {103, 1, 2, 4, 1, 9, 1}
        ' Each local array is assigned to its field by reference, so the field and the local point
        ' to the same array from here on.
        aStartA = aStartAStip
        Dim aStartBStip() As Integer = New Integer() {104, 1, 2, 4, 1, 7, 1}
        aStartB = aStartBStip
        Dim aStartCStip() As Integer = New Integer() {105, 1, 2, 4, 1, 7, 3}
        aStartC = aStartCStip
        Dim aStopS() As Integer = New Integer() {0, 1, 2, 6, 3, 10, 1}
        aStop = aStopS
        Dim aTermS() As Integer = New Integer() {0, 1, 2, 0, 0, 0, 0}
        aTerm = aTermS
        ' The same numbers as row 100 of aSiteCode.
        Dim aShiftBStip() As Integer = New Integer() {100, 1, 1, 3, 4, 8, 3}
        aShiftB = aShiftBStip
        ' The same numbers as row 99 of aSiteCode.
        Dim aShiftCStip() As Integer = New Integer() {99, 1, 1, 3, 3, 7, 4}
        aShiftC = aShiftCStip

        ' The position in each array is the digit value. LeftHand_Odd(3) is the 7-character
        ' pattern for digit 3 when the parity letter is O, and LeftHand_Even(3) when it is E.
        Dim LeftHand_OddStip() As String = New String() {"0001101", "0011001", "0010011", "0111101", "0100011", "0110001", "0101111", "0111011", "0110111", "0001011"}
        LeftHand_Odd = LeftHand_OddStip
        Dim LeftHand_EvenStip() As String = New String() {"0100111", "0110011", "0011011", "0100001", "0011101", "0111001", "0000101", "0010001", "0001001", "0010111"}
        LeftHand_Even = LeftHand_EvenStip
        ' Each right-hand pattern is the bitwise inverse of the LeftHand_Odd pattern for the same
        ' digit. Each even pattern is the right-hand pattern reversed. Example: digit 0 has odd
        ' "0001101", right "1110010", even "0100111". All patterns are 7 modules wide and indexed
        ' by digit value 0 to 9.
        Dim Right_HandStip() As String = New String() {"1110010", "1100110", "1101100", "1000010", "1011100", "1001110", "1010000", "1000100", "1001000", "1110100"}
        Right_Hand = Right_HandStip
        ' The EAN-13 parity pattern is chosen by the first digit and says which left-hand table (O
        ' = odd, E = even) encodes each of the six left-side digits. Example: first digit 5 gives
        ' "OEEOOE", so the second digit uses LeftHand_Odd, the third and fourth use LeftHand_Even,
        ' and so on.
        Dim ParityStip() As String = New String() {"OOOOOO", "OOEOEE", "OOEEOE", "OOEEEO", "OEOOEE", "OEEOOE", "OEEEOO", "OEOEOE", "OEOEEO", "OEEOEO"}
        ' With a first digit of 0, Parity(0) is all O, so every left-side digit uses LeftHand_Odd.
        Parity = ParityStip
        ' The position of a character in this string is its Code 128 set B value, which is its
        ' ASCII code minus 32. Example: space is 0 and "A" is 33. It covers ASCII 32 to 126, so a
        ' character outside that range has no position here.
        sKarakteri = " !" & """" & "#$%&'()*+,-./0123456789:;<=>?@ABCDEFGHIJKLMNOPQRSTUVWXYZ[\]^_`abcdefghijklmnopqrstuvwxyz{|}~"
        ' Code 128 bar patterns of 11 modules each, indexed by symbol value 0 to 105. Per the
        ' standard, values 103, 104 and 105 are Start A, Start B and Start C. The list order must
        ' stay exactly as given, because the index is the symbol value.
        Dim Code_BStip() As String = _
         New String() {"11011001100", "11001101100", "11001100110", _
                       "10010011000", "10010001100", "10001001100", _
                       "10011001000", "10011000100", "10001100100", _
                       "11001001000", "11001000100", "11000100100", _
                       "10110011100", "10011011100", "10011001110", _
                       "10111001100", "10011101100", "10011100110", _
                       "11001110010", "11001011100", "11001001110", _
                       "11011100100", "11001110100", "11101101110", _
                       "11101001100", "11100101100", "11100100110", _
                       "11101100100", "11100110100", "11100110010", _
                       "11011011000", "11011000110", "11000110110", _
                       "10100011000", "10001011000", "10001000110", _
                       "10110001000", "10001101000", "10001100010", _
                       "11010001000", "11000101000", "11000100010", _
                       "10110111000", "10110001110", "10001101110", _
                       "10111011000", "10111000110", "10001110110", _
                       "11101110110", "11010001110", "11000101110", _
                       "11011101000", "11011100010", "11011101110", _
                       "11101011000", "11101000110", "11100010110", _
                       "11101101000", "11101100010", "11100011010", _
                       "11101111010", "11001000010", "11110001010", _
                       "10100110000", "10100001100", "10010110000", _
                       "10010000110", "10000101100", "10000100110", _
                       "10110010000", "10110000100", "10011010000", _
                       "10011000010", "10000110100", "10000110010", _
                       "11000010010", "11001010000", "11110111010", _
                       "11000010100", "10001111010", "10100111100", _
                       "10010111100", "10010011110", "10111100100", _
                       "10011110100", "10011110010", "11110100100", _
                       "11110010100", "11110010010", "11011011110", _
                       "11011110110", "11110110110", "10101111000", _
                       "10100011110", "10001011110", "10111101000", _
                       "10111100010", "11110101000", "11110100010", _
                       "10111011110", "10111101110", "11101011110", _
                       "11110101110", "11010000100", "11010010000", _
                       "11010011100"}
        ' Code_B holds 106 strings: one per row of aSiteCode, plus one for each start value from
        ' 103 to 105. Any value taken from those rows is therefore a valid index here.
        Code_B = Code_BStip
        ' All position counters start at zero before any entry is built. This covers the shared
        ' counters and the horizontal and vertical counters of every label style.
        iBrojac = 0
        ' The form field iBrojac starts at 0 here. The document constructor uses a local of the
        ' same name that starts at -1, and this constructor tracks its entries with vi instead.
        iBrojacDosegaVkupno = 0
        ' The i-prefixed counters set to zero here are separate fields from the b-prefixed grid
        ' sizes read above. iBrEtikHor starts at 0, while bBrEtikHor holds the configured number
        ' across.
        iBrEtikHor = 0
        iBrEtikVert = 0

        iBrEtikHorFriz = 0
        iBrEtikVertFriz = 0

        iBrEtikHorK = 0
        iBrEtikVertK = 0

        ' The Dek style's counters are named iBrEtikHorDe and iBrEtikVertDe, without the final k.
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

        ' Per-page label counts are the column count times the row count, for example 3 × 8 = 24.
        ' This must run after the configuration reads above, because it multiplies values they
        ' set.
        bBrojacEtik = bBrEtikHor * bBrEtikVert
        ' For example, 2 across and 5 down give bBrojacEtikFriz = 10.
        bBrojacEtikFriz = bBrEtikHorFriz * bBrEtikVertFriz
        bBrojacEtikK = bBrEtikHorK * bBrEtikVertK

        ' iOdEtikBr is also reset to zero before any entry is built.
        iOdEtikBr = 0

        ' The large and medium Latin fonts are hard-coded to Arial Narrow bold at 42 and 21
        ' points. The small fonts use the current program fonts from TekProm.
        fKirGol = New System.Drawing.Font(TekProm.fontTek, 16, Regular)
        ' These assignments replace the fonts made by the field initializers with new ones of the
        ' same face, size and style. fKirGol and fLatMal take whatever TekProm.fontTek and
        ' TekProm.fontTekNum hold at this moment.
        fLatMal = New System.Drawing.Font(TekProm.fontTekNum, 8, Regular)
        fLatGol = New System.Drawing.Font("Arial Narrow", 42, System.Drawing.FontStyle.Bold)
        fLatMid = New System.Drawing.Font("Arial Narrow", 21, System.Drawing.FontStyle.Bold)
        '-------------------------
        bVoForm = VoForma
        ' bVoForm, set on the line above, must be in place before the loop, because the loop reads
        ' bVoForm.SakaPrekin for every entry.
        bKojaEtiketa = sKojaEtiketa
        ' The copy count is converted once and applies equally to every row.
        iiiBrEtik = Konv.ObjVoInt(brEtik)
        ' vi starts one below the first index, so the first increment yields 0. If wTabela has no
        ' rows, vi stays -1 and the final check skips printing.
        vi = -1
        ' The left margin is passed in by the caller and is not read from the configuration.
        bLMarg = Konv.ObjVoInt(LMarg)
        ' Builds one entry per copy of each row. Example: 3 rows with brEtik "2" give entries 0 to
        ' 5 and vi ends at 5. If brEtik converts to 0 or less, the inner loop never runs, vi stays
        ' at -1 and nothing is printed.
        For Each red In wTabela.Rows
            ' The upper bound iiiBrEtik is evaluated once when the For starts, so every row gets
            ' the same number of copies.
            For b = 1 To iiiBrEtik
                ' vi is incremented before the array is resized, so the ReDim bound and the new
                ' entry's index are the same number.
                vi = vi + 1

                ' The array grows by one slot per copy, so its upper bound always equals vi. The
                ' first copy allocates it, and every later copy keeps the earlier entries with
                ' Preserve.
                If KojTekstEtiketa Is Nothing Then
                    ReDim KojTekstEtiketa(vi)
                Else
                    ReDim Preserve KojTekstEtiketa(vi)
                End If

                ' i is a copy of vi and is used only to index the new entry. Both hold the same
                ' value here.
                i = vi
                ' Every entry carries the shop name from TekParam.ImePret as its name text, not a
                ' value from the row. The item code comes from the row's Sifra_Mest column, which
                ' wTabela must contain.
                KojTekstEtiketa(i).bImeart = TekParam.ImePret.Trim()
                ' Sifra_Mest passes through ObjVoStr without Trim, unlike bImeart. Only these two
                ' fields are written. Other fields of the entry, such as the prices the document
                ' constructor fills, are not set by this loop.
                KojTekstEtiketa(i).bSif_bar = Konv.ObjVoStr(red.Item("Sifra_Mest"))

                ' The form's interrupt flag is checked after the entry has been added, so the
                ' entry just built stays in the array. GoTo leaves the copies of the current
                ' row and the remaining rows; the entries built so far are still printed.
                If bVoForm.SakaPrekin Then GoTo Kraj
            Next b
        Next red
' Kraj is reached both when the loops finish and when SakaPrekin causes the jump. Either way, the
' vi check below decides whether to print.
Kraj:

        ' Printing runs from inside the constructor, so creating this form prints the batch at
        ' once. The call happens only when at least one entry was built.
        If vi >= 0 Then PecatiOpst(1)
    End Sub

End Class

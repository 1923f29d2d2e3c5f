' Loads a label print layout by looking up one named setting after another through ZemiOdXML_Nov,
' always with the same ImeXML argument, converting each result with the ObjVo* and TxtVoSingle
' helpers and writing it into a field of the PecEtikNov form. Margins, offsets, positions and box
' sizes are multiplied by 3.937 before they are stored. Font sizes, bar sizes, counts, flags and
' texts are stored as converted. Most settings get a fallback when the converted result is empty
' text or zero, so an empty value and an explicit zero end up the same. The method returns
' nothing; its whole effect is the set of form fields it overwrites, grouped in one block per
' printed element.
Imports System.Drawing.Imaging
Partial Public Class PecEtikNov
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Each assignment reads its own key and does not depend on the others, with one exception:
    ''' bBrojacEtik must stay after both BrEtikHor and BrEtikVert have been read and given their
    ''' fallbacks. Blocks can be reordered freely apart from that. Adding a new element means adding
    ''' a matching block of key reads, usually with the same X, Y, RectW, RectH, Ramka, AlligneH,
    ''' AlligneV, Font, SFont and GFont shape used below.
    ''' </summary>
    Private Sub Koordinati(ByVal ImeXML As String)

        ' A string setting falls back only when ObjVoStr yields exactly empty text. No Trim is
        ' applied here, unlike the three price-display flags further down, so a value made only of
        ' spaces is kept as it is.
        sPrinter = ObjVoStr(ZemiOdXML_Nov(ImeXML, "Printer"))
        If sPrinter = "" Then sPrinter = "ET"

        ' Same pattern as Printer: the fallback "P" replaces only empty text, and any other text
        ' is stored unchanged, whether or not it is a value the rest of the form expects.
        sOrientation = ObjVoStr(ZemiOdXML_Nov(ImeXML, "Orientation"))
        If sOrientation = "" Then sOrientation = "P"

        ' Numeric layout values go through three steps: TxtVoSingle converts the looked-up value
        ' to a number, the number is multiplied by 3.937, and ObjVoSingle converts the product for
        ' the field. A stored 10 therefore becomes 39.37. Margins have no fallback, so zero stays
        ' zero.
        TopMarg = ObjVoSingle(TxtVoSingle(ZemiOdXML_Nov(ImeXML, "TopMarg")) * 3.937)

        ' LeftMarg is scaled the same way as TopMarg. A stored 5 becomes 19.685.
        LeftMarg = ObjVoSingle(TxtVoSingle(ZemiOdXML_Nov(ImeXML, "LeftMarg")) * 3.937)

        ' A zero count is replaced by 1, so the grid always has at least one column from this
        ' line. Only exactly zero is replaced; a negative count from the converter is kept.
        BrEtikHor = ObjVoInt(ZemiOdXML_Nov(ImeXML, "BrEtikHor"))
        If BrEtikHor = 0 Then BrEtikHor = 1

        ' The row count is read the same way as the column count, and zero is replaced by 1.
        BrEtikVert = ObjVoInt(ZemiOdXML_Nov(ImeXML, "BrEtikVert"))
        If BrEtikVert = 0 Then BrEtikVert = 1

        ' Both counts were already forced away from zero just above, so this guard passes whenever
        ' they come from those lines, and bBrojacEtik is set every time. For example, 3 across and
        ' 8 down gives 24, and a layout with neither count gives 1 times 1, which is 1.
        If Not BrEtikHor = 0 AndAlso Not BrEtikVert = 0 Then
            bBrojacEtik = BrEtikHor * BrEtikVert
        End If

        ' The offsets between labels are scaled like the margins and have no fallback, so zero is
        ' kept as a real value. A stored 2.5 becomes 9.8425.
        EtikHorOff = ObjVoSingle(TxtVoSingle(ZemiOdXML_Nov(ImeXML, "EtikHorOff")) * 3.937)

        EtikVertOff = ObjVoSingle(TxtVoSingle(ZemiOdXML_Nov(ImeXML, "EtikVertOff")) * 3.937)


        ' LogoPec, EtikRamka and LogoFile have no fallback, so they stay as empty text when the
        ' converter returns empty. Code that reads them later sees empty text, not a default flag.
        LogoPec = ObjVoStr(ZemiOdXML_Nov(ImeXML, "LogoPec"))

        EtikRamka = ObjVoStr(ZemiOdXML_Nov(ImeXML, "EtikRamka"))

        LogoFile = ObjVoStr(ZemiOdXML_Nov(ImeXML, "LogoFile"))

        ' Logo position values are scaled and keep zero, so a logo with no position keys ends at
        ' 0, 0.
        LogoX = ObjVoSingle(TxtVoSingle(ZemiOdXML_Nov(ImeXML, "LogoX")) * 3.937)

        LogoY = ObjVoSingle(TxtVoSingle(ZemiOdXML_Nov(ImeXML, "LogoY")) * 3.937)

        ' The fallback is applied after scaling, so it is already in the scaled unit. An empty or
        ' zero LogoSir gives 24, but a stored 24 gives 94.488. To end up with 24 through the
        ' stored value, it would have to be about 6.096. This rule holds for every RectW, RectH,
        ' Sir and Vis fallback below.
        LogoSir = ObjVoSingle(TxtVoSingle(ZemiOdXML_Nov(ImeXML, "LogoSir")) * 3.937)
        If LogoSir = 0 Then LogoSir = 24

        ' LogoVis uses the same rule as LogoSir: its fallback of 24 bypasses the 3.937 factor.
        LogoVis = ObjVoSingle(TxtVoSingle(ZemiOdXML_Nov(ImeXML, "LogoVis")) * 3.937)
        If LogoVis = 0 Then LogoVis = 24


        ' Element print flags in the earlier blocks (name, price, old price, article code,
        ' barcode) fall back to "D". Most blocks from FirmaPec onward fall back to "N" instead, so
        ' a new block should pick its default deliberately.
        ImePec = ObjVoStr(ZemiOdXML_Nov(ImeXML, "ImePec"))
        If ImePec = "" Then ImePec = "D"

        ' The name box origin is scaled and keeps zero. A stored 12 becomes 47.244.
        ImeX = ObjVoSingle(TxtVoSingle(ZemiOdXML_Nov(ImeXML, "ImeX")) * 3.937)

        ImeY = ObjVoSingle(TxtVoSingle(ZemiOdXML_Nov(ImeXML, "ImeY")) * 3.937)

        ' The default box size of 240 by 40 is in scaled units. A stored width of 60 gives 236.22,
        ' which is close to but not equal to the fallback.
        ImeRectW = ObjVoSingle(TxtVoSingle(ZemiOdXML_Nov(ImeXML, "ImeRectW")) * 3.937)
        If ImeRectW = 0 Then ImeRectW = 240

        ImeRectH = ObjVoSingle(TxtVoSingle(ZemiOdXML_Nov(ImeXML, "ImeRectH")) * 3.937)
        If ImeRectH = 0 Then ImeRectH = 40

        ' The name frame flag has no fallback and stays empty when nothing is set, like every
        ' PecRamka key in this method.
        ImePecRamka = ObjVoStr(ZemiOdXML_Nov(ImeXML, "ImePecRamka"))

        ' Horizontal alignment falls back to "L" and vertical alignment to "T" for the name. The
        ' price block below uses "R" horizontally, and the declaration block uses "B" vertically.
        ImeAlligneH = ObjVoStr(ZemiOdXML_Nov(ImeXML, "ImeAlligneH"))
        If ImeAlligneH = "" Then ImeAlligneH = "L"

        ImeAlligneV = ObjVoStr(ZemiOdXML_Nov(ImeXML, "ImeAlligneV"))
        If ImeAlligneV = "" Then ImeAlligneV = "T"

        ' The font face fallback is a literal family name, stored as text. Nothing here checks
        ' that the font exists.
        ImeFont = ObjVoStr(ZemiOdXML_Nov(ImeXML, "ImeFont"))
        If ImeFont = "" Then ImeFont = "Mac C Swiss"

        ' Style letters are stored as single-letter text with their own fallbacks. This block uses
        ' "R", the price amount uses "B", and most later blocks use "S".
        ImeSFont = ObjVoStr(ZemiOdXML_Nov(ImeXML, "ImeSFont"))
        If ImeSFont = "" Then ImeSFont = "R"

        ' ImeGFont is one of only two font sizes read with ObjVoSingle directly, without
        ' TxtVoSingle and without the 3.937 factor. The other is DeklGFont. The remaining GFont
        ' keys go through ObjVoInt. A zero size becomes 9.
        ImeGFont = ObjVoSingle(ZemiOdXML_Nov(ImeXML, "ImeGFont"))
        If ImeGFont = 0 Then ImeGFont = 9

        ' CenaPec falls back to "D". CenaValuta has no fallback and may stay empty.
        CenaPec = ObjVoStr(ZemiOdXML_Nov(ImeXML, "CenaPec"))
        If CenaPec = "" Then CenaPec = "D"

        CenaValuta = ObjVoStr(ZemiOdXML_Nov(ImeXML, "CenaValuta"))

        ' CenaDecimali is an integer with no fallback, so zero decimals is a valid stored result.
        CenaDecimali = ObjVoInt(ZemiOdXML_Nov(ImeXML, "CenaDecimali"))

        ' The main price amount box starts here. Its position is scaled and keeps zero, like the
        ' other element origins.
        DenariX = ObjVoSingle(TxtVoSingle(ZemiOdXML_Nov(ImeXML, "DenariX")) * 3.937)

        DenariY = ObjVoSingle(TxtVoSingle(ZemiOdXML_Nov(ImeXML, "DenariY")) * 3.937)

        ' The price amount box falls back to 200 by 40 in scaled units. It is wider than the
        ' currency and secondary-amount boxes, which fall back to 60.
        DenariRectW = ObjVoSingle(TxtVoSingle(ZemiOdXML_Nov(ImeXML, "DenariRectW")) * 3.937)
        If DenariRectW = 0 Then DenariRectW = 200

        DenariRectH = ObjVoSingle(TxtVoSingle(ZemiOdXML_Nov(ImeXML, "DenariRectH")) * 3.937)
        If DenariRectH = 0 Then DenariRectH = 40

        ' The price amount is the only text in the first part of the method whose horizontal
        ' alignment falls back to "R". The E-prefixed copy further down does the same.
        DenariAlligneH = ObjVoStr(ZemiOdXML_Nov(ImeXML, "DenariAlligneH"))
        If DenariAlligneH = "" Then DenariAlligneH = "R"

        DenariAlligneV = ObjVoStr(ZemiOdXML_Nov(ImeXML, "DenariAlligneV"))
        If DenariAlligneV = "" Then DenariAlligneV = "T"

        DenariFont = ObjVoStr(ZemiOdXML_Nov(ImeXML, "DenariFont"))
        If DenariFont = "" Then DenariFont = "Tahoma"

        DenariSFont = ObjVoStr(ZemiOdXML_Nov(ImeXML, "DenariSFont"))
        If DenariSFont = "" Then DenariSFont = "B"

        ' The amount font size is read as an integer through ObjVoInt, so a fractional stored size
        ' cannot survive as it can for ImeGFont. Zero becomes 24.
        DenariGFont = ObjVoInt(ZemiOdXML_Nov(ImeXML, "DenariGFont"))
        If DenariGFont = 0 Then DenariGFont = 24


        ' These three flags are the only settings trimmed after conversion, along with their
        ' E-prefixed copies. A stored " D " becomes "D". They have no fallback, so empty stays
        ' empty.
        OdvoiPariVal = ObjVoStr(ZemiOdXML_Nov(ImeXML, "OdvoiPariVal")).Trim

        PariPrikDali = ObjVoStr(ZemiOdXML_Nov(ImeXML, "PariPrikDali")).Trim

        ValutaPrikDali = ObjVoStr(ZemiOdXML_Nov(ImeXML, "ValutaPrikDali")).Trim

        ' The secondary amount box is laid out like the main one, with a scaled, zero-keeping
        ' origin.
        PariX = ObjVoSingle(TxtVoSingle(ZemiOdXML_Nov(ImeXML, "PariX")) * 3.937)

        PariY = ObjVoSingle(TxtVoSingle(ZemiOdXML_Nov(ImeXML, "PariY")) * 3.937)

        ' The secondary amount box falls back to 60 by 40 in scaled units.
        PariRectW = ObjVoSingle(TxtVoSingle(ZemiOdXML_Nov(ImeXML, "PariRectW")) * 3.937)
        If PariRectW = 0 Then PariRectW = 60

        PariRectH = ObjVoSingle(TxtVoSingle(ZemiOdXML_Nov(ImeXML, "PariRectH")) * 3.937)
        If PariRectH = 0 Then PariRectH = 40

        ' The secondary amount block falls back to "L" and "T" alignment, with Tahoma bold, size
        ' 12, matching the currency block that follows.
        PariAlligneH = ObjVoStr(ZemiOdXML_Nov(ImeXML, "PariAlligneH"))
        If PariAlligneH = "" Then PariAlligneH = "L"

        PariAlligneV = ObjVoStr(ZemiOdXML_Nov(ImeXML, "PariAlligneV"))
        If PariAlligneV = "" Then PariAlligneV = "T"

        PariFont = ObjVoStr(ZemiOdXML_Nov(ImeXML, "PariFont"))
        If PariFont = "" Then PariFont = "Tahoma"

        PariSFont = ObjVoStr(ZemiOdXML_Nov(ImeXML, "PariSFont"))
        If PariSFont = "" Then PariSFont = "B"

        PariGFont = ObjVoInt(ZemiOdXML_Nov(ImeXML, "PariGFont"))
        If PariGFont = 0 Then PariGFont = 12

        ' The currency block mirrors the secondary amount block key for key, with identical
        ' fallbacks. A change to one set of defaults usually needs the same change in the other.
        ValutaX = ObjVoSingle(TxtVoSingle(ZemiOdXML_Nov(ImeXML, "ValutaX")) * 3.937)

        ValutaY = ObjVoSingle(TxtVoSingle(ZemiOdXML_Nov(ImeXML, "ValutaY")) * 3.937)

        ' The currency box falls back to 60 by 40 in scaled units, the same as the secondary
        ' amount box.
        ValutaRectW = ObjVoSingle(TxtVoSingle(ZemiOdXML_Nov(ImeXML, "ValutaRectW")) * 3.937)
        If ValutaRectW = 0 Then ValutaRectW = 60

        ValutaRectH = ObjVoSingle(TxtVoSingle(ZemiOdXML_Nov(ImeXML, "ValutaRectH")) * 3.937)
        If ValutaRectH = 0 Then ValutaRectH = 40

        ValutaAlligneH = ObjVoStr(ZemiOdXML_Nov(ImeXML, "ValutaAlligneH"))
        If ValutaAlligneH = "" Then ValutaAlligneH = "L"

        ValutaAlligneV = ObjVoStr(ZemiOdXML_Nov(ImeXML, "ValutaAlligneV"))
        If ValutaAlligneV = "" Then ValutaAlligneV = "T"

        ValutaFont = ObjVoStr(ZemiOdXML_Nov(ImeXML, "ValutaFont"))
        If ValutaFont = "" Then ValutaFont = "Tahoma"

        ValutaSFont = ObjVoStr(ZemiOdXML_Nov(ImeXML, "ValutaSFont"))
        If ValutaSFont = "" Then ValutaSFont = "B"

        ValutaGFont = ObjVoInt(ZemiOdXML_Nov(ImeXML, "ValutaGFont"))
        If ValutaGFont = 0 Then ValutaGFont = 12


        ' The old-price block falls back to "D" for printing and to an 80 by 20 box, the same
        ' fallback size most later text blocks use.
        StCenaPec = ObjVoStr(ZemiOdXML_Nov(ImeXML, "StCenaPec"))
        If StCenaPec = "" Then StCenaPec = "D"

        StCenaX = ObjVoSingle(TxtVoSingle(ZemiOdXML_Nov(ImeXML, "StCenaX")) * 3.937)

        StCenaY = ObjVoSingle(TxtVoSingle(ZemiOdXML_Nov(ImeXML, "StCenaY")) * 3.937)

        StCenaRectW = ObjVoSingle(TxtVoSingle(ZemiOdXML_Nov(ImeXML, "StCenaRectW")) * 3.937)
        If StCenaRectW = 0 Then StCenaRectW = 80

        StCenaRectH = ObjVoSingle(TxtVoSingle(ZemiOdXML_Nov(ImeXML, "StCenaRectH")) * 3.937)
        If StCenaRectH = 0 Then StCenaRectH = 20

        ' The old-price frame flag has no fallback, like the other Ramka keys.
        StCenaPecRamka = ObjVoStr(ZemiOdXML_Nov(ImeXML, "StCenaPecRamka"))

        StCenaAlligneH = ObjVoStr(ZemiOdXML_Nov(ImeXML, "StCenaAlligneH"))
        If StCenaAlligneH = "" Then StCenaAlligneH = "L"

        StCenaAlligneV = ObjVoStr(ZemiOdXML_Nov(ImeXML, "StCenaAlligneV"))
        If StCenaAlligneV = "" Then StCenaAlligneV = "T"

        StCenaFont = ObjVoStr(ZemiOdXML_Nov(ImeXML, "StCenaFont"))
        If StCenaFont = "" Then StCenaFont = "Tahoma"

        StCenaSFont = ObjVoStr(ZemiOdXML_Nov(ImeXML, "StCenaSFont"))
        ' The old-price style falls back to "S", unlike the "B" used for the main amount blocks.
        If StCenaSFont = "" Then StCenaSFont = "S"

        StCenaGFont = ObjVoInt(ZemiOdXML_Nov(ImeXML, "StCenaGFont"))
        If StCenaGFont = 0 Then StCenaGFont = 11

        ' Only empty text triggers the fallback pattern. Any non-empty pattern from the layout is
        ' stored as is, without a check.
        StCenaFormat = ObjVoStr(ZemiOdXML_Nov(ImeXML, "StCenaFormat"))
        If StCenaFormat = "" Then StCenaFormat = "###,###,###0.00"

        ' DeklPec has no fallback, unlike the neighbouring print flags, so an empty value stays
        ' empty rather than becoming "D" or "N".
        DeklPec = ObjVoStr(ZemiOdXML_Nov(ImeXML, "DeklPec"))

        DeklX = ObjVoSingle(TxtVoSingle(ZemiOdXML_Nov(ImeXML, "DeklX")) * 3.937)

        DeklY = ObjVoSingle(TxtVoSingle(ZemiOdXML_Nov(ImeXML, "DeklY")) * 3.937)

        ' The declaration box falls back to 210 by 40 in scaled units.
        DeklRectW = ObjVoSingle(TxtVoSingle(ZemiOdXML_Nov(ImeXML, "DeklRectW")) * 3.937)
        If DeklRectW = 0 Then DeklRectW = 210

        DeklRectH = ObjVoSingle(TxtVoSingle(ZemiOdXML_Nov(ImeXML, "DeklRectH")) * 3.937)
        If DeklRectH = 0 Then DeklRectH = 40

        DeklPecRamka = ObjVoStr(ZemiOdXML_Nov(ImeXML, "DeklPecRamka"))

        DeklAlligneH = ObjVoStr(ZemiOdXML_Nov(ImeXML, "DeklAlligneH"))
        If DeklAlligneH = "" Then DeklAlligneH = "L"

        DeklAlligneV = ObjVoStr(ZemiOdXML_Nov(ImeXML, "DeklAlligneV"))
        ' The declaration block is the only one whose vertical alignment falls back to "B"; the
        ' other blocks use "T".
        If DeklAlligneV = "" Then DeklAlligneV = "B"

        DeklFont = ObjVoStr(ZemiOdXML_Nov(ImeXML, "DeklFont"))
        If DeklFont = "" Then DeklFont = "Mac C Swiss"

        DeklSFont = ObjVoStr(ZemiOdXML_Nov(ImeXML, "DeklSFont"))
        If DeklSFont = "" Then DeklSFont = "R"

        ' Like ImeGFont, this size is read with ObjVoSingle alone and is not scaled. Zero becomes
        ' 7.
        DeklGFont = ObjVoSingle(ZemiOdXML_Nov(ImeXML, "DeklGFont"))
        If DeklGFont = 0 Then DeklGFont = 7

        ' The article-code block reads only a position and font settings. It has no box size,
        ' frame or alignment keys, unlike most text blocks.
        SifArtPec = ObjVoStr(ZemiOdXML_Nov(ImeXML, "SifArtPec"))
        If SifArtPec = "" Then SifArtPec = "D"

        SifArtX = ObjVoSingle(TxtVoSingle(ZemiOdXML_Nov(ImeXML, "SifArtX")) * 3.937)

        SifArtY = ObjVoSingle(TxtVoSingle(ZemiOdXML_Nov(ImeXML, "SifArtY")) * 3.937)

        SifArtFont = ObjVoStr(ZemiOdXML_Nov(ImeXML, "SifArtFont"))
        If SifArtFont = "" Then SifArtFont = "Tahoma"

        SifArtSFont = ObjVoStr(ZemiOdXML_Nov(ImeXML, "SifArtSFont"))
        If SifArtSFont = "" Then SifArtSFont = "R"

        SifArtGFont = ObjVoInt(ZemiOdXML_Nov(ImeXML, "SifArtGFont"))
        If SifArtGFont = 0 Then SifArtGFont = 7

        ' The barcode block combines a scaled position with unscaled bar settings.
        BarKodPec = ObjVoStr(ZemiOdXML_Nov(ImeXML, "BarKodPec"))
        If BarKodPec = "" Then BarKodPec = "D"

        BarKodX = ObjVoSingle(TxtVoSingle(ZemiOdXML_Nov(ImeXML, "BarKodX")) * 3.937)

        BarKodY = ObjVoSingle(TxtVoSingle(ZemiOdXML_Nov(ImeXML, "BarKodY")) * 3.937)

        ' The barcode text size is an integer with a fallback of 8. Its key name puts GFont first,
        ' unlike the other size keys.
        GFontBarKod = ObjVoInt(ZemiOdXML_Nov(ImeXML, "GFontBarKod"))
        If GFontBarKod = 0 Then GFontBarKod = 8

        ' BarKodTip has no fallback and stays empty when nothing is set.
        BarKodTip = ObjVoStr(ZemiOdXML_Nov(ImeXML, "BarKodTip"))

        ' Bar width and height are read with ObjVoSingle directly and are not multiplied by 3.937.
        ' Zero becomes 1 for the width and 20 for the height, so these fallbacks are in the stored
        ' unit itself.
        SirinaBar = ObjVoSingle(ZemiOdXML_Nov(ImeXML, "SirinaBar"))
        If SirinaBar = 0 Then SirinaBar = 1

        VisinaBar = ObjVoSingle(ZemiOdXML_Nov(ImeXML, "VisinaBar"))
        If VisinaBar = 0 Then VisinaBar = 20

        ' BarKodBroj falls back to "D" on empty text, the same as the other barcode flags.
        BarKodBroj = ObjVoStr(ZemiOdXML_Nov(ImeXML, "BarKodBroj"))
        If BarKodBroj = "" Then BarKodBroj = "D"

        ' The firm block reads a point and font settings, with no box. Its print flag falls back
        ' to "N".
        FirmaPec = ObjVoStr(ZemiOdXML_Nov(ImeXML, "FirmaPec"))
        If FirmaPec = "" Then FirmaPec = "N"

        FirmaX = ObjVoSingle(TxtVoSingle(ZemiOdXML_Nov(ImeXML, "FirmaX")) * 3.937)

        FirmaY = ObjVoSingle(TxtVoSingle(ZemiOdXML_Nov(ImeXML, "FirmaY")) * 3.937)

        FirmaFont = ObjVoStr(ZemiOdXML_Nov(ImeXML, "FirmaFont"))
        If FirmaFont = "" Then FirmaFont = "Mac C Swiss"


        FirmaGFont = ObjVoInt(ZemiOdXML_Nov(ImeXML, "FirmaGFont"))
        If FirmaGFont = 0 Then FirmaGFont = 12

        ' FirmaSFont has no fallback, unlike the other style keys, so an empty style is passed on
        ' as empty text.
        FirmaSFont = ObjVoStr(ZemiOdXML_Nov(ImeXML, "FirmaSFont"))

        ' The free-text block follows the common box layout and falls back to not printing ("N").
        TekstPec = ObjVoStr(ZemiOdXML_Nov(ImeXML, "TekstPec"))
        If TekstPec = "" Then TekstPec = "N"

        TekstX = ObjVoSingle(TxtVoSingle(ZemiOdXML_Nov(ImeXML, "TekstX")) * 3.937)

        TekstY = ObjVoSingle(TxtVoSingle(ZemiOdXML_Nov(ImeXML, "TekstY")) * 3.937)

        TekstRectW = ObjVoSingle(TxtVoSingle(ZemiOdXML_Nov(ImeXML, "TekstRectW")) * 3.937)
        If TekstRectW = 0 Then TekstRectW = 80

        TekstRectH = ObjVoSingle(TxtVoSingle(ZemiOdXML_Nov(ImeXML, "TekstRectH")) * 3.937)
        If TekstRectH = 0 Then TekstRectH = 20

        TekstPecRamka = ObjVoStr(ZemiOdXML_Nov(ImeXML, "TekstPecRamka"))

        TekstAlligneH = ObjVoStr(ZemiOdXML_Nov(ImeXML, "TekstAlligneH"))
        If TekstAlligneH = "" Then TekstAlligneH = "L"

        TekstAlligneV = ObjVoStr(ZemiOdXML_Nov(ImeXML, "TekstAlligneV"))
        If TekstAlligneV = "" Then TekstAlligneV = "T"

        TekstFont = ObjVoStr(ZemiOdXML_Nov(ImeXML, "TekstFont"))
        If TekstFont = "" Then TekstFont = "Tahoma"

        TekstSFont = ObjVoStr(ZemiOdXML_Nov(ImeXML, "TekstSFont"))
        If TekstSFont = "" Then TekstSFont = "S"

        TekstGFont = ObjVoInt(ZemiOdXML_Nov(ImeXML, "TekstGFont"))
        If TekstGFont = 0 Then TekstGFont = 11

        ' TekstPred has no fallback and may stay empty.
        TekstPred = ObjVoStr(ZemiOdXML_Nov(ImeXML, "TekstPred"))

        ' The Podg block repeats the free-text box layout and defaults: "N", 80 by 20 scaled
        ' units, "L" and "T" alignment, Tahoma, "S", size 11.
        PodgPec = ObjVoStr(ZemiOdXML_Nov(ImeXML, "PodgPec"))
        If PodgPec = "" Then PodgPec = "N"

        PodgX = ObjVoSingle(TxtVoSingle(ZemiOdXML_Nov(ImeXML, "PodgX")) * 3.937)

        PodgY = ObjVoSingle(TxtVoSingle(ZemiOdXML_Nov(ImeXML, "PodgY")) * 3.937)

        PodgRectW = ObjVoSingle(TxtVoSingle(ZemiOdXML_Nov(ImeXML, "PodgRectW")) * 3.937)
        If PodgRectW = 0 Then PodgRectW = 80

        PodgRectH = ObjVoSingle(TxtVoSingle(ZemiOdXML_Nov(ImeXML, "PodgRectH")) * 3.937)
        If PodgRectH = 0 Then PodgRectH = 20

        PodgPecRamka = ObjVoStr(ZemiOdXML_Nov(ImeXML, "PodgPecRamka"))

        PodgAlligneH = ObjVoStr(ZemiOdXML_Nov(ImeXML, "PodgAlligneH"))
        If PodgAlligneH = "" Then PodgAlligneH = "L"

        PodgAlligneV = ObjVoStr(ZemiOdXML_Nov(ImeXML, "PodgAlligneV"))
        If PodgAlligneV = "" Then PodgAlligneV = "T"

        PodgFont = ObjVoStr(ZemiOdXML_Nov(ImeXML, "PodgFont"))
        If PodgFont = "" Then PodgFont = "Tahoma"

        PodgSFont = ObjVoStr(ZemiOdXML_Nov(ImeXML, "PodgSFont"))
        If PodgSFont = "" Then PodgSFont = "S"

        PodgGFont = ObjVoInt(ZemiOdXML_Nov(ImeXML, "PodgGFont"))
        If PodgGFont = 0 Then PodgGFont = 11


        ' The second logo mirrors the first: no fallback for its flag or file, and a scaled
        ' position that keeps zero.
        Logo2Pec = ObjVoStr(ZemiOdXML_Nov(ImeXML, "Logo2Pec"))

        Logo2File = ObjVoStr(ZemiOdXML_Nov(ImeXML, "Logo2File"))

        Logo2X = ObjVoSingle(TxtVoSingle(ZemiOdXML_Nov(ImeXML, "Logo2X")) * 3.937)

        Logo2Y = ObjVoSingle(TxtVoSingle(ZemiOdXML_Nov(ImeXML, "Logo2Y")) * 3.937)

        ' As with the first logo, the 24 by 24 fallback for the second logo is in scaled units, so
        ' it does not pass through the 3.937 factor.
        Logo2Sir = ObjVoSingle(TxtVoSingle(ZemiOdXML_Nov(ImeXML, "Logo2Sir")) * 3.937)
        If Logo2Sir = 0 Then Logo2Sir = 24

        Logo2Vis = ObjVoSingle(TxtVoSingle(ZemiOdXML_Nov(ImeXML, "Logo2Vis")) * 3.937)
        If Logo2Vis = 0 Then Logo2Vis = 24

        ' Podelba3 and Podelba4 are identical blocks apart from their key suffixes. Each also
        ' reads its own TekstPred3 or TekstPred4 text with no fallback.
        Podelba3Pec = ObjVoStr(ZemiOdXML_Nov(ImeXML, "Podelba3Pec"))
        If Podelba3Pec = "" Then Podelba3Pec = "N"

        Podelba3X = ObjVoSingle(TxtVoSingle(ZemiOdXML_Nov(ImeXML, "Podelba3X")) * 3.937)

        Podelba3Y = ObjVoSingle(TxtVoSingle(ZemiOdXML_Nov(ImeXML, "Podelba3Y")) * 3.937)

        Podelba3RectW = ObjVoSingle(TxtVoSingle(ZemiOdXML_Nov(ImeXML, "Podelba3RectW")) * 3.937)
        If Podelba3RectW = 0 Then Podelba3RectW = 80

        Podelba3RectH = ObjVoSingle(TxtVoSingle(ZemiOdXML_Nov(ImeXML, "Podelba3RectH")) * 3.937)
        If Podelba3RectH = 0 Then Podelba3RectH = 20

        Podelba3PecRamka = ObjVoStr(ZemiOdXML_Nov(ImeXML, "Podelba3PecRamka"))

        Podelba3AlligneH = ObjVoStr(ZemiOdXML_Nov(ImeXML, "Podelba3AlligneH"))
        If Podelba3AlligneH = "" Then Podelba3AlligneH = "L"

        Podelba3AlligneV = ObjVoStr(ZemiOdXML_Nov(ImeXML, "Podelba3AlligneV"))
        If Podelba3AlligneV = "" Then Podelba3AlligneV = "T"

        Podelba3Font = ObjVoStr(ZemiOdXML_Nov(ImeXML, "Podelba3Font"))
        If Podelba3Font = "" Then Podelba3Font = "Tahoma"

        Podelba3SFont = ObjVoStr(ZemiOdXML_Nov(ImeXML, "Podelba3SFont"))
        If Podelba3SFont = "" Then Podelba3SFont = "S"

        Podelba3GFont = ObjVoInt(ZemiOdXML_Nov(ImeXML, "Podelba3GFont"))
        If Podelba3GFont = 0 Then Podelba3GFont = 11

        ' TekstPred3 has no fallback and may stay empty.
        TekstPred3 = ObjVoStr(ZemiOdXML_Nov(ImeXML, "TekstPred3"))

        ' Podelba4 repeats the Podelba3 block with its own keys and the same fallbacks.
        Podelba4Pec = ObjVoStr(ZemiOdXML_Nov(ImeXML, "Podelba4Pec"))
        If Podelba4Pec = "" Then Podelba4Pec = "N"

        Podelba4X = ObjVoSingle(TxtVoSingle(ZemiOdXML_Nov(ImeXML, "Podelba4X")) * 3.937)

        Podelba4Y = ObjVoSingle(TxtVoSingle(ZemiOdXML_Nov(ImeXML, "Podelba4Y")) * 3.937)

        Podelba4RectW = ObjVoSingle(TxtVoSingle(ZemiOdXML_Nov(ImeXML, "Podelba4RectW")) * 3.937)
        If Podelba4RectW = 0 Then Podelba4RectW = 80

        Podelba4RectH = ObjVoSingle(TxtVoSingle(ZemiOdXML_Nov(ImeXML, "Podelba4RectH")) * 3.937)
        If Podelba4RectH = 0 Then Podelba4RectH = 20

        Podelba4PecRamka = ObjVoStr(ZemiOdXML_Nov(ImeXML, "Podelba4PecRamka"))

        Podelba4AlligneH = ObjVoStr(ZemiOdXML_Nov(ImeXML, "Podelba4AlligneH"))
        If Podelba4AlligneH = "" Then Podelba4AlligneH = "L"

        Podelba4AlligneV = ObjVoStr(ZemiOdXML_Nov(ImeXML, "Podelba4AlligneV"))
        If Podelba4AlligneV = "" Then Podelba4AlligneV = "T"

        Podelba4Font = ObjVoStr(ZemiOdXML_Nov(ImeXML, "Podelba4Font"))
        If Podelba4Font = "" Then Podelba4Font = "Tahoma"

        Podelba4SFont = ObjVoStr(ZemiOdXML_Nov(ImeXML, "Podelba4SFont"))
        If Podelba4SFont = "" Then Podelba4SFont = "S"

        Podelba4GFont = ObjVoInt(ZemiOdXML_Nov(ImeXML, "Podelba4GFont"))
        If Podelba4GFont = 0 Then Podelba4GFont = 11

        TekstPred4 = ObjVoStr(ZemiOdXML_Nov(ImeXML, "TekstPred4"))

        ' The RokSpec block has the common box layout. It also reads two surrounding texts and
        ' RokNeogr, none of which has a fallback.
        RokSpecPec = ObjVoStr(ZemiOdXML_Nov(ImeXML, "RokSpecPec"))
        If RokSpecPec = "" Then RokSpecPec = "N"

        RokSpecX = ObjVoSingle(TxtVoSingle(ZemiOdXML_Nov(ImeXML, "RokSpecX")) * 3.937)

        RokSpecY = ObjVoSingle(TxtVoSingle(ZemiOdXML_Nov(ImeXML, "RokSpecY")) * 3.937)

        RokSpecRectW = ObjVoSingle(TxtVoSingle(ZemiOdXML_Nov(ImeXML, "RokSpecRectW")) * 3.937)
        If RokSpecRectW = 0 Then RokSpecRectW = 80

        RokSpecRectH = ObjVoSingle(TxtVoSingle(ZemiOdXML_Nov(ImeXML, "RokSpecRectH")) * 3.937)
        If RokSpecRectH = 0 Then RokSpecRectH = 20

        RokSpecPecRamka = ObjVoStr(ZemiOdXML_Nov(ImeXML, "RokSpecPecRamka"))

        RokSpecAlligneH = ObjVoStr(ZemiOdXML_Nov(ImeXML, "RokSpecAlligneH"))
        If RokSpecAlligneH = "" Then RokSpecAlligneH = "L"

        RokSpecAlligneV = ObjVoStr(ZemiOdXML_Nov(ImeXML, "RokSpecAlligneV"))
        If RokSpecAlligneV = "" Then RokSpecAlligneV = "T"

        RokSpecFont = ObjVoStr(ZemiOdXML_Nov(ImeXML, "RokSpecFont"))
        If RokSpecFont = "" Then RokSpecFont = "Tahoma"

        RokSpecSFont = ObjVoStr(ZemiOdXML_Nov(ImeXML, "RokSpecSFont"))
        If RokSpecSFont = "" Then RokSpecSFont = "S"

        RokSpecGFont = ObjVoInt(ZemiOdXML_Nov(ImeXML, "RokSpecGFont"))
        If RokSpecGFont = 0 Then RokSpecGFont = 11

        ' The before and after texts are read as separate keys. Both stay empty when nothing is
        ' set.
        RokSpecTekstPred = ObjVoStr(ZemiOdXML_Nov(ImeXML, "RokSpecTekstPred"))
        RokSpecTekstPo = ObjVoStr(ZemiOdXML_Nov(ImeXML, "RokSpecTekstPo"))

        RokNeogr = ObjVoStr(ZemiOdXML_Nov(ImeXML, "RokNeogr"))

        ' The SifKup block has the common box layout, plus its own TekstPred key with no fallback.
        SifKupPec = ObjVoStr(ZemiOdXML_Nov(ImeXML, "SifKupPec"))
        If SifKupPec = "" Then SifKupPec = "N"

        SifKupX = ObjVoSingle(TxtVoSingle(ZemiOdXML_Nov(ImeXML, "SifKupX")) * 3.937)

        SifKupY = ObjVoSingle(TxtVoSingle(ZemiOdXML_Nov(ImeXML, "SifKupY")) * 3.937)

        SifKupRectW = ObjVoSingle(TxtVoSingle(ZemiOdXML_Nov(ImeXML, "SifKupRectW")) * 3.937)
        If SifKupRectW = 0 Then SifKupRectW = 80

        SifKupRectH = ObjVoSingle(TxtVoSingle(ZemiOdXML_Nov(ImeXML, "SifKupRectH")) * 3.937)
        If SifKupRectH = 0 Then SifKupRectH = 20

        SifKupPecRamka = ObjVoStr(ZemiOdXML_Nov(ImeXML, "SifKupPecRamka"))

        SifKupAlligneH = ObjVoStr(ZemiOdXML_Nov(ImeXML, "SifKupAlligneH"))
        If SifKupAlligneH = "" Then SifKupAlligneH = "L"

        SifKupAlligneV = ObjVoStr(ZemiOdXML_Nov(ImeXML, "SifKupAlligneV"))
        If SifKupAlligneV = "" Then SifKupAlligneV = "T"

        SifKupFont = ObjVoStr(ZemiOdXML_Nov(ImeXML, "SifKupFont"))
        If SifKupFont = "" Then SifKupFont = "Tahoma"

        SifKupSFont = ObjVoStr(ZemiOdXML_Nov(ImeXML, "SifKupSFont"))
        If SifKupSFont = "" Then SifKupSFont = "S"

        SifKupGFont = ObjVoInt(ZemiOdXML_Nov(ImeXML, "SifKupGFont"))
        If SifKupGFont = 0 Then SifKupGFont = 11

        SifKupTekstPred = ObjVoStr(ZemiOdXML_Nov(ImeXML, "SifKupTekstPred"))

        ' In this block the position and font keys carry the Pec suffix too (BrDokPecX and so on).
        ' There is no box or alignment, and BrDokPecSFont has no fallback.
        BrDokPec = ObjVoStr(ZemiOdXML_Nov(ImeXML, "BrDokPec"))
        If BrDokPec = "" Then BrDokPec = "N"

        BrDokPecX = ObjVoSingle(TxtVoSingle(ZemiOdXML_Nov(ImeXML, "BrDokPecX")) * 3.937)

        BrDokPecY = ObjVoSingle(TxtVoSingle(ZemiOdXML_Nov(ImeXML, "BrDokPecY")) * 3.937)

        BrDokPecFont = ObjVoStr(ZemiOdXML_Nov(ImeXML, "BrDokPecFont"))
        If BrDokPecFont = "" Then BrDokPecFont = "Tahoma"


        BrDokPecGFont = ObjVoInt(ZemiOdXML_Nov(ImeXML, "BrDokPecGFont"))
        If BrDokPecGFont = 0 Then BrDokPecGFont = 12

        BrDokPecSFont = ObjVoStr(ZemiOdXML_Nov(ImeXML, "BrDokPecSFont"))

        ' LinKup1 through LinKup5 are five identical blocks that differ only in their digit. A
        ' change to one block's keys or fallbacks is not picked up by the others.
        LinKup1Pec = ObjVoStr(ZemiOdXML_Nov(ImeXML, "LinKup1Pec"))
        If LinKup1Pec = "" Then LinKup1Pec = "N"

        LinKup1X = ObjVoSingle(TxtVoSingle(ZemiOdXML_Nov(ImeXML, "LinKup1X")) * 3.937)

        LinKup1Y = ObjVoSingle(TxtVoSingle(ZemiOdXML_Nov(ImeXML, "LinKup1Y")) * 3.937)

        LinKup1RectW = ObjVoSingle(TxtVoSingle(ZemiOdXML_Nov(ImeXML, "LinKup1RectW")) * 3.937)
        If LinKup1RectW = 0 Then LinKup1RectW = 80

        LinKup1RectH = ObjVoSingle(TxtVoSingle(ZemiOdXML_Nov(ImeXML, "LinKup1RectH")) * 3.937)
        If LinKup1RectH = 0 Then LinKup1RectH = 20

        LinKup1PecRamka = ObjVoStr(ZemiOdXML_Nov(ImeXML, "LinKup1PecRamka"))

        LinKup1AlligneH = ObjVoStr(ZemiOdXML_Nov(ImeXML, "LinKup1AlligneH"))
        If LinKup1AlligneH = "" Then LinKup1AlligneH = "L"

        LinKup1AlligneV = ObjVoStr(ZemiOdXML_Nov(ImeXML, "LinKup1AlligneV"))
        If LinKup1AlligneV = "" Then LinKup1AlligneV = "T"

        LinKup1Font = ObjVoStr(ZemiOdXML_Nov(ImeXML, "LinKup1Font"))
        If LinKup1Font = "" Then LinKup1Font = "Tahoma"

        LinKup1SFont = ObjVoStr(ZemiOdXML_Nov(ImeXML, "LinKup1SFont"))
        If LinKup1SFont = "" Then LinKup1SFont = "S"

        LinKup1GFont = ObjVoInt(ZemiOdXML_Nov(ImeXML, "LinKup1GFont"))
        If LinKup1GFont = 0 Then LinKup1GFont = 11

        ' Same layout and fallbacks as LinKup1, with the digit 2.
        LinKup2Pec = ObjVoStr(ZemiOdXML_Nov(ImeXML, "LinKup2Pec"))
        If LinKup2Pec = "" Then LinKup2Pec = "N"

        LinKup2X = ObjVoSingle(TxtVoSingle(ZemiOdXML_Nov(ImeXML, "LinKup2X")) * 3.937)

        LinKup2Y = ObjVoSingle(TxtVoSingle(ZemiOdXML_Nov(ImeXML, "LinKup2Y")) * 3.937)

        LinKup2RectW = ObjVoSingle(TxtVoSingle(ZemiOdXML_Nov(ImeXML, "LinKup2RectW")) * 3.937)
        If LinKup2RectW = 0 Then LinKup2RectW = 80

        LinKup2RectH = ObjVoSingle(TxtVoSingle(ZemiOdXML_Nov(ImeXML, "LinKup2RectH")) * 3.937)
        If LinKup2RectH = 0 Then LinKup2RectH = 20

        LinKup2PecRamka = ObjVoStr(ZemiOdXML_Nov(ImeXML, "LinKup2PecRamka"))

        LinKup2AlligneH = ObjVoStr(ZemiOdXML_Nov(ImeXML, "LinKup2AlligneH"))
        If LinKup2AlligneH = "" Then LinKup2AlligneH = "L"

        LinKup2AlligneV = ObjVoStr(ZemiOdXML_Nov(ImeXML, "LinKup2AlligneV"))
        If LinKup2AlligneV = "" Then LinKup2AlligneV = "T"

        LinKup2Font = ObjVoStr(ZemiOdXML_Nov(ImeXML, "LinKup2Font"))
        If LinKup2Font = "" Then LinKup2Font = "Tahoma"

        LinKup2SFont = ObjVoStr(ZemiOdXML_Nov(ImeXML, "LinKup2SFont"))
        If LinKup2SFont = "" Then LinKup2SFont = "S"

        LinKup2GFont = ObjVoInt(ZemiOdXML_Nov(ImeXML, "LinKup2GFont"))
        If LinKup2GFont = 0 Then LinKup2GFont = 11

        ' Same layout and fallbacks as LinKup1, with the digit 3.
        LinKup3Pec = ObjVoStr(ZemiOdXML_Nov(ImeXML, "LinKup3Pec"))
        If LinKup3Pec = "" Then LinKup3Pec = "N"

        LinKup3X = ObjVoSingle(TxtVoSingle(ZemiOdXML_Nov(ImeXML, "LinKup3X")) * 3.937)

        LinKup3Y = ObjVoSingle(TxtVoSingle(ZemiOdXML_Nov(ImeXML, "LinKup3Y")) * 3.937)

        LinKup3RectW = ObjVoSingle(TxtVoSingle(ZemiOdXML_Nov(ImeXML, "LinKup3RectW")) * 3.937)
        If LinKup3RectW = 0 Then LinKup3RectW = 80

        LinKup3RectH = ObjVoSingle(TxtVoSingle(ZemiOdXML_Nov(ImeXML, "LinKup3RectH")) * 3.937)
        If LinKup3RectH = 0 Then LinKup3RectH = 20

        LinKup3PecRamka = ObjVoStr(ZemiOdXML_Nov(ImeXML, "LinKup3PecRamka"))

        LinKup3AlligneH = ObjVoStr(ZemiOdXML_Nov(ImeXML, "LinKup3AlligneH"))
        If LinKup3AlligneH = "" Then LinKup3AlligneH = "L"

        LinKup3AlligneV = ObjVoStr(ZemiOdXML_Nov(ImeXML, "LinKup3AlligneV"))
        If LinKup3AlligneV = "" Then LinKup3AlligneV = "T"

        LinKup3Font = ObjVoStr(ZemiOdXML_Nov(ImeXML, "LinKup3Font"))
        If LinKup3Font = "" Then LinKup3Font = "Tahoma"

        LinKup3SFont = ObjVoStr(ZemiOdXML_Nov(ImeXML, "LinKup3SFont"))
        If LinKup3SFont = "" Then LinKup3SFont = "S"

        LinKup3GFont = ObjVoInt(ZemiOdXML_Nov(ImeXML, "LinKup3GFont"))
        If LinKup3GFont = 0 Then LinKup3GFont = 11

        ' Same layout and fallbacks as LinKup1, with the digit 4.
        LinKup4Pec = ObjVoStr(ZemiOdXML_Nov(ImeXML, "LinKup4Pec"))
        If LinKup4Pec = "" Then LinKup4Pec = "N"

        LinKup4X = ObjVoSingle(TxtVoSingle(ZemiOdXML_Nov(ImeXML, "LinKup4X")) * 3.937)

        LinKup4Y = ObjVoSingle(TxtVoSingle(ZemiOdXML_Nov(ImeXML, "LinKup4Y")) * 3.937)

        LinKup4RectW = ObjVoSingle(TxtVoSingle(ZemiOdXML_Nov(ImeXML, "LinKup4RectW")) * 3.937)
        If LinKup4RectW = 0 Then LinKup4RectW = 80

        LinKup4RectH = ObjVoSingle(TxtVoSingle(ZemiOdXML_Nov(ImeXML, "LinKup4RectH")) * 3.937)
        If LinKup4RectH = 0 Then LinKup4RectH = 20

        LinKup4PecRamka = ObjVoStr(ZemiOdXML_Nov(ImeXML, "LinKup4PecRamka"))

        LinKup4AlligneH = ObjVoStr(ZemiOdXML_Nov(ImeXML, "LinKup4AlligneH"))
        If LinKup4AlligneH = "" Then LinKup4AlligneH = "L"

        LinKup4AlligneV = ObjVoStr(ZemiOdXML_Nov(ImeXML, "LinKup4AlligneV"))
        If LinKup4AlligneV = "" Then LinKup4AlligneV = "T"

        LinKup4Font = ObjVoStr(ZemiOdXML_Nov(ImeXML, "LinKup4Font"))
        If LinKup4Font = "" Then LinKup4Font = "Tahoma"

        LinKup4SFont = ObjVoStr(ZemiOdXML_Nov(ImeXML, "LinKup4SFont"))
        If LinKup4SFont = "" Then LinKup4SFont = "S"

        LinKup4GFont = ObjVoInt(ZemiOdXML_Nov(ImeXML, "LinKup4GFont"))
        If LinKup4GFont = 0 Then LinKup4GFont = 11

        ' Same layout and fallbacks as LinKup1, with the digit 5.
        LinKup5Pec = ObjVoStr(ZemiOdXML_Nov(ImeXML, "LinKup5Pec"))
        If LinKup5Pec = "" Then LinKup5Pec = "N"

        LinKup5X = ObjVoSingle(TxtVoSingle(ZemiOdXML_Nov(ImeXML, "LinKup5X")) * 3.937)

        LinKup5Y = ObjVoSingle(TxtVoSingle(ZemiOdXML_Nov(ImeXML, "LinKup5Y")) * 3.937)

        LinKup5RectW = ObjVoSingle(TxtVoSingle(ZemiOdXML_Nov(ImeXML, "LinKup5RectW")) * 3.937)
        If LinKup5RectW = 0 Then LinKup5RectW = 80

        LinKup5RectH = ObjVoSingle(TxtVoSingle(ZemiOdXML_Nov(ImeXML, "LinKup5RectH")) * 3.937)
        If LinKup5RectH = 0 Then LinKup5RectH = 20

        LinKup5PecRamka = ObjVoStr(ZemiOdXML_Nov(ImeXML, "LinKup5PecRamka"))

        LinKup5AlligneH = ObjVoStr(ZemiOdXML_Nov(ImeXML, "LinKup5AlligneH"))
        If LinKup5AlligneH = "" Then LinKup5AlligneH = "L"

        LinKup5AlligneV = ObjVoStr(ZemiOdXML_Nov(ImeXML, "LinKup5AlligneV"))
        If LinKup5AlligneV = "" Then LinKup5AlligneV = "T"

        LinKup5Font = ObjVoStr(ZemiOdXML_Nov(ImeXML, "LinKup5Font"))
        If LinKup5Font = "" Then LinKup5Font = "Tahoma"

        LinKup5SFont = ObjVoStr(ZemiOdXML_Nov(ImeXML, "LinKup5SFont"))
        If LinKup5SFont = "" Then LinKup5SFont = "S"

        LinKup5GFont = ObjVoInt(ZemiOdXML_Nov(ImeXML, "LinKup5GFont"))
        If LinKup5GFont = 0 Then LinKup5GFont = 11

        ' LinFir1 through LinFir5 repeat the LinKup pattern exactly, with their own keys. The same
        ' caution about editing each copy applies.
        LinFir1Pec = ObjVoStr(ZemiOdXML_Nov(ImeXML, "LinFir1Pec"))
        If LinFir1Pec = "" Then LinFir1Pec = "N"

        LinFir1X = ObjVoSingle(TxtVoSingle(ZemiOdXML_Nov(ImeXML, "LinFir1X")) * 3.937)

        LinFir1Y = ObjVoSingle(TxtVoSingle(ZemiOdXML_Nov(ImeXML, "LinFir1Y")) * 3.937)

        LinFir1RectW = ObjVoSingle(TxtVoSingle(ZemiOdXML_Nov(ImeXML, "LinFir1RectW")) * 3.937)
        If LinFir1RectW = 0 Then LinFir1RectW = 80

        LinFir1RectH = ObjVoSingle(TxtVoSingle(ZemiOdXML_Nov(ImeXML, "LinFir1RectH")) * 3.937)
        If LinFir1RectH = 0 Then LinFir1RectH = 20

        LinFir1PecRamka = ObjVoStr(ZemiOdXML_Nov(ImeXML, "LinFir1PecRamka"))

        LinFir1AlligneH = ObjVoStr(ZemiOdXML_Nov(ImeXML, "LinFir1AlligneH"))
        If LinFir1AlligneH = "" Then LinFir1AlligneH = "L"

        LinFir1AlligneV = ObjVoStr(ZemiOdXML_Nov(ImeXML, "LinFir1AlligneV"))
        If LinFir1AlligneV = "" Then LinFir1AlligneV = "T"

        LinFir1Font = ObjVoStr(ZemiOdXML_Nov(ImeXML, "LinFir1Font"))
        If LinFir1Font = "" Then LinFir1Font = "Tahoma"

        LinFir1SFont = ObjVoStr(ZemiOdXML_Nov(ImeXML, "LinFir1SFont"))
        If LinFir1SFont = "" Then LinFir1SFont = "S"

        LinFir1GFont = ObjVoInt(ZemiOdXML_Nov(ImeXML, "LinFir1GFont"))
        If LinFir1GFont = 0 Then LinFir1GFont = 11

        LinFir2Pec = ObjVoStr(ZemiOdXML_Nov(ImeXML, "LinFir2Pec"))
        If LinFir2Pec = "" Then LinFir2Pec = "N"

        LinFir2X = ObjVoSingle(TxtVoSingle(ZemiOdXML_Nov(ImeXML, "LinFir2X")) * 3.937)

        LinFir2Y = ObjVoSingle(TxtVoSingle(ZemiOdXML_Nov(ImeXML, "LinFir2Y")) * 3.937)

        LinFir2RectW = ObjVoSingle(TxtVoSingle(ZemiOdXML_Nov(ImeXML, "LinFir2RectW")) * 3.937)
        If LinFir2RectW = 0 Then LinFir2RectW = 80

        LinFir2RectH = ObjVoSingle(TxtVoSingle(ZemiOdXML_Nov(ImeXML, "LinFir2RectH")) * 3.937)
        If LinFir2RectH = 0 Then LinFir2RectH = 20

        LinFir2PecRamka = ObjVoStr(ZemiOdXML_Nov(ImeXML, "LinFir2PecRamka"))

        LinFir2AlligneH = ObjVoStr(ZemiOdXML_Nov(ImeXML, "LinFir2AlligneH"))
        If LinFir2AlligneH = "" Then LinFir2AlligneH = "L"

        LinFir2AlligneV = ObjVoStr(ZemiOdXML_Nov(ImeXML, "LinFir2AlligneV"))
        If LinFir2AlligneV = "" Then LinFir2AlligneV = "T"

        LinFir2Font = ObjVoStr(ZemiOdXML_Nov(ImeXML, "LinFir2Font"))
        If LinFir2Font = "" Then LinFir2Font = "Tahoma"

        LinFir2SFont = ObjVoStr(ZemiOdXML_Nov(ImeXML, "LinFir2SFont"))
        If LinFir2SFont = "" Then LinFir2SFont = "S"

        LinFir2GFont = ObjVoInt(ZemiOdXML_Nov(ImeXML, "LinFir2GFont"))
        If LinFir2GFont = 0 Then LinFir2GFont = 11

        LinFir3Pec = ObjVoStr(ZemiOdXML_Nov(ImeXML, "LinFir3Pec"))
        If LinFir3Pec = "" Then LinFir3Pec = "N"

        LinFir3X = ObjVoSingle(TxtVoSingle(ZemiOdXML_Nov(ImeXML, "LinFir3X")) * 3.937)

        LinFir3Y = ObjVoSingle(TxtVoSingle(ZemiOdXML_Nov(ImeXML, "LinFir3Y")) * 3.937)

        LinFir3RectW = ObjVoSingle(TxtVoSingle(ZemiOdXML_Nov(ImeXML, "LinFir3RectW")) * 3.937)
        If LinFir3RectW = 0 Then LinFir3RectW = 80

        LinFir3RectH = ObjVoSingle(TxtVoSingle(ZemiOdXML_Nov(ImeXML, "LinFir3RectH")) * 3.937)
        If LinFir3RectH = 0 Then LinFir3RectH = 20

        LinFir3PecRamka = ObjVoStr(ZemiOdXML_Nov(ImeXML, "LinFir3PecRamka"))

        LinFir3AlligneH = ObjVoStr(ZemiOdXML_Nov(ImeXML, "LinFir3AlligneH"))
        If LinFir3AlligneH = "" Then LinFir3AlligneH = "L"

        LinFir3AlligneV = ObjVoStr(ZemiOdXML_Nov(ImeXML, "LinFir3AlligneV"))
        If LinFir3AlligneV = "" Then LinFir3AlligneV = "T"

        LinFir3Font = ObjVoStr(ZemiOdXML_Nov(ImeXML, "LinFir3Font"))
        If LinFir3Font = "" Then LinFir3Font = "Tahoma"

        LinFir3SFont = ObjVoStr(ZemiOdXML_Nov(ImeXML, "LinFir3SFont"))
        If LinFir3SFont = "" Then LinFir3SFont = "S"

        LinFir3GFont = ObjVoInt(ZemiOdXML_Nov(ImeXML, "LinFir3GFont"))
        If LinFir3GFont = 0 Then LinFir3GFont = 11

        LinFir4Pec = ObjVoStr(ZemiOdXML_Nov(ImeXML, "LinFir4Pec"))
        If LinFir4Pec = "" Then LinFir4Pec = "N"

        LinFir4X = ObjVoSingle(TxtVoSingle(ZemiOdXML_Nov(ImeXML, "LinFir4X")) * 3.937)

        LinFir4Y = ObjVoSingle(TxtVoSingle(ZemiOdXML_Nov(ImeXML, "LinFir4Y")) * 3.937)

        LinFir4RectW = ObjVoSingle(TxtVoSingle(ZemiOdXML_Nov(ImeXML, "LinFir4RectW")) * 3.937)
        If LinFir4RectW = 0 Then LinFir4RectW = 80

        LinFir4RectH = ObjVoSingle(TxtVoSingle(ZemiOdXML_Nov(ImeXML, "LinFir4RectH")) * 3.937)
        If LinFir4RectH = 0 Then LinFir4RectH = 20

        LinFir4PecRamka = ObjVoStr(ZemiOdXML_Nov(ImeXML, "LinFir4PecRamka"))

        LinFir4AlligneH = ObjVoStr(ZemiOdXML_Nov(ImeXML, "LinFir4AlligneH"))
        If LinFir4AlligneH = "" Then LinFir4AlligneH = "L"

        LinFir4AlligneV = ObjVoStr(ZemiOdXML_Nov(ImeXML, "LinFir4AlligneV"))
        If LinFir4AlligneV = "" Then LinFir4AlligneV = "T"

        LinFir4Font = ObjVoStr(ZemiOdXML_Nov(ImeXML, "LinFir4Font"))
        If LinFir4Font = "" Then LinFir4Font = "Tahoma"

        LinFir4SFont = ObjVoStr(ZemiOdXML_Nov(ImeXML, "LinFir4SFont"))
        If LinFir4SFont = "" Then LinFir4SFont = "S"

        LinFir4GFont = ObjVoInt(ZemiOdXML_Nov(ImeXML, "LinFir4GFont"))
        If LinFir4GFont = 0 Then LinFir4GFont = 11

        ' LinFir5 is the last of the five identical LinFir blocks.
        LinFir5Pec = ObjVoStr(ZemiOdXML_Nov(ImeXML, "LinFir5Pec"))
        If LinFir5Pec = "" Then LinFir5Pec = "N"

        LinFir5X = ObjVoSingle(TxtVoSingle(ZemiOdXML_Nov(ImeXML, "LinFir5X")) * 3.937)

        LinFir5Y = ObjVoSingle(TxtVoSingle(ZemiOdXML_Nov(ImeXML, "LinFir5Y")) * 3.937)

        LinFir5RectW = ObjVoSingle(TxtVoSingle(ZemiOdXML_Nov(ImeXML, "LinFir5RectW")) * 3.937)
        If LinFir5RectW = 0 Then LinFir5RectW = 80

        LinFir5RectH = ObjVoSingle(TxtVoSingle(ZemiOdXML_Nov(ImeXML, "LinFir5RectH")) * 3.937)
        If LinFir5RectH = 0 Then LinFir5RectH = 20

        LinFir5PecRamka = ObjVoStr(ZemiOdXML_Nov(ImeXML, "LinFir5PecRamka"))

        LinFir5AlligneH = ObjVoStr(ZemiOdXML_Nov(ImeXML, "LinFir5AlligneH"))
        If LinFir5AlligneH = "" Then LinFir5AlligneH = "L"

        LinFir5AlligneV = ObjVoStr(ZemiOdXML_Nov(ImeXML, "LinFir5AlligneV"))
        If LinFir5AlligneV = "" Then LinFir5AlligneV = "T"

        LinFir5Font = ObjVoStr(ZemiOdXML_Nov(ImeXML, "LinFir5Font"))
        If LinFir5Font = "" Then LinFir5Font = "Tahoma"

        LinFir5SFont = ObjVoStr(ZemiOdXML_Nov(ImeXML, "LinFir5SFont"))
        If LinFir5SFont = "" Then LinFir5SFont = "S"

        LinFir5GFont = ObjVoInt(ZemiOdXML_Nov(ImeXML, "LinFir5GFont"))
        If LinFir5GFont = 0 Then LinFir5GFont = 11

        ' The Bruto, Neto and BrKutija blocks share the common text-box layout and fall back to
        ' not printing.
        BrutoPec = ObjVoStr(ZemiOdXML_Nov(ImeXML, "BrutoPec"))
        If BrutoPec = "" Then BrutoPec = "N"

        BrutoX = ObjVoSingle(TxtVoSingle(ZemiOdXML_Nov(ImeXML, "BrutoX")) * 3.937)

        BrutoY = ObjVoSingle(TxtVoSingle(ZemiOdXML_Nov(ImeXML, "BrutoY")) * 3.937)

        BrutoRectW = ObjVoSingle(TxtVoSingle(ZemiOdXML_Nov(ImeXML, "BrutoRectW")) * 3.937)
        If BrutoRectW = 0 Then BrutoRectW = 80

        BrutoRectH = ObjVoSingle(TxtVoSingle(ZemiOdXML_Nov(ImeXML, "BrutoRectH")) * 3.937)
        If BrutoRectH = 0 Then BrutoRectH = 20

        BrutoPecRamka = ObjVoStr(ZemiOdXML_Nov(ImeXML, "BrutoPecRamka"))

        BrutoAlligneH = ObjVoStr(ZemiOdXML_Nov(ImeXML, "BrutoAlligneH"))
        If BrutoAlligneH = "" Then BrutoAlligneH = "L"

        BrutoAlligneV = ObjVoStr(ZemiOdXML_Nov(ImeXML, "BrutoAlligneV"))
        If BrutoAlligneV = "" Then BrutoAlligneV = "T"

        BrutoFont = ObjVoStr(ZemiOdXML_Nov(ImeXML, "BrutoFont"))
        If BrutoFont = "" Then BrutoFont = "Tahoma"

        BrutoSFont = ObjVoStr(ZemiOdXML_Nov(ImeXML, "BrutoSFont"))
        If BrutoSFont = "" Then BrutoSFont = "S"

        BrutoGFont = ObjVoInt(ZemiOdXML_Nov(ImeXML, "BrutoGFont"))
        If BrutoGFont = 0 Then BrutoGFont = 11

        ' Same layout and fallbacks as the Bruto block, with Neto keys.
        NetoPec = ObjVoStr(ZemiOdXML_Nov(ImeXML, "NetoPec"))
        If NetoPec = "" Then NetoPec = "N"

        NetoX = ObjVoSingle(TxtVoSingle(ZemiOdXML_Nov(ImeXML, "NetoX")) * 3.937)

        NetoY = ObjVoSingle(TxtVoSingle(ZemiOdXML_Nov(ImeXML, "NetoY")) * 3.937)

        NetoRectW = ObjVoSingle(TxtVoSingle(ZemiOdXML_Nov(ImeXML, "NetoRectW")) * 3.937)
        If NetoRectW = 0 Then NetoRectW = 80

        NetoRectH = ObjVoSingle(TxtVoSingle(ZemiOdXML_Nov(ImeXML, "NetoRectH")) * 3.937)
        If NetoRectH = 0 Then NetoRectH = 20

        NetoPecRamka = ObjVoStr(ZemiOdXML_Nov(ImeXML, "NetoPecRamka"))

        NetoAlligneH = ObjVoStr(ZemiOdXML_Nov(ImeXML, "NetoAlligneH"))
        If NetoAlligneH = "" Then NetoAlligneH = "L"

        NetoAlligneV = ObjVoStr(ZemiOdXML_Nov(ImeXML, "NetoAlligneV"))
        If NetoAlligneV = "" Then NetoAlligneV = "T"

        NetoFont = ObjVoStr(ZemiOdXML_Nov(ImeXML, "NetoFont"))
        If NetoFont = "" Then NetoFont = "Tahoma"

        NetoSFont = ObjVoStr(ZemiOdXML_Nov(ImeXML, "NetoSFont"))
        If NetoSFont = "" Then NetoSFont = "S"

        NetoGFont = ObjVoInt(ZemiOdXML_Nov(ImeXML, "NetoGFont"))
        If NetoGFont = 0 Then NetoGFont = 11

        ' Same layout and fallbacks as the Bruto block, with BrKutija keys.
        BrKutijaPec = ObjVoStr(ZemiOdXML_Nov(ImeXML, "BrKutijaPec"))
        If BrKutijaPec = "" Then BrKutijaPec = "N"

        BrKutijaX = ObjVoSingle(TxtVoSingle(ZemiOdXML_Nov(ImeXML, "BrKutijaX")) * 3.937)

        BrKutijaY = ObjVoSingle(TxtVoSingle(ZemiOdXML_Nov(ImeXML, "BrKutijaY")) * 3.937)

        BrKutijaRectW = ObjVoSingle(TxtVoSingle(ZemiOdXML_Nov(ImeXML, "BrKutijaRectW")) * 3.937)
        If BrKutijaRectW = 0 Then BrKutijaRectW = 80

        BrKutijaRectH = ObjVoSingle(TxtVoSingle(ZemiOdXML_Nov(ImeXML, "BrKutijaRectH")) * 3.937)
        If BrKutijaRectH = 0 Then BrKutijaRectH = 20

        BrKutijaPecRamka = ObjVoStr(ZemiOdXML_Nov(ImeXML, "BrKutijaPecRamka"))

        BrKutijaAlligneH = ObjVoStr(ZemiOdXML_Nov(ImeXML, "BrKutijaAlligneH"))
        If BrKutijaAlligneH = "" Then BrKutijaAlligneH = "L"

        BrKutijaAlligneV = ObjVoStr(ZemiOdXML_Nov(ImeXML, "BrKutijaAlligneV"))
        If BrKutijaAlligneV = "" Then BrKutijaAlligneV = "T"

        BrKutijaFont = ObjVoStr(ZemiOdXML_Nov(ImeXML, "BrKutijaFont"))
        If BrKutijaFont = "" Then BrKutijaFont = "Tahoma"

        BrKutijaSFont = ObjVoStr(ZemiOdXML_Nov(ImeXML, "BrKutijaSFont"))
        If BrKutijaSFont = "" Then BrKutijaSFont = "S"

        BrKutijaGFont = ObjVoInt(ZemiOdXML_Nov(ImeXML, "BrKutijaGFont"))
        If BrKutijaGFont = 0 Then BrKutijaGFont = 11

        ' DodajPakDekl is a single flag with no position, falling back to "N".
        DodajPakDekl = ObjVoStr(ZemiOdXML_Nov(ImeXML, "DodajPakDekl"))
        If DodajPakDekl = "" Then DodajPakDekl = "N"

        ' The E-prefixed keys form a second, independent set of price settings. It repeats
        ' CenaPec, the Denari, Pari and Valuta boxes and the trimmed flags with identical
        ' fallbacks. Neither set copies values from the other.
        ECenaPec = ObjVoStr(ZemiOdXML_Nov(ImeXML, "ECenaPec"))
        If ECenaPec = "" Then ECenaPec = "D"

        ECenaValuta = ObjVoStr(ZemiOdXML_Nov(ImeXML, "ECenaValuta"))

        ECenaDecimali = ObjVoInt(ZemiOdXML_Nov(ImeXML, "ECenaDecimali"))

        EDenariX = ObjVoSingle(TxtVoSingle(ZemiOdXML_Nov(ImeXML, "EDenariX")) * 3.937)

        EDenariY = ObjVoSingle(TxtVoSingle(ZemiOdXML_Nov(ImeXML, "EDenariY")) * 3.937)

        ' The E amount box falls back to 200 by 40 in scaled units, like DenariRectW and
        ' DenariRectH.
        EDenariRectW = ObjVoSingle(TxtVoSingle(ZemiOdXML_Nov(ImeXML, "EDenariRectW")) * 3.937)
        If EDenariRectW = 0 Then EDenariRectW = 200

        EDenariRectH = ObjVoSingle(TxtVoSingle(ZemiOdXML_Nov(ImeXML, "EDenariRectH")) * 3.937)
        If EDenariRectH = 0 Then EDenariRectH = 40

        EDenariAlligneH = ObjVoStr(ZemiOdXML_Nov(ImeXML, "EDenariAlligneH"))
        If EDenariAlligneH = "" Then EDenariAlligneH = "R"

        EDenariAlligneV = ObjVoStr(ZemiOdXML_Nov(ImeXML, "EDenariAlligneV"))
        If EDenariAlligneV = "" Then EDenariAlligneV = "T"

        EDenariFont = ObjVoStr(ZemiOdXML_Nov(ImeXML, "EDenariFont"))
        If EDenariFont = "" Then EDenariFont = "Tahoma"

        EDenariSFont = ObjVoStr(ZemiOdXML_Nov(ImeXML, "EDenariSFont"))
        If EDenariSFont = "" Then EDenariSFont = "B"

        EDenariGFont = ObjVoInt(ZemiOdXML_Nov(ImeXML, "EDenariGFont"))
        If EDenariGFont = 0 Then EDenariGFont = 24

        ' The E flags are trimmed like their unprefixed counterparts and also have no fallback.
        EOdvoiPariVal = ObjVoStr(ZemiOdXML_Nov(ImeXML, "EOdvoiPariVal")).Trim

        EPariPrikDali = ObjVoStr(ZemiOdXML_Nov(ImeXML, "EPariPrikDali")).Trim

        EValutaPrikDali = ObjVoStr(ZemiOdXML_Nov(ImeXML, "EValutaPrikDali")).Trim

        EPariX = ObjVoSingle(TxtVoSingle(ZemiOdXML_Nov(ImeXML, "EPariX")) * 3.937)

        EPariY = ObjVoSingle(TxtVoSingle(ZemiOdXML_Nov(ImeXML, "EPariY")) * 3.937)

        EPariRectW = ObjVoSingle(TxtVoSingle(ZemiOdXML_Nov(ImeXML, "EPariRectW")) * 3.937)
        If EPariRectW = 0 Then EPariRectW = 60

        EPariRectH = ObjVoSingle(TxtVoSingle(ZemiOdXML_Nov(ImeXML, "EPariRectH")) * 3.937)
        If EPariRectH = 0 Then EPariRectH = 40

        EPariAlligneH = ObjVoStr(ZemiOdXML_Nov(ImeXML, "EPariAlligneH"))
        If EPariAlligneH = "" Then EPariAlligneH = "L"

        EPariAlligneV = ObjVoStr(ZemiOdXML_Nov(ImeXML, "EPariAlligneV"))
        If EPariAlligneV = "" Then EPariAlligneV = "T"

        EPariFont = ObjVoStr(ZemiOdXML_Nov(ImeXML, "EPariFont"))
        If EPariFont = "" Then EPariFont = "Tahoma"

        EPariSFont = ObjVoStr(ZemiOdXML_Nov(ImeXML, "EPariSFont"))
        If EPariSFont = "" Then EPariSFont = "B"

        EPariGFont = ObjVoInt(ZemiOdXML_Nov(ImeXML, "EPariGFont"))
        If EPariGFont = 0 Then EPariGFont = 12

        ' The E currency box mirrors the E secondary amount box, with a 60 by 40 scaled fallback.
        EValutaX = ObjVoSingle(TxtVoSingle(ZemiOdXML_Nov(ImeXML, "EValutaX")) * 3.937)

        EValutaY = ObjVoSingle(TxtVoSingle(ZemiOdXML_Nov(ImeXML, "EValutaY")) * 3.937)

        EValutaRectW = ObjVoSingle(TxtVoSingle(ZemiOdXML_Nov(ImeXML, "EValutaRectW")) * 3.937)
        If EValutaRectW = 0 Then EValutaRectW = 60

        EValutaRectH = ObjVoSingle(TxtVoSingle(ZemiOdXML_Nov(ImeXML, "EValutaRectH")) * 3.937)
        If EValutaRectH = 0 Then EValutaRectH = 40

        EValutaAlligneH = ObjVoStr(ZemiOdXML_Nov(ImeXML, "EValutaAlligneH"))
        If EValutaAlligneH = "" Then EValutaAlligneH = "L"

        EValutaAlligneV = ObjVoStr(ZemiOdXML_Nov(ImeXML, "EValutaAlligneV"))
        If EValutaAlligneV = "" Then EValutaAlligneV = "T"

        EValutaFont = ObjVoStr(ZemiOdXML_Nov(ImeXML, "EValutaFont"))
        If EValutaFont = "" Then EValutaFont = "Tahoma"

        EValutaSFont = ObjVoStr(ZemiOdXML_Nov(ImeXML, "EValutaSFont"))
        If EValutaSFont = "" Then EValutaSFont = "B"

        EValutaGFont = ObjVoInt(ZemiOdXML_Nov(ImeXML, "EValutaGFont"))
        If EValutaGFont = 0 Then EValutaGFont = 12

        ' The weight block is the last element. It follows the common box layout and falls back to
        ' "N".
        TezinaPec = ObjVoStr(ZemiOdXML_Nov(ImeXML, "TezinaPec"))
        If TezinaPec = "" Then TezinaPec = "N"

        TezinaX = ObjVoSingle(TxtVoSingle(ZemiOdXML_Nov(ImeXML, "TezinaX")) * 3.937)

        TezinaY = ObjVoSingle(TxtVoSingle(ZemiOdXML_Nov(ImeXML, "TezinaY")) * 3.937)

        TezinaRectW = ObjVoSingle(TxtVoSingle(ZemiOdXML_Nov(ImeXML, "TezinaRectW")) * 3.937)
        If TezinaRectW = 0 Then TezinaRectW = 80

        TezinaRectH = ObjVoSingle(TxtVoSingle(ZemiOdXML_Nov(ImeXML, "TezinaRectH")) * 3.937)
        If TezinaRectH = 0 Then TezinaRectH = 20

        TezinaPecRamka = ObjVoStr(ZemiOdXML_Nov(ImeXML, "TezinaPecRamka"))

        TezinaAlligneH = ObjVoStr(ZemiOdXML_Nov(ImeXML, "TezinaAlligneH"))
        If TezinaAlligneH = "" Then TezinaAlligneH = "L"

        TezinaAlligneV = ObjVoStr(ZemiOdXML_Nov(ImeXML, "TezinaAlligneV"))
        If TezinaAlligneV = "" Then TezinaAlligneV = "T"

        TezinaFont = ObjVoStr(ZemiOdXML_Nov(ImeXML, "TezinaFont"))
        If TezinaFont = "" Then TezinaFont = "Tahoma"

        TezinaSFont = ObjVoStr(ZemiOdXML_Nov(ImeXML, "TezinaSFont"))
        If TezinaSFont = "" Then TezinaSFont = "S"

        TezinaGFont = ObjVoInt(ZemiOdXML_Nov(ImeXML, "TezinaGFont"))
        If TezinaGFont = 0 Then TezinaGFont = 11

        ' TezinaFormat uses the same fallback pattern as StCenaFormat and is likewise stored
        ' without a check when it is not empty.
        TezinaFormat = ObjVoStr(ZemiOdXML_Nov(ImeXML, "TezinaFormat"))
        If TezinaFormat = "" Then TezinaFormat = "###,###,###0.00"

    End Sub

End Class

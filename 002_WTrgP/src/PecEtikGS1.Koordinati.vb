' Reads a label layout from one XML file and copies it, key by key, into the form's fields.
' ZemiOdXML_DS is given a fresh dataset for the file, and ProcitajOdDataSet then fetches each
' named value from it. ObjVoStr, ObjVoInt or ObjVoSingle convert each value to its field's type,
' with TxtVoSingle used before scaling. Positions and box sizes are multiplied by 3.937, and each
' field that has a default gets it when the converted value is empty or zero. Only the label total
' and the count line depend on earlier reads, so every other key could be read in any order with
' the same result.
Imports WTrgP.Konv
Imports WTrgP.BarCodeGen
Imports System.Math
Partial Public Class PecEtikGS1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Loads the whole label layout from the XML file named by ImeXml into the form's fields. Every
    ''' field below is assigned on each call, so loading a second file replaces the previous layout
    ''' entirely rather than merging with it. Where a default exists, a zero or empty value is
    ''' replaced by it, so an explicit zero in the file cannot be kept for those fields.
    ''' </summary>
    Private Sub Koordinati(ByVal ImeXml As String)
        ' The dataset is local and new on every call, so nothing from a previously loaded file can
        ' be read back through it. Once this method returns, the layout exists only in the fields
        ' assigned below.
        Dim dsRet As New DataSet
        ' Every key below is looked up in this one dataset.
        ZemiOdXML_DS(ImeXml, dsRet)

        ' Every read below has the same shape: the key string is looked up, then converted. The
        ' key strings are the contract with the XML file. A key renamed on only one side leaves
        ' its field with whatever the lookup gives for an absent key, and then with its default
        ' where one exists.
        sPrinter = ObjVoStr(ProcitajOdDataSet(dsRet, "Printer"))
        ' Printer is the only string checked after Trim. A value of only spaces falls back to the
        ' default printer here, while for every other text key below spaces count as a real value
        ' and skip the default.
        If sPrinter.Trim = "" Then sPrinter = DajImeDefaultPrinter()

        ' No Trim or case change is applied here. Only a truly empty value becomes "P", and a
        ' single space or a lowercase letter is stored exactly as read.
        sOrientation = ObjVoStr(ProcitajOdDataSet(dsRet, "Orientation"))
        ' An empty orientation becomes "P".
        If sOrientation = "" Then sOrientation = "P"

        ' Every position and size read through TxtVoSingle is multiplied by 3.937 before it is
        ' stored, so the fields hold scaled values rather than the numbers in the file: 10 in the
        ' file becomes 39.37. Margins have no default check, so a zero after scaling is stored as
        ' zero.
        TopMarg = ObjVoSingle(TxtVoSingle(ProcitajOdDataSet(dsRet, "TopMarg")) * 3.937)
        ' The left margin scales like the top margin, so 5 in the file is stored as 19.685.
        ' Nothing clamps the margins, and a negative file value stays negative.
        LeftMarg = ObjVoSingle(TxtVoSingle(ProcitajOdDataSet(dsRet, "LeftMarg")) * 3.937)
        ' Label counts go through ObjVoInt only and are not scaled.
        BrEtikHor = ObjVoInt(ProcitajOdDataSet(dsRet, "BrEtikHor"))
        ' A count of zero becomes 1. When both counts are zero, the total below is 1 times 1,
        ' which is one label.
        If BrEtikHor = 0 Then BrEtikHor = 1
        ' The two counts get their defaults independently. BrEtikHor 3 with BrEtikVert 0 gives 3
        ' times 1, a total of 3.
        BrEtikVert = ObjVoInt(ProcitajOdDataSet(dsRet, "BrEtikVert"))
        If BrEtikVert = 0 Then BrEtikVert = 1
        ' Both counts are nonzero after the defaults above, so this condition always holds and
        ' bBrojacEtik is always replaced. For example, 3 across and 4 down gives 12. Negative
        ' counts are not corrected and pass into the product.
        If BrEtikHor <> 0 AndAlso BrEtikVert <> 0 Then bBrojacEtik = BrEtikHor * BrEtikVert
        ' Offsets use the same scaling and have no default.
        EtikHorOff = ObjVoSingle(TxtVoSingle(ProcitajOdDataSet(dsRet, "EtikHorOff")) * 3.937)
        ' A vertical offset of 2 in the file is stored as 7.874. A zero offset is kept as zero,
        ' not replaced.
        EtikVertOff = ObjVoSingle(TxtVoSingle(ProcitajOdDataSet(dsRet, "EtikVertOff")) * 3.937)
        ' EtikRamka and the logo keys are stored as read, with no default.
        EtikRamka = ObjVoStr(ProcitajOdDataSet(dsRet, "EtikRamka"))
        ' LogoPec gets no "D" or "N" default, unlike the print flags of the text fields. An empty
        ' value in the file is stored as an empty string.
        LogoPec = ObjVoStr(ProcitajOdDataSet(dsRet, "LogoPec"))
        ' The logo file name is stored as read and is not checked at load time.
        LogoFile = ObjVoStr(ProcitajOdDataSet(dsRet, "LogoFile"))
        ' LogoX of 10 in the file is stored as 39.37. Neither coordinate has a default, so zero is
        ' kept.
        LogoX = ObjVoSingle(TxtVoSingle(ProcitajOdDataSet(dsRet, "LogoX")) * 3.937)
        LogoY = ObjVoSingle(TxtVoSingle(ProcitajOdDataSet(dsRet, "LogoY")) * 3.937)
        LogoSir = ObjVoSingle(TxtVoSingle(ProcitajOdDataSet(dsRet, "LogoSir")) * 3.937)
        ' The check runs after scaling, so 24 is in scaled units, not file units. A file value of
        ' 0 gives 24, while a file value of 24 gives about 94.5. LogoVis follows the same rule.
        If LogoSir = 0 Then LogoSir = 24
        ' The default of 24 applies only when the value is exactly zero after scaling. A very
        ' small file value such as 0.0001 becomes 0.0003937 and is kept rather than replaced.
        LogoVis = ObjVoSingle(TxtVoSingle(ProcitajOdDataSet(dsRet, "LogoVis")) * 3.937)
        If LogoVis = 0 Then LogoVis = 24


        ' The company field has a print flag, position and font but no box size, frame or
        ' alignment, unlike the boxed fields that follow.
        FirmaPec = ObjVoStr(ProcitajOdDataSet(dsRet, "FirmaPec"))
        ' Only the empty string becomes "D". Any other flag text, such as "N" or a lowercase "d",
        ' is kept unchanged, because no Trim or case change is applied.
        If FirmaPec = "" Then FirmaPec = "D"
        ' The company position is scaled but never given a default, so 12.5 in the file becomes
        ' 49.2125.
        FirmaX = ObjVoSingle(TxtVoSingle(ProcitajOdDataSet(dsRet, "FirmaX")) * 3.937)
        FirmaY = ObjVoSingle(TxtVoSingle(ProcitajOdDataSet(dsRet, "FirmaY")) * 3.937)
        FirmaFont = ObjVoStr(ProcitajOdDataSet(dsRet, "FirmaFont"))
        ' Every text field falls back to this same font family, style "R" and size 9 when its keys
        ' are empty.
        If FirmaFont = "" Then FirmaFont = "Mac C Swiss"
        ' The style is kept as text and is not parsed here. Any non-empty value passes through,
        ' and only the empty string becomes "R".
        FirmaSFont = ObjVoStr(ProcitajOdDataSet(dsRet, "FirmaSFont"))
        If FirmaSFont = "" Then FirmaSFont = "R"
        ' Font sizes are read as integers with ObjVoInt and are not scaled, so they stay in the
        ' file's own units.
        FirmaGFont = ObjVoInt(ProcitajOdDataSet(dsRet, "FirmaGFont"))
        ' Only an exact zero becomes 9, and a negative size from the file is kept.
        If FirmaGFont = 0 Then FirmaGFont = 9

        ' Ime is the first boxed field. Each boxed block reads the same eleven keys in the same
        ' order: flag, position, box, frame, alignment and font. Some later blocks add …Tekst and
        ' …Zamena at the end. To add a boxed field, copy a block and rename every key string and
        ' field name in it together, because a leftover old name would overwrite another field.
        ImePec = ObjVoStr(ProcitajOdDataSet(dsRet, "ImePec"))
        If ImePec = "" Then ImePec = "D"
        ' Positions have no default check, so a zero after scaling is stored as zero, for this
        ' field and every one below.
        ImeX = ObjVoSingle(TxtVoSingle(ProcitajOdDataSet(dsRet, "ImeX")) * 3.937)
        ImeY = ObjVoSingle(TxtVoSingle(ProcitajOdDataSet(dsRet, "ImeY")) * 3.937)
        ' Box width and height default to 240 and 40 in scaled units, which is about 61 and 10.2
        ' in file units (240 / 3.937, 40 / 3.937). Every boxed field below uses the same pair.
        ' Only an exact zero triggers the default, so a negative size from the file is kept.
        ImeRectW = ObjVoSingle(TxtVoSingle(ProcitajOdDataSet(dsRet, "ImeRectW")) * 3.937)
        If ImeRectW = 0 Then ImeRectW = 240
        ' Width and height get their defaults separately. ImeRectW 50 with ImeRectH 0 in the file
        ' stores a box of 196.85 by 40.
        ImeRectH = ObjVoSingle(TxtVoSingle(ProcitajOdDataSet(dsRet, "ImeRectH")) * 3.937)
        If ImeRectH = 0 Then ImeRectH = 40
        ' Frame keys (…PecRamka) never get a default and are stored as read.
        ImePecRamka = ObjVoStr(ProcitajOdDataSet(dsRet, "ImePecRamka"))
        ' Alignment is kept as text, and only an empty value is replaced. Any other letter from
        ' the file passes through unchecked.
        ImeAlligneH = ObjVoStr(ProcitajOdDataSet(dsRet, "ImeAlligneH"))
        ' Alignment defaults to "L" horizontally and "T" vertically, here and for every boxed
        ' field below.
        If ImeAlligneH = "" Then ImeAlligneH = "L"
        ImeAlligneV = ObjVoStr(ProcitajOdDataSet(dsRet, "ImeAlligneV"))
        If ImeAlligneV = "" Then ImeAlligneV = "T"
        ImeFont = ObjVoStr(ProcitajOdDataSet(dsRet, "ImeFont"))
        If ImeFont = "" Then ImeFont = "Mac C Swiss"
        ImeSFont = ObjVoStr(ProcitajOdDataSet(dsRet, "ImeSFont"))
        If ImeSFont = "" Then ImeSFont = "R"
        ImeGFont = ObjVoInt(ProcitajOdDataSet(dsRet, "ImeGFont"))
        If ImeGFont = 0 Then ImeGFont = 9


        ' ItemCode reads the same eleven keys as Ime and has neither a …Tekst nor a …Zamena key.
        ItemCodePec = ObjVoStr(ProcitajOdDataSet(dsRet, "ItemCodePec"))
        If ItemCodePec = "" Then ItemCodePec = "D"
        ItemCodeX = ObjVoSingle(TxtVoSingle(ProcitajOdDataSet(dsRet, "ItemCodeX")) * 3.937)
        ItemCodeY = ObjVoSingle(TxtVoSingle(ProcitajOdDataSet(dsRet, "ItemCodeY")) * 3.937)
        ' ItemCodeRectW 30 in the file becomes 118.11, while ItemCodeRectH 0 becomes the default
        ' of 40.
        ItemCodeRectW = ObjVoSingle(TxtVoSingle(ProcitajOdDataSet(dsRet, "ItemCodeRectW")) * 3.937)
        If ItemCodeRectW = 0 Then ItemCodeRectW = 240
        ItemCodeRectH = ObjVoSingle(TxtVoSingle(ProcitajOdDataSet(dsRet, "ItemCodeRectH")) * 3.937)
        If ItemCodeRectH = 0 Then ItemCodeRectH = 40
        ItemCodePecRamka = ObjVoStr(ProcitajOdDataSet(dsRet, "ItemCodePecRamka"))
        ItemCodeAlligneH = ObjVoStr(ProcitajOdDataSet(dsRet, "ItemCodeAlligneH"))
        If ItemCodeAlligneH = "" Then ItemCodeAlligneH = "L"
        ItemCodeAlligneV = ObjVoStr(ProcitajOdDataSet(dsRet, "ItemCodeAlligneV"))
        If ItemCodeAlligneV = "" Then ItemCodeAlligneV = "T"
        ItemCodeFont = ObjVoStr(ProcitajOdDataSet(dsRet, "ItemCodeFont"))
        If ItemCodeFont = "" Then ItemCodeFont = "Mac C Swiss"
        ItemCodeSFont = ObjVoStr(ProcitajOdDataSet(dsRet, "ItemCodeSFont"))
        If ItemCodeSFont = "" Then ItemCodeSFont = "R"
        ItemCodeGFont = ObjVoInt(ProcitajOdDataSet(dsRet, "ItemCodeGFont"))
        If ItemCodeGFont = 0 Then ItemCodeGFont = 9

        ' Content also reads only the eleven boxed keys, with no caption key.
        ContentPec = ObjVoStr(ProcitajOdDataSet(dsRet, "ContentPec"))
        If ContentPec = "" Then ContentPec = "D"
        ContentX = ObjVoSingle(TxtVoSingle(ProcitajOdDataSet(dsRet, "ContentX")) * 3.937)
        ContentY = ObjVoSingle(TxtVoSingle(ProcitajOdDataSet(dsRet, "ContentY")) * 3.937)
        ' Nothing in this method checks that a box fits inside the label or the margins. Each
        ' width and height is taken as read, or as its default.
        ContentRectW = ObjVoSingle(TxtVoSingle(ProcitajOdDataSet(dsRet, "ContentRectW")) * 3.937)
        If ContentRectW = 0 Then ContentRectW = 240
        ContentRectH = ObjVoSingle(TxtVoSingle(ProcitajOdDataSet(dsRet, "ContentRectH")) * 3.937)
        If ContentRectH = 0 Then ContentRectH = 40
        ContentPecRamka = ObjVoStr(ProcitajOdDataSet(dsRet, "ContentPecRamka"))
        ContentAlligneH = ObjVoStr(ProcitajOdDataSet(dsRet, "ContentAlligneH"))
        If ContentAlligneH = "" Then ContentAlligneH = "L"
        ContentAlligneV = ObjVoStr(ProcitajOdDataSet(dsRet, "ContentAlligneV"))
        If ContentAlligneV = "" Then ContentAlligneV = "T"
        ContentFont = ObjVoStr(ProcitajOdDataSet(dsRet, "ContentFont"))
        If ContentFont = "" Then ContentFont = "Mac C Swiss"
        ContentSFont = ObjVoStr(ProcitajOdDataSet(dsRet, "ContentSFont"))
        If ContentSFont = "" Then ContentSFont = "R"
        ContentGFont = ObjVoInt(ProcitajOdDataSet(dsRet, "ContentGFont"))
        If ContentGFont = 0 Then ContentGFont = 9

        ' Count is the only boxed field with derived values. After its box is read, a line is
        ' computed from it, and the block also reads a …Tekst caption.
        CountPec = ObjVoStr(ProcitajOdDataSet(dsRet, "CountPec"))
        If CountPec = "" Then CountPec = "D"
        CountX = ObjVoSingle(TxtVoSingle(ProcitajOdDataSet(dsRet, "CountX")) * 3.937)
        CountY = ObjVoSingle(TxtVoSingle(ProcitajOdDataSet(dsRet, "CountY")) * 3.937)
        CountRectW = ObjVoSingle(TxtVoSingle(ProcitajOdDataSet(dsRet, "CountRectW")) * 3.937)
        If CountRectW = 0 Then CountRectW = 240
        CountRectH = ObjVoSingle(TxtVoSingle(ProcitajOdDataSet(dsRet, "CountRectH")) * 3.937)
        If CountRectH = 0 Then CountRectH = 40
        ' The count line is derived from the box only after the width and height defaults are
        ' applied. These four lines must stay below those checks: placed above them, a missing
        ' width would put the line at CountX and a missing height would make it zero length. The
        ' line is vertical, through the horizontal middle of the box, from its top edge to its
        ' bottom edge. With CountX 39.37, CountY 20 and the default 240 by 40 box, it runs at x
        ' 159.37 from y 20 to y 60. The line is not recomputed if CountX, CountY or the box size
        ' change later.
        CountLineX1 = CountX + CountRectW / 2
        ' With CountX 10 and CountRectW 50 in the file, both ends of the line share x = 39.37 +
        ' 196.85 / 2 = 137.795, which is what keeps the line vertical.
        CountLineX2 = CountX + CountRectW / 2
        CountLineY1 = CountY
        ' The zero check keeps a negative CountRectH from the file, and in that case CountLineY2
        ' lies above CountLineY1.
        CountLineY2 = CountY + CountRectH
        ' Count's frame, alignment and font keys are read after the line values and do not feed
        ' into them. They could move above the line lines without any effect.
        CountPecRamka = ObjVoStr(ProcitajOdDataSet(dsRet, "CountPecRamka"))
        CountAlligneH = ObjVoStr(ProcitajOdDataSet(dsRet, "CountAlligneH"))
        If CountAlligneH = "" Then CountAlligneH = "L"
        CountAlligneV = ObjVoStr(ProcitajOdDataSet(dsRet, "CountAlligneV"))
        If CountAlligneV = "" Then CountAlligneV = "T"
        CountFont = ObjVoStr(ProcitajOdDataSet(dsRet, "CountFont"))
        If CountFont = "" Then CountFont = "Mac C Swiss"
        CountSFont = ObjVoStr(ProcitajOdDataSet(dsRet, "CountSFont"))
        If CountSFont = "" Then CountSFont = "R"
        CountGFont = ObjVoInt(ProcitajOdDataSet(dsRet, "CountGFont"))
        If CountGFont = 0 Then CountGFont = 9
        ' Caption keys (…Tekst) never get a default in this method and are stored as read.
        CountTekst = ObjVoStr(ProcitajOdDataSet(dsRet, "CountTekst"))

        ' BBefore reads the eleven boxed keys plus a caption, like Count, but it has no derived
        ' line.
        BBeforePec = ObjVoStr(ProcitajOdDataSet(dsRet, "BBeforePec"))
        If BBeforePec = "" Then BBeforePec = "D"
        ' BBeforeX of 25 in the file is stored as 98.425.
        BBeforeX = ObjVoSingle(TxtVoSingle(ProcitajOdDataSet(dsRet, "BBeforeX")) * 3.937)
        BBeforeY = ObjVoSingle(TxtVoSingle(ProcitajOdDataSet(dsRet, "BBeforeY")) * 3.937)
        BBeforeRectW = ObjVoSingle(TxtVoSingle(ProcitajOdDataSet(dsRet, "BBeforeRectW")) * 3.937)
        If BBeforeRectW = 0 Then BBeforeRectW = 240
        BBeforeRectH = ObjVoSingle(TxtVoSingle(ProcitajOdDataSet(dsRet, "BBeforeRectH")) * 3.937)
        If BBeforeRectH = 0 Then BBeforeRectH = 40
        BBeforePecRamka = ObjVoStr(ProcitajOdDataSet(dsRet, "BBeforePecRamka"))
        BBeforeAlligneH = ObjVoStr(ProcitajOdDataSet(dsRet, "BBeforeAlligneH"))
        If BBeforeAlligneH = "" Then BBeforeAlligneH = "L"
        BBeforeAlligneV = ObjVoStr(ProcitajOdDataSet(dsRet, "BBeforeAlligneV"))
        If BBeforeAlligneV = "" Then BBeforeAlligneV = "T"
        BBeforeFont = ObjVoStr(ProcitajOdDataSet(dsRet, "BBeforeFont"))
        If BBeforeFont = "" Then BBeforeFont = "Mac C Swiss"
        BBeforeSFont = ObjVoStr(ProcitajOdDataSet(dsRet, "BBeforeSFont"))
        If BBeforeSFont = "" Then BBeforeSFont = "R"
        BBeforeGFont = ObjVoInt(ProcitajOdDataSet(dsRet, "BBeforeGFont"))
        If BBeforeGFont = 0 Then BBeforeGFont = 9
        BBeforeTekst = ObjVoStr(ProcitajOdDataSet(dsRet, "BBeforeTekst"))

        ' Sifra reads only the eleven boxed keys, with no caption, like ItemCode and Content.
        SifraPec = ObjVoStr(ProcitajOdDataSet(dsRet, "SifraPec"))
        If SifraPec = "" Then SifraPec = "D"
        SifraX = ObjVoSingle(TxtVoSingle(ProcitajOdDataSet(dsRet, "SifraX")) * 3.937)
        SifraY = ObjVoSingle(TxtVoSingle(ProcitajOdDataSet(dsRet, "SifraY")) * 3.937)
        ' SifraRectW of 40 in the file gives 157.48, which is narrower than the default width of
        ' 240.
        SifraRectW = ObjVoSingle(TxtVoSingle(ProcitajOdDataSet(dsRet, "SifraRectW")) * 3.937)
        If SifraRectW = 0 Then SifraRectW = 240
        SifraRectH = ObjVoSingle(TxtVoSingle(ProcitajOdDataSet(dsRet, "SifraRectH")) * 3.937)
        If SifraRectH = 0 Then SifraRectH = 40
        SifraPecRamka = ObjVoStr(ProcitajOdDataSet(dsRet, "SifraPecRamka"))
        SifraAlligneH = ObjVoStr(ProcitajOdDataSet(dsRet, "SifraAlligneH"))
        If SifraAlligneH = "" Then SifraAlligneH = "L"
        SifraAlligneV = ObjVoStr(ProcitajOdDataSet(dsRet, "SifraAlligneV"))
        If SifraAlligneV = "" Then SifraAlligneV = "T"
        SifraFont = ObjVoStr(ProcitajOdDataSet(dsRet, "SifraFont"))
        If SifraFont = "" Then SifraFont = "Mac C Swiss"
        SifraSFont = ObjVoStr(ProcitajOdDataSet(dsRet, "SifraSFont"))
        If SifraSFont = "" Then SifraSFont = "R"
        SifraGFont = ObjVoInt(ProcitajOdDataSet(dsRet, "SifraGFont"))
        If SifraGFont = 0 Then SifraGFont = 9

        ' Batch reads the eleven boxed keys and then a caption, in the same order as BBefore.
        BatchPec = ObjVoStr(ProcitajOdDataSet(dsRet, "BatchPec"))
        If BatchPec = "" Then BatchPec = "D"
        BatchX = ObjVoSingle(TxtVoSingle(ProcitajOdDataSet(dsRet, "BatchX")) * 3.937)
        BatchY = ObjVoSingle(TxtVoSingle(ProcitajOdDataSet(dsRet, "BatchY")) * 3.937)
        ' BatchRectH of 15 in the file gives 59.055 instead of the default of 40.
        BatchRectW = ObjVoSingle(TxtVoSingle(ProcitajOdDataSet(dsRet, "BatchRectW")) * 3.937)
        If BatchRectW = 0 Then BatchRectW = 240
        BatchRectH = ObjVoSingle(TxtVoSingle(ProcitajOdDataSet(dsRet, "BatchRectH")) * 3.937)
        If BatchRectH = 0 Then BatchRectH = 40
        BatchPecRamka = ObjVoStr(ProcitajOdDataSet(dsRet, "BatchPecRamka"))
        BatchAlligneH = ObjVoStr(ProcitajOdDataSet(dsRet, "BatchAlligneH"))
        If BatchAlligneH = "" Then BatchAlligneH = "L"
        BatchAlligneV = ObjVoStr(ProcitajOdDataSet(dsRet, "BatchAlligneV"))
        If BatchAlligneV = "" Then BatchAlligneV = "T"
        BatchFont = ObjVoStr(ProcitajOdDataSet(dsRet, "BatchFont"))
        If BatchFont = "" Then BatchFont = "Mac C Swiss"
        BatchSFont = ObjVoStr(ProcitajOdDataSet(dsRet, "BatchSFont"))
        If BatchSFont = "" Then BatchSFont = "R"
        BatchGFont = ObjVoInt(ProcitajOdDataSet(dsRet, "BatchGFont"))
        If BatchGFont = 0 Then BatchGFont = 9
        BatchTekst = ObjVoStr(ProcitajOdDataSet(dsRet, "BatchTekst"))

        ' BarKod reads no …RectW or …RectH, so it gets no 240 by 40 box. Its only size values are
        ' SirinaBar and VisinaBar below. Its flag defaults to "D", like the text fields before it.
        BarKodPec = ObjVoStr(ProcitajOdDataSet(dsRet, "BarKodPec"))
        If BarKodPec = "" Then BarKodPec = "D"
        ' BarKodX of 20 in the file is stored as 78.74. The bar width and height below do not get
        ' this factor.
        BarKodX = ObjVoSingle(TxtVoSingle(ProcitajOdDataSet(dsRet, "BarKodX")) * 3.937)
        BarKodY = ObjVoSingle(TxtVoSingle(ProcitajOdDataSet(dsRet, "BarKodY")) * 3.937)
        ' Barcode text size defaults to 8, one less than the text fields.
        GFontBarKod = ObjVoInt(ProcitajOdDataSet(dsRet, "GFontBarKod"))
        If GFontBarKod = 0 Then GFontBarKod = 8
        ' Bar width and height skip TxtVoSingle and the 3.937 scaling, unlike every position and
        ' box size, so a file value of 2 stays 2. Their defaults of 1 and 20 are likewise in file
        ' units.
        SirinaBar = ObjVoSingle(ProcitajOdDataSet(dsRet, "SirinaBar"))
        ' Only an exact zero becomes 1. A negative or fractional width from the file is kept as
        ' converted.
        If SirinaBar = 0 Then SirinaBar = 1
        VisinaBar = ObjVoSingle(ProcitajOdDataSet(dsRet, "VisinaBar"))
        ' VisinaBar of 30 in the file stays 30, while a position of 30 becomes 118.11. Bar height
        ' and positions are therefore held in different units.
        If VisinaBar = 0 Then VisinaBar = 20
        ' BarKodBroj has its own flag, separate from BarKodPec, and also defaults to "D".
        BarKodBroj = ObjVoStr(ProcitajOdDataSet(dsRet, "BarKodBroj"))
        ' Only an empty value becomes "D", so "N" from the file is kept.
        If BarKodBroj = "" Then BarKodBroj = "D"

        'Nova Paleta GS1
        RodenoVoPec = ObjVoStr(ProcitajOdDataSet(dsRet, "RodenoVoPec"))
        ' From here on, print flags default to "N" instead of "D". A layout file without these
        ' keys therefore gets "N" for each of these fields. SSCCOznPec further down is the one
        ' exception and defaults to "D".
        If RodenoVoPec = "" Then RodenoVoPec = "N"
        ' Apart from its flag default, RodenoVo reads the same eleven boxed keys with the same
        ' defaults as the fields above, and then a caption.
        RodenoVoX = ObjVoSingle(TxtVoSingle(ProcitajOdDataSet(dsRet, "RodenoVoX")) * 3.937)
        RodenoVoY = ObjVoSingle(TxtVoSingle(ProcitajOdDataSet(dsRet, "RodenoVoY")) * 3.937)
        ' RodenoVoRectW of 60 in the file gives 236.22.
        RodenoVoRectW = ObjVoSingle(TxtVoSingle(ProcitajOdDataSet(dsRet, "RodenoVoRectW")) * 3.937)
        If RodenoVoRectW = 0 Then RodenoVoRectW = 240
        RodenoVoRectH = ObjVoSingle(TxtVoSingle(ProcitajOdDataSet(dsRet, "RodenoVoRectH")) * 3.937)
        If RodenoVoRectH = 0 Then RodenoVoRectH = 40
        RodenoVoPecRamka = ObjVoStr(ProcitajOdDataSet(dsRet, "RodenoVoPecRamka"))
        RodenoVoAlligneH = ObjVoStr(ProcitajOdDataSet(dsRet, "RodenoVoAlligneH"))
        If RodenoVoAlligneH = "" Then RodenoVoAlligneH = "L"
        RodenoVoAlligneV = ObjVoStr(ProcitajOdDataSet(dsRet, "RodenoVoAlligneV"))
        If RodenoVoAlligneV = "" Then RodenoVoAlligneV = "T"
        RodenoVoFont = ObjVoStr(ProcitajOdDataSet(dsRet, "RodenoVoFont"))
        If RodenoVoFont = "" Then RodenoVoFont = "Mac C Swiss"
        RodenoVoSFont = ObjVoStr(ProcitajOdDataSet(dsRet, "RodenoVoSFont"))
        If RodenoVoSFont = "" Then RodenoVoSFont = "R"
        RodenoVoGFont = ObjVoInt(ProcitajOdDataSet(dsRet, "RodenoVoGFont"))
        If RodenoVoGFont = 0 Then RodenoVoGFont = 9
        RodenoVoTekst = ObjVoStr(ProcitajOdDataSet(dsRet, "RodenoVoTekst"))

        ' Odgledano reads the boxed keys and a caption, with no …Zamena key.
        OdgledanoVoPec = ObjVoStr(ProcitajOdDataSet(dsRet, "OdgledanoVoPec"))
        If OdgledanoVoPec = "" Then OdgledanoVoPec = "N"
        ' OdgledanoVoX of 7 in the file gives 27.559.
        OdgledanoVoX = ObjVoSingle(TxtVoSingle(ProcitajOdDataSet(dsRet, "OdgledanoVoX")) * 3.937)
        OdgledanoVoY = ObjVoSingle(TxtVoSingle(ProcitajOdDataSet(dsRet, "OdgledanoVoY")) * 3.937)
        OdgledanoVoRectW = ObjVoSingle(TxtVoSingle(ProcitajOdDataSet(dsRet, "OdgledanoVoRectW")) * 3.937)
        If OdgledanoVoRectW = 0 Then OdgledanoVoRectW = 240
        OdgledanoVoRectH = ObjVoSingle(TxtVoSingle(ProcitajOdDataSet(dsRet, "OdgledanoVoRectH")) * 3.937)
        If OdgledanoVoRectH = 0 Then OdgledanoVoRectH = 40
        OdgledanoVoPecRamka = ObjVoStr(ProcitajOdDataSet(dsRet, "OdgledanoVoPecRamka"))
        OdgledanoVoAlligneH = ObjVoStr(ProcitajOdDataSet(dsRet, "OdgledanoVoAlligneH"))
        If OdgledanoVoAlligneH = "" Then OdgledanoVoAlligneH = "L"
        OdgledanoVoAlligneV = ObjVoStr(ProcitajOdDataSet(dsRet, "OdgledanoVoAlligneV"))
        If OdgledanoVoAlligneV = "" Then OdgledanoVoAlligneV = "T"
        OdgledanoVoFont = ObjVoStr(ProcitajOdDataSet(dsRet, "OdgledanoVoFont"))
        If OdgledanoVoFont = "" Then OdgledanoVoFont = "Mac C Swiss"
        OdgledanoVoSFont = ObjVoStr(ProcitajOdDataSet(dsRet, "OdgledanoVoSFont"))
        If OdgledanoVoSFont = "" Then OdgledanoVoSFont = "R"
        OdgledanoVoGFont = ObjVoInt(ProcitajOdDataSet(dsRet, "OdgledanoVoGFont"))
        If OdgledanoVoGFont = 0 Then OdgledanoVoGFont = 9
        OdgledanoVoTekst = ObjVoStr(ProcitajOdDataSet(dsRet, "OdgledanoVoTekst"))

        ' Zaklano has the same keys as Odgledano: the boxed set and a caption, with no replacement
        ' key.
        ZaklanoVoPec = ObjVoStr(ProcitajOdDataSet(dsRet, "ZaklanoVoPec"))
        If ZaklanoVoPec = "" Then ZaklanoVoPec = "N"
        ZaklanoVoX = ObjVoSingle(TxtVoSingle(ProcitajOdDataSet(dsRet, "ZaklanoVoX")) * 3.937)
        ZaklanoVoY = ObjVoSingle(TxtVoSingle(ProcitajOdDataSet(dsRet, "ZaklanoVoY")) * 3.937)
        ' ZaklanoVoRectW of 100 in the file gives 393.7.
        ZaklanoVoRectW = ObjVoSingle(TxtVoSingle(ProcitajOdDataSet(dsRet, "ZaklanoVoRectW")) * 3.937)
        If ZaklanoVoRectW = 0 Then ZaklanoVoRectW = 240
        ZaklanoVoRectH = ObjVoSingle(TxtVoSingle(ProcitajOdDataSet(dsRet, "ZaklanoVoRectH")) * 3.937)
        If ZaklanoVoRectH = 0 Then ZaklanoVoRectH = 40
        ZaklanoVoPecRamka = ObjVoStr(ProcitajOdDataSet(dsRet, "ZaklanoVoPecRamka"))
        ZaklanoVoAlligneH = ObjVoStr(ProcitajOdDataSet(dsRet, "ZaklanoVoAlligneH"))
        If ZaklanoVoAlligneH = "" Then ZaklanoVoAlligneH = "L"
        ZaklanoVoAlligneV = ObjVoStr(ProcitajOdDataSet(dsRet, "ZaklanoVoAlligneV"))
        If ZaklanoVoAlligneV = "" Then ZaklanoVoAlligneV = "T"
        ZaklanoVoFont = ObjVoStr(ProcitajOdDataSet(dsRet, "ZaklanoVoFont"))
        If ZaklanoVoFont = "" Then ZaklanoVoFont = "Mac C Swiss"
        ZaklanoVoSFont = ObjVoStr(ProcitajOdDataSet(dsRet, "ZaklanoVoSFont"))
        If ZaklanoVoSFont = "" Then ZaklanoVoSFont = "R"
        ZaklanoVoGFont = ObjVoInt(ProcitajOdDataSet(dsRet, "ZaklanoVoGFont"))
        If ZaklanoVoGFont = 0 Then ZaklanoVoGFont = 9
        ZaklanoVoTekst = ObjVoStr(ProcitajOdDataSet(dsRet, "ZaklanoVoTekst"))

        ' DatKolenje also ends with a caption and no replacement key.
        DatKolenjePec = ObjVoStr(ProcitajOdDataSet(dsRet, "DatKolenjePec"))
        If DatKolenjePec = "" Then DatKolenjePec = "N"
        DatKolenjeX = ObjVoSingle(TxtVoSingle(ProcitajOdDataSet(dsRet, "DatKolenjeX")) * 3.937)
        DatKolenjeY = ObjVoSingle(TxtVoSingle(ProcitajOdDataSet(dsRet, "DatKolenjeY")) * 3.937)
        DatKolenjeRectW = ObjVoSingle(TxtVoSingle(ProcitajOdDataSet(dsRet, "DatKolenjeRectW")) * 3.937)
        If DatKolenjeRectW = 0 Then DatKolenjeRectW = 240
        ' DatKolenjeRectH of 8 in the file gives 31.496, which is lower than the default height of
        ' 40.
        DatKolenjeRectH = ObjVoSingle(TxtVoSingle(ProcitajOdDataSet(dsRet, "DatKolenjeRectH")) * 3.937)
        If DatKolenjeRectH = 0 Then DatKolenjeRectH = 40
        DatKolenjePecRamka = ObjVoStr(ProcitajOdDataSet(dsRet, "DatKolenjePecRamka"))
        DatKolenjeAlligneH = ObjVoStr(ProcitajOdDataSet(dsRet, "DatKolenjeAlligneH"))
        If DatKolenjeAlligneH = "" Then DatKolenjeAlligneH = "L"
        DatKolenjeAlligneV = ObjVoStr(ProcitajOdDataSet(dsRet, "DatKolenjeAlligneV"))
        If DatKolenjeAlligneV = "" Then DatKolenjeAlligneV = "T"
        DatKolenjeFont = ObjVoStr(ProcitajOdDataSet(dsRet, "DatKolenjeFont"))
        If DatKolenjeFont = "" Then DatKolenjeFont = "Mac C Swiss"
        DatKolenjeSFont = ObjVoStr(ProcitajOdDataSet(dsRet, "DatKolenjeSFont"))
        If DatKolenjeSFont = "" Then DatKolenjeSFont = "R"
        DatKolenjeGFont = ObjVoInt(ProcitajOdDataSet(dsRet, "DatKolenjeGFont"))
        If DatKolenjeGFont = 0 Then DatKolenjeGFont = 9
        DatKolenjeTekst = ObjVoStr(ProcitajOdDataSet(dsRet, "DatKolenjeTekst"))

        ' This flag is compared only with the empty string. A file value of one space or a
        ' lowercase "n" is kept and does not become "N".
        DaSeCuvaDoPec = ObjVoStr(ProcitajOdDataSet(dsRet, "DaSeCuvaDoPec"))
        If DaSeCuvaDoPec = "" Then DaSeCuvaDoPec = "N"
        DaSeCuvaDoX = ObjVoSingle(TxtVoSingle(ProcitajOdDataSet(dsRet, "DaSeCuvaDoX")) * 3.937)
        ' DaSeCuvaDoY of 4 in the file is stored as 15.748.
        DaSeCuvaDoY = ObjVoSingle(TxtVoSingle(ProcitajOdDataSet(dsRet, "DaSeCuvaDoY")) * 3.937)
        DaSeCuvaDoRectW = ObjVoSingle(TxtVoSingle(ProcitajOdDataSet(dsRet, "DaSeCuvaDoRectW")) * 3.937)
        If DaSeCuvaDoRectW = 0 Then DaSeCuvaDoRectW = 240
        DaSeCuvaDoRectH = ObjVoSingle(TxtVoSingle(ProcitajOdDataSet(dsRet, "DaSeCuvaDoRectH")) * 3.937)
        If DaSeCuvaDoRectH = 0 Then DaSeCuvaDoRectH = 40
        DaSeCuvaDoPecRamka = ObjVoStr(ProcitajOdDataSet(dsRet, "DaSeCuvaDoPecRamka"))
        DaSeCuvaDoAlligneH = ObjVoStr(ProcitajOdDataSet(dsRet, "DaSeCuvaDoAlligneH"))
        If DaSeCuvaDoAlligneH = "" Then DaSeCuvaDoAlligneH = "L"
        DaSeCuvaDoAlligneV = ObjVoStr(ProcitajOdDataSet(dsRet, "DaSeCuvaDoAlligneV"))
        If DaSeCuvaDoAlligneV = "" Then DaSeCuvaDoAlligneV = "T"
        DaSeCuvaDoFont = ObjVoStr(ProcitajOdDataSet(dsRet, "DaSeCuvaDoFont"))
        If DaSeCuvaDoFont = "" Then DaSeCuvaDoFont = "Mac C Swiss"
        DaSeCuvaDoSFont = ObjVoStr(ProcitajOdDataSet(dsRet, "DaSeCuvaDoSFont"))
        If DaSeCuvaDoSFont = "" Then DaSeCuvaDoSFont = "R"
        DaSeCuvaDoGFont = ObjVoInt(ProcitajOdDataSet(dsRet, "DaSeCuvaDoGFont"))
        If DaSeCuvaDoGFont = 0 Then DaSeCuvaDoGFont = 9
        DaSeCuvaDoTekst = ObjVoStr(ProcitajOdDataSet(dsRet, "DaSeCuvaDoTekst"))
        ' Fields from DaSeCuvaDo through Lot, except OrgEd, also read a …Zamena key. It is stored
        ' as read, with no default.
        DaSeCuvaDoZamena = ObjVoStr(ProcitajOdDataSet(dsRet, "DaSeCuvaDoZamena"))

        ' Raseceno repeats the DaSeCuvaDo key set key for key, including the replacement key at
        ' the end.
        RasecenoVoPec = ObjVoStr(ProcitajOdDataSet(dsRet, "RasecenoVoPec"))
        If RasecenoVoPec = "" Then RasecenoVoPec = "N"
        ' RasecenoVoX of 3 in the file gives 11.811.
        RasecenoVoX = ObjVoSingle(TxtVoSingle(ProcitajOdDataSet(dsRet, "RasecenoVoX")) * 3.937)
        RasecenoVoY = ObjVoSingle(TxtVoSingle(ProcitajOdDataSet(dsRet, "RasecenoVoY")) * 3.937)
        RasecenoVoRectW = ObjVoSingle(TxtVoSingle(ProcitajOdDataSet(dsRet, "RasecenoVoRectW")) * 3.937)
        If RasecenoVoRectW = 0 Then RasecenoVoRectW = 240
        RasecenoVoRectH = ObjVoSingle(TxtVoSingle(ProcitajOdDataSet(dsRet, "RasecenoVoRectH")) * 3.937)
        If RasecenoVoRectH = 0 Then RasecenoVoRectH = 40
        RasecenoVoPecRamka = ObjVoStr(ProcitajOdDataSet(dsRet, "RasecenoVoPecRamka"))
        RasecenoVoAlligneH = ObjVoStr(ProcitajOdDataSet(dsRet, "RasecenoVoAlligneH"))
        If RasecenoVoAlligneH = "" Then RasecenoVoAlligneH = "L"
        RasecenoVoAlligneV = ObjVoStr(ProcitajOdDataSet(dsRet, "RasecenoVoAlligneV"))
        If RasecenoVoAlligneV = "" Then RasecenoVoAlligneV = "T"
        RasecenoVoFont = ObjVoStr(ProcitajOdDataSet(dsRet, "RasecenoVoFont"))
        If RasecenoVoFont = "" Then RasecenoVoFont = "Mac C Swiss"
        RasecenoVoSFont = ObjVoStr(ProcitajOdDataSet(dsRet, "RasecenoVoSFont"))
        If RasecenoVoSFont = "" Then RasecenoVoSFont = "R"
        RasecenoVoGFont = ObjVoInt(ProcitajOdDataSet(dsRet, "RasecenoVoGFont"))
        If RasecenoVoGFont = 0 Then RasecenoVoGFont = 9
        RasecenoVoTekst = ObjVoStr(ProcitajOdDataSet(dsRet, "RasecenoVoTekst"))
        RasecenoVoZamena = ObjVoStr(ProcitajOdDataSet(dsRet, "RasecenoVoZamena"))

        ' DatRasekuv reads the same thirteen keys as Raseceno: the eleven boxed keys, a caption
        ' and a replacement key.
        DatRasekuvPec = ObjVoStr(ProcitajOdDataSet(dsRet, "DatRasekuvPec"))
        If DatRasekuvPec = "" Then DatRasekuvPec = "N"
        DatRasekuvX = ObjVoSingle(TxtVoSingle(ProcitajOdDataSet(dsRet, "DatRasekuvX")) * 3.937)
        DatRasekuvY = ObjVoSingle(TxtVoSingle(ProcitajOdDataSet(dsRet, "DatRasekuvY")) * 3.937)
        ' DatRasekuvRectW of 45 in the file gives 177.165.
        DatRasekuvRectW = ObjVoSingle(TxtVoSingle(ProcitajOdDataSet(dsRet, "DatRasekuvRectW")) * 3.937)
        If DatRasekuvRectW = 0 Then DatRasekuvRectW = 240
        DatRasekuvRectH = ObjVoSingle(TxtVoSingle(ProcitajOdDataSet(dsRet, "DatRasekuvRectH")) * 3.937)
        If DatRasekuvRectH = 0 Then DatRasekuvRectH = 40
        DatRasekuvPecRamka = ObjVoStr(ProcitajOdDataSet(dsRet, "DatRasekuvPecRamka"))
        DatRasekuvAlligneH = ObjVoStr(ProcitajOdDataSet(dsRet, "DatRasekuvAlligneH"))
        If DatRasekuvAlligneH = "" Then DatRasekuvAlligneH = "L"
        DatRasekuvAlligneV = ObjVoStr(ProcitajOdDataSet(dsRet, "DatRasekuvAlligneV"))
        If DatRasekuvAlligneV = "" Then DatRasekuvAlligneV = "T"
        DatRasekuvFont = ObjVoStr(ProcitajOdDataSet(dsRet, "DatRasekuvFont"))
        If DatRasekuvFont = "" Then DatRasekuvFont = "Mac C Swiss"
        DatRasekuvSFont = ObjVoStr(ProcitajOdDataSet(dsRet, "DatRasekuvSFont"))
        If DatRasekuvSFont = "" Then DatRasekuvSFont = "R"
        DatRasekuvGFont = ObjVoInt(ProcitajOdDataSet(dsRet, "DatRasekuvGFont"))
        If DatRasekuvGFont = 0 Then DatRasekuvGFont = 9
        DatRasekuvTekst = ObjVoStr(ProcitajOdDataSet(dsRet, "DatRasekuvTekst"))
        DatRasekuvZamena = ObjVoStr(ProcitajOdDataSet(dsRet, "DatRasekuvZamena"))


        ' Uvoznik reads the boxed keys, a caption and a replacement key. The blank line before
        ' UvoznikZamena changes nothing, because each key is read independently.
        UvoznikPec = ObjVoStr(ProcitajOdDataSet(dsRet, "UvoznikPec"))
        If UvoznikPec = "" Then UvoznikPec = "N"
        UvoznikX = ObjVoSingle(TxtVoSingle(ProcitajOdDataSet(dsRet, "UvoznikX")) * 3.937)
        UvoznikY = ObjVoSingle(TxtVoSingle(ProcitajOdDataSet(dsRet, "UvoznikY")) * 3.937)
        ' UvoznikRectW 0 becomes 240, while UvoznikRectH 6 becomes 23.622.
        UvoznikRectW = ObjVoSingle(TxtVoSingle(ProcitajOdDataSet(dsRet, "UvoznikRectW")) * 3.937)
        If UvoznikRectW = 0 Then UvoznikRectW = 240
        UvoznikRectH = ObjVoSingle(TxtVoSingle(ProcitajOdDataSet(dsRet, "UvoznikRectH")) * 3.937)
        If UvoznikRectH = 0 Then UvoznikRectH = 40
        UvoznikPecRamka = ObjVoStr(ProcitajOdDataSet(dsRet, "UvoznikPecRamka"))
        UvoznikAlligneH = ObjVoStr(ProcitajOdDataSet(dsRet, "UvoznikAlligneH"))
        If UvoznikAlligneH = "" Then UvoznikAlligneH = "L"
        UvoznikAlligneV = ObjVoStr(ProcitajOdDataSet(dsRet, "UvoznikAlligneV"))
        If UvoznikAlligneV = "" Then UvoznikAlligneV = "T"
        UvoznikFont = ObjVoStr(ProcitajOdDataSet(dsRet, "UvoznikFont"))
        If UvoznikFont = "" Then UvoznikFont = "Mac C Swiss"
        UvoznikSFont = ObjVoStr(ProcitajOdDataSet(dsRet, "UvoznikSFont"))
        If UvoznikSFont = "" Then UvoznikSFont = "R"
        UvoznikGFont = ObjVoInt(ProcitajOdDataSet(dsRet, "UvoznikGFont"))
        If UvoznikGFont = 0 Then UvoznikGFont = 9
        UvoznikTekst = ObjVoStr(ProcitajOdDataSet(dsRet, "UvoznikTekst"))

        UvoznikZamena = ObjVoStr(ProcitajOdDataSet(dsRet, "UvoznikZamena"))


        ' ProizPakuv reads the same thirteen keys as Uvoznik.
        ProizPakuvPec = ObjVoStr(ProcitajOdDataSet(dsRet, "ProizPakuvPec"))
        If ProizPakuvPec = "" Then ProizPakuvPec = "N"
        ' ProizPakuvX of 1 in the file gives 3.937, the scale factor itself.
        ProizPakuvX = ObjVoSingle(TxtVoSingle(ProcitajOdDataSet(dsRet, "ProizPakuvX")) * 3.937)
        ProizPakuvY = ObjVoSingle(TxtVoSingle(ProcitajOdDataSet(dsRet, "ProizPakuvY")) * 3.937)
        ProizPakuvRectW = ObjVoSingle(TxtVoSingle(ProcitajOdDataSet(dsRet, "ProizPakuvRectW")) * 3.937)
        If ProizPakuvRectW = 0 Then ProizPakuvRectW = 240
        ProizPakuvRectH = ObjVoSingle(TxtVoSingle(ProcitajOdDataSet(dsRet, "ProizPakuvRectH")) * 3.937)
        If ProizPakuvRectH = 0 Then ProizPakuvRectH = 40
        ProizPakuvPecRamka = ObjVoStr(ProcitajOdDataSet(dsRet, "ProizPakuvPecRamka"))
        ProizPakuvAlligneH = ObjVoStr(ProcitajOdDataSet(dsRet, "ProizPakuvAlligneH"))
        If ProizPakuvAlligneH = "" Then ProizPakuvAlligneH = "L"
        ProizPakuvAlligneV = ObjVoStr(ProcitajOdDataSet(dsRet, "ProizPakuvAlligneV"))
        If ProizPakuvAlligneV = "" Then ProizPakuvAlligneV = "T"
        ProizPakuvFont = ObjVoStr(ProcitajOdDataSet(dsRet, "ProizPakuvFont"))
        If ProizPakuvFont = "" Then ProizPakuvFont = "Mac C Swiss"
        ProizPakuvSFont = ObjVoStr(ProcitajOdDataSet(dsRet, "ProizPakuvSFont"))
        If ProizPakuvSFont = "" Then ProizPakuvSFont = "R"
        ProizPakuvGFont = ObjVoInt(ProcitajOdDataSet(dsRet, "ProizPakuvGFont"))
        If ProizPakuvGFont = 0 Then ProizPakuvGFont = 9
        ProizPakuvTekst = ObjVoStr(ProcitajOdDataSet(dsRet, "ProizPakuvTekst"))
        ProizPakuvZamena = ObjVoStr(ProcitajOdDataSet(dsRet, "ProizPakuvZamena"))

        ' MegOznaka reads the same thirteen keys as ProizPakuv.
        MegOznakaPec = ObjVoStr(ProcitajOdDataSet(dsRet, "MegOznakaPec"))
        If MegOznakaPec = "" Then MegOznakaPec = "N"
        MegOznakaX = ObjVoSingle(TxtVoSingle(ProcitajOdDataSet(dsRet, "MegOznakaX")) * 3.937)
        MegOznakaY = ObjVoSingle(TxtVoSingle(ProcitajOdDataSet(dsRet, "MegOznakaY")) * 3.937)
        ' MegOznakaRectW of 55 in the file gives 216.535.
        MegOznakaRectW = ObjVoSingle(TxtVoSingle(ProcitajOdDataSet(dsRet, "MegOznakaRectW")) * 3.937)
        If MegOznakaRectW = 0 Then MegOznakaRectW = 240
        MegOznakaRectH = ObjVoSingle(TxtVoSingle(ProcitajOdDataSet(dsRet, "MegOznakaRectH")) * 3.937)
        If MegOznakaRectH = 0 Then MegOznakaRectH = 40
        MegOznakaPecRamka = ObjVoStr(ProcitajOdDataSet(dsRet, "MegOznakaPecRamka"))
        MegOznakaAlligneH = ObjVoStr(ProcitajOdDataSet(dsRet, "MegOznakaAlligneH"))
        If MegOznakaAlligneH = "" Then MegOznakaAlligneH = "L"
        MegOznakaAlligneV = ObjVoStr(ProcitajOdDataSet(dsRet, "MegOznakaAlligneV"))
        If MegOznakaAlligneV = "" Then MegOznakaAlligneV = "T"
        MegOznakaFont = ObjVoStr(ProcitajOdDataSet(dsRet, "MegOznakaFont"))
        If MegOznakaFont = "" Then MegOznakaFont = "Mac C Swiss"
        MegOznakaSFont = ObjVoStr(ProcitajOdDataSet(dsRet, "MegOznakaSFont"))
        If MegOznakaSFont = "" Then MegOznakaSFont = "R"
        MegOznakaGFont = ObjVoInt(ProcitajOdDataSet(dsRet, "MegOznakaGFont"))
        If MegOznakaGFont = 0 Then MegOznakaGFont = 9
        MegOznakaTekst = ObjVoStr(ProcitajOdDataSet(dsRet, "MegOznakaTekst"))
        MegOznakaZamena = ObjVoStr(ProcitajOdDataSet(dsRet, "MegOznakaZamena"))

        ' DatPecatenje reads the thirteen keys as well. Like the rest of this group, its print
        ' flag is replaced only when empty.
        DatPecatenjePec = ObjVoStr(ProcitajOdDataSet(dsRet, "DatPecatenjePec"))
        If DatPecatenjePec = "" Then DatPecatenjePec = "N"
        DatPecatenjeX = ObjVoSingle(TxtVoSingle(ProcitajOdDataSet(dsRet, "DatPecatenjeX")) * 3.937)
        DatPecatenjeY = ObjVoSingle(TxtVoSingle(ProcitajOdDataSet(dsRet, "DatPecatenjeY")) * 3.937)
        DatPecatenjeRectW = ObjVoSingle(TxtVoSingle(ProcitajOdDataSet(dsRet, "DatPecatenjeRectW")) * 3.937)
        If DatPecatenjeRectW = 0 Then DatPecatenjeRectW = 240
        ' DatPecatenjeRectH of 12 in the file gives 47.244 rather than the default of 40.
        DatPecatenjeRectH = ObjVoSingle(TxtVoSingle(ProcitajOdDataSet(dsRet, "DatPecatenjeRectH")) * 3.937)
        If DatPecatenjeRectH = 0 Then DatPecatenjeRectH = 40
        DatPecatenjePecRamka = ObjVoStr(ProcitajOdDataSet(dsRet, "DatPecatenjePecRamka"))
        DatPecatenjeAlligneH = ObjVoStr(ProcitajOdDataSet(dsRet, "DatPecatenjeAlligneH"))
        If DatPecatenjeAlligneH = "" Then DatPecatenjeAlligneH = "L"
        DatPecatenjeAlligneV = ObjVoStr(ProcitajOdDataSet(dsRet, "DatPecatenjeAlligneV"))
        If DatPecatenjeAlligneV = "" Then DatPecatenjeAlligneV = "T"
        DatPecatenjeFont = ObjVoStr(ProcitajOdDataSet(dsRet, "DatPecatenjeFont"))
        If DatPecatenjeFont = "" Then DatPecatenjeFont = "Mac C Swiss"
        DatPecatenjeSFont = ObjVoStr(ProcitajOdDataSet(dsRet, "DatPecatenjeSFont"))
        If DatPecatenjeSFont = "" Then DatPecatenjeSFont = "R"
        DatPecatenjeGFont = ObjVoInt(ProcitajOdDataSet(dsRet, "DatPecatenjeGFont"))
        If DatPecatenjeGFont = 0 Then DatPecatenjeGFont = 9
        DatPecatenjeTekst = ObjVoStr(ProcitajOdDataSet(dsRet, "DatPecatenjeTekst"))
        DatPecatenjeZamena = ObjVoStr(ProcitajOdDataSet(dsRet, "DatPecatenjeZamena"))

        ' OrgEd reads the eleven boxed keys and a caption, with no replacement key, unlike the
        ' blocks on either side of it.
        OrgEdPec = ObjVoStr(ProcitajOdDataSet(dsRet, "OrgEdPec"))
        If OrgEdPec = "" Then OrgEdPec = "N"
        OrgEdX = ObjVoSingle(TxtVoSingle(ProcitajOdDataSet(dsRet, "OrgEdX")) * 3.937)
        OrgEdY = ObjVoSingle(TxtVoSingle(ProcitajOdDataSet(dsRet, "OrgEdY")) * 3.937)
        ' OrgEdRectW of 35 in the file gives 137.795.
        OrgEdRectW = ObjVoSingle(TxtVoSingle(ProcitajOdDataSet(dsRet, "OrgEdRectW")) * 3.937)
        If OrgEdRectW = 0 Then OrgEdRectW = 240
        OrgEdRectH = ObjVoSingle(TxtVoSingle(ProcitajOdDataSet(dsRet, "OrgEdRectH")) * 3.937)
        If OrgEdRectH = 0 Then OrgEdRectH = 40
        OrgEdPecRamka = ObjVoStr(ProcitajOdDataSet(dsRet, "OrgEdPecRamka"))
        OrgEdAlligneH = ObjVoStr(ProcitajOdDataSet(dsRet, "OrgEdAlligneH"))
        If OrgEdAlligneH = "" Then OrgEdAlligneH = "L"
        OrgEdAlligneV = ObjVoStr(ProcitajOdDataSet(dsRet, "OrgEdAlligneV"))
        If OrgEdAlligneV = "" Then OrgEdAlligneV = "T"
        OrgEdFont = ObjVoStr(ProcitajOdDataSet(dsRet, "OrgEdFont"))
        If OrgEdFont = "" Then OrgEdFont = "Mac C Swiss"
        OrgEdSFont = ObjVoStr(ProcitajOdDataSet(dsRet, "OrgEdSFont"))
        If OrgEdSFont = "" Then OrgEdSFont = "R"
        OrgEdGFont = ObjVoInt(ProcitajOdDataSet(dsRet, "OrgEdGFont"))
        If OrgEdGFont = 0 Then OrgEdGFont = 9
        OrgEdTekst = ObjVoStr(ProcitajOdDataSet(dsRet, "OrgEdTekst"))

        ' DatRagjanje goes back to the thirteen-key set, with a replacement key at the end.
        DatRagjanjePec = ObjVoStr(ProcitajOdDataSet(dsRet, "DatRagjanjePec"))
        If DatRagjanjePec = "" Then DatRagjanjePec = "N"
        ' DatRagjanjeX of 9 in the file gives 35.433.
        DatRagjanjeX = ObjVoSingle(TxtVoSingle(ProcitajOdDataSet(dsRet, "DatRagjanjeX")) * 3.937)
        DatRagjanjeY = ObjVoSingle(TxtVoSingle(ProcitajOdDataSet(dsRet, "DatRagjanjeY")) * 3.937)
        DatRagjanjeRectW = ObjVoSingle(TxtVoSingle(ProcitajOdDataSet(dsRet, "DatRagjanjeRectW")) * 3.937)
        If DatRagjanjeRectW = 0 Then DatRagjanjeRectW = 240
        DatRagjanjeRectH = ObjVoSingle(TxtVoSingle(ProcitajOdDataSet(dsRet, "DatRagjanjeRectH")) * 3.937)
        If DatRagjanjeRectH = 0 Then DatRagjanjeRectH = 40
        DatRagjanjePecRamka = ObjVoStr(ProcitajOdDataSet(dsRet, "DatRagjanjePecRamka"))
        DatRagjanjeAlligneH = ObjVoStr(ProcitajOdDataSet(dsRet, "DatRagjanjeAlligneH"))
        If DatRagjanjeAlligneH = "" Then DatRagjanjeAlligneH = "L"
        DatRagjanjeAlligneV = ObjVoStr(ProcitajOdDataSet(dsRet, "DatRagjanjeAlligneV"))
        If DatRagjanjeAlligneV = "" Then DatRagjanjeAlligneV = "T"
        DatRagjanjeFont = ObjVoStr(ProcitajOdDataSet(dsRet, "DatRagjanjeFont"))
        If DatRagjanjeFont = "" Then DatRagjanjeFont = "Mac C Swiss"
        DatRagjanjeSFont = ObjVoStr(ProcitajOdDataSet(dsRet, "DatRagjanjeSFont"))
        If DatRagjanjeSFont = "" Then DatRagjanjeSFont = "R"
        DatRagjanjeGFont = ObjVoInt(ProcitajOdDataSet(dsRet, "DatRagjanjeGFont"))
        If DatRagjanjeGFont = 0 Then DatRagjanjeGFont = 9
        DatRagjanjeTekst = ObjVoStr(ProcitajOdDataSet(dsRet, "DatRagjanjeTekst"))
        DatRagjanjeZamena = ObjVoStr(ProcitajOdDataSet(dsRet, "DatRagjanjeZamena"))

        ' Rasa reads the thirteen-key set.
        RasaPec = ObjVoStr(ProcitajOdDataSet(dsRet, "RasaPec"))
        If RasaPec = "" Then RasaPec = "N"
        RasaX = ObjVoSingle(TxtVoSingle(ProcitajOdDataSet(dsRet, "RasaX")) * 3.937)
        RasaY = ObjVoSingle(TxtVoSingle(ProcitajOdDataSet(dsRet, "RasaY")) * 3.937)
        ' RasaRectW of 70 in the file gives 275.59, which is wider than the default of 240.
        RasaRectW = ObjVoSingle(TxtVoSingle(ProcitajOdDataSet(dsRet, "RasaRectW")) * 3.937)
        If RasaRectW = 0 Then RasaRectW = 240
        RasaRectH = ObjVoSingle(TxtVoSingle(ProcitajOdDataSet(dsRet, "RasaRectH")) * 3.937)
        If RasaRectH = 0 Then RasaRectH = 40
        RasaPecRamka = ObjVoStr(ProcitajOdDataSet(dsRet, "RasaPecRamka"))
        RasaAlligneH = ObjVoStr(ProcitajOdDataSet(dsRet, "RasaAlligneH"))
        If RasaAlligneH = "" Then RasaAlligneH = "L"
        RasaAlligneV = ObjVoStr(ProcitajOdDataSet(dsRet, "RasaAlligneV"))
        If RasaAlligneV = "" Then RasaAlligneV = "T"
        RasaFont = ObjVoStr(ProcitajOdDataSet(dsRet, "RasaFont"))
        If RasaFont = "" Then RasaFont = "Mac C Swiss"
        RasaSFont = ObjVoStr(ProcitajOdDataSet(dsRet, "RasaSFont"))
        If RasaSFont = "" Then RasaSFont = "R"
        RasaGFont = ObjVoInt(ProcitajOdDataSet(dsRet, "RasaGFont"))
        If RasaGFont = 0 Then RasaGFont = 9
        RasaTekst = ObjVoStr(ProcitajOdDataSet(dsRet, "RasaTekst"))
        RasaZamena = ObjVoStr(ProcitajOdDataSet(dsRet, "RasaZamena"))

        ' BrMark reads the thirteen-key set.
        BrMarkPec = ObjVoStr(ProcitajOdDataSet(dsRet, "BrMarkPec"))
        If BrMarkPec = "" Then BrMarkPec = "N"
        BrMarkX = ObjVoSingle(TxtVoSingle(ProcitajOdDataSet(dsRet, "BrMarkX")) * 3.937)
        ' BrMarkY of 11 in the file gives 43.307.
        BrMarkY = ObjVoSingle(TxtVoSingle(ProcitajOdDataSet(dsRet, "BrMarkY")) * 3.937)
        BrMarkRectW = ObjVoSingle(TxtVoSingle(ProcitajOdDataSet(dsRet, "BrMarkRectW")) * 3.937)
        If BrMarkRectW = 0 Then BrMarkRectW = 240
        BrMarkRectH = ObjVoSingle(TxtVoSingle(ProcitajOdDataSet(dsRet, "BrMarkRectH")) * 3.937)
        If BrMarkRectH = 0 Then BrMarkRectH = 40
        BrMarkPecRamka = ObjVoStr(ProcitajOdDataSet(dsRet, "BrMarkPecRamka"))
        BrMarkAlligneH = ObjVoStr(ProcitajOdDataSet(dsRet, "BrMarkAlligneH"))
        If BrMarkAlligneH = "" Then BrMarkAlligneH = "L"
        BrMarkAlligneV = ObjVoStr(ProcitajOdDataSet(dsRet, "BrMarkAlligneV"))
        If BrMarkAlligneV = "" Then BrMarkAlligneV = "T"
        BrMarkFont = ObjVoStr(ProcitajOdDataSet(dsRet, "BrMarkFont"))
        If BrMarkFont = "" Then BrMarkFont = "Mac C Swiss"
        BrMarkSFont = ObjVoStr(ProcitajOdDataSet(dsRet, "BrMarkSFont"))
        If BrMarkSFont = "" Then BrMarkSFont = "R"
        BrMarkGFont = ObjVoInt(ProcitajOdDataSet(dsRet, "BrMarkGFont"))
        If BrMarkGFont = 0 Then BrMarkGFont = 9
        BrMarkTekst = ObjVoStr(ProcitajOdDataSet(dsRet, "BrMarkTekst"))
        BrMarkZamena = ObjVoStr(ProcitajOdDataSet(dsRet, "BrMarkZamena"))

        ' BrZdrSert reads the thirteen-key set.
        BrZdrSertPec = ObjVoStr(ProcitajOdDataSet(dsRet, "BrZdrSertPec"))
        If BrZdrSertPec = "" Then BrZdrSertPec = "N"
        BrZdrSertX = ObjVoSingle(TxtVoSingle(ProcitajOdDataSet(dsRet, "BrZdrSertX")) * 3.937)
        BrZdrSertY = ObjVoSingle(TxtVoSingle(ProcitajOdDataSet(dsRet, "BrZdrSertY")) * 3.937)
        ' BrZdrSertRectW of 80 in the file gives 314.96.
        BrZdrSertRectW = ObjVoSingle(TxtVoSingle(ProcitajOdDataSet(dsRet, "BrZdrSertRectW")) * 3.937)
        If BrZdrSertRectW = 0 Then BrZdrSertRectW = 240
        BrZdrSertRectH = ObjVoSingle(TxtVoSingle(ProcitajOdDataSet(dsRet, "BrZdrSertRectH")) * 3.937)
        If BrZdrSertRectH = 0 Then BrZdrSertRectH = 40
        BrZdrSertPecRamka = ObjVoStr(ProcitajOdDataSet(dsRet, "BrZdrSertPecRamka"))
        BrZdrSertAlligneH = ObjVoStr(ProcitajOdDataSet(dsRet, "BrZdrSertAlligneH"))
        If BrZdrSertAlligneH = "" Then BrZdrSertAlligneH = "L"
        BrZdrSertAlligneV = ObjVoStr(ProcitajOdDataSet(dsRet, "BrZdrSertAlligneV"))
        If BrZdrSertAlligneV = "" Then BrZdrSertAlligneV = "T"
        BrZdrSertFont = ObjVoStr(ProcitajOdDataSet(dsRet, "BrZdrSertFont"))
        If BrZdrSertFont = "" Then BrZdrSertFont = "Mac C Swiss"
        BrZdrSertSFont = ObjVoStr(ProcitajOdDataSet(dsRet, "BrZdrSertSFont"))
        If BrZdrSertSFont = "" Then BrZdrSertSFont = "R"
        BrZdrSertGFont = ObjVoInt(ProcitajOdDataSet(dsRet, "BrZdrSertGFont"))
        If BrZdrSertGFont = 0 Then BrZdrSertGFont = 9
        BrZdrSertTekst = ObjVoStr(ProcitajOdDataSet(dsRet, "BrZdrSertTekst"))
        BrZdrSertZamena = ObjVoStr(ProcitajOdDataSet(dsRet, "BrZdrSertZamena"))

        ' Lot is the last block that reads a replacement key.
        LotPec = ObjVoStr(ProcitajOdDataSet(dsRet, "LotPec"))
        If LotPec = "" Then LotPec = "N"
        ' LotX of 14 in the file gives 55.118.
        LotX = ObjVoSingle(TxtVoSingle(ProcitajOdDataSet(dsRet, "LotX")) * 3.937)
        LotY = ObjVoSingle(TxtVoSingle(ProcitajOdDataSet(dsRet, "LotY")) * 3.937)
        LotRectW = ObjVoSingle(TxtVoSingle(ProcitajOdDataSet(dsRet, "LotRectW")) * 3.937)
        If LotRectW = 0 Then LotRectW = 240
        LotRectH = ObjVoSingle(TxtVoSingle(ProcitajOdDataSet(dsRet, "LotRectH")) * 3.937)
        If LotRectH = 0 Then LotRectH = 40
        LotPecRamka = ObjVoStr(ProcitajOdDataSet(dsRet, "LotPecRamka"))
        LotAlligneH = ObjVoStr(ProcitajOdDataSet(dsRet, "LotAlligneH"))
        If LotAlligneH = "" Then LotAlligneH = "L"
        LotAlligneV = ObjVoStr(ProcitajOdDataSet(dsRet, "LotAlligneV"))
        If LotAlligneV = "" Then LotAlligneV = "T"
        LotFont = ObjVoStr(ProcitajOdDataSet(dsRet, "LotFont"))
        If LotFont = "" Then LotFont = "Mac C Swiss"
        LotSFont = ObjVoStr(ProcitajOdDataSet(dsRet, "LotSFont"))
        If LotSFont = "" Then LotSFont = "R"
        LotGFont = ObjVoInt(ProcitajOdDataSet(dsRet, "LotGFont"))
        If LotGFont = 0 Then LotGFont = 9
        LotTekst = ObjVoStr(ProcitajOdDataSet(dsRet, "LotTekst"))
        LotZamena = ObjVoStr(ProcitajOdDataSet(dsRet, "LotZamena"))

        ' A file without the SSCC keys gets "D" for SSCCOznPec but "N" for SSCCPec below, so the
        ' two flags are not in step by default.
        SSCCOznPec = ObjVoStr(ProcitajOdDataSet(dsRet, "SSCCOznPec"))
        If SSCCOznPec = "" Then SSCCOznPec = "D"
        ' Apart from its flag default, SSCCOzn reads the eleven boxed keys and a caption, with no
        ' replacement key, like OrgEd. SSCCOznX of 16 in the file gives 62.992.
        SSCCOznX = ObjVoSingle(TxtVoSingle(ProcitajOdDataSet(dsRet, "SSCCOznX")) * 3.937)
        SSCCOznY = ObjVoSingle(TxtVoSingle(ProcitajOdDataSet(dsRet, "SSCCOznY")) * 3.937)
        SSCCOznRectW = ObjVoSingle(TxtVoSingle(ProcitajOdDataSet(dsRet, "SSCCOznRectW")) * 3.937)
        If SSCCOznRectW = 0 Then SSCCOznRectW = 240
        SSCCOznRectH = ObjVoSingle(TxtVoSingle(ProcitajOdDataSet(dsRet, "SSCCOznRectH")) * 3.937)
        If SSCCOznRectH = 0 Then SSCCOznRectH = 40
        SSCCOznPecRamka = ObjVoStr(ProcitajOdDataSet(dsRet, "SSCCOznPecRamka"))
        SSCCOznAlligneH = ObjVoStr(ProcitajOdDataSet(dsRet, "SSCCOznAlligneH"))
        If SSCCOznAlligneH = "" Then SSCCOznAlligneH = "L"
        SSCCOznAlligneV = ObjVoStr(ProcitajOdDataSet(dsRet, "SSCCOznAlligneV"))
        If SSCCOznAlligneV = "" Then SSCCOznAlligneV = "T"
        SSCCOznFont = ObjVoStr(ProcitajOdDataSet(dsRet, "SSCCOznFont"))
        If SSCCOznFont = "" Then SSCCOznFont = "Mac C Swiss"
        SSCCOznSFont = ObjVoStr(ProcitajOdDataSet(dsRet, "SSCCOznSFont"))
        If SSCCOznSFont = "" Then SSCCOznSFont = "R"
        SSCCOznGFont = ObjVoInt(ProcitajOdDataSet(dsRet, "SSCCOznGFont"))
        If SSCCOznGFont = 0 Then SSCCOznGFont = 9
        SSCCOznTekst = ObjVoStr(ProcitajOdDataSet(dsRet, "SSCCOznTekst"))
        ' The SSCC barcode has a position, text size, bar width and bar height like BarKod above,
        ' but no box, frame or alignment.
        SSCCPec = ObjVoStr(ProcitajOdDataSet(dsRet, "SSCCPec"))
        If SSCCPec = "" Then SSCCPec = "N"
        ' SSCCX and SSCCY are scaled like BarKodX and BarKodY, so 20 in the file becomes 78.74.
        SSCCX = ObjVoSingle(TxtVoSingle(ProcitajOdDataSet(dsRet, "SSCCX")) * 3.937)
        SSCCY = ObjVoSingle(TxtVoSingle(ProcitajOdDataSet(dsRet, "SSCCY")) * 3.937)
        ' Defaults to 8, matching GFontBarKod.
        GFontSSCC = ObjVoInt(ProcitajOdDataSet(dsRet, "GFontSSCC"))
        If GFontSSCC = 0 Then GFontSSCC = 8
        ' Like SirinaBar and VisinaBar, these skip the 3.937 scaling and stay in file units, with
        ' defaults of 1 and 20.
        SirinaSSCC = ObjVoSingle(ProcitajOdDataSet(dsRet, "SirinaSSCC"))
        ' Only an exact zero becomes 1, and a negative width is kept.
        If SirinaSSCC = 0 Then SirinaSSCC = 1
        VisinaSSCC = ObjVoSingle(ProcitajOdDataSet(dsRet, "VisinaSSCC"))
        ' A file height of 30 stays 30 here, while SSCCY of 30 would be stored as 118.11.
        If VisinaSSCC = 0 Then VisinaSSCC = 20
        ' SSCCBroj defaults to "D" even though SSCCPec defaults to "N".
        SSCCBroj = ObjVoStr(ProcitajOdDataSet(dsRet, "SSCCBroj"))
        ' Only an empty value becomes "D", so an SSCCBroj of "N" in the file is kept.
        If SSCCBroj = "" Then SSCCBroj = "D"

    End Sub

End Class

' Reads a label-sheet layout from XML and stores it in the form's fields. It covers the printer
' and orientation, the sheet margins and label grid, and each printable element (logo, name,
' price, two declaration blocks, article code, bar codes, location marks, size). Each element gets
' a print flag, position, box size, alignment, frame flag and font settings. Koordinati makes one
' UnvFunkcii.ZemiOdXML lookup per field and passes each result through ObjVoStr, ObjVoInt or
' ObjVoSingle; most distances first go through TxtVoSingle and are multiplied by 3.937. A few
' fields receive defaults or derived values, and those depend on the order in which keys are read.
Imports System.Drawing.Printing

Partial Public Class PecEtik2
    Inherits System.Windows.Forms.Form

#Region "СТАНДАРДНИ ПРОЦЕДУРИ"

    Dim pkInstalledPrinters As String
    Dim pkResolution As System.Drawing.Printing.PrinterResolution

    Dim KojTekstEtiketa() As TekstEtiketa
    Dim bVoForm As EkranOpst
    Dim bImeFajl As String

    Private Shared ProcitajXML As New UnvFunkcii

    ''' <summary>
    ''' The same PatekaXML and ImeXML go to every lookup, and each key string matches the field it
    ''' fills. Each call overwrites every field it assigns, except bBrojacEtik, which is set only on
    ''' a condition. The stored distances are the scaled figures, not the numbers written in the
    ''' XML.
    ''' </summary>
    Private Sub Koordinati(ByVal PatekaXML As String, ByVal ImeXML As String)
        sPrinter = ObjVoStr(UnvFunkcii.ZemiOdXML(PatekaXML, ImeXML, "Printer"))
        sOrientation = ObjVoStr(UnvFunkcii.ZemiOdXML(PatekaXML, ImeXML, "Orientation"))
        ' Each distance is text converted by TxtVoSingle, multiplied by 3.937, then passed through
        ' ObjVoSingle. For example, a TopMarg of 10 in the XML is stored as 39.37. Every line
        ' below that multiplies by 3.937 follows the same path.
        TopMarg = ObjVoSingle(TxtVoSingle(UnvFunkcii.ZemiOdXML(PatekaXML, ImeXML, "TopMarg")) * 3.937)
        LeftMarg = ObjVoSingle(TxtVoSingle(UnvFunkcii.ZemiOdXML(PatekaXML, ImeXML, "LeftMarg")) * 3.937)
        BrEtikHor = ObjVoInt(UnvFunkcii.ZemiOdXML(PatekaXML, ImeXML, "BrEtikHor"))
        BrEtikVert = ObjVoInt(UnvFunkcii.ZemiOdXML(PatekaXML, ImeXML, "BrEtikVert"))
        ' The label count is the product of the two grid counts, so 3 across and 8 down gives 24.
        ' If either count comes back as zero, the product is skipped and bBrojacEtik keeps
        ' whatever value it held before this call.
        If Not BrEtikHor = 0 AndAlso Not BrEtikVert = 0 Then
            bBrojacEtik = BrEtikHor * BrEtikVert
        End If
        EtikHorOff = ObjVoSingle(TxtVoSingle(UnvFunkcii.ZemiOdXML(PatekaXML, ImeXML, "EtikHorOff")) * 3.937)
        EtikVertOff = ObjVoSingle(TxtVoSingle(UnvFunkcii.ZemiOdXML(PatekaXML, ImeXML, "EtikVertOff")) * 3.937)

        ' The logo block reads a print flag, a file name, a position and a width and height. The
        ' four numbers are scaled, while the flag and file name are kept as read.
        LogoPec = ObjVoStr(UnvFunkcii.ZemiOdXML(PatekaXML, ImeXML, "LogoPec"))
        LogoFile = ObjVoStr(UnvFunkcii.ZemiOdXML(PatekaXML, ImeXML, "LogoFile"))
        LogoX = ObjVoSingle(TxtVoSingle(UnvFunkcii.ZemiOdXML(PatekaXML, ImeXML, "LogoX")) * 3.937)
        LogoY = ObjVoSingle(TxtVoSingle(UnvFunkcii.ZemiOdXML(PatekaXML, ImeXML, "LogoY")) * 3.937)
        LogoSir = ObjVoSingle(TxtVoSingle(UnvFunkcii.ZemiOdXML(PatekaXML, ImeXML, "LogoSir")) * 3.937)
        LogoVis = ObjVoSingle(TxtVoSingle(UnvFunkcii.ZemiOdXML(PatekaXML, ImeXML, "LogoVis")) * 3.937)

        ' The name block sets the pattern that the price, declaration, second declaration and size
        ' blocks repeat under their own prefixes. That pattern is a print flag, X/Y, box width and
        ' height, alignment strings, and the Font, SFont and GFont settings. Changing one block's
        ' keys leaves the others untouched.
        ImePec = ObjVoStr(UnvFunkcii.ZemiOdXML(PatekaXML, ImeXML, "ImePec"))
        ImeX = ObjVoSingle(TxtVoSingle(UnvFunkcii.ZemiOdXML(PatekaXML, ImeXML, "ImeX")) * 3.937)
        ImeY = ObjVoSingle(TxtVoSingle(UnvFunkcii.ZemiOdXML(PatekaXML, ImeXML, "ImeY")) * 3.937)
        ImeRectW = ObjVoSingle(TxtVoSingle(UnvFunkcii.ZemiOdXML(PatekaXML, ImeXML, "ImeRectW")) * 3.937)
        ImeRectH = ObjVoSingle(TxtVoSingle(UnvFunkcii.ZemiOdXML(PatekaXML, ImeXML, "ImeRectH")) * 3.937)
        ImePecRamka = ObjVoStr(UnvFunkcii.ZemiOdXML(PatekaXML, ImeXML, "ImePecRamka"))
        ImeAlligneH = ObjVoStr(UnvFunkcii.ZemiOdXML(PatekaXML, ImeXML, "ImeAlligneH"))
        ImeAlligneV = ObjVoStr(UnvFunkcii.ZemiOdXML(PatekaXML, ImeXML, "ImeAlligneV"))
        ImeFont = ObjVoStr(UnvFunkcii.ZemiOdXML(PatekaXML, ImeXML, "ImeFont"))
        ImeSFont = ObjVoStr(UnvFunkcii.ZemiOdXML(PatekaXML, ImeXML, "ImeSFont"))
        ' The GFont values are read as integers through ObjVoInt and are never scaled, unlike the
        ' positions above them.
        ImeGFont = ObjVoInt(UnvFunkcii.ZemiOdXML(PatekaXML, ImeXML, "ImeGFont"))

        ' The price block has no frame key but adds CenaValuta, which is read as a plain string.
        CenaPec = ObjVoStr(UnvFunkcii.ZemiOdXML(PatekaXML, ImeXML, "CenaPec"))
        CenaX = ObjVoSingle(TxtVoSingle(UnvFunkcii.ZemiOdXML(PatekaXML, ImeXML, "CenaX")) * 3.937)
        CenaY = ObjVoSingle(TxtVoSingle(UnvFunkcii.ZemiOdXML(PatekaXML, ImeXML, "CenaY")) * 3.937)
        CenaRectW = ObjVoSingle(TxtVoSingle(UnvFunkcii.ZemiOdXML(PatekaXML, ImeXML, "CenaRectW")) * 3.937)
        CenaRectH = ObjVoSingle(TxtVoSingle(UnvFunkcii.ZemiOdXML(PatekaXML, ImeXML, "CenaRectH")) * 3.937)
        CenaAlligneH = ObjVoStr(UnvFunkcii.ZemiOdXML(PatekaXML, ImeXML, "CenaAlligneH"))
        CenaAlligneV = ObjVoStr(UnvFunkcii.ZemiOdXML(PatekaXML, ImeXML, "CenaAlligneV"))
        CenaFont = ObjVoStr(UnvFunkcii.ZemiOdXML(PatekaXML, ImeXML, "CenaFont"))
        CenaSFont = ObjVoStr(UnvFunkcii.ZemiOdXML(PatekaXML, ImeXML, "CenaSFont"))
        CenaGFont = ObjVoInt(UnvFunkcii.ZemiOdXML(PatekaXML, ImeXML, "CenaGFont"))
        CenaValuta = ObjVoStr(UnvFunkcii.ZemiOdXML(PatekaXML, ImeXML, "CenaValuta"))

        DeklPec = ObjVoStr(UnvFunkcii.ZemiOdXML(PatekaXML, ImeXML, "DeklPec"))
        DeklX = ObjVoSingle(TxtVoSingle(UnvFunkcii.ZemiOdXML(PatekaXML, ImeXML, "DeklX")) * 3.937)
        DeklY = ObjVoSingle(TxtVoSingle(UnvFunkcii.ZemiOdXML(PatekaXML, ImeXML, "DeklY")) * 3.937)
        DeklRectW = ObjVoSingle(TxtVoSingle(UnvFunkcii.ZemiOdXML(PatekaXML, ImeXML, "DeklRectW")) * 3.937)
        DeklRectH = ObjVoSingle(TxtVoSingle(UnvFunkcii.ZemiOdXML(PatekaXML, ImeXML, "DeklRectH")) * 3.937)
        DeklPecRamka = ObjVoStr(UnvFunkcii.ZemiOdXML(PatekaXML, ImeXML, "DeklPecRamka"))
        DeklAlligneH = ObjVoStr(UnvFunkcii.ZemiOdXML(PatekaXML, ImeXML, "DeklAlligneH"))
        DeklAlligneV = ObjVoStr(UnvFunkcii.ZemiOdXML(PatekaXML, ImeXML, "DeklAlligneV"))
        DeklFont = ObjVoStr(UnvFunkcii.ZemiOdXML(PatekaXML, ImeXML, "DeklFont"))
        DeklSFont = ObjVoStr(UnvFunkcii.ZemiOdXML(PatekaXML, ImeXML, "DeklSFont"))
        DeklGFont = ObjVoInt(UnvFunkcii.ZemiOdXML(PatekaXML, ImeXML, "DeklGFont"))

        ' The article-code block has only a print flag, a scaled position and the three font
        ' settings, with no box, alignment or frame.
        SifArtPec = ObjVoStr(UnvFunkcii.ZemiOdXML(PatekaXML, ImeXML, "SifArtPec"))
        SifArtX = ObjVoSingle(TxtVoSingle(UnvFunkcii.ZemiOdXML(PatekaXML, ImeXML, "SifArtX")) * 3.937)
        SifArtY = ObjVoSingle(TxtVoSingle(UnvFunkcii.ZemiOdXML(PatekaXML, ImeXML, "SifArtY")) * 3.937)
        SifArtFont = ObjVoStr(UnvFunkcii.ZemiOdXML(PatekaXML, ImeXML, "SifArtFont"))
        SifArtSFont = ObjVoStr(UnvFunkcii.ZemiOdXML(PatekaXML, ImeXML, "SifArtSFont"))
        SifArtGFont = ObjVoInt(UnvFunkcii.ZemiOdXML(PatekaXML, ImeXML, "SifArtGFont"))

        BarKodPec = ObjVoStr(UnvFunkcii.ZemiOdXML(PatekaXML, ImeXML, "BarKodPec"))
        BarKodX = ObjVoSingle(TxtVoSingle(UnvFunkcii.ZemiOdXML(PatekaXML, ImeXML, "BarKodX")) * 3.937)
        BarKodY = ObjVoSingle(TxtVoSingle(UnvFunkcii.ZemiOdXML(PatekaXML, ImeXML, "BarKodY")) * 3.937)
        PecBarKod1Kar = ObjVoStr(UnvFunkcii.ZemiOdXML(PatekaXML, ImeXML, "PecBarKod1Kar"))
        ' When the lookup yields an empty string, PecBarKod1Kar is set to "N", so later readers of
        ' this field always find a value.
        If PecBarKod1Kar = "" Then PecBarKod1Kar = "N"
        ' Kordinanti za еден карактер (ако е селектиран)
        BarKod1KarX = ObjVoSingle(TxtVoSingle(UnvFunkcii.ZemiOdXML(PatekaXML, ImeXML, "BarKod1KarX")) * 3.937)
        BarKod1KarY = ObjVoSingle(TxtVoSingle(UnvFunkcii.ZemiOdXML(PatekaXML, ImeXML, "BarKod1KarY")) * 3.937)
        ' A zero single-character position falls back to the main bar-code position. This only
        ' works because BarKodX and BarKodY are read earlier, so these lines must stay after them.
        ' An explicit 0 in the XML is treated the same as a missing value. For example, BarKodX 20
        ' with BarKod1KarX 0 leaves both at 78.74.
        If BarKod1KarX = 0 Then BarKod1KarX = BarKodX
        If BarKod1KarY = 0 Then BarKod1KarY = BarKodY
        GFontBarKod = ObjVoInt(UnvFunkcii.ZemiOdXML(PatekaXML, ImeXML, "GFontBarKod"))
        BarKodTip = ObjVoStr(UnvFunkcii.ZemiOdXML(PatekaXML, ImeXML, "BarKodTip"))
        ' SirinaBar and VisinaBar go straight through ObjVoSingle, skipping TxtVoSingle and the
        ' 3.937 factor, so a 2 in the XML stays 2 here.
        SirinaBar = ObjVoSingle(UnvFunkcii.ZemiOdXML(PatekaXML, ImeXML, "SirinaBar"))
        VisinaBar = ObjVoSingle(UnvFunkcii.ZemiOdXML(PatekaXML, ImeXML, "VisinaBar"))
        BarKodBroj = ObjVoStr(UnvFunkcii.ZemiOdXML(PatekaXML, ImeXML, "BarKodBroj"))

        ' The second bar-code entry reads only a print flag and a scaled position. Its type, size
        ' and font come from none of its own keys.
        BarKod13Pec = ObjVoStr(UnvFunkcii.ZemiOdXML(PatekaXML, ImeXML, "BarKod13Pec"))
        BarKod13X = ObjVoSingle(TxtVoSingle(UnvFunkcii.ZemiOdXML(PatekaXML, ImeXML, "BarKod13X")) * 3.937)
        BarKod13Y = ObjVoSingle(TxtVoSingle(UnvFunkcii.ZemiOdXML(PatekaXML, ImeXML, "BarKod13Y")) * 3.937)

        Dekl2Pec = ObjVoStr(UnvFunkcii.ZemiOdXML(PatekaXML, ImeXML, "Dekl2Pec"))
        Dekl2X = ObjVoSingle(TxtVoSingle(UnvFunkcii.ZemiOdXML(PatekaXML, ImeXML, "Dekl2X")) * 3.937)
        Dekl2Y = ObjVoSingle(TxtVoSingle(UnvFunkcii.ZemiOdXML(PatekaXML, ImeXML, "Dekl2Y")) * 3.937)
        Dekl2RectW = ObjVoSingle(TxtVoSingle(UnvFunkcii.ZemiOdXML(PatekaXML, ImeXML, "Dekl2RectW")) * 3.937)
        Dekl2RectH = ObjVoSingle(TxtVoSingle(UnvFunkcii.ZemiOdXML(PatekaXML, ImeXML, "Dekl2RectH")) * 3.937)
        Dekl2PecRamka = ObjVoStr(UnvFunkcii.ZemiOdXML(PatekaXML, ImeXML, "Dekl2PecRamka"))
        Dekl2AlligneH = ObjVoStr(UnvFunkcii.ZemiOdXML(PatekaXML, ImeXML, "Dekl2AlligneH"))
        Dekl2AlligneV = ObjVoStr(UnvFunkcii.ZemiOdXML(PatekaXML, ImeXML, "Dekl2AlligneV"))
        Dekl2Font = ObjVoStr(UnvFunkcii.ZemiOdXML(PatekaXML, ImeXML, "Dekl2Font"))
        Dekl2SFont = ObjVoStr(UnvFunkcii.ZemiOdXML(PatekaXML, ImeXML, "Dekl2SFont"))
        Dekl2GFont = ObjVoInt(UnvFunkcii.ZemiOdXML(PatekaXML, ImeXML, "Dekl2GFont"))

        ' PecZWOddelno is kept as a string exactly as read, with no default applied when it is
        ' empty, unlike PecBarKod1Kar.
        PecZWOddelno = ObjVoStr(UnvFunkcii.ZemiOdXML(PatekaXML, ImeXML, "PecZWOddelno"))

        ' The three location points each take a scaled X and Y pair. The two GFont values are
        ' integers, and PravVisina and PravSirina are scaled, unlike SirinaBar and VisinaBar.
        LokacXYX = ObjVoSingle(TxtVoSingle(UnvFunkcii.ZemiOdXML(PatekaXML, ImeXML, "LokacXYX")) * 3.937)
        LokacXYY = ObjVoSingle(TxtVoSingle(UnvFunkcii.ZemiOdXML(PatekaXML, ImeXML, "LokacXYY")) * 3.937)
        LokacZX = ObjVoSingle(TxtVoSingle(UnvFunkcii.ZemiOdXML(PatekaXML, ImeXML, "LokacZX")) * 3.937)
        LokacZY = ObjVoSingle(TxtVoSingle(UnvFunkcii.ZemiOdXML(PatekaXML, ImeXML, "LokacZY")) * 3.937)
        LokacWX = ObjVoSingle(TxtVoSingle(UnvFunkcii.ZemiOdXML(PatekaXML, ImeXML, "LokacWX")) * 3.937)
        LokacWY = ObjVoSingle(TxtVoSingle(UnvFunkcii.ZemiOdXML(PatekaXML, ImeXML, "LokacWY")) * 3.937)
        GFontLokacXY = ObjVoInt(UnvFunkcii.ZemiOdXML(PatekaXML, ImeXML, "GFontLokacXY"))
        GFontLokacZW = ObjVoInt(UnvFunkcii.ZemiOdXML(PatekaXML, ImeXML, "GFontLokacZW"))
        PravVisina = ObjVoSingle(TxtVoSingle(UnvFunkcii.ZemiOdXML(PatekaXML, ImeXML, "PravVisina")) * 3.937)
        PravSirina = ObjVoSingle(TxtVoSingle(UnvFunkcii.ZemiOdXML(PatekaXML, ImeXML, "PravSirina")) * 3.937)

        ' The size block is the last one read and follows the full name-block pattern, including
        ' the frame and both alignment keys. No field assigned here depends on another field read
        ' in this block.
        GoleminaPec = ObjVoStr(UnvFunkcii.ZemiOdXML(PatekaXML, ImeXML, "GoleminaPec"))
        GoleminaX = ObjVoSingle(TxtVoSingle(UnvFunkcii.ZemiOdXML(PatekaXML, ImeXML, "GoleminaX")) * 3.937)
        GoleminaY = ObjVoSingle(TxtVoSingle(UnvFunkcii.ZemiOdXML(PatekaXML, ImeXML, "GoleminaY")) * 3.937)
        GoleminaRectW = ObjVoSingle(TxtVoSingle(UnvFunkcii.ZemiOdXML(PatekaXML, ImeXML, "GoleminaRectW")) * 3.937)
        GoleminaRectH = ObjVoSingle(TxtVoSingle(UnvFunkcii.ZemiOdXML(PatekaXML, ImeXML, "GoleminaRectH")) * 3.937)
        GoleminaPecRamka = ObjVoStr(UnvFunkcii.ZemiOdXML(PatekaXML, ImeXML, "GoleminaPecRamka"))
        GoleminaAlligneH = ObjVoStr(UnvFunkcii.ZemiOdXML(PatekaXML, ImeXML, "GoleminaAlligneH"))
        GoleminaAlligneV = ObjVoStr(UnvFunkcii.ZemiOdXML(PatekaXML, ImeXML, "GoleminaAlligneV"))
        GoleminaFont = ObjVoStr(UnvFunkcii.ZemiOdXML(PatekaXML, ImeXML, "GoleminaFont"))
        GoleminaSFont = ObjVoStr(UnvFunkcii.ZemiOdXML(PatekaXML, ImeXML, "GoleminaSFont"))
        GoleminaGFont = ObjVoInt(UnvFunkcii.ZemiOdXML(PatekaXML, ImeXML, "GoleminaGFont"))

    End Sub

#End Region

End Class

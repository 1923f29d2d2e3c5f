' Builds the default label layout and fills label text for the form. EtikDefaultKoord writes a
' complete set of defaults into the form's layout fields: printer, margins, label grid, and the
' position, box, alignment, font and print flag of every text item. TekstGS1 carries one label's
' values. ProveriPromenliviParametri cuts pieces out of its DeklArt text with DajTekstIzmegu, and
' both read the same marker fields, so those markers must be set before either runs. The remaining
' helpers scale an image to fit a box, read the default printer name, and read one value from a
' DataSet.
Imports System.ServiceProcess
Imports System.Drawing.Printing
Imports System.Drawing.Drawing2D
Imports CrystalDecisions.Shared
Imports CrystalDecisions.CrystalReports.Engine

Partial Public Class PecEtikGS1
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Each field it names gets a fixed value whatever it held before, so a call discards any
    ''' layout loaded earlier. Of the markers that DajTekstIzmegu checks, only RasaZamena,
    ''' BrMarkZamena, BrZdrSertZamena and LotZamena are cleared here. RodenoVoZamena through
    ''' DatRagjanjeZamena are not assigned, so they keep their current values.
    ''' </summary>
    Private Sub EtikDefaultKoord()
        ' The name is read at call time, so it follows whatever the system default printer is at
        ' that moment.
        sPrinter = DajImeDefaultPrinter()
        sOrientation = "P"
        TopMarg = 0
        LeftMarg = 0
        BrEtikHor = 1
        BrEtikVert = 1
        ' This is derived from the grid counts rather than set directly: 1 across by 1 down gives
        ' 1. It stays their product only if it is recomputed whenever BrEtikHor or BrEtikVert
        ' changes.
        bBrojacEtik = BrEtikHor * BrEtikVert
        EtikHorOff = 0
        EtikVertOff = 0

        ' The logo and the outer frame both start switched to "N" and no logo file is named; the
        ' logo box starts at 24 by 24.
        LogoPec = "N"
        EtikRamka = "N"
        LogoFile = ""
        LogoX = 0
        LogoY = 0
        LogoSir = 24
        LogoVis = 24

        ' Every boxed text item below repeats one pattern: print flag, X and Y, a 240 by 40 box,
        ' box frame flag, horizontal and vertical alignment codes, then font name, style code and
        ' size. Items that have a Tekst field also start with an empty caption.
        ImePec = "D"
        ImeX = 1
        ImeY = 1
        ImeRectW = 240
        ImeRectH = 40
        ImePecRamka = "N"
        ImeAlligneH = "L"
        ImeAlligneV = "T"
        ImeFont = "Mac C Swiss"
        ImeSFont = "R"
        ImeGFont = 9
        ' The barcode has no box or alignment fields, only a position, a font size, bar width and
        ' height, and a second flag.
        BarKodPec = "D"
        BarKodX = 8
        BarKodY = 68
        GFontBarKod = 7
        SirinaBar = 1
        VisinaBar = 20
        BarKodBroj = "D"

        ItemCodePec = "D"
        ItemCodeX = 1
        ItemCodeY = 1
        ItemCodeRectW = 240
        ItemCodeRectH = 40
        ItemCodePecRamka = "N"
        ItemCodeAlligneH = "L"
        ItemCodeAlligneV = "T"
        ItemCodeFont = "Mac C Swiss"
        ItemCodeSFont = "R"
        ItemCodeGFont = 9

        ContentPec = "D"
        ContentX = 1
        ContentY = 1
        ContentRectW = 240
        ContentRectH = 40
        ContentPecRamka = "N"
        ContentAlligneH = "L"
        ContentAlligneV = "T"
        ContentFont = "Mac C Swiss"
        ContentSFont = "R"
        ContentGFont = 9

        CountPec = "D"
        CountX = 1
        CountY = 1
        CountRectW = 240
        CountRectH = 40
        CountPecRamka = "N"
        CountAlligneH = "L"
        CountAlligneV = "T"
        CountFont = "Mac C Swiss"
        CountSFont = "R"
        CountGFont = 9
        CountTekst = ""

        BatchPec = "D"
        BatchX = 1
        BatchY = 1
        BatchRectW = 240
        BatchRectH = 40
        BatchPecRamka = "N"
        BatchAlligneH = "L"
        BatchAlligneV = "T"
        BatchFont = "Mac C Swiss"
        BatchSFont = "R"
        BatchGFont = 9
        BatchTekst = ""

        BBeforePec = "D"
        BBeforeX = 1
        BBeforeY = 1
        BBeforeRectW = 240
        BBeforeRectH = 40
        BBeforePecRamka = "N"
        BBeforeAlligneH = "L"
        BBeforeAlligneV = "T"
        BBeforeFont = "Mac C Swiss"
        BBeforeSFont = "R"
        BBeforeGFont = 9
        BBeforeTekst = ""

        ' Firma has only a position and font settings, with no box, frame or alignment fields.
        FirmaPec = "D"
        FirmaX = 1
        FirmaY = 1
        FirmaFont = "Mac C Swiss"
        FirmaSFont = "R"
        FirmaGFont = 9

        SifraPec = "D"
        SifraX = 1
        SifraY = 1
        SifraRectW = 240
        SifraRectH = 40
        SifraPecRamka = "N"
        SifraAlligneH = "L"
        SifraAlligneV = "T"
        SifraFont = "Mac C Swiss"
        SifraSFont = "R"
        SifraGFont = 9

        RodenoVoPec = "D"
        RodenoVoX = 1
        RodenoVoY = 1
        RodenoVoRectW = 240
        RodenoVoRectH = 40
        RodenoVoPecRamka = "N"
        RodenoVoAlligneH = "L"
        RodenoVoAlligneV = "T"
        RodenoVoFont = "Mac C Swiss"
        RodenoVoSFont = "R"
        RodenoVoGFont = 9

        OdgledanoVoPec = "D"
        OdgledanoVoX = 1
        OdgledanoVoY = 1
        OdgledanoVoRectW = 240
        OdgledanoVoRectH = 40
        OdgledanoVoPecRamka = "N"
        OdgledanoVoAlligneH = "L"
        OdgledanoVoAlligneV = "T"
        OdgledanoVoFont = "Mac C Swiss"
        OdgledanoVoSFont = "R"
        OdgledanoVoGFont = 9
        OdgledanoVoTekst = ""

        ZaklanoVoPec = "D"
        ZaklanoVoX = 1
        ZaklanoVoY = 1
        ZaklanoVoRectW = 240
        ZaklanoVoRectH = 40
        ZaklanoVoPecRamka = "N"
        ZaklanoVoAlligneH = "L"
        ZaklanoVoAlligneV = "T"
        ZaklanoVoFont = "Mac C Swiss"
        ZaklanoVoSFont = "R"
        ZaklanoVoGFont = 9
        ZaklanoVoTekst = ""

        DatKolenjePec = "D"
        DatKolenjeX = 1
        DatKolenjeY = 1
        DatKolenjeRectW = 240
        DatKolenjeRectH = 40
        DatKolenjePecRamka = "N"
        DatKolenjeAlligneH = "L"
        DatKolenjeAlligneV = "T"
        DatKolenjeFont = "Mac C Swiss"
        DatKolenjeSFont = "R"
        DatKolenjeGFont = 9
        DatKolenjeTekst = ""

        DaSeCuvaDoPec = "D"
        DaSeCuvaDoX = 1
        DaSeCuvaDoY = 1
        DaSeCuvaDoRectW = 240
        DaSeCuvaDoRectH = 40
        DaSeCuvaDoPecRamka = "N"
        DaSeCuvaDoAlligneH = "L"
        DaSeCuvaDoAlligneV = "T"
        DaSeCuvaDoFont = "Mac C Swiss"
        DaSeCuvaDoSFont = "R"
        DaSeCuvaDoGFont = 9
        DaSeCuvaDoTekst = ""

        RasecenoVoPec = "D"
        RasecenoVoX = 1
        RasecenoVoY = 1
        RasecenoVoRectW = 240
        RasecenoVoRectH = 40
        RasecenoVoPecRamka = "N"
        RasecenoVoAlligneH = "L"
        RasecenoVoAlligneV = "T"
        RasecenoVoFont = "Mac C Swiss"
        RasecenoVoSFont = "R"
        RasecenoVoGFont = 9
        RasecenoVoTekst = ""

        DatRasekuvPec = "D"
        DatRasekuvX = 1
        DatRasekuvY = 1
        DatRasekuvRectW = 240
        DatRasekuvRectH = 40
        DatRasekuvPecRamka = "N"
        DatRasekuvAlligneH = "L"
        DatRasekuvAlligneV = "T"
        DatRasekuvFont = "Mac C Swiss"
        DatRasekuvSFont = "R"
        DatRasekuvGFont = 9
        DatRasekuvTekst = ""

        UvoznikPec = "D"
        UvoznikX = 1
        UvoznikY = 1
        UvoznikRectW = 240
        UvoznikRectH = 40
        UvoznikPecRamka = "N"
        UvoznikAlligneH = "L"
        UvoznikAlligneV = "T"
        UvoznikFont = "Mac C Swiss"
        UvoznikSFont = "R"
        UvoznikGFont = 9
        UvoznikTekst = ""

        ProizPakuvPec = "D"
        ProizPakuvX = 1
        ProizPakuvY = 1
        ProizPakuvRectW = 240
        ProizPakuvRectH = 40
        ProizPakuvPecRamka = "N"
        ProizPakuvAlligneH = "L"
        ProizPakuvAlligneV = "T"
        ProizPakuvFont = "Mac C Swiss"
        ProizPakuvSFont = "R"
        ProizPakuvGFont = 9
        ProizPakuvTekst = ""

        MegOznakaPec = "D"
        MegOznakaX = 1
        MegOznakaY = 1
        MegOznakaRectW = 240
        MegOznakaRectH = 40
        MegOznakaPecRamka = "N"
        MegOznakaAlligneH = "L"
        MegOznakaAlligneV = "T"
        MegOznakaFont = "Mac C Swiss"
        MegOznakaSFont = "R"
        MegOznakaGFont = 9
        MegOznakaTekst = ""

        ' From OrgEd onwards the print flags start as "N", unlike the "D" used by the items above.
        OrgEdPec = "N"
        OrgEdX = 1
        OrgEdY = 1
        OrgEdRectW = 240
        OrgEdRectH = 40
        OrgEdPecRamka = "N"
        OrgEdAlligneH = "L"
        OrgEdAlligneV = "T"
        OrgEdFont = "Mac C Swiss"
        OrgEdSFont = "R"
        OrgEdGFont = 9
        OrgEdTekst = ""

        DatRagjanjePec = "N"
        DatRagjanjeX = 1
        DatRagjanjeY = 1
        DatRagjanjeRectW = 240
        DatRagjanjeRectH = 40
        DatRagjanjePecRamka = "N"
        DatRagjanjeAlligneH = "L"
        DatRagjanjeAlligneV = "T"
        DatRagjanjeFont = "Mac C Swiss"
        DatRagjanjeSFont = "R"
        DatRagjanjeGFont = 9
        DatRagjanjeTekst = ""

        RasaPec = "N"
        RasaX = 1
        RasaY = 1
        RasaRectW = 240
        RasaRectH = 40
        RasaPecRamka = "N"
        RasaAlligneH = "L"
        RasaAlligneV = "T"
        RasaFont = "Mac C Swiss"
        RasaSFont = "R"
        RasaGFont = 9
        RasaTekst = ""
        ' With RasaZamena cleared, ProveriPromenliviParametri skips Rasa, and DajTekstIzmegu no
        ' longer treats it as a stop marker until it is set again.
        RasaZamena = ""

        BrMarkPec = "N"
        BrMarkX = 1
        BrMarkY = 1
        BrMarkRectW = 240
        BrMarkRectH = 40
        BrMarkPecRamka = "N"
        BrMarkAlligneH = "L"
        BrMarkAlligneV = "T"
        BrMarkFont = "Mac C Swiss"
        BrMarkSFont = "R"
        BrMarkGFont = 9
        BrMarkTekst = ""
        BrMarkZamena = ""

        BrZdrSertPec = "N"
        BrZdrSertX = 1
        BrZdrSertY = 1
        BrZdrSertRectW = 240
        BrZdrSertRectH = 40
        BrZdrSertPecRamka = "N"
        BrZdrSertAlligneH = "L"
        BrZdrSertAlligneV = "T"
        BrZdrSertFont = "Mac C Swiss"
        BrZdrSertSFont = "R"
        BrZdrSertGFont = 9
        BrZdrSertTekst = ""
        BrZdrSertZamena = ""

        LotPec = "N"
        LotX = 1
        LotY = 1
        LotRectW = 240
        LotRectH = 40
        LotPecRamka = "N"
        LotAlligneH = "L"
        LotAlligneV = "T"
        LotFont = "Mac C Swiss"
        LotSFont = "R"
        LotGFont = 9
        LotTekst = ""
        LotZamena = ""

        SSCCOznPec = "N"
        SSCCOznX = 1
        SSCCOznY = 1
        SSCCOznRectW = 240
        SSCCOznRectH = 40
        SSCCOznPecRamka = "N"
        SSCCOznAlligneH = "L"
        SSCCOznAlligneV = "T"
        SSCCOznFont = "Mac C Swiss"
        SSCCOznSFont = "R"
        SSCCOznGFont = 9
        SSCCOznTekst = ""

        ' The SSCC block has only a position of 10,10, font size 12 and a flag that starts as "D",
        ' even though its print flag is "N".
        SSCCPec = "N"
        SSCCX = 10
        SSCCY = 10
        GFontSSCC = 12
        SSCCBroj = "D"


    End Sub

    ''' <summary>
    ''' Holds the values for one label. bDatKolenje, bDatRasekuv and bDatRagjanje are Date and all
    ''' other fields are String. DeklArt is the source text that ProveriPromenliviParametri splits
    ''' into the marker-driven fields.
    ''' </summary>
    Private Structure TekstGS1
        Public bFirma As String
        Public bSifra As String
        Public bIme As String
        Public bItemCode As String
        Public bContent As String
        Public bCount As String
        Public bCountUnitMeasure As String
        Public bBatch As String
        Public bBestBefore As String
        Public bBarkod As String
        Public bBarkodPrik As String
        Public bRodenoVo As String
        Public bOdgledanoVo As String
        Public bZaklanoVo As String
        Public bDatKolenje As Date
        Public bDaSeCuvaDo As String
        Public bRasecenoVo As String
        Public bUvoznik As String
        Public bDatRasekuv As Date
        Public bProizPakuv As String
        Public bMegOznaka As String
        Public bOrgEd As String
        Public bDatRagjanje As Date
        Public bRasa As String
        Public bBrMark As String
        Public bBrZdrSert As String
        Public bLot As String
        Public bSSCCOznaka As String
        Public bSSCCKod As String
        Public bSSCCKodPrik As String
        Public DeklArt As String
        Public TipEtiketaFile As String
    End Structure


    ''' <summary>
    ''' Scales Img to fit inside MaxWidth by MaxHeight while keeping its proportions: the side with
    ''' the larger ratio to its limit is set to that limit, and the other side follows. For a 400 by
    ''' 200 image in a 100 by 100 box, 4 beats 2, so AspectRatio is 2, bWidth is 100 and bHeight is
    ''' 50. Equal ratios take the Else branch. Smaller images are scaled up too, and when Img is
    ''' Nothing the function returns Nothing.
    ''' </summary>
    Public Shared Function CalculateThumbnailSize(ByRef Img As Image, ByVal MaxWidth As Integer, ByVal MaxHeight As Integer) As Image
        If IsNothing(Img) = False Then
            Dim AspectRatio As Double
            Dim bHeight As Integer
            Dim bWidth As Integer
            ' Get actual Aspect Ratio
            If Img.Width / MaxWidth > Img.Height / MaxHeight Then
                AspectRatio = Img.Width / Img.Height
                ' Img.Width / (Img.Width / MaxWidth) works out to MaxWidth before it is converted
                ' by Konv.ObjVoInt.
                bWidth = Konv.ObjVoInt(Img.Width / (Img.Width / MaxWidth))
                bHeight = Konv.ObjVoInt((bWidth / AspectRatio))
            Else
                AspectRatio = Img.Height / Img.Width
                bHeight = Konv.ObjVoInt(Img.Height / (Img.Height / MaxHeight))
                bWidth = Konv.ObjVoInt((bHeight / AspectRatio))
            End If
            ' GetThumbnailImage returns a new Image for the caller to own. Img itself is not
            ' changed, even though it is passed ByRef.
            CalculateThumbnailSize = Img.GetThumbnailImage(bWidth, bHeight, Nothing, Nothing)
        End If
    End Function

    ''' <summary>
    ''' A new PrinterSettings starts out pointing at the system default printer, so its PrinterName
    ''' is that printer's name; the name passes through Konv.ObjVoStr before it is returned.
    ''' </summary>
    Shared Function DajImeDefaultPrinter() As String
        Dim settings As New System.Drawing.Printing.PrinterSettings
        DajImeDefaultPrinter = Konv.ObjVoStr(settings.PrinterName)
    End Function

    ''' <summary>
    ''' Reads column sPole from the first row of the first table. Any failure, such as no table, no
    ''' row or an unknown column, is swallowed. In that case the function returns Nothing, not an
    ''' empty string.
    ''' </summary>
    Private Function ProcitajOdDataSet(ByVal dsOdXml As DataSet, ByVal sPole As String) As String
        Try
            ProcitajOdDataSet = Konv.ObjVoStr(dsOdXml.Tables(0).Rows(0).Item(sPole))
        Catch
        End Try
    End Function

    ''' <summary>
    ''' Fills the caller's TekstGS1 in place because it is passed ByRef. A field is overwritten only
    ''' when its marker is non-blank and occurs in DeklArt; otherwise it keeps what the caller put
    ''' there. Nothing changes when DeklArt is Nothing or blank. Each check reads DeklArt and writes
    ''' its own field, so the checks do not depend on their order.
    ''' </summary>
    Private Sub ProveriPromenliviParametri(ByRef bTekst As TekstGS1)
        If bTekst.DeklArt IsNot Nothing AndAlso bTekst.DeklArt.Trim <> "" Then
            If RodenoVoZamena.Trim <> "" Then
                ' Each value runs to the next marker or to the end of DeklArt. With markers "#R"
                ' and "#L" in "x#Rmk#L42", bRodenoVo gets "mk" while bLot gets "42". The marker
                ' is searched as stored, with its spaces; Trim is used only for the blank test.
                If bTekst.DeklArt.IndexOf(RodenoVoZamena) >= 0 Then
                    bTekst.bRodenoVo = DajTekstIzmegu(bTekst.DeklArt, RodenoVoZamena)
                End If
            End If
            If OdgledanoVoZamena.Trim <> "" Then
                If bTekst.DeklArt.IndexOf(OdgledanoVoZamena) >= 0 Then
                    bTekst.bOdgledanoVo = DajTekstIzmegu(bTekst.DeklArt, OdgledanoVoZamena)
                End If
            End If
            If ZaklanoVoZamena.Trim <> "" Then
                If bTekst.DeklArt.IndexOf(ZaklanoVoZamena) >= 0 Then
                    bTekst.bZaklanoVo = DajTekstIzmegu(bTekst.DeklArt, ZaklanoVoZamena)
                End If
            End If
            If DatKolenjeZamena.Trim <> "" Then
                If bTekst.DeklArt.IndexOf(DatKolenjeZamena) >= 0 Then
                    ' The captured text stops at the next marker, so only the text up to it goes
                    ' to Konv.ObjVoDate.
                    bTekst.bDatKolenje = Konv.ObjVoDate(DajTekstIzmegu(bTekst.DeklArt, DatKolenjeZamena))
                End If
            End If
            If DaSeCuvaDoZamena.Trim <> "" Then
                If bTekst.DeklArt.IndexOf(DaSeCuvaDoZamena) >= 0 Then
                    bTekst.bDaSeCuvaDo = DajTekstIzmegu(bTekst.DeklArt, DaSeCuvaDoZamena)
                End If
            End If
            If RasecenoVoZamena.Trim <> "" Then
                If bTekst.DeklArt.IndexOf(RasecenoVoZamena) >= 0 Then
                    bTekst.bRasecenoVo = DajTekstIzmegu(bTekst.DeklArt, RasecenoVoZamena)
                End If
            End If
            ' As with bDatKolenje, this value and bDatRagjanje go through Konv.ObjVoDate; every
            ' other captured value is stored as text.
            If DatRasekuvZamena.Trim <> "" Then
                If bTekst.DeklArt.IndexOf(DatRasekuvZamena) >= 0 Then
                    bTekst.bDatRasekuv = Konv.ObjVoDate(DajTekstIzmegu(bTekst.DeklArt, DatRasekuvZamena))
                End If
            End If
            If UvoznikZamena.Trim <> "" Then
                If bTekst.DeklArt.IndexOf(UvoznikZamena) >= 0 Then
                    bTekst.bUvoznik = DajTekstIzmegu(bTekst.DeklArt, UvoznikZamena)
                End If
            End If
            If ProizPakuvZamena.Trim <> "" Then
                If bTekst.DeklArt.IndexOf(ProizPakuvZamena) >= 0 Then
                    bTekst.bProizPakuv = DajTekstIzmegu(bTekst.DeklArt, ProizPakuvZamena)
                End If
            End If
            If MegOznakaZamena.Trim <> "" Then
                If bTekst.DeklArt.IndexOf(MegOznakaZamena) >= 0 Then
                    bTekst.bMegOznaka = DajTekstIzmegu(bTekst.DeklArt, MegOznakaZamena)
                End If
            End If
            If DatRagjanjeZamena.Trim <> "" Then
                If bTekst.DeklArt.IndexOf(DatRagjanjeZamena) >= 0 Then
                    bTekst.bDatRagjanje = Konv.ObjVoDate(DajTekstIzmegu(bTekst.DeklArt, DatRagjanjeZamena))
                End If
            End If
            If RasaZamena.Trim <> "" Then
                If bTekst.DeklArt.IndexOf(RasaZamena) >= 0 Then
                    bTekst.bRasa = DajTekstIzmegu(bTekst.DeklArt, RasaZamena)
                End If
            End If
            If BrMarkZamena.Trim <> "" Then
                If bTekst.DeklArt.IndexOf(BrMarkZamena) >= 0 Then
                    bTekst.bBrMark = DajTekstIzmegu(bTekst.DeklArt, BrMarkZamena)
                End If
            End If
            If BrZdrSertZamena.Trim <> "" Then
                If bTekst.DeklArt.IndexOf(BrZdrSertZamena) >= 0 Then
                    bTekst.bBrZdrSert = DajTekstIzmegu(bTekst.DeklArt, BrZdrSertZamena)
                End If
            End If
            If LotZamena.Trim <> "" Then
                If bTekst.DeklArt.IndexOf(LotZamena) >= 0 Then
                    bTekst.bLot = DajTekstIzmegu(bTekst.DeklArt, LotZamena)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Returns everything from just after the first occurrence of Zamena to the next non-blank
    ''' marker, or to the end of Izvor when no other marker follows. For
    ''' Izvor "ab#cd" and Zamena "#", IndexOf gives 2, so iStart is 3 and iKraj is 5 - 3 = 2, and
    ''' the result is "cd". A marker at the very end gives "", and so does a marker that is not
    ''' found.
    ''' </summary>
    Private Function DajTekstIzmegu(ByVal Izvor As String, ByVal Zamena As String) As String
        ' This IndexOf overload compares by the current culture, and so do the searches below.
        If Izvor.IndexOf(Zamena) >= 0 Then
            Try
                Dim iStart, iKraj As Integer
                iStart = Izvor.IndexOf(Zamena) + Zamena.Length
                ' iKraj is a length, not an end index. iStart + iKraj never exceeds Izvor.Length,
                ' so the Substring stops at the next marker or at the end of Izvor.
                iKraj = Izvor.Length - (Izvor.IndexOf(Zamena) + Zamena.Length)
                ' Every non-blank marker can end the captured text, including Zamena itself, and
                ' the nearest one after iStart wins. For Izvor "a#Rb#Lc" with markers "#R" and
                ' "#L", iStart is 3 and "#L" is found at 4, so iKraj drops to 1 and the result is
                ' "b". A second "#R" would cut the text the same way. Blank markers are skipped
                ' because an empty search string would match at iStart and cut the text to
                ' nothing.
                For Each sOzn As String In New String() {RodenoVoZamena, OdgledanoVoZamena, ZaklanoVoZamena, DatKolenjeZamena, DaSeCuvaDoZamena, RasecenoVoZamena, DatRasekuvZamena, UvoznikZamena, ProizPakuvZamena, MegOznakaZamena, DatRagjanjeZamena, RasaZamena, BrMarkZamena, BrZdrSertZamena, LotZamena}
                    If sOzn IsNot Nothing AndAlso sOzn.Trim <> "" Then
                        Dim iNaredna As Integer = Izvor.IndexOf(sOzn, iStart)
                        ' A marker directly after Zamena gives iNaredna equal to iStart, so iKraj
                        ' becomes 0 and the result is an empty string.
                        If iNaredna >= 0 AndAlso iNaredna - iStart < iKraj Then
                            iKraj = iNaredna - iStart
                        End If
                    End If
                Next
                DajTekstIzmegu = Izvor.Substring(iStart, iKraj)
            Catch ex As Exception
                DajTekstIzmegu = ""
            End Try
        Else
            DajTekstIzmegu = ""
        End If
    End Function

End Class

' Builds the partner and outlet label list for this printing form, then starts printing it. The
' constructor first fills the layout fields in the other parts of PecEtik from the label
' configuration and the general parameters. It then fills fixed lookup tables of number rows and
' bit strings and sets every layout's slot counters to zero. Next it runs sp_PregledKomintObj on
' the shared connection cn and copies each returned row brEtik times into KojTekstEtiketa. All of
' this happens before the reader is closed and PecatiOpst(1) is called, so the print code starts
' with the fields, tables and counters already set.
Imports ADODB
Imports System.Data.SqlClient
Imports System.Text
Imports System.Drawing
Imports System.Drawing.Printing
Imports System
Imports FirmaRT
Imports System.Drawing.Text
Partial Public Class PecEtik : Inherits System.Windows.Forms.Form

#Region "FORMi"

#End Region

    ''' <summary>
    ''' A second connection field. The query in the constructor runs on cn, not on this field.
    ''' </summary>
    Dim myconnnection As SqlClient.SqlConnection
    'constanti oid barkod.dll

    Dim str As StringBuilder
    ''' <summary>
    ''' One Dim with As after each name declares all seven as String. The constructor does not
    ''' assign them, so they stay Nothing until other code of the class sets them.
    ''' </summary>
    Dim left_parity As String, start_code As String, left_code As String,
    middle_code As String, right_code As String, stop_code As String,
    CheckD As String
    ''' <summary>
    ''' Class-level Integer fields start at 0. The constructor below does not touch manja or CS.
    ''' </summary>
    Dim manja As Integer, CS As Integer
    ''' <summary>
    ''' The constructor does not reset this counter, unlike the iBrEtik counters it zeroes
    ''' explicitly. Its starting value is the Integer default of 0 for each new form.
    ''' </summary>
    Dim bBrojacDeklencEtik As Integer
    ''' <summary>
    ''' The constructor also leaves this counter at its default of 0. It is a separate field from
    ''' the iBrEtikHorLANRAVAN2 and iBrEtikVertLANRAVAN2 pair that the constructor resets.
    ''' </summary>
    Dim bBrojacLANRAVAN2 As Integer

    ''' <summary>
    ''' Holds a starting vertical position as a whole number. The constructor does not set it.
    ''' </summary>
    Dim bPocetnaVertSoFriz As Integer

    ''' <summary>
    ''' The text fields and fontSpecijalen keep their defaults (Nothing) until other code assigns
    ''' them. Code that reads them before that must handle Nothing.
    ''' </summary>
    Dim sGorenTekst As String
    Dim sCelos As String
    Dim fontSpecijalen As System.Drawing.Font
    '***********************
    '***********************

    '******     
    Dim iVoFirmaIme As String    'TEKSTUALNA DEKLARACIJA - IME
    ''' <summary>
    ''' Its value is not read from the configuration in the constructor, unlike the sImePret and
    ''' sAdresa fields.
    ''' </summary>
    Dim iVoFirmaAdresa As String 'TEKSTUALNA DEKLARACIJA - ADRESA

    ''' <summary>
    ''' A Boolean field defaults to False, so the option it controls is off unless other code sets
    ''' it.
    ''' </summary>
    Private DaliNeguvaj As Boolean

    ''' <summary>
    ''' An unassigned Date field holds Date.MinValue. Comparisons against it must expect that value
    ''' when nothing has been set.
    ''' </summary>
    Private SecVoFirmi As Date
    ''' <summary>
    ''' An enum field starts at the DaNe member whose underlying value is 0.
    ''' </summary>
    Private SeriskiVoFirmi As DaNe

    ''' <summary>
    ''' The bitmap is Nothing until something creates it. Any drawing onto it must create it first.
    ''' </summary>
    Private myReportBmp As Bitmap

    ''' <summary>
    ''' SecMesto, SecIme and bPrintCovecki_Cirilica keep their defaults (0, 0 and False) because the
    ''' constructor leaves them alone.
    ''' </summary>
    Dim SecMesto As Integer
    Dim SecIme As Integer
    Dim bPrintCovecki_Cirilica As Boolean

    ''' <summary>
    ''' Builds the label list for partners and their outlets. It reads all layout settings, runs the
    ''' partner query with the given filters, expands each row into brEtik copies, and starts
    ''' printing from page 1 when at least one label was produced. Empty filter strings mean no
    ''' value is sent for that filter. When PoObjekti is Da, the outlet code is added to the printed
    ''' code.
    ''' </summary>
    Public Sub New(ByVal VoForma As EkranOpst, ByVal LMarg As Integer, ByVal brEtik As Integer, ByVal sKojaEtiketa As String,
    ByVal KomintOd As String, ByVal KomintDo As String, ByVal Pod1 As String, ByVal Pod2 As String, ByVal Grad As String, ByVal Patnik As String, ByVal TipKup As String,
    ByVal Pod3 As String, ByVal Pod4 As String, ByVal Pod5 As String, ByVal SifTip As String, ByVal KojaCena As String, ByVal SifReg As String, ByVal SifNivo As String, ByVal AktKom As String, ByVal MozeIspor As String,
    ByVal SamoAkt As String,
    ByVal DatumAkt As String, ByVal OdEtikBr As String, ByVal PoObjekti As DaNe, ByVal AktObj As String, ByVal PatOdObj As DaNe)

        ' Counts copies from 1 to brEtik for each row the reader returns. Its value is not used
        ' inside the loop body.
        Dim iBr As Integer

        ' Every layout value is read by key name from the label configuration. A key that is
        ' renamed in the configuration must be renamed here too, or the field gets whatever the
        ' conversion returns for a missing value.
        sImePret = Konv.ObjVoStr(Zemi.ZemiKonfig("IMEPRET"))
        ' Address and place are read with ObjVoStr, so they stay text exactly as stored rather
        ' than being parsed.
        sAdresa = Konv.ObjVoStr(Zemi.ZemiKonfig("ADRESA"))
        sMesto = Konv.ObjVoStr(Zemi.ZemiKonfig("SMESTO"))
        ' Basic layout X positions come from the keys ending in LMarg and Y positions from the
        ' keys ending in Y. They apply to the SifArt, ImeArt, Denari, Pari and SifBar fields.
        ' TxtVoInt makes each one a whole number.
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
        iTMarg = Konv.TxtVoInt(Zemi.ZemiKonfig("TMarg"))
        ' The field name and the key name differ here (bVisinaLenta reads VisinaBar). Searching
        ' the configuration by field name will not find this key.
        bVisinaLenta = Konv.TxtVoInt(Zemi.ZemiKonfig("VisinaBar"))
        ' Read as Single, so the width may be fractional, such as 1.5. The height above is read as
        ' an integer.
        bSirinaElem = Konv.TxtVoSingle(Zemi.ZemiKonfig("SirinaBar"))
        sFKirMal = Konv.ObjVoStr(Zemi.ZemiKonfig("FKirMal"))
        ' Throughout this list, a key starting with G or GF, or ending in a G-prefixed name, holds
        ' the size for the font named by the key just before it. Sizes are read with TxtVoSingle,
        ' so fractional sizes such as 8.5 are kept.
        sGKirMal = Konv.TxtVoSingle(Zemi.ZemiKonfig("GKirMal"))
        FontDenGol = Konv.ObjVoStr(Zemi.ZemiKonfig("FontDenGol"))
        GFontDenGol = Konv.TxtVoSingle(Zemi.ZemiKonfig("GFontDenGol"))
        FontPariGol = Konv.ObjVoStr(Zemi.ZemiKonfig("FontPariGol"))
        GFontPariGol = Konv.TxtVoSingle(Zemi.ZemiKonfig("GFontPariGol"))
        ' Stampac takes the configuration value without any Konv conversion, so it keeps whatever
        ' type ZemiKonfig returns.
        Stampac = Zemi.ZemiKonfig("Stampac")
        FontDekl = Konv.ObjVoStr(Zemi.ZemiKonfig("FontDekl"))
        GFontDekl = Konv.TxtVoSingle(Zemi.ZemiKonfig("GFontDekl"))
        ' Pec keys are stored as text through ObjVoStr, not as DaNe values. Any test on them is a
        ' text comparison.
        PecDekl = Konv.ObjVoStr(Zemi.ZemiKonfig("PecDekl"))
        iDeklLMarg = Konv.TxtVoInt(Zemi.ZemiKonfig("DeklLMarg"))
        iDeklY = Konv.TxtVoInt(Zemi.ZemiKonfig("DeklY"))
        PecEAN13 = Konv.ObjVoStr(Zemi.ZemiKonfig("PecEAN13"))
        PecAltImeArt = Konv.ObjVoStr(Zemi.ZemiKonfig("PecAltImeArt"))
        ' The field ImeVal reads the key EtikImeVal. The EtikPecPari and EtikVtoraCena fields
        ' below keep the Etik prefix in both names.
        ImeVal = Konv.ObjVoStr(Zemi.ZemiKonfig("EtikImeVal"))
        EtikPecPari = Konv.ObjVoStr(Zemi.ZemiKonfig("EtikPecPari"))
        EtikVtoraCena = Konv.ObjVoStr(Zemi.ZemiKonfig("EtikVtoraCena"))
        ' Position and font of the second price: X and Y as integers, the font name as text, and
        ' the size as Single.
        iVtoraCenaX = Konv.TxtVoInt(Zemi.ZemiKonfig("VtoraCenaLMarg"))
        iVtoraCenaY = Konv.TxtVoInt(Zemi.ZemiKonfig("VtoraCenaY"))
        FontVtoraCena = Konv.ObjVoStr(Zemi.ZemiKonfig("FontVtoraCena"))
        GFontVtoraCena = Konv.TxtVoSingle(Zemi.ZemiKonfig("GFontVtoraCena"))
        ' EtikDenSir is read as Single, unlike most positions and sizes in this block, which are
        ' integers.
        EtikDenSir = Konv.TxtVoSingle(Zemi.ZemiKonfig("EtikDenSir"))
        ' The settings with suffix 2 mirror the basic position keys for a second layout. Each
        ' field ends in 2 like its key, except that iDeklX2 reads DeklLMarg2.
        iSifArtX2 = Konv.TxtVoInt(Zemi.ZemiKonfig("SifArtLMarg2"))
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
        FontImeArt2 = Konv.ObjVoStr(Zemi.ZemiKonfig("FontImeArt2"))
        GFontImeArt2 = Konv.TxtVoSingle(Zemi.ZemiKonfig("GFontImeArt2"))
        FontCena2 = Konv.ObjVoStr(Zemi.ZemiKonfig("FontCena2"))
        GFontCena2 = Konv.TxtVoSingle(Zemi.ZemiKonfig("GFontCena2"))
        FontDekl2 = Konv.ObjVoStr(Zemi.ZemiKonfig("FontDekl2"))
        GFontDekl2 = Konv.TxtVoSingle(Zemi.ZemiKonfig("GFontDekl2"))
        PecDekl2 = Konv.ObjVoStr(Zemi.ZemiKonfig("PecDekl2"))
        ' Rect2 is kept as text. It is not converted to a number or a rectangle here.
        Rect2 = Konv.ObjVoStr(Zemi.ZemiKonfig("Rect2"))
        ' The free-text position for the second layout uses the same LMarg/Y key pattern as the
        ' other positions.
        iSlobTekstX2 = Konv.TxtVoInt(Zemi.ZemiKonfig("SlobTekstLMarg2"))
        iSlobTekstY2 = Konv.TxtVoInt(Zemi.ZemiKonfig("SlobTekstY2"))
        ' Each layout reads its own group of settings: labels across, labels down, and the
        ' horizontal and vertical step between labels.
        bBrEtikHor = Konv.TxtVoInt(Zemi.ZemiKonfig("BrEtikHor"))
        bBrEtikVert = Konv.TxtVoInt(Zemi.ZemiKonfig("BrEtikVert"))
        bEtikHorOff = Konv.TxtVoInt(Zemi.ZemiKonfig("EtikHorOff"))
        bEtikVertOff = Konv.TxtVoInt(Zemi.ZemiKonfig("EtikVertOff"))
        ' The second layout has its own counts and steps, so its grid can differ from the basic
        ' one. For example, 2 across here and 3 across for the basic layout.
        bBrEtikHor2 = Konv.TxtVoInt(Zemi.ZemiKonfig("BrEtikHor2"))
        bBrEtikVert2 = Konv.TxtVoInt(Zemi.ZemiKonfig("BrEtikVert2"))
        bEtikHorOff2 = Konv.TxtVoInt(Zemi.ZemiKonfig("EtikHorOff2"))
        bEtikVertOff2 = Konv.TxtVoInt(Zemi.ZemiKonfig("EtikVertOff2"))
        ' The Friz grid values feed bBrojacEtikFriz further down, so a zero in either count gives
        ' zero labels per sheet for that layout.
        bBrEtikHorFriz = Konv.TxtVoInt(Zemi.ZemiKonfig("BrEtikHorFriz"))
        bBrEtikVertFriz = Konv.TxtVoInt(Zemi.ZemiKonfig("BrEtikVertFriz"))
        bEtikHorOffFriz = Konv.TxtVoInt(Zemi.ZemiKonfig("EtikHorOffFriz"))
        bEtikVertOffFriz = Konv.TxtVoInt(Zemi.ZemiKonfig("EtikVertOffFriz"))
        ' Firm name and barcode positions are read without a layout suffix.
        iImeFirmaX = Konv.TxtVoInt(Zemi.ZemiKonfig("ImeFirmaX"))
        iImeFirmaY = Konv.TxtVoInt(Zemi.ZemiKonfig("ImeFirmaY"))
        FontImeFirma = Konv.ObjVoStr(Zemi.ZemiKonfig("FontImeFirma"))
        GolFontImeFirma = Konv.TxtVoSingle(Zemi.ZemiKonfig("GolFontImeFirma"))
        iBarKodX = Konv.TxtVoInt(Zemi.ZemiKonfig("BarKodX"))
        iBarKodY = Konv.TxtVoInt(Zemi.ZemiKonfig("BarKodY"))
        ' The K grid values feed bBrojacEtikK further down. The K text positions and their name
        ' box width and height follow.
        bBrEtikHorK = Konv.TxtVoInt(Zemi.ZemiKonfig("BrEtikHorK"))
        bBrEtikVertK = Konv.TxtVoInt(Zemi.ZemiKonfig("BrEtikVertK"))
        bEtikHorOffK = Konv.TxtVoInt(Zemi.ZemiKonfig("EtikHorOffK"))
        bEtikVertOffK = Konv.TxtVoInt(Zemi.ZemiKonfig("EtikVertOffK"))
        iSifKomX = Konv.TxtVoInt(Zemi.ZemiKonfig("SifKomLMarg"))
        iImeKomX = Konv.TxtVoInt(Zemi.ZemiKonfig("ImeKomLMarg"))
        iSifKomY = Konv.TxtVoInt(Zemi.ZemiKonfig("SifKomY"))
        iImeKomY = Konv.TxtVoInt(Zemi.ZemiKonfig("ImeKomY"))
        ' SirImeKom and VisImeKom are whole-number box sizes, read next to the font name and
        ' Single size for the same text.
        iSirImeKom = Konv.TxtVoInt(Zemi.ZemiKonfig("SirImeKom"))
        iVisImeKom = Konv.TxtVoInt(Zemi.ZemiKonfig("VisImeKom"))
        FontImeKom = Konv.ObjVoStr(Zemi.ZemiKonfig("FontImeKom"))
        GolFontImeKom = Konv.TxtVoSingle(Zemi.ZemiKonfig("GolFontImeKom"))
        TopMargK = Konv.TxtVoInt(Zemi.ZemiKonfig("TopMargK"))
        ' SifKomBrojK is stored as text through ObjVoStr.
        SifKomBrojK = Konv.ObjVoStr(Zemi.ZemiKonfig("SifKomBrojK"))
        bBrEtikHorDek = Konv.TxtVoInt(Zemi.ZemiKonfig("BrEtikHorDek"))
        ' VB identifiers are not case-sensitive, so bBrEtikVertdek names the same field however
        ' its case is written elsewhere.
        bBrEtikVertdek = Konv.TxtVoInt(Zemi.ZemiKonfig("BrEtikVertDek"))
        bEtikHorOffDek = Konv.TxtVoInt(Zemi.ZemiKonfig("EtikHorOffDek"))
        bEtikVertOffDek = Konv.TxtVoInt(Zemi.ZemiKonfig("EtikVertOffDek"))
        ' Dek text settings: one font and size, top and left margins, and five caption strings.
        FontDek = Konv.ObjVoStr(Zemi.ZemiKonfig("FontDek"))
        GFontDek = Konv.TxtVoSingle(Zemi.ZemiKonfig("GFontDek"))
        TMargDek = Konv.TxtVoInt(Zemi.ZemiKonfig("TMargDek"))
        LMargDek = Konv.TxtVoInt(Zemi.ZemiKonfig("LMargDek"))
        NslProizvod = Konv.ObjVoStr(Zemi.ZemiKonfig("NslProizvod"))
        NslModel = Konv.ObjVoStr(Zemi.ZemiKonfig("NslModel"))
        NslProizvoditel = Konv.ObjVoStr(Zemi.ZemiKonfig("NslProizvoditel"))
        NslUvoznik = Konv.ObjVoStr(Zemi.ZemiKonfig("NslUvoznik"))
        NslStandard = Konv.ObjVoStr(Zemi.ZemiKonfig("NslStandard"))
        ' Two more text flags for this layout, read with ObjVoStr like the other Pec flags.
        PecBarKodDek = Konv.ObjVoStr(Zemi.ZemiKonfig("PecBarKodDek"))
        PecRamkaDekl = Konv.ObjVoStr(Zemi.ZemiKonfig("PecRamkaDekl"))
        ' The 128B layout has its grid, name box size, margins, bar height and width, and three
        ' fonts. The bar height and width are read as Single.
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
        FontImeArt128B = Konv.ObjVoStr(Zemi.ZemiKonfig("FontImeArt128B"))
        GFontImeArt128B = Konv.TxtVoSingle(Zemi.ZemiKonfig("GFontImeArt128B"))
        FontImeAlt128B = Konv.ObjVoStr(Zemi.ZemiKonfig("FontImeAlt128B"))
        GFontImeAlt128B = Konv.TxtVoSingle(Zemi.ZemiKonfig("GFontImeAlt128B"))
        FontCena128B = Konv.ObjVoStr(Zemi.ZemiKonfig("FontCena128B"))
        GFontCena128B = Konv.TxtVoSingle(Zemi.ZemiKonfig("GFontCena128B"))
        ' The 128B text and barcode positions go through ObjVoInt, while most other positions use
        ' TxtVoInt. When a key is added to this group, keep the converter its neighbours use.
        iImeArt128BX = Konv.ObjVoInt(Zemi.ZemiKonfig("ImeArt128BX"))
        iImeArt128BY = Konv.ObjVoInt(Zemi.ZemiKonfig("ImeArt128BY"))
        iImeAlt128BX = Konv.ObjVoInt(Zemi.ZemiKonfig("ImeAlt128BX"))
        iImeAlt128BY = Konv.ObjVoInt(Zemi.ZemiKonfig("ImeAlt128BY"))
        iCena128BX = Konv.ObjVoInt(Zemi.ZemiKonfig("Cena128BX"))
        iCena128BY = Konv.ObjVoInt(Zemi.ZemiKonfig("Cena128BY"))
        iBarKod128BX = Konv.ObjVoInt(Zemi.ZemiKonfig("BarKod128BX"))
        ' iBarKOd128BY has a capital O. VB matches identifiers without regard to case, so this is
        ' the same field as any iBarKod128BY spelling.
        iBarKOd128BY = Konv.ObjVoInt(Zemi.ZemiKonfig("BarKod128BY"))
        ' The D layout has its grid counts and steps and its own top margin.
        bBrEtikHorD = Konv.TxtVoInt(Zemi.ZemiKonfig("BrEtikHorD"))
        bBrEtikVertD = Konv.TxtVoInt(Zemi.ZemiKonfig("BrEtikVertD"))
        bEtikHorOffD = Konv.TxtVoInt(Zemi.ZemiKonfig("EtikHorOffD"))
        bEtikVertOffD = Konv.TxtVoInt(Zemi.ZemiKonfig("EtikVertOffD"))
        TopMargD = Konv.TxtVoInt(Zemi.ZemiKonfig("TopMargD"))
        ' Eight pairs of integers, R0 to R7, each with a V key and an S key. The digit in a field
        ' name matches the digit in its key.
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
        ' Five D fonts follow, each as a name and a Single size: FImeArt, FNaslov, FCenaG, FCenaS
        ' and FCenaM.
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
        ' Positions for the D layout, as whole-number X and Y pairs. The N-prefixed keys and the
        ' D-prefixed keys have separate coordinates.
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
        ' The A layout keeps paper orientation as text, then its margins, grid and bar size as
        ' integers.
        APaperOrient = Konv.ObjVoStr(Zemi.ZemiKonfig("APaperOrient"))
        ATopMarg = Konv.TxtVoInt(Zemi.ZemiKonfig("ATopMarg"))
        ALeftMarg = Konv.TxtVoInt(Zemi.ZemiKonfig("ALeftMarg"))
        bBrEtikHorA = Konv.TxtVoInt(Zemi.ZemiKonfig("BrEtikHorA"))
        bBrEtikVertA = Konv.TxtVoInt(Zemi.ZemiKonfig("BrEtikVertA"))
        bEtikHorOffA = Konv.TxtVoInt(Zemi.ZemiKonfig("EtikHorOffA"))
        bEtikVertOffA = Konv.TxtVoInt(Zemi.ZemiKonfig("EtikVertOffA"))
        AVisinaBar = Konv.TxtVoInt(Zemi.ZemiKonfig("AVisinaBar"))
        ASirinaBar = Konv.TxtVoInt(Zemi.ZemiKonfig("ASirinaBar"))
        ' These aR fields differ from the bR fields above only in the first letter, and their keys
        ' carry an A in front. For example, AR0V fills aR0V while R0V fills bR0V.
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
        ' The A keys in this run are the D-layout keys with A in front. For example, FImeArt
        ' becomes AFImeArt and DImeArtX becomes ADImeArtX. Each A value is stored in a separate
        ' field, so the two layouts can be set independently.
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
        ' The BA layout reads orientation as text, one RBA pair, its grid and its own top margin.
        BAPaperOrient = Konv.ObjVoStr(Zemi.ZemiKonfig("BAPaperOrient"))
        RBAV = Konv.TxtVoInt(Zemi.ZemiKonfig("RBAV"))
        RBAS = Konv.TxtVoInt(Zemi.ZemiKonfig("RBAS"))
        bBrEtikHorBA = Konv.TxtVoInt(Zemi.ZemiKonfig("BrEtikHorBA"))
        bBrEtikVertBA = Konv.TxtVoInt(Zemi.ZemiKonfig("BrEtikVertBA"))
        bEtikHorOffBA = Konv.TxtVoInt(Zemi.ZemiKonfig("EtikHorOffBA"))
        bEtikVertOffBA = Konv.TxtVoInt(Zemi.ZemiKonfig("EtikVertOffBA"))
        TopMargBA = Konv.TxtVoInt(Zemi.ZemiKonfig("TopMargBA"))
        ' BA text uses three fonts: article name, price and code. Each has a name read as text and
        ' a Single size.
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
        ' BAV and BAS are a separate integer pair from RBAV and RBAS read above.
        BAV = Konv.TxtVoInt(Zemi.ZemiKonfig("BAV"))
        BAS = Konv.TxtVoInt(Zemi.ZemiKonfig("BAS"))
        ' The B layout reads its grid, top margin and orientation, then one group of settings per
        ' text item.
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
        ' Each B text item is read as five keys: X, Y, F for the font name, GF for the size and SF
        ' as text. ImeArt, Paket, CenaPak, CenaPar, CenaEd, SlTxt and NslCena all follow this
        ' pattern.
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
        ' SirCenaB and VisCenaB are whole-number width and height, read just before the NslCena
        ' text group.
        SirCenaB = Konv.TxtVoInt(Zemi.ZemiKonfig("SirCenaB"))
        VisCenaB = Konv.TxtVoInt(Zemi.ZemiKonfig("VisCenaB"))
        FNslCenaB = Konv.ObjVoStr(Zemi.ZemiKonfig("FNslCenaB"))
        GFNslCenaB = Konv.TxtVoSingle(Zemi.ZemiKonfig("GFNslCenaB"))
        SFNslCenaB = Konv.ObjVoStr(Zemi.ZemiKonfig("SFNslCenaB"))
        ' The S layout reads orientation as text, margins and bar size as integers, and then its
        ' grid.
        SPaperOrient = Konv.ObjVoStr(Zemi.ZemiKonfig("SPaperOrient"))
        STopMarg = Konv.TxtVoInt(Zemi.ZemiKonfig("STopMarg"))
        SLeftMarg = Konv.TxtVoInt(Zemi.ZemiKonfig("SLeftMarg"))
        SVisinaBar = Konv.TxtVoInt(Zemi.ZemiKonfig("SVisinaBar"))
        SSirinaBar = Konv.TxtVoInt(Zemi.ZemiKonfig("SSirinaBar"))
        bBrEtikHorS = Konv.TxtVoInt(Zemi.ZemiKonfig("BrEtikHorS"))
        bBrEtikVertS = Konv.TxtVoInt(Zemi.ZemiKonfig("BrEtikVertS"))
        bEtikHorOffS = Konv.TxtVoInt(Zemi.ZemiKonfig("EtikHorOffS"))
        bEtikVertOffS = Konv.TxtVoInt(Zemi.ZemiKonfig("EtikVertOffS"))
        ' S pairs run S1 to S7, seven pairs starting at 1, while the R pairs above run R0 to R7,
        ' eight pairs starting at 0.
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
        ' Four S fonts follow, each as a name and a Single size: FSifArtS, FImeArtS, FNslS and
        ' FCena2S.
        FSifArtS = Konv.ObjVoStr(Zemi.ZemiKonfig("FSifArtS"))
        GFSifArtS = Konv.TxtVoSingle(Zemi.ZemiKonfig("GFSifArtS"))
        FImeArtS = Konv.ObjVoStr(Zemi.ZemiKonfig("FImeArtS"))
        GFImeArtS = Konv.TxtVoSingle(Zemi.ZemiKonfig("GFImeArtS"))
        FNslS = Konv.ObjVoStr(Zemi.ZemiKonfig("FNslS"))
        GFNslS = Konv.TxtVoSingle(Zemi.ZemiKonfig("GFNslS"))
        FCena2S = Konv.ObjVoStr(Zemi.ZemiKonfig("FCena2S"))
        GFCena2S = Konv.TxtVoSingle(Zemi.ZemiKonfig("GFCena2S"))
        ' S positions come in X/Y pairs. Each Nsl position has its own pair, separate from the
        ' value it sits next to.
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
        ' The LANRAVAN layout has its grid, margins, bar size as Single, name box size, and two
        ' fonts.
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
        ' The MIK positions for this layout use ObjVoInt, like the 128B positions.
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
        ' LANRAVAN2 repeats every LANRAVAN and MIK key with suffix 2. It adds Nom, ImePret and
        ' Logo positions and two text flags that the first LANRAVAN set does not have.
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
        ' PecNomLANRAVAN2 and PecEAN13LANRAVAN2 are text flags, read with ObjVoStr like PecEAN13
        ' above.
        PecNomLANRAVAN2 = Konv.ObjVoStr(Zemi.ZemiKonfig("PecNomLANRAVAN2"))
        PecEAN13LANRAVAN2 = Konv.ObjVoStr(Zemi.ZemiKonfig("PecEAN13LANRAVAN2"))
        FontImePretLANRAVAN2 = Konv.ObjVoStr(Zemi.ZemiKonfig("FontImePretLANRAVAN2"))
        GFontImePretLANRAVAN2 = Konv.TxtVoSingle(Zemi.ZemiKonfig("GFontImePretLANRAVAN2"))
        bRectImePretSirLANRAVAN2 = Konv.TxtVoInt(Zemi.ZemiKonfig("RectImePretSirLANRAVAN2"))
        bRectImePretVisLANRAVAN2 = Konv.TxtVoInt(Zemi.ZemiKonfig("RectImePretVisLANRAVAN2"))
        iImePretMIKX2 = Konv.ObjVoInt(Zemi.ZemiKonfig("ImePretMIKX2"))
        iImePretMIKY2 = Konv.ObjVoInt(Zemi.ZemiKonfig("ImePretMIKY2"))
        iLogoMIKX2 = Konv.ObjVoInt(Zemi.ZemiKonfig("LogoMIKX2"))
        iLogoMIKY2 = Konv.ObjVoInt(Zemi.ZemiKonfig("LogoMIKY2"))
        ' The free-layout counts are always set to 0 here instead of being read from the
        ' configuration.
        slobBrEtikHor = 0
        slobBrEtikVert = 0
        ' The Kor layout has its grid, margins, name box size, one font, and two ObjVoInt
        ' positions.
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
        iKorX = Konv.ObjVoInt(Zemi.ZemiKonfig("KorX"))
        iKorY = Konv.ObjVoInt(Zemi.ZemiKonfig("KorY"))
        iRbrKorX = Konv.ObjVoInt(Zemi.ZemiKonfig("RbrKorX"))
        iRbrKorY = Konv.ObjVoInt(Zemi.ZemiKonfig("RbrKorY"))
        ' The F layout has its grid, then basic-style LMarg and Y positions with suffix F.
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
        ' F fonts, picture position, a free text with its own font, and width and height boxes for
        ' the name and the text.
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
        iSirImeArtF = Konv.TxtVoInt(Zemi.ZemiKonfig("SirImeArtF"))
        iVisImeArtF = Konv.TxtVoInt(Zemi.ZemiKonfig("VisImeArtF"))
        iSirTekstF = Konv.TxtVoInt(Zemi.ZemiKonfig("SirTekstF"))
        iVisTekstF = Konv.TxtVoInt(Zemi.ZemiKonfig("VisTekstF"))
        ' OrientF and PecSifArtF stay as text.
        OrientF = Konv.ObjVoStr(Zemi.ZemiKonfig("OrientF"))
        PecSifArtF = Konv.ObjVoStr(Zemi.ZemiKonfig("PecSifArtF"))
        ' The G layout has positions with suffix G. One exception: iPakuvXG reads the key PakuvG,
        ' while its Y partner reads PakuvYG.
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
        ' The Denari and Pari text in G share one font name, FontDenPariG, but take separate sizes
        ' from GFontDenG and GFontPariG.
        FontDenPariG = Konv.ObjVoStr(Zemi.ZemiKonfig("FontDenPariG"))
        GFontDenG = Konv.TxtVoSingle(Zemi.ZemiKonfig("GFontDenG"))
        GFontPariG = Konv.TxtVoSingle(Zemi.ZemiKonfig("GFontPariG"))
        FontSifArtPakuvG = Konv.ObjVoStr(Zemi.ZemiKonfig("FontSifArtPakuvG"))
        GFontSifArtPakuvG = Konv.TxtVoSingle(Zemi.ZemiKonfig("GFontSifArtPakuvG"))
        ' The rest of G: free-text position, name box size, grid, and a separate box size for
        ' Denari.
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
        ' The two Prefix values are kept as text exactly as configured.
        Prefix_MKProiz = Konv.ObjVoStr(Zemi.ZemiKonfig("Prefix_MKProiz"))
        Prefix_MKZaSite = Konv.ObjVoStr(Zemi.ZemiKonfig("Prefix_MKZaSite"))
        ' SokriValuta and SokriDeni are read as text, last in the list. Nothing later in the
        ' constructor depends on their order.
        sokriValuta = Konv.ObjVoStr(Zemi.ZemiKonfig("SokriValuta"))
        sokriDeni = Konv.ObjVoStr(Zemi.ZemiKonfig("SokriDeni"))

        '***************************************************************************************
        ImeMalCena = TekParam.CenaNaslov2
        ' The price titles come from the general parameters, not from the label configuration. The
        ' mapping is not in numeric order: the Mal title comes from the second setting, Dog from
        ' the first, Got from the third, and Spe from its own setting.
        ImeDogCena = TekParam.CenaNaslov1
        ImeGotCena = TekParam.CenaNaslov3
        ImeSpeCena = TekParam.CenaNaslovSpe
        ' These printing options are fixed on every time the form is built. They are not read from
        ' the configuration: human-readable text is printed, the name is printed, the barcode is
        ' printed, the declaration is printed, and the text is 9 points high at an offset of 2.
        bDaliCoveckiZnaci = True
        bGoleminaFont = 9
        ' The name font is the current number font. The size 9 set above is applied to it
        ' elsewhere.
        bImeFont = TekProm.fontTekNum
        bOffYPredCovecki = 2
        bPecIme = DaNe.Da
        bPecBarKod = DaNe.Da
        bPecDekl = DaNe.Da

        ' The table has 103 rows, indexed 0 to 102, and the first value of each row always equals
        ' its own index. Rows must stay in order, because a lookup by position and a lookup by
        ' first value must give the same row.
        aSiteCode = New Integer(102)() {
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
                   New Integer() {102, 1, 4, 6, 1, 8, 3}
                  }

        ' The three start rows have the same seven-value shape as aSiteCode rows. Their first
        ' values, 103 to 105, continue the numbering after the table's last index, 102.
        aStartA = {103, 1, 2, 4, 1, 9, 1}
        ' aStartA, aStartB and aStartC differ only in their first value and in the sixth and
        ' seventh values.
        aStartB = {104, 1, 2, 4, 1, 7, 1}
        aStartC = {105, 1, 2, 4, 1, 7, 3}
        ' aStop and aTerm both have 0 as their first value, the same as aSiteCode row 0. A search
        ' by first value alone cannot tell them apart from that row.
        aStop = {0, 1, 2, 6, 3, 10, 1}
        ' aTerm has 0 in its last four places, unlike every other row here.
        aTerm = {0, 1, 2, 0, 0, 0, 0}
        ' These two rows are exact copies of aSiteCode rows 100 and 99, first value included. If a
        ' table row is edited, the matching copy must be edited too.
        aShiftB = {100, 1, 1, 3, 4, 8, 3}
        aShiftC = {99, 1, 1, 3, 3, 7, 4}

        ' Each table holds ten 7-character bit strings, indexed by digit 0 to 9.
        LeftHand_Odd = New String(9) {"0001101", "0011001", "0010011", "0111101", "0100011", "0110001", "0101111", "0111011", "0110111", "0001011"}
        ' Both left-hand tables must stay aligned by digit. A Parity letter chooses only which
        ' table is used, so the entry index is the same digit in either table.
        LeftHand_Even = New String(9) {"0100111", "0110011", "0011011", "0100001", "0011101", "0111001", "0000101", "0010001", "0001001", "0010111"}
        ' Each Right_Hand entry is the bitwise complement of the LeftHand_Odd entry at the same
        ' index. For example, "0001101" becomes "1110010". Each LeftHand_Even entry is the
        ' matching Right_Hand entry reversed. Changing one table without the other two breaks
        ' these relations.
        Right_Hand = New String(9) {"1110010", "1100110", "1101100", "1000010", "1011100", "1001110", "1010000", "1000100", "1001000", "1110100"}
        ' Each parity string has six letters, O or E, which pick between the odd and even
        ' left-hand tables for six positions in turn. The array is indexed by digit 0 to 9.
        Parity = New String(9) {"OOOOOO", "OOEOEE", "OOEEOE", "OOEEEO", "OEOOEE", "OEEOOE", "OEEEOO", "OEOEOE", "OEOEEO", "OEEOEO"}

        ' The string runs through every printable character from space to tilde in code order, so
        ' a character's position equals its character code minus 32. For example, "A" (65) is at
        ' index 33. Chr(34) supplies the double quote, which cannot appear bare inside a VB string
        ' literal. Code_B below is declared with upper bound 105, so it must keep exactly 106
        ' entries of 11 characters each.
        sKarakteri = " !" & Chr(34) & "#$%&'()*+,-./0123456789:;<=>?@ABCDEFGHIJKLMNOPQRSTUVWXYZ[\]^_`abcdefghijklmnopqrstuvwxyz{|}~"

        ' Turble sencies to alpha and numeric values.
        Code_B = New String(105) { _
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

        ' All position counters start at 0, so printing begins in the top-left label slot of the
        ' first sheet.
        iBrojac = 0
        ' iBrojac and iBrojacDosegaVkupno start at 0, so counting starts fresh for each new form.
        iBrojacDosegaVkupno = 0
        iBrEtikHor = 0
        iBrEtikVert = 0
        ' Each layout has its own across/down counter pair. Moving to the next slot in one layout
        ' does not move any other layout's position.
        iBrEtikHorFriz = 0
        iBrEtikVertFriz = 0
        ' The K, Dek and 128B pairs follow the same rule. Resetting only one of a pair would leave
        ' the slot position half reset.
        iBrEtikHorK = 0
        iBrEtikVertK = 0
        iBrEtikHorDe = 0
        iBrEtikVertDe = 0
        iBrEtikHor128B = 0
        iBrEtikVert128B = 0
        ' Both LANRAVAN layouts reset here. These are separate fields from bBrojacLANRAVAN2, which
        ' is not reset.
        iBrEtikHorLANRAVAN = 0
        iBrEtikVertLANRAVAN = 0
        iBrEtikHorLANRAVAN2 = 0
        iBrEtikVertLANRAVAN2 = 0
        ' The remaining pairs cover Kor, D, A, BA, B, S and G. Each is set to 0 alongside the
        ' rest.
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
        ' The labels per sheet are the count across multiplied by the count down. For example, 3
        ' across and 8 down give 24. Only the basic, Friz and K layouts get a per-sheet total
        ' here.
        bBrojacEtik = bBrEtikHor * bBrEtikVert
        ' If either count is 0, the per-sheet total for that layout is 0.
        bBrojacEtikFriz = bBrEtikHorFriz * bBrEtikVertFriz
        bBrojacEtikK = bBrEtikHorK * bBrEtikVertK
        ' The starting label number defaults to 0. It is overwritten below only when a non-blank
        ' value is given.
        iOdEtikBr = 0
        ' The two Arial Narrow fonts are named directly. The other two fonts follow the current
        ' text and number fonts chosen elsewhere in the program.
        fKirGol = New Font(TekProm.fontTek, 16, FontStyle.Regular)
        fLatMal = New Font(TekProm.fontTekNum, 8, FontStyle.Regular)
        ' fLatGol and fLatMid are both bold, and fLatMid is exactly half the size of fLatGol (21
        ' and 42).
        fLatGol = New Font("Arial Narrow", 42, FontStyle.Bold)
        fLatMid = New Font("Arial Narrow", 21, FontStyle.Bold)
        ' SelCmd only holds the stored procedure name given to the command below.
        Dim SelCmd As String
        Dim CmdVo As SqlClient.SqlCommand

        ' The reader reads forward only. It is opened once, read to the end or to a break, and
        ' closed before printing.
        Dim dtVoReader As SqlClient.SqlDataReader

        ' The procedure name is fixed. Parameter names below must match the procedure's declared
        ' parameters, because a stored procedure binds them by name.
        SelCmd = "sp_PregledKomintObj"
        ' The calling form must be stored before the reader loop, because the loop checks its
        ' SakaPrekin flag after every copy.
        bVoForm = VoForma
        ' The command is built fresh for each form, so no parameters carry over from an earlier
        ' query.
        CmdVo = New SqlClient.SqlCommand
        With CmdVo
            ' The command runs on whatever connection cn holds at this point.
            .Connection = cn
            ' With StoredProcedure, CommandText is read as a procedure name, not as an SQL
            ' statement. Parameters are passed by name rather than spliced into text.
            .CommandType = CommandType.StoredProcedure
            .CommandText = SelCmd
            ' Leaves the collection empty, so the adds below make up the full parameter list.
            .Parameters.Clear()

            ' Every filter parameter is always added. An empty text box sends DBNull instead of an
            ' empty string. The code strings for the partner range are passed unconverted.
            If KomintOd <> "" Then .Parameters.Add(New SqlClient.SqlParameter("@Komint_Od", KomintOd)) _
            Else .Parameters.Add(New SqlClient.SqlParameter("@Komint_Od", DBNull.Value))

            ' The partner range is sent as text, so its upper and lower bounds are compared in
            ' whatever way the procedure compares these values.
            If KomintDo <> "" Then .Parameters.Add(New SqlClient.SqlParameter("@Komint_Do", KomintDo)) _
            Else .Parameters.Add(New SqlClient.SqlParameter("@Komint_Do", DBNull.Value))

            ' Each If, underscore and Else forms a single-line If carried across two lines.
            ' Removing the underscore ends the statement early and separates the Else from its If.
            If Pod1 = "" Then .Parameters.Add(New SqlClient.SqlParameter("@Podelba1", DBNull.Value)) _
            Else .Parameters.Add(New SqlClient.SqlParameter("@Podelba1", Konv.ObjVoInt(Pod1)))

            ' Pod2 follows the same rule as Pod1: empty sends DBNull, otherwise ObjVoInt converts
            ' it to an integer.
            If Pod2 = "" Then .Parameters.Add(New SqlClient.SqlParameter("@Podelba2", DBNull.Value)) _
            Else .Parameters.Add(New SqlClient.SqlParameter("@Podelba2", Konv.ObjVoInt(Pod2)))

            ' Pod3, Pod4, Pod5 and SifTip are converted to Int16, while Pod1, Pod2, Grad, Patnik
            ' and SifReg go through ObjVoInt. ADO.NET infers the SQL type from the .NET value
            ' type, so these go as smallint and the others as int. Changing a conversion changes
            ' the parameter type that is sent.
            If Pod3 = "" Then .Parameters.Add(New SqlClient.SqlParameter("@Podelba3", DBNull.Value)) _
            Else .Parameters.Add(New SqlClient.SqlParameter("@Podelba3", Konv.TxtVoInt16(Pod3)))

            ' Pod4 goes as Int16 like Pod3. A value beyond the Int16 range of -32768 to 32767
            ' cannot be sent as this type.
            If Pod4 = "" Then .Parameters.Add(New SqlClient.SqlParameter("@Podelba4", DBNull.Value)) _
            Else .Parameters.Add(New SqlClient.SqlParameter("@Podelba4", Konv.TxtVoInt16(Pod4)))

            ' Pod5 follows the same Int16 conversion as Pod3 and Pod4.
            If Pod5 = "" Then .Parameters.Add(New SqlClient.SqlParameter("@Podelba5", DBNull.Value)) _
            Else .Parameters.Add(New SqlClient.SqlParameter("@Podelba5", Konv.TxtVoInt16(Pod5)))

            ' The city filter arrives as text but is sent as an integer through ObjVoInt.
            If Grad = "" Then .Parameters.Add(New SqlClient.SqlParameter("@Grad", DBNull.Value)) _
            Else .Parameters.Add(New SqlClient.SqlParameter("@Grad", Konv.ObjVoInt(Grad)))

            ' Patnik is converted through ObjVoInt, like Grad.
            If Patnik = "" Then .Parameters.Add(New SqlClient.SqlParameter("@Patnik", DBNull.Value)) _
            Else .Parameters.Add(New SqlClient.SqlParameter("@Patnik", Konv.ObjVoInt(Patnik)))

            ' TipKup is sent as the raw string. No trimming or conversion is applied.
            If TipKup = "" Then .Parameters.Add(New SqlClient.SqlParameter("@TipKup", DBNull.Value)) _
            Else .Parameters.Add(New SqlClient.SqlParameter("@TipKup", TipKup))

            ' SifTip goes through TxtVoInt16, so it is sent as a 16-bit integer.
            If SifTip = "" Then .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Tip", DBNull.Value)) _
            Else .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Tip", Konv.TxtVoInt16(SifTip)))

            ' KojaCena and the remaining text filters are passed as the strings received.
            If KojaCena = "" Then .Parameters.Add(New SqlClient.SqlParameter("@KojaCena", DBNull.Value)) _
            Else .Parameters.Add(New SqlClient.SqlParameter("@KojaCena", KojaCena))

            ' SifReg is converted through ObjVoInt before it is sent.
            If SifReg = "" Then .Parameters.Add(New SqlClient.SqlParameter("@Sifra_reg", DBNull.Value)) _
            Else .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Reg", Konv.ObjVoInt(SifReg)))

            ' SifNivo goes as text, unlike the other Sifra parameters, which are converted to
            ' numbers.
            If SifNivo = "" Then .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Nivo", DBNull.Value)) _
            Else .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Nivo", SifNivo))

            ' The argument AktKom fills @Aktiven. The parameter names here do not always match the
            ' argument names.
            If AktKom = "" Then .Parameters.Add(New SqlClient.SqlParameter("@Aktiven", DBNull.Value)) _
            Else .Parameters.Add(New SqlClient.SqlParameter("@Aktiven", AktKom))

            ' MozeIspor fills @MozeIsporaka as a string.
            If MozeIspor = "" Then .Parameters.Add(New SqlClient.SqlParameter("@MozeIsporaka", DBNull.Value)) _
            Else .Parameters.Add(New SqlClient.SqlParameter("@MozeIsporaka", MozeIspor))

            ' The ordering parameter is fixed to "S" on every call. The user cannot change it from
            ' this form.
            .Parameters.Add(New SqlClient.SqlParameter("@Podred", "S"))

            ' SamoAkt fills @SoPromet, and DatumAkt fills @Promet_Datum_Od just below, so these
            ' two filters are passed together to the procedure.
            If SamoAkt = "" Then .Parameters.Add(New SqlClient.SqlParameter("@SoPromet", DBNull.Value)) _
            Else .Parameters.Add(New SqlClient.SqlParameter("@SoPromet", SamoAkt))

            ' The activity date arrives as text and is converted to a date before it is sent. When
            ' it is empty, DBNull is sent instead.
            If DatumAkt = "" Then .Parameters.Add(New SqlClient.SqlParameter("@Promet_Datum_Od", DBNull.Value)) _
            Else .Parameters.Add(New SqlClient.SqlParameter("@Promet_Datum_Od", Konv.TxtVoDate(DatumAkt)))

            ' AktObj fills @AktivenObj as text, or DBNull when it is empty.
            If AktObj = "" Then .Parameters.Add(New SqlClient.SqlParameter("@AktivenObj", DBNull.Value)) _
            Else .Parameters.Add(New SqlClient.SqlParameter("@AktivenObj", AktObj))

            ' Unlike the other filters, this parameter is not sent as DBNull when the option is
            ' off. It is left out of the call entirely.
            If PatOdObj = DaNe.Da Then .Parameters.Add(New SqlClient.SqlParameter("@PatSamoOdObj", "D"))
        End With

        ' ExecuteReader needs cn to be open already. Nothing in this constructor opens or closes
        ' the connection.
        dtVoReader = CmdVo.ExecuteReader()

        ' The margin, the label type and the copy count are kept in fields, so the printing code
        ' can read them after the constructor returns.
        bLMarg = LMarg
        bKojaEtiketa = sKojaEtiketa
        iiiBrEtik = brEtik

        ' A blank starting label number leaves iOdEtikBr at the 0 set earlier. Otherwise it is
        ' converted from the text.
        If OdEtikBr.Trim = "" Then
        Else
            ' A blank check uses Trim, so a value made only of spaces counts as blank. A value
            ' that is not blank is passed to ObjVoInt untrimmed.
            iOdEtikBr = Konv.ObjVoInt(OdEtikBr)
        End If

        ' ii is the index of the last filled entry in KojTekstEtiketa. -1 means no entry yet.
        Dim ii As Integer
        ' Starting at -1 lets the first increment give index 0, and it lets the check after the
        ' loop detect that nothing was added.
        ii = -1

        ' Each row returned by sp_PregledKomintObj becomes brEtik consecutive label entries. For
        ' example, 3 partner rows with brEtik = 2 give entries 0 to 5, with each partner's two
        ' copies side by side. If brEtik is 0 or negative, the inner loop never runs, so nothing
        ' is added and nothing is printed.
        Do While dtVoReader.Read = True

            ' The array grows by exactly one slot per copy. After the loop, its length is always
            ' ii + 1.
            For iBr = 1 To iiiBrEtik
                ' ii is raised before the ReDim, so ReDim(ii) gives the array exactly ii + 1
                ' slots. For example, the first copy makes ii 0 and a one-slot array.
                ii = ii + 1
                ' The first entry uses a plain ReDim because there is nothing to keep. Later
                ' entries use ReDim Preserve so earlier labels survive the resize.
                If KojTekstEtiketa Is Nothing Then
                    ReDim KojTekstEtiketa(ii)
                Else
                    ' Each ReDim Preserve allocates a new array one slot longer and copies the
                    ' existing entries into it.
                    ReDim Preserve KojTekstEtiketa(ii)
                End If
                ' With on an array element changes that element in place. Copying it into a local
                ' structure first would change only the copy and leave the array entry empty.
                With KojTekstEtiketa(ii)
                    ' The struct fields are named for articles but carry partner data here.
                    ' bImeArt holds the partner name, bSif_bar the partner code (plus the outlet
                    ' code in per-outlet mode), bImeObj the outlet name, and bImeArt2 the trimmed
                    ' Sifra_Pat.
                    .bImeart = Konv.ObjVoStr(dtVoReader.Item("ImeKup"))
                    ' The outlet code is always computed here, but it is only used when labels are
                    ' made per outlet.
                    Dim SiteBrNovo As String = TekProm.SrediSifra(Konv.ObjVoStr(dtVoReader.Item("Sifra_Obj")), 3)
                    ' The partner code is stored first. Per-outlet mode then may extend it on the
                    ' next lines.
                    .bSif_bar = Konv.ObjVoStr(dtVoReader.Item("Sifra_Kup"))
                    ' In per-outlet mode the outlet code is appended straight after the partner
                    ' code. For example, Sifra_Kup "1234" with outlet "005" gives "1234005". An
                    ' outlet code of "000" leaves the partner code unchanged.
                    If PoObjekti = DaNe.Da Then
                        ' The test is an exact text match with "000". Any other text SrediSifra
                        ' returns is appended.
                        If SiteBrNovo = "000" Then
                        Else
                            ' For example, partner "77" with outlet "012" becomes "77012". The two
                            ' parts are joined with no separator, so the boundary is known only
                            ' from the outlet code's length.
                            .bSif_bar = .bSif_bar & SiteBrNovo
                        End If
                    End If
                    ' The outlet name is stored in every mode, even when the code was not
                    ' extended.
                    .bImeObj = Konv.ObjVoStr(dtVoReader.Item("ImeObj"))
                    ' Trim is applied only to Sifra_Pat. The other columns are stored exactly as
                    ' ObjVoStr returns them.
                    .bImeArt2 = Konv.ObjVoStr(dtVoReader.Item("Sifra_Pat")).Trim
                End With
                ' Exit Do leaves both the copy loop and the read loop; the labels built so far
                ' are still printed below.
                If bVoForm.SakaPrekin = True Then Exit Do
            Next
        Loop
        ' The reader is closed before printing starts, so the shared connection is free again. A
        ' SqlConnection can hold only one open data reader at a time unless multiple active result
        ' sets are enabled.
        dtVoReader.Close()
        ' ii is still -1 when no row was read or brEtik was below 1. In that case the print
        ' routine is not called at all.
        If ii >= 0 Then
            ' PecatiOpst is called only after the layout fields, the tables, the counters and the
            ' label array are all filled and the reader is closed. Printing therefore starts with
            ' everything this constructor sets already in place.
            PecatiOpst(1)
        End If
    End Sub

End Class

' Loads a large set of print-layout settings from configuration into fields whenever a PecEtik
' form is created, holds lookup tables for drawing Code 128 barcodes, and builds the entries to
' print from the rows of stored procedure sp_IzvRazlCeni. Visual Basic runs field initializers
' before the body of Sub New, so every position, font and grid count is already read when the
' constructor starts, and the constructor relies on that when it multiplies the grid counts. Sub
' New checks its two required arguments and turns its options into codes and parameters for the
' procedure. It then expands each returned row into one or more entries of KojTekstEtiketa,
' depending on quantity and options, and finally hands control to PecatiOpst. If a required
' argument is blank or no row yields an entry, the constructor returns without printing.
Imports System.Drawing.Printing
Imports System.Data.SqlClient
Partial Public Class PecEtik
    Inherits System.Windows.Forms.Form


#Region "DEKLARACII"

    ''' <summary>
    ''' A Zemi instance is created with each form, but every initializer below reads its setting
    ''' through Zemi.ZemiKonfig on the type name, not through this field.
    ''' </summary>
    Dim ProcitajKonfig As New Zemi

    ''' <summary>
    ''' Trimmed once here, so the comparisons with "TAC" and "BIL" in Sub New still match when the
    ''' stored parameter carries padding. Any other value falls through to the general barcode rule,
    ''' which depends on SifArt_Barkod.
    ''' </summary>
    Dim KojaFirma As String = TekParam.KojaFirma.Trim()

    ''' <summary>
    ''' Compared with "D" in Sub New. When a row has an empty Nomen and KojaFirma is neither "TAC"
    ''' nor "BIL", only "D" here copies the Sifra_Art value into bSif_bar. Any other value leaves
    ''' bSif_bar as an empty string.
    ''' </summary>
    Dim SifArt_Barkod As String = TekParam.ZemiStr("Etik_SifArt_Barkod")
    Dim PecEtikImePretLANRAVAN2 As String = TekParam.ZemiStr("PecEtikImePretLANRAVAN2")

    'VEZBA ZA SUPER MARKET GLAVNI

    Dim sImePret As String = Konv.ObjVoStr(Zemi.ZemiKonfig("IMEPRET"))
    ''' <summary>
    ''' Text settings pass through Konv.ObjVoStr and numeric ones through Konv.TxtVoInt or
    ''' Konv.TxtVoSingle. Each field therefore holds a value converted once, at the moment this form
    ''' instance was created.
    ''' </summary>
    Dim sAdresa As String = Konv.ObjVoStr(Zemi.ZemiKonfig("ADRESA"))
    Dim sMesto As String = Konv.ObjVoStr(Zemi.ZemiKonfig("SMESTO"))
    'pozicii
    Dim iSifArtX As Integer = Konv.TxtVoInt(Zemi.ZemiKonfig("SifArtLMarg"))
    ''' <summary>
    ''' Left positions for the unsuffixed layout. Each one pairs with the Y field of the same stem
    ''' below (SifArt, ImeArt, Denari, Pari, SifBar), giving one X/Y point per printed element, so
    ''' renaming or removing one side breaks the pair.
    ''' </summary>
    Dim iImeArtX As Integer = Konv.TxtVoInt(Zemi.ZemiKonfig("ImeArtLMarg"))
    Dim iDenariX As Integer = Konv.TxtVoInt(Zemi.ZemiKonfig("DenariLMarg"))
    Dim iPariX As Integer = Konv.TxtVoInt(Zemi.ZemiKonfig("PariLMarg"))
    Dim iSifBarX As Integer = Konv.TxtVoInt(Zemi.ZemiKonfig("SifBarLMarg"))

    ''' <summary>
    ''' Vertical positions that match the X values above. All of them are Integer, so a fractional
    ''' setting cannot be held here, unlike the Single fields further down.
    ''' </summary>
    Dim iSifArtY As Integer = Konv.TxtVoInt(Zemi.ZemiKonfig("SifArtY"))
    Dim iImeArtY As Integer = Konv.TxtVoInt(Zemi.ZemiKonfig("ImeArtY"))
    Dim iDenariY As Integer = Konv.TxtVoInt(Zemi.ZemiKonfig("DenariY"))
    Dim iPariY As Integer = Konv.TxtVoInt(Zemi.ZemiKonfig("PariY"))
    Dim iSifBarY As Integer = Konv.TxtVoInt(Zemi.ZemiKonfig("SifBarY"))

    Dim iTMarg As Integer = Konv.TxtVoInt(Zemi.ZemiKonfig("TMarg"))

    ''' <summary>
    ''' The bar height is stored as Integer, while the element width on the next line is Single. A
    ''' width such as 1.5 keeps its fraction, but a height cannot.
    ''' </summary>
    Dim bVisinaLenta As Integer = Konv.TxtVoInt(Zemi.ZemiKonfig("VisinaBar"))
    Dim bSirinaElem As Single = Konv.TxtVoSingle(Zemi.ZemiKonfig("SirinaBar"))

    ''' <summary>
    ''' Fonts in this region come as pairs: a String field that holds the font name, and a Single
    ''' field that holds its size, read from a key with a leading G (FKirMal and GKirMal here).
    ''' Because the size is Single, values such as 10.5 are kept.
    ''' </summary>
    Dim sFKirMal As String = Konv.ObjVoStr(Zemi.ZemiKonfig("FKirMal"))
    Dim sGKirMal As Single = Konv.TxtVoSingle(Zemi.ZemiKonfig("GKirMal"))

    ''' <summary>
    ''' The Den and Pari parts each have their own name-and-size pair, so the two parts can differ
    ''' in both typeface and size.
    ''' </summary>
    Dim FontDenGol As String = Konv.ObjVoStr(Zemi.ZemiKonfig("FontDenGol"))
    Dim GFontDenGol As Single = Konv.TxtVoSingle(Zemi.ZemiKonfig("GFontDenGol"))
    Dim FontPariGol As String = Konv.ObjVoStr(Zemi.ZemiKonfig("FontPariGol"))
    Dim GFontPariGol As Single = Konv.TxtVoSingle(Zemi.ZemiKonfig("GFontPariGol"))
    Dim Stampac As String = Zemi.ZemiKonfig("Stampac")

    Dim FontDekl As String = Konv.ObjVoStr(Zemi.ZemiKonfig("FontDekl"))
    Dim GFontDekl As Single = Konv.TxtVoSingle(Zemi.ZemiKonfig("GFontDekl"))
    ''' <summary>
    ''' Switches in this class, such as PecDekl, PecEAN13 and PecAltImeArt, are held as strings
    ''' rather than Boolean. The switches that Sub New tests (SifArt_Barkod, Prefix_MKZaSite)
    ''' compare against the literal "D", so other spellings, such as lower case or "DA", do not
    ''' count as on in those tests.
    ''' </summary>
    Dim PecDekl As String = Konv.ObjVoStr(Zemi.ZemiKonfig("PecDekl"))
    ''' <summary>
    ''' The Dekl point for the unsuffixed layout, with the matching font pair just above it.
    ''' </summary>
    Dim iDeklLMarg As Integer = Konv.TxtVoInt(Zemi.ZemiKonfig("DeklLMarg"))
    Dim iDeklY As Integer = Konv.TxtVoInt(Zemi.ZemiKonfig("DeklY"))
    Dim PecEAN13 As String = Konv.ObjVoStr(Zemi.ZemiKonfig("PecEAN13"))
    Dim PecAltImeArt As String = Konv.ObjVoStr(Zemi.ZemiKonfig("PecAltImeArt"))
    Dim ImeVal As String = Konv.ObjVoStr(Zemi.ZemiKonfig("EtikImeVal"))

    'dodadeno na 28.12.11
    Dim EtikPecPari As String = Konv.ObjVoStr(Zemi.ZemiKonfig("EtikPecPari"))
    'Dodadeno 01.07.2011
    Dim EtikVtoraCena As String = Konv.ObjVoStr(Zemi.ZemiKonfig("EtikVtoraCena"))
    ''' <summary>
    ''' The VtoraCena point and its font pair come from their own keys, separate from the Denari and
    ''' Pari fields of the same layout.
    ''' </summary>
    Dim iVtoraCenaX As Integer = Konv.TxtVoInt(Zemi.ZemiKonfig("VtoraCenaLMarg"))
    Dim iVtoraCenaY As Integer = Konv.TxtVoInt(Zemi.ZemiKonfig("VtoraCenaY"))
    Dim FontVtoraCena As String = Konv.ObjVoStr(Zemi.ZemiKonfig("FontVtoraCena"))
    Dim GFontVtoraCena As Single = Konv.TxtVoSingle(Zemi.ZemiKonfig("GFontVtoraCena"))
    'dodadeno 17.11.2015
    Dim EtikDenSir As Single = Konv.TxtVoSingle(Zemi.ZemiKonfig("EtikDenSir"))

    '22.04.05
    '38-mm_100baza 
    'pozicii
    Dim iSifArtX2 As Integer = Konv.TxtVoInt(Zemi.ZemiKonfig("SifArtLMarg2"))
    ''' <summary>
    ''' The positions for the trailing-2 set repeat the unsuffixed keys with a 2 appended. This set
    ''' also carries its own Dekl point (DeklLMarg2 with DeklY2), while the unsuffixed set keeps its
    ''' Dekl point in iDeklLMarg and iDeklY.
    ''' </summary>
    Dim iImeArtX2 As Integer = Konv.TxtVoInt(Zemi.ZemiKonfig("ImeArtLMarg2"))
    Dim iDenariX2 As Integer = Konv.TxtVoInt(Zemi.ZemiKonfig("DenariLMarg2"))
    Dim iPariX2 As Integer = Konv.TxtVoInt(Zemi.ZemiKonfig("PariLMarg2"))
    Dim iSifBarX2 As Integer = Konv.TxtVoInt(Zemi.ZemiKonfig("SifBarLMarg2"))
    Dim iDeklX2 As Integer = Konv.TxtVoInt(Zemi.ZemiKonfig("DeklLMarg2"))

    ''' <summary>
    ''' The Y values of the trailing-2 set pair by stem with the X values above, for example
    ''' iSifArtX2 with iSifArtY2.
    ''' </summary>
    Dim iSifArtY2 As Integer = Konv.TxtVoInt(Zemi.ZemiKonfig("SifArtY2"))
    Dim iImeArtY2 As Integer = Konv.TxtVoInt(Zemi.ZemiKonfig("ImeArtY2"))
    Dim iDenariY2 As Integer = Konv.TxtVoInt(Zemi.ZemiKonfig("DenariY2"))
    Dim iPariY2 As Integer = Konv.TxtVoInt(Zemi.ZemiKonfig("PariY2"))
    Dim iSifBarY2 As Integer = Konv.TxtVoInt(Zemi.ZemiKonfig("SifBarY2"))
    Dim iDeklY2 As Integer = Konv.TxtVoInt(Zemi.ZemiKonfig("DeklY2"))
    ''' <summary>
    ''' Three font pairs for the trailing-2 set, one each for ImeArt2, Cena2 and Dekl2, each with
    ''' its own name and Single size.
    ''' </summary>
    Dim FontImeArt2 As String = Konv.ObjVoStr(Zemi.ZemiKonfig("FontImeArt2"))
    Dim GFontImeArt2 As Single = Konv.TxtVoSingle(Zemi.ZemiKonfig("GFontImeArt2"))
    Dim FontCena2 As String = Konv.ObjVoStr(Zemi.ZemiKonfig("FontCena2"))
    Dim GFontCena2 As Single = Konv.TxtVoSingle(Zemi.ZemiKonfig("GFontCena2"))
    Dim FontDekl2 As String = Konv.ObjVoStr(Zemi.ZemiKonfig("FontDekl2"))
    Dim GFontDekl2 As Single = Konv.TxtVoSingle(Zemi.ZemiKonfig("GFontDekl2"))

    ''' <summary>
    ''' Two more trailing-2 switches, read as text like the other switches. Rect2 is kept as a
    ''' string, not a number.
    ''' </summary>
    Dim PecDekl2 As String = Konv.ObjVoStr(Zemi.ZemiKonfig("PecDekl2"))
    Dim Rect2 As String = Konv.ObjVoStr(Zemi.ZemiKonfig("Rect2"))

    '30.10.06 + slob mesto za bilo kakov tekst
    Dim iSlobTekstX2 As Integer = Konv.TxtVoInt(Zemi.ZemiKonfig("SlobTekstLMarg2"))
    ''' <summary>
    ''' Pairs with iSlobTekstX2 to give the single SlobTekst point of the trailing-2 set.
    ''' </summary>
    Dim iSlobTekstY2 As Integer = Konv.TxtVoInt(Zemi.ZemiKonfig("SlobTekstY2"))

    'Nov vid
    Dim bBrEtikHor As Integer = Konv.TxtVoInt(Zemi.ZemiKonfig("BrEtikHor"))   'BROJ DENARI ETIKETI 
    ''' <summary>
    ''' This is the second factor of bBrojacEtik. It is read before the constructor body runs, so
    ''' the product there already sees the configured value.
    ''' </summary>
    Dim bBrEtikVert As Integer = Konv.TxtVoInt(Zemi.ZemiKonfig("BrEtikVert"))     'BROJ PARI ETIKETI

    ''' <summary>
    ''' Offsets for the unsuffixed grid, read as whole numbers. Each layout group further down has
    ''' its own offset pair under keys that end in the group's suffix.
    ''' </summary>
    Dim bEtikHorOff As Integer = Konv.TxtVoInt(Zemi.ZemiKonfig("EtikHorOff"))   'hor offset betwen low tickets
    Dim bEtikVertOff As Integer = Konv.TxtVoInt(Zemi.ZemiKonfig("EtikVertOff"))     'vert offset between top tickets

    'novo 12.03.02 za modelite 100baza i 38mm 
    Dim bBrEtikHor2 As Integer = Konv.TxtVoInt(Zemi.ZemiKonfig("BrEtikHor2"))   'BROJ DENARI ETIKETI
    ''' <summary>
    ''' The counts and offsets of the trailing-2 grid. Sub New does not form a product from this
    ''' pair, unlike the unsuffixed, Friz and K pairs.
    ''' </summary>
    Dim bBrEtikVert2 As Integer = Konv.TxtVoInt(Zemi.ZemiKonfig("BrEtikVert2"))     'BROJ PARI ETIKETI

    Dim bEtikHorOff2 As Integer = Konv.TxtVoInt(Zemi.ZemiKonfig("EtikHorOff2"))   'hor offset betwen low tickets
    Dim bEtikVertOff2 As Integer = Konv.TxtVoInt(Zemi.ZemiKonfig("EtikVertOff2"))     'vert offset between top tickets

    'FROZEN FOOD
    Dim bBrEtikHorFriz As Integer = Konv.TxtVoInt(Zemi.ZemiKonfig("BrEtikHorFriz"))   'BROJ DENARI ETIKETI 24.01.01
    ''' <summary>
    ''' The second factor of bBrojacEtikFriz. Sub New computes bBrEtikHorFriz * bBrEtikVertFriz, so
    ''' 4 across and 5 down give 20.
    ''' </summary>
    Dim bBrEtikVertFriz As Integer = Konv.TxtVoInt(Zemi.ZemiKonfig("BrEtikVertFriz"))     'BROJ PARI ETIKETI

    ''' <summary>
    ''' Friz offsets use their own keys, so changing the unsuffixed EtikHorOff or EtikVertOff leaves
    ''' them as they are.
    ''' </summary>
    Dim bEtikHorOffFriz As Integer = Konv.TxtVoInt(Zemi.ZemiKonfig("EtikHorOffFriz"))   'hor offset betwen low tickets
    Dim bEtikVertOffFriz As Integer = Konv.TxtVoInt(Zemi.ZemiKonfig("EtikVertOffFriz"))     'vert offset between top tickets

    '27.09.05 coveckinja
    Dim iImeFirmaX As Integer = Konv.TxtVoInt(Zemi.ZemiKonfig("ImeFirmaX"))
    ''' <summary>
    ''' The ImeFirma point, its font pair and the BarKod point for one layout. Each X pairs with the
    ''' Y of the same stem.
    ''' </summary>
    Dim iImeFirmaY As Integer = Konv.TxtVoInt(Zemi.ZemiKonfig("ImeFirmaY"))
    Dim FontImeFirma As String = Konv.ObjVoStr(Zemi.ZemiKonfig("FontImeFirma"))
    Dim GolFontImeFirma As Single = Konv.TxtVoSingle(Zemi.ZemiKonfig("GolFontImeFirma"))
    Dim iBarKodX As Integer = Konv.TxtVoInt(Zemi.ZemiKonfig("BarKodX"))
    Dim iBarKodY As Integer = Konv.TxtVoInt(Zemi.ZemiKonfig("BarKodY"))

    'Frozen Food 152 mm
    Dim bBrEtikHorK As Integer = Konv.TxtVoInt(Zemi.ZemiKonfig("BrEtikHorK"))   'BROJ DENARI ETIKETI
    ''' <summary>
    ''' The second factor of bBrojacEtikK. Sub New computes bBrEtikHorK * bBrEtikVertK, so 2 across
    ''' and 6 down give 12.
    ''' </summary>
    Dim bBrEtikVertK As Integer = Konv.TxtVoInt(Zemi.ZemiKonfig("BrEtikVertK"))     'BROJ PARI ETIKETI

    Dim bEtikHorOffK As Integer = Konv.TxtVoInt(Zemi.ZemiKonfig("EtikHorOffK"))   'hor offset betwen low tickets
    Dim bEtikVertOffK As Integer = Konv.TxtVoInt(Zemi.ZemiKonfig("EtikVertOffK"))     'vert offset between top tickets
    '2.08.01 
    Dim iSifKomX As Integer = Konv.TxtVoInt(Zemi.ZemiKonfig("SifKomLMarg"))
    ''' <summary>
    ''' The SifKom and ImeKom points, together with an ImeKom box size (SirImeKom by VisImeKom) and
    ''' the ImeKom font pair. The box width and height are whole numbers.
    ''' </summary>
    Dim iImeKomX As Integer = Konv.TxtVoInt(Zemi.ZemiKonfig("ImeKomLMarg"))
    Dim iSifKomY As Integer = Konv.TxtVoInt(Zemi.ZemiKonfig("SifKomY"))

    Dim iImeKomY As Integer = Konv.TxtVoInt(Zemi.ZemiKonfig("ImeKomY"))
    Dim iSirImeKom As Integer = Konv.TxtVoInt(Zemi.ZemiKonfig("SirImeKom"))
    Dim iVisImeKom As Integer = Konv.TxtVoInt(Zemi.ZemiKonfig("VisImeKom"))
    Dim FontImeKom As String = Konv.ObjVoStr(Zemi.ZemiKonfig("FontImeKom"))
    Dim GolFontImeKom As Single = Konv.TxtVoSingle(Zemi.ZemiKonfig("GolFontImeKom"))

    ''' <summary>
    ''' TopMargK is converted to Integer, while SifKomBrojK is kept as the raw string from
    ''' configuration.
    ''' </summary>
    Dim TopMargK As Integer = Konv.TxtVoInt(Zemi.ZemiKonfig("TopMargK"))
    Dim SifKomBrojK As String = Konv.ObjVoStr(Zemi.ZemiKonfig("SifKomBrojK"))

    ''' <summary>
    ''' The Dek grid and its styling. The five Nsl strings and the PecBarKodDek and PecRamkaDekl
    ''' switches are all read as text, while the counts, offsets and margins are converted to
    ''' Integer.
    ''' </summary>
    Dim bBrEtikHorDek As Integer = Konv.TxtVoInt(Zemi.ZemiKonfig("BrEtikHorDek")) ' BROJ DENARI ETIKETI 12.10.2002
    Dim bBrEtikVertdek As Integer = Konv.TxtVoInt(Zemi.ZemiKonfig("BrEtikVertDek")) 'BROJ PARI ETIKETI
    Dim bEtikHorOffDek As Integer = Konv.TxtVoInt(Zemi.ZemiKonfig("EtikHorOffDek")) 'hor offset betwen low tickets
    Dim bEtikVertOffDek As Integer = Konv.TxtVoInt(Zemi.ZemiKonfig("EtikVertOffDek")) 'vert offset between top tickets
    Dim FontDek As String = Konv.ObjVoStr(Zemi.ZemiKonfig("FontDek")) 'font za deklaraciite
    Dim GFontDek As Single = Konv.TxtVoSingle(Zemi.ZemiKonfig("GFontDek")) 'velicina na font za deklaraciite
    Dim TMargDek As Integer = Konv.TxtVoInt(Zemi.ZemiKonfig("TMargDek")) 'top margina
    Dim LMargDek As Integer = Konv.TxtVoInt(Zemi.ZemiKonfig("LMargDek")) 'left margina
    Dim NslProizvod As String = Konv.ObjVoStr(Zemi.ZemiKonfig("NslProizvod")) 'stampa se PROIZVOD
    Dim NslModel As String = Konv.ObjVoStr(Zemi.ZemiKonfig("NslModel")) 'stampa se MODEL VO TEKST
    Dim NslProizvoditel As String = Konv.ObjVoStr(Zemi.ZemiKonfig("NslProizvoditel")) 'stampa se PROIZVODITEL : 12.10.2002
    Dim NslUvoznik As String = Konv.ObjVoStr(Zemi.ZemiKonfig("NslUvoznik")) 'stampa se UVOZNIK
    Dim NslStandard As String = Konv.ObjVoStr(Zemi.ZemiKonfig("NslStandard")) 'stampa se STANDARD
    Dim PecBarKodDek As String = Konv.ObjVoStr(Zemi.ZemiKonfig("PecBarKodDek")) 'stampa se BAR KOD na deklaracija
    Dim PecRamkaDekl As String = Konv.ObjVoStr(Zemi.ZemiKonfig("PecRamkaDekl")) 'stampa se RAMKA OKOLU NA DEKLARACII 

    ' 5x4 hor
    Dim bBrEtikHor128B As Integer = Konv.TxtVoInt(Zemi.ZemiKonfig("BrEtikHor128B")) '22.02.16
    ''' <summary>
    ''' Grid for the 128B layout. Its counts, offsets, margins and bar sizes all come from keys that
    ''' end in 128B, so this layout is configured independently of the others.
    ''' </summary>
    Dim bBrEtikVert128B As Integer = Konv.TxtVoInt(Zemi.ZemiKonfig("BrEtikVert128B"))

    Dim bEtikHorOff128B As Integer = Konv.TxtVoInt(Zemi.ZemiKonfig("EtikHorOff128B"))
    Dim bEtikVertOff128B As Integer = Konv.TxtVoInt(Zemi.ZemiKonfig("EtikVertOff128B"))

    Dim bRectImeSir128B As Integer = Konv.TxtVoInt(Zemi.ZemiKonfig("RectImeSir128B"))
    Dim bRectImeVis128B As Integer = Konv.TxtVoInt(Zemi.ZemiKonfig("RectImeVis128B"))
    Dim iTMarg128B As Integer = Konv.TxtVoInt(Zemi.ZemiKonfig("TMarg128B"))
    Dim iLMarg128B As Integer = Konv.TxtVoInt(Zemi.ZemiKonfig("LMarg128B"))
    ''' <summary>
    ''' Both bar dimensions of 128B are Single, unlike the unsuffixed layout, where only the width
    ''' is.
    ''' </summary>
    Dim iVisBar128B As Single = Konv.TxtVoSingle(Zemi.ZemiKonfig("VisinaBar128B"))
    Dim iSirBar128B As Single = Konv.TxtVoSingle(Zemi.ZemiKonfig("SirinaBar128B"))

    ''' <summary>
    ''' Three font pairs for 128B, one each for ImeArt, ImeAlt and Cena.
    ''' </summary>
    Dim FontImeArt128B As String = Konv.ObjVoStr(Zemi.ZemiKonfig("FontImeArt128B"))
    Dim GFontImeArt128B As Single = Konv.TxtVoSingle(Zemi.ZemiKonfig("GFontImeArt128B"))
    Dim FontImeAlt128B As String = Konv.ObjVoStr(Zemi.ZemiKonfig("FontImeAlt128B")) '02.09.02
    Dim GFontImeAlt128B As Single = Konv.TxtVoSingle(Zemi.ZemiKonfig("GFontImeAlt128B"))
    Dim FontCena128B As String = Konv.ObjVoStr(Zemi.ZemiKonfig("FontCena128B"))
    Dim GFontCena128B As Single = Konv.TxtVoSingle(Zemi.ZemiKonfig("GFontCena128B"))

    ''' <summary>
    ''' These 128B points are converted by Konv.ObjVoInt, the same helper Sub New applies to reader
    ''' values, instead of the Konv.TxtVoInt used by most Integer fields above.
    ''' </summary>
    Dim iImeArt128BX As Integer = Konv.ObjVoInt(Zemi.ZemiKonfig("ImeArt128BX")) 'nov vid 128B
    Dim iImeArt128BY As Integer = Konv.ObjVoInt(Zemi.ZemiKonfig("ImeArt128BY"))
    Dim iImeAlt128BX As Integer = Konv.ObjVoInt(Zemi.ZemiKonfig("ImeAlt128BX")) 'nov vid 128B
    Dim iImeAlt128BY As Integer = Konv.ObjVoInt(Zemi.ZemiKonfig("ImeAlt128BY"))

    Dim iCena128BX As Integer = Konv.ObjVoInt(Zemi.ZemiKonfig("Cena128BX")) 'nov vid 128B

    Dim iCena128BY As Integer = Konv.ObjVoInt(Zemi.ZemiKonfig("Cena128BY"))
    ''' <summary>
    ''' The BarKod point for 128B, kept apart from the ImeArt, ImeAlt and Cena points.
    ''' </summary>
    Dim iBarKod128BX As Integer = Konv.ObjVoInt(Zemi.ZemiKonfig("BarKod128BX")) 'BAR KOD SO KORHAMI 
    Dim iBarKOd128BY As Integer = Konv.ObjVoInt(Zemi.ZemiKonfig("BarKod128BY")) 'BAR KOD SO KORHAMI


    'START DENARI zoltiot vid

    Dim bBrEtikHorD As Integer = Konv.TxtVoInt(Zemi.ZemiKonfig("BrEtikHorD")) 'BROJ DENARI ETIKETI
    ''' <summary>
    ''' The D grid, which carries its own TopMargD, separate from the other groups' top margins.
    ''' </summary>
    Dim bBrEtikVertD As Integer = Konv.TxtVoInt(Zemi.ZemiKonfig("BrEtikVertD")) 'BROJ PARI ETIKETI
    Dim bEtikHorOffD As Integer = Konv.TxtVoInt(Zemi.ZemiKonfig("EtikHorOffD")) 'hor offset betwen low tickets
    Dim bEtikVertOffD As Integer = Konv.TxtVoInt(Zemi.ZemiKonfig("EtikVertOffD")) 'vert offset between top tickets
    Dim TopMargD As Integer = Konv.TxtVoInt(Zemi.ZemiKonfig("TopMargD")) 'top margin


    '----------------vo slucaj na 5lt 36cm ,ulje,--------------------
    Dim bR0V As Integer = Konv.TxtVoInt(Zemi.ZemiKonfig("R0V"))
    ''' <summary>
    ''' Eight numbered V/S pairs, read from keys R0V to R7S. Each number has exactly one V and one S
    ''' field.
    ''' </summary>
    Dim bR0S As Integer = Konv.TxtVoInt(Zemi.ZemiKonfig("R0S"))
    Dim bR1V As Integer = Konv.TxtVoInt(Zemi.ZemiKonfig("R1V"))
    Dim bR1S As Integer = Konv.TxtVoInt(Zemi.ZemiKonfig("R1S"))
    Dim bR2V As Integer = Konv.TxtVoInt(Zemi.ZemiKonfig("R2V"))
    Dim bR2S As Integer = Konv.TxtVoInt(Zemi.ZemiKonfig("R2S"))
    Dim bR3V As Integer = Konv.TxtVoInt(Zemi.ZemiKonfig("R3V"))
    Dim bR3S As Integer = Konv.TxtVoInt(Zemi.ZemiKonfig("R3S"))
    Dim bR4V As Integer = Konv.TxtVoInt(Zemi.ZemiKonfig("R4V"))
    Dim bR4S As Integer = Konv.TxtVoInt(Zemi.ZemiKonfig("R4S"))
    Dim bR5V As Integer = Konv.TxtVoInt(Zemi.ZemiKonfig("R5V"))
    Dim bR5S As Integer = Konv.TxtVoInt(Zemi.ZemiKonfig("R5S"))
    Dim bR6V As Integer = Konv.TxtVoInt(Zemi.ZemiKonfig("R6V"))
    Dim bR6S As Integer = Konv.TxtVoInt(Zemi.ZemiKonfig("R6S"))
    Dim bR7V As Integer = Konv.TxtVoInt(Zemi.ZemiKonfig("R7V"))
    Dim bR7S As Integer = Konv.TxtVoInt(Zemi.ZemiKonfig("R7S"))

    ''' <summary>
    ''' Five font pairs for this group: FImeArt, FNaslov and three Cena fonts with the suffixes G, S
    ''' and M.
    ''' </summary>
    Dim FImeArt As String = Konv.ObjVoStr(Zemi.ZemiKonfig("FImeArt"))
    Dim GFImeArt As Single = Konv.TxtVoSingle(Zemi.ZemiKonfig("GFImeArt"))

    Dim FNaslov As String = Konv.ObjVoStr(Zemi.ZemiKonfig("FNaslov"))
    Dim GFNaslov As Single = Konv.TxtVoSingle(Zemi.ZemiKonfig("GFNaslov"))

    Dim FCenaG As String = Konv.ObjVoStr(Zemi.ZemiKonfig("FCenaG"))
    Dim GFCenaG As Single = Konv.TxtVoSingle(Zemi.ZemiKonfig("GFCenaG"))

    Dim FCenaS As String = Konv.ObjVoStr(Zemi.ZemiKonfig("FCenaS"))
    Dim GFCenaS As Single = Konv.TxtVoSingle(Zemi.ZemiKonfig("GFCenaS"))

    Dim FCenaM As String = Konv.ObjVoStr(Zemi.ZemiKonfig("FCenaM"))
    Dim GFCenaM As Single = Konv.TxtVoSingle(Zemi.ZemiKonfig("GFCenaM"))


    ''' <summary>
    ''' Points for the same group. The N and D prefixes give two separate sets, each with its own
    ''' CenaBez, CenaSo, CenaPak, SifArt and DDV entries, and the D set adds ParcPak and SifBar.
    ''' </summary>
    Dim DImeArtX As Integer = Konv.TxtVoInt(Zemi.ZemiKonfig("DImeArtX"))
    Dim DImeArtY As Integer = Konv.TxtVoInt(Zemi.ZemiKonfig("DImeArtY"))

    Dim NCenaBezX As Integer = Konv.TxtVoInt(Zemi.ZemiKonfig("NCenaBezX"))
    Dim NCenaBezY As Integer = Konv.TxtVoInt(Zemi.ZemiKonfig("NCenaBezY"))
    Dim NCenaSoX As Integer = Konv.TxtVoInt(Zemi.ZemiKonfig("NCenaSoX"))
    Dim NCenaSoY As Integer = Konv.TxtVoInt(Zemi.ZemiKonfig("NCenaSoY"))

    Dim NKartonX As Integer = Konv.TxtVoInt(Zemi.ZemiKonfig("NKartonX"))
    Dim NKartonY As Integer = Konv.TxtVoInt(Zemi.ZemiKonfig("NKartonY"))
    Dim NSifArtX As Integer = Konv.TxtVoInt(Zemi.ZemiKonfig("NSifArtX"))
    Dim NSifArtY As Integer = Konv.TxtVoInt(Zemi.ZemiKonfig("NSifArtY"))
    Dim NCenaPakX As Integer = Konv.TxtVoInt(Zemi.ZemiKonfig("NCenaPakX"))
    Dim NCenaPakY As Integer = Konv.TxtVoInt(Zemi.ZemiKonfig("NCenaPakY"))
    Dim NDDVX As Integer = Konv.TxtVoInt(Zemi.ZemiKonfig("NDDVX"))
    Dim NDDVY As Integer = Konv.TxtVoInt(Zemi.ZemiKonfig("NDDVY"))

    Dim DCenaBezX As Integer = Konv.TxtVoInt(Zemi.ZemiKonfig("DCenaBezX"))
    Dim DCenaBezY As Integer = Konv.TxtVoInt(Zemi.ZemiKonfig("DCenaBezY"))
    Dim DCenaSoX As Integer = Konv.TxtVoInt(Zemi.ZemiKonfig("DCenaSoX"))
    Dim DCenaSoY As Integer = Konv.TxtVoInt(Zemi.ZemiKonfig("DCenaSoY"))
    Dim DCenaPakX As Integer = Konv.TxtVoInt(Zemi.ZemiKonfig("DCenaPakX"))
    Dim DCenaPakY As Integer = Konv.TxtVoInt(Zemi.ZemiKonfig("DCenaPakY"))
    Dim DParcPakX As Integer = Konv.TxtVoInt(Zemi.ZemiKonfig("DParcPakX"))
    Dim DParcPakY As Integer = Konv.TxtVoInt(Zemi.ZemiKonfig("DParcPakY"))
    Dim DSifArtX As Integer = Konv.TxtVoInt(Zemi.ZemiKonfig("DSifArtX"))
    Dim DSifArtY As Integer = Konv.TxtVoInt(Zemi.ZemiKonfig("DSifArtY"))
    Dim DSifBarX As Integer = Konv.TxtVoInt(Zemi.ZemiKonfig("DSifBarX"))
    Dim DSifBarY As Integer = Konv.TxtVoInt(Zemi.ZemiKonfig("DSifBarY"))
    Dim DDDVX As Integer = Konv.TxtVoInt(Zemi.ZemiKonfig("DDDVX"))
    Dim DDDVY As Integer = Konv.TxtVoInt(Zemi.ZemiKonfig("DDDVY"))

    'start START klucni maski
    Private APaperOrient As String = Konv.ObjVoStr(Zemi.ZemiKonfig("APaperOrient"))
    ''' <summary>
    ''' The A group has its own top and left margins and a paper orientation string. APaperOrient is
    ''' marked Private, but a plain Dim field in a class is Private as well, so all of these fields
    ''' have the same access.
    ''' </summary>
    Dim ATopMarg As Integer = Konv.TxtVoInt(Zemi.ZemiKonfig("ATopMarg"))
    Dim ALeftMarg As Integer = Konv.TxtVoInt(Zemi.ZemiKonfig("ALeftMarg"))

    Dim bBrEtikHorA As Integer = Konv.TxtVoInt(Zemi.ZemiKonfig("BrEtikHorA")) 'broj etiketi od A etiketa
    Dim bBrEtikVertA As Integer = Konv.TxtVoInt(Zemi.ZemiKonfig("BrEtikVertA"))

    Dim bEtikHorOffA As Integer = Konv.TxtVoInt(Zemi.ZemiKonfig("EtikHorOffA")) 'razmak horizontala
    Dim bEtikVertOffA As Integer = Konv.TxtVoInt(Zemi.ZemiKonfig("EtikVertOffA")) 'razmak vertikala

    ''' <summary>
    ''' The A bar height and width are Integer, unlike the Single bar sizes of 128B and LANRAVAN.
    ''' </summary>
    Dim AVisinaBar As Integer = Konv.TxtVoInt(Zemi.ZemiKonfig("AVisinaBar")) 'Visina na barkod

    Dim ASirinaBar As Integer = Konv.TxtVoInt(Zemi.ZemiKonfig("ASirinaBar"))

    ''' <summary>
    ''' The same eight V/S pair shape as the R0V to R7S group, read from keys with an A prefix.
    ''' </summary>
    Dim aR0V As Integer = Konv.TxtVoInt(Zemi.ZemiKonfig("AR0V"))
    Dim aR0S As Integer = Konv.TxtVoInt(Zemi.ZemiKonfig("AR0S"))
    Dim aR1V As Integer = Konv.TxtVoInt(Zemi.ZemiKonfig("AR1V"))
    Dim aR1S As Integer = Konv.TxtVoInt(Zemi.ZemiKonfig("AR1S"))
    Dim aR2V As Integer = Konv.TxtVoInt(Zemi.ZemiKonfig("AR2V"))
    Dim aR2S As Integer = Konv.TxtVoInt(Zemi.ZemiKonfig("AR2S"))
    Dim aR3V As Integer = Konv.TxtVoInt(Zemi.ZemiKonfig("AR3V"))
    Dim aR3S As Integer = Konv.TxtVoInt(Zemi.ZemiKonfig("AR3S"))
    Dim aR4V As Integer = Konv.TxtVoInt(Zemi.ZemiKonfig("AR4V"))
    Dim aR4S As Integer = Konv.TxtVoInt(Zemi.ZemiKonfig("AR4S"))
    Dim aR5V As Integer = Konv.TxtVoInt(Zemi.ZemiKonfig("AR5V"))
    Dim aR5S As Integer = Konv.TxtVoInt(Zemi.ZemiKonfig("AR5S"))
    Dim aR6V As Integer = Konv.TxtVoInt(Zemi.ZemiKonfig("AR6V"))
    Dim aR6S As Integer = Konv.TxtVoInt(Zemi.ZemiKonfig("AR6S"))
    Dim aR7V As Integer = Konv.TxtVoInt(Zemi.ZemiKonfig("AR7V"))
    Dim aR7S As Integer = Konv.TxtVoInt(Zemi.ZemiKonfig("AR7S"))

    ''' <summary>
    ''' Font pairs for the A group, which follow the unprefixed group field for field: ImeArt,
    ''' Naslov and three Cena fonts.
    ''' </summary>
    Dim AFImeArt As String = Konv.ObjVoStr(Zemi.ZemiKonfig("AFImeArt"))
    Dim AGFImeArt As Single = Konv.TxtVoSingle(Zemi.ZemiKonfig("AGFImeArt"))

    Dim AFNaslov As String = Konv.ObjVoStr(Zemi.ZemiKonfig("AFNaslov"))
    Dim AGFNaslov As Single = Konv.TxtVoSingle(Zemi.ZemiKonfig("AGFNaslov"))

    Dim AFCenaG As String = Konv.ObjVoStr(Zemi.ZemiKonfig("AFCenaG"))
    Dim AGFCenaG As Single = Konv.TxtVoSingle(Zemi.ZemiKonfig("AGFCenaG"))

    Dim AFCenaS As String = Konv.ObjVoStr(Zemi.ZemiKonfig("AFCenaS"))
    Dim AGFCenaS As Single = Konv.TxtVoSingle(Zemi.ZemiKonfig("AGFCenaS"))

    Dim AFCenaM As String = Konv.ObjVoStr(Zemi.ZemiKonfig("AFCenaM"))
    Dim AGFCenaM As Single = Konv.TxtVoSingle(Zemi.ZemiKonfig("AGFCenaM"))

    ''' <summary>
    ''' The A-group points mirror the unprefixed DImeArt, N and D points one for one, under keys
    ''' that begin with A.
    ''' </summary>
    Dim ADImeArtX As Integer = Konv.TxtVoInt(Zemi.ZemiKonfig("ADImeArtX"))
    Dim ADImeArtY As Integer = Konv.TxtVoInt(Zemi.ZemiKonfig("ADImeArtY"))

    Dim ANCenaBezX As Integer = Konv.TxtVoInt(Zemi.ZemiKonfig("ANCenaBezX"))
    Dim ANCenaBezY As Integer = Konv.TxtVoInt(Zemi.ZemiKonfig("ANCenaBezY"))
    Dim ANCenaSoX As Integer = Konv.TxtVoInt(Zemi.ZemiKonfig("ANCenaSoX"))
    Dim ANCenaSoY As Integer = Konv.TxtVoInt(Zemi.ZemiKonfig("ANCenaSoY"))

    Dim ANKartonX As Integer = Konv.TxtVoInt(Zemi.ZemiKonfig("ANKartonX"))
    Dim ANKartonY As Integer = Konv.TxtVoInt(Zemi.ZemiKonfig("ANKartonY"))
    Dim ANSifArtX As Integer = Konv.TxtVoInt(Zemi.ZemiKonfig("ANSifArtX"))
    Dim ANSifArtY As Integer = Konv.TxtVoInt(Zemi.ZemiKonfig("ANSifArtY"))
    Dim ANCenaPakX As Integer = Konv.TxtVoInt(Zemi.ZemiKonfig("ANCenaPakX"))
    Dim ANCenaPakY As Integer = Konv.TxtVoInt(Zemi.ZemiKonfig("ANCenaPakY"))
    Dim ANDDVX As Integer = Konv.TxtVoInt(Zemi.ZemiKonfig("ANDDVX"))
    Dim ANDDVY As Integer = Konv.TxtVoInt(Zemi.ZemiKonfig("ANDDVY"))

    Dim ADCenaBezX As Integer = Konv.TxtVoInt(Zemi.ZemiKonfig("ADCenaBezX"))
    Dim ADCenaBezY As Integer = Konv.TxtVoInt(Zemi.ZemiKonfig("ADCenaBezY"))
    Dim ADCenaSoX As Integer = Konv.TxtVoInt(Zemi.ZemiKonfig("ADCenaSoX"))
    Dim ADCenaSoY As Integer = Konv.TxtVoInt(Zemi.ZemiKonfig("ADCenaSoY"))
    Dim ADCenaPakX As Integer = Konv.TxtVoInt(Zemi.ZemiKonfig("ADCenaPakX"))
    Dim ADCenaPakY As Integer = Konv.TxtVoInt(Zemi.ZemiKonfig("ADCenaPakY"))
    Dim ADParcPakX As Integer = Konv.TxtVoInt(Zemi.ZemiKonfig("ADParcPakX"))
    Dim ADParcPakY As Integer = Konv.TxtVoInt(Zemi.ZemiKonfig("ADParcPakY"))
    Dim ADSifArtX As Integer = Konv.TxtVoInt(Zemi.ZemiKonfig("ADSifArtX"))
    Dim ADSifArtY As Integer = Konv.TxtVoInt(Zemi.ZemiKonfig("ADSifArtY"))
    Dim ADSifBarX As Integer = Konv.TxtVoInt(Zemi.ZemiKonfig("ADSifBarX"))
    Dim ADSifBarY As Integer = Konv.TxtVoInt(Zemi.ZemiKonfig("ADSifBarY"))
    Dim ADDDVX As Integer = Konv.TxtVoInt(Zemi.ZemiKonfig("ADDDVX"))
    Dim ADDDVY As Integer = Konv.TxtVoInt(Zemi.ZemiKonfig("ADDDVY"))
    'end START klucni maski

    'START kancelariski maski

    Private BAPaperOrient As String = Konv.ObjVoStr(Zemi.ZemiKonfig("BAPaperOrient"))
    ''' <summary>
    ''' One V/S pair for the BA group, next to the separate BAV and BAS pair further down.
    ''' </summary>
    Dim RBAV As Integer = Konv.TxtVoInt(Zemi.ZemiKonfig("RBAV"))
    Dim RBAS As Integer = Konv.TxtVoInt(Zemi.ZemiKonfig("RBAS"))

    ''' <summary>
    ''' The BA grid counts, offsets and TopMargBA, all converted to Integer.
    ''' </summary>
    Dim bBrEtikHorBA As Integer = Konv.TxtVoInt(Zemi.ZemiKonfig("BrEtikHorBA")) 'broj etiketi od A etiketa
    Dim bBrEtikVertBA As Integer = Konv.TxtVoInt(Zemi.ZemiKonfig("BrEtikVertBA"))

    Dim bEtikHorOffBA As Integer = Konv.TxtVoInt(Zemi.ZemiKonfig("EtikHorOffBA")) 'razmak horizontala
    Dim bEtikVertOffBA As Integer = Konv.TxtVoInt(Zemi.ZemiKonfig("EtikVertOffBA")) 'razmak vertikala
    Dim TopMargBA As Integer = Konv.TxtVoInt(Zemi.ZemiKonfig("TopMargBA"))

    ''' <summary>
    ''' Three font pairs for BA, one each for ImeArt, Cena and SifArt.
    ''' </summary>
    Dim FImeArtBA As String = Konv.ObjVoStr(Zemi.ZemiKonfig("FImeArtBA"))
    Dim GFImeArtBA As Single = Konv.TxtVoSingle(Zemi.ZemiKonfig("GFImeArtBA"))

    Dim FCenaBA As String = Konv.ObjVoStr(Zemi.ZemiKonfig("FCenaBA"))
    Dim GFCenaBA As Single = Konv.TxtVoSingle(Zemi.ZemiKonfig("GFCenaBA"))

    Dim FSifArtBA As String = Konv.ObjVoStr(Zemi.ZemiKonfig("FSifArtBA"))
    Dim GFSifArtBA As Single = Konv.TxtVoSingle(Zemi.ZemiKonfig("GFSifArtBA"))

    Dim BAImeArtX As Integer = Konv.TxtVoInt(Zemi.ZemiKonfig("BAImeArtX"))
    Dim BAImeArtY As Integer = Konv.TxtVoInt(Zemi.ZemiKonfig("BAImeArtY"))

    Dim BACenaX As Integer = Konv.TxtVoInt(Zemi.ZemiKonfig("BACenaX"))
    Dim BACenaY As Integer = Konv.TxtVoInt(Zemi.ZemiKonfig("BACenaY"))

    Dim BASifBarX As Integer = Konv.TxtVoInt(Zemi.ZemiKonfig("BASifBarX"))
    Dim BASifBarY As Integer = Konv.TxtVoInt(Zemi.ZemiKonfig("BASifBarY"))
    Dim BASifArtX As Integer = Konv.TxtVoInt(Zemi.ZemiKonfig("BASifArtX"))
    Dim BASifArtY As Integer = Konv.TxtVoInt(Zemi.ZemiKonfig("BASifArtY"))

    ''' <summary>
    ''' The BA bar height and width are Integer, so only whole values are kept.
    ''' </summary>
    Dim BAVisinaBar As Integer = Konv.TxtVoInt(Zemi.ZemiKonfig("BAVisinaBar")) 'Visina na barkod

    Dim BASirinaBar As Integer = Konv.TxtVoInt(Zemi.ZemiKonfig("BASirinaBar"))

    Dim BAV As Integer = Konv.TxtVoInt(Zemi.ZemiKonfig("BAV"))
    Dim BAS As Integer = Konv.TxtVoInt(Zemi.ZemiKonfig("BAS"))


    'end kancelariski

    'START POLICISKA

    Dim bBrEtikHorB As Integer = Konv.TxtVoInt(Zemi.ZemiKonfig("BrEtikHorB")) 'broj etiketi
    ''' <summary>
    ''' The grid for the B group, with its own orientation string. Each element below (ImeArt,
    ''' Paket, CenaPak, CenaPar, CenaEd, SlTxt) has an X/Y point, a font name, a Single size and a
    ''' third string with an SF prefix.
    ''' </summary>
    Dim bBrEtikVertB As Integer = Konv.TxtVoInt(Zemi.ZemiKonfig("BrEtikVertB"))
    Dim bEtikHorOffB As Integer = Konv.TxtVoInt(Zemi.ZemiKonfig("EtikHorOffB")) 'razmakot od sredina do sredina levo-desno
    Dim bEtikVertOffB As Integer = Konv.TxtVoInt(Zemi.ZemiKonfig("EtikVertOffB")) 'razmakot od sredina do sredina gore- dole
    Dim TopMargB As Integer = Konv.TxtVoInt(Zemi.ZemiKonfig("TopMargB"))
    Dim POrientB As String = Konv.ObjVoStr(Zemi.ZemiKonfig("POrientB"))
    Dim ImeArtBX As Integer = Konv.TxtVoInt(Zemi.ZemiKonfig("ImeArtBX"))
    Dim ImeArtBY As Integer = Konv.TxtVoInt(Zemi.ZemiKonfig("ImeArtBY"))
    Dim FImeArtB As String = Konv.ObjVoStr(Zemi.ZemiKonfig("FImeArtB"))
    Dim GFImeArtB As Single = Konv.TxtVoSingle(Zemi.ZemiKonfig("GFImeArtB"))
    Dim SFImeArtB As String = Konv.ObjVoStr(Zemi.ZemiKonfig("SFImeArtB"))
    Dim PaketBX As Integer = Konv.TxtVoInt(Zemi.ZemiKonfig("PaketBX"))
    Dim PaketBY As Integer = Konv.TxtVoInt(Zemi.ZemiKonfig("PaketBY"))
    Dim FPaketB As String = Konv.ObjVoStr(Zemi.ZemiKonfig("FPaketB"))
    Dim GFPaketB As Single = Konv.TxtVoSingle(Zemi.ZemiKonfig("GFPaketB"))
    Dim SFPaketB As String = Konv.ObjVoStr(Zemi.ZemiKonfig("SFPaketB"))
    Dim CenaPakBX As Integer = Konv.TxtVoInt(Zemi.ZemiKonfig("CenaPakBX"))
    Dim CenaPakBY As Integer = Konv.TxtVoInt(Zemi.ZemiKonfig("CenaPakBY"))
    Dim FCenaPakB As String = Konv.ObjVoStr(Zemi.ZemiKonfig("FCenaPakB"))
    Dim GFCenaPakB As Single = Konv.TxtVoSingle(Zemi.ZemiKonfig("GFCenaPakB"))
    Dim SFCenaPakB As String = Konv.ObjVoStr(Zemi.ZemiKonfig("SFCenaPakB"))
    Dim CenaParBX As Integer = Konv.TxtVoInt(Zemi.ZemiKonfig("CenaParBX"))
    Dim CenaParBY As Integer = Konv.TxtVoInt(Zemi.ZemiKonfig("CenaParBY"))
    Dim FCenaParB As String = Konv.ObjVoStr(Zemi.ZemiKonfig("FCenaParB"))
    Dim GFCenaParB As Single = Konv.TxtVoSingle(Zemi.ZemiKonfig("GFCenaParB"))
    Dim SFCenaParB As String = Konv.ObjVoStr(Zemi.ZemiKonfig("SFCenaParB"))
    Dim CenaEdBX As Integer = Konv.TxtVoInt(Zemi.ZemiKonfig("CenaEdBX"))
    Dim CenaEdBY As Integer = Konv.TxtVoInt(Zemi.ZemiKonfig("CenaEdBY"))
    Dim FCenaEdB As String = Konv.ObjVoStr(Zemi.ZemiKonfig("FCenaEdB"))
    Dim GFCenaEdB As Single = Konv.TxtVoSingle(Zemi.ZemiKonfig("GFCenaEdB"))
    Dim SFCenaEdB As String = Konv.ObjVoStr(Zemi.ZemiKonfig("SFCenaEdB"))
    Dim SlTxtBX As Integer = Konv.TxtVoInt(Zemi.ZemiKonfig("SlTxtBX"))
    Dim SlTxtBY As Integer = Konv.TxtVoInt(Zemi.ZemiKonfig("SlTxtBY"))


    Dim FSlTxtB As String = Konv.ObjVoStr(Zemi.ZemiKonfig("FSlTxtB"))
    Dim GFSlTxtB As Single = Konv.TxtVoSingle(Zemi.ZemiKonfig("GFSlTxtB"))
    Dim SFSlTxtB As String = Konv.ObjVoStr(Zemi.ZemiKonfig("SFSlTxtB"))
    ''' <summary>
    ''' SirCenaB and VisCenaB give an Integer width and height. The NslCenaB trio follows the same
    ''' pattern of font name, Single size and SF string.
    ''' </summary>
    Dim SirCenaB As Integer = Konv.TxtVoInt(Zemi.ZemiKonfig("SirCenaB"))
    Dim VisCenaB As Integer = Konv.TxtVoInt(Zemi.ZemiKonfig("VisCenaB"))
    Dim FNslCenaB As String = Konv.ObjVoStr(Zemi.ZemiKonfig("FNslCenaB"))
    Dim GFNslCenaB As Single = Konv.TxtVoSingle(Zemi.ZemiKonfig("GFNslCenaB"))
    Dim SFNslCenaB As String = Konv.ObjVoStr(Zemi.ZemiKonfig("SFNslCenaB"))

    'END POLICISKA
    'start S
    Dim SPaperOrient As String = Konv.ObjVoStr(Zemi.ZemiKonfig("SPaperOrient"))
    ''' <summary>
    ''' Margins, bar size and grid for the S group, read from keys with an S prefix or suffix and
    ''' converted to Integer.
    ''' </summary>
    Dim STopMarg As Integer = Konv.TxtVoInt(Zemi.ZemiKonfig("STopMarg"))
    Dim SLeftMarg As Integer = Konv.TxtVoInt(Zemi.ZemiKonfig("SLeftMarg"))

    Dim SVisinaBar As Integer = Konv.TxtVoInt(Zemi.ZemiKonfig("SVisinaBar")) 'Visina na barkod

    Dim SSirinaBar As Integer = Konv.TxtVoInt(Zemi.ZemiKonfig("SSirinaBar"))

    Dim bBrEtikHorS As Integer = Konv.TxtVoInt(Zemi.ZemiKonfig("BrEtikHorS")) 'broj etiketi od A etiketa
    Dim bBrEtikVertS As Integer = Konv.TxtVoInt(Zemi.ZemiKonfig("BrEtikVertS"))

    Dim bEtikHorOffS As Integer = Konv.TxtVoInt(Zemi.ZemiKonfig("EtikHorOffS")) 'razmak horizontala
    Dim bEtikVertOffS As Integer = Konv.TxtVoInt(Zemi.ZemiKonfig("EtikVertOffS")) 'razmak vertikala

    'dvete bez kartonlami celosno dvojki
    Dim S1V As Integer = Konv.TxtVoInt(Zemi.ZemiKonfig("S1V"))
    ''' <summary>
    ''' Seven V/S pairs, S1 to S7, each read from its own two keys.
    ''' </summary>
    Dim S1S As Integer = Konv.TxtVoInt(Zemi.ZemiKonfig("S1S"))

    'nov hor ima dve cevcinja samo roboti 18.10.05
    Dim S2V As Integer = Konv.TxtVoInt(Zemi.ZemiKonfig("S2V"))
    Dim S2S As Integer = Konv.TxtVoInt(Zemi.ZemiKonfig("S2S"))

    Dim S3V As Integer = Konv.TxtVoInt(Zemi.ZemiKonfig("S3V"))
    Dim S3S As Integer = Konv.TxtVoInt(Zemi.ZemiKonfig("S3S"))

    Dim S4V As Integer = Konv.TxtVoInt(Zemi.ZemiKonfig("S4V"))
    Dim S4S As Integer = Konv.TxtVoInt(Zemi.ZemiKonfig("S4S"))

    Dim S5V As Integer = Konv.TxtVoInt(Zemi.ZemiKonfig("S5V"))
    Dim S5S As Integer = Konv.TxtVoInt(Zemi.ZemiKonfig("S5S"))

    'dodadeno za promena na minimalna velicina pri zgol namal
    Dim S6V As Integer = Konv.TxtVoInt(Zemi.ZemiKonfig("S6V"))
    Dim S6S As Integer = Konv.TxtVoInt(Zemi.ZemiKonfig("S6S"))

    Dim S7V As Integer = Konv.TxtVoInt(Zemi.ZemiKonfig("S7V"))
    Dim S7S As Integer = Konv.TxtVoInt(Zemi.ZemiKonfig("S7S"))

    'Dodadeno 07.07.03

    Dim FSifArtS As String = Konv.ObjVoStr(Zemi.ZemiKonfig("FSifArtS"))
    ''' <summary>
    ''' Four font pairs for S, one each for SifArt, ImeArt, Nsl and Cena2.
    ''' </summary>
    Dim GFSifArtS As Single = Konv.TxtVoSingle(Zemi.ZemiKonfig("GFSifArtS"))

    Dim FImeArtS As String = Konv.ObjVoStr(Zemi.ZemiKonfig("FImeArtS"))
    Dim GFImeArtS As Single = Konv.TxtVoSingle(Zemi.ZemiKonfig("GFImeArtS"))

    Dim FNslS As String = Konv.ObjVoStr(Zemi.ZemiKonfig("FNslS"))
    Dim GFNslS As Single = Konv.TxtVoSingle(Zemi.ZemiKonfig("GFNslS"))

    Dim FCena2S As String = Konv.ObjVoStr(Zemi.ZemiKonfig("FCena2S"))
    Dim GFCena2S As Single = Konv.TxtVoSingle(Zemi.ZemiKonfig("GFCena2S"))

    ''' <summary>
    ''' Points for S. The Cena1, Cena2, DDV and Parc entries each have a plain point and a separate
    ''' Nsl point under their own keys, so the two can be placed independently.
    ''' </summary>
    Dim SSifArtX As Integer = Konv.TxtVoInt(Zemi.ZemiKonfig("SSifArtX"))
    Dim SSifArtY As Integer = Konv.TxtVoInt(Zemi.ZemiKonfig("SSifArtY"))
    Dim SImeArtX As Integer = Konv.TxtVoInt(Zemi.ZemiKonfig("SImeArtX"))
    Dim SImeArtY As Integer = Konv.TxtVoInt(Zemi.ZemiKonfig("SImeArtY"))

    Dim SSifBarX As Integer = Konv.TxtVoInt(Zemi.ZemiKonfig("SSifBarX"))
    Dim SSifBarY As Integer = Konv.TxtVoInt(Zemi.ZemiKonfig("SSifBarY"))
    Dim SCena1X As Integer = Konv.TxtVoInt(Zemi.ZemiKonfig("SCena1X"))
    Dim SCena1Y As Integer = Konv.TxtVoInt(Zemi.ZemiKonfig("SCena1Y"))
    Dim SCena2X As Integer = Konv.TxtVoInt(Zemi.ZemiKonfig("SCena2X"))
    Dim SCena2Y As Integer = Konv.TxtVoInt(Zemi.ZemiKonfig("SCena2Y"))
    Dim SCena1NslX As Integer = Konv.TxtVoInt(Zemi.ZemiKonfig("SCena1NslX"))
    Dim SCena1NslY As Integer = Konv.TxtVoInt(Zemi.ZemiKonfig("SCena1NslY"))
    Dim SCena2NslX As Integer = Konv.TxtVoInt(Zemi.ZemiKonfig("SCena2NslX"))
    Dim SCena2NslY As Integer = Konv.TxtVoInt(Zemi.ZemiKonfig("SCena2NslY"))


    Dim SDDVX As Integer = Konv.TxtVoInt(Zemi.ZemiKonfig("SDDVX"))
    Dim SDDVY As Integer = Konv.TxtVoInt(Zemi.ZemiKonfig("SDDVY"))
    Dim SDDVNslX As Integer = Konv.TxtVoInt(Zemi.ZemiKonfig("SDDVNslX"))
    Dim SDDVNslY As Integer = Konv.TxtVoInt(Zemi.ZemiKonfig("SDDVNslY"))

    Dim SParcX As Integer = Konv.TxtVoInt(Zemi.ZemiKonfig("SParcX"))
    Dim SParcY As Integer = Konv.TxtVoInt(Zemi.ZemiKonfig("SParcY"))
    Dim SParcNslX As Integer = Konv.TxtVoInt(Zemi.ZemiKonfig("SParcNslX"))
    Dim SParcNslY As Integer = Konv.TxtVoInt(Zemi.ZemiKonfig("SParcNslY"))
    'end S

    'Start LANRAVAN
    Dim bBrEtikHorLANRAVAN As Integer = Konv.TxtVoInt(Zemi.ZemiKonfig("BrEtikHorLANRAVAN")) 'broj na etiketi po redica
    ''' <summary>
    ''' The LANRAVAN grid. The LANRAVAN2 group below repeats this group with a 2 added to each key.
    ''' </summary>
    Dim bBrEtikVertLANRAVAN As Integer = Konv.TxtVoInt(Zemi.ZemiKonfig("BrEtikVertLANRAVAN"))
    Dim bEtikHorOffLANRAVAN As Integer = Konv.TxtVoInt(Zemi.ZemiKonfig("EtikHorOffLANRAVAN")) 'razmakot od sredina do sredina levo-desno
    Dim bEtikVertOffLANRAVAN As Integer = Konv.TxtVoInt(Zemi.ZemiKonfig("EtikVertOffLANRAVAN")) 'razmakot od sredina do sredina gore- dole
    'za da moze da se postavuvat lokalni marzini 

    Dim iTMargLANRAVAN As Integer = Konv.TxtVoInt(Zemi.ZemiKonfig("TMargLANRAVAN"))
    Dim iLMargLANRAVAN As Integer = Konv.TxtVoInt(Zemi.ZemiKonfig("LMargLANRAVAN"))
    ''' <summary>
    ''' The LANRAVAN bar height and width are Single, so fractional values are kept.
    ''' </summary>
    Dim iVisBarLANRAVAN As Single = Konv.TxtVoSingle(Zemi.ZemiKonfig("VisinaBarLANRAVAN"))
    Dim iSirBarLANRAVAN As Single = Konv.TxtVoSingle(Zemi.ZemiKonfig("SirinaBarLANRAVAN"))

    ''' <summary>
    ''' The ImeArt box size and the font pairs for ImeArt and Kolic in the LANRAVAN layout.
    ''' </summary>
    Dim bRectImeSirLANRAVAN As Integer = Konv.TxtVoInt(Zemi.ZemiKonfig("RectImeSirLANRAVAN"))
    Dim bRectImeVisLANRAVAN As Integer = Konv.TxtVoInt(Zemi.ZemiKonfig("RectImeVisLANRAVAN"))
    Dim FontImeArtLANRAVAN As String = Konv.ObjVoStr(Zemi.ZemiKonfig("FontImeArtLANRAVAN")) 'font za imeto na artiklot
    Dim GFontImeArtLANRAVAN As Single = Konv.TxtVoSingle(Zemi.ZemiKonfig("GFontImeArtLANRAVAN")) 'velicina na font
    Dim FontKolicLANRAVAN As String = Konv.ObjVoStr(Zemi.ZemiKonfig("FontKolicLANRAVAN")) 'font za kolicina
    Dim GFontKolicLANRAVAN As Single = Konv.TxtVoSingle(Zemi.ZemiKonfig("GFontKolicLANRAVAN")) 'velicina na font
    ''' <summary>
    ''' The MIK points for LANRAVAN, converted with Konv.ObjVoInt. ImeArt, Kolic, BarKod, LotBr, Rok
    ''' and DeklArt each have exactly one X and one Y.
    ''' </summary>
    Dim iImeArtMIKX As Integer = Konv.ObjVoInt(Zemi.ZemiKonfig("ImeArtMIKX"))
    Dim iImeArtMIKY As Integer = Konv.ObjVoInt(Zemi.ZemiKonfig("ImeArtMIKY"))
    Dim iKolicMIKX As Integer = Konv.ObjVoInt(Zemi.ZemiKonfig("KolicMIKX"))
    Dim iKolicMIKY As Integer = Konv.ObjVoInt(Zemi.ZemiKonfig("KolicMIKY"))
    Dim iBarKodMIKX As Integer = Konv.ObjVoInt(Zemi.ZemiKonfig("BarKodMIKX")) 'pozicija na barkod od X
    Dim iBarKOdMIKY As Integer = Konv.ObjVoInt(Zemi.ZemiKonfig("BarKodMIKY")) 'pozicija na barkod od Y
    Dim iLotBrMIKX As Integer = Konv.ObjVoInt(Zemi.ZemiKonfig("LotBrMIKX"))  '6.09.02
    Dim iLotBrMIKY As Integer = Konv.ObjVoInt(Zemi.ZemiKonfig("LotBrMIKY"))  '6.09.02
    Dim iRokMIKX As Integer = Konv.ObjVoInt(Zemi.ZemiKonfig("RokMIKX"))  '6.09.02
    Dim iRokMIKY As Integer = Konv.ObjVoInt(Zemi.ZemiKonfig("RokMIKY"))  '6.09.02

    Dim iDeklArtMIKX As Integer = Konv.ObjVoInt(Zemi.ZemiKonfig("DeklArtMIKX"))
    Dim iDeklArtMIKY As Integer = Konv.ObjVoInt(Zemi.ZemiKonfig("DeklArtMIKY"))
    'END LANRAVAN

    'HOR dodadeno na 03.04.13 za nova verzija
    Dim bBrEtikHorLANRAVAN2 As Integer = Konv.TxtVoInt(Zemi.ZemiKonfig("BrEtikHorLANRAVAN2")) ' Broj na etiketi
    ''' <summary>
    ''' The LANRAVAN2 grid counts and offsets, converted to Integer.
    ''' </summary>
    Dim bBrEtikVertLANRAVAN2 As Integer = Konv.TxtVoInt(Zemi.ZemiKonfig("BrEtikVertLANRAVAN2"))
    Dim bEtikHorOffLANRAVAN2 As Integer = Konv.TxtVoInt(Zemi.ZemiKonfig("EtikHorOffLANRAVAN2"))
    Dim bEtikVertOffLANRAVAN2 As Integer = Konv.TxtVoInt(Zemi.ZemiKonfig("EtikVertOffLANRAVAN2"))
    'za da moze da se postavuvat lokalni marzini 
    'od centar centar
    Dim iTMargLANRAVAN2 As Integer = Konv.TxtVoInt(Zemi.ZemiKonfig("TMargLANRAVAN2"))
    'za da moze da se postavuvat lokalni marzini 
    Dim iLMargLANRAVAN2 As Integer = Konv.TxtVoInt(Zemi.ZemiKonfig("LMargLANRAVAN2"))

    ''' <summary>
    ''' The LANRAVAN2 bar sizes are Single, as in LANRAVAN.
    ''' </summary>
    Dim iVisBarLANRAVAN2 As Single = Konv.TxtVoSingle(Zemi.ZemiKonfig("VisinaBarLANRAVAN2"))
    Dim iSirBarLANRAVAN2 As Single = Konv.TxtVoSingle(Zemi.ZemiKonfig("SirinaBarLANRAVAN2"))

    Dim bRectImeSirLANRAVAN2 As Integer = Konv.TxtVoInt(Zemi.ZemiKonfig("RectImeSirLANRAVAN2"))
    Dim bRectImeVisLANRAVAN2 As Integer = Konv.TxtVoInt(Zemi.ZemiKonfig("RectImeVisLANRAVAN2"))
    Dim FontImeArtLANRAVAN2 As String = Konv.ObjVoStr(Zemi.ZemiKonfig("FontImeArtLANRAVAN2")) 'font za imeto na artiklot
    Dim GFontImeArtLANRAVAN2 As Single = Konv.TxtVoSingle(Zemi.ZemiKonfig("GFontImeArtLANRAVAN2")) 'velicina na font LANRAVAN2

    Dim FontKolicLANRAVAN2 As String = Konv.ObjVoStr(Zemi.ZemiKonfig("FontKolicLANRAVAN2")) 'font za kolicina
    Dim GFontKolicLANRAVAN2 As Single = Konv.TxtVoSingle(Zemi.ZemiKonfig("GFontKolicLANRAVAN2")) 'velicina na font LANRAVAN2

    ''' <summary>
    ''' The MIK2 points. Compared with the LANRAVAN set, this one adds Nom, ImePret and Logo points.
    ''' </summary>
    Dim iImeArtMIKX2 As Integer = Konv.ObjVoInt(Zemi.ZemiKonfig("ImeArtMIKX2"))
    Dim iImeArtMIKY2 As Integer = Konv.ObjVoInt(Zemi.ZemiKonfig("ImeArtMIKY2"))
    Dim iKolicMIKX2 As Integer = Konv.ObjVoInt(Zemi.ZemiKonfig("KolicMIKX2"))
    Dim iKolicMIKY2 As Integer = Konv.ObjVoInt(Zemi.ZemiKonfig("KolicMIKY2"))

    Dim iBarKodMIKX2 As Integer = Konv.ObjVoInt(Zemi.ZemiKonfig("BarKodMIKX2")) 'pozicija na barkod od X
    Dim iBarKOdMIKY2 As Integer = Konv.ObjVoInt(Zemi.ZemiKonfig("BarKodMIKY2")) 'pozicija na barkod od Y
    Dim iLotBrMIKX2 As Integer = Konv.ObjVoInt(Zemi.ZemiKonfig("LotBrMIKX2"))  '6.09.02
    Dim iLotBrMIKY2 As Integer = Konv.ObjVoInt(Zemi.ZemiKonfig("LotBrMIKY2"))  '6.09.02
    Dim iRokMIKX2 As Integer = Konv.ObjVoInt(Zemi.ZemiKonfig("RokMIKX2"))  '6.09.02
    Dim iRokMIKY2 As Integer = Konv.ObjVoInt(Zemi.ZemiKonfig("RokMIKY2"))  '6.09.02

    Dim iDeklArtMIKX2 As Integer = Konv.ObjVoInt(Zemi.ZemiKonfig("DeklArtMIKX2"))
    Dim iDeklArtMIKY2 As Integer = Konv.ObjVoInt(Zemi.ZemiKonfig("DeklArtMIKY2"))

    Dim iNomMIKX2 As Integer = Konv.ObjVoInt(Zemi.ZemiKonfig("NomMIKX2"))
    Dim iNomMIKY2 As Integer = Konv.ObjVoInt(Zemi.ZemiKonfig("NomMIKY2"))
    ''' <summary>
    ''' Two LANRAVAN2 switches, read as text like the other switches in this class.
    ''' </summary>
    Dim PecNomLANRAVAN2 As String = Konv.ObjVoStr(Zemi.ZemiKonfig("PecNomLANRAVAN2"))
    Dim PecEAN13LANRAVAN2 As String = Konv.ObjVoStr(Zemi.ZemiKonfig("PecEAN13LANRAVAN2"))

    'Dodadeno na 23.12.2013 za pecatenje na ime na Pret na deklaracii
    Dim FontImePretLANRAVAN2 As String = Konv.ObjVoStr(Zemi.ZemiKonfig("FontImePretLANRAVAN2")) 'font za imeto na pretprijatieto
    ''' <summary>
    ''' The ImePret font pair and box size for LANRAVAN2.
    ''' </summary>
    Dim GFontImePretLANRAVAN2 As Single = Konv.TxtVoSingle(Zemi.ZemiKonfig("GFontImePretLANRAVAN2")) 'velicina na font LANRAVAN2

    Dim bRectImePretSirLANRAVAN2 As Integer = Konv.TxtVoInt(Zemi.ZemiKonfig("RectImePretSirLANRAVAN2"))
    Dim bRectImePretVisLANRAVAN2 As Integer = Konv.TxtVoInt(Zemi.ZemiKonfig("RectImePretVisLANRAVAN2"))

    Dim iImePretMIKX2 As Integer = Konv.ObjVoInt(Zemi.ZemiKonfig("ImePretMIKX2"))
    Dim iImePretMIKY2 As Integer = Konv.ObjVoInt(Zemi.ZemiKonfig("ImePretMIKY2"))

    Dim iLogoMIKX2 As Integer = Konv.ObjVoInt(Zemi.ZemiKonfig("LogoMIKX2"))
    Dim iLogoMIKY2 As Integer = Konv.ObjVoInt(Zemi.ZemiKonfig("LogoMIKY2"))

    ''' <summary>
    ''' These two are not read from configuration. Both start at 0 on every new form.
    ''' </summary>
    Dim slobBrEtikHor As Integer = 0 'slobodni broj etiketi
    Dim slobBrEtikVert As Integer = 0 'slobodni broj etiketi

    ''' <summary>
    ''' The Kor grid, margins, box size and font pair. The Kor and RbrKor points go through
    ''' Konv.ObjVoInt.
    ''' </summary>
    Dim bBrEtikHorKor As Integer = Konv.TxtVoInt(Zemi.ZemiKonfig("BrEtikHorKor")) ' Broj na etiketi
    Dim bBrEtikVertKor As Integer = Konv.TxtVoInt(Zemi.ZemiKonfig("BrEtikVertKor"))
    Dim bEtikHorOffKor As Integer = Konv.TxtVoInt(Zemi.ZemiKonfig("EtikHorOffKor"))
    Dim bEtikVertOffKor As Integer = Konv.TxtVoInt(Zemi.ZemiKonfig("EtikVertOffKor"))

    Dim iTMargKor As Integer = Konv.TxtVoInt(Zemi.ZemiKonfig("TMargKor"))
    Dim iLMargKor As Integer = Konv.TxtVoInt(Zemi.ZemiKonfig("LMargKor"))

    Dim bRectImeSirKor As Integer = Konv.TxtVoInt(Zemi.ZemiKonfig("RectImeSirKor"))
    Dim bRectImeVisKor As Integer = Konv.TxtVoInt(Zemi.ZemiKonfig("RectImeVisKor"))

    Dim FontKor As String = Konv.ObjVoStr(Zemi.ZemiKonfig("FontKor"))
    Dim GFontKor As Single = Konv.TxtVoSingle(Zemi.ZemiKonfig("GFontKor")) 'velicina na font

    Dim iKorX As Integer = Konv.ObjVoInt(Zemi.ZemiKonfig("KorX"))
    Dim iKorY As Integer = Konv.ObjVoInt(Zemi.ZemiKonfig("KorY"))
    Dim iRbrKorX As Integer = Konv.ObjVoInt(Zemi.ZemiKonfig("RbrKorX"))
    Dim iRbrKorY As Integer = Konv.ObjVoInt(Zemi.ZemiKonfig("RbrKorY"))


    'start F etiketi 30.11.04
    Dim bBrEtikHorF As Integer = Konv.TxtVoInt(Zemi.ZemiKonfig("BrEtikHorF")) 'broj na etiketi po redica
    ''' <summary>
    ''' The F grid counts and offsets.
    ''' </summary>
    Dim bBrEtikVertF As Integer = Konv.TxtVoInt(Zemi.ZemiKonfig("BrEtikVertF"))
    Dim bEtikHorOffF As Integer = Konv.TxtVoInt(Zemi.ZemiKonfig("EtikHorOffF")) 'razmakot od sredina do sredina levo-desno
    Dim bEtikVertOffF As Integer = Konv.TxtVoInt(Zemi.ZemiKonfig("EtikVertOffF")) 'razmakot od sredina do sredina gore- dole


    ''' <summary>
    ''' The F points, with X and Y pairing by stem as in the unsuffixed layout.
    ''' </summary>
    Dim iSifArtXF As Integer = Konv.TxtVoInt(Zemi.ZemiKonfig("SifArtLMargF"))
    Dim iImeArtXF As Integer = Konv.TxtVoInt(Zemi.ZemiKonfig("ImeArtLMargF"))
    Dim iDenariXF As Integer = Konv.TxtVoInt(Zemi.ZemiKonfig("DenariLMargF"))
    Dim iPariXF As Integer = Konv.TxtVoInt(Zemi.ZemiKonfig("PariLMargF"))
    Dim iSifBarXF As Integer = Konv.TxtVoInt(Zemi.ZemiKonfig("SifBarLMargF"))

    Dim iSifArtYF As Integer = Konv.TxtVoInt(Zemi.ZemiKonfig("SifArtYF"))
    Dim iImeArtYF As Integer = Konv.TxtVoInt(Zemi.ZemiKonfig("ImeArtYF"))
    Dim iDenariYF As Integer = Konv.TxtVoInt(Zemi.ZemiKonfig("DenariYF"))
    Dim iPariYF As Integer = Konv.TxtVoInt(Zemi.ZemiKonfig("PariYF"))
    Dim iSifBarYF As Integer = Konv.TxtVoInt(Zemi.ZemiKonfig("SifBarYF"))

    ''' <summary>
    ''' The F fonts, followed by the Slika point, the Tekst point with its font and box size, the
    ''' ImeArt box size, and the OrientF and PecSifArtF strings.
    ''' </summary>
    Dim FontImeArtF As String = Konv.ObjVoStr(Zemi.ZemiKonfig("FontImeArtF"))
    Dim GFontImeArtF As Single = Konv.TxtVoSingle(Zemi.ZemiKonfig("GFontImeArtF"))
    Dim FontCenaF As String = Konv.ObjVoStr(Zemi.ZemiKonfig("FontCenaF"))
    Dim GFontCenaF As Single = Konv.TxtVoSingle(Zemi.ZemiKonfig("GFontCenaF"))

    Dim iSlikaXF As Integer = Konv.TxtVoInt(Zemi.ZemiKonfig("SlikaXF"))
    Dim iSlikaYF As Integer = Konv.TxtVoInt(Zemi.ZemiKonfig("SlikaYF"))

    Dim iTekstXF As Integer = Konv.TxtVoInt(Zemi.ZemiKonfig("TekstXF"))
    Dim iTekstYF As Integer = Konv.TxtVoInt(Zemi.ZemiKonfig("TekstYF"))
    Dim FontTekstF As String = Konv.ObjVoStr(Zemi.ZemiKonfig("FontTekstF"))
    Dim GFontTekstF As Single = Konv.TxtVoSingle(Zemi.ZemiKonfig("GFontTekstF"))
    Dim iSirImeArtF As Integer = Konv.TxtVoInt(Zemi.ZemiKonfig("SirImeArtF"))
    Dim iVisImeArtF As Integer = Konv.TxtVoInt(Zemi.ZemiKonfig("VisImeArtF"))
    Dim iSirTekstF As Integer = Konv.TxtVoInt(Zemi.ZemiKonfig("SirTekstF"))
    Dim iVisTekstF As Integer = Konv.TxtVoInt(Zemi.ZemiKonfig("VisTekstF"))
    Dim OrientF As String = Konv.ObjVoStr(Zemi.ZemiKonfig("OrientF"))
    Dim PecSifArtF As String = Konv.ObjVoStr(Zemi.ZemiKonfig("PecSifArtF"))

    'G etiketi
    Dim iSifArtXG As Integer = Konv.TxtVoInt(Zemi.ZemiKonfig("SifArtLMargG"))
    ''' <summary>
    ''' The G points. PakuvG supplies the X of the Pakuv point, and PakuvYG supplies its Y.
    ''' </summary>
    Dim iImeArtXG As Integer = Konv.TxtVoInt(Zemi.ZemiKonfig("ImeArtLMargG"))
    Dim iDenariXG As Integer = Konv.TxtVoInt(Zemi.ZemiKonfig("DenariLMargG"))
    Dim iPariXG As Integer = Konv.TxtVoInt(Zemi.ZemiKonfig("PariLMargG"))
    Dim iSifBarXG As Integer = Konv.TxtVoInt(Zemi.ZemiKonfig("SifBarLMargG"))

    Dim iPakuvXG As Integer = Konv.TxtVoInt(Zemi.ZemiKonfig("PakuvG"))

    Dim iSifArtYG As Integer = Konv.TxtVoInt(Zemi.ZemiKonfig("SifArtYG"))
    Dim iImeArtYG As Integer = Konv.TxtVoInt(Zemi.ZemiKonfig("ImeArtYG"))
    Dim iDenariYG As Integer = Konv.TxtVoInt(Zemi.ZemiKonfig("DenariYG"))
    Dim iPariYG As Integer = Konv.TxtVoInt(Zemi.ZemiKonfig("PariYG"))
    Dim iSifBarYG As Integer = Konv.TxtVoInt(Zemi.ZemiKonfig("SifBarYG"))

    Dim iPakuvYG As Integer = Konv.TxtVoInt(Zemi.ZemiKonfig("PakuvYG"))

    Dim FontImeArtG As String = Konv.ObjVoStr(Zemi.ZemiKonfig("FontImeArtG"))
    Dim GFontImeArtG As Single = Konv.TxtVoSingle(Zemi.ZemiKonfig("GFontImeArtG"))
    ''' <summary>
    ''' One font name, FontDenPariG, is shared by two sizes, GFontDenG and GFontPariG, so in layout
    ''' G the Den and Pari parts can differ only in size.
    ''' </summary>
    Dim FontDenPariG As String = Konv.ObjVoStr(Zemi.ZemiKonfig("FontDenPariG"))
    Dim GFontDenG As Single = Konv.TxtVoSingle(Zemi.ZemiKonfig("GFontDenG"))
    Dim GFontPariG As Single = Konv.TxtVoSingle(Zemi.ZemiKonfig("GFontPariG"))

    Dim FontSifArtPakuvG As String = Konv.ObjVoStr(Zemi.ZemiKonfig("FontSifArtPakuvG"))
    Dim GFontSifArtPakuvG As Single = Konv.TxtVoSingle(Zemi.ZemiKonfig("GFontSifArtPakuvG"))

    Dim iSlobTekstXG As Integer = Konv.TxtVoInt(Zemi.ZemiKonfig("SlobTekstLMargG"))
    Dim iSlobTekstYG As Integer = Konv.TxtVoInt(Zemi.ZemiKonfig("SlobTekstYG"))

    Dim bRectImeSirG As Integer = Konv.TxtVoInt(Zemi.ZemiKonfig("RectImeSirG"))
    Dim bRectImeVisG As Integer = Konv.TxtVoInt(Zemi.ZemiKonfig("RectImeVisG"))

    'Betwen Etikets
    Dim bBrEtikHorG As Integer = Konv.TxtVoInt(Zemi.ZemiKonfig("BrEtikHorG")) 'Broj etiketi po redica
    ''' <summary>
    ''' The G grid counts and offsets, plus the RectDen box size.
    ''' </summary>
    Dim bBrEtikVertG As Integer = Konv.TxtVoInt(Zemi.ZemiKonfig("BrEtikVertG")) 'Brojot na redici od etiketi vertikalno
    Dim bEtikHorOffG As Integer = Konv.TxtVoInt(Zemi.ZemiKonfig("EtikHorOffG"))  'razmakot od sredina do sredina levo-desno
    Dim bEtikVertOffG As Integer = Konv.TxtVoInt(Zemi.ZemiKonfig("EtikVertOffG"))  'razmakot od sredina do sredina gore- dole
    Dim bRectDenSirG As Integer = Konv.TxtVoInt(Zemi.ZemiKonfig("RectDenSirG"))  'ramka okolu denari
    Dim bRectDenVisG As Integer = Konv.TxtVoInt(Zemi.ZemiKonfig("RectDenVisG"))

    'za MK proizvodi 22.05.07
    Dim Prefix_MKProiz As String = Konv.ObjVoStr(Zemi.ZemiKonfig("Prefix_MKProiz"))
    ''' <summary>
    ''' Sub New reads both prefix settings. Prefix_MKProiz goes in front of the ImeArt text when it
    ''' is not blank and the barcode starts with "531", or whenever this switch is "D". With "D",
    ''' every entry gets the prefix, and a blank Prefix_MKProiz then adds nothing.
    ''' </summary>
    Dim Prefix_MKZaSite As String = Konv.ObjVoStr(Zemi.ZemiKonfig("Prefix_MKZaSite"))

    'Dodadeno na 04.11.2014
    Dim sokriValuta As String = Konv.ObjVoStr(Zemi.ZemiKonfig("SokriValuta"))
    Dim sokriDeni As String = Konv.ObjVoStr(Zemi.ZemiKonfig("SokriDeni"))

    'Dodadeno na 01.08.2018
    Dim ImeMalCena As String = TekParam.CenaNaslov2
    ''' <summary>
    ''' Taken from TekParam when the form is created. The numbering differs from the field order:
    ''' Dog comes from CenaNaslov1, Mal from CenaNaslov2 and Got from CenaNaslov3. This is the same
    ''' 1/2/3 mapping that Sub New uses for the Cena1, Cena2 and Cena3 SoDanok settings.
    ''' </summary>
    Dim ImeDogCena As String = TekParam.CenaNaslov1
    Dim ImeGotCena As String = TekParam.CenaNaslov3
    Dim ImeSpeCena As String = TekParam.CenaNaslovSpe

    Dim bDaliCoveckiZnaci As Boolean = True 'vmetnuva (Enter) pred poteshki zborovi za da e prvata bukva golema
    ''' <summary>
    ''' The same TekProm.fontTekNum source that Sub New uses when it builds fLatMal.
    ''' </summary>
    Dim bImeFont As String = TekProm.fontTekNum 'moze da se filovat od konfigi

    '31.05.19
    Dim bPecIme As DaNe = DaNe.Da 'vo slucaj Kartonka da pecati ime na artikal ili ne (vo slucaj na Rucno cenkanje treba preku form)
    ''' <summary>
    ''' Both fields default to Da. Sub New overwrites bPecIme, bPecBarKod and bPecDekl from its
    ''' arguments, but only after the SifOrgEd and KojaPromena checks. If either check ends the
    ''' constructor, these fields keep Da.
    ''' </summary>
    Dim bPecBarKod As DaNe = DaNe.Da 'vo slucaj Kartonka da pecati barkod ili ne (vo slucaj na Rucno cenkanje treba preku form)
    Dim bPecDekl As DaNe = DaNe.Da 'vo slucaj Kartonka da pecati Deklaracija ako ima (vo slucaj na Rucno cenkanje treba preku form)

    '20.08.19

#End Region

#Region "BARKOD"

    ''' <summary>
    ''' The start rows continue the numbering after the table's last row, 102.
    ''' Each start row repeats the aSiteCode layout for its value. For example, 103 matches
    ''' Code_B(103) "11010000100", with bars at modules 1, 4 and 9.
    ''' </summary>
    Dim aStartA As Integer() = {103, 1, 2, 4, 1, 9, 1}
    Dim aStartB As Integer() = {104, 1, 2, 4, 1, 7, 1}
    Dim aStartC As Integer() = {105, 1, 2, 4, 1, 7, 3}
    ''' <summary>
    ''' aStop and aTerm have the same seven-element shape as the start rows, but their first element
    ''' is 0.
    ''' </summary>
    Dim aStop As Integer() = {0, 1, 2, 6, 3, 10, 1}
    Dim aTerm As Integer() = {0, 1, 2, 0, 0, 0, 0}
    ''' <summary>
    ''' These two rows are identical to rows 100 and 99 of aSiteCode. Keep them the same if either
    ''' copy changes.
    ''' This row is identical to aSiteCode(100), and aShiftC is identical to aSiteCode(99). If
    ''' either table changes, both copies must be kept in step.
    ''' </summary>
    Dim aShiftB As Integer() = {100, 1, 1, 3, 4, 8, 3}
    Dim aShiftC As Integer() = {99, 1, 1, 3, 3, 7, 4}

    'EAN13

    'Code 128 B
    ''' <summary>
    ''' Chr(34) is spliced in because a bare double quote would end the VB string literal. The
    ''' string has 95 characters, running from space to "~" in ASCII order, so a character's
    ''' position is its code minus 32. Example: "A" (65) sits at position 33, which is also its Code
    ''' 128 set B value.
    ''' This is the contiguous printable ASCII run from space (32) to "~" (126). Chr(34) supplies
    ''' the double quote. A character's position in the string is its Code 128 set B value, Asc(c) -
    ''' 32, so "A" sits at 33. Accented, Cyrillic and control characters have no position in this
    ''' string.
    ''' </summary>
    Dim sKarakteri As String = " !""#$%&'()*+,-./0123456789:;<=>?@ABCDEFGHIJKLMNOPQRSTUVWXYZ[\]^_`abcdefghijklmnopqrstuvwxyz{|}~"
    ''' <summary>
    ''' The index is the Code 128 symbol value, with 106 entries for values 0 to 105, each 11
    ''' modules long and 1 as a bar. A character's value is its position in sKarakteri above, so
    ''' that string's order must match this table.
    ''' There are 106 patterns of 11 modules each, indexed by Code 128 value 0 to 105. Indexes 0 to
    ''' 94 line up with sKarakteri, and indexes 103 to 105 line up with the start rows above.
    ''' 106 patterns of 11 modules each, indexed by Code 128 value 0 to 105. The last three (103 to
    ''' 105) are the start codes, so a set B value taken from sKarakteri indexes this array
    ''' directly.
    ''' 107 patterns of eleven 1/0 characters each, indexed from 0 to 106; order is significant, so
    ''' entries must not be inserted, removed or sorted.
    ''' There are 106 patterns here, and the index is the Code 128 value (0 to 105). Each pattern is
    ''' 11 characters, where "1" is a bar module and "0" is a space module. Entries 103, 104 and 105
    ''' are the Start A, B and C patterns that aStartA, aStartB and aStartC also describe. The stop
    ''' symbol is not in this array; aStop and aTerm hold it.
    ''' Code 128 bar patterns, 11 modules each, indexed by symbol value from 0 to 105. The last
    ''' three are the start patterns for sets A, B and C. The order must not change, because the
    ''' position in the array is the symbol value.
    ''' </summary>
    Dim Code_B As String() = { _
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

#End Region

#Region "SUB TCP"

    'pochetok

    Sub New(ByVal VoForma As EkranOpst, ByVal SifOrgEd As String, ByVal DatOd As String, _
            ByVal DatDo As String, ByVal ArtikalOd As String, ByVal ArtikalDo As String, _
            ByVal Komintent As String, ByVal Podreduv As Podreduvanje, ByVal Grupa As String, _
            ByVal Podgrupa As String, ByVal Lokacija As String, ByVal KojaPromena As String, ByVal ZgNam As ZgolemNamal, ByVal Danok As DaNe, _
            ByVal LMarg As Integer, ByVal brEtik As Integer, ByVal KolicRazlOdO As DaNe, ByVal sKojaEtiketa As String, ByVal PecCeni As DaNe, _
            ByVal PecIme As DaNe, ByVal PecBarKod As DaNe, ByVal OrigDok As String, ByVal OrigBrOd As String, ByVal OrigBrDo As String, _
            ByVal SlTxt As String, ByVal PecStaraCena As DaNe, ByVal SamoAkcProd As DaNe, ByVal PecDekl As DaNe, _
            ByVal wImeOper As String, ByVal dKojaCenaSt As KojaCena)

        ' Sub New resets every layout counter to 0 and builds the fonts. It checks SifOrgEd and
        ' KojaPromena, turns the option arguments into the codes and parameters of sp_IzvRazlCeni,
        ' and reads the result row by row. Each row adds zero, one or several entries to
        ' KojTekstEtiketa, depending on quantity, KolicRazlOdO and brEtik. The rows stop early if
        ' the calling form asks to break. PecatiOpst runs only when at least one entry was built.
        ' Every counter is zeroed here, so each new form instance starts counting from the
        ' beginning.
        iBrojac = 0
        iBrojacDosegaVkupno = 0
        iBrEtikHor = 0 'Moj Brojac
        iBrEtikVert = 0 'Moj Brojac
        iBrEtikHorFriz = 0
        iBrEtikVertFriz = 0
        iBrEtikHorK = 0
        iBrEtikVertK = 0
        iBrEtikHorDe = 0 'DENARI
        iBrEtikVertDe = 0 'DENARI
        iBrEtikHor128B = 0 'DENARI 5x4 19.02.2016
        iBrEtikVert128B = 0
        iBrEtikHorLANRAVAN = 0 'PristEtik
        iBrEtikVertLANRAVAN = 0
        iBrEtikHorLANRAVAN2 = 0 'PristEtik
        iBrEtikVertLANRAVAN2 = 0
        iBrEtikHorKor = 0 'PristEtik
        iBrEtikVertKor = 0 'PristEtik
        iBrEtikHorD = 0 '10000
        iBrEtikVertD = 0
        iBrEtikHorA = 0 'klucni maski
        iBrEtikVertA = 0 'klucni maski
        iBrEtikHorBA = 0 'kancelariski maski
        iBrEtikVertBA = 0
        iBrEtikHorB = 0
        iBrEtikVertB = 0
        iBrEtikHorS = 0
        iBrEtikVertS = 0
        iBrEtikHorG = 0
        iBrEtikVertG = 0
        ' The grid settings come from field initializers, which have already run. With BrEtikHor 3
        ' and BrEtikVert 8, bBrojacEtik is 24. The Friz and K products below follow the same rule.
        bBrojacEtik = bBrEtikHor * bBrEtikVert
        bBrojacEtikFriz = bBrEtikHorFriz * bBrEtikVertFriz
        bBrojacEtikK = bBrEtikHorK * bBrEtikVertK
        ' iOdEtikBr also starts at 0 for every new form.
        iOdEtikBr = 0

        ' The four fonts are created before the argument checks, so they exist even when the
        ' constructor returns early. fLatGol and fLatMid name Arial Narrow directly, while the
        ' other two follow the TekProm font settings.
        fKirGol = New Font(TekProm.fontTek, 16, FontStyle.Regular)
        fLatMal = New Font(TekProm.fontTekNum, 8, FontStyle.Regular)

        fLatGol = New Font("Arial Narrow", 42, FontStyle.Bold)
        fLatMid = New Font("Arial Narrow", 21, FontStyle.Bold)

        ' Stored before anything else that can fail, because the read loop calls
        ' bVoForm.SakaPrekin after each printable row.
        bVoForm = VoForma
        ' Only an empty string stops the constructor here. A value made of spaces passes this
        ' check and is sent through Konv.TxtVoInt16 as @Sifra_OE. On a stop, no query runs and
        ' PecatiOpst is never reached.
        If SifOrgEd = "" Then
            Msg.Por("VnOrgEd")
            Exit Sub
        End If
        ' The check trims the value, but the untrimmed KojaPromena is what gets sent as
        ' @Sifra_Razl.
        If KojaPromena.Trim = "" Then
            MessageBox.Show("Odberete sifra na razlika!")
            Exit Sub
        End If


        ' These options are copied to fields only after both checks pass, so later printing steps
        ' see the caller's choices instead of the field defaults.
        bKojaEtiketa = sKojaEtiketa
        bPecIme = PecIme
        bPecBarKod = PecBarKod
        bPecDekl = PecDekl
        bSpecOpis = SlTxt

        ' A blank end of range becomes the start, so ArtikalOd "100" with ArtikalDo "" queries 100
        ' to 100. If both are blank, both parameters go as DBNull. The ArtikalOd check further
        ' down does not trim, so a value made of spaces is sent as text.
        If ArtikalDo.Trim = "" Then
            ArtikalDo = ArtikalOd
        End If

        ' Da becomes "D" for @SamoAkcProd. Any other value leaves "N".
        Dim SamoBezNS As String = "N"
        If SamoAkcProd = DaNe.Da Then SamoBezNS = "D"

        ' The same brEtik value also decides, inside the read loop, whether each row yields one
        ' entry or as many entries as its quantity. It is then passed to PecatiOpst.
        iiiBrEtik = brEtik 'BROJ ETIKETI

        Dim Podred As String = "S"

        ' The mapping is Namaluvanje to "N", Zgolemuvanje to "Z", and ZgolNamal to an empty
        ' string, which is later sent as DBNull. Any other value keeps the default "Z".
        Dim ZgolNamal As String = "Z"
        If ZgNam = ZgolemNamal.Namaluvanje Then
            ZgolNamal = "N"
        ElseIf ZgNam = ZgolemNamal.Zgolemuvanje Then
            ZgolNamal = "Z"
        ElseIf ZgNam = ZgolemNamal.ZgolNamal Then
            ZgolNamal = ""
        End If

        ' Da gives "D" and Ne gives "N". Any other value keeps the default "D".
        Dim SoDDV As String = "D"
        If Danok = DaNe.Da Then
            SoDDV = "D"
        ElseIf Danok = DaNe.Ne Then
            SoDDV = "N"
        End If

        '04.10.2023
        Dim SoDDV_StaraCena As String = "N"
        If dKojaCenaSt = KojaCena.DogCena Then
            SoDDV_StaraCena = TekParam.Cena1SoDanok.ToString.Trim
        ElseIf dKojaCenaSt = KojaCena.MalCena Then
            SoDDV_StaraCena = TekParam.Cena2SoDanok.ToString.Trim
        ElseIf dKojaCenaSt = KojaCena.GotCena Then
            SoDDV_StaraCena = TekParam.Cena3SoDanok.ToString.Trim
        ElseIf dKojaCenaSt = KojaCena.SpeCena Then
            SoDDV_StaraCena = TekParam.CenaSpeSoDanok.ToString.Trim
        End If


        ' Each optional text filter below is sent as DBNull when it is empty and as its text
        ' otherwise, so the procedure never receives an empty string for those parameters.
        Dim cm As New SqlCommand
        With cm
            .Connection = cn
            .CommandType = CommandType.StoredProcedure
            .CommandText = "sp_IzvRazlCeni"
            .Parameters.Clear()

            .Parameters.Add(New SqlParameter("@Sifra_OE", Konv.TxtVoInt16(SifOrgEd)))
            ' @KoiOE is always DBNull in this call.
            .Parameters.Add(New SqlParameter("@KoiOE", DBNull.Value))

            ' A blank DatDo falls back to DatOd, so a single date queries one day.
            ' Convert.ToDateTime parses with the current culture and throws on text it cannot
            ' parse, before the query runs. With no DatOd, both dates go as DBNull, even if DatDo
            ' was given.
            If DatOd <> "" Then
                .Parameters.Add(New SqlParameter("@Datum_Od", Convert.ToDateTime(DatOd)))
                .Parameters.Add(New SqlParameter("@Datum_Do", Convert.ToDateTime(If(DatDo <> "", DatDo, DatOd))))
            Else
                .Parameters.Add(New SqlParameter("@Datum_Od", DBNull.Value))
                .Parameters.Add(New SqlParameter("@Datum_Do", DBNull.Value))
            End If
            If ArtikalOd = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Art_Od", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Art_Od", ArtikalOd))
            End If
            If ArtikalDo = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Art_Do", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Art_Do", ArtikalDo))
            End If
            If Komintent = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Kup", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Kup", Komintent))
            End If
            ' @Podred is sent as the fixed "S" set earlier.
            .Parameters.Add(New SqlParameter("@Podred", Podred))
            If Grupa = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Gr", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Gr", Grupa))
            End If
            If Podgrupa = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Podg", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Podg", Podgrupa))
            End If
            If Lokacija = "" Then
                .Parameters.Add(New SqlParameter("@Lokacija", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Lokacija", Lokacija))
            End If
            ' This parameter is always present. It is the raw KojaPromena, not the trimmed value
            ' that was checked.
            .Parameters.Add(New SqlParameter("@Sifra_Razl", KojaPromena))
            ' An empty ZgolNamal, which comes from ZgolemNamal.ZgolNamal, is sent as DBNull.
            If ZgolNamal <> "" Then
                .Parameters.Add(New SqlParameter("@ZgolNam", ZgolNamal))
            Else
                .Parameters.Add(New SqlParameter("@ZgolNam", DBNull.Value))
            End If
            .Parameters.Add(New SqlParameter("@SoDanok", SoDDV))
            ' @SoStavki is always "D".
            .Parameters.Add(New SqlParameter("@SoStavki", "D"))

            '06.07.2024
            If OrigDok = "" Then
                .Parameters.Add(New SqlParameter("@Orig_Dok", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Orig_Dok", Konv.ObjVoInt(OrigDok)))
            End If
            If OrigBrOd = "" Then
                .Parameters.Add(New SqlParameter("@Orig_Broj_Od", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Orig_Broj_Od", Konv.ObjVoInt(OrigBrOd)))
            End If
            If OrigBrDo = "" Then
                .Parameters.Add(New SqlParameter("@Orig_Broj_Do", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Orig_Broj_Do", Konv.ObjVoInt(OrigBrDo)))
            End If

            .Parameters.Add(New SqlParameter("@SamoAkcProd", SamoBezNS))

            ' IIf returns Object and evaluates both branches. Here both branches are plain values,
            ' so the parameter receives DBNull.Value or the operator name.
            .Parameters.Add(New SqlParameter("@Sifra_Oper", IIf(wImeOper = "", DBNull.Value, wImeOper)))

        End With

        Dim dtb As SqlDataReader
        ' The reader is consumed forward only, one row at a time, and closed after the loop.
        dtb = cm.ExecuteReader

        ' Starting at -1 lets the first ReDim Preserve create index 0. If no row yields an entry,
        ' the value stays -1 and the constructor ends without printing.
        Dim LineCounterTemp As Integer = -1

        ' The LMarg argument is stored for the printing step.
        bLMarg = LMarg
        'START PecEtik
        Dim Pecati As Boolean
        Dim Kol As Double

        Dim b, k As Integer

        Pecati = True
        b = 0
        k = 0

        ' For each row, Pecati starts as True and is cleared only by the zero-quantity rule below.
        While dtb.Read
            Pecati = True
            ' The sign of Kolic is dropped, so -3 and 3 both give Kol 3 and three entries when
            ' brEtik is 0.
            Kol = Math.Abs(Konv.ObjVoDec(dtb("Kolic")))
            k = Konv.ObjVoInt(Kol)
            ' A zero quantity is skipped only when KolicRazlOdO is Da. With Ne, such a row still
            ' yields nothing unless brEtik is above 0, because k is 0 and the loop from 0 to -1
            ' never runs.
            If (Kol = 0) And (KolicRazlOdO = DaNe.Da) Then
                Pecati = False
            End If

            '------------------------
            If Pecati = True Then
                ' When the caller gives a label count, each row contributes exactly one entry
                ' whatever its quantity. For example, brEtik 5 and Kolic 12 still add one entry.
                If brEtik > 0 Then
                    k = 1
                End If
                For b = 0 To k - 1


                    ' The array grows by one element per entry. Entries that come from the same
                    ' row are filled identically, so a quantity of 3 gives three equal entries.
                    LineCounterTemp = LineCounterTemp + 1
                    ReDim Preserve KojTekstEtiketa(LineCounterTemp)
                    With KojTekstEtiketa(LineCounterTemp)
                        .bSif_art = (Konv.ObjVoStr(dtb("Sifra_Art"))).Trim
                        ' TAC always uses Sifra_Art as the barcode. BIL uses Nomen and falls back
                        ' to Sifra_Art when Nomen is empty. Every other KojaFirma uses Nomen and
                        ' falls back to Sifra_Art only when SifArt_Barkod is "D", so bSif_bar can
                        ' end up empty.
                        If KojaFirma = "TAC" Then
                            .bSif_bar = .bSif_art
                        ElseIf KojaFirma = "BIL" Then
                            .bSif_bar = (Konv.ObjVoStr(dtb("Nomen"))).Trim
                            If .bSif_bar = "" Then
                                .bSif_bar = .bSif_art
                            End If
                        Else
                            .bSif_bar = (Konv.ObjVoStr(dtb("Nomen"))).Trim
                            If .bSif_bar = "" Then
                                If SifArt_Barkod = "D" Then
                                    .bSif_bar = .bSif_art

                                End If
                            End If
                        End If
                        ' The ImeArt text is uppercased and then trimmed, before any prefix is
                        ' added.
                        .bImeart = UCase(Konv.ObjVoStr(dtb("ImeArt"))).Trim
                        'za MK proizvodi 22.05.07
                        If (Prefix_MKProiz.Trim <> "" AndAlso .bSif_bar.StartsWith("531")) OrElse Prefix_MKZaSite = "D" Then
                            .bImeart = Prefix_MKProiz & .bImeart
                        End If

                        ' ImeArt2 is uppercased and trimmed in the same way, but it never gets the
                        ' prefix.
                        .bImeArt2 = UCase(Konv.ObjVoStr(dtb("ImeArt2"))).Trim
                        ' With PecCeni Ne, the entry carries 0 instead of the KrajnaCena value.
                        If PecCeni = DaNe.Da Then
                            .bCena = Konv.ObjVoDouble(dtb("KrajnaCena"))
                        Else
                            .bCena = 0
                        End If
                        ' This default comes from PocetnaCena. The DogCena branch further down
                        ' replaces it with DogCena when PecStaraCena is Da.
                        If PecStaraCena = DaNe.Da Then
                            .bStaraCena = Konv.ObjVoDouble(dtb("PocetnaCena"))
                        Else
                            .bStaraCena = 0
                        End If

                        ' Kol is reassigned here with its sign kept. The For loop evaluated its
                        ' bound once before starting, so this assignment does not change how many
                        ' entries the row yields.
                        Kol = Konv.ObjVoDouble(dtb("Kolic"))

                        .bDeklArt = (Konv.ObjVoStr(dtb("DeklArt"))).Trim
                        .bImaKomerc = Konv.ObjVoDouble(dtb("ImaKomerc"))

                        ' Alt_Ime is trimmed but, unlike ImeArt, not uppercased.
                        .bAltImeArt = (Konv.ObjVoStr(dtb("Alt_Ime"))).Trim

                        '04.10.2023
                        If PecStaraCena = DaNe.Da Then
                            If dKojaCenaSt = KojaCena.DogCena Then
                                .bStaraCena = Konv.ObjVoDouble(dtb("DogCena"))
                                If SoDDV_StaraCena = "D" Then
                                    .bStaraCenaBezDDV = Math.Round(Konv.ObjVoDouble(dtb("DogCena")) / (1 + (.bDDVProc / 100)), 2)
                                    .bStaraCenaSoDDV = Math.Round(Konv.ObjVoDouble(dtb("DogCena")), 2)
                                Else
                                    .bStaraCenaBezDDV = Math.Round(Konv.ObjVoDouble(dtb("DogCena")), 2)
                                    .bStaraCenaSoDDV = Math.Round(Konv.ObjVoDouble(dtb("DogCena")) * (1 + (.bDDVProc / 100)), 2)
                                End If
                            End If
                        End If

                    End With

                Next
                ' The break request is checked only after rows that produced entries. Exit While
                ' still reaches dtb.Close, and the entries gathered so far are printed.
                If bVoForm.SakaPrekin() = True Then
                    Exit While
                End If
            End If
        End While
        ' The reader is closed before printing, both after the last row and after a break.
        dtb.Close()

        ' PecatiOpst runs only when at least one entry exists. It receives the original brEtik
        ' argument.
        If LineCounterTemp >= 0 Then
            PecatiOpst(brEtik)

        Else
            Exit Sub
        End If


    End Sub

#End Region

End Class

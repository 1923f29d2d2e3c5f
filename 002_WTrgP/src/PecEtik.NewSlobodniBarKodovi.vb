' Configures the PecEtik form to print labels from a caller-supplied array of barcode strings.
' Fields for the various label layouts are declared here with no initializers. The constructor
' builds the fonts, stores the printer, positions and counts, and then starts printing by calling
' PecatiOpst(1). Every assignment before that call has to be in place first, because PecatiOpst
' reads this shared form state.
Imports System.Drawing.Printing
Imports WTrgP.KomponentiOpsti

Partial Public Class PecEtik
    Inherits System.Windows.Forms.Form
#Region "Deklaracii"

    ' osnovni promenlivi, za site etiketi
    Dim iSerBroj As Integer
    Dim EtikCrtaLin As String

    '    DebelaEtiketa

    '--tanka

    'friz

    '-- kompjuterska
    'clp
    '-- 128B ..(samo BarKOd)
    ''' <summary>
    ''' This field has no initializer, so it stays 0 until it is assigned.
    ''' </summary>
    Dim iSirTekst128B As Integer
    '--- clp D
    ''' <summary>
    ''' This field is not loaded here, unlike PecBarKodDek above. It stays Nothing until it is
    ''' assigned.
    ''' </summary>
    Dim PecBarKodDekl As String
    '--- LANRAVAN
    'LANRAVAN2

    '---korekcija
    ''finska
    '------ G
    '----sokriceni nazivi, bidejki ima vo rednot duri 8-9 dekl.
    Dim sokrivoDenar As String
    Dim sokrivoDin As String
    Dim sokrivoPari As String
    Dim sokrivo2 As String
    Dim sokrivo21 As String

    Dim iDeklLMargLANRAVAN2 As Integer
    Dim iDeklYMIK2 As Integer

    Dim bBrEtikHor128B2 As Integer
    Dim bBrEtikVert128B2 As Integer
    Dim bEtikHorOff128B2 As Integer
    Dim bEtikVertOff128B2 As Integer
    Dim bRectImeSir128B2 As Integer

    Dim bRectImeVis128B2 As Integer
    Dim iTopMarg128B2 As Integer
    Dim iLeftMarg128B2 As Integer
    Dim iVisBar128B2 As Single
    Dim iSirBar128B2 As Single
    Dim iSirTekst128B2 As Integer
    Dim FontImeArt128B2 As String
    Dim GFontImeArt128B2 As Single
    Dim FontImeAlt128B2 As String
    Dim GFontImeAlt128B2 As Single
    Dim FontCena128B2 As String
    Dim GFontCena128B2 As Single
    Dim iImeArt128BX2 As Integer
    Dim iImeArt128BY2 As Integer
    Dim iImeAlt128BX2 As Integer
    Dim iImeAlt128BY2 As Integer
    Dim iCena128BX2 As Integer
    Dim iCena128BY2 As Integer
    Dim iBarKod128BX2 As Integer
    Dim iBarKOd128BY2 As Integer

    Dim iBrojac128B As Integer

    '-------------- Clp
    Dim FontDekl_23_01_04_2003 As String
    Dim GFontDekl_23_01_04_2003 As Single
    Dim iDeklLMarg_23_01_04_2003 As Integer
    Dim iDeklY_23_01_04_2003 As Integer
    Dim PecDekl_23_01_04_2003 As String

    Dim FontImeArt2128B As String 'eksperiment 2128
    Dim GFontImeArt2128B As Single
    Dim FontCena2128B As String
    Dim GFontCena2128B As Single

#End Region
#Region "Konstruktor"
    Sub New(ByVal VoForma As EkranOpst, ByVal LMarg As Integer, ByVal TMarg As Integer, _
ByVal SirBar As Single, ByVal VisBar As Single, ByVal sBarKodovi() As String, _
ByVal sPrinter As String, ByVal BrEtikHor As Integer, ByVal BrEtikVert As Integer, _
ByVal EtikHorOff As Single, ByVal EtikVertOff As Single)
        MyBase.New()

        ' The fonts are created before the Nothing check, so the form has them even when no
        ' barcodes are given.
        fKirGol = New System.Drawing.Font(TekProm.fontTek, 16, FontStyle.Regular)
        fLatMal = New System.Drawing.Font(TekProm.fontTekNum, 8, FontStyle.Regular)
        fLatGol = New System.Drawing.Font("Arial Narrow", 42, FontStyle.Bold)
        fLatMid = New System.Drawing.Font("Arial Narrow", 21, FontStyle.Bold)
        ' With no barcode array, construction ends here: the label kind, printer and positions
        ' stay unset and nothing is printed.
        If sBarKodovi Is Nothing Then
            Exit Sub
        End If
        bKojaEtiketa = "slob"
        Stampac = sPrinter
        ' Margins, bar height and label offsets are multiplied by 3.936 before Konv.ObjVoInt; for
        ' example, LMarg 10 gives 39.36.
        iSlTekstX = Konv.ObjVoInt(LMarg * 3.936)
        iSlTekstY = Konv.ObjVoInt(TMarg * 3.936)
        ' Unlike the other sizes, the bar width is stored unscaled as a Single.
        iSirBar = SirBar
        iVisBar = Konv.ObjVoInt(VisBar * 3.936)
        ' The running label counters start at 0, while the requested grid size goes to the slob
        ' fields.
        iBrEtikHor = 0
        iBrEtikVert = 0
        slobBrEtikHor = BrEtikHor
        slobBrEtikVert = BrEtikVert
        iEtikHorOff = Konv.ObjVoInt(EtikHorOff * 3.936)
        iEtikVertOff = Konv.ObjVoInt(EtikVertOff * 3.936)
        BarKodovi = sBarKodovi
        ' This leaves KojTekstEtiketa with a single element, index 0, which holds Nothing.
        ReDim KojTekstEtiketa(0)
        ' Printing starts inside the constructor, so it runs before the caller gets the form back.
        PecatiOpst(1)
    End Sub
#End Region
End Class

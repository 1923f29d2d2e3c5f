''' <summary>
''' Edna stavka na dokument (Stavr): artikl, kolicina, ceni, danok, ucestvo i magacinski podatoci.
''' Isti polinja kako StavrKup, so ostanatite sto gi polnat i citaat maskite, Baza* i fiskalnite klasi.
''' </summary>
Public Structure Stavr
    ''' <summary>
    ''' Being a Structure, a Stavr is copied on assignment and when passed ByVal, so changing a
    ''' field on the copy leaves the original unchanged.
    ''' </summary>
    Public STRBr As Int32
    ''' <summary>
    ''' In a new Stavr every String field is Nothing rather than "". VB's = treats Nothing as equal
    ''' to "", but calling a method such as Trim on it throws NullReferenceException.
    ''' </summary>
    Public STVlIzl As String
    Public STSifra_Art As String
    ''' <summary>
    ''' Quantities and prices are Decimal, so values such as 0.1 are held exactly, and they start at
    ''' 0.
    ''' </summary>
    Public STKolic As Decimal
    Public STDokCena As Decimal
    Public STMagCena As Decimal
    Public STNabCena As Decimal
    Public STPOsn As Decimal
    Public STPTar As String
    Public STUces As Decimal
    Public STDanDokCena As String
    Public STDanMagCena As String
    Public STPOsnPren As Decimal
    Public STDobav As String
    Public STAlt_Kolic As Decimal
    Public STAlt_Sifra As String
    Public STTros As String
    Public STKontrSer As String
    Public STEdMera As String
    Public STSEdmera As String
    Public STImeArt As String
    Public STImeArt2 As String
    Public STImeMat As String
    Public STKod_Danok As String
    Public STCenaIznos As String
    Public STUcesKol As Decimal
    Public STUcesOsn As Decimal
    Public STUcesDod As Decimal
    Public STSMatUsl As String
    Public STNarVrska As String
    ''' <summary>
    ''' Int32 fields such as this one start at 0 until they are set.
    ''' </summary>
    Public STNarSifra_Nar As Int32
    Public STTrsCena As Decimal
    Public STNabCenaZadad As String
    Public STSifVelic As String
    Public STImeVelic As String
    Public STSifBoja As String
    Public STImeBoja As String
    Public STKaloProc As Decimal
    Public STRok As String
    Public STLokacija As String
    Public STTezina As Decimal
    Public STCrr As String
    Public STSifra_KatStatus As String
    Public STProc_Rand As Decimal
    Public STSSCC As String
    Public STBrAmbal As Int32
    Public STOE_WHM As String
    Public STKolku_Akcii As Int32
    Public STTokenKontr As String
    Public STSifra_Art_Paket As String
    Public STVnesiSSCCMatic As String
End Structure

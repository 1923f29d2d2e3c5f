' Declares the field part of a partial class derived from MaskOpst: a Windows Forms timer and a
' BazaNaracki object whose events the class can handle, many String, Boolean, Integer and Decimal
' settings, several unsized arrays, and a constant of 610.
Imports System.Drawing.Printing
Imports System.Drawing.Font

Partial Public Class MaskNar
    Inherits MaskOpst

    ''' <summary>
    ''' WithEvents lets Handles clauses anywhere in the partial class bind to this timer, and a
    ''' Windows Forms timer raises Tick on the UI thread.
    ''' </summary>
    Private WithEvents bTimer As System.Windows.Forms.Timer
    ''' <summary>
    ''' Because of WithEvents, assigning a new BazaNaracki here detaches Handles-bound handlers from
    ''' the old instance and attaches them to the new one.
    ''' </summary>
    Friend WithEvents MojNar As BazaNaracki

    Public PakuvMaska As String
    Public PakuvOpc As String
    Public TrosPakuv As String
    Private bVednasLimit As String
    Private bPrikSaldoVednas As String
    Public KutijaNar As String
    Public ZabrNeaktArt As String
    Private PrevzScanpal As String
    Public RabatOdPodgr As String
    Public NarRabatVleziFlex As String
    Public RabatOdKom As String
    Public KasaOdKom As String
    Public RokOdKom As String
    Public KomercOdKom As String
    Public CenaOdKom As String
    Public PecNaracPoLok As String
    Public NarZabrNamCena As String
    Public CeniKomintTend As String
    Public SegaCeniKomintTend As Boolean
    Public RabatPodgrTend As String
    Public ForsLokPraznaPecNar As String
    Public FixCenaNar As Integer
    Private bForsKomerc As String
    Private bForsDat As String
    Public bNarSamoDat As String
    Private bDefOe As String
    Private bDefNar As String
    Private bDefNar2 As String
    Public KontrPovNarKup As String
    Private RabatNeLokac As String
    ''' <summary>
    ''' The array stays Nothing until something assigns it, so code reading it must check for
    ''' Nothing first.
    ''' </summary>
    Public acRabatNeLokac() As String
    Public RabatOgrLokacIma As Boolean
    Private PodgSlobFix As String
    Public acPodgSlobFix() As String
    Public PodgSlobFixIma As Boolean
    Private bFixCGotovina As String
    Public PosFraGrupa As String
    Public PosFraTipNar As String
    Public SpecRabatMod As String
    Public SpecGrpCenKom As String
    Public SpecGrpCenRabat As String
    Public NarBezVredn As String
    Public CenKomRabatTend As String
    Public CenKomRabat0Spec As String
    Public NarMarza As String
    Public PrikTezStavka As String
    Private GarKrijNar As String
    Private bPredlDefNar As String

    ''' <summary>
    ''' Each name on this line takes its own As clause, so acTendCeniTipd is an unsized String array
    ''' and the other two are plain Strings.
    ''' </summary>
    Public TendCeniTipd As String, acTendCeniTipd() As String, CeniTendNeto As String
    Public MozeC0Izlez As String, MozeC0Vlez As String, KomercBrzNar As String

    Public OsnCenKom As String
    Private DozvTipNarProd As String
    Public KursVoDokr As String
    Private PredlKursTek As String
    Public AltKolicEDevCena As String
    Public SlobRabatKDrugo2 As String
    Public IzmenaTugaNar As String
    Public CenKomPodgrKojaPodel As String
    Private ProektVoDokr As String
    Private TekstGVoNar As String
    Private SifNivoZabrFK As String
    Private SifNivoZabrTipNar As String

    Public UslCeniFixMap As String, UslCeniFixIma As Boolean
    ''' <summary>
    ''' A Decimal field starts at 0 until it is assigned.
    ''' </summary>
    Public KolicRabat_Raspr_Max As Decimal
    Private PrevozDokr As String
    Private acTipNarStatus() As String
    Public acTipNarNedeliPrik() As String
    Public PustiSlobKupNar As String

    Public ZalNegPakSys As String
    Public SpecParfim As String
    Public NarSiteDodInfo As String
    Public GrpZalNar1 As String
    Public GrpZalNar2 As String
    Public FixniCeniNar As String
    Public SegaKomintLimit As Decimal
    Public SegaKomintKDrugo1 As String
    Public SegaKomintKDrugo2 As String
    Public SegaKomintSlobRabat As String
    Private bSegaVleziVoExport As Boolean
    Public SlobTekstRasiren As Boolean
    Public SlobTekstRasirenG As Boolean
    Public SlobTekstRasirenUsl As Boolean
    Public OsnCenKomBazen As String, SegaKojaCenKom As String

    Protected MatStavki As MaskNarStavki

    ''' <summary>
    ''' The Const is fixed at compile time and cannot be changed at run time.
    ''' </summary>
    Private Const VisinaForma As Integer = 610

    ''' <summary>
    ''' DokNarVrski is a type nested inside BazaTenokSmDokNarVrski, and this array stays Nothing
    ''' until it is assigned.
    ''' </summary>
    Private acDNVrski() As BazaTenokSmDokNarVrski.DokNarVrski

    Private bBeseMagSoDanok As Boolean, bBeseDokSoDanok As Boolean, bBeseUces As Decimal
    Private bBeseSifraKup As String
    Private bBeseSifraObj As String

    Public SegaKomintSifraTip As String
    Public SegaKomintUcesKol As Decimal

    Public RabatCenovEAkc As String
    Private bOdnadvorSifOe As String
    Private bOdnadvorSifDok As String
    Private bOdnadvorBrDok As String
    Private bPovikanOdForm As Form

    ''' <summary>
    ''' These three public arrays are separate fields, and each starts as Nothing on its own.
    ''' </summary>
    Public bacSpecNar1() As StaNaracki
    Public bacSpecNar2() As StaNaracki
    Public bacSpecNar3() As StaNaracki

    Public bKolkuPecOeDok As Integer

    Public DozvNarDok() As String

    ''' <summary>
    ''' Protected lets derived classes read and set this flag, which starts False.
    ''' </summary>
    Protected ProcitavFiksniSega As Boolean

    ''' <summary>
    ''' IContainer is the type Windows Forms designer code uses to track components for disposal,
    ''' and this field starts as Nothing.
    ''' </summary>
    Private components As System.ComponentModel.IContainer

End Class

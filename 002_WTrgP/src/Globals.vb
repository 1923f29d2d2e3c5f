' Declares the value structures and enums shared across the application: document, order and
' composition line items, price and terms rows, tariff and offset totals, route, key and plan
' rows, plus enums that select sort order, screen kind, document template, partner type and filter
' state. There are no methods or shared state here, only types whose fields other code fills and
' reads. The structures are value types, so assigning one copies its fields. Every enum numbers
' its members from zero in declaration order, except where PodigniOpcii names one member
' explicitly.
Imports ADODB
Imports System.Drawing.Drawing2D

#Region "Struktura Koi negativni stavki se popolnuvaat zavisno od tip dokument"
''' <summary>
''' Each flag defaults to False, so a freshly declared VlezIzlezKoi selects none of the five cases
''' until code sets the ones it needs.
''' </summary>
Public Structure VlezIzlezKoi
    Public SiteDali As Boolean
    Public VlezDali As Boolean
    Public IzlezDali As Boolean
    Public VlezPrenDali As Boolean
    Public IzlezPrenDali As Boolean
End Structure
#End Region

#Region "Struktura za stavki od sostav"
''' <summary>
''' In a Structure, Dim declares public fields, so every member here is as accessible as the Public
''' fields of the other structures.
''' </summary>
Public Structure Sostav
    Dim Sifra_Sur As String
    Dim ImeSur As String
    Dim Kolicina As Decimal
    Dim Cena As Decimal
    Dim VodeckiArtikl As String
    Dim KolicZbir As String
    Dim EdMeraSur As String
    Dim Sifra_Formula As String
End Structure
#End Region

#Region " Ovie enum-i se zosto treba so globalen domen, za da valaat vo celata aplikcija."
' Ova ke ja kontroluva formata na prikazi zavisno od opcijata
Public Enum TipoviEkrani
    ''' <summary>
    ''' Maska has value 0, so an enum variable or field of this type that is never assigned behaves
    ''' as Maska.
    ''' </summary>
    Maska
    Podg
    Obr
    Norrelor
End Enum
' Ovie se zosto kod komercijalistite raboti na posebeno
Public Enum PodreduvanjeKomerc
    ''' <summary>
    ''' PoSifra is 0 and is therefore the sort order an unassigned PodreduvanjeKomerc field falls
    ''' back to.
    ''' </summary>
    PoSifra
    PoIme
    PoBrIzlezi
    PoKolic
    PoVrednost
    PoZaliha
    PoBrKomint
    PoBrand
    PoTezina
    PoBTezina
End Enum
' ovie se zosto kod ZgolemNamal dali vnesuvas cena, namaluvanje ili zgolemuvanje
Public Enum ZgolemNamal
    ''' <summary>
    ''' Zgolemuvanje is 0, ZgolNamal is 2, and an unset field reads as Zgolemuvanje.
    ''' </summary>
    Zgolemuvanje
    Namaluvanje
    ZgolNamal
End Enum

''' <summary>
''' Site, Kupuvac and Dobavuvac have values 0 to 2 here and in SpecTipKomint, so converting between
''' the two types through their integer values keeps those three meanings.
''' </summary>
Public Enum TipKomintent
    Site
    Kupuvac
    Dobavuvac
End Enum
''' <summary>
''' Prenosnica (3) and InterenDokument (4) have no member with the same value in TipKomintent, so
''' converting them to that type yields values TipKomintent does not name.
''' </summary>
Public Enum SpecTipKomint
    Site
    Kupuvac
    Dobavuvac
    Prenosnica
    InterenDokument
End Enum
''' <summary>
''' Tezina is 0 and Litri is 9, and an unset PrikaziSto reads as Tezina.
''' </summary>
Public Enum PrikaziSto
    Tezina
    Paketi
    Vrednost
    Kolicina
    BTezina
    NTezina
    KomPakuv
    TranspPakuv
    SSU
    Litri
End Enum
Public Enum PodreduvanjeArtikli
    PoSifra
    PoIme
    PoGrupa
    PoPodgrupa
    PoBrend
    PoProizvoditel
End Enum
''' <summary>
''' Values run from Faktura = 0 upward with no gaps, for example Nisto is 29 and DokPelveLin is 37.
''' Inserting a member anywhere but the end shifts every later value, so any code that keeps these
''' as integers would then read different templates.
''' </summary>
Public Enum TipObrazec
    Faktura
    Kalkulacija
    PLT
    PList
    IspratnicaSoVrednost
    IspratnicaBezVrednost
    Priemnica
    PriemnicaKolic
    Trebuvanje
    DvaDok
    Odobrenie
    PakingLista
    Izjava
    QualCertif
    ConfirmStatement
    TranspNal_Izlez
    TranspNal_Vlez
    Fiskalna
    Naracka
    NarackaKratka
    Ponuda
    PonudaCena
    PonudaKolic
    Deklaracija
    Dogovor
    Opomena
    IspratnicaPoNabavni
    TrebuvanjeKolic
    KalkKakoFakt
    Nisto
    NarackaWMS
    Specifikacija
    AneksPonuda
    AneksDogovor
    GradeznaKniga
    Situacija
    NarackaDokMagC
    NarackaDokDokC
    DokPelveLin
End Enum
Public Enum Sostojba
    Site
    Realizirani
    Nerealizirani
    Pozitivni
    Negativni
    RazlOdNula
    CelosnoNerealizirani
    Isporacani
    NeIsporacani
End Enum
Public Enum RastiOpagja
    Rastecki
    Opagjacki
End Enum
Public Enum PlatNeplat
    Site
    Plateni
    Neplateni
    Delumno
End Enum
''' <summary>
''' Nema is 0, so an unassigned Podreduvanje means no ordering, and PoBroj is 19.
''' </summary>
Public Enum Podreduvanje
    Nema
    PoSifra
    PoIme
    PoGrupa
    PoPodgr
    PoLokacija
    PoKomintent
    PoDatum
    PoGrad
    PoRegion
    PoKasa
    PoKonto
    PoDatNal
    PoDatDok
    PoPatnik
    PoPrevoznik
    PoSpremac
    PoBrFra
    PoBrFraGrp
    PoBroj
End Enum
Public Enum Podvleci
    PodvlKrajna
    PodvlOsnovna
    PodvlSoRabat
End Enum
''' <summary>
''' PostoiNepostoi is 0, Postoecki is 1 and Nepostoecki is 2. Every later member is set equal to
''' Postoecki rather than numbered in sequence.
''' </summary>
Public Enum PodigniOpcii
    PostoiNepostoi
    Postoecki
    Nepostoecki
    ' Drugi iminja so koi povicite baraat postoecki zapis (po sifra); vazat kako Postoecki.
    PoSifra = Postoecki
    ''' <summary>
    ''' These aliases share the value 1 with Postoecki. A Select Case or equality test cannot tell
    ''' them apart, and turning the value back into a name yields only one of the names that share
    ''' it.
    ''' </summary>
    poIsto = Postoecki
    Prv = Postoecki
    Site = Postoecki
    siObjekt = Postoecki
    SoStavki = Postoecki
    OVEcn = Postoecki
    Zemi_Nalogoprimac = Postoecki
End Enum
''' <summary>
''' Nema is 0, so an unset WHMVarijanti selects no variant.
''' </summary>
Public Enum WHMVarijanti
    Nema
    Nestle
    Telnevex
End Enum
''' <summary>
''' Vid na MaskRabPoOperReal: planirana rabota po operacii ili izvrsena (realizirana).
''' </summary>
Public Enum AktMaskRabPoOperReal
    ''' <summary>
    ''' Planiran is 0 and is the value an unassigned field of this type holds.
    ''' </summary>
    Planiran
    Real
End Enum
''' <summary>
''' Site (2) and Invest (3) come after the two directions. Code that treats the value as a plain
''' in-or-out choice must handle these two separately.
''' </summary>
Public Enum VlezIzlez
    Vlez
    Izlez
    Site
    Invest
End Enum
Public Enum TipPodNaracka
    Dopolna
    Podelba
    Povratnica
    Neznam
End Enum
Public Enum WHM_AvtPodelNar
    Lokacija
    ZalihaPickingZona
    Drugo1
    Drugo2
    Drugo3
    Drugo4
    Drugo5
    Drugo6
    Drugo7
    RealiziranaKolicina
End Enum
''' <summary>
''' Members are listed in ascending release order from Net1_0 = 0 to Net4_0 = 14, so numeric
''' comparisons between them follow that order.
''' </summary>
Public Enum NetFramework
    Net1_0
    Net1_0_SP1
    Net1_0_SP2
    Net1_0_SP3
    Net1_1
    Net1_1_SP1
    Net2_0
    Net2_0_SP1
    Net2_0_SP2
    Net3_0
    Net3_0_SP1
    Net3_0_SP2
    Net3_5
    Net3_5_SP1
    Net4_0
    ''' <summary>
    ''' Nepoznat is 15, the largest value, so a greater-than-or-equal test against any listed
    ''' version also passes for an unknown framework.
    ''' </summary>
    Nepoznat
End Enum
''' <summary>
''' Nema is 0, so an unassigned PosebniMaskiMozni means no special screen variant.
''' </summary>
Public Enum PosebniMaskiMozni
    Nema
    Nestle
    HartijaKo
    Fiori
    MZT
    LANRAVAN
    Pellaria
    MiA
    Weld
    IMPULS
    OTKUP
    LotSoRok
    Talija
    GS1Plus
    GS1_128
    BoiGolemini
    Telnevex
    Selviria
    IXVORO
    CalsaRio
    Welrefen
    WelbeVio
End Enum
#End Region

#Region " Ovie se strukturi zarad renptozaedno menuvanje, gledj dato tekovnoTrans.Formulata vo podloga."
'grid30
Public Structure StavkiUslKomerc
    Public Tip_Sif_Art As String
    Public SifArtGen As String
    Public ImeArtGen As String
    ''' <summary>
    ''' A DateTime field left unset holds DateTime.MinValue, which is earlier than any real date it
    ''' might be compared with.
    ''' </summary>
    Public DatDo As DateTime
    Public Marza As Decimal
    Public Rok_Dosp As Int32
    Public Uces As Decimal
    Public DodUces As Decimal
    Public Cena As Decimal
    Public MalCena As Decimal
    Public DanCena As String
    Public DanMalCena As String
    Public Cepnat As String
    Public Postoecki As String
End Structure
'grid54
Public Structure StavkiFakt
    Public Opis As String
    Public Iznos As Decimal
    Public Sifra As String
End Structure
Public Structure StavkiDvaDok
    Public SifArt As String
    Public ImeArt As String
    Public EdMera As String
    Public Kolic As Decimal
    Public Kolic2 As Decimal
    Public DokCena As Decimal
End Structure
Public Structure StavkiCeni
    Public Sifra As String
    Public Ime As String
    Public Iznos As Decimal
    Public Fleg As String
    Public Ispraten As String
    Public StarIzn As Decimal
    ''' <summary>
    ''' This is the only array field in the structure. Copying a StavkiCeni copies the reference, so
    ''' both copies share one array, and the field is Nothing until code assigns it.
    ''' </summary>
    Public Sifra_OE() As String
    Public CenaR As Decimal
    Public Proc_Marza As Decimal
    Public Zaliha As Decimal
    Public Zaokr_ZC As String
    Public POsn As Decimal
    Public DanCeni As String
    Public Uces2 As Decimal
    Public NovaNabCena As Decimal
End Structure
#End Region

#Region "Stavki na naracki"
''' <summary>
''' StaNaracSkr holds the first eleven fields of StaNaracki, with the same names and types in the
''' same order, but lacks STPOsnPren and everything after STCenaIznos.
''' </summary>
Public Structure StaNaracSkr
    Public STRBr As Int32
    Public STSifra_Art As String
    Public STKolic As Decimal
    Public STDokCena As Decimal
    Public STMagCena As Decimal
    Public STPOsn As Decimal
    Public STPTar As String
    Public STUces As Decimal
    Public STDanDokCena As String
    Public STDanMagCena As String
    Public STCenaIznos As String
End Structure
Public Structure StaNaracki
    Public STRBr As Int32
    Public STSifra_Art As String
    Public STKolic As Decimal
    Public STDokCena As Decimal
    Public STMagCena As Decimal
    Public STPOsn As Decimal
    Public STPOsnPren As Decimal
    Public STPTar As String
    Public STUces As Decimal
    Public STDanDokCena As String
    Public STDanMagCena As String
    Public STCenaIznos As String
    Public STImeMat As String
    Public STEdMera As String
    Public STNarIdOdNar As Int32
    Public STLokacija As String
    Public STKutijaBr As String
    Public STCarProc As Decimal
    Public STDrugiTros As Decimal
    Public STSrednaNabC As Decimal
    Public STTekProdC As Decimal
    Public STPrifPredlog As String
    Public STTekNabC As Decimal
    Public STDokNabC As Decimal
    Public STKatDogCena As Decimal
    Public STPaketi As Decimal
    Public STKontrSer As String
    ''' <summary>
    ''' StStaNarID is an Int32 and defaults to 0 when the structure is created without setting it.
    ''' </summary>
    Public StStaNarID As Int32
    'Ova se dodadeni
    Public StRealiziran As String
    Public StRealKolic As Decimal
    Public STUcesOsn As Decimal
    Public STUcesKol As Decimal
    Public STUcesDod As Decimal
    Public STAlt_Kolic As Decimal
    Public STKolic_BO As Decimal
    Public STRealFlag_KBO As String
    Public STKolicOdZal As Decimal
    Public STTekKolic As Decimal
    Public STTekProsC As Decimal
    Public STPoDokNabC As Decimal
    Public STImeArt As String
    Public STSEdmera As String
    Public STMarzaGol As Decimal
    Public STMarzaMal As Decimal
    Public STTempNabc As Decimal
    Public STTempKolic As Decimal
    Public STSMatUsl As String  'A, M za Artiokli, U za Uslugi
    Public STTezina As Decimal
    Public STCrr As String
    Public STSifBoja As String
    Public STImeBoja As String
    Public STSifVelic As String
    Public StImeVelic As String
    Public STSifra_KatStatus As String
    Public STNarLokac As String
    Public STBrojDokOpc As Int32
    Public STOzn_Dekl As String
    Public SVoIzjava As String
    Public STEdmSto As String   'Edmera za Stoka od lokalna celularna boja za podreduvanje
    Public STBarKod As String
    Public STNekojPodat As String
    Public STKolicDispo As Decimal
    Public STNedela1 As Decimal
    Public STNedela2 As Decimal
    Public STNedela3 As Decimal
    Public STNedela4 As Decimal
End Structure
Public Structure Sekcii
    Public SolsalixID As String
    Public SolsalixIme As String
    Public SolsalixBarkod As String
End Structure
Public Structure SiteCeni
    Public ImeCena As String
    Public ImePole As String
    Public DaliDanok As String
End Structure
Public Structure StaFinOdobr
    Public AnID_Odob As Integer
    Public AnID_Fak As Integer
    Public POsn As Decimal
    Public Proc_Odobr As Decimal
    Public Iznos_Fak As Decimal
    Public Sifra_OEF As String
    Public Sifra_DokF As String
    Public RokF As Integer
    Public Broj_DokF As String
    ''' <summary>
    ''' A Date field that is never set reads as 1 January of year 1 at midnight, so it does not come
    ''' out as an empty value.
    ''' </summary>
    Public Datum_DokF As Date
    Public Platen_IznF As Decimal
    Public AnID_Upl As Integer
End Structure
#End Region

#Region " Ovie se strukturi za filterot kako da ja napravis podmrezata na ekranot"
Public Structure StaPoTarifi
    Public iRBr As Int32
    Public sTarifa As String
    Public dPosn As Decimal
    Public dNeto As Decimal
    Public dPrethDDV As Decimal
    Public dVkDDV As Decimal
    Public dBruto As Decimal
    Public dNetoRazl As Decimal
    Public dNetoZad As Decimal
End Structure
Public Structure StaKomp
    Public StSifra_Oe As String
    Public StSifra_dok As String
    Public StBroj_dok As String
    Public StBrojdok As String
    Public StDatum_dok As Date
    Public StDolzi As Decimal
    Public StPobaruva As Decimal
    Public StOrigDolzi As Decimal
    Public StOrigPobaruva As Decimal
End Structure
Public Structure StavrKup
    Public STRBr As Int32
    Public STVlIzl As String
    Public STSifra_Art As String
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
    Public STCena1 As Decimal
    Public STSifra_Kup As String
    Public STSifra_Obj As Int32
    Public STSifra_Pat As String
End Structure
Public Structure RutiPlan
    Public Rbr As String
    Public Sifra_Kup As String
    Public ImeKup As String
    Public Sifra_Obj As String
    Public ImeObj As String
    Public Adresa As String
End Structure
Public Structure RutiPlanDob
    Public Sifra_OE As String
    Public ImeOrg As String
    Public DenOdNedela As String
    ''' <summary>
    ''' Only the time of day may matter here, but DateTime still carries a date part, and
    ''' comparisons include it.
    ''' </summary>
    Public Cas_Od As DateTime
    Public Cas_Do As DateTime
    Public DenZaNaracka As String
End Structure
#End Region

#Region " Ovie strukturi se za plan naracki Site godisni strukturi."
''' <summary>
''' Three Int32 fields combine into one document identifier. PolinjaZaKluc repeats the same three
''' and adds Sifra_Prim and ImaDodatna.
''' </summary>
Public Structure OeDokBroj
    Public Sifra_OE As Int32
    Public Sifra_Dok As Int32
    Public Broj_dok As Int32
End Structure
Public Structure PolinjaZaKluc
    Public Sifra_OE As Int32
    Public Sifra_Dok As Int32
    Public Broj_dok As Int32
    Public Sifra_Prim As Int32
    Public ImaDodatna As String
End Structure
Public Structure PrivFiltOper
    Public NIme_User As String
    Public TipPrivil As String
    Public PodTipPrivil As String
    Public ImePrivil As String
    Public OpcMeni As String
    Public PrivilSodrz As String
End Structure
Public Structure ZaglPopis
    Public Sifra_OE As Int32
    Public Datum As Date
End Structure
#End Region

#Region " Ovie strukturi se za analiticki planovi, poareto analizi, i analizi vlez-izlez."
Public Structure PlanBudzet
    Public Sifra_Div As String
    Public ImeDiv As String
    ''' <summary>
    ''' Holds twelve Decimal fields, one per month from Jan to Dek, each 0 until set.
    ''' </summary>
    Public Jan As Decimal
    Public Feb As Decimal
    Public Mart As Decimal
    Public Apr As Decimal
    Public Maj As Decimal
    Public Jun As Decimal
    Public Jul As Decimal
    Public Avg As Decimal
    Public Sep As Decimal
    Public Okt As Decimal
    Public Noe As Decimal
    Public Dek As Decimal
End Structure
Public Structure PlanPer
    Public Sifra_Art As String
    Public ImeArt As String
    ''' <summary>
    ''' Holds ten Decimal day columns, Den1 to Den10. Each starts at 0, so a day with no data cannot
    ''' be told apart from an explicit zero.
    ''' </summary>
    Public Den1 As Decimal
    Public Den2 As Decimal
    Public Den3 As Decimal
    Public Den4 As Decimal
    Public Den5 As Decimal
    Public Den6 As Decimal
    Public Den7 As Decimal
    Public Den8 As Decimal
    Public Den9 As Decimal
    Public Den10 As Decimal
End Structure
Public Structure RelacIsporStav
    Public Rbr As Int32
    Public Sifra_Grad As String
    Public Ime_Grad As String
    Public Prior_Poseta As Int32
End Structure
#End Region

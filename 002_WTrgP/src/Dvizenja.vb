''' <summary>
''' Shared type declarations only, with no methods: enumerations for option choices, and structures
''' that carry record fields between parts of the program. Each Enum member takes an implicit
''' Integer value from 0 in declaration order, so a variable of an enum type that is never set holds
''' the first member listed. Each Structure is a value type, so assigning one or passing it ByVal
''' copies every field. Changing a field on an element read through a List indexer or a property
''' needs the changed copy written back. Unset fields start as Nothing for String and arrays, 0 for
''' numbers, and Date.MinValue for Date.
''' </summary>
Public Enum DaNe
    Da
    Ne
    Nisto
End Enum

''' <summary>
''' Members run from PoArtkl = 0 to PoGradovi = 17, with PoNisto at 9 rather than at either end, so
''' an unset variable of this type reads as PoArtkl, not PoNisto. Inserting a member anywhere shifts
''' the number of every later one, which changes the meaning of any value kept or compared as an
''' Integer.
''' </summary>
Public Enum GrupirajPo
    PoArtkl
    PoImeArtikl
    PoDokument
    PoDatum
    PoKonto
    PoTarifa
    PoKomint
    PoKasa
    PoBrand
    PoNisto
    PoGrupa
    PoPodgrupa
    PoLokacija
    PoDivizii
    PoZBrend
    PoKomintStavr
    PoCarinskiBroj
    PoGradovi
End Enum

''' <summary>
''' Site is 2; an unset MaterUsl reads as Materijali.
''' </summary>
Public Enum MaterUsl
    Materijali
    Uslugi
    Site
End Enum

''' <summary>
''' Eleven members numbered 0 to 10, Osnovna to Kataloska; an unset KojaCena is Osnovna, and the
''' same rule about inserting members applies as for GrupirajPo.
''' </summary>
Public Enum KojaCena
    Osnovna
    SoRabat
    Krajna
    DeviznaNPS
    DogCena
    MalCena
    GotCena
    SpeCena
    NNabCena
    NabCena
    Kataloska
End Enum

Public Enum KomintObjekt
    Komintent
    Objekt
End Enum

Public Enum KupuvacDobavuvac
    Kupuvac
    Dobavuvac
    IKupIDob
End Enum

''' <summary>
''' The digits in the member names are not their values: PP10 is 0, PP30 is 1, PP40 is 2 and PP50 is
''' 3, so converting a member to Integer never yields 10, 30, 40 or 50.
''' </summary>
Public Enum KojVirman
    PP10
    PP30
    PP40
    PP50
End Enum

''' <summary>
''' Kolicina, Cena and Rabat are Decimal, so arithmetic on them stays in base ten without binary
''' rounding; the code and name fields are independent strings and nothing here ties a code to its
''' name.
''' </summary>
Public Structure AkciiPromoStavki
    Public OznAkcija As String
    Public Sifra_Art_Osn As String
    Public ImeArtOsn As String
    Public Sifra_Art_Pak As String
    Public ImeArtPak As String
    Public Kolicina As Decimal
    Public Cena As Decimal
    Public Rabat As Decimal
End Structure

''' <summary>
''' Apart from Datum_Od every field is a String, so whatever codes they hold are compared as text
''' and an unset one is Nothing.
''' </summary>
Public Structure DefUslKomerc
    Public VlIzl As String              'v-vlez, i-Izlez
    Public Tip_Sif_Kup As String
    Public Sif_Kup_Gen As String
    Public Tip_Sif_Art As String
    Public Sif_Art_Gen As String
    Public VnesiCena As String
    Public VnesiMalCena As String
    Public VnesiMarza As String
    Public VnesiUces As String
    Public VnesiRok As String
    Public VnesiDodUces As String
    Public PovekeRokovi As String
    Public Periodicen As String
    Public Datum_Od As Date
End Structure

''' <summary>
''' Danok1 and Danok2 are two separate Decimal fields, each zero until set; nothing here combines
''' them.
''' </summary>
Public Structure CarNaim
    Public CarBroj As String
    Public Ime As String
    Public Danok1 As Decimal
    Public Danok2 As Decimal
End Structure

Public Structure CenVidVozila
    Public KM As Decimal
    Public Cena As Decimal
End Structure

Public Structure GoImaVoCen
    Public Sifra_TipC As String
    Public TipCen As String
    Public Sifra_Art As String
    Public Datum_Od As Date
    Public Datum_Do As Date
    Public Cena As Decimal
    Public Sifra_Oe As String
End Structure

''' <summary>
''' Four Decimal rates per currency and date; nothing here requires Sreden to lie between Kupoven
''' and Prodazen, so any such check has to be made where the values are filled.
''' </summary>
Public Structure KursnaLista
    Public Datum As Date
    Public KojaVal As String
    Public ImeVal As String
    Public Kupoven As Decimal
    Public Prodazen As Decimal
    Public Sreden As Decimal
    Public Pazaren As Decimal
End Structure


''' <summary>
''' Visual Basic identifiers ignore case, so the mixed St and ST prefixes are only cosmetic: a new
''' field that differs from an existing one only by case, such as STKolic beside StKolic, will not
''' compile. StCenaIznos and SDaliVoIzjava are Strings while the amounts around them are Decimal.
''' </summary>
Public Structure DevFraStavki
    Public StSifra_Art As String        'Sifra_Art
    Public StKolic As Decimal           'Kolicina
    Public StDevCena As Decimal         'Dev_Cena
    Public StUces As Decimal            'Ucesce
    Public StCenaIznos As String        'So_PresMarza
    Public StPTar As String             'Sifra_Tar
    Public StPOsn As Decimal            'P_Osn
    Public StDenCena As Decimal         'Den_Cena
    Public STImeMat As String
    Public STKontrSer As String         'KontrSer
    Public StMagCena As Decimal         'MagCena
    Public StPaleti As Decimal
    Public STKolicOdZal As Decimal
    Public STSifBoja As String
    Public STimeBoja As String
    Public STSifVelic As String
    Public StImeVelic As String
    Public StLokacija As String
    Public SDaliVoIzjava As String      'DaliVoIzjava
    Public STEdmSto As String
    Public STUcesOsn As Decimal         'Ucesce_Osn
    Public STUcesKol As Decimal         'Ucesce_Kol
    Public STUcesDod As Decimal         'Ucesce_Dod
    Public StImeArt As String
    Public StEdMera As String
    Public StTezina As Decimal
    Public StAltKolic As Decimal        'Alt_Kolic
    Public StDobav As String
    Public StImeDobav As String
    Public StOzn_Dekl As String         'Ozn_Dekl
End Structure

''' <summary>
''' Shares several field names and types with DevFraStavki, but the two are distinct types, so a
''' value moves between them only by copying fields one by one.
''' </summary>
Public Structure DevKonsStavki
    Public StSifra_Art As String
    Public StKolic As Decimal
    Public StDevCena As Decimal
    Public StDenCena As Decimal
    Public StCenaIznos As String
    Public StPTar As String
    Public StPOsn As Decimal
    Public StCenaPak As Decimal
    Public StNeto As Decimal
    Public StBruto As Decimal
    Public StPakuv As Decimal
    Public StSifDokVlez As String
    Public StBrojKonsVlez As String
    Public StKontrSer As String         'KontrSer
    Public StUces As Decimal            'Ucesce
    Public StImeArt As String
    Public StEdMera As String
End Structure

''' <summary>
''' The widest line type here; as a Structure, every assignment or ByVal pass copies all of its
''' fields, so arrays of it cost more to copy than arrays of references would.
''' </summary>
Public Structure DevStavki
    Public StSifra_Art As String        'Sifra_Art
    Public StKolic As Decimal           'Kolicina
    Public StDevCena As Decimal         'Dev_Cena
    Public StUces As Decimal            'Ucesce
    Public StCenaIznos As String        'So_PresMarza
    Public StPTar As String             'Sifra_Tar
    Public StPOsn As Decimal            'P_Osn
    Public StPosnPren As Decimal
    Public StCarBroj As String          'Individ_CarinskiBroj
    Public StCarProc As Decimal         'CarinskaProc
    Public StTrPredCar As Decimal       'Troskovi_Pred_Carina
    Public StTrPoCar As Decimal         'Troskovi_Po_Carina
    Public StProdCena As Decimal        'Prodazna_Cena
    Public StDanProdCena As String      'So_Ili_Bez_PDV
    Public StNabCena As Decimal         'Nabavna_Cena
    Public StEdPlatDan As Decimal       'Edinecen_PlatenDanok
    Public StEdTrosok As Decimal
    Public StPrelev As Decimal
    Public StKaloProc As Decimal        'KaloProc
    Public StCarina As Decimal          'Carina
    Public StDrugiTros As Decimal
    Public StEdPrelevman As Decimal
    Public StEdSpedicija As Decimal
    Public StEdBankProviz As Decimal
    Public StEdKalo As Decimal
    Public StFaktKolic As Decimal       'Kolicina na faktura
    Public StKontrSer As String         'KontrSer
    Public STAlt_Kolic As Decimal       'Alt_Kolic
    Public STSpecCena As Decimal        'Spec_Cena
    Public STUcesOsn As Decimal         'Ucesce_Osn
    Public STUcesKol As Decimal         'Ucesce_Kol
    Public STUcesDod As Decimal         'Ucesce_Dod
    Public StImeArt As String
    Public StEdMera As String
    ''' <summary>
    ''' Separate from StTrPredCar above; nothing in this type keeps the two in step.
    ''' </summary>
    Public StTrosPredCar As Decimal
    Public StTezina As Decimal
    Public STSifBoja As String
    Public STimeBoja As String
    Public STSifVelic As String
    Public StImeVelic As String
    Public StLokacija As String
End Structure

Public Structure Lokacii                'Karakteristiki za lokacija
    Public LokacID As String
    Public LokacIme As String
    Public SolsalixId As String
    Public LokacBarKod As String
End Structure

''' <summary>
''' All six fields are text, including the parameter value and the name of its type, so nothing here
''' converts VrednParam according to TipParam.
''' </summary>
Public Structure DodParamIzv
    Public XML As String
    Public Procedura As String
    Public Param As String
    Public VrednParam As String
    Public TipParam As String
    Public Naslov As String
End Structure

''' <summary>
''' Align takes HorizontalAlignment, whose zero member is Left, so an unset column aligns left;
''' Sirina and SirinaOrig are independent Integers that both start at 0.
''' </summary>
Public Structure KoloniOdGridot
    Public KolonaID As String
    Public ImeKolona As String
    Public Sirina As Integer
    Public Align As HorizontalAlignment
    Public TipNaKolona As String
    Public ImeFont As String
    Public FormatStr As String
    Public Boja As String
    Public SirinaOrig As Integer
End Structure

''' <summary>
''' Thirty members, Detalen = 0 to PoPodelba7 = 29; the PoPodelba members are consecutive, so
''' PoPodelbaN equals 22 + N, for example PoPodelba3 = 25.
''' </summary>
Public Enum KakovReport
    Detalen
    PoDen
    PoMesec
    PoKomintent
    PoGrad
    PoRegion
    PoDenIPoKomintent
    PoArtikl
    Zbiren
    ZbirPoDatum
    ZbirPoNalozi
    Standarden
    Skraten
    DinamickiGrupiran
    Dinamicki
    PoDokument
    Kontrolen
    PoNalog
    Devizen
    PoFakturi
    PoUplati
    PoOrgEd
    PoArtArt
    PoPodelba1
    PoPodelba2
    PoPodelba3
    PoPodelba4
    PoPodelba5
    PoPodelba6
    PoPodelba7
End Enum

''' <summary>
''' Site is 0, so an unset KojaZaliha holds Site; the other four members are 1 to 4.
''' </summary>
Public Enum KojaZaliha
    Site
    Pozitivni
    Negativni
    NeNula
    Nula
End Enum

''' <summary>
''' BrojDokOpc is the only Integer and starts at 0; fields such as RokKontrDali and So_GAmb are
''' Strings and compare as text.
''' </summary>
Public Structure LPopis
    Public Sifra_Art As String      'Sifra_Art
    Public Kolicina As Decimal      'Kolicina
    Public ImeArt As String         'ImeArt
    Public KolZaliha As Decimal    'KolZaliha
    Public Cena As Decimal          'Cena
    Public DanCena As String       'DanCena
    Public Posn As Decimal          'Posn
    Public Sifra_Tar As String
    Public EdMera As String
    Public KontrSer As String       'KontrSer kontrola ili serija
    Public RokKontrDali As String
    Public Sifra_Boja As String     'Sifra_Boja
    Public ImeBoja As String        'ImeBoja
    Public Sifra_Velic As String    'Sifra_Velic
    Public ImeVel As String
    Public BrojDokOpc As Integer    'BrojDokOpc
    Public Sifra_Amb As String      'Sifra_Amb
    Public ImeAmb As String
    Public Sifra_GAmb As String     'Sifra_GAmb
    Public So_GAmb As String       'So_GAmb
End Structure

''' <summary>
''' Nothing here requires Iznos_Od to be at most Iznos_Do, or relates Izn_Marza to Preth_Marza.
''' </summary>
Public Structure LstPartic
    Public Iznos_Od As Decimal
    Public Iznos_Do As Decimal
    Public Izn_Partic As Decimal
    Public Izn_Marza As Decimal
    Public Preth_Marza As Decimal
End Structure

Public Structure GSostav
    Public Sifra_Sur As String
    Public ImeSur As String             'ImeSur
    Public EdMera As String             'EdMera
    Public Reden As Integer             'Rbr
    Public Kolicina As Decimal
End Structure

Public Structure ArtKolic
    Public Sifra_Art As String
    Public Kolic As Decimal
End Structure

''' <summary>
''' Sifra_Nal and Broj_Nal are Integer here but String in Nalozi, so moving a value between the two
''' types needs an explicit conversion, which throws on non-numeric text.
''' </summary>
Public Structure FinZatv
    Public AnID As Integer
    Public Sifra_OE As String
    Public Sifra_Dok As String
    Public Broj_Dok As String
    Public Datum As Date
    Public EkstBrDok As String
    Public Rok As Integer
    ''' <summary>
    ''' NezatvIzn, IznZaZatv and IznDok are independent Decimals; no rule here keeps IznZaZatv
    ''' within NezatvIzn.
    ''' </summary>
    Public NezatvIzn As Decimal
    Public IznZaZatv As Decimal
    Public IznDok As Decimal
    Public Sifra_Nal As Integer
    Public Broj_Nal As Integer
    Public Sifra_Div As String
    Public Sifra_Pat As String
    Public Kurs As Decimal
End Structure

Public Enum Kombin
    NasAND
    NasOR
End Enum

Public Enum KojaPromena
    Prom902
    Prom903
    Prom904
End Enum

''' <summary>
''' GFinZatv is an array, which is a reference type: copying a GStavUI copies only the array
''' reference, so both copies share and change the same FinZatv elements until one is given a new
''' array. It is Nothing until allocated, so reading its length needs a Nothing check first.
''' </summary>
Public Structure GStavUI
    Public sGStID As Integer
    Public sDatum_Dok As Date
    Public sSifra_OE As String
    Public sImeOE As String
    Public sFDrugo1 As String
    Public sFDrugo2 As String
    Public sFDrugo3 As String
    Public sKto_Anal As String
    Public sImeKto As String
    Public sSifra_Kup As String
    Public sImeKup As String
    Public sDolzi As Decimal
    Public sPobaruva As Decimal
    Public sDev_Dolzi As Decimal
    Public sDev_Pobaruva As Decimal
    Public sBazna_Dolzi As Decimal
    Public sBazna_Pobaruva As Decimal
    Public sStDolzi As Decimal
    Public sStPobaruva As Decimal
    Public sStDev_Dolzi As Decimal
    Public sStDev_Pobaruva As Decimal
    Public sStBazna_Dolzi As Decimal
    Public sStBazna_Pobaruva As Decimal
    Public sKurs As Decimal
    Public sKojaVal As String
    Public sStr_Kto As String
    Public sOdKade As String
    Public sSts_Kniz As String
    Public sKolkuVrski As Integer
    Public sRbrNalog As String
    Public sOpis As String
    Public sImaProm As String
    Public sAvtKont As String
    Public sBrojDok As String
    Public sRok As Integer
    Public GFinZatv() As FinZatv
    Public sAnID As Integer
    Public sDokrID As Integer
    Public sDokrZbID As Integer
    Public sDanok1 As Decimal
    Public sDanok2 As Decimal
    Public sOpis2 As String
    Public sSifra_Pat As String
    Public sSifra_Div As String
    Public sDivB As String
    Public sSifra_TrosM As String
    Public sSifra_TrosV As String
    Public sDanokNeOdb As Decimal
    Public sFDrugo4 As String
    Public sFDrugo5 As String
    Public sFGrOrg As String
    Public sFDr1Kluc As String
    Public sFDr2Kluc As String
    Public sFDr3Kluc As String
    Public sFDr4Kluc As String
    Public sFDr5Kluc As String
    Public sFGrKluc As String
    Public sFinKluc As String
End Structure

''' <summary>
''' GFinZatv behaves as in GStavUI: copies of a GStavVrski share one array until it is replaced.
''' </summary>
Public Structure GStavVrski
    Public sGStID As Integer
    Public sAnID As Integer
    Public sDokrId As Integer
    Public sSifra_Kup As String
    Public sImeKup As String
    Public sDolzi As Decimal
    Public sPobaruva As Decimal
    Public sDev_Dolzi As Decimal
    Public sDev_Pobaruva As Decimal
    Public sBazna_Dolzi As Decimal
    Public sBazna_Pobaruva As Decimal
    Public sStDolzi As Decimal
    Public sStPobaruva As Decimal
    Public sStDev_Dolzi As Decimal
    Public sStDev_Pobaruva As Decimal
    Public sStBazna_Dolzi As Decimal
    Public sStBazna_Pobaruva As Decimal
    Public sRbrNalog As String
    Public sBrojDok As String
    Public sDatumDok As Date
    Public sRok As Integer
    Public sSostojba As SostStavka
    Public GFinZatv() As FinZatv
    Public sDanok1 As Decimal
    Public sDanok2 As Decimal
    Public sOpis As String
    Public sKojaVal As String
    Public sKurs As Decimal
    Public sSifra_Div As String
    Public sSifra_Pat As String
    Public sDanokNeOdb As Decimal
End Structure

Public Structure FiZbir
    Public FiID As Integer
    Public RbrFi As Integer
    Public OdRbrFi As Integer
    Public Znak As String
End Structure

''' <summary>
''' Sifra_Div is Integer here but String in GStavUI and GStavVrski, and Procent is a String, so both
''' need conversion when used with those types or in arithmetic.
''' </summary>
Public Structure FiKonta
    Public FiID As Integer
    Public RbrFi As Integer
    Public Kto_Anal As String
    Public ImeKto As String
    Public Egzaktno_Kto As String
    Public TekPocVk As String
    Public D_P_SD_SP As String
    Public Raspredelba As String
    Public Znak As String
    Public Sifra_Div As Integer
    Public Sifra_TrosM As String
    Public ImeTrosM As String
    Public Sifra_FiRsp As String
    Public Procent As String
End Structure

Public Structure FiStavki
    Public FiID As Integer
    Public RbrFi As Integer
    Public Opis As String
    Public Sifra_OE As String
    Public Ime_OE As String
    Public Sifra_GrOrg As String
    Public Ime_GrOrg As String
    Public OdKade As String
    Public Znak As String
    Public Sifra As String
End Structure

''' <summary>
''' Dolzi and Pobaruva are separate Decimal totals and VkStavki an Integer count; nothing here
''' checks them against any list of entries.
''' </summary>
Public Structure Nalozi
    Public Sifra_Nal As String
    Public Broj_Nal As String
    Public Datum_Nal As Date
    Public Dolzi As Decimal
    Public Pobaruva As Decimal
    Public VkStavki As Integer
End Structure

Public Structure ABarKod
    Public Nom As String
    Public Drugo2 As String
    Public Ime_2 As String
    Public ZaKolic As Decimal
    Public CenaPak As Decimal
    Public OpisPak As String
    Public BarFlag As String
End Structure

''' <summary>
''' DatDosp is stored, not derived, so it need not equal DatFak plus Rok days; with DatFak set and
''' Rok = 30, DatDosp still reads Date.MinValue until it is assigned.
''' </summary>
Public Structure KLista
    Public BrojFak As String
    Public DatFak As Date
    Public Rok As Integer
    Public DatDosp As Date
    Public DatUpl As Date
    Public Iznos As Decimal
    Public Ekster As String
    Public AnIDF As Integer
    Public AnIDU As Integer
End Structure

Public Structure KasStav
    Public Broj_Dok As Integer
    Public Dod_Datum As Date
    Public P_I As String
    Public Kto_Anal As String
    Public ImeAnal As String
    Public Dolzi As Decimal
    Public Pobaruva As Decimal
    Public Opis As String
    Public Opis2 As String
    Public Sifra_Oe As String
End Structure

''' <summary>
''' Four Integer values, all 0 when unset; no field here is limited to non-negative numbers.
''' </summary>
Public Structure Koordinati
    Public Levo As Integer
    Public Gore As Integer
    Public Visina As Integer
    Public Sirina As Integer
End Structure

Public Enum GOrgEdPodred
    PoSifra
    PoIme
    PoGrupa
    PoPodgr
    PoLokacija
    PoKonto
End Enum

''' <summary>
''' Apart from POsn (Decimal) and Rbr (Integer), every field is a String, so switches such as DP or
''' DaliDev are compared as text.
''' </summary>
Public Structure AvtKont
    Public SifNal As String         'Sifra_Nal od Naloz
    Public Kto As String
    Public ImeKto As String
    Public DP As String
    Public Kumul As String
    Public FillRazl As String       'FillRazl
    Public POsn As Decimal          'POsn
    Public KojIznos As String       'KojIznos
    Public PlusMinus As String      'PlusMinus
    Public OrgEd_OdPrima As String  'OrgEd_OdPrima
    Public Kto_OdDok As String      'Kto_OdDok
    Public Knizi_VoOE As String     'Knizi_VoOE
    Public Po_Art_Kto As String     'Po_Art_Kto
    Public DaliDev As String        'DaliDev
    Public DaliKupuv As String      'DaliKupuv
    Public DaliOrg As String        'DaliOrg
    Public DetalDiv As String       'DetalDiv
    Public SoTrosok As String       'SoTrosok
    Public Rbr As Integer           'Rbr
End Structure

''' <summary>
''' Visual Basic requires a Structure to declare at least one instance field or event, which iDB
''' satisfies. The Const members are Shared by nature and are read through the type name, as in
''' DviziBaza.Napred, without creating an instance.
''' </summary>
Public Structure DviziBaza
    Public iDB As Int16
    ''' <summary>
    ''' The constant names echo DviziNasoka members but their values do not, for example Napred
    ''' holds Sleden. DviziNasoka.NazadEdnakvo has no constant here, and Prv and Posleden have no
    ''' enum member, so there is no one-to-one mapping between the two.
    ''' </summary>
    Public Const Napred As String = "Sleden"
    Public Const Nazad As String = "Prethoden"
    Public Const Ednakvo As String = "Tocen"
    Public Const NapredEdnakvo As String = "SledenEdnakov"
    Public Const Prv As String = "Prv"
    Public Const Posleden As String = "Posleden"
End Structure

''' <summary>
''' Napred is 0 and Ednakvo is 4, so an unset DviziNasoka means Napred.
''' </summary>
Public Enum DviziNasoka
    Napred
    Nazad
    NapredEdnakvo
    NazadEdnakvo
    Ednakvo
End Enum

''' <summary>
''' sss satisfies the same language rule as iDB in DviziBaza; the two constants are one-character
''' strings.
''' </summary>
Public Structure MaskaKonst
    Public sss As Integer
    Public Const OznCepnat As String = "*"
    ''' <summary>
    ''' OznCist is a single space, so applying Trim to a marker before comparing makes it stop
    ''' matching OznCist, while OznCepnat survives trimming.
    ''' </summary>
    Public Const OznCist As String = " "
End Structure

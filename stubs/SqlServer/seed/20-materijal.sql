-- Stand-in for SQL Server, seed part: material documents. Document headers (Dokr; their
-- items are in Stavr, wtrg.sql), orders and pro-formas (Naracki, StaNaracki), compensations and
-- price changes. Columns are named as the program's parameters and readers name them.

-- Material document headers: SP_ZacuvajDokr / SP_IzmeniDokr write the parameters of
-- BazaDokr.ParamOpst, SP_PodigniDokr reads them back (BazaDokr.Smesti). The key is unit, type and
-- number; amounts carry the type's sign (Plus_Minus '-', a reversal, stores them negative) and are 0
-- when a row gives none (the rate 1).
CREATE TABLE Dokr (
    DokrID INTEGER PRIMARY KEY AUTOINCREMENT,
    Sifra_oe INT NOT NULL, Sifra_dok INT NOT NULL, Broj_dok INT NOT NULL, Sifra_Prim INT, Imadodatna NVARCHAR(1),
    VlIzl NVARCHAR(1), Sifra_Za NVARCHAR(1), Sifra_nal INT, Broj_nal INT, Identif_Br NVARCHAR(30), Ispratnica NVARCHAR(30),
    Opis NVARCHAR(200), Sifra_Kup NVARCHAR(10), Sifra_Obj INT, Sifra_Mest INT, Datum_dok DATETIME,
    Uces DECIMAL(9,4) DEFAULT 0, Kasa DECIMAL(9,4) DEFAULT 0, KasaPoDDV DECIMAL(9,4) DEFAULT 0, Rok INT DEFAULT 0, Sifra_Pat NVARCHAR(10), SerBr NVARCHAR(30),
    KojaSmetka NVARCHAR(30), Kto NVARCHAR(10), Kurs DECIMAL(18,6) DEFAULT 1, KojaVal NVARCHAR(3),
    Toc200 DECIMAL(18,4) DEFAULT 0, Marza DECIMAL(18,4) DEFAULT 0, Magvr DECIMAL(18,4) DEFAULT 0, MagvrDan DECIMAL(18,4) DEFAULT 0, Danok1 DECIMAL(18,4) DEFAULT 0,
    Danok2 DECIMAL(18,4) DEFAULT 0, Pdanok1 DECIMAL(18,4) DEFAULT 0, Pdanok2 DECIMAL(18,4) DEFAULT 0, PTrosok DECIMAL(18,4) DEFAULT 0,
    DanDokCena NVARCHAR(1), DanMagCena NVARCHAR(1), CenaIznos NVARCHAR(1), ProcMarza DECIMAL(9,4) DEFAULT 0,
    TekstPosle NVARCHAR(500), TekstPred NVARCHAR(500), Kod_Danok NVARCHAR(1), Sifra_Nivo NVARCHAR(10), Blokiran NVARCHAR(1),
    Sifra_OeNar NVARCHAR(10), Sifra_Nar NVARCHAR(10), Broj_Nar NVARCHAR(10), Izrab_Nar NVARCHAR(30), Spremil NVARCHAR(30),
    Usluzna NVARCHAR(1), Spec_Forma_Pec NVARCHAR(10), Sifra_Div NVARCHAR(10), DodadenNa DATETIME, Sifra_Prev NVARCHAR(10),
    Likvid NVARCHAR(1), Plat_PerDan DECIMAL(9,4) DEFAULT 0, Proc_PerDan DECIMAL(9,4) DEFAULT 0, DogBr NVARCHAR(30), Sifra_Kor NVARCHAR(10),
    Broj_Proekt NVARCHAR(10), Datum_Ispor DATETIME, AltBroj NVARCHAR(30), SSCC_Oznaka NVARCHAR(30), VoBrNal_Glk INT,
    Sifra_Mas NVARCHAR(10), DokrIDDrFirma NVARCHAR(20),
    Datum_Vnes DATETIME DEFAULT (datetime('now', 'localtime')), Prenesen NVARCHAR(1), Dokr_Stat NVARCHAR(1),
    Pec_Fisc INT DEFAULT 0, NarId_Zatv INT, Spck_Stat NVARCHAR(1), DokrZbId NVARCHAR(20), Prifaten NVARCHAR(1), Smst NVARCHAR(1),
    Broj_Fisk_Str NVARCHAR(30)
);

-- Orders and pro-formas (a-profak, a-nar_prod: SP_ZacuvajNaracki writes BazaNaracki.ParamOpst's
-- parameters, SP_PodigniNaracki reads them back; items in StaNaracki by NarID).
CREATE TABLE Naracki (
    NarID INTEGER PRIMARY KEY AUTOINCREMENT,
    Sifra_oe INT NOT NULL, Sifra_nar INT NOT NULL, Broj_nar INT NOT NULL, Identif_Br NVARCHAR(30), Sifra_Kup NVARCHAR(10),
    Sifra_Obj INT, Datum_nar DATETIME, Uces DECIMAL(9,4), Kasa DECIMAL(9,4), Rok INT, Sifra_Pat NVARCHAR(10),
    Kurs DECIMAL(18,6), KojaVal NVARCHAR(3), Toc200 DECIMAL(18,4), DanDokCena NVARCHAR(1), DanMagCena NVARCHAR(1),
    CenaIznos NVARCHAR(1), TekstPosle NVARCHAR(500), TekstPred NVARCHAR(500), Sifra_Nivo NVARCHAR(10),
    SiteTros DECIMAL(18,4), Prevoz DECIMAL(18,4), Osiguruv DECIMAL(18,4), Carina DECIMAL(18,4), Spedicija DECIMAL(18,4),
    Smena NVARCHAR(10), KojaSmetka NVARCHAR(30), IzmenetPoslePec NVARCHAR(1), PlakOpis NVARCHAR(100),
    Dat_Ocek DATETIME, Dat_Pristig DATETIME, Dat_Utov DATETIME, Vet_Broj NVARCHAR(30), Dat_Vet_Vazn DATETIME,
    Vozilo_Kont NVARCHAR(30), Stat_Nar NVARCHAR(1), Broj_Proekt NVARCHAR(10), Sifra_Prev NVARCHAR(10),
    Realiz_Na DATETIME, Realiziran NVARCHAR(1), DokrID INT, Prenesen NVARCHAR(1),
    Datum_Vnes DATETIME DEFAULT (datetime('now', 'localtime')), Datum_Izm DATETIME, Sifra_Oper NVARCHAR(10),
    Sifra_Opiz NVARCHAR(10), Stat_Dok_Nar NVARCHAR(1), Dat_Isporaka DATETIME
);
CREATE TABLE StaNaracki (
    StaNarID INTEGER PRIMARY KEY AUTOINCREMENT,
    NarID INT, RBr INT, Sifra_Art NVARCHAR(20) COLLATE NOCASE, Kolic DECIMAL(18,4), DokCena DECIMAL(18,6),
    MagCena DECIMAL(18,6), POsn DECIMAL(9,2), PTar NVARCHAR(3), Uces DECIMAL(9,4), DanDokCena NVARCHAR(1),
    DanMagCena NVARCHAR(1), CenaIznos NVARCHAR(1), ImeMat NVARCHAR(100), EdMera NVARCHAR(10), Lokacija NVARCHAR(20),
    Kutija_Br NVARCHAR(20), Paketi DECIMAL(18,4), NaridOdNar INT, CarProc DECIMAL(9,4), DrugiTros DECIMAL(18,4),
    SrednaNabc DECIMAL(18,6), TekProdC DECIMAL(18,6), PrifPredlog NVARCHAR(1), TekNabC DECIMAL(18,6), DokNabC DECIMAL(18,6),
    KontrSer NVARCHAR(50), UcesOsn INT, UcesKol INT, UcesDod INT, Alt_Kolic DECIMAL(18,4), Kolic_BO DECIMAL(18,4),
    KolicOdZal DECIMAL(18,4), Sifra_CRR INT, Sifra_Boja NVARCHAR(10), Sifra_Velic NVARCHAR(10), Sifra_KatStatus NVARCHAR(10),
    Ozn_Dekl NVARCHAR(10), Realiziran NVARCHAR(1), Realiz_Kolic DECIMAL(18,4), RealFlag_KBO NVARCHAR(1)
);
-- What an order's items got realised by: a row per document item (DokrId) or per order item
-- (NarIDOtkaz, an order realising another) made from it; an item's Realiz_Kolic and Realiziran
-- (D all, P part, N none) and the order's Realiziran follow them (sp_BrisiStaNaracReal_PoDokrId,
-- sp_BrisiStaNaracRealPoNarIDOtkaz clear them when that document or order is deleted).
CREATE TABLE StaNaracReal (
    NarId INT, Sifra_Art NVARCHAR(20) COLLATE NOCASE, DokrId INT, Kolic DECIMAL(18,4), Kolic_BO DECIMAL(18,4),
    Sifra_Nar NVARCHAR(10), Datum_Real DATETIME, Opis_Real NVARCHAR(100), Ozn_Real NVARCHAR(10), NarIDOtkaz INT
);

-- Compensations (a-komp_sost: SP_ZacuvajKompenz / sp_ZacuvajKompStav; a-komp_pec: sp_PodigniKompenz).
-- A line closes (part of) a document's open amount: Dolzi the client's debt, Pobaruva ours.
CREATE TABLE Kompenz (
    Broj_Komp INT PRIMARY KEY, Opis NVARCHAR(50), Sifra_Kup NVARCHAR(10), Datum_Komp DATETIME, Datum_Do DATETIME,
    KtoKup NVARCHAR(10), KtoDob NVARCHAR(10)
);
CREATE TABLE KompStav (
    Broj_Komp INT, Sifra_oe INT, Sifra_dok INT, Broj_dok INT, BrojDok NVARCHAR(30), Datum_dok DATETIME,
    Dolzi DECIMAL(18,2), Pobaruva DECIMAL(18,2)
);

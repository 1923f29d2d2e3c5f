-- Stand-in for SQL Server, finance: accounts, journals, postings, financial documents
-- and their settlements, the cash book and bank statements, with the few rows the finance jobs
-- start from. Procedures of this area: procs/ (sp_PodigniNalozi, SP_ZacuvajANFINDOK,
-- SP_ZacuvajGStav, sp_IOS_Zatv, sp_KartIOS_Komint, sp_ZacuvajKasStav ...).

-- Accounts (BazaAnal): DaliKupuv K for clients, D for suppliers; DaliOrg D for accounts kept per
-- client. Cash 1020 and bank 1000 are the accounts of the cash book and the bank statements.
CREATE TABLE Anal (
    Kto_Anal NVARCHAR(10) PRIMARY KEY,
    ImeAnal NVARCHAR(60),
    ImeAnal2 NVARCHAR(60) DEFAULT '',
    SImeAnal NVARCHAR(30) DEFAULT '',
    SImeAnal2 NVARCHAR(30) DEFAULT '',
    DaliOrg NCHAR(1) DEFAULT 'N',
    DaliKupuv NCHAR(1) DEFAULT 'N',
    DaliDev NCHAR(1) DEFAULT 'N',
    OtvPrenos NCHAR(1) DEFAULT 'N',
    MozeTrans NCHAR(1) DEFAULT 'D',
    Kto_Sint NVARCHAR(10),
    Prenos_PoOE NCHAR(1) DEFAULT 'N',
    DanMaskGlk NCHAR(1) DEFAULT 'N',
    Sufiks_Avt NVARCHAR(10) DEFAULT '',
    DetalDiv NCHAR(1) DEFAULT 'N',
    VoDDVPrijava NCHAR(1) DEFAULT 'N',
    DevZatvDen NCHAR(1) DEFAULT 'N',
    SoTrosok NCHAR(1) DEFAULT 'N',
    DaliVidTros NCHAR(1) DEFAULT 'N',
    DaliRazniTros NCHAR(1) DEFAULT 'N',
    RaspPoArt NCHAR(1) DEFAULT 'N',
    Str_Kto NVARCHAR(10) DEFAULT ''
);
INSERT INTO Anal (Kto_Anal, ImeAnal, Kto_Sint) VALUES ('1000', 'Ziro smetka', '100');
INSERT INTO Anal (Kto_Anal, ImeAnal, Kto_Sint) VALUES ('1020', 'Blagajna', '102');
INSERT INTO Anal (Kto_Anal, ImeAnal, Kto_Sint, DaliOrg, DaliKupuv) VALUES ('1200', 'Pobaruvanja od kupuvaci', '120', 'D', 'K');
INSERT INTO Anal (Kto_Anal, ImeAnal, Kto_Sint, DaliOrg, DaliKupuv) VALUES ('2200', 'Obvrski kon dobavuvaci', '220', 'D', 'D');
INSERT INTO Anal (Kto_Anal, ImeAnal, Kto_Sint) VALUES ('7600', 'Prihodi od prodazba', '760');
-- The code lookup (SP_lkpSleden_Anal) and the record reader (sp_PodigniMatic 'ANAL').
CREATE VIEW lkp_Anal AS SELECT Kto_Anal AS Sifra, ImeAnal AS Ime, ImeAnal2 AS Ime2 FROM Anal;
CREATE VIEW Matic_Anal AS SELECT Kto_Anal AS Kluc, * FROM Anal;

-- Journals (BazaNalozi, BazaGKNal): Sts_Kniz D once posted; Zafaten D while a screen holds one
-- (sp_Nal_Chk_I_Zaf, sp_Nal_Oslobodi). The current number per journal type is in BrNal.
CREATE TABLE Nalozi (
    Sifra_Nal INT,
    Broj_Nal INT,
    Datum_Nal DATETIME,
    Sts_Kniz NCHAR(1) DEFAULT 'N',
    Broj_Rek INT DEFAULT 0,
    VleguvaVoRekap NCHAR(1) DEFAULT '',
    Zafaten NCHAR(1) DEFAULT 'N',
    PRIMARY KEY (Sifra_Nal, Broj_Nal)
);
INSERT INTO Nalozi (Sifra_Nal, Broj_Nal, Datum_Nal) VALUES (10, 1, '2026-12-01');
INSERT INTO BrNal (Sifra_Nal, Broj_Nal) VALUES ('10', '1');

-- Postings of the general ledger (BazaGStav). A posting with a client is a summary row (OdKade
-- V, no amounts) linked through AvtVrski to the client's financial document in ANFINDOK.
CREATE TABLE GStav (
    GStID INTEGER PRIMARY KEY AUTOINCREMENT,
    Sifra_Nal INT,
    Broj_Nal INT,
    Datum_Nal DATETIME,
    Datum_Dok DATETIME,
    Sifra_OE INT,
    FDrugo1 NVARCHAR(20), FDrugo2 NVARCHAR(20), FDrugo3 NVARCHAR(20), FDrugo4 NVARCHAR(20), FDrugo5 NVARCHAR(20),
    FGrOrg NVARCHAR(20),
    FDr1_Kluc NVARCHAR(20), FDr2_Kluc NVARCHAR(20), FDr3_Kluc NVARCHAR(20), FDr4_Kluc NVARCHAR(20), FDr5_Kluc NVARCHAR(20),
    FGr_Kluc NVARCHAR(20),
    Kto_Anal NVARCHAR(10),
    Dolzi DECIMAL(18,2) DEFAULT 0,
    Pobaruva DECIMAL(18,2) DEFAULT 0,
    Dev_Dolzi DECIMAL(18,2) DEFAULT 0,
    Dev_Pobaruva DECIMAL(18,2) DEFAULT 0,
    Kurs DECIMAL(18,6) DEFAULT 0,
    KojaVal NVARCHAR(3),
    Str_Kto NVARCHAR(10),
    Bazna_Dolzi DECIMAL(18,2) DEFAULT 0,
    Bazna_Pobaruva DECIMAL(18,2) DEFAULT 0,
    OdKade NVARCHAR(2),
    Sts_Kniz NCHAR(1),
    KolkuVrski INT DEFAULT 0,
    RbrNalog INT,
    Opis NVARCHAR(100),
    Opis2 NVARCHAR(100),
    Datum_Vnes DATETIME DEFAULT CURRENT_TIMESTAMP,
    Datum_Izm DATETIME,
    Sifra_Oper NVARCHAR(10),
    Sifra_OpIz NVARCHAR(10),
    Sifra_Div NVARCHAR(10)
);

-- Financial documents (BazaFinDok): debit Dolzi or credit Pobaruva after the document type's
-- Sifra_Za and TipDok. What is paid comes from the settlements in Zatv (view FinDok).
CREATE TABLE ANFINDOK (
    AnID INTEGER PRIMARY KEY AUTOINCREMENT,
    Sifra_OE INT,
    Sifra_Dok INT,
    Broj_Dok INT,
    BrojDok NVARCHAR(30) DEFAULT '',
    Sifra_Nal INT,
    Broj_Nal INT,
    Datum_Nal DATETIME,
    Kto NVARCHAR(10),
    Kto_Kontra NVARCHAR(10),
    Sifra_Za NCHAR(1),
    Sifra_Kup NVARCHAR(10),
    Dolzi DECIMAL(18,2) DEFAULT 0,
    Pobaruva DECIMAL(18,2) DEFAULT 0,
    Dev_Dolzi DECIMAL(18,2) DEFAULT 0,
    Dev_Pobaruva DECIMAL(18,2) DEFAULT 0,
    Kurs DECIMAL(18,6) DEFAULT 0,
    KojaVal NVARCHAR(3) DEFAULT '',
    Sifra_Pat NVARCHAR(10),
    Datum_Dok DATETIME,
    Rok INT DEFAULT 0,
    Sifra_Oper NVARCHAR(10),
    Sifra_OpIz NVARCHAR(10),
    Danok1 DECIMAL(18,2) DEFAULT 0,
    Danok2 DECIMAL(18,2) DEFAULT 0,
    DanokNeOdb DECIMAL(18,2) DEFAULT 0,
    Opis NVARCHAR(100) DEFAULT '',
    Broj_Kalk INT,
    Sifra_DokDK NVARCHAR(10),
    Odnadvor NVARCHAR(2) DEFAULT '',
    TipDevKalk NVARCHAR(2) DEFAULT '',
    Sifra_Nivo NVARCHAR(10),
    SlobText NVARCHAR(1000) DEFAULT '',
    Sifra_Div NVARCHAR(10),
    DevZatvDen NCHAR(1) DEFAULT 'N'
);
-- Settlements: AnId1 the paying document, AnId2 the document it closes (sp_ZacuvajZatv).
CREATE TABLE Zatv (
    AnId1 INT,
    AnId2 INT,
    Iznos DECIMAL(18,2),
    Iznos_Dev DECIMAL(18,2)
);
-- Links of a summary posting to its client documents (SP_ZacuvajAvtVrski).
CREATE TABLE AvtVrski (
    GStID INT,
    AnID INT,
    DokrID INT,
    DokrZbID INT,
    RbrNalog INT,
    Dolzi DECIMAL(18,2) DEFAULT 0,
    Pobaruva DECIMAL(18,2) DEFAULT 0,
    Dev_Dolzi DECIMAL(18,2) DEFAULT 0,
    Dev_Pobaruva DECIMAL(18,2) DEFAULT 0,
    Bazna_Dolzi DECIMAL(18,2) DEFAULT 0,
    Bazna_Pobaruva DECIMAL(18,2) DEFAULT 0
);
-- Each financial document with what it has paid or been paid (both sides of Zatv), its names
-- and the open amount; the procedures read documents through it.
CREATE VIEW FinDok AS
SELECT a.*,
       CASE WHEN a.Dolzi <> 0 THEN z.Plateno ELSE 0 END AS Plateno_Dolzi,
       CASE WHEN a.Dolzi <> 0 THEN 0 ELSE z.Plateno END AS Plateno_Pobar,
       CASE WHEN a.Dev_Dolzi <> 0 THEN z.PlatenoDev ELSE 0 END AS Dev_Plat_Dolzi,
       CASE WHEN a.Dev_Dolzi <> 0 THEN 0 ELSE z.PlatenoDev END AS Dev_Plat_Pobar,
       a.Dolzi + a.Pobaruva - z.Plateno AS Otvoreno,
       date(a.Datum_Dok, '+' || a.Rok || ' days') AS Datum_Dosp,
       COALESCE(k.ImeKup, '') AS ImeKup, COALESCE(o.Imeorg, '') AS ImeOrg,
       COALESCE(t.Imedok, '') AS ImeDok, COALESCE(n.ImeAnal, '') AS ImeAnal
FROM ANFINDOK a
JOIN (SELECT a2.AnID,
             COALESCE((SELECT SUM(Iznos) FROM Zatv WHERE AnId1 = a2.AnID OR AnId2 = a2.AnID), 0) AS Plateno,
             COALESCE((SELECT SUM(Iznos_Dev) FROM Zatv WHERE AnId1 = a2.AnID OR AnId2 = a2.AnID), 0) AS PlatenoDev
      FROM ANFINDOK a2) z ON z.AnID = a.AnID
LEFT JOIN Komint k ON k.Sifra_Kup = a.Sifra_Kup
LEFT JOIN OrgEd o ON o.Sifra_oe = a.Sifra_OE
LEFT JOIN TipDok t ON t.Sifra_dok = a.Sifra_Dok
LEFT JOIN Anal n ON n.Kto_Anal = a.Kto;

-- A supplier for the supplier card and specification.
INSERT INTO Komint (Sifra_Kup, ImeKup, Adresa, SMesto, Telefon, Danocen, Aktiven) VALUES ('000002', 'Dobavuvac', 'Ulica 2', 'Bitola', '', '4030000000002', 'D');

-- Financial document types (BazaFinDok.ProveriTipDok): TipDok 1 an invoice, 2 a payment; Sifra_Za
-- 1 a buyer, 2 a supplier; KoeKto the accounts a document of the type may use. 801 and 802 are
-- also the client documents a journal posting makes (TekParam TipFkup, TipFdob), 803 and 804
-- the payments (TipUkup, TipUdob).
UPDATE TipDok SET KoeKto = '1200' WHERE Sifra_dok = 801;
UPDATE TipDok SET KoeKto = '2200' WHERE Sifra_dok = 802;
INSERT INTO TipDok (Sifra_dok, ImeDok, Sifra_Nal, NaslovDok, DaliMater, Dev, Plus_Minus, Vl_Izl, TipDok, Sifra_Za, DaliFin, DaliMarza, DaliFisc, ImaDanok, KoeKto) VALUES
    (803, 'Uplata od kupuvac', 10, 'UPLATA', 'N', 'N', '+', 'V', '2', '1', 'D', 'N', 'N', 'N', '1200'),
    (804, 'Isplata na dobavuvac', 10, 'ISPLATA', 'N', 'N', '+', 'I', '2', '2', 'D', 'N', 'N', 'N', '2200');
-- Journal type 10 asks a client on the client and supplier accounts (MoraSubAn); the cash book
-- (30) and the bank statements (20) are kept on their account (Kto_Blag).
UPDATE TipNal SET MoraSubAn = 'D', NorrelorDanok = 'N', NorrelorDanokDev = 'N' WHERE Sifra_Nal = 10;
INSERT INTO TipNal (Sifra_Nal, ImeNal, Knizi, SvojNal, MoraSubAn, NorrelorDanok, NorrelorDanokDev, Kto_Blag, Kto_Anal_Def_Blag) VALUES
    (20, 'Izvod ziro smetka', 'D', 'D', 'D', 'N', 'N', '1000', '1200'),
    (30, 'Blagajna', 'D', 'D', 'D', 'N', 'N', '1020', '1200');


-- Every document with a client that the client and supplier cards, specifications and open-item
-- lists count: the financial documents (what Zatv and compensations closed of them is paid) and
-- the material documents with a client (Dokr; paid what compensations closed). Debit Dolzi, credit
-- Pobaruva; for a material document the buyer's side (Sifra_Za 1) owes, the supplier's is owed.
CREATE VIEW KomintDok AS
SELECT 'F' AS Izvor, f.AnID AS DokID, f.Sifra_OE, f.Sifra_Dok, f.Broj_Dok, f.BrojDok, f.Datum_Dok, f.Datum_Nal, f.Datum_Dosp,
       f.Kto, f.Sifra_Za, f.Sifra_Kup, f.Dolzi, f.Pobaruva,
       f.Plateno_Dolzi + CASE WHEN f.Dolzi <> 0 THEN k.Komp ELSE 0 END AS Plateno_Dolzi,
       f.Plateno_Pobar + CASE WHEN f.Dolzi <> 0 THEN 0 ELSE k.Komp END AS Plateno_Pobar,
       f.Danok1, f.Danok2, f.Opis, f.Sifra_Nal, f.Broj_Nal, f.Sifra_Pat, f.Sifra_Div, f.ImeDok, f.ImeKup
FROM FinDok f
JOIN (SELECT a.AnID, COALESCE((SELECT SUM(s.Dolzi + s.Pobaruva) FROM KompStav s WHERE s.Sifra_oe = a.Sifra_OE AND s.Sifra_dok = a.Sifra_Dok AND s.Broj_dok = a.Broj_Dok), 0) AS Komp
      FROM ANFINDOK a) k ON k.AnID = f.AnID
UNION ALL
SELECT 'M', d.DokrID, d.Sifra_oe, d.Sifra_dok, d.Broj_dok, COALESCE(NULLIF(d.Identif_Br, ''), CAST(d.Broj_dok AS TEXT)), d.Datum_dok, d.Datum_dok,
       date(d.Datum_dok, '+' || COALESCE(d.Rok, 0) || ' days'), COALESCE(d.Kto, ''), d.Sifra_Za, d.Sifra_Kup,
       CASE WHEN d.Sifra_Za = '1' THEN d.Toc200 ELSE 0 END, CASE WHEN d.Sifra_Za = '1' THEN 0 ELSE d.Toc200 END,
       CASE WHEN d.Sifra_Za = '1' THEN COALESCE((SELECT SUM(s.Dolzi) FROM KompStav s WHERE s.Sifra_oe = d.Sifra_oe AND s.Sifra_dok = d.Sifra_dok AND s.Broj_dok = d.Broj_dok), 0) ELSE 0 END,
       CASE WHEN d.Sifra_Za = '1' THEN 0 ELSE COALESCE((SELECT SUM(s.Pobaruva) FROM KompStav s WHERE s.Sifra_oe = d.Sifra_oe AND s.Sifra_dok = d.Sifra_dok AND s.Broj_dok = d.Broj_dok), 0) END,
       COALESCE(d.Danok1, 0), COALESCE(d.Danok2, 0), COALESCE(d.Opis, ''), d.Sifra_nal, d.Broj_nal, d.Sifra_Pat, d.Sifra_Div,
       COALESCE(t.ImeDok, ''), COALESCE(m.ImeKup, '')
FROM Dokr d LEFT JOIN TipDok t ON t.Sifra_dok = d.Sifra_dok LEFT JOIN Komint m ON m.Sifra_Kup = d.Sifra_Kup
WHERE COALESCE(d.Sifra_Kup, '') <> '';

-- The cash book and the bank statements (BazaKasStav, MaskKasStav a-kasa): one entry per receipt
-- (P_I P, Dolzi) or payout (I, Pobaruva) under a journal of type 30 (cash) or 20 (bank), the
-- statement; an entry with a client keeps its financial document (AnID, types 811-814).
CREATE TABLE KasStav (
    KStaID INTEGER PRIMARY KEY AUTOINCREMENT,
    Sifra_Nal INT, P_I NVARCHAR(1), Broj_Dok INT, TipBlag NVARCHAR(3) DEFAULT '', Broj_Nal INT, Dod_Datum DATETIME,
    Kto_Anal NVARCHAR(10), Sifra_Kup NVARCHAR(10), Dolzi DECIMAL(18,2) DEFAULT 0, Pobaruva DECIMAL(18,2) DEFAULT 0,
    Dev_Dolzi DECIMAL(18,2) DEFAULT 0, Dev_Pobar DECIMAL(18,2) DEFAULT 0, Kurs DECIMAL(18,6) DEFAULT 0, KojaVal NVARCHAR(3),
    Opis NVARCHAR(100), Opis2 NVARCHAR(100), Lice NVARCHAR(60), SMesto NVARCHAR(60), USG NVARCHAR(10), KasaGrupa NVARCHAR(10),
    POsn DECIMAL(9,2) DEFAULT 0, Sifra_OE INT, Sifra_Div NVARCHAR(10), DokrId INT, Sifra_Nac NVARCHAR(10), Sifra_Pat NVARCHAR(10),
    Danok1 DECIMAL(18,2) DEFAULT 0, Danok2 DECIMAL(18,2) DEFAULT 0, Kto_Osnovica NVARCHAR(10), AnID INT, Proknizen NVARCHAR(1) DEFAULT 'N',
    Datum_Vnes DATETIME DEFAULT (datetime('now', 'localtime')), Datum_Izm DATETIME, Sifra_Oper NVARCHAR(10), Sifra_OpIz NVARCHAR(10)
);
CREATE TABLE KasStavDetal (KStaID INT, Rbr INT, Kto_Anal NVARCHAR(10), Iznos DECIMAL(18,2), Opis NVARCHAR(100));
-- Open statements: bank 20/1 and cash 30/1.
INSERT INTO Nalozi (Sifra_Nal, Broj_Nal, Datum_Nal) VALUES (20, 1, '2026-12-01'), (30, 1, '2026-12-01');
INSERT INTO BrNal (Sifra_Nal, Broj_Nal) VALUES ('20', '1'), ('30', '1');
-- The client documents of cash and bank entries (TekParam TipGot*): a buyer's payment in (813),
-- a payout to a supplier (814), and their reversals (811, 812).
INSERT INTO TipDok (Sifra_dok, ImeDok, Sifra_Nal, NaslovDok, DaliMater, Dev, Plus_Minus, Vl_Izl, TipDok, Sifra_Za, DaliFin, DaliMarza, DaliFisc, ImaDanok, KoeKto) VALUES
    (811, 'Isplata na kupuvac (kasa)', 30, 'ISPLATA', 'N', 'N', '+', 'I', '1', '1', 'D', 'N', 'N', 'N', '1200'),
    (812, 'Uplata od dobavuvac (kasa)', 30, 'UPLATA', 'N', 'N', '+', 'V', '1', '2', 'D', 'N', 'N', 'N', '2200'),
    (813, 'Uplata od kupuvac (kasa)', 30, 'UPLATA', 'N', 'N', '+', 'V', '2', '1', 'D', 'N', 'N', 'N', '1200'),
    (814, 'Isplata na dobavuvac (kasa)', 30, 'ISPLATA', 'N', 'N', '+', 'I', '2', '2', 'D', 'N', 'N', 'N', '2200');

-- The documents the cards, specifications, analytics and open items show from the start: an
-- invoice to the buyer (F-100, 1180 with 180 VAT, due in 30 days), 500 of it paid by the buyer's
-- payment, and a supplier's invoice (D-7, 590), all in journal 10/1.
INSERT INTO ANFINDOK (AnID, Sifra_OE, Sifra_Dok, Broj_Dok, BrojDok, Sifra_Nal, Broj_Nal, Datum_Nal, Kto, Sifra_Za, Sifra_Kup, Dolzi, Pobaruva, Datum_Dok, Rok, Danok1, Opis) VALUES
    (1, 1, 801, 1, 'F-100', 10, 1, '2026-12-01', '1200', '1', '000001', 1180, 0, '2026-12-01', 30, 180, 'Faktura za uslugi'),
    (2, 1, 803, 1, '', 10, 1, '2026-12-01', '1200', '1', '000001', 0, 500, '2026-12-05', 0, 0, 'Uplata po F-100'),
    (3, 1, 802, 1, 'D-7', 10, 1, '2026-12-01', '2200', '2', '000002', 0, 590, '2026-12-02', 15, 90, 'Faktura od dobavuvac');
INSERT INTO Zatv (AnId1, AnId2, Iznos, Iznos_Dev) VALUES (2, 1, 500, 500);
-- The invoice came from journal 10/1 (Odnadvor F): its summary posting on 1200 linked to it, and
-- the income posting on 7600.
UPDATE ANFINDOK SET Odnadvor = 'F' WHERE AnID = 1;
INSERT INTO GStav (GStID, Sifra_Nal, Broj_Nal, Datum_Nal, Datum_Dok, Sifra_OE, Kto_Anal, Dolzi, Pobaruva, OdKade, Sts_Kniz, KolkuVrski, RbrNalog, Opis, Opis2) VALUES
    (1, 10, 1, '2026-12-01', '2026-12-01', 1, '1200', 0, 0, 'V', 'N', 1, 0, '', 'F-100'),
    (2, 10, 1, '2026-12-01', '2026-12-01', NULL, '7600', 0, 1180, 'S', 'N', 0, 2, 'Prihod od uslugi', '');
INSERT INTO AvtVrski (GStID, AnID, RbrNalog, Dolzi) VALUES (1, 1, 1, 1180);

-- Payment orders (PodgVirman a-virman, IzvVirmani.PP): one row per order saved or printed, with
-- the ordering party's and the recipient's names of bank and accounts as they were printed. The
-- clients' first accounts (Ziro, Banka) are what an order takes by default.
CREATE TABLE Virmani (
    VirID INTEGER PRIMARY KEY AUTOINCREMENT,
    Sifra_Virman NVARCHAR(4), Sifra_Nal NVARCHAR(10), Sifra_Ban_Nal NVARCHAR(10), Sifra_Prim NVARCHAR(10), Sifra_Ban_Prim NVARCHAR(10),
    Pov_Nal NVARCHAR(30), Pov_Prim NVARCHAR(30), Banka_Nal NVARCHAR(60), Banka_Prim NVARCHAR(60), Ska_Nal NVARCHAR(30), Ska_Prim NVARCHAR(30),
    Iznos DECIMAL(18,2) DEFAULT 0, Cel NVARCHAR(100), Sifra NVARCHAR(3), Nacin NVARCHAR(2), Dat_Pec DATETIME, Dat_Dok DATETIME,
    Dat_Upl DATETIME, Dat_Val DATETIME, Broj_Db_Lk NVARCHAR(15), Budzet NVARCHAR(15), Uplatna NVARCHAR(11), Prihodna NVARCHAR(8),
    Sifra_Oe INT, Sifra_Dok INT, Broj_Dok INT, Prioritet NVARCHAR(2) DEFAULT ''
);
UPDATE Komint SET Ziro = '300-0000000011-11', Banka = 'Komercijalna banka' WHERE Sifra_Kup = '000001';
UPDATE Komint SET Ziro = '210-0000000022-22', Banka = 'Stopanska banka' WHERE Sifra_Kup = '000002';

-- Exchange differences (ObrKursniRazl a-kursnirazl): the foreign buyer 000003 with an export
-- invoice of 100 EUR (currency 978) at the rate 61.3, 6130 den. on 1200; at the exchange list's
-- 61.5 (KrsVaznost, seed/94) it is worth 6150. The differences are documents of the types 809
-- (buyers) and 810 (suppliers), in currency, outside the stock. The documents of 000003 are of
-- November, in a journal type of their own (40), so December's lists and journal 10 stay as they were.
INSERT INTO TipNal (Sifra_Nal, ImeNal, Knizi, SvojNal) VALUES (40, 'Nalog za izvoz', 'D', 'N');
INSERT INTO Nalozi (Sifra_Nal, Broj_Nal, Datum_Nal) VALUES (40, 1, '2026-11-01');
INSERT INTO BrNal (Sifra_Nal, Broj_Nal) VALUES ('40', '1');
INSERT INTO Komint (Sifra_Kup, ImeKup, Adresa, SMesto, Telefon, Danocen, Aktiven) VALUES ('000003', 'Partner GmbH', 'Hauptstrasse 1', 'Wien', '', '', 'D');
INSERT INTO TipDok (Sifra_dok, ImeDok, Sifra_Nal, NaslovDok, DaliMater, Dev, Plus_Minus, Vl_Izl, TipDok, Sifra_Za, DaliFin, DaliMarza, DaliFisc, ImaDanok, KoeKto) VALUES
    (805, 'Izvozna faktura', 10, 'FAKTURA', 'N', 'D', '+', 'I', '1', '1', 'D', 'N', 'N', 'N', '1200'),
    (809, 'Kursni razliki kupuvaci', 10, 'KURSNI RAZLIKI', 'N', 'D', '+', 'I', '1', '1', 'D', 'N', 'N', 'N', '1200'),
    (810, 'Kursni razliki dobavuvaci', 10, 'KURSNI RAZLIKI', 'N', 'D', '+', 'V', '1', '2', 'D', 'N', 'N', 'N', '2200');
INSERT INTO ANFINDOK (AnID, Sifra_OE, Sifra_Dok, Broj_Dok, BrojDok, Sifra_Nal, Broj_Nal, Datum_Nal, Kto, Sifra_Za, Sifra_Kup, Dolzi, Pobaruva, Dev_Dolzi, Kurs, KojaVal, Datum_Dok, Rok, Opis) VALUES
    (20, 1, 805, 1, 'E-1', 40, 1, '2026-11-01', '1200', '1', '000003', 6130, 0, 100, 61.3, '978', '2026-11-20', 30, 'Izvoz');

-- Financial approvals (ObrOdobrenija a-vnes_finodb, MaskFinOdobr a-poed-vnes_finodb): a credit of
-- the client's percentage (Komint.Uces) on an invoice paid in full within its term, as a document
-- of type 311 (SifDokOdob's default) whose items (StaOdobr) name the invoices it is given for.
-- Buyer 000003 takes 5%: invoice F-190 of 1180 (180 VAT) of 11-02 due in 30 days, paid on 11-20,
-- both of unit 2 (so unit 1's next document numbers stay as the other jobs expect).
UPDATE Komint SET Uces = 5 WHERE Sifra_Kup = '000003';
INSERT INTO TipDok (Sifra_dok, ImeDok, Sifra_Nal, NaslovDok, DaliMater, Dev, Plus_Minus, Vl_Izl, TipDok, Sifra_Za, DaliFin, DaliMarza, DaliFisc, ImaDanok, KoeKto) VALUES
    (311, 'Finansisko odobrenie', 10, 'FINANSISKO ODOBRENIE', 'N', 'N', '-', 'V', '1', '1', 'D', 'N', 'N', 'D', '1200');
INSERT INTO ANFINDOK (AnID, Sifra_OE, Sifra_Dok, Broj_Dok, BrojDok, Sifra_Nal, Broj_Nal, Datum_Nal, Kto, Sifra_Za, Sifra_Kup, Dolzi, Pobaruva, Datum_Dok, Rok, Danok1, Opis) VALUES
    (21, 2, 801, 90, 'F-190', 40, 1, '2026-11-01', '1200', '1', '000003', 1180, 0, '2026-11-02', 30, 180, 'Faktura 190'),
    (22, 2, 803, 90, '', 40, 1, '2026-11-01', '1200', '1', '000003', 0, 1180, '2026-11-20', 0, 0, 'Uplata po F-190');
INSERT INTO Zatv (AnId1, AnId2, Iznos, Iznos_Dev) VALUES (22, 21, 1180, 1180);
CREATE TABLE StaOdobr (AnID_Odob INT, AnID_Fak INT, POsn DECIMAL(9,2) DEFAULT 0, Proc_Odobr DECIMAL(9,2) DEFAULT 0,
    Iznos_Fra DECIMAL(18,2) DEFAULT 0, AnID_Upl INT);

-- A second cash book (31) whose statement 31/1 of 2026-12-02 is posted into the general ledger
-- (a-knzblag, ObrKnizBlag): buyer 000001 paid in 500 on its account 1200, goods for 200 were paid
-- out on 6600.
INSERT INTO TipNal (Sifra_Nal, ImeNal, Knizi, SvojNal, MoraSubAn, NorrelorDanok, NorrelorDanokDev, Kto_Blag, Kto_Anal_Def_Blag)
VALUES (31, 'Blagajna 2', 'D', 'D', 'D', 'N', 'N', '1020', '1200');
INSERT INTO Nalozi (Sifra_Nal, Broj_Nal, Datum_Nal) VALUES (31, 1, '2026-12-02');
INSERT INTO KasStav (Sifra_Nal, P_I, Broj_Dok, Broj_Nal, Dod_Datum, Kto_Anal, Sifra_Kup, Dolzi, Pobaruva, Opis, Sifra_OE)
VALUES (31, 'P', 1, 1, '2026-12-02', '1200', '000001', 500, 0, 'Uplata', 1), (31, 'I', 2, 1, '2026-12-02', '6600', NULL, 0, 200, 'Stoka', 1);

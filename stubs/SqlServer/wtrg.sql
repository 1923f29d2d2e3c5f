-- Stand-in for SQL Server: schema and seed of the "wtrg" database, run in SQLite at every
-- start of SqlServer.exe. Only the tables WTrgP's start path reads (modPrv.ZapocniSe through
-- Korisnik, PrivKor, MeniParam and TekParam to the main window), with values that keep the
-- program's default behaviour. Text columns compare case-insensitively, as in SQL Server.

-- Logins the server accepts, and the program's user codes (sp_NajdiKorisnikID).
CREATE TABLE Korisnici (
    Sifra_Kor INT PRIMARY KEY,
    Ime_Kor NVARCHAR(50) NOT NULL UNIQUE COLLATE NOCASE,
    Lozinka NVARCHAR(128) NOT NULL
);
INSERT INTO Korisnici (Sifra_Kor, Ime_Kor, Lozinka) VALUES (1, 'operator', 'lozinka');

-- Database roles of each user (SP_Kor_Grupa). Only db_owner and public: no group has its own
-- menu configuration, so the full menu is drawn.
CREATE TABLE Kor_Grupa (
    Sifra_Kor INT NOT NULL,
    Name NVARCHAR(128) NOT NULL COLLATE NOCASE
);
INSERT INTO Kor_Grupa (Sifra_Kor, Name) VALUES (1, 'public');
INSERT INTO Kor_Grupa (Sifra_Kor, Name) VALUES (1, 'db_owner');

-- Rights per operation code (SP_KOR_OPERACIJA). Operacija is a LIKE pattern; the exact code
-- wins over a pattern. 'D' = allowed. The operator may open every screen.
CREATE TABLE Kor_Operacija (
    Sifra_Kor INT NOT NULL,
    Operacija NVARCHAR(50) NOT NULL COLLATE NOCASE,
    Gener_Moze CHAR(1),
    Vnes CHAR(1),
    Izmena CHAR(1),
    Brisenje CHAR(1),
    Pregled CHAR(1)
);
INSERT INTO Kor_Operacija VALUES (1, '%', 'D', 'D', 'D', 'D', 'D');

-- Program settings: one row. Only the columns the start reads (ZapocniSe after
-- ZemiOdKonfigSQL, the menus, toolbar and tiles of the main window, and the single-column reads
-- TekParam.ZemiStr makes on the way), each with the value the program uses when the setting is
-- not made (TekParam.DefaultOpciiSQL). def_org '0' means no default unit; siranalkto 10 is
-- the fallback ZemiOdKonfigSQL puts for 0.
CREATE TABLE Konfig (
    kojafirma NVARCHAR(50),
    posebnimaskifirma NVARCHAR(50),
    imepret NVARCHAR(100),
    drzava NVARCHAR(10),
    unicode_fors NVARCHAR(1),
    fors_latin NVARCHAR(1),
    bojameni NVARCHAR(50),
    meni_sistem NVARCHAR(1),
    specmenimagsql NVARCHAR(50),
    sm_marza_tip_presm_spec INT,
    orgnezavis NVARCHAR(1),
    def_org NVARCHAR(10),
    siranalkto INT,
    fiskdrivflex NVARCHAR(50),
    itidali NVARCHAR(1),
    autoauto NVARCHAR(1),
    sifavtodel NVARCHAR(1),
    dodaj_mag_meni NVARCHAR(1),
    NajavaMetodIntegriran NVARCHAR(1),
    Paralelna_Baza NVARCHAR(50)
);
INSERT INTO Konfig VALUES ('', '', '', 'MK', '', '', '', '', '', 0, '', '0', 10, '', '', 'N', '', '', 'N', '');

-- Changes to the built-in menus (SELECT * FROM KonfMeni): none.
CREATE TABLE KonfMeni (
    podmeni NVARCHAR(50) COLLATE NOCASE,
    moznost NVARCHAR(50) COLLATE NOCASE,
    aktdane NVARCHAR(1),
    linijapred NVARCHAR(1),
    predmoznost NVARCHAR(50)
);

-- Document shortcuts by group for the MAG= menu (SELECT * FROM SkrDok where skrgrupa = ...).
CREATE TABLE SkrDok (
    skrgrupa NVARCHAR(20) COLLATE NOCASE,
    rbrmeni INT,
    skroznaka NVARCHAR(50)
);

-- Menu configuration per user group or per workstation mark (SP_Podigni_KonfMeniUser): none.
CREATE TABLE KonfMeniUser (
    Grupa_Kor NVARCHAR(128) COLLATE NOCASE,
    OznPC NVARCHAR(50) COLLATE NOCASE,
    Rbr INT,
    PodMeni NVARCHAR(50),
    Moznost NVARCHAR(50)
);

-- Privilege configuration (fx_daj_priv_konf). Fors_Meni other than 'A' or 'B' keeps the menus
-- and the login free of the privilege groups.
CREATE TABLE Priv_Konf (
    Fors_Meni NVARCHAR(1),
    Fors_User NVARCHAR(1)
);
INSERT INTO Priv_Konf VALUES ('N', 'N');

-- Privilege groups and their members (fx_Najdi_Grupa_Kor), used when Fors_Meni is 'A'.
CREATE TABLE Priv_GrKor (
    Sifra_GrKor NVARCHAR(20) PRIMARY KEY COLLATE NOCASE,
    Opis NVARCHAR(100),
    Moze_Najava NVARCHAR(1)
);
INSERT INTO Priv_GrKor VALUES ('ADMIN', 'Administratori', 'D');
CREATE TABLE Priv_GrKor_User (
    NIme_User NVARCHAR(50) COLLATE NOCASE,
    Sifra_GrKor NVARCHAR(20) COLLATE NOCASE
);
INSERT INTO Priv_GrKor_User VALUES ('operator', 'ADMIN');

-- Privileges per user (fx_DajUserPrivil), e.g. TipPrivil 'MeniSistem' names a menu in
-- Priv_Meni: none.
CREATE TABLE Priv_User (
    NIme_User NVARCHAR(50) COLLATE NOCASE,
    TipPrivil NVARCHAR(20) COLLATE NOCASE,
    ImePrivil NVARCHAR(50) COLLATE NOCASE,
    PrivilSodrz NVARCHAR(50),
    Param1 NVARCHAR(50), Param2 NVARCHAR(50), Param3 NVARCHAR(50), Param4 NVARCHAR(50),
    Param5 NVARCHAR(50), Param6 NVARCHAR(50), Param7 NVARCHAR(50),
    dParam1 DECIMAL(18,4), dParam2 DECIMAL(18,4), dParam3 DECIMAL(18,4)
);

-- Menus by menu code (FX_DajUserMeni): none.
CREATE TABLE Priv_Meni (
    Sifra_Meni NVARCHAR(20) COLLATE NOCASE,
    Rbr INT,
    PodMeni NVARCHAR(50),
    Moznost NVARCHAR(50)
);

-- Custom paper sizes (sp_DaliPecatimeCustom): none, so printing keeps the standard sizes.
CREATE TABLE CustomPaper (
    Ime NVARCHAR(50),
    Sirina DECIMAL(9,2),
    Visina DECIMAL(9,2)
);

-- Loyalty card holders (Excel import a-excel-kartkor: sp_ProveriMaticen, SP_ZacuvajKartKor): none.
CREATE TABLE KartKor (
    Sifra_OE INT,
    Sifra_Kor NVARCHAR(20),
    ImeKor NVARCHAR(100),
    SMesto NVARCHAR(50),
    LK NVARCHAR(20),
    Aktiven NCHAR(1),
    Nov_Limit DECIMAL(18,2),
    Sifra_Kup NVARCHAR(10),
    Sifra_TipKartKor NVARCHAR(10)
);

-- Clients (.dbf import a-prevz-od-baza: SP_ZacuvajKomint): none.
CREATE TABLE Komint (
    Sifra_Kup NVARCHAR(10),
    ImeKup NVARCHAR(100),
    Adresa NVARCHAR(100),
    SMesto NVARCHAR(50),
    Telefon NVARCHAR(30),
    Danocen NVARCHAR(30)
);

-- Articles (KatArt) and document items (Stavr) for the item card a-kartart (sp_stavr_kart_art):
-- one article with two receipts and an invoice in warehouse 1.
CREATE TABLE KatArt (
    Sifra_Art NVARCHAR(20) PRIMARY KEY COLLATE NOCASE,
    ImeArt NVARCHAR(100),
    EdMera NVARCHAR(10)
);
INSERT INTO KatArt VALUES ('001001', 'Brasno T-400 1kg', 'kg');
-- Document items (sp_ZacuvajStavr writes one row per item of a Dokr header, DokrID; the columns
-- are its parameters). Kolic carries the type's sign (Plus_Minus '-' = a reversal, negative);
-- VlIzl 'V' in, 'I' out. Cena is the document price (DokCena), as the item card reads it.
CREATE TABLE Stavr (
    DokID INTEGER PRIMARY KEY,
    DokrID INT,
    Sifra_OE INT,
    Sifra_Dok NVARCHAR(10) COLLATE NOCASE,
    Broj_Dok INT,
    Sifra_Prim INT,
    Imadodatna NVARCHAR(1),
    RBr INT,
    Datum_Dok DATETIME,
    Sifra_Art NVARCHAR(20) COLLATE NOCASE,
    Sifra_Kup NVARCHAR(10),
    VlIzl NCHAR(1),
    Kolic DECIMAL(18,4),
    Cena DECIMAL(18,4),
    DokCena DECIMAL(18,6), MagCena DECIMAL(18,6), NabCena DECIMAL(18,6), POsn DECIMAL(9,2), POsnPren DECIMAL(9,2),
    PTar NVARCHAR(3), Uces DECIMAL(9,4), DanDokCena NVARCHAR(1), DanMagCena NVARCHAR(1), CenaIznos NVARCHAR(1),
    Kod_Danok NVARCHAR(1), Tros NVARCHAR(1), KontrSer NVARCHAR(50), ImeMat NVARCHAR(100), EdMera NVARCHAR(10),
    Dobav NVARCHAR(10), KaloProc DECIMAL(9,4), Sifra_CRR INT, UcesOsn INT, UcesKol INT, UcesDod INT, Proc_Rand INT,
    Alt_Kolic DECIMAL(18,4), TrsCena DECIMAL(18,6), NabCenaZadad NVARCHAR(1), BrAmbal INT, NarID NVARCHAR(20),
    TokenKontr NVARCHAR(50), Sifra_Art_Paket NVARCHAR(20), Kolku_Akcii INT, LotBr NVARCHAR(30)
);
INSERT INTO Stavr (DokID, Sifra_OE, Sifra_Dok, Broj_Dok, Datum_Dok, Sifra_Art, Sifra_Kup, VlIzl, Kolic, Cena) VALUES (1, 1, 'PRI', 3, '2026-11-02', '001001', NULL, 'V', 100, 38.5);
INSERT INTO Stavr (DokID, Sifra_OE, Sifra_Dok, Broj_Dok, Datum_Dok, Sifra_Art, Sifra_Kup, VlIzl, Kolic, Cena) VALUES (2, 1, 'PRI', 5, '2026-11-20', '001001', NULL, 'V', 50, 39);
INSERT INTO Stavr (DokID, Sifra_OE, Sifra_Dok, Broj_Dok, Datum_Dok, Sifra_Art, Sifra_Kup, VlIzl, Kolic, Cena) VALUES (3, 1, 'FAK', 17, '2026-12-01', '001001', NULL, 'I', 30, 55);

-- Operators (a-operatori: SP_lkpSleden_Operatori): none.
CREATE TABLE Operatori (
    Sifra_Oper NVARCHAR(10) PRIMARY KEY COLLATE NOCASE,
    Ime_Oper NVARCHAR(50)
);

-- Projects (a-proekt: SP_lkpSleden_MK): none.
CREATE TABLE Proekt (
    Broj_Proekt NVARCHAR(10) PRIMARY KEY COLLATE NOCASE,
    ImeProekt NVARCHAR(100)
);

-- E-mail addresses of clients (a-mail_jalvarex reads Komint.EMail): none.
ALTER TABLE Komint ADD COLUMN EMail NVARCHAR(100);
-- The buyer that the import screens' lookups find (SP_lkpSleden_Komint).
INSERT INTO Komint (Sifra_Kup, ImeKup, Adresa, SMesto, Telefon, Danocen) VALUES ('000001', 'Kupuvac', '', 'Skopje', '', '');

-- Screens of menu codes a-smeni .. a-preglprod_akcii (empty: each screen opens with no record).
-- Shifts (MaskSmeni: SELECT MAX(Sifra_Smena), SP_lkpSleden_Smeni).
CREATE TABLE Smeni (
    Sifra_Smena NVARCHAR(2) PRIMARY KEY COLLATE NOCASE,
    Ime_Smena NVARCHAR(30),
    Aktivna NVARCHAR(1)
);
-- Points of sale (MaskProdMest, SP_lkpSleden_ProdMest).
CREATE TABLE ProdMest (
    Sifra_Mest NVARCHAR(6) PRIMARY KEY COLLATE NOCASE,
    Opis NVARCHAR(100)
);
-- Types of periodic price lists (MaskTipPerCenovnik, SP_lkpSleden_TipPerCenovnik).
CREATE TABLE TipPerCenovnik (
    Sifra_TipC NVARCHAR(4) PRIMARY KEY COLLATE NOCASE,
    ImeTipC NVARCHAR(100)
);
-- Diary of activities (MaskDnevAkt, SP_lkpSleden_Dnevnik).
CREATE TABLE Dnevnik (
    IdDnevnik INT PRIMARY KEY,
    OpisAkt NVARCHAR(100)
);
-- Payment orders abroad (MaskDoznaki, SP_lkpSleden_Doznaki).
CREATE TABLE Doznaki (
    Broj_Doznaka INT PRIMARY KEY,
    Opis NVARCHAR(100)
);
-- Shelf-label lists (MaskKLista: SELECT MAX(BROJ) FROM KListaD).
CREATE TABLE KListaD (
    Broj INT
);
-- Last journal number per journal type (ObrOdobrenija: SELECT Broj_Nal FROM BrNal).
CREATE TABLE BrNal (
    Sifra_Nal NVARCHAR(10) PRIMARY KEY COLLATE NOCASE,
    Broj_Nal NVARCHAR(10)
);
-- What category lists are kept by (MaskKatAsortListi needs two letters): G groups, A articles.
ALTER TABLE Konfig ADD COLUMN KatAsortPoSto NVARCHAR(2);
UPDATE Konfig SET KatAsortPoSto = 'GA';
-- Whether the diary's activity types are entered as codes ("S") or as text (MaskDnevAkt): text.
ALTER TABLE Konfig ADD COLUMN tipdnevsifra NVARCHAR(1) DEFAULT '';

-- Card types (SP_lkpSleden_TipKartKor): one.
CREATE TABLE TipKartKor (
    Sifra_TipKartKor NVARCHAR(10),
    Ime_TipKartKor NVARCHAR(50)
);
INSERT INTO TipKartKor VALUES ('0008', 'Kartica na kupuvac');

-- Transfers between sites (PrefDokVoDrFirma, PrefCentrala): which master data and which documents
-- go from which site to which. None, so every transfer option stays open.
CREATE TABLE KonfNasObjMatic (
    Tabela NVARCHAR(30),
    Izvor NVARCHAR(30),
    PrenosVoObj NVARCHAR(200),
    Turni NCHAR(1),
    Vleci NCHAR(1),
    Sinhr_Bris NCHAR(1),
    OdmaPrenos NCHAR(1)
);
CREATE TABLE KonfDokPrenos (
    Tabela NVARCHAR(30),
    ISifra_oe INT,
    ISifra_dok INT,
    ISifra_Kup NVARCHAR(10),
    ISifra_Obj INT,
    Izvor NVARCHAR(30),
    PrenosVoObj NVARCHAR(200),
    Turni NCHAR(1),
    Vleci NCHAR(1),
    PSifra_Oe INT,
    PSifra_Dok INT,
    PSifra_Kup NVARCHAR(10),
    PGolMal NCHAR(1),
    PImeBaza NVARCHAR(50),
    PUrl NVARCHAR(200)
);

-- Menu screens of MeniDef's first third (MeniAktTests), empty: each opens with no record.
-- Stock counts (BazaPopis.NajdiPoslPopis: the latest count's unit and date).
CREATE TABLE Popis (
    IDPopis INT PRIMARY KEY,
    Sifra_Oe INT,
    Datum DATETIME
);
-- System event log (PodgPregledLog: the log names).
CREATE TABLE OpstLog (
    ImeLog NVARCHAR(50)
);
-- Trade book (BazaKnigaTrg.SledenBroj: MAX(InterenBr)).
CREATE TABLE KnigaTrg (
    InterenBr INT
);
-- Org units, document types and journal types (BazaPrivOrgTip reads each through
-- sp_Matic_Pregled; MaskPrivOrgTip needs at least one row of each): one of each.
CREATE TABLE IF NOT EXISTS OrgEd (
    Sifra_oe INT PRIMARY KEY,
    Imeorg NVARCHAR(40)
);
INSERT INTO OrgEd (Sifra_oe, Imeorg) VALUES (1, 'Centrala');
CREATE TABLE IF NOT EXISTS TipDok (
    Sifra_dok INT PRIMARY KEY,
    Imedok NVARCHAR(40)
);
INSERT INTO TipDok (Sifra_dok, Imedok) VALUES (10, 'Faktura');
CREATE TABLE IF NOT EXISTS TipNal (
    Sifra_nal NVARCHAR(3) PRIMARY KEY,
    Imenal NVARCHAR(40)
);
INSERT INTO TipNal (Sifra_nal, Imenal) VALUES ('10', 'Nalog');

-- Stand-in for SQL Server, seed part of the settings, users, inventory and service screens
-- (menu Pocetno): privileges of the database roles, the password change, price configuration,
-- stock counts and the system event log.

-- A second login, member of the role 'prodavaci'; of its own it may only change its password
-- (Kor_Operacija), everything else only as a role's privileges (Privilegii) grant.
INSERT INTO Korisnici (Sifra_Kor, Ime_Kor, Lozinka) VALUES (2, 'prodavac', 'prodavac');
INSERT INTO Kor_Operacija VALUES (2, 'a-password', 'D', 'D', 'D', 'D', 'D');
INSERT INTO Kor_Grupa (Sifra_Kor, Name) VALUES (2, 'public');
INSERT INTO Kor_Grupa (Sifra_Kor, Name) VALUES (2, 'prodavaci');

-- The menu operations and their default right (SP_KOR_NAJAVA writes them, a-prevz_oper;
-- sp_PodigniOperaciiSite reads them): none until taken over.
CREATE TABLE Operacii (
    Operacija NVARCHAR(50) PRIMARY KEY COLLATE NOCASE,
    Opis NVARCHAR(100),
    Dozv_Def NVARCHAR(1)
);
-- Rights of a role per operation (a-privil). Gener_Moze 'D' all, 'N' none, '' the four flags.
CREATE TABLE Privilegii (
    Sifra_GrKor NVARCHAR(128) NOT NULL COLLATE NOCASE,
    Operacija NVARCHAR(50) NOT NULL COLLATE NOCASE,
    Gener_Moze NVARCHAR(1), Vnes NVARCHAR(1), Izmena NVARCHAR(1), Brisenje NVARCHAR(1), Pregled NVARCHAR(1)
);

-- sp_password: inserting here refuses the change (SQLite raises errors only in triggers).
CREATE TABLE sp_password_Odbieno (Login NVARCHAR(128));
CREATE TRIGGER sp_password_Odbieno_Greska BEFORE INSERT ON sp_password_Odbieno
BEGIN SELECT RAISE(ABORT, 'Old (current) password incorrect for user. The password was not changed.'); END;

-- Which prices a document type / unit / receiving unit may use and change (a-konfceni).
CREATE TABLE KonfCeni (
    sifra_dok INT, sifra_oe INT, sifra_prim INT,
    dalimoze NVARCHAR(1), kojacena NVARCHAR(10), kojacenam NVARCHAR(10), vlezicena NVARCHAR(1), vlezicena1 NVARCHAR(1)
);

-- Stock-count headers (a-popis): the columns BazaPopis reads and writes.
ALTER TABLE Popis ADD COLUMN Opis NVARCHAR(100);
ALTER TABLE Popis ADD COLUMN Celosen NVARCHAR(1);
ALTER TABLE Popis ADD COLUMN Zatvoren NVARCHAR(1);
ALTER TABLE Popis ADD COLUMN Izmenet NVARCHAR(1);
ALTER TABLE Popis ADD COLUMN Sifra_dokK INT;
ALTER TABLE Popis ADD COLUMN Sifra_dokV INT;
ALTER TABLE Popis ADD COLUMN Broj_dok_k INT;
ALTER TABLE Popis ADD COLUMN Broj_dok_v INT;
ALTER TABLE Popis ADD COLUMN Sifra_Kup NVARCHAR(10);
-- Count sheets (a-lpopis, a-genpop): counted quantity per article, sheet Broj of count IDPopis.
CREATE TABLE LPopis (
    IDPopis INT NOT NULL, Broj INT NOT NULL, Rbr INT, Sifra_art NVARCHAR(20) COLLATE NOCASE, Popis DECIMAL(18,4),
    KontrSer NVARCHAR(30), Sifra_Boja NVARCHAR(10), Sifra_Velic NVARCHAR(10), TipUred NVARCHAR(1)
);

-- System event log (a-log): events the server's jobs and SP_ZacuvajLog store.
ALTER TABLE OpstLog ADD COLUMN Korisnik NVARCHAR(50);
ALTER TABLE OpstLog ADD COLUMN Koga DATETIME;
ALTER TABLE OpstLog ADD COLUMN Izvor NVARCHAR(50);
ALTER TABLE OpstLog ADD COLUMN Tekst NVARCHAR(500);
ALTER TABLE OpstLog ADD COLUMN Kod NVARCHAR(20);
ALTER TABLE OpstLog ADD COLUMN Tip NVARCHAR(10);
-- Three events of today (the screen shows the current year up to today).
INSERT INTO OpstLog VALUES ('Prenos', 'operator', datetime('now', 'localtime', 'start of day', '+8 hours'), 'PrefDok', 'Preneseni 12 dokumenti', '0', 'INFO');
INSERT INTO OpstLog VALUES ('Prenos', 'operator', datetime('now', 'localtime', 'start of day', '+8 hours', '+90 seconds'), 'PrefDok', 'Centralata ne odgovara', '17', 'ERR');
INSERT INTO OpstLog VALUES ('Backup', 'operator', datetime('now', 'localtime', 'start of day', '+7 hours'), 'BackupBaza', 'Snimena bazata', '0', 'INFO');

-- Two stock counts of unit 1: one with a counted sheet (sheet 1, two articles), and one still
-- without sheets, which a-genpop fills from the stock.
INSERT INTO Popis (IDPopis, Sifra_Oe, Datum, Opis, Celosen, Zatvoren, Izmenet, Broj_dok_k, Broj_dok_v)
VALUES (1, 1, '2026-11-30', 'Popis na krajot na mesecot', 'D', 'N', 'N', 0, 0),
       (2, 1, '2026-12-10', 'Vonreden popis', 'D', 'N', 'N', 0, 0);
INSERT INTO LPopis (IDPopis, Broj, Rbr, Sifra_art, Popis) VALUES (1, 1, 1, '001001', 118), (1, 1, 2, '001002', 40);

-- Document counters (BrDok): the last number per unit and document type, kept up as documents
-- (Dokr, ANFINDOK) are stored; a-sledenbrdok sets one, sp_PodigniBrDok proposes the next.
CREATE TABLE BrDok (Sifra_OE INT NOT NULL, Sifra_Dok INT NOT NULL, Broj_Dok INT, PRIMARY KEY (Sifra_OE, Sifra_Dok));
INSERT INTO BrDok SELECT Oe, Dok, MAX(Br) FROM (SELECT Sifra_oe AS Oe, Sifra_dok AS Dok, Broj_dok AS Br FROM Dokr
    UNION ALL SELECT Sifra_OE, Sifra_Dok, Broj_Dok FROM ANFINDOK) GROUP BY Oe, Dok;
CREATE TRIGGER BrDok_Dokr AFTER INSERT ON Dokr BEGIN
    INSERT OR IGNORE INTO BrDok VALUES (NEW.Sifra_oe, NEW.Sifra_dok, 0);
    UPDATE BrDok SET Broj_Dok = NEW.Broj_dok WHERE Sifra_OE = NEW.Sifra_oe AND Sifra_Dok = NEW.Sifra_dok AND IFNULL(Broj_Dok, 0) < NEW.Broj_dok;
END;
CREATE TRIGGER BrDok_ANFINDOK AFTER INSERT ON ANFINDOK BEGIN
    INSERT OR IGNORE INTO BrDok VALUES (NEW.Sifra_OE, NEW.Sifra_Dok, 0);
    UPDATE BrDok SET Broj_Dok = NEW.Broj_Dok WHERE Sifra_OE = NEW.Sifra_OE AND Sifra_Dok = NEW.Sifra_Dok AND IFNULL(Broj_Dok, 0) < NEW.Broj_Dok;
END;
-- The surplus document 992/1 of unit 1's count of last year, not yet posted, and its financial
-- document, posted in journal 10/5 (a-postav-brnal copies the journal number to the goods
-- document). Dated before the other areas' documents, so their analyses of this year leave it out.
INSERT INTO Dokr (Sifra_oe, Sifra_dok, Broj_dok, VlIzl, Sifra_Za, Datum_dok, Opis, DanDokCena, Pec_Fisc)
VALUES (1, 992, 1, 'V', '2', '2025-12-31', 'Visok po popis', 'N', 0);
INSERT INTO ANFINDOK (Sifra_OE, Sifra_Dok, Broj_Dok, Sifra_Nal, Broj_Nal, Datum_Nal, Sifra_Za, Datum_Dok, Opis)
VALUES (1, 992, 1, 10, 5, '2025-12-31', '2', '2025-12-31', 'Visok po popis');

-- Privilege concepts (a-priv-koncept) are kept per role as well.
ALTER TABLE PrivKoncept ADD COLUMN Sifra_GrKor NVARCHAR(128) COLLATE NOCASE;
ALTER TABLE PrivKoncept ADD COLUMN GrOrgF12Art;
-- Filter privileges of a user (a-privfilt_oper) by type, subtype and menu option; the types the
-- program knows (PrivKor.TipoviPrivil) and the logins to give them to.
ALTER TABLE Priv_User ADD COLUMN PodTipPrivil NVARCHAR(20);
ALTER TABLE Priv_User ADD COLUMN OpcMeni NVARCHAR(30);
CREATE VIEW lkp_PrivFiltTipPrivil AS SELECT 'MeniSistem' AS Sifra, 'Meni na sistemot' AS Ime, '' AS Ime2;
CREATE VIEW lkp_DBUSERS AS SELECT Ime_Kor AS Sifra, Ime_Kor AS Ime, '' AS Ime2 FROM Korisnici;

-- Limits of entering documents (a-konfdat, sp_ZacuvajKonfDat): one row. Once sp_Kreiraj_Constraints
-- has put them in force (Ogranicuva 'D'), a goods document dated up to the closing date is refused.
CREATE TABLE KonfDat (Delov_God INT, Zatvoreno_Do DATETIME, Idni_Denovi_Nal INT, Idni_Denovi_Dok INT,
    Idni_Denovi_Nar INT, MestoIsporaka NVARCHAR(100), Ogranicuva NVARCHAR(1));
CREATE TRIGGER KonfDat_Dokr BEFORE INSERT ON Dokr
WHEN EXISTS (SELECT 1 FROM KonfDat WHERE Ogranicuva = 'D' AND date(NEW.Datum_dok) <= date(Zatvoreno_Do))
BEGIN SELECT RAISE(ABORT, 'The INSERT statement conflicted with the CHECK constraint "CK_Dokr_Zatvoreno_Do".'); END;

-- Articles a group of units may work with (a-dozvorgart), by the kind Konfig tip_dozvorgart names:
-- groups (GR), subgroups (PODG), a division (DR1-DR5, Tuga_Sini) or code ranges (SIF).
CREATE TABLE DozvOrgArt (Sif_GrOrg NVARCHAR(6) COLLATE NOCASE, Sifra_Gr NVARCHAR(10), Sifra_Podg NVARCHAR(10),
    Tuga_Sini NVARCHAR(10), Sifra_Od NVARCHAR(20), Sifra_Do NVARCHAR(20));
-- Journal 10/5, where the count's surplus document is posted (a-prombrnal may make it the current one).
INSERT INTO Nalozi (Sifra_Nal, Broj_Nal, Datum_Nal) VALUES (10, 5, '2025-12-31');
-- ObrPromBrNal sets BrNal.Datum_Nal from text 'MM/dd/yyyy' (Konv.VoSqlDat), which SQL Server turns
-- into a date as it stores it; so here.
CREATE TRIGGER BrNal_Datum AFTER UPDATE OF Datum_Nal ON BrNal WHEN NEW.Datum_Nal LIKE '__/__/____'
BEGIN UPDATE BrNal SET Datum_Nal = substr(NEW.Datum_Nal, 7, 4) || '-' || substr(NEW.Datum_Nal, 1, 2) || '-' || substr(NEW.Datum_Nal, 4, 2) WHERE Sifra_Nal = NEW.Sifra_Nal; END;
-- Whether a goods document went into a recapitulation journal; reopening its posting
-- (a-otvkniz) clears it with the journal number.
ALTER TABLE Dokr ADD COLUMN VoRekap NVARCHAR(1);

-- Changes of an article's location (a-art_promlok, sp_PreglKatLokProm): old and new location, when,
-- on which document or why, and the partner of that document.
CREATE TABLE KatLokProm (Sifra_Art NVARCHAR(20) COLLATE NOCASE, Stara_Lok NVARCHAR(20), Nova_Lok NVARCHAR(20),
    Datum DATETIME, Opis_Dok NVARCHAR(50), Sifra_Kup NVARCHAR(10));
INSERT INTO KatLokProm VALUES ('001001', '', 'A-01', '2026-03-02', 'priem 10/1', '000001'),
    ('001001', 'A-01', 'B-02', '2026-11-20', 'promena', NULL),
    ('002001', 'A-01', 'B-02', '2026-11-21', 'promena', NULL);

-- Letterhead and print layout per form type, unit and document type (a-prom_logo; 0 = any): the
-- columns BazaIzmLogo writes and reads besides those of the forms' print settings.
ALTER TABLE Logo ADD COLUMN TipObr; ALTER TABLE Logo ADD COLUMN Sifra_OE INT;
ALTER TABLE Logo ADD COLUMN Sifra_Dok INT; ALTER TABLE Logo ADD COLUMN ImeFile;
ALTER TABLE Logo ADD COLUMN SirinaLogo; ALTER TABLE Logo ADD COLUMN VisinaLogo;
ALTER TABLE Logo ADD COLUMN LeftLogo; ALTER TABLE Logo ADD COLUMN TopLogo;
ALTER TABLE Logo ADD COLUMN Telefon; ALTER TABLE Logo ADD COLUMN ImePret; ALTER TABLE Logo ADD COLUMN Banka;
ALTER TABLE Logo ADD COLUMN Mesto; ALTER TABLE Logo ADD COLUMN Adresa; ALTER TABLE Logo ADD COLUMN Ziro;
ALTER TABLE Logo ADD COLUMN DDVBroj; ALTER TABLE Logo ADD COLUMN EMail; ALTER TABLE Logo ADD COLUMN LeftOff;
ALTER TABLE Logo ADD COLUMN TextDolu1; ALTER TABLE Logo ADD COLUMN TextDolu2;
ALTER TABLE Logo ADD COLUMN TextDolu3; ALTER TABLE Logo ADD COLUMN SpecFormaTekst;
ALTER TABLE Logo ADD COLUMN TextDolu4; ALTER TABLE Logo ADD COLUMN TextDolu5;
ALTER TABLE Logo ADD COLUMN TextDolu6; ALTER TABLE Logo ADD COLUMN TextDolu7;
ALTER TABLE Logo ADD COLUMN FontI_ImePret; ALTER TABLE Logo ADD COLUMN FontSi_ImePret;
ALTER TABLE Logo ADD COLUMN FontSt_ImePret; ALTER TABLE Logo ADD COLUMN FontI_Nsl;
ALTER TABLE Logo ADD COLUMN FontSi_Nsl; ALTER TABLE Logo ADD COLUMN FontSt_Nsl;
ALTER TABLE Logo ADD COLUMN FontI_EMail; ALTER TABLE Logo ADD COLUMN FontSi_EMail;
ALTER TABLE Logo ADD COLUMN FontSt_EMail; ALTER TABLE Logo ADD COLUMN FontI_Komint;
ALTER TABLE Logo ADD COLUMN FontSi_Komint; ALTER TABLE Logo ADD COLUMN FontSt_Komint;
ALTER TABLE Logo ADD COLUMN TopKomint; ALTER TABLE Logo ADD COLUMN LeftKomint;
ALTER TABLE Logo ADD COLUMN SirinaKomint; ALTER TABLE Logo ADD COLUMN VisinaKomint;
ALTER TABLE Logo ADD COLUMN FontI_SlTekst; ALTER TABLE Logo ADD COLUMN FontSi_SlTekst;
ALTER TABLE Logo ADD COLUMN FontSt_SlTekst; ALTER TABLE Logo ADD COLUMN TopSlTekst;
ALTER TABLE Logo ADD COLUMN LeftSlTekst; ALTER TABLE Logo ADD COLUMN SirinaSlTekst;
ALTER TABLE Logo ADD COLUMN VisinaSlTekst; ALTER TABLE Logo ADD COLUMN FontI_Dospeva;
ALTER TABLE Logo ADD COLUMN FontSi_Dospeva; ALTER TABLE Logo ADD COLUMN FontSt_Dospeva;
ALTER TABLE Logo ADD COLUMN FontI_Dolu1; ALTER TABLE Logo ADD COLUMN FontSi_Dolu1;
ALTER TABLE Logo ADD COLUMN FontSt_Dolu1; ALTER TABLE Logo ADD COLUMN FontI_Dolu2;
ALTER TABLE Logo ADD COLUMN FontSi_Dolu2; ALTER TABLE Logo ADD COLUMN FontSt_Dolu2;
ALTER TABLE Logo ADD COLUMN LeftDolu4; ALTER TABLE Logo ADD COLUMN TopDolu4;
ALTER TABLE Logo ADD COLUMN LeftDolu5; ALTER TABLE Logo ADD COLUMN TopDolu5;
ALTER TABLE Logo ADD COLUMN LeftDolu6; ALTER TABLE Logo ADD COLUMN TopDolu6;
ALTER TABLE Logo ADD COLUMN LeftDolu7; ALTER TABLE Logo ADD COLUMN TopDolu7;
ALTER TABLE Logo ADD COLUMN PatnikDaNe; ALTER TABLE Logo ADD COLUMN PrikBarKod;
ALTER TABLE Logo ADD COLUMN VisMemoGore; ALTER TABLE Logo ADD COLUMN VisMemoDolu;
ALTER TABLE Logo ADD COLUMN LeftDopTxt; ALTER TABLE Logo ADD COLUMN TopDopTxt;
ALTER TABLE Logo ADD COLUMN Podr; ALTER TABLE Logo ADD COLUMN PrikAltImeKup;
ALTER TABLE Logo ADD COLUMN PaperSize;

-- The posting of documents (a-azurdok) takes the VAT rates in force today by their period.
ALTER TABLE DDVStapki ADD COLUMN Datum_Od DATETIME; ALTER TABLE DDVStapki ADD COLUMN Datum_Do DATETIME;
UPDATE DDVStapki SET Datum_Od = Od_Datum, Datum_Do = '9999-12-31';
-- A goods receipt of unit 2 from a supplier not yet posted (a-azurdok posts it into the current
-- journal of its type and makes its financial document on the supplier account 2200); dated last
-- year like the count's documents, so the analyses of this year leave it out.
UPDATE TipDok SET KoeKto = '2200' WHERE Sifra_dok = 20;
INSERT INTO Dokr (Sifra_oe, Sifra_dok, Broj_dok, VlIzl, Sifra_Za, Sifra_Kup, Datum_dok, Opis, DanDokCena, Toc200, Danok1, Rok)
VALUES (2, 20, 2, 'V', '2', '000002', '2025-12-20', 'Priem od dobavuvac', 'N', 1180, 180, 15);

-- Automatic accounting (Konfig daliavtkont D, a-azurdok): the rules of a document group (TipDok
-- Sif_GrDok) for a group of units (GrOrg/SGrOrg), optionally by receiving group: each rule posts
-- one amount of the document (KojIznos) on an account, debit (DP D) or credit (P), into journal
-- type Sifra_Nal; whether the account is a client's (DaliKupuv), per unit (DaliOrg) or by division
-- is the account's own (Anal). The receipts (20) of group KNIZ (unit 2): goods 6600 and input VAT
-- 1300 owed, the supplier's account of the document (Kto_OdDok D) credited with its total.
CREATE TABLE AvtKont (Sif_GrOrg NVARCHAR(6) COLLATE NOCASE, Sif_GrDok NVARCHAR(10) COLLATE NOCASE,
    Sif_GrOrg_Prima NVARCHAR(6) COLLATE NOCASE, Rbr INT, Sifra_Nal INT, Kto_Anal NVARCHAR(10), DP NCHAR(1),
    Kumul NCHAR(1) DEFAULT 'N', FillRazl NCHAR(1) DEFAULT 'N', POsn DECIMAL(9,2) DEFAULT 0, KojIznos NVARCHAR(30),
    Plus_Minus NCHAR(1) DEFAULT '+', OrgEd_OdPrima NCHAR(1) DEFAULT 'N', Kto_OdDok NCHAR(1) DEFAULT 'N', Knizi_VoOE NVARCHAR(10),
    Po_Art_Kto NCHAR(1) DEFAULT 'N');
-- Accounts of articles mapped to posting accounts per rule account (none).
CREATE TABLE AvtKontArtMap (Kto_Anal_OdAvtKont NVARCHAR(10), Kto_Anal_Art NVARCHAR(10), Kto_Anal_Kniz NVARCHAR(10));
CREATE TABLE IF NOT EXISTS SGrOrg (Sif_GrOrg NVARCHAR(6) COLLATE NOCASE, Sifra_OE INT);
INSERT INTO GrOrg (Sif_GrOrg, Ime_GrOrg, Aktivna) VALUES ('KNIZ', 'Knizenje magacin', 'D');
INSERT INTO SGrOrg (Sif_GrOrg, Sifra_OE) VALUES ('KNIZ', 2);
UPDATE TipDok SET Sif_GrDok = 'PRIEM' WHERE Sifra_dok = 20;
INSERT INTO Anal (Kto_Anal, ImeAnal, Kto_Sint) VALUES ('1300', 'DDV vo vleznite fakturi', '130'), ('6600', 'Stoki vo magacin', '660');
INSERT INTO AvtKont (Sif_GrOrg, Sif_GrDok, Rbr, Sifra_Nal, Kto_Anal, DP, KojIznos, Kto_OdDok) VALUES
    ('KNIZ', 'PRIEM', 1, 10, '6600', 'D', 'dok-netobezddv', 'N'),
    ('KNIZ', 'PRIEM', 2, 10, '1300', 'D', 'dok-ddv', 'N'),
    ('KNIZ', 'PRIEM', 3, 10, '2200', 'P', 'fin-iznos', 'D');
-- Receipt 20/3 of unit 2: 10 pieces at 100 without VAT, 18% (1000 + 180).
INSERT INTO Dokr (Sifra_oe, Sifra_dok, Broj_dok, VlIzl, Sifra_Za, Sifra_Kup, Kto, Datum_dok, Opis, DanDokCena, Toc200, Danok1, Rok)
VALUES (2, 20, 3, 'V', '2', '000002', '2200', '2025-12-21', 'Priem so avt. kontiranje', 'N', 1180, 180, 15);
INSERT INTO Stavr (DokrID, Sifra_OE, Sifra_Dok, Broj_Dok, RBr, Datum_Dok, Sifra_Art, VlIzl, Kolic, Cena, DokCena, MagCena, NabCena, POsn, DanDokCena, DanMagCena)
SELECT DokrID, 2, '20', 3, 1, '2025-12-21', '001001', 'V', 10, 100, 100, 100, 100, 18, 'N', 'N' FROM Dokr WHERE Sifra_oe = 2 AND Sifra_dok = 20 AND Broj_dok = 3;

-- Leftovers (RaznoTests): the markets (a-mark) of the Други мат.ознаки menu, empty;
-- Matic_* views for sp_PodigniMatic and SP_BrisiMatic.
CREATE TABLE Marketi (
    Sifra_Mark NVARCHAR(6) PRIMARY KEY COLLATE NOCASE, ImeMark NVARCHAR(50), ID_Server NVARCHAR(50),
    Ime_Baza NVARCHAR(50), Br_Vraboteni INT DEFAULT 0, Metri_Kvadr INT DEFAULT 0
);
CREATE VIEW Matic_Marketi AS SELECT *, Sifra_Mark AS Kluc FROM Marketi;
CREATE TRIGGER Matic_Marketi_Brisi INSTEAD OF DELETE ON Matic_Marketi BEGIN DELETE FROM Marketi WHERE Sifra_Mark = OLD.Kluc; END;
-- The web shop's groups (a-grupaweb) and the black codes (a-crrkodovi), empty.
CREATE TABLE GrupaWeb (Sifra_GrWeb NVARCHAR(3) PRIMARY KEY COLLATE NOCASE, Ime_GrWeb NVARCHAR(50));
CREATE VIEW Matic_GrupaWeb AS SELECT *, Sifra_GrWeb AS Kluc FROM GrupaWeb;
CREATE TRIGGER Matic_GrupaWeb_Brisi INSTEAD OF DELETE ON Matic_GrupaWeb BEGIN DELETE FROM GrupaWeb WHERE Sifra_GrWeb = OLD.Kluc; END;
CREATE TABLE CRRKodovi (Sifra_Crr NVARCHAR(6) PRIMARY KEY COLLATE NOCASE, ImeCrr NVARCHAR(50), Tip_Crr NVARCHAR(10), Nivo_Crr NVARCHAR(10));
CREATE VIEW Matic_CRRKodovi AS SELECT *, Sifra_Crr AS Kluc FROM CRRKodovi;
CREATE TRIGGER Matic_CRRKodovi_Brisi INSTEAD OF DELETE ON Matic_CRRKodovi BEGIN DELETE FROM CRRKodovi WHERE Sifra_Crr = OLD.Kluc; END;
-- The card price levels (a-nivocenikartkor; TipKartKor.Sifra_CeniKartKor names one), empty.
CREATE TABLE NivoCeniKartKor (Sifra_CeniKartKor INT PRIMARY KEY, ImeCeniKartKor NVARCHAR(30));
CREATE VIEW Matic_NivoCeniKartKor AS SELECT *, Sifra_CeniKartKor AS Kluc FROM NivoCeniKartKor;
CREATE TRIGGER Matic_NivoCeniKartKor_Brisi INSTEAD OF DELETE ON Matic_NivoCeniKartKor BEGIN DELETE FROM NivoCeniKartKor WHERE Sifra_CeniKartKor = OLD.Kluc; END;
-- The travel costs of a unit (a-trospatn, BazaTrosPatn): one row a cost, empty.
CREATE TABLE TrosPatn (
    TrosPatnID INTEGER PRIMARY KEY AUTOINCREMENT, Sifra_Oe INT, Datum_Dok DATETIME, Sif_Tros NVARCHAR(1),
    Opis NVARCHAR(100), Iznos DECIMAL(18,2) DEFAULT 0, Poc_KM NVARCHAR(20), Kr_KM NVARCHAR(20)
);
-- The customs tariff numbers (a-cbroevi, BazaCBroevi), empty.
CREATE TABLE CBroevi (CarBroj NVARCHAR(10) PRIMARY KEY COLLATE NOCASE, Ime NVARCHAR(50), Ime2 NVARCHAR(50), Stapka DECIMAL(9,2) DEFAULT 0, SpecProc DECIMAL(9,2) DEFAULT 0);
CREATE VIEW Matic_CBroevi AS SELECT *, CarBroj AS Kluc FROM CBroevi;
CREATE TRIGGER Matic_CBroevi_Brisi INSTEAD OF DELETE ON Matic_CBroevi BEGIN DELETE FROM CBroevi WHERE CarBroj = OLD.Kluc; END;
-- The category lists (a-katlisti, BazaKatAsortListi): a list's rows, each a group (Sifra1) and an
-- article (Sifra2) by Konfig.KatAsortPoSto 'GA', in their order; empty.
CREATE TABLE KatAsortListi (Broj_ALista INT, Sifra1 NVARCHAR(20), Sifra2 NVARCHAR(20), Reden_broj INT);
-- A unit group's units (SGrOrg, seed/90-proizvodstvo.sql) deleted by group through SP_BrisiMatic 'SGRORG' (a-grorg).
CREATE VIEW Matic_SGrOrg AS SELECT *, Sif_GrOrg AS Kluc FROM SGrOrg;
CREATE TRIGGER Matic_SGrOrg_Brisi INSTEAD OF DELETE ON Matic_SGrOrg BEGIN DELETE FROM SGrOrg WHERE Sif_GrOrg = OLD.Kluc; END;
-- The web shop's subgroups (a-podgrweb; PodgrWeb in wtrg.sql) each sit in a web group: one to choose.
INSERT INTO GrupaWeb (Sifra_GrWeb, Ime_GrWeb) VALUES ('001', 'Hrana');
CREATE VIEW lkp_GrupaWeb AS SELECT Sifra_GrWeb AS Sifra, Ime_GrWeb AS Ime, '' AS Ime2 FROM GrupaWeb;
-- The banks (Banki, seed/93-servis.sql) as a-banki keeps them: their giro account at the central
-- bank, a note and their tax number; Matic_Banki for sp_PodigniMatic and SP_BrisiMatic.
ALTER TABLE Banki ADD COLUMN ZiroSkaNBRM NVARCHAR(20);
ALTER TABLE Banki ADD COLUMN Zabeleska NVARCHAR(30);
ALTER TABLE Banki ADD COLUMN DanocenBr NVARCHAR(13);
CREATE VIEW Matic_Banki AS SELECT *, Sifra_Ban AS Kluc FROM Banki;
CREATE TRIGGER Matic_Banki_Brisi INSTEAD OF DELETE ON Matic_Banki BEGIN DELETE FROM Banki WHERE Sifra_Ban = OLD.Kluc; END;
-- The groups of analytical accounts (a-granal, BazaGrAnal), empty.
CREATE TABLE GrAnal (Kto_GrAn NVARCHAR(2) PRIMARY KEY COLLATE NOCASE, ImeGrAn NVARCHAR(40), ImeGrAn2 NVARCHAR(40), SImeGrAn NVARCHAR(40), SImeGrAn2 NVARCHAR(40));
CREATE VIEW Matic_GrAnal AS SELECT *, Kto_GrAn AS Kluc FROM GrAnal;
CREATE TRIGGER Matic_GrAnal_Brisi INSTEAD OF DELETE ON Matic_GrAnal BEGIN DELETE FROM GrAnal WHERE Kto_GrAn = OLD.Kluc; END;
-- A client's own codes of the articles (a-komart_altsif, BazaAltSifArt), empty.
CREATE TABLE SifKupArt (Sifra_Kup NVARCHAR(10) COLLATE NOCASE, Sifra_art NVARCHAR(20), Sifra_Art_Kup NVARCHAR(30), Prik_Fakt NVARCHAR(1));
-- The card price level 1 and its article prices (a-cenkartkor, BazaCenKartKor), no prices.
INSERT INTO NivoCeniKartKor (Sifra_CeniKartKor, ImeCeniKartKor) VALUES (1, 'Osnovni karticki');
CREATE VIEW lkp_NivoCeniKartKor AS SELECT Sifra_CeniKartKor AS Sifra, ImeCeniKartKor AS Ime, '' AS Ime2 FROM NivoCeniKartKor;
CREATE TABLE CenKartKor (Sifra_CeniKartKor INT, Sifra_art NVARCHAR(20), Cena DECIMAL(18,4) DEFAULT 0, Popust DECIMAL(9,2) DEFAULT 0);

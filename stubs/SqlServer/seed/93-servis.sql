-- Seed of issue 23's second part (h25): service work orders, vehicles and transport, loans and
-- cheques, code tables of divisions. Each table below belongs to the screens named beside it.

-- Kinds of transport (a-vidvozila: a-vnes_vidvozila MaskvidVozila / BazaVidVozila, read through
-- sp_PodigniMatic 'VidVozila') and the allowance per kind and distance (a-cen_vidvozila,
-- MaskCenVidVoz / BazaCenVidVoz). Codes are alphanumeric (Kluc keeps them as typed).
CREATE TABLE VidVozila (Sifra_Vid_Voz NVARCHAR(20) PRIMARY KEY COLLATE NOCASE, Ime_Vid_Voz NVARCHAR(40));
CREATE TABLE CenVidVozila (Sifra_Vid_Voz NVARCHAR(20) COLLATE NOCASE, KM INT, Cena DECIMAL(18,4));
CREATE VIEW lkp_VidVozila AS SELECT Sifra_Vid_Voz AS Sifra, Ime_Vid_Voz AS Ime, '' AS Ime2 FROM VidVozila;
CREATE VIEW Matic_VidVozila AS SELECT *, Sifra_Vid_Voz AS Kluc FROM VidVozila;
CREATE TRIGGER Matic_VidVozila_Brisi INSTEAD OF DELETE ON Matic_VidVozila BEGIN DELETE FROM VidVozila WHERE Sifra_Vid_Voz = OLD.Kluc; END;
INSERT INTO VidVozila VALUES ('KAM', 'Kamion');
INSERT INTO CenVidVozila VALUES ('KAM', 100, 1500), ('KAM', 300, 4000);

-- Cheques received (a-vnes_cekovi, MaskCekovi / BazaCekovi): one entry per day and bank account
-- (BankSmetki, the firm's accounts), its cheques with their bank (Banki).
CREATE TABLE Banki (Sifra_Ban INT PRIMARY KEY, ImeBanka NVARCHAR(40));
CREATE TABLE BankSmetki (KojaSmetka NVARCHAR(2) PRIMARY KEY COLLATE NOCASE, ImeSmetka NVARCHAR(50), ZiroSka NVARCHAR(20));
CREATE VIEW lkp_Banki AS SELECT Sifra_Ban AS Sifra, ImeBanka AS Ime, '' AS Ime2 FROM Banki;
CREATE VIEW lkp_BankSmetki AS SELECT KojaSmetka AS Sifra, ImeSmetka AS Ime, ZiroSka AS Ime2 FROM BankSmetki;
INSERT INTO Banki VALUES (300, 'Komercijalna banka'), (210, 'NLB banka');
INSERT INTO BankSmetki VALUES ('1', 'Ziro smetka', '300000000012345');
CREATE TABLE Cekovi (
    Datum_Vnes DATE, KojaSmetka NVARCHAR(2) COLLATE NOCASE, Br_Cek NVARCHAR(20), Br_Tekovna NVARCHAR(30),
    Dat_Dosp DATETIME, Iznos DECIMAL(18,2), Sifra_Ban INT, Opis NVARCHAR(100)
);
INSERT INTO Cekovi VALUES ('2026-12-01', '1', '1001', '210-00001', '2026-12-31 00:00:00', 1200, '210', 'Kupuvac 000001');

-- The characteristics of a seventh mark of articles (a-podel_art7, BazaDrugoX list 7), removed
-- through sp_BrisiMatic 'TIPKARAKT' by the mark's code before they are written again.
CREATE TABLE TipKarakt (Sifra_7 INT, Sifra_Karakt INT);
CREATE VIEW Matic_TIPKARAKT AS SELECT *, Sifra_7 AS Kluc FROM TipKarakt;
CREATE TRIGGER Matic_TIPKARAKT_Brisi INSTEAD OF DELETE ON Matic_TIPKARAKT BEGIN DELETE FROM TipKarakt WHERE Sifra_7 = OLD.Kluc; END;

-- Issue 23's leftovers (RaznoTests): the account classes and synthetic accounts (a-klas, a-sint)
-- and the markets (a-mark) of the Други мат.ознаки menu, empty; Matic_* views for
-- sp_PodigniMatic and SP_BrisiMatic.
CREATE TABLE Klas (
    Kto_Klas NVARCHAR(1) PRIMARY KEY COLLATE NOCASE, ImeKlasa NVARCHAR(50), ImeKlasa2 NVARCHAR(50),
    SImeKlasa NVARCHAR(20), SImeKlasa2 NVARCHAR(20), Str_Kto NVARCHAR(10)
);
CREATE VIEW Matic_Klas AS SELECT *, Kto_Klas AS Kluc FROM Klas;
CREATE TRIGGER Matic_Klas_Brisi INSTEAD OF DELETE ON Matic_Klas BEGIN DELETE FROM Klas WHERE Kto_Klas = OLD.Kluc; END;
CREATE TABLE Sint (
    Kto_Sint NVARCHAR(3) PRIMARY KEY COLLATE NOCASE, ImeSint NVARCHAR(50), ImeSint2 NVARCHAR(50),
    SImeSint NVARCHAR(20), SImeSint2 NVARCHAR(20), Str_Kto NVARCHAR(10)
);
CREATE VIEW Matic_Sint AS SELECT *, Kto_Sint AS Kluc FROM Sint;
CREATE TRIGGER Matic_Sint_Brisi INSTEAD OF DELETE ON Matic_Sint BEGIN DELETE FROM Sint WHERE Kto_Sint = OLD.Kluc; END;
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

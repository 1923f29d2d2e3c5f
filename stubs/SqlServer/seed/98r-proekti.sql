-- Stand-in for SQL Server: seed of the projects' reports, objects and the cleaning / processing records
-- (ProektiTests): unit 56 (Proekti) holds the documents these tests add.
INSERT INTO OrgEd (Sifra_OE, ImeOrg, GolMal, SMatFin, CeniSoDanok, DanDokMaska, OrgGrad)
VALUES (56, 'Proekti', 'M', 'M', 'N', 'N', 'Skopje');

-- A client's trading objects (a-kobjekt, MaskKObj / BazaKObj: SP_ZacuvajKObj, SP_IzmeniKObj, sp_PodigniKObj,
-- SP_BrisiKObjekti): the client and the object's number are the key; the columns are named as
-- BazaKObj.ParamOpst's parameters and Smesti's readers name them. Pictures (sp_PodigniKObjSliki) in KObjSliki.
CREATE TABLE KObj (
    Sifra_Kup NVARCHAR(10) COLLATE NOCASE, Sifra_Obj INT, ImeObj NVARCHAR(100), ImeObj2 NVARCHAR(100),
    Adresa NVARCHAR(100), Adresa2 NVARCHAR(100), SMesto NVARCHAR(50), Posta NVARCHAR(10), Zemja NVARCHAR(50),
    Telefon NVARCHAR(30), Tel1 NVARCHAR(30), Tel2 NVARCHAR(30), TelMobil NVARCHAR(30), Fax NVARCHAR(30), Telex NVARCHAR(30),
    EMail NVARCHAR(50), Kontakt NVARCHAR(50), Sifra_pat INT, Sifra_pat2 INT, Sifra_Grad INT, TipKup NVARCHAR(10),
    Sifra_reg NVARCHAR(10), KDrugo1 INT, KDrugo2 INT, KDrugo3 INT, KDrugo4 INT, KDrugo5 INT, KDrugo6 INT, KDrugo7 INT,
    KDrugo11 INT, KDrugo12 INT, Sifra_nivo NVARCHAR(10), Sifra_Tip NVARCHAR(10), Star_kup NVARCHAR(10),
    Zabeleska NVARCHAR(200), Aktiven NVARCHAR(1), BrProdMesta INT DEFAULT 0, BrAktProdMesta INT DEFAULT 0,
    Prenesen NVARCHAR(1), BrPoseti INT DEFAULT 0, m2 INT DEFAULT 0, Sifra_VPJ NVARCHAR(10), GLN NVARCHAR(20),
    EMail2 NVARCHAR(50), EMail3 NVARCHAR(50), Sifra_Kup_Cenov NVARCHAR(10),
    PRIMARY KEY (Sifra_Kup, Sifra_Obj));
CREATE TABLE KObjSliki (Sifra_Kup NVARCHAR(10) COLLATE NOCASE, Sifra_Obj INT, SlikaKObj BLOB, ImeFile NVARCHAR(200));

-- Preparers (a-spremac, MaskSpremac / BazaSpremac: sp_ZacuvajSpremac, sp_IzmeniSpremac; read through
-- sp_PodigniMatic 'Spremac', looked up through lkp_Spremac, deleted through sp_BrisiMatic): code and name.
CREATE TABLE Spremac (Sif_Spremac NVARCHAR(10) PRIMARY KEY COLLATE NOCASE, ImeSpremac NVARCHAR(50));
CREATE VIEW lkp_Spremac AS SELECT Sif_Spremac AS Sifra, ImeSpremac AS Ime, '' AS Ime2 FROM Spremac;
CREATE VIEW Matic_Spremac AS SELECT *, Sif_Spremac AS Kluc FROM Spremac;
CREATE TRIGGER Matic_Spremac_Brisi INSTEAD OF DELETE ON Matic_Spremac BEGIN DELETE FROM Spremac WHERE Sif_Spremac = OLD.Kluc; END;

-- Processing records (a-zprerab, MaskZapPrerab / BazaZapPrerab): unit 56 turns cabbage 005602 into salad
-- 005601 (its own articles).
INSERT INTO KatArt (Sifra_Art, ImeArt, EdMera, Sifra_Tar, Sifra_Podg, SMatUsl, Aktiven, SeVodiNaZaliha, Koef, Nabavna, Fakturna, DogCena, MalCena, GotCena, Cena) VALUES
    ('005601', 'Salata mesana', 'kg', '002', '000001', 'M', 'D', 'D', 1, 0, 0, 120, 120, 120, 120),
    ('005602', 'Zelka sveza', 'kg', '002', '000001', 'M', 'D', 'D', 1, 30, 30, 40, 40, 40, 40);
-- The record is a work order (RabNal of seed 90-proizvodstvo.sql) with a consumption and a production
-- document; BazaZapPrerab also reads how many finished products it made.
ALTER TABLE RabNal ADD COLUMN BrGotovi INT DEFAULT 0;
-- The record's two document types (Konfig zapisn_tipd_tros / zapisn_tipd_proiz left empty: the program's
-- 191 and 192): the consumption goes out, the production comes in.
INSERT INTO TipDok (Sifra_dok, ImeDok, Sifra_Nal, NaslovDok, DaliMater, Dev, Plus_Minus, Vl_Izl, TipDok, Sifra_Za, DaliFin, DaliMarza, DaliFisc, ImaDanok, Zaokr_Suma_Dok) VALUES
    (191, 'Trosok vo prerabotka', 0, 'TREBUVANJE', 'D', 'N', '+', 'I', '1', '4', 'N', 'N', 'N', 'D', 2),
    (192, 'Priem od prerabotka', 0, 'PRIEMNICA', 'D', 'N', '+', 'V', '1', '4', 'N', 'N', 'N', 'D', 2);

-- Project situations (a-pec-situacija, PodgProekti / IzvMater.PecSituacija: sp_Situacija_Pecatenje and
-- sp_Situacija_Pecatenje_Sum): the bill of quantities a project's situation bills, by position (written by
-- the program's outside editor wTrgAux5, so the stand-in keeps them in tables of its own). Project 005600
-- for client 000001: situation 1 of 30.4.2027 (100 m3 digging at 300, 20 m3 concrete at 5000) and
-- situation 2 of 31.5.2027 (50 m3 digging, 30 m3 concrete), 18 % VAT.
INSERT INTO Proekt (Broj_Proekt, ImeProekt, Sifra_Kup, Datum_Otv) VALUES ('005600', 'Izgradba magacin', '000001', '2027-04-01');
CREATE TABLE ProektSituacija (Broj_Proekt NVARCHAR(10) COLLATE NOCASE, Broj_Situacija INT, Datum_Situacija DATETIME, Opis NVARCHAR(100));
CREATE TABLE ProektSituacijaSta (Broj_Proekt NVARCHAR(10) COLLATE NOCASE, Broj_Situacija INT, RBr INT, Pozicija NVARCHAR(100),
    EdMera NVARCHAR(10), Kolic DECIMAL(18,4), Cena DECIMAL(18,4), POsn DECIMAL(9,2));
INSERT INTO ProektSituacija VALUES ('005600', 1, '2027-04-30', 'Prva situacija'), ('005600', 2, '2027-05-31', 'Vtora situacija');
INSERT INTO ProektSituacijaSta VALUES
    ('005600', 1, 1, 'Iskop zemja', 'm3', 100, 300, 18), ('005600', 1, 2, 'Beton MB30', 'm3', 20, 5000, 18),
    ('005600', 2, 1, 'Iskop zemja', 'm3', 50, 300, 18), ('005600', 2, 2, 'Beton MB30', 'm3', 30, 5000, 18);

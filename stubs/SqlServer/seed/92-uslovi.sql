-- Stand-in seed of the screens of prices and conditions, credit limits, collective invoices and
-- deliveries, packaging deposit, consignment, points of sale: the tables those screens keep and
-- the few rows they need beyond 10-osnovni.sql.

-- A client's price list (MaskCenovnik, a-vnes_cenpokomint): one row per client and article, read
-- back by sp_PreglCenovnik and by the documents' price lookup SP_PodigniCenovnik.
CREATE TABLE Cenovnik (
    Sifra_Kup NVARCHAR(10) COLLATE NOCASE, Sifra_Art NVARCHAR(20) COLLATE NOCASE,
    Cena DECIMAL DEFAULT 0, SpeCena DECIMAL DEFAULT 0, Popust DECIMAL DEFAULT 0,
    SpePopust DECIMAL DEFAULT 0, PocDatum DATETIME, KrajDatum DATETIME, KojCenovnik, Aktiven,
    SImeVal, PopustGot DECIMAL DEFAULT 0, DanCeni, PRIMARY KEY (Sifra_Kup, Sifra_Art));
-- Changes of a stored price (SP_ZacuvajCenovnikH): the new and the old values, when and by whom.
CREATE TABLE CenovnikH (
    Sifra_Kup NVARCHAR(10) COLLATE NOCASE, Sifra_Art NVARCHAR(20) COLLATE NOCASE,
    Cena DECIMAL, StaraCena DECIMAL, SpeCena DECIMAL, StaraSpeCena DECIMAL, Popust DECIMAL,
    StarPopust DECIMAL, SpePopust DECIMAL, StarSpePopust DECIMAL, PocDatum DATETIME,
    KrajDatum DATETIME, KojCenovnik, Aktiven, SImeVal, StarSImeVal, PopustGot DECIMAL,
    StarPopustGot DECIMAL, DanCeni, StarDanCeni, Datum DATETIME, Korisnik);

-- The buyer's agreed price of sugar: 58 instead of the catalogue's 60, 2 % off.
INSERT INTO Cenovnik (Sifra_Kup, Sifra_Art, Cena, SpeCena, Popust, SpePopust, KojCenovnik, Aktiven, PopustGot, DanCeni)
VALUES ('000001', '001002', 58, 0, 2, 0, '', 'D', 0, 'N');

-- Credit limits of a client per division (MaskKomLimitDiv, a-komlimitdiv) and every change of them
-- (sp_ZacuvajKomLimitDivArh: V new, I changed, B deleted).
CREATE TABLE KomLimitDiv (Sifra_Kup NVARCHAR(10) COLLATE NOCASE, Sifra_Div INT, Iznos DECIMAL DEFAULT 0,
    PRIMARY KEY (Sifra_Kup, Sifra_Div));
CREATE TABLE KomLimitDivArh (Sifra_Kup NVARCHAR(10) COLLATE NOCASE, Sifra_Div INT, Iznos DECIMAL, Kod,
    Datum DATETIME, Korisnik);
-- Two sales divisions and a client with a credit limit of 10000 (Komint.Limit_Dolzi), which the
-- division limits may not exceed together.
INSERT INTO Divizii (Sifra_Div, ImeDiv) VALUES (71, 'Prodazba Sever'), (72, 'Prodazba Jug');
INSERT INTO Komint (Sifra_Kup, ImeKup, Adresa, SMesto, Telefon, Danocen, Aktiven, KojaCena, Limit_Dolzi) VALUES
    ('000071', 'Kupuvac so limit', 'Ulica 71', 'Bitola', '', '4030000000071', 'D', '1', 10000);
INSERT INTO KomLimitDiv (Sifra_Kup, Sifra_Div, Iznos) VALUES ('000071', 71, 6000);
INSERT INTO KomLimitDivArh (Sifra_Kup, Sifra_Div, Iznos, Kod, Datum, Korisnik) VALUES ('000071', 71, 6000, 'V', '2026-12-01 09:00:00', 'operator');

-- Contract price lists (MaskCenovnikDog, a-vnes_cenpokomint_dog): a contract of a client (or of a
-- client type; the other one is 999000 / ALL) with its period and terms, and its articles.
CREATE TABLE CenDog (
    Sifra_Kup NVARCHAR(10) COLLATE NOCASE, TipKup NVARCHAR(11) COLLATE NOCASE, DogBr NVARCHAR(20) COLLATE NOCASE,
    Tip_Cenovnik, PocDatum DATETIME, KrajDatum DATETIME, Rok_Dosp INT, Prioritet INT, Aktiven, NaslovDok,
    OpisDog, Sifra_Pat INT, IznosDog DECIMAL, PRIMARY KEY (Sifra_Kup, TipKup, DogBr));
CREATE TABLE CenDogSta (
    Sifra_Kup NVARCHAR(10) COLLATE NOCASE, TipKup NVARCHAR(11) COLLATE NOCASE, DogBr NVARCHAR(20) COLLATE NOCASE,
    Rbr INT, Sifra_Art NVARCHAR(20) COLLATE NOCASE, Cena DECIMAL, DanCena, Uces DECIMAL, Kolic_Dog DECIMAL,
    AktivenSta, Opis_Cena);
-- The buyer's contract of the year: juice at 73 up to 1000 l, payment in 30 days.
INSERT INTO CenDog (Sifra_Kup, TipKup, DogBr, Tip_Cenovnik, PocDatum, KrajDatum, Rok_Dosp, Prioritet, Aktiven, NaslovDok, OpisDog)
VALUES ('000001', 'ALL', 'D-26/0', 'I', '2026-01-01', '2026-12-31', 30, 1, 'D', 'Dogovor 2026', '');
INSERT INTO CenDogSta (Sifra_Kup, TipKup, DogBr, Rbr, Sifra_Art, Cena, DanCena, Uces, Kolic_Dog, AktivenSta, Opis_Cena)
VALUES ('000001', 'ALL', 'D-26/0', 0, '002001', 73, 'N', 0, 1000, 'D', '');

-- Points of sale (MaskProdMest, a-prodmest): the columns BazaProdMest keeps beside the code and
-- name of wtrg.sql's ProdMest, and its record view; a refrigerator placed with the buyer.
ALTER TABLE ProdMest ADD COLUMN Opis2 NVARCHAR(100);
ALTER TABLE ProdMest ADD COLUMN Sifra_Kup NVARCHAR(10);
ALTER TABLE ProdMest ADD COLUMN Sifra_Obj NVARCHAR(10);
ALTER TABLE ProdMest ADD COLUMN DaliAktiven NVARCHAR(1) DEFAULT 'D';
ALTER TABLE ProdMest ADD COLUMN DaliSporen NVARCHAR(1) DEFAULT 'N';
ALTER TABLE ProdMest ADD COLUMN Posrednik NVARCHAR(10);
ALTER TABLE ProdMest ADD COLUMN Litri INT DEFAULT 0;
ALTER TABLE ProdMest ADD COLUMN BarKod NVARCHAR(50);
ALTER TABLE ProdMest ADD COLUMN BrMotor NVARCHAR(50);
ALTER TABLE ProdMest ADD COLUMN Sif_TipProdM INT;
ALTER TABLE ProdMest ADD COLUMN Sifra_Golemina INT;
ALTER TABLE ProdMest ADD COLUMN Proizv NVARCHAR(10);
ALTER TABLE ProdMest ADD COLUMN Godina INT;
ALTER TABLE ProdMest ADD COLUMN Dimenzii NVARCHAR(50);
ALTER TABLE ProdMest ADD COLUMN Led NVARCHAR(1);
ALTER TABLE ProdMest ADD COLUMN Zabel NVARCHAR(2000);
ALTER TABLE ProdMest ADD COLUMN Sifra_Pat INT;
ALTER TABLE ProdMest ADD COLUMN Sifra_Pat_Zaliha NVARCHAR(10);
-- The names of the kind and size from their code tables (10-osnovni.sql).
CREATE VIEW Matic_ProdMest AS SELECT m.*, t.ImeTipProdM, g.ImeGolemina, m.Sifra_Mest AS Kluc FROM ProdMest m
    LEFT JOIN TipProdMesto t ON t.Sif_TipProdM = m.Sif_TipProdM LEFT JOIN FrizGolemina g ON g.Sifra_Golemina = m.Sifra_Golemina;
CREATE TRIGGER Matic_ProdMest_Brisi INSTEAD OF DELETE ON Matic_ProdMest BEGIN DELETE FROM ProdMest WHERE Sifra_Mest = OLD.Kluc; END;
INSERT INTO ProdMest (Sifra_Mest, Opis, Sifra_Kup, Litri, BarKod, BrMotor, Godina, Led)
VALUES ('100001', 'Frizider 300 l', '000001', 300, '2900000100016', 'M-1001', 2024, 'N');
-- A second refrigerator still in the warehouse and a sales representative who places them.
INSERT INTO ProdMest (Sifra_Mest, Opis, Litri, BrMotor, Led) VALUES ('100003', 'Frizider 150 l', 150, 'M-1003', 'N');
INSERT INTO Patnici (Sifra_Pat, ImePat, Aktiven) VALUES (71, 'Patnik Sever', 'D');

-- Movements of the points of sale (MaskStaProd, a-vnes_prodmest; BazaStaProd): numbered documents
-- (VlIzlPros I placed with a client, V returned, O written off, A active again, P disputed,
-- E no longer disputed, Z given to a representative's stock, R taken back from it).
CREATE TABLE StaProdMest (
    Broj_Dok INT PRIMARY KEY, Sifra_Mest NVARCHAR(6) COLLATE NOCASE, Datum_Dok DATETIME, Opis, Sifra_Kup NVARCHAR(10),
    Sifra_Obj, Sifra_Ser, VlIzlPros NVARCHAR(1), Iznos DECIMAL DEFAULT 0, identif_br, Sifra_Pat INT, Sifra_Pat_Zaliha,
    Korisnik, Vreme DATETIME);
INSERT INTO StaProdMest (Broj_Dok, Sifra_Mest, Datum_Dok, Opis, Sifra_Kup, VlIzlPros, Iznos, Sifra_Pat, Korisnik)
VALUES (1, '100001', '2026-11-03', 'Postaven kaj kupuvacot', '000001', 'I', 0, 71, 'operator');

-- Discounts of a subgroup's articles by client type (MaskCenPodgr, a-cenpodgr; Tip_Podelba P a
-- subgroup, B a brand) and two client types to give them to.
CREATE TABLE CenPoPodgr (Sifra_Podelba NVARCHAR(6) COLLATE NOCASE, TipKup NVARCHAR(10) COLLATE NOCASE, Tip_Podelba NVARCHAR(1),
    Cena DECIMAL DEFAULT 0, Uces DECIMAL DEFAULT 0, Uces2 DECIMAL DEFAULT 0, PRIMARY KEY (Sifra_Podelba, TipKup, Tip_Podelba));
INSERT INTO TipKomint (Sifra_Tip, ImeTip, Alt_ImeTip) VALUES ('71', 'Golemoprodazba', ''), ('72', 'Maloprodazba', '');
INSERT INTO CenPoPodgr (Sifra_Podelba, TipKup, Tip_Podelba, Uces, Uces2) VALUES ('000001', '71', 'P', 3, 0);

-- Financial (price) differences of a unit (MaskFinRazl, a-vnes_finrazl): one row per item of a
-- document (unit, number), V entry or I exit amount, with the article's tariff and base; read back
-- by SP_PodigniRazlFin.
CREATE TABLE RazlFin (Sifra_oe INT, Broj_RazlFin INT, VlIzl, Iznos_Razl DECIMAL DEFAULT 0, Sifra_nal,
    Broj_nal INT, Datum_Dok DATETIME, Sifra_Art NVARCHAR(20) COLLATE NOCASE, PTar, POsn DECIMAL DEFAULT 0);
-- A stored difference 1/3: juice written down by 40 on exit.
INSERT INTO RazlFin (Sifra_oe, Broj_RazlFin, VlIzl, Iznos_Razl, Datum_Dok, Sifra_Art, PTar, POsn)
VALUES (1, 3, 'I', 40, '2026-12-01', '002001', '', 0);

-- Commercial conditions by date (MaskUslKomercPer, BazaUslKomercPer: a-uslkomper2cart general by
-- article, a-uslkomperkupkomb by client and subgroup, a-uslkomperkupdob by client and supplier,
-- a-komercuslkup by client and payment term): one row per direction (VlIzl), kind and code of
-- buyer (Tip_Sif_Kup '' general, K client), kind and code of the article side (Tip_Sif_Art A
-- article, D supplier, '' all goods by payment term, other subgroup) and start (Datum_Od); read
-- back by sp_PodigniUsl_Komerc_Per and the reviews sp_Cenovnik_NaDatum, sp_Cenovnici_Istorija.
CREATE TABLE Usl_Komerc_Per (
    VlIzl NVARCHAR(1), Tip_Sif_Kup NVARCHAR(1) COLLATE NOCASE, Sif_Kup_Gen NVARCHAR(10) COLLATE NOCASE,
    Tip_Sif_Art NVARCHAR(1) COLLATE NOCASE, Sif_Art_Gen NVARCHAR(20) COLLATE NOCASE, Datum_Od DATETIME,
    Datum_Do DATETIME, Rok_Dosp INT DEFAULT 0, Uces DECIMAL DEFAULT 0, Dod_Uces DECIMAL DEFAULT 0,
    Cena DECIMAL DEFAULT 0, MalCena DECIMAL DEFAULT 0, DanCena, DanMalCena, Korisnik, Vreme DATETIME);
-- Flour's general price: 52, retail 62 from November, 54 / 64 from December; the buyer's 4 % on
-- the supplier's goods.
INSERT INTO Usl_Komerc_Per (VlIzl, Tip_Sif_Kup, Sif_Kup_Gen, Tip_Sif_Art, Sif_Art_Gen, Datum_Od, Cena, MalCena, DanCena, DanMalCena)
VALUES ('I', '', '', 'A', '001001', '2026-11-01 00:00:00', 52, 62, 'N', 'N'), ('I', '', '', 'A', '001001', '2026-12-01 00:00:00', 54, 64, 'N', 'N');
INSERT INTO Usl_Komerc_Per (VlIzl, Tip_Sif_Kup, Sif_Kup_Gen, Tip_Sif_Art, Sif_Art_Gen, Datum_Od, Uces, DanCena, DanMalCena)
VALUES ('I', 'K', '000001', 'D', '000002', '2026-12-01 00:00:00', 4, 'N', 'N');
-- The client with a credit limit: 3 % on all goods paid within 30 days, from 11-15 (a-komercuslkup).
INSERT INTO Usl_Komerc_Per (VlIzl, Tip_Sif_Kup, Sif_Kup_Gen, Tip_Sif_Art, Sif_Art_Gen, Datum_Od, Rok_Dosp, Uces, DanCena, DanMalCena)
VALUES ('I', 'K', '000071', '', '', '2026-11-15 00:00:00', 30, 3, 'N', 'N');

-- Types of periodic price lists (MaskTipPerCenovnik, a-tippercen; BazaTipPerCenovnik): the columns
-- kept beside wtrg.sql's code and name, read by sp_PodigniMatic 'TIPPERCENOVNIK', and the units
-- (or a group of units) each type holds for (sp_*TipPerCenVaziZa). A retail type of Centrala.
ALTER TABLE TipPerCenovnik ADD COLUMN Prioritet INT DEFAULT 0;
ALTER TABLE TipPerCenovnik ADD COLUMN TipCen NVARCHAR(1);
ALTER TABLE TipPerCenovnik ADD COLUMN DanCeni NVARCHAR(1);
ALTER TABLE TipPerCenovnik ADD COLUMN Zaokr_ZC NVARCHAR(1);
CREATE VIEW lkp_TipPerCenovnik AS SELECT Sifra_TipC AS Sifra, ImeTipC AS Ime, '' AS Ime2 FROM TipPerCenovnik;
CREATE VIEW Matic_TipPerCenovnik AS SELECT *, Sifra_TipC AS Kluc FROM TipPerCenovnik;
CREATE TRIGGER Matic_TipPerCenovnik_Brisi INSTEAD OF DELETE ON Matic_TipPerCenovnik BEGIN DELETE FROM TipPerCenovnik WHERE Sifra_TipC = OLD.Kluc; END;
CREATE TABLE TipPerCenVaziZa (Sifra_TipC NVARCHAR(4) COLLATE NOCASE, Sif_GrOrg NVARCHAR(6), Sifra_OE INT);
INSERT INTO TipPerCenovnik (Sifra_TipC, ImeTipC, Prioritet, TipCen, DanCeni, Zaokr_ZC) VALUES ('1', 'Malo Centrala', 1, '1', 'D', '0');
INSERT INTO TipPerCenVaziZa (Sifra_TipC, Sif_GrOrg, Sifra_OE) VALUES ('1', NULL, 1);

-- Promotions (MaskAkciiPromo, a-vnes_akciipromo; BazaAkciiPromo): a promotion with its period,
-- representatives' group and client division (Ime_1k, KDrugo1), its articles (the base article,
-- the package it comes in, quantity, price, discount) and the packages' planned and delivered
-- quantities; read through sp_PodigniMatic 'AkciiPromo' / 'AkciiPromoSta', deleted through
-- SP_BrisiMatic.
CREATE TABLE AkciiPromo (Ozn_Akcija NVARCHAR(10) PRIMARY KEY COLLATE NOCASE, Opis_Akcija NVARCHAR(500), Aktivna NVARCHAR(1),
    Datum_Poc DATETIME, Datum_Kr DATETIME, Sif_GrPat NVARCHAR(6), Sifra_Podelba INT);
CREATE TABLE AkciiPromoSta (Ozn_Akcija NVARCHAR(10) COLLATE NOCASE, Sifra_Art_Osnoven NVARCHAR(20) COLLATE NOCASE,
    Sifra_Art_Paket NVARCHAR(20) COLLATE NOCASE, Kolicina DECIMAL DEFAULT 0, Cena DECIMAL DEFAULT 0, Rabat DECIMAL DEFAULT 0);
CREATE TABLE AkciiKolic (Ozn_Akcija NVARCHAR(10) COLLATE NOCASE, Sifra_Art_Paket NVARCHAR(20) COLLATE NOCASE,
    Kolic_Plan DECIMAL DEFAULT 0, Kolic_Ispor DECIMAL DEFAULT 0);
CREATE VIEW lkp_AkciiPromo AS SELECT Ozn_Akcija AS Sifra, Opis_Akcija AS Ime, '' AS Ime2 FROM AkciiPromo;
CREATE VIEW Matic_AkciiPromo AS SELECT a.*, k.Ime_1K AS Ime_1k, a.Ozn_Akcija AS Kluc FROM AkciiPromo a LEFT JOIN KDrugo1 k ON k.Sifra_1K = a.Sifra_Podelba;
CREATE TRIGGER Matic_AkciiPromo_Brisi INSTEAD OF DELETE ON Matic_AkciiPromo BEGIN DELETE FROM AkciiPromo WHERE Ozn_Akcija = OLD.Kluc; END;
CREATE VIEW Matic_AkciiPromoSta AS SELECT s.*, a.ImeArt AS ImeArtOsn, p.ImeArt AS ImeArtPak, s.Ozn_Akcija AS Kluc
    FROM AkciiPromoSta s LEFT JOIN KatArt a ON a.Sifra_Art = s.Sifra_Art_Osnoven LEFT JOIN KatArt p ON p.Sifra_Art = s.Sifra_Art_Paket;
CREATE TRIGGER Matic_AkciiPromoSta_Brisi INSTEAD OF DELETE ON Matic_AkciiPromoSta BEGIN DELETE FROM AkciiPromoSta WHERE Ozn_Akcija = OLD.Kluc; END;

-- Prices of the periodic price lists (MaskPerCenCeni, a-percenceni; BazaPerCenCeni): per type of
-- periodic price list (TipPerCenovnik) and start date, each article's price (and new purchase
-- price) up to Datum_Do, for a unit or for the type's units (Sifra_OE NULL).
CREATE TABLE PerCenCeni (Sifra_TipC NVARCHAR(4) COLLATE NOCASE, Datum_Od DATETIME, Datum_Do DATETIME,
    Sifra_Art NVARCHAR(20) COLLATE NOCASE, Cena DECIMAL DEFAULT 0, Sifra_OE INT, NabCena DECIMAL DEFAULT 0);
-- A second retail type for Centrala with flour at 63 through December.
INSERT INTO TipPerCenovnik (Sifra_TipC, ImeTipC, Prioritet, TipCen, DanCeni, Zaokr_ZC) VALUES ('2', 'Akciski ceni Centrala', 2, '1', 'D', '0');
INSERT INTO TipPerCenVaziZa (Sifra_TipC, Sif_GrOrg, Sifra_OE) VALUES ('2', NULL, 1);
INSERT INTO PerCenCeni (Sifra_TipC, Datum_Od, Datum_Do, Sifra_Art, Cena, Sifra_OE, NabCena)
VALUES ('2', '2026-12-01 00:00:00', '2026-12-31 00:00:00', '001001', 63, NULL, 0);

-- A stored promotion for its review (a-pregl_akcii): sugar at 55, 2 % off, in December, in package
-- 002001 (a package may not be its base article: MaskAkciiPromo's "NemozeArtSet").
INSERT INTO AkciiPromo (Ozn_Akcija, Opis_Akcija, Aktivna, Datum_Poc, Datum_Kr) VALUES ('AK9', 'Dekemvriska akcija', 'D', '2026-12-01', '2026-12-31');
INSERT INTO AkciiPromoSta (Ozn_Akcija, Sifra_Art_Osnoven, Sifra_Art_Paket, Kolicina, Cena, Rabat) VALUES ('AK9', '001002', '002001', 20, 55, 2);

-- Prices per group of organizational units (MaskCenGrOrg a-CenGrOrg, BazaCenGrOrg: sp_lkpCenGrOrg /
-- sp_ZacuvajCenGrOrg; reviewed by a-ceni_po_grorged, sp_Pregl_CenGrOrg): an article's price in a
-- group (GrOrg PL and MG of seed/91-planiranje.sql), allowed or not (Dozv), and its round price.
CREATE TABLE CenGrOrg (Sifra_Art NVARCHAR(20) COLLATE NOCASE, Sif_GrOrg NVARCHAR(6) COLLATE NOCASE, Cena DECIMAL DEFAULT 0,
    Dozv NVARCHAR(1), CenaR DECIMAL DEFAULT 0, Ispraten NVARCHAR(1), PRIMARY KEY (Sifra_Art, Sif_GrOrg));
-- Sugar at 61 in the shops and 58 in the warehouses.
INSERT INTO CenGrOrg (Sifra_Art, Sif_GrOrg, Cena, Dozv, CenaR, Ispraten) VALUES ('001002', 'PL', 61, 'D', 0, ''), ('001002', 'MG', 58, 'D', 0, '');

-- Margin groups per group of organizational units (MaskGrpMarza a-grpmarza, BazaGrpMarza): a margin
-- group's name and its margin in each group of units (the articles' KatArt.Grupa_Marza).
CREATE TABLE GrpMarza (Grupa_Marza INT, Ime_GrM NVARCHAR(100), Sif_GrOrg NVARCHAR(6) COLLATE NOCASE, Proc_Marza DECIMAL DEFAULT 0,
    PRIMARY KEY (Grupa_Marza, Sif_GrOrg));
-- Margin group 5, drinks: 15 % in the shops (PL).
INSERT INTO GrpMarza (Grupa_Marza, Ime_GrM, Sif_GrOrg, Proc_Marza) VALUES (5, 'Pijalaci', 'PL', 15);

-- Opening purchase prices per unit and article (MaskPocNabCeni, a-pocnabceni; the review
-- a-pregpoc_nabC: sp_PreglPocNabCeni): the price and the date it was set.
CREATE TABLE PocNabCeni (Sifra_Oe INT, Sifra_Art NVARCHAR(20) COLLATE NOCASE, NabCena DECIMAL DEFAULT 0, Datum_Dok DATETIME,
    PRIMARY KEY (Sifra_Oe, Sifra_Art));
INSERT INTO PocNabCeni VALUES (94, '001001', 30, '2026-12-01');

-- Posting the financial differences (a-obr-kniz-razl-fin, ObrKnizRazlFin: the rules of document
-- group DFF): the goods account 6600 debited and the price-difference account 6690 credited with
-- a document's total, for the units of group KNIZ (unit 2). Unit 2's difference 2/5 of 2026-12-10:
-- flour written up by 120.
INSERT INTO Anal (Kto_Anal, ImeAnal, Kto_Sint) VALUES ('6690', 'Razliki vo cena na stoki', '669');
INSERT INTO AvtKont (Sif_GrOrg, Sif_GrDok, Rbr, Sifra_Nal, Kto_Anal, DP, KojIznos) VALUES
    ('KNIZ', 'DFF', 1, 10, '6600', 'D', 'razl'), ('KNIZ', 'DFF', 2, 10, '6690', 'P', 'razl');
INSERT INTO RazlFin (Sifra_oe, Broj_RazlFin, VlIzl, Iznos_Razl, Datum_Dok, Sifra_Art, PTar, POsn)
VALUES (2, 5, 'V', 120, '2026-12-10', '001001', '002', 5);

-- The average purchase price over a period (ObrFinRazl, a-upr_kart: SP_NajdiFinRazl): unit 92
-- received 10 kg of 001002 at 40 and 10 at 50 in November 2024 and sent out 10 at 40, so the goods
-- sent out cost 50 more at the average of 45.
INSERT INTO OrgEd (Sifra_OE, ImeOrg, GolMal, SMatFin, CeniSoDanok, DanDokMaska, OrgGrad)
VALUES (92, 'Prosecni ceni', 'G', 'M', 'N', 'N', 'Skopje');
INSERT INTO Dokr (Sifra_oe, Sifra_dok, Broj_dok, VlIzl, Sifra_Za, Sifra_nal, Broj_nal, Datum_dok, DanDokCena, Pec_Fisc)
VALUES (92, 20, 1, 'V', '2', 10, 1, '2024-11-02', 'N', 0), (92, 20, 2, 'V', '2', 10, 1, '2024-11-05', 'N', 0),
       (92, 10, 1, 'I', '1', 10, 1, '2024-11-10', 'N', 0);
INSERT INTO Stavr (DokrID, Sifra_OE, Sifra_Dok, Broj_Dok, RBr, Datum_Dok, Sifra_Art, VlIzl, Kolic, Cena, DokCena, MagCena, NabCena, POsn, PTar, Uces, DanDokCena)
SELECT DokrID, 92, Sifra_dok, Broj_dok, 1, Datum_dok, '001002', VlIzl, 10, CASE Broj_dok WHEN 2 THEN 50 ELSE 40 END,
       CASE Broj_dok WHEN 2 THEN 50 ELSE 40 END, CASE Broj_dok WHEN 2 THEN 50 ELSE 40 END, CASE Broj_dok WHEN 2 THEN 50 ELSE 40 END, 5, '002', 0, 'N'
FROM Dokr WHERE Sifra_oe = 92;

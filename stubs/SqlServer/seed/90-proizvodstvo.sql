-- Seed of the production area: bills of material (a-sostav, MaskSostav /
-- BazaSostav: the raw materials of a finished article), a finished article made of the core
-- articles of 10-osnovni.sql and its recipe.
CREATE TABLE Sostav (
    Sifra_Art NVARCHAR(20) COLLATE NOCASE, Sifra_Sur NVARCHAR(20) COLLATE NOCASE, Ima_Kolic DECIMAL,
    Cena DECIMAL, VkCena DECIMAL, VodeckiArtikal NCHAR(1), KolicZbir NCHAR(1), FiraProc DECIMAL,
    Za_Kolku DECIMAL, Sifra_Formula NVARCHAR(20)
);
-- A finished product (MKProiz 'G'): white bread, made of flour and sugar.
INSERT INTO KatArt (Sifra_Art, ImeArt, EdMera, Sifra_Tar, Sifra_Podg, SMatUsl, MKProiz, Aktiven, SeVodiNaZaliha, Koef, Nabavna, Fakturna, DogCena, MalCena, GotCena, Cena, Nom) VALUES
    ('003001', 'Leb bel 0.5kg', 'kom', '002', '000001', 'M', 'G', 'D', 'D', 1, 20, 20, 30, 35, 35, 30, '5310000000043');
INSERT INTO Sostav (Sifra_Art, Sifra_Sur, Ima_Kolic, Cena, VkCena, VodeckiArtikal, KolicZbir, FiraProc, Za_Kolku, Sifra_Formula) VALUES
    ('003001', '001001', 0.4, 38.5, 16.3, 'N', 'N', 0, 1, NULL),
    ('003001', '001002', 0.02, 45, 16.3, 'N', 'N', 0, 1, NULL);
-- Work orders (a-otv-rabnal, MaskRabN / BazaRabN): the header by cost unit and number, its items
-- (the products to make), and the material documents tied to an order (a-treb-proiz requisitions,
-- a-priem-proiz receipts: a Dokr row plus its DokRabNal link).
CREATE TABLE RabNal (
    RabNalID INTEGER PRIMARY KEY AUTOINCREMENT, Sifra_oeRab INT, Broj_RabN INT, Datum_Otv DATETIME,
    Datum_Zatv DATETIME, Datum_Dog DATETIME, Datum_Rok DATETIME, Opis NVARCHAR(100), Alt_BrojRN, Dogovor,
    Sifra_Kup NVARCHAR(6), Zabel NVARCHAR(200), Sifra_OePrim INT, Dat_Ocek_Zatv DATETIME, Pomosen NCHAR(1),
    Sema_Fix INT, Sema_Surov_Gotov NCHAR(1), Datum_Poc_Proiz DATETIME, Datum_Kr_Proiz DATETIME,
    Stat_RabNal, Opis_RabN, Kolic_Energ_Aktuel DECIMAL, Kolic_Energ_Alt_Aktuel DECIMAL,
    Kolic_Skart_Aktuel DECIMAL, Potros_EdVreme DECIMAL, Proc_Skart_Plan DECIMAL, Sifra_Rab, Garancija,
    PonudaBr, ImeKlient, Tip_RabNal, ImaDDV NCHAR(1), FixTrosoci DECIMAL, Pom_Km INT, Broj_Proekt,
    TekstPosle, Sifra_Kor, Sifra_Art_Sur NVARCHAR(20), Lot, LotOdBrojRabNal NCHAR(1), Sifra_Proiz NVARCHAR(20),
    Datum_Poc_Serv DATETIME, Datum_Izdav DATETIME, Sifra_Rab_2, Tip_Operacija, AltSerBr1, AltSerBr2,
    RNPpole1, RNPpole2, RNPpole3, RNPpole4, RNPpole5, RNPpole6, RNPpole7, RNPpole8, RNPpole9, RNPpole10,
    RNStikl1, RNStikl2, RNStikl3, RNStikl4, RNStikl5, RNStikl6, RNStikl7, RNStikl8, RNStikl9, RNStikl10,
    Sifra_OePolu INT, Sifra_PProces INT, Sifra_Linija, PlanBrivalinLinija DECIMAL
);
CREATE TABLE StaRabNal (
    SRNID INTEGER PRIMARY KEY AUTOINCREMENT, RabNalID INT, Sifra_Art NVARCHAR(20) COLLATE NOCASE,
    Kolic DECIMAL, Cena DECIMAL, KontrSer, Kolic_Repro DECIMAL, Proizv_EdVreme DECIMAL,
    Potros_EdVreme DECIMAL, Sir_Hilz DECIMAL, Opis_StaRab, Proc_Proiz_Od_Repro DECIMAL,
    Proc_Skart_Plan DECIMAL, Kolic_Energ_Aktuel DECIMAL, Kolic_Energ_Alt_Aktuel DECIMAL,
    Kolic_Skart_Aktuel DECIMAL, Ozn_Dekl, Alt_Kolic DECIMAL
);
-- Order 1/1: 100 loaves of bread in unit 1, open.
INSERT INTO RabNal (Sifra_oeRab, Broj_RabN, Datum_Otv, Datum_Dog, Datum_Rok, Opis, Zabel, Sifra_OePrim, Dat_Ocek_Zatv,
    Pomosen, ImaDDV, FixTrosoci, Pom_Km, Sifra_Proiz, Kolic_Energ_Aktuel, Kolic_Energ_Alt_Aktuel, Kolic_Skart_Aktuel, Potros_EdVreme, Proc_Skart_Plan)
VALUES (1, 1, '2026-12-01 00:00:00', '2026-12-01 00:00:00', '2026-12-20 00:00:00', 'Leb za dekemvri', '', 1, '2026-12-20 00:00:00',
    'N', 'N', 0, 0, NULL, 0, 0, 0, 0, 0);
INSERT INTO StaRabNal (RabNalID, Sifra_Art, Kolic, Cena, KontrSer, Kolic_Repro, Proizv_EdVreme, Potros_EdVreme, Sir_Hilz, Opis_StaRab,
    Proc_Proiz_Od_Repro, Proc_Skart_Plan, Kolic_Energ_Aktuel, Kolic_Energ_Alt_Aktuel, Kolic_Skart_Aktuel, Ozn_Dekl, Alt_Kolic)
VALUES (1, '003001', 100, 20, '', 0, 0, 0, 0, '', 0, 0, 0, 0, 0, '', 0);
-- Document types of production: a requisition of materials for a work order (Sifra_Za 1, out of the
-- store) and a receipt of products from production (Sifra_Za 2, into the store).
INSERT INTO TipDok (Sifra_dok, ImeDok, Sifra_Nal, NaslovDok, DaliMater, Dev, Plus_Minus, Vl_Izl, TipDok, Sifra_Za, DaliFin, DaliMarza, DaliFisc, ImaDanok, Zaokr_Suma_Dok) VALUES
    (50, 'Trebovanje za proizvodstvo', 10, 'TREBOVANJE', 'D', 'N', '+', 'I', '1', '1', 'N', 'N', 'N', 'N', 2),
    (60, 'Priem od proizvodstvo', 10, 'PRIEMNICA OD PROIZVODSTVO', 'D', 'N', '+', 'V', '1', '2', 'N', 'N', 'N', 'N', 2);
-- The work-order link of a requisition or receipt (BazaDokRabNal: sp_ZacuvajDokRabNal and the rest).
CREATE TABLE DokRabNal (
    DokrID INTEGER PRIMARY KEY, RabNalID INT, Sifra_Oe INT, Datum_Dok DATETIME, Tip_RabStav NCHAR(1),
    Grupa_DokRab INT, Opis NVARCHAR(100), Sifra_Rab, Sifra_Mas, Sifra_Smena INT, Kolic_Topli DECIMAL,
    PoluprDali NCHAR(1), RabnalID_Zap INT, CasRabLinija DECIMAL, Sifra_PFaza INT
);
-- Production lines, machines, machine operations and downtime reasons (a-sifr-linii, a-sifr-mas,
-- a-opermas, a-pricini-zastoj), the workers and shifts a downtime is booked on, with their code
-- lookups (lkp_<T>: Sifra, Ime, Ime2).
CREATE TABLE Linii (Sifra_Linija INT PRIMARY KEY, ImeLinija NVARCHAR(40), Sifra_Oe INT);
CREATE TABLE Masini (
    Sifra_Mas NVARCHAR(15) PRIMARY KEY COLLATE NOCASE, ImeMas NVARCHAR(40), Linija NVARCHAR(15), Sifra_Oe INT,
    Sifra_MasVid INT, Inv_Broj NVARCHAR(20)
);
CREATE TABLE OperaciiNaMasini (Sifra_Op NVARCHAR(20) PRIMARY KEY COLLATE NOCASE, ImeOp NVARCHAR(40));
CREATE TABLE PriciniZaZastoj (Sifra_PZ NVARCHAR(20) PRIMARY KEY COLLATE NOCASE, ImePZ NVARCHAR(40));
CREATE TABLE Rabotnik (Sifra_Rab INT PRIMARY KEY, ImeRab NVARCHAR(40), Sifra_Oe INT);
CREATE VIEW lkp_Linii AS SELECT Sifra_Linija AS Sifra, ImeLinija AS Ime, '' AS Ime2 FROM Linii;
CREATE VIEW lkp_Masini AS SELECT Sifra_Mas AS Sifra, ImeMas AS Ime, '' AS Ime2 FROM Masini;
CREATE VIEW lkp_OperaciiNaMasini AS SELECT Sifra_Op AS Sifra, ImeOp AS Ime, '' AS Ime2 FROM OperaciiNaMasini;
CREATE VIEW lkp_PriciniZaZastoj AS SELECT Sifra_PZ AS Sifra, ImePZ AS Ime, '' AS Ime2 FROM PriciniZaZastoj;
CREATE VIEW lkp_Rabotnik AS SELECT Sifra_Rab AS Sifra, ImeRab AS Ime, '' AS Ime2 FROM Rabotnik;
CREATE VIEW lkp_Smeni AS SELECT CAST(Sifra_Smena AS INT) AS Sifra, Ime_Smena AS Ime, '' AS Ime2 FROM Smeni;
INSERT INTO Linii VALUES (1, 'Linija za leb', 1);
INSERT INTO Masini VALUES ('M1', 'Pecka 1', '1', 1, NULL, 'INV-001'), ('M2', 'Mesalka', '1', 1, NULL, 'INV-002');
INSERT INTO OperaciiNaMasini VALUES ('PEC', 'Pecenje'), ('MES', 'Mesenje');
INSERT INTO PriciniZaZastoj VALUES ('STRUJA', 'Nema struja'), ('DEFEKT', 'Defekt na masina');
INSERT INTO Rabotnik VALUES (1, 'Petar Petrovski', 1), (2, 'Marija Markovska', 1);
INSERT INTO Smeni (Sifra_Smena, Ime_Smena, Aktivna) VALUES ('1', 'Prva smena', 'D'), ('2', 'Vtora smena', 'D');
-- Downtime (a-zastoi, MaskZastoi / BazaZastoi): by unit, day, shift, worker and work order, one row
-- per machine, operation and reason with the hours lost; a-izvzastoi and a-analiza-zastoi report it.
CREATE TABLE Zastoi (
    ZastojID INTEGER PRIMARY KEY AUTOINCREMENT, Sifra_OE INT, Datum_Vreme DATETIME, Sifra_Smena INT, Sifra_Rab INT,
    Br_RabNal INT, Sifra_Mas NVARCHAR(15), Sifra_Op NVARCHAR(20), Sifra_PZ NVARCHAR(20), Sifra_Linija NVARCHAR(15),
    Casovi DECIMAL, Komentar NVARCHAR(200)
);
INSERT INTO Zastoi (Sifra_OE, Datum_Vreme, Sifra_Smena, Sifra_Rab, Br_RabNal, Sifra_Mas, Sifra_Op, Sifra_PZ, Sifra_Linija, Casovi, Komentar)
VALUES (1, '2026-12-10 00:00:00', 1, 1, 1, 'M1', 'PEC', 'STRUJA', '1', 1.5, 'Izgore osiguruvac');
-- Norms (a-vnes-def-normi, MaskDefNormi / BazaDefNormi): how many of an article a machine makes in
-- one operation's unit of time (Brivalin).
CREATE TABLE DefNormi (Sifra_Mas NVARCHAR(15) COLLATE NOCASE, Sifra_Op NVARCHAR(20) COLLATE NOCASE, Sifra_Art NVARCHAR(20) COLLATE NOCASE, Brivalin INT);
INSERT INTO DefNormi VALUES ('M1', 'PEC', '003001', 120);

-- The installation's production units (Konfig proiz_org_proizv, proiz_org_polu): unit 1. A work
-- order's unit fields take them when entered; 0 names no unit, and the unit lookup refuses it.
UPDATE Konfig SET proiz_org_proizv = 1, proiz_org_polu = 1;

-- Milk intake (a-otkupmleko): document type 88, one receipt a supplier a day, written by the
-- program's own document save; sp_DajKomintZaOtkup lists the day's receipts of the article.
INSERT INTO TipDok (Sifra_dok, ImeDok, Sifra_Nal, NaslovDok, DaliMater, Dev, Plus_Minus, Vl_Izl, TipDok, Sifra_Za, DaliFin, DaliMarza, DaliFisc, ImaDanok, KoeKto) VALUES
    (88, 'Otkup mleko', 10, 'OTKUP', 'D', 'N', '+', 'V', '1', '2', 'N', 'N', 'N', 'N', '2200');
-- Measurements for the milk payout (a-merenjazaart, BazaMerenjaZaArt): fat and protein of one
-- supplier's article on one day; one stored for supplier 000002 on 10.12.2026.
CREATE TABLE MerenjaZaArt (Sifra_Kup NVARCHAR(20), Datum DATE, Sifra_Art NVARCHAR(20), Vrednost DECIMAL(18,4), Proteini DECIMAL(18,4),
    PRIMARY KEY (Sifra_Kup, Datum, Sifra_Art));
INSERT INTO MerenjaZaArt VALUES ('000002', '2026-12-10', '001001', 3.6, 3.1);

-- Recipes (a-recepturi, MaskSostavKontr / BazaSostavKontr): a finished article's materials by recipe
-- code (KontrSer), with the batch it is for (Za_Kolku) and its date. Recipe R1 of the bread: a
-- 100 kg batch of flour 60 and sugar 2.
CREATE TABLE SostavKontr (
    Sifra_Art NVARCHAR(20) COLLATE NOCASE, KontrSer NVARCHAR(25) COLLATE NOCASE, Sifra_Sur NVARCHAR(20) COLLATE NOCASE,
    Ima_Kolic DECIMAL(18,6), VodeckiArtikal NVARCHAR(1), Za_Kolku DECIMAL(18,4), Datum_Sostav DATETIME
);
INSERT INTO SostavKontr VALUES ('003001', 'R1', '001001', 60, 'D', 100, '2026-12-01 00:00:00'),
    ('003001', 'R1', '001002', 2, 'N', 100, '2026-12-01 00:00:00');
-- Production plans (a-plan-pro-tre, MaskPlanPro / BazaPlanPro): by plant (Sif_GrOrg, the screen's
-- default GRADSK), plan type and number; the items are the finished articles to make (GotovSur 'G',
-- with their recipe) and the materials they need (GotovSur 'S').
INSERT INTO GrOrg (Sif_GrOrg, Ime_GrOrg, Aktivna) VALUES ('GRADSK', 'Gradsko proizvodstvo', 'D');
CREATE TABLE PlanPro (
    Sif_GrOrg NVARCHAR(6) COLLATE NOCASE, Sifra_nar INT, Broj_Plan NVARCHAR(10) COLLATE NOCASE, Datum_Plan DATETIME,
    Za_Datum_Od DATETIME, Za_Datum_Do DATETIME, Sifra_Pat NVARCHAR(10), ZabelPlan NVARCHAR(100), Varij_Plan NVARCHAR(10),
    Status_Plan NVARCHAR(10)
);
CREATE TABLE PlanProSta (
    Sif_GrOrg NVARCHAR(6) COLLATE NOCASE, Sifra_nar INT, Broj_Plan NVARCHAR(10) COLLATE NOCASE, Sifra_Art NVARCHAR(20) COLLATE NOCASE,
    KontrSer NVARCHAR(25), Rbr INT, Kolic DECIMAL(18,4), Zaliha DECIMAL(18,4), GotovSur NVARCHAR(1), Koefic DECIMAL(18,6),
    Presm_Kolic DECIMAL(18,4)
);
-- Plan type 1 (the screen's default): the plan of the production of the day.
INSERT INTO TipNarac (Sifra_Nar, ImeNar, Naslov, Plus_Minus, VlIzl, DaliVredn, DaliKolic, DaliDev, Dozv_Neg) VALUES
    (1, 'Plan na proizvodstvo', 'PLAN', '+', 'V', 'N', 'D', 'N', 'D');

-- The documents seeded below are of November 2025, so that the other areas' reports of 2026 do not
-- count them. Milk payout lists (a-isplatni_listi, PodgIspListi / IzvOtkup.IsplatniListi): they read the
-- collective purchase notes that a-obrzbpri (ObrZbPri) makes of the intake receipts (type 88), one a
-- supplier, in the system unit 301 as document type 2 (the intake receipt keeps the collective
-- note's id in DokrZbId). Stored: supplier 000002's intake of 20.11.2025 (100 l of raw milk 004001,
-- whose fat 3.8 is measured that day) and its collective note 301/2/1 at 30 a litre, 5 % flat rate.
INSERT INTO OrgEd (Sifra_OE, ImeOrg, GolMal, SMatFin, CeniSoDanok, DanDokMaska, OrgGrad)
VALUES (301, 'Otkup (sistemska)', 'G', 'M', 'N', 'N', 'Skopje');
INSERT INTO KatArt (Sifra_Art, ImeArt, EdMera, Sifra_Tar, Sifra_Podg, SMatUsl, MKProiz, Aktiven, SeVodiNaZaliha, Koef, Nabavna, Fakturna, DogCena, MalCena, GotCena, Cena) VALUES
    ('004001', 'Mleko surovo', 'l', '002', '000001', 'M', 'S', 'D', 'D', 1, 30, 30, 30, 30, 30, 30);
INSERT INTO MerenjaZaArt VALUES ('000002', '2025-11-20', '004001', 3.8, 3.2);
INSERT INTO TipDok (Sifra_dok, ImeDok, Sifra_Nal, NaslovDok, DaliMater, Dev, Plus_Minus, Vl_Izl, TipDok, Sifra_Za, DaliFin, DaliMarza, DaliFisc, ImaDanok, KoeKto) VALUES
    (2, 'Otkupna beleska zbirna', 10, 'OTKUPNA BELESKA', 'D', 'N', '+', 'V', '1', '2', 'D', 'N', 'N', 'D', '2200');
INSERT INTO Dokr (Sifra_oe, Sifra_dok, Broj_dok, VlIzl, Sifra_Za, Sifra_nal, Broj_nal, Sifra_Kup, Datum_dok, DanDokCena, Pec_Fisc)
VALUES (301, 2, 1, 'V', '2', 10, 0, '000002', '2025-11-20', 'N', 0),
       (301, 88, 1, 'V', '2', 10, 0, '000002', '2025-11-20', 'N', 0);
UPDATE Dokr SET DokrZbId = (SELECT z.DokrID FROM Dokr z WHERE z.Sifra_oe = 301 AND z.Sifra_dok = 2 AND z.Broj_dok = 1)
WHERE Sifra_oe = 301 AND Sifra_dok = 88 AND Broj_dok = 1;
INSERT INTO Stavr (DokrID, Sifra_OE, Sifra_Dok, Broj_Dok, RBr, Datum_Dok, Sifra_Art, Sifra_Kup, VlIzl, Kolic, Cena, DokCena, MagCena, NabCena, POsn, PTar, Uces, DanDokCena)
SELECT d.DokrID, d.Sifra_oe, d.Sifra_dok, d.Broj_dok, 1, d.Datum_dok, '004001', d.Sifra_Kup, 'V', 100, 30, 30, 30, 30, 5, '002', 0, 'N'
FROM Dokr d WHERE d.Sifra_oe = 301 AND d.Sifra_dok IN (2, 88) AND d.Broj_dok = 1;

-- Yield by recipe (a-rand_GR, PodgRandGR / IzvProizvodstvo.RandemanGR): the plant GRADSK is a
-- production plant (DaliPogon) of unit 90, whose receipt from production 90/60/1 of 20.11.2025
-- took in 500 loaves of bread by recipe R1 (the item's control number).
UPDATE GrOrg SET DaliPogon = 'D' WHERE Sif_GrOrg = 'GRADSK';
CREATE TABLE IF NOT EXISTS SGrOrg (Sif_GrOrg NVARCHAR(6) COLLATE NOCASE, Sifra_OE INT);
INSERT INTO OrgEd (Sifra_OE, ImeOrg, GolMal, SMatFin, CeniSoDanok, DanDokMaska, OrgGrad)
VALUES (90, 'Pogon leb', 'G', 'M', 'N', 'N', 'Skopje');
INSERT INTO SGrOrg (Sif_GrOrg, Sifra_OE) VALUES ('GRADSK', 90);
INSERT INTO Dokr (Sifra_oe, Sifra_dok, Broj_dok, VlIzl, Sifra_Za, Sifra_nal, Broj_nal, Datum_dok, DanDokCena, Pec_Fisc)
VALUES (90, 60, 1, 'V', '2', 10, 0, '2025-11-20', 'N', 0);
INSERT INTO Stavr (DokrID, Sifra_OE, Sifra_Dok, Broj_Dok, RBr, Datum_Dok, Sifra_Art, VlIzl, Kolic, Cena, DokCena, MagCena, NabCena, POsn, PTar, Uces, DanDokCena, KontrSer)
SELECT d.DokrID, d.Sifra_oe, d.Sifra_dok, d.Broj_dok, 1, d.Datum_dok, '003001', 'V', 500, 20, 20, 20, 20, 5, '002', 0, 'N', 'R1'
FROM Dokr d WHERE d.Sifra_oe = 90 AND d.Sifra_dok = 60 AND d.Broj_dok = 1;

-- Meat processing (a-vlezporand, a-rand-meso): the plant DISTM (DaliPogon) of unit 503, which the
-- intake screen takes live animals into (type 16) and delivers the meat from (types 81 to 87).
-- Supplier 000002 brought 10 pigs of 1000 kg on 19.11.2025 (503/16/1); on 20.11.2025 503/81/1 gave
-- 20 half carcasses of 780 kg to the shops, with no yield percentage yet.
INSERT INTO GrOrg (Sif_GrOrg, Ime_GrOrg, Aktivna, DaliPogon) VALUES ('DISTM', 'Distribucija meso', 'D', 'D');
INSERT INTO OrgEd (Sifra_OE, ImeOrg, GolMal, SMatFin, CeniSoDanok, DanDokMaska, OrgGrad)
VALUES (503, 'Klanica', 'G', 'M', 'N', 'N', 'Skopje');
INSERT INTO SGrOrg (Sif_GrOrg, Sifra_OE) VALUES ('DISTM', 503);
INSERT INTO KatArt (Sifra_Art, ImeArt, EdMera, Sifra_Tar, Sifra_Podg, SMatUsl, MKProiz, Aktiven, SeVodiNaZaliha, Koef, Nabavna, Fakturna, DogCena, MalCena, GotCena, Cena) VALUES
    ('005001', 'Svinja ziva', 'kg', '002', '000001', 'M', 'S', 'D', 'D', 1, 90, 90, 90, 90, 90, 90),
    ('005002', 'Svinski polutki', 'kg', '002', '000001', 'M', 'G', 'D', 'D', 1, 150, 150, 170, 190, 190, 170);
INSERT INTO TipDok (Sifra_dok, ImeDok, Sifra_Nal, NaslovDok, DaliMater, Dev, Plus_Minus, Vl_Izl, TipDok, Sifra_Za, DaliFin, DaliMarza, DaliFisc, ImaDanok, Zaokr_Suma_Dok) VALUES
    (16, 'Priem ziv dobitok', 10, 'PRIEMNICA', 'D', 'N', '+', 'V', '1', '2', 'N', 'N', 'N', 'N', 2),
    (81, 'Isporaka meso', 10, 'ISPRATNICA', 'D', 'N', '+', 'I', '1', '1', 'N', 'N', 'N', 'N', 2);
INSERT INTO Dokr (Sifra_oe, Sifra_dok, Broj_dok, VlIzl, Sifra_Za, Sifra_nal, Broj_nal, Sifra_Kup, Datum_dok, DanDokCena, Pec_Fisc)
VALUES (503, 16, 1, 'V', '2', 10, 0, '000002', '2025-11-19', 'N', 0), (503, 81, 1, 'I', '1', 10, 0, NULL, '2025-11-20', 'N', 0);
INSERT INTO Stavr (DokrID, Sifra_OE, Sifra_Dok, Broj_Dok, RBr, Datum_Dok, Sifra_Art, Sifra_Kup, VlIzl, Kolic, Alt_Kolic, Cena, DokCena, MagCena, NabCena, POsn, PTar, Uces, DanDokCena, Proc_Rand)
SELECT d.DokrID, d.Sifra_oe, d.Sifra_dok, d.Broj_dok, 1, d.Datum_dok, CASE d.Sifra_dok WHEN 16 THEN '005001' ELSE '005002' END, d.Sifra_Kup, d.VlIzl,
    CASE d.Sifra_dok WHEN 16 THEN 1000 ELSE 780 END, CASE d.Sifra_dok WHEN 16 THEN 10 ELSE 20 END,
    CASE d.Sifra_dok WHEN 16 THEN 90 ELSE 170 END, 0, 0, 0, 5, '002', 0, 'N', 0
FROM Dokr d WHERE d.Sifra_oe = 503 AND d.Sifra_dok IN (16, 81) AND d.Broj_dok = 1;

-- Materials and products of work orders (a-potr_sur, PodgPvoPoRabNal "PotrSur"): unit 90's work
-- order 90/1 took in the receipt 90/60/1 (500 loaves), tied to it as its product ('P').
INSERT INTO RabNal (Sifra_oeRab, Broj_RabN, Datum_Otv, Datum_Dog, Datum_Rok, Opis, Zabel, Sifra_OePrim, Dat_Ocek_Zatv,
    Pomosen, ImaDDV, FixTrosoci, Pom_Km, Kolic_Energ_Aktuel, Kolic_Energ_Alt_Aktuel, Kolic_Skart_Aktuel, Potros_EdVreme, Proc_Skart_Plan)
VALUES (90, 1, '2025-11-19 00:00:00', '2025-11-19 00:00:00', '2025-11-20 00:00:00', 'Leb za 20.11', '', 90, '2025-11-20 00:00:00',
    'N', 'N', 0, 0, 0, 0, 0, 0, 0);
INSERT INTO StaRabNal (RabNalID, Sifra_Art, Kolic, Cena, KontrSer, Kolic_Repro, Proizv_EdVreme, Potros_EdVreme, Sir_Hilz, Opis_StaRab,
    Proc_Proiz_Od_Repro, Proc_Skart_Plan, Kolic_Energ_Aktuel, Kolic_Energ_Alt_Aktuel, Kolic_Skart_Aktuel, Ozn_Dekl, Alt_Kolic)
SELECT RabNalID, '003001', 500, 20, 'R1', 0, 0, 0, 0, '', 0, 0, 0, 0, 0, '', 0 FROM RabNal WHERE Sifra_oeRab = 90 AND Broj_RabN = 1;
INSERT INTO DokRabNal (DokrID, RabNalID, Sifra_Oe, Datum_Dok, Tip_RabStav)
SELECT d.DokrID, r.RabNalID, 90, d.Datum_dok, 'P' FROM Dokr d, RabNal r
WHERE d.Sifra_oe = 90 AND d.Sifra_dok = 60 AND d.Broj_dok = 1 AND r.Sifra_oeRab = 90 AND r.Broj_RabN = 1;

-- Collective purchase notes (a-obrzbpri, ObrZbPri): supplier 000002's intake receipt 301/88/2 of
-- 11.11.2025 (150 l of raw milk at 32), not yet in a collective note; a run up to 11.11.2025 makes
-- it one (301/2/2).
INSERT INTO Dokr (Sifra_oe, Sifra_dok, Broj_dok, VlIzl, Sifra_Za, Sifra_nal, Broj_nal, Sifra_Kup, Datum_dok, DanDokCena, Pec_Fisc)
VALUES (301, 88, 2, 'V', '2', 10, 0, '000002', '2025-11-11', 'N', 0);
INSERT INTO Stavr (DokrID, Sifra_OE, Sifra_Dok, Broj_Dok, RBr, Datum_Dok, Sifra_Art, Sifra_Kup, VlIzl, Kolic, Cena, DokCena, MagCena, NabCena, POsn, PTar, Uces, DanDokCena)
SELECT d.DokrID, d.Sifra_oe, d.Sifra_dok, d.Broj_dok, 1, d.Datum_dok, '004001', d.Sifra_Kup, 'V', 150, 32, 32, 32, 32, 5, '002', 0, 'N'
FROM Dokr d WHERE d.Sifra_oe = 301 AND d.Sifra_dok = 88 AND d.Broj_dok = 2;

-- Production in progress (a-proizv_votek, PodgPvoPoRabNal "TekPvo"): unit 90's work order 90/2 of
-- 11.11.2025 for 200 loaves, none made yet; order 90/1 is made in full (its receipt 90/60/1).
INSERT INTO RabNal (Sifra_oeRab, Broj_RabN, Datum_Otv, Datum_Dog, Datum_Rok, Opis, Zabel, Sifra_OePrim, Dat_Ocek_Zatv,
    Pomosen, ImaDDV, FixTrosoci, Pom_Km, Kolic_Energ_Aktuel, Kolic_Energ_Alt_Aktuel, Kolic_Skart_Aktuel, Potros_EdVreme, Proc_Skart_Plan)
VALUES (90, 2, '2025-11-11 00:00:00', '2025-11-11 00:00:00', '2025-11-12 00:00:00', 'Leb za 12.11', '', 90, '2025-11-12 00:00:00',
    'N', 'N', 0, 0, 0, 0, 0, 0, 0);
INSERT INTO StaRabNal (RabNalID, Sifra_Art, Kolic, Cena, KontrSer, Kolic_Repro, Proizv_EdVreme, Potros_EdVreme, Sir_Hilz, Opis_StaRab,
    Proc_Proiz_Od_Repro, Proc_Skart_Plan, Kolic_Energ_Aktuel, Kolic_Energ_Alt_Aktuel, Kolic_Skart_Aktuel, Ozn_Dekl, Alt_Kolic)
SELECT RabNalID, '003001', 200, 20, 'R1', 0, 0, 0, 0, '', 0, 0, 0, 0, 0, '', 0 FROM RabNal WHERE Sifra_oeRab = 90 AND Broj_RabN = 2;

-- Sales by colour and size (a-prod_poboigol, PodgEvidF "PROD"): the shop 302 sold T-shirts 006001
-- on the retail bill 302/100/1 of 11.11.2025 (no client); an item's colour and size are in its lot
-- ("article colour:size").
INSERT INTO OrgEd (Sifra_OE, ImeOrg, GolMal, SMatFin, CeniSoDanok, DanDokMaska, OrgGrad)
VALUES (302, 'Prodavnica konfekcija', 'G', 'M', 'N', 'N', 'Skopje');
INSERT INTO KatArt (Sifra_Art, ImeArt, EdMera, Sifra_Tar, Sifra_Podg, SMatUsl, MKProiz, Aktiven, SeVodiNaZaliha, Koef, Nabavna, Fakturna, DogCena, MalCena, GotCena, Cena) VALUES
    ('006001', 'Maica pamuk', 'kom', '002', '000001', 'M', 'T', 'D', 'D', 1, 200, 300, 300, 350, 350, 300);
INSERT INTO Dokr (Sifra_oe, Sifra_dok, Broj_dok, VlIzl, Sifra_Za, Sifra_nal, Broj_nal, Sifra_Kup, Datum_dok, DanDokCena, Pec_Fisc)
VALUES (302, 100, 1, 'I', '1', 10, 0, NULL, '2025-11-11', 'N', 0);
INSERT INTO Stavr (DokrID, Sifra_OE, Sifra_Dok, Broj_Dok, RBr, Datum_Dok, Sifra_Art, Sifra_Kup, VlIzl, Kolic, Cena, DokCena, MagCena, NabCena, POsn, PTar, Uces, DanDokCena, LotBr)
SELECT d.DokrID, d.Sifra_oe, d.Sifra_dok, d.Broj_dok, v.RBr, d.Datum_dok, '006001', d.Sifra_Kup, 'I', v.Kolic, 300, 300, 200, 200, 18, '002', 0, 'N', v.Lot
FROM Dokr d, (SELECT 1 AS RBr, 3 AS Kolic, '006001 CRVENA:M' AS Lot UNION ALL SELECT 2, 2, '006001 CRVENA:L'
    UNION ALL SELECT 3, 4, '006001 CRVENA:M') v
WHERE d.Sifra_oe = 302 AND d.Sifra_dok = 100 AND d.Broj_dok = 1;

-- Semi-fixed costs (a-semi_fix, MaskSemiFix / BazaSemiFix): a scheme's cost articles (services) with
-- their price a unit and whether it goes by the leading article; scheme 1: electricity 008001 at 2.5.
CREATE TABLE ProizvTrosFix (Proiz_Sema NVARCHAR(10) COLLATE NOCASE, Sifra_Art NVARCHAR(20) COLLATE NOCASE, Cena DECIMAL(18,4),
    PoVodeckiArtikal NVARCHAR(1));
INSERT INTO KatArt (Sifra_Art, ImeArt, EdMera, Sifra_Tar, Sifra_Podg, SMatUsl, MKProiz, Aktiven, SeVodiNaZaliha, Koef, Nabavna, Fakturna, DogCena, MalCena, GotCena, Cena) VALUES
    ('008001', 'Struja vo proizvodstvo', 'kWh', '002', '000001', 'U', '', 'D', 'N', 1, 0, 0, 0, 0, 0, 0),
    ('008002', 'Rabota na pecka', 'cas', '002', '000001', 'U', '', 'D', 'N', 1, 0, 0, 0, 0, 0, 0);
INSERT INTO ProizvTrosFix VALUES ('1', '008001', 2.5, 'N');

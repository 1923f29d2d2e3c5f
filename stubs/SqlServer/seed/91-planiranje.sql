-- Seed of the planning area (planning and costing): the article plans of an org unit
-- (a-plan-az by month, a-plan-az-god for the year; BazaPlanAz), one header per unit, plan name,
-- year and kind (PlanGodMes 'M' monthly, 'G' yearly) and one item per article and month (month 0
-- in a yearly plan).
CREATE TABLE PlanAz (
    Sifra_OE INT, ImePlan NVARCHAR(30) COLLATE NOCASE, Godina INT, PlanGodMes NCHAR(1),
    PRIMARY KEY (Sifra_OE, ImePlan, Godina, PlanGodMes)
);
CREATE TABLE PlanAzSta (
    Sifra_OE INT, ImePlan NVARCHAR(30) COLLATE NOCASE, Godina INT, PlanGodMes NCHAR(1), Rbr INT,
    Sifra_Art NVARCHAR(20) COLLATE NOCASE, Mesec INT, Kolic DECIMAL, Vred DECIMAL, Proc DECIMAL, Cena DECIMAL
);
-- Unit 1's monthly sales plan for 2026: sugar 001002, 100 kg a month in the first quarter.
INSERT INTO PlanAz VALUES (1, 'PRODAZBA', 2026, 'M');
INSERT INTO PlanAzSta (Sifra_OE, ImePlan, Godina, PlanGodMes, Rbr, Sifra_Art, Mesec, Kolic, Vred, Proc, Cena)
SELECT 1, 'PRODAZBA', 2026, 'M', 1, '001002', m, CASE WHEN m <= 3 THEN 100 ELSE 0 END, 0, 0, 0
FROM (SELECT 1 AS m UNION ALL SELECT 2 UNION ALL SELECT 3 UNION ALL SELECT 4 UNION ALL SELECT 5 UNION ALL SELECT 6
      UNION ALL SELECT 7 UNION ALL SELECT 8 UNION ALL SELECT 9 UNION ALL SELECT 10 UNION ALL SELECT 11 UNION ALL SELECT 12);

-- The general (sales) plans of a-planprodproiz (BazaPlanProdProiz): a plan number with its name,
-- unit and grouping, and its items (articles, or whatever VidPodelArt groups by) per year and month.
-- Reviewed against the sales of the month by a-pregl-plan-real / a-izv-plan-real.
CREATE TABLE PlanGener (
    Sifra_Plan INT PRIMARY KEY, ImePlan NVARCHAR(30), Sifra_Oe INT, Sif_GrOrg NVARCHAR(6), VidPodelKup NVARCHAR(2),
    Sif_PodelKup NVARCHAR(10), Sifra_Obj INT, VidPodelArt NVARCHAR(2), VredSoDDV NCHAR(1), Datum_Plan DATETIME
);
CREATE TABLE PlanGenerStavki (
    Sifra_Plan INT, Godina INT, Mesec INT, Sif_PodelArt NVARCHAR(20) COLLATE NOCASE, Kolic DECIMAL, Vrednost DECIMAL, Rabat DECIMAL
);
-- Plan 1: unit 1 sells 50 kg of sugar 001002 for 3000 in December 2026 (the invoice 10/1 of
-- 40-analizi sold 20 kg at 60).
INSERT INTO PlanGener (Sifra_Plan, ImePlan, Sifra_Oe, VidPodelKup, VidPodelArt, VredSoDDV, Datum_Plan)
VALUES (1, 'Prodazba 2026', 1, 'K', '', 'N', '2026-01-05');
INSERT INTO PlanGenerStavki VALUES (1, 2026, 12, '001002', 50, 3000, 0);
-- The plan lookup (the plan fields of a-izv-plan-real, SP_lkpSleden_PlanGener).
CREATE VIEW lkp_PlanGener AS SELECT Sifra_Plan AS Sifra, ImePlan AS Ime, '' AS Ime2 FROM PlanGener;

-- Groups of analytical accounts for the budget (a-grupikonta's GrAnalPlan) and the budget plans
-- by division, account or account group (MaskPlanBudzet, a-plan-budzet_granal; BazaPlanBudzet):
-- one header per code kind (KojSifr DIV / ANAL / GRANAL) and year, one amount per code and month.
CREATE TABLE GrAnalPlan (
    Sif_GrAnalPlan NVARCHAR(10) PRIMARY KEY COLLATE NOCASE, Ime_GrAnalPlan NVARCHAR(40), Subtotal1 NVARCHAR(10), Subtotal2 NVARCHAR(10)
);
INSERT INTO GrAnalPlan (Sif_GrAnalPlan, Ime_GrAnalPlan) VALUES ('100', 'Prihodi od prodazba'), ('200', 'Trosoci za materijal');
CREATE VIEW lkp_GrAnalPlan AS SELECT Sif_GrAnalPlan AS Sifra, Ime_GrAnalPlan AS Ime, '' AS Ime2 FROM GrAnalPlan;
CREATE TABLE PlanBudzet (KojSifr NVARCHAR(10), Godina INT, PRIMARY KEY (KojSifr, Godina));
CREATE TABLE PlanBudzetSta (KojSifr NVARCHAR(10), Godina INT, Rbr INT, Sifra NVARCHAR(20) COLLATE NOCASE, Mesec INT, Iznos DECIMAL);

-- Planned prices (a-ceniplanski, BazaCeniPlanski) of a group of org units from a date, one price an
-- article; reviewed by a-pregceniplan / a-anal_plancen. The groups: PL (shops, one planned price
-- list, ZaedPlanCeni 'D') with unit 1, and MG (warehouses, 'N': refused by a-ceniplanski). The
-- members table SGrOrg is made only if no other part made it.
INSERT INTO GrOrg (Sif_GrOrg, Ime_GrOrg, Aktivna, ZaedPlanCeni) VALUES ('PL', 'Prodavnici', 'D', 'D'), ('MG', 'Magacini', 'D', 'N');
CREATE TABLE IF NOT EXISTS SGrOrg (Sif_GrOrg NVARCHAR(6) COLLATE NOCASE, Sifra_OE INT);
INSERT INTO SGrOrg (Sif_GrOrg, Sifra_OE) VALUES ('PL', 1);
CREATE TABLE CeniPlanski (
    Sif_GrOrg NVARCHAR(6) COLLATE NOCASE, Vazi_Od DATETIME, Sifra_Art NVARCHAR(20) COLLATE NOCASE, Cena DECIMAL, DanCena NCHAR(1)
);
INSERT INTO CeniPlanski VALUES ('PL', '2026-01-01 00:00:00', '001002', 62, 'N');

-- Livestock (a-stocarstvo): the breeds of animals (a-rasa, BazaRasa).
CREATE TABLE Rasa (Sif_Rasa INT PRIMARY KEY, ImeRasa NVARCHAR(50));
INSERT INTO Rasa (Sif_Rasa, ImeRasa) VALUES (1, 'Holstajn');
CREATE VIEW lkp_Rasa AS SELECT Sif_Rasa AS Sifra, ImeRasa AS Ime, '' AS Ime2 FROM Rasa;

-- Packaging materials (a-spec-mat-amb): the kinds of packaging material (a-vid-mat-pak,
-- BazaKatSpecTipMat), returnable or not.
CREATE TABLE KatSpecTipMat (
    Sifra_TipMat INT PRIMARY KEY, ImeTipMat NVARCHAR(40), Povratna NCHAR(1), Param1 DECIMAL, Param2 DECIMAL, Aktiven NCHAR(1), Tip NVARCHAR(5)
);
INSERT INTO KatSpecTipMat VALUES (1, 'Karton', 'N', 0, 0, 'D', '');
CREATE VIEW lkp_KatSpecTipMat AS SELECT Sifra_TipMat AS Sifra, ImeTipMat AS Ime, '' AS Ime2 FROM KatSpecTipMat;
-- The packaging of an article (a-def-mat-pak, BazaKatSpecPakuv): its packaging components, each
-- of a kind of material, with the weight, from a date.
CREATE TABLE KatSpecPakuv (
    Sifra_Art NVARCHAR(20) COLLATE NOCASE, Opis_Komp NVARCHAR(60), Tezina DECIMAL, Sifra_TipMat INT, Vid_Pakuv NVARCHAR(1), Datum DATETIME
);
-- Sugar 001002 comes in a 1 kg paper bag of the carton kind.
INSERT INTO KatSpecPakuv (Sifra_Art, Opis_Komp, Tezina, Sifra_TipMat, Vid_Pakuv, Datum) VALUES ('001002', 'Kesa', 0.01, 1, '2', '2026-01-01');

-- The cost price of finished products by month (a-nabcena_gotproiz, BazaCenNabPoArt): per article,
-- year and month the parts for raw materials, energy, depreciation, wages and other.
CREATE TABLE CenNabPoArt (
    Sifra_Art NVARCHAR(20) COLLATE NOCASE, Godina INT, Mesec INT, Cena_Surovini DECIMAL, Cena_Energ DECIMAL,
    Cena_Amort DECIMAL, Cena_Plata DECIMAL, Cena_Dr DECIMAL
);
-- Flour 001001's cost price for October 2026.
INSERT INTO CenNabPoArt VALUES ('001001', 2026, 10, 28, 2, 1, 4, 0.5);
-- The shops' earlier list of 1 June 2025: sugar at 58.
INSERT INTO CeniPlanski VALUES ('PL', '2025-06-01 00:00:00', '001002', 58, 'N');

-- The analytical accounts of a group of a-grupikonta (BazaGrAnalPlan's account list): each with
-- its side (D_P_SD_SP: D debit, P credit, SD / SP debit / credit balance, or NULL).
CREATE TABLE GrAnalPlanSt (Sif_GrAnalPlan NVARCHAR(10) COLLATE NOCASE, Kto_anal NVARCHAR(10), D_P_SD_SP NVARCHAR(2));
INSERT INTO GrAnalPlanSt VALUES ('100', '7600', 'P');
-- The budget of 2026 by account group (a-pregl_budzet_granal reviews it against the postings of
-- 30-finansii): sales revenue group 100, 1000 in December; materials group 200, 300 in November.
INSERT INTO PlanBudzet VALUES ('GRANAL', 2026);
INSERT INTO PlanBudzetSta VALUES ('GRANAL', 2026, 1, '100', 12, 1000), ('GRANAL', 2026, 2, '200', 11, 300);

-- Livestock documents (a-vnes-dokr-stocar, MaskDokrStocar / BazaDokrStocar): a goods document of
-- a unit whose lines are animals by ear tag (DokrStocar: head count, weight, price, breed, parents,
-- birth date) in a cost centre (a farm, TrosokMesto, a-trosokmesto) and a division (the animals'
-- category, whose article carries the document's one summary item, and the category they move on
-- to). Document type 75 takes animals in (born or bought), 76 takes them out.
CREATE TABLE TrosokMesto (
    Sifra_TrosM INT PRIMARY KEY, ImeTrosM NVARCHAR(40), Sifra_OE INT, Kapacitet DECIMAL, EdMera NVARCHAR(5), Vid INT, Navodnuvanje NVARCHAR(1)
);
INSERT INTO TrosokMesto (Sifra_TrosM, ImeTrosM, Sifra_OE, Kapacitet, EdMera, Vid) VALUES (1, 'Farma Sever', 1, 200, 'grl', 0);
CREATE VIEW lkp_TrosokMesto AS SELECT Sifra_TrosM AS Sifra, ImeTrosM AS Ime, '' AS Ime2 FROM TrosokMesto;
CREATE VIEW Matic_TrosokMesto AS SELECT *, Sifra_TrosM AS Kluc FROM TrosokMesto;
CREATE TRIGGER Matic_TrosokMesto_Brisi INSTEAD OF DELETE ON Matic_TrosokMesto BEGIN DELETE FROM TrosokMesto WHERE Sifra_TrosM = OLD.Kluc; END;
INSERT INTO KatArt (Sifra_Art, ImeArt, EdMera, Sifra_Tar, Sifra_Podg, SMatUsl, Aktiven, SeVodiNaZaliha, Koef, Nabavna, Fakturna, DogCena, MalCena, GotCena, Cena) VALUES
    ('007001', 'Telinja zivi', 'kg', '002', '000001', 'M', 'D', 'D', 1, 0, 0, 0, 0, 0, 0);
INSERT INTO Divizii (Sifra_Div, ImeDiv, Sifra_Art, Sledna_Div) VALUES (81, 'Telinja', '007001', 82), (82, 'Junci', '007001', NULL);
INSERT INTO TipDok (Sifra_dok, ImeDok, Sifra_Nal, NaslovDok, DaliMater, Dev, Plus_Minus, Vl_Izl, TipDok, Sifra_Za, DaliFin, DaliMarza, DaliFisc, ImaDanok, Zaokr_Suma_Dok) VALUES
    (75, 'Priplod', 10, 'PRIPLOD', 'D', 'N', '+', 'V', '1', '2', 'N', 'N', 'N', 'N', 12),
    (76, 'Izlez grla', 10, 'IZLEZ GRLA', 'D', 'N', '+', 'I', '1', '1', 'N', 'N', 'N', 'N', 12);
CREATE TABLE DokrStocar (
    DokrID INT, Tip NVARCHAR(1), VlIzl NVARCHAR(1), Sifra_TrosM INT, Sifra_Div INT, Rbr INT,
    BrMarkica NVARCHAR(20) COLLATE NOCASE, Broj INT, Tezina DECIMAL, Cena DECIMAL, Sif_Rasa INT,
    BrMarkicaMajka NVARCHAR(20), BrMarkicaTatko NVARCHAR(20), Datum DATETIME
);
-- Unit 1's calves born on the north farm on 1 December 2026 (document 75/1): tags T-1001 (40 kg)
-- and T-1002 (35 kg), Holstein, mother M-501, at 250 a kg.
INSERT INTO Dokr (Sifra_oe, Sifra_dok, Broj_dok, VlIzl, Sifra_Za, Datum_dok, Sifra_Div, DanDokCena, DanMagCena)
VALUES (1, 75, 1, 'V', '2', '2026-12-01', '81', 'N', 'N');
INSERT INTO DokrStocar (DokrID, Tip, VlIzl, Sifra_TrosM, Sifra_Div, Rbr, BrMarkica, Broj, Tezina, Cena, Sif_Rasa, BrMarkicaMajka, Datum)
SELECT d.DokrID, 'R', 'V', 1, 81, r.Rbr, r.Tag, 1, r.Kg, 250, 1, 'M-501', '2026-12-01'
FROM Dokr d, (SELECT 1 AS Rbr, 'T-1001' AS Tag, 40 AS Kg UNION ALL SELECT 2, 'T-1002', 35) r
WHERE d.Sifra_oe = 1 AND d.Sifra_dok = 75 AND d.Broj_dok = 1;

-- Kinds of machines (a-vid-mas, BazaMasinaVid: a code, a name and a short name).
CREATE TABLE MasinaVid (Sifra_MasVid INT PRIMARY KEY, ImeMasVid NVARCHAR(40), SkrImeMasVid NVARCHAR(10));
INSERT INTO MasinaVid VALUES (1, 'Traktori', 'TRAK');

-- Unit 1's monthly plan MESECEN for December 2026 (a-plan_real_period sets it against the sales of
-- the month by weeks): 40 kg of sugar 001002.
INSERT INTO PlanAz VALUES (1, 'MESECEN', 2026, 'M');
INSERT INTO PlanAzSta (Sifra_OE, ImePlan, Godina, PlanGodMes, Rbr, Sifra_Art, Mesec, Kolic, Vred, Proc, Cena)
VALUES (1, 'MESECEN', 2026, 'M', 1, '001002', 12, 40, 0, 0, 0);

-- The general costs of a-zv_opstitros: unit 1's electricity, 250 in November and 300 in December
-- 2026, on cost account 4100 against the utility's account 2290 (journal 91/1, 91/2).
INSERT INTO Anal (Kto_Anal, ImeAnal, Kto_Sint) VALUES ('4100', 'Elektricna energija', '410'), ('2290', 'Obvrski za struja', '229');
INSERT INTO GStav (Sifra_Nal, Broj_Nal, Datum_Nal, Datum_Dok, Sifra_OE, Kto_Anal, Dolzi, Pobaruva, OdKade, Sts_Kniz, KolkuVrski, RbrNalog, Opis) VALUES
    (91, 1, '2026-11-30', '2026-11-30', 1, '4100', 250, 0, 'S', 'N', 0, 1, 'Struja'),
    (91, 1, '2026-11-30', '2026-11-30', 1, '2290', 0, 250, 'S', 'N', 0, 2, 'Struja'),
    (91, 2, '2026-12-31', '2026-12-31', 1, '4100', 300, 0, 'S', 'N', 0, 1, 'Struja'),
    (91, 2, '2026-12-31', '2026-12-31', 1, '2290', 0, 300, 'S', 'N', 0, 2, 'Struja');

-- The workers (a-rabotnik, BazaRabotnik; the table is seed/90's): the contact columns the record
-- reader takes, and the record view of sp_PodigniMatic.
ALTER TABLE Rabotnik ADD COLUMN Telefon NVARCHAR(20);
ALTER TABLE Rabotnik ADD COLUMN Telefon_Mob NVARCHAR(20);
ALTER TABLE Rabotnik ADD COLUMN Adresa NVARCHAR(30);
ALTER TABLE Rabotnik ADD COLUMN email_adr NVARCHAR(30);
ALTER TABLE Rabotnik ADD COLUMN RabMesto NVARCHAR(15);
CREATE VIEW Matic_Rabotnik AS SELECT *, Sifra_Rab AS Kluc FROM Rabotnik;
CREATE TRIGGER Matic_Rabotnik_Brisi INSTEAD OF DELETE ON Matic_Rabotnik BEGIN DELETE FROM Rabotnik WHERE Sifra_Rab = OLD.Kluc; END;

-- Groups of divisions (a-maskgrdiviz, BazaGrDiviz): a code and a name.
CREATE TABLE GrDiviz (Gr_Div NVARCHAR(6) PRIMARY KEY COLLATE NOCASE, ImeGrDiv NVARCHAR(30));
INSERT INTO GrDiviz VALUES ('GOV', 'Govedarstvo');
CREATE VIEW lkp_GrDiviz AS SELECT Gr_Div AS Sifra, ImeGrDiv AS Ime, '' AS Ime2 FROM GrDiviz;
CREATE VIEW Matic_GrDiviz AS SELECT *, Gr_Div AS Kluc FROM GrDiviz;
CREATE TRIGGER Matic_GrDiviz_Brisi INSTEAD OF DELETE ON Matic_GrDiviz BEGIN DELETE FROM GrDiviz WHERE Gr_Div = OLD.Kluc; END;

-- Groups of operations (a-operac-gr, BazaOperacGr): a code and a name.
CREATE TABLE OperacGr (Sif_OperGr NVARCHAR(6) PRIMARY KEY COLLATE NOCASE, ImeOperGr NVARCHAR(30));
CREATE VIEW lkp_OperacGr AS SELECT Sif_OperGr AS Sifra, ImeOperGr AS Ime, '' AS Ime2 FROM OperacGr;
CREATE VIEW Matic_OperacGr AS SELECT *, Sif_OperGr AS Kluc FROM OperacGr;
CREATE TRIGGER Matic_OperacGr_Brisi INSTEAD OF DELETE ON Matic_OperacGr BEGIN DELETE FROM OperacGr WHERE Sif_OperGr = OLD.Kluc; END;

-- Operations (a-operac, BazaOperac): a code, a name and the group of operations it belongs to;
-- group 000001 (field work) is stored.
INSERT INTO OperacGr VALUES ('000001', 'Raboti na pole');
CREATE TABLE Operac (Sif_Oper NVARCHAR(6) PRIMARY KEY COLLATE NOCASE, ImeOper NVARCHAR(30), Sif_OperGr NVARCHAR(6) COLLATE NOCASE);
CREATE VIEW lkp_Operac AS SELECT Sif_Oper AS Sifra, ImeOper AS Ime, '' AS Ime2 FROM Operac;
CREATE VIEW Matic_Operac AS SELECT *, Sif_Oper AS Kluc FROM Operac;

-- Sub-operations (a-podoperac, BazaPodOperac): numbered within an operation (the program sends
-- both codes as numbers); operation 000001 (ploughing) of group 000001 is stored.
INSERT INTO Operac VALUES ('000001', 'Oranje', '000001');
CREATE TABLE PodOperac (Sif_Oper INT, Sif_PodOper INT, ImePodOper NVARCHAR(100), PRIMARY KEY (Sif_Oper, Sif_PodOper));

-- Production processes (a-proizproces, BazaProizProces): a number and a name.
CREATE TABLE ProizProces (Sifra_PProces INT PRIMARY KEY, Ime_PProces NVARCHAR(40));
CREATE VIEW lkp_ProizProces AS SELECT Sifra_PProces AS Sifra, Ime_PProces AS Ime, '' AS Ime2 FROM ProizProces;

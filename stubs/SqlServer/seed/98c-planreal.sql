-- Production plan against realisation: production phases, the phases of a
-- process, work-order phases, plans of work per operation and their realisation.

-- Production phases (a-proizfazi, BazaProizFazi): a number, a name and the flags of what a phase
-- records (E evidence / V entry / I exit; D or N for unit, article, quantity, price, lot, leader).
CREATE TABLE ProizFazi (Sifra_PFaza INT PRIMARY KEY, Ime_PFaza NVARCHAR(40), VlIzlEv NVARCHAR(1),
    DaliSifOE NVARCHAR(1), DaliSifArt NVARCHAR(1), DaliKolic NVARCHAR(1), DaliAltKolic NVARCHAR(1),
    DaliCena NVARCHAR(1), DaliLotBr NVARCHAR(1), DaliVodecki NVARCHAR(1));
CREATE VIEW lkp_ProizFazi AS SELECT Sifra_PFaza AS Sifra, Ime_PFaza AS Ime, '' AS Ime2 FROM ProizFazi;
INSERT INTO ProizFazi VALUES (91, 'Priem surovina', 'V', 'D', 'D', 'D', 'N', 'D', 'D', 'N');
INSERT INTO ProizFazi VALUES (92, 'Mesenje', 'E', 'D', 'N', 'D', 'N', 'N', 'N', 'D');
INSERT INTO ProizFazi VALUES (93, 'Pecenje', 'I', 'D', 'D', 'D', 'N', 'N', 'D', 'N');

-- The phases of a production process (a-proizprocesfazi, BazaProizProcesFazi): order, phase,
-- description, two loss phases and the process's receiving and requisition phases. Process 91
-- (bread) is stored with phases 91 and 92.
INSERT INTO ProizProces VALUES (91, 'Leb');
CREATE TABLE ProizProcesFazi (Sifra_PProces INT, RbrFaza INT, Sifra_PFaza INT, DodOpisFaza NVARCHAR(60),
    Sifra_Faza_Kalo1 INT, ImeKalo1 NVARCHAR(40), Sifra_Faza_Kalo2 INT, ImeKalo2 NVARCHAR(40),
    Sifra_PFaza_Priem INT, Sifra_PFaza_Treb INT);
INSERT INTO ProizProcesFazi VALUES (91, 1, 91, 'Brasno od magacin', NULL, '', NULL, '', 91, 92);
INSERT INTO ProizProcesFazi VALUES (91, 2, 92, 'Testo', NULL, '', NULL, '', 91, 92);

-- Plans of work per operation (a-plan-rab-po-oper, BazaPlanRabPoOper): a unit's numbered plan with
-- its date and year, and rows of the day to do it, cost centre, division, operation, worker,
-- machines, hours and quantity. Cost centre 91 belongs to unit 2 (a plan of unit 1 refuses it).
INSERT INTO TrosokMesto (Sifra_TrosM, ImeTrosM, Sifra_OE, Kapacitet, EdMera, Vid) VALUES (91, 'Niva Jug', 2, 80, 'ha', 0);
CREATE TABLE PlanRabPoOper (Sifra_OE INT, Broj_Plan INT, Datum_Plan DATETIME, Delov_God NVARCHAR(4), PRIMARY KEY (Sifra_OE, Broj_Plan));
CREATE TABLE PlanRabPoOperStav (Sifra_OE INT, Broj_Plan INT, RbrPozic INT, Datum_ZaReal DATETIME, Sifra_Div INT, Sifra_TrosM INT,
    Sif_Oper NVARCHAR(6) COLLATE NOCASE, Sifra_Rab INT, Sifra_Mas NVARCHAR(15) COLLATE NOCASE, Sifra_Mas_Prikl NVARCHAR(15) COLLATE NOCASE,
    RabCasoviPlan DECIMAL(18,4), KolicinaPlan DECIMAL(18,4));
INSERT INTO PlanRabPoOper VALUES (1, 91, '2026-12-10 00:00:00', '2026');
INSERT INTO PlanRabPoOperStav VALUES (1, 91, 1, '2026-12-11 00:00:00', 81, 1, '000001', 1, 'M1', NULL, 8, 50);
INSERT INTO PlanRabPoOperStav VALUES (1, 91, 2, '2026-12-12 00:00:00', 82, 1, '000001', 2, 'M2', NULL, 4, 30);

-- Realised work per operation (a-rab-oper-real2, BazaRabPoOperReal): a unit's numbered document of a
-- day, from a plan (a-obr-prenplanvoreal carries a day's planned rows into a new document) or typed.
-- Document 1/91 realises the first row of plan 91: 6 of the 8 hours, 40 of the 50.
CREATE TABLE RabPoOperReal (Sifra_OE INT, Broj_Dok INT, Broj_Plan INT, Datum_Real DATETIME, StatusDok NVARCHAR(1), Delov_God NVARCHAR(4),
    PRIMARY KEY (Sifra_OE, Broj_Dok));
CREATE TABLE RabPoOperStavReal (Sifra_OE INT, Broj_Dok INT, RbrPozicReal INT, Sifra_TrosM INT, Sifra_Div INT, Sif_Oper NVARCHAR(6) COLLATE NOCASE,
    Sif_PodOper INT, Datum_Realiz DATETIME, Sifra_Rab INT, Sifra_Mas NVARCHAR(15) COLLATE NOCASE, Sifra_Mas_Prikl NVARCHAR(15) COLLATE NOCASE,
    RabCasovi DECIMAL(18,4), IzvrsenaKolicina DECIMAL(18,4), NormiranaKolicina DECIMAL(18,4), EdCena DECIMAL(18,4), Uslovi NVARCHAR(10));
INSERT INTO RabPoOperReal VALUES (1, 91, 91, '2026-12-11 00:00:00', NULL, '2026');
INSERT INTO RabPoOperStavReal VALUES (1, 91, 1, 1, 81, '000001', NULL, '2026-12-11 00:00:00', 1, 'M1', NULL, 6, 40, NULL, 0, NULL);

-- Monthly plans of a salesman's production groups (a-plan_grupa_proiz, BazaPlanPatGrProiz): salesman,
-- year, month and the kind of grouping (Konfig PlanTipArt: D marks Drugo1, otherwise subgroups), with
-- rows of group, quantity in kg, net sales and price difference. Salesman 71's plan for 11/2026 holds
-- subgroup 000001 (flour and sugar).
CREATE TABLE PlanPatGrProiz (Sifra_Pat NVARCHAR(4) COLLATE NOCASE, Godina INT, Mesec INT, KojaPodel NVARCHAR(1));
CREATE TABLE PlanPatGrProizSta (Sifra_Pat NVARCHAR(4) COLLATE NOCASE, Godina INT, Mesec INT, KojaPodel NVARCHAR(1), Rbr INT,
    Sifra_Podel NVARCHAR(6) COLLATE NOCASE, Kolicina DECIMAL(18,4), NetoProd DECIMAL(18,4), RazlCena DECIMAL(18,4));
INSERT INTO PlanPatGrProiz VALUES ('71', 2026, 11, '');
INSERT INTO PlanPatGrProizSta VALUES ('71', 2026, 11, '', 1, '000001', 500, 30000, 2);

-- Work orders by production phase (a-rabnal-pp-fazi, BazaRabNalPPFazi): an entry of a work order's
-- phase (the order picked from the unit's open orders, its process's phases in a list) with the
-- date, article, quantities, price, lot, leader and a description. Work order 2/91 of process 91
-- (bread: phases 91 and 92) is open for it.
INSERT INTO RabNal (Sifra_oeRab, Broj_RabN, Datum_Otv, Datum_Dog, Datum_Rok, Opis, Zabel, Sifra_OePrim, Dat_Ocek_Zatv,
    Pomosen, ImaDDV, FixTrosoci, Pom_Km, Sifra_Proiz, Kolic_Energ_Aktuel, Kolic_Energ_Alt_Aktuel, Kolic_Skart_Aktuel, Potros_EdVreme, Proc_Skart_Plan, Sifra_PProces)
VALUES (2, 91, '2026-12-09 00:00:00', '2026-12-09 00:00:00', '2026-12-20 00:00:00', 'Leb za Jug', '', 2, '2026-12-20 00:00:00',
    'N', 'N', 0, 0, NULL, 0, 0, 0, 0, 0, 91);
CREATE TABLE RabNalPPFazi (RabNalID INT, Sifra_Oe INT, Sifra_PProces INT, Sifra_PFaza INT, RbrFaza INT, Datum_Dok DATETIME,
    Stornirana NVARCHAR(1), Sifra_Art NVARCHAR(20) COLLATE NOCASE, Kolic DECIMAL(18,4), Alt_Kolic DECIMAL(18,4), CenaNeto DECIMAL(18,4),
    LotBr NVARCHAR(30), Vodecki NVARCHAR(3), OpisRNPPfaza NVARCHAR(60));

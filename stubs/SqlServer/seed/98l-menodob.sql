-- Approvals and management reports (MenOdobTests): unit 49 and its data of 2024 only.
INSERT INTO OrgEd (Sifra_OE, ImeOrg, GolMal, SMatFin, CeniSoDanok, DanDokMaska, OrgGrad)
VALUES (49, 'Probna 49', 'G', 'M', 'N', 'N', 'Skopje');

-- a-pr_planovi: unit 49's monthly plan PL49 for 2024 (flour 10/20/30 in January to March, juice 5
-- in February).
INSERT INTO PlanAz VALUES (49, 'PL49', 2024, 'M');
INSERT INTO PlanAzSta (Sifra_OE, ImePlan, Godina, PlanGodMes, Rbr, Sifra_Art, Mesec, Kolic, Vred, Proc, Cena) VALUES
    (49, 'PL49', 2024, 'M', 1, '001001', 1, 10, 500, 0, 50),
    (49, 'PL49', 2024, 'M', 1, '001001', 2, 20, 1000, 0, 50),
    (49, 'PL49', 2024, 'M', 1, '001001', 3, 30, 1500, 0, 50),
    (49, 'PL49', 2024, 'M', 2, '002001', 2, 5, 375, 0, 75);

-- a-pregl_per_fitab: table 49, the income of account 7649 (credit balance of the period), posted
-- in unit 49 in journal 49: 100 in January and 500 in March 2024, 200 on 20 March 2023.
INSERT INTO FiTabela VALUES (49, 'Prihodi 49', '', NULL, NULL);
INSERT INTO FiStavki VALUES (49, 1, 'Prihodi', NULL, NULL, 'K', '+', NULL);
INSERT INTO FiKonta (FiID, RbrFi, Kto_Anal, Egzaktno_Kto, TekPocVk, D_P_SD_SP, Znak) VALUES (49, 1, '7649', 'D', 'T', 'SP', '+');
INSERT INTO GStav (Sifra_Nal, Broj_Nal, Datum_Nal, Datum_Dok, Sifra_OE, Kto_Anal, Dolzi, Pobaruva, OdKade, Sts_Kniz, KolkuVrski, RbrNalog, Opis) VALUES
    (49, 1, '2024-01-20', '2024-01-20', 49, '7649', 0, 100, 'S', 'N', 0, 1, 'Prihod'),
    (49, 2, '2024-03-15', '2024-03-15', 49, '7649', 0, 500, 'S', 'N', 0, 1, 'Prihod'),
    (49, 3, '2023-03-20', '2023-03-20', 49, '7649', 0, 200, 'S', 'N', 0, 1, 'Prihod');

-- Approvals of charges per document (a-stadokrodobr, MaskDokrOdobr / BazaDokrOdobr): the header is
-- a Dokr row of a document type that is not a stock one (DaliMater N), Imadodatna Z; its lines by
-- article are kept in StaDokrOdobr (sp_ZacuvajStaDokrOdobr, SP_PodigniStaDokrOdobr). Approval 49/49/1
-- of 10.5.2024 to client 000001, computed as quantity x base price x % (KBO) on net amounts (N):
-- 2 % on 100 kg of flour at 50 (100 + 5 % VAT) and 4 % on 10 l of
-- juice at 75 (30 + 18 % VAT).
CREATE TABLE StaDokrOdobr (
    DokrId INT, Sifra_Oe INT, Sifra_Dok INT, Broj_Dok INT, Imadodatna NVARCHAR(1), VlIzl NVARCHAR(1), Datum_Dok DATETIME,
    ZadolzDali NVARCHAR(1), NacinPresm NVARCHAR(3), DanNacinPresm NVARCHAR(1), ImaDanok NVARCHAR(1),
    Rbr INT, Sifra_Art NVARCHAR(20), ImeMat NVARCHAR(100), Kolic DECIMAL(18,4), BaznaCena DECIMAL(18,4), ProcOz DECIMAL(9,4),
    EdOdobrNeto DECIMAL(18,4), OdobrNeto DECIMAL(18,4), POsn DECIMAL(9,4), OdobrBruto DECIMAL(18,4)
);
INSERT INTO TipDok (Sifra_dok, ImeDok, Sifra_Nal, NaslovDok, DaliMater, Dev, Plus_Minus, Vl_Izl, TipDok, Sifra_Za, DaliFin, DaliMarza, DaliFisc, ImaDanok, Zaokr_Suma_Dok)
VALUES (49, 'Odobrenie po artikli', 0, 'ODOBRENIE', 'N', 'N', '+', 'I', 'O', 'K', 'N', 'N', 'N', 'D', 12);
INSERT INTO Dokr (Sifra_oe, Sifra_dok, Broj_dok, Imadodatna, VlIzl, Sifra_Za, Sifra_Kup, Datum_dok, Opis)
VALUES (49, 49, 1, 'Z', 'I', 'K', '000001', '2024-05-10 00:00:00', 'Odobrenie za maj');
INSERT INTO StaDokrOdobr VALUES
    ((SELECT DokrID FROM Dokr WHERE Sifra_oe = 49 AND Sifra_dok = 49 AND Broj_dok = 1), 49, 49, 1, 'Z', 'I', '2024-05-10 00:00:00',
     'O', 'KBO', 'N', 'D', 1, '001001', NULL, 100, 50, 2, 1, 100, 5, 105),
    ((SELECT DokrID FROM Dokr WHERE Sifra_oe = 49 AND Sifra_dok = 49 AND Broj_dok = 1), 49, 49, 1, 'Z', 'I', '2024-05-10 00:00:00',
     'O', 'KBO', 'N', 'D', 2, '002001', NULL, 10, 75, 4, 3, 30, 18, 35.4);

-- Groups of equivalent articles (a-ekvivart, BazaEkvivArt): each article of a group with the
-- quantity it counts for. None seeded.
CREATE TABLE EkvivArt (IdEkviv NVARCHAR(10) COLLATE NOCASE, Rbr INT, Sifra_Art NVARCHAR(20) COLLATE NOCASE, Za_Kolku DECIMAL(18,4));

-- Consignment documents in a currency (BazaKonsDok: SP_ZacuvajDevKons, sp_ZacuvajDevStavKons; printed by
-- a-pec_konsdok through sp_PodigniDevKonsSite and sp_StavkiPoDevKons): header DevKons, items
-- DevStavKons. Document 49/48/1 of 12.6.2024: 20 kg of flour at 0.80 EUR and 5 l of juice at 1.20
-- EUR sent to client 000001 (rate 61.5), 22 EUR.
INSERT INTO TipDok (Sifra_dok, ImeDok, Sifra_Nal, NaslovDok, DaliMater, Dev, Plus_Minus, Vl_Izl, TipDok, Sifra_Za, DaliFin, DaliMarza, DaliFisc, ImaDanok, Zaokr_Suma_Dok)
VALUES (48, 'Konsignacija', 0, 'Konsignacija', 'N', 'D', '-', 'I', 'K', 'K', 'N', 'N', 'N', 'N', 12);
CREATE TABLE DevKons (
    DevkonsID INTEGER PRIMARY KEY AUTOINCREMENT, Sifra_OE INT, Sifra_Dok INT, Broj_Kons INT, Storno NVARCHAR(1), Identif_Br NVARCHAR(30),
    Datum_dok DATETIME, ECD NVARCHAR(30), Opis NVARCHAR(200), KojaVal NVARCHAR(3), Kurs DECIMAL(18,6), Sifra_kup NVARCHAR(10), Kto NVARCHAR(10),
    Sifra_nal INT, Broj_nal INT, Swift NVARCHAR(30), Ispratnica NVARCHAR(30), Banka NVARCHAR(60), Vozilo NVARCHAR(30), KojaSmetka NVARCHAR(30),
    TekstPosle NVARCHAR(500), TekstPred NVARCHAR(500), Koleti NVARCHAR(30), Bruto NVARCHAR(30), Neto NVARCHAR(30), Rok_Dosp INT DEFAULT 0,
    DevIznos DECIMAL(18,4), Paleti NVARCHAR(30), CarOzn NVARCHAR(30), EvCarBroj NVARCHAR(30), Datum_Mag DATETIME, Paritet NVARCHAR(30),
    RezimUvoz NVARCHAR(30), Poteklo NVARCHAR(30), VlIzl NVARCHAR(1), ZBroj NVARCHAR(30), SBroj NVARCHAR(30), IspZemja NVARCHAR(30)
);
CREATE TABLE DevStavKons (
    Sifra_Oe INT, Sifra_Dok INT, Broj_Kons INT, VlIzl NVARCHAR(1), Datum_Mag DATETIME, Rbr INT, Sifra_Art NVARCHAR(20), Kolic DECIMAL(18,4),
    DevCena DECIMAL(18,4), CenaIznos NVARCHAR(1), PTar NVARCHAR(3), POsn DECIMAL(9,4), DenCena DECIMAL(18,4), Sifra_Dok_Vlez INT,
    Broj_Kons_Vlez INT, Koleti DECIMAL(18,4), Bruto DECIMAL(18,4), Neto DECIMAL(18,4), Cena_Pak DECIMAL(18,4), Uces DECIMAL(9,4), KontrSer NVARCHAR(30)
);
INSERT INTO DevKons (Sifra_OE, Sifra_Dok, Broj_Kons, Storno, Identif_Br, Datum_dok, ECD, Opis, KojaVal, Kurs, Sifra_kup, Rok_Dosp, DevIznos,
                     Datum_Mag, VlIzl, Koleti, Bruto, Neto, TekstPosle, TekstPred, IspZemja)
VALUES (49, 48, 1, 'N', 'K-49', '2024-06-12 00:00:00', 'ECD-49', 'Konsignacija', '978', 61.5, '000001', 15, 22,
        '2024-06-12 00:00:00', 'I', '2', '27', '25', '', '', 'MK');
INSERT INTO DevStavKons VALUES
    (49, 48, 1, 'I', '2024-06-12 00:00:00', 1, '001001', 20, 0.8, 'C', '002', 5, 49.2, NULL, NULL, 1, 21, 20, 0, 0, NULL),
    (49, 48, 1, 'I', '2024-06-12 00:00:00', 2, '002001', 5, 1.2, 'C', '001', 18, 73.8, NULL, NULL, 1, 6, 5, 0, 0, NULL);

-- a-pec_klist (the control list of a receipt, sp_KontrolenList_Priem over the warehouse items):
-- receipt 49/20/1 of 20.6.2024 from supplier 000002, 30 kg of flour in 3 packages and 12 l of
-- juice in 2, lot L-49.
INSERT INTO Dokr (Sifra_oe, Sifra_dok, Broj_dok, VlIzl, Sifra_Za, Sifra_Kup, Datum_dok, Opis)
VALUES (49, 20, 1, 'V', '2', '000002', '2024-06-20 00:00:00', 'Priem 49');
INSERT INTO MagStavr (DokrID, Rbr, Sifra_Oe, VlIzl, Sifra_Art, Kolic, Paketi, LotBr, Lokacija, RokRed, WHMSys, Sifra_Oe_WHM)
SELECT d.DokrID, m.Rbr, 49, 'V', m.Art, m.Kolic, m.Paketi, 'L-49', 'A-01', '250620', 'D', 49
FROM Dokr d JOIN (SELECT 1 AS Rbr, '001001' AS Art, 30 AS Kolic, 3 AS Paketi UNION ALL SELECT 2, '002001', 12, 2) m
WHERE d.Sifra_oe = 49 AND d.Sifra_dok = 20 AND d.Broj_dok = 1;

-- CRR and CFR (a-crr-rpt, a-cfr-rpt): in unit 49, salesman 71's order 81/1 of 1.7.2024 from client
-- 000001 (50 kg of flour, 20 l of juice), delivered by invoice 24/1 of 2.7.2024 (45 kg and 20 l)
-- and 5 kg of flour returned by 25/1 of 5.7.2024 at 50. (No TipDok rows: the reports take the
-- types from their lists.)
INSERT INTO Naracki (Sifra_oe, Sifra_nar, Broj_nar, Sifra_Kup, Datum_nar, Sifra_Pat) VALUES (49, 81, 1, '000001', '2024-07-01 00:00:00', '71');
INSERT INTO StaNaracki (NarID, RBr, Sifra_Art, Kolic, DokCena)
SELECT n.NarID, m.Rbr, m.Art, m.Kolic, m.Cena FROM Naracki n
JOIN (SELECT 1 AS Rbr, '001001' AS Art, 50 AS Kolic, 50 AS Cena UNION ALL SELECT 2, '002001', 20, 75) m
WHERE n.Sifra_oe = 49 AND n.Sifra_nar = 81 AND n.Broj_nar = 1;
INSERT INTO Dokr (Sifra_oe, Sifra_dok, Broj_dok, VlIzl, Sifra_Za, Sifra_Kup, Sifra_Pat, Datum_dok, Sifra_OeNar, Sifra_Nar, Broj_Nar) VALUES
    (49, 24, 1, 'I', '1', '000001', '71', '2024-07-02 00:00:00', '49', '81', '1'),
    (49, 25, 1, 'V', '1', '000001', '71', '2024-07-05 00:00:00', NULL, NULL, NULL);
INSERT INTO Stavr (DokrID, Sifra_OE, Sifra_Dok, Broj_Dok, RBr, Datum_Dok, Sifra_Art, Sifra_Kup, VlIzl, Kolic, Cena, DokCena, MagCena, NabCena, POsn, PTar, Uces, DanDokCena)
SELECT d.DokrID, 49, d.Sifra_dok, 1, m.Rbr, d.Datum_dok, m.Art, '000001', d.VlIzl, m.Kolic, m.Cena, m.Cena, m.Cena, 40, 0, m.Tar, 0, 'N'
FROM Dokr d JOIN (SELECT 24 AS Dok, 1 AS Rbr, '001001' AS Art, 45 AS Kolic, 50 AS Cena, '002' AS Tar
                  UNION ALL SELECT 24, 2, '002001', 20, 75, '001' UNION ALL SELECT 25, 1, '001001', 5, 50, '002') m ON m.Dok = d.Sifra_dok
WHERE d.Sifra_oe = 49 AND d.Broj_dok = 1 AND d.Sifra_dok IN (24, 25);

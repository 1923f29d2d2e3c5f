-- Sales reports and prices: unit 47 'Izvestai PP' with documents of March 2024
-- only, so no other area's report sees them. Received 2024-03-01 from supplier 000002 (type 132):
-- 20 of 001001 at 40, 10 of 001002 at 45. Sold (type 110, 5 % tax, prices without tax) through
-- salesman 71 and carrier 000001: 2024-03-04 invoice 1 to buyer 000001, 5 of 001001 at 50 and 2 of
-- 001002 at 60; 2024-03-05 invoice 2 to buyer 000002, 3 of 001001 at 55, closed for delivery (Dokr_Stat K).
-- The flour's items carry lot L-4701 (a-kart_nalot).
INSERT INTO OrgEd (Sifra_OE, ImeOrg, GolMal, SMatFin, CeniSoDanok, DanDokMaska, OrgGrad)
VALUES (47, 'Izvestai PP', 'G', 'M', 'N', 'N', 'Skopje');
INSERT INTO Dokr (Sifra_oe, Sifra_dok, Broj_dok, VlIzl, Sifra_Za, Sifra_Kup, Sifra_Pat, Sifra_Prev, Sifra_nal, Broj_nal, Datum_dok, DanDokCena, Pec_Fisc, Rok, Dokr_Stat)
VALUES (47, 132, 1, 'V', '2', '000002', NULL, NULL, 10, 1, '2024-03-01', 'N', 0, 0, NULL),
       (47, 110, 1, 'I', '1', '000001', 71, '000001', 10, 2, '2024-03-04', 'N', 0, 15, NULL),
       (47, 110, 2, 'I', '1', '000002', 71, '000001', 10, 3, '2024-03-05', 'N', 0, 30, 'K');
INSERT INTO Stavr (DokrID, Sifra_OE, Sifra_Dok, Broj_Dok, RBr, Datum_Dok, Sifra_Art, VlIzl, Kolic, Cena, DokCena, MagCena, NabCena, POsn, PTar, Uces, DanDokCena, LotBr)
SELECT d.DokrID, 47, d.Sifra_dok, d.Broj_dok, i.RBr, d.Datum_dok, i.Art, d.VlIzl, i.Kolic, i.Cena, i.Cena, i.Cena, 40, 5, '002', 0, 'N',
       CASE WHEN i.Art = '001001' THEN 'L-4701' END
FROM Dokr d JOIN (SELECT 132 AS Dok, 1 AS Br, 1 AS RBr, '001001' AS Art, 20 AS Kolic, 40 AS Cena
                  UNION ALL SELECT 132, 1, 2, '001002', 10, 45
                  UNION ALL SELECT 110, 1, 1, '001001', 5, 50
                  UNION ALL SELECT 110, 1, 2, '001002', 2, 60
                  UNION ALL SELECT 110, 2, 1, '001001', 3, 55) i ON i.Dok = d.Sifra_dok AND i.Br = d.Broj_dok
WHERE d.Sifra_oe = 47;
-- Journal of events (a-preg_dnev): two events of March 2024 with their next steps.
INSERT INTO Dnevnik (IdDnevnik, OpisAkt, Sifra_Kup, Datum_Akt, Datum_SlAkt, Tip_Akt, Tip_SlAkt, Opis_Akt, Opis_SlAkt, DodadenOd)
VALUES (4701, 'Opomena za F-1', '000001', '2024-03-04', '2024-03-20', 'O', 'T', 'Opomena za F-1', 'Opomena pred tuzba', 'operator'),
       (4702, 'Izvod', '000002', '2024-03-10', NULL, 'I', NULL, 'Izvod', NULL, 'operator');
-- Travel costs of unit 47 (a-izv_zanaplata): fuel of 100 on 2024-03-10.
INSERT INTO TrosPatn (Sifra_Oe, Datum_Dok, Sif_Tros, Opis, Iznos, Poc_KM, Kr_KM) VALUES (47, '2024-03-10', '1', 'Gorivo', 100, '1000', '1200');
-- Periodic prices of type 2 for unit 47 in March 2024 (a-spec_percen, a-zal-po-percen): flour 001001 at
-- 58 (purchase 40), sugar 001002 at 66 (purchase 45).
INSERT INTO PerCenCeni (Sifra_TipC, Datum_Od, Datum_Do, Sifra_Art, Cena, Sifra_OE, NabCena)
VALUES ('2', '2024-03-01 00:00:00', '2024-03-31 00:00:00', '001001', 58, 47, 40), ('2', '2024-03-01 00:00:00', '2024-03-31 00:00:00', '001002', 66, 47, 45);
-- Price changes by margin scheme that were not carried out (a-grppromcenasemamarza writes them,
-- a-pregl_nesprovpromC lists them): the unit group, article, old price, purchase price, margin, the
-- new price and its change in percent, outside the allowed limits. One of 15.3.2024 for flour in PL.
CREATE TABLE RazlCeniProbl (Datum_Probl DATETIME, Sif_GrOrg NVARCHAR(6) COLLATE NOCASE, Sifra_Art NVARCHAR(20) COLLATE NOCASE,
    StaraCena DECIMAL(18,4), NabCena DECIMAL(18,4), Proc_Marza DECIMAL(9,2), NovaCena DECIMAL(18,4), Proc_Prom DECIMAL(9,2));
INSERT INTO RazlCeniProbl VALUES ('2024-03-15 10:00:00', 'PL', '001001', 55, 38.5, 15, 44.28, -19.49);
-- The margin schemes' lookup (the margin-scheme field of a-grppromcenasemamarza and a-pregl_nesprovpromC).
CREATE VIEW lkp_GrpMarza AS SELECT Grupa_Marza AS Sifra, MIN(Ime_GrM) AS Ime, '' AS Ime2 FROM GrpMarza GROUP BY Grupa_Marza;
-- Periodic price lists of fixed prices (a-percenceniredov, MaskPerCenCeniRedov / BazaPerCenCeniRedov):
-- per type of price kind 2 and start date, each article's new price and purchase price; Resen 'D'
-- once the list is carried out (then it cannot be changed). Empty.
CREATE TABLE PerCenCeniRedov (Sifra_TipC NVARCHAR(4) COLLATE NOCASE, Datum_Od DATETIME, Sifra_Art NVARCHAR(20) COLLATE NOCASE,
    Cena DECIMAL(18,4) DEFAULT 0, NabCena DECIMAL(18,4) DEFAULT 0, Resen NVARCHAR(1) DEFAULT 'N');

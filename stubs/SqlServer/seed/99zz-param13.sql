-- Seed of the stand-in SQL Server: unit 30's rows for the report options
-- tests (ParamOpc13Tests).
INSERT INTO OrgEd (Sifra_OE, ImeOrg, GolMal, SMatFin, CeniSoDanok, DanDokMaska, OrgGrad)
VALUES (30, 'Parametri 30', 'G', 'M', 'N', 'N', 'Skopje');
INSERT INTO Patnici (Sifra_Pat, ImePat, Aktiven) VALUES (30, 'Patnik 30', 'D');
-- Articles of group 30: 030001 (subgroup 300001, location L30), 030002 (300002, M30) and 030003
-- (303001, L30), each with an extra barcode and 10 pieces taken into unit 30 on 1.7.2031.
INSERT INTO Grupi (Sifra_Gr, Ime_Gr) VALUES ('30', 'Grupa 30');
INSERT INTO Podgrupi (Sifra_Podg, Ime_Podg, Sifra_Gr) VALUES
    ('300001', 'Podgrupa 3001', '30'), ('300002', 'Podgrupa 3002', '30'), ('303001', 'Podgrupa 3030', '30');
INSERT INTO KatArt (Sifra_Art, ImeArt, EdMera, Sifra_Tar, Sifra_Podg, SMatUsl, Aktiven, SeVodiNaZaliha, Koef, Nabavna, Fakturna, DogCena, MalCena, GotCena, Cena, Lokacija) VALUES
    ('030001', 'Artikl 30/1', 'kom', '002', '300001', 'M', 'D', 'D', 1, 8, 8, 10, 10, 10, 10, 'L30'),
    ('030002', 'Artikl 30/2', 'kom', '002', '300002', 'M', 'D', 'D', 1, 8, 8, 10, 10, 10, 10, 'M30'),
    ('030003', 'Artikl 30/3', 'kom', '002', '303001', 'M', 'D', 'D', 1, 8, 8, 10, 10, 10, 10, 'L30');
INSERT INTO ABARKOD (Sifra_Art, Nom, ZaKolic) VALUES
    ('030001', '5300000300011', 1), ('030002', '5300000300028', 1), ('030003', '5300000300035', 1);
INSERT INTO Dokr (Sifra_oe, Sifra_dok, Broj_dok, VlIzl, Sifra_Za, Sifra_Kup, Datum_dok, Datum_Vnes, DanDokCena, Kurs, Toc200, Opis)
VALUES (30, 20, 1, 'V', '2', NULL, '2031-07-01', '2031-07-01 09:00:00', 'N', 1, 240, 'Priem 30-1');
INSERT INTO Stavr (DokrID, Sifra_OE, Sifra_Dok, Broj_Dok, RBr, Datum_Dok, Sifra_Art, VlIzl, Kolic, Cena, DokCena, MagCena, NabCena, POsn, PTar, Uces, DanDokCena)
SELECT d.DokrID, 30, '20', 1, i.RBr, d.Datum_dok, i.Art, 'V', 10, 8, 8, 8, 8, 5, '002', 0, 'N'
FROM Dokr d JOIN (SELECT 1 AS RBr, '030001' AS Art UNION ALL SELECT 2, '030002' UNION ALL SELECT 3, '030003') i
WHERE d.Sifra_oe = 30 AND d.Sifra_dok = 20 AND d.Broj_dok = 1;

-- Client 003001 of unit 30 in July 2031, on account 1200 and in no journal: invoice F-3001 by
-- salesman 30 (300) and F-3002 by no salesman (200), and F-3003 in euros (10 EUR, 615) by salesman 30.
INSERT INTO Komint (Sifra_Kup, ImeKup, Adresa, SMesto, Telefon, Danocen, Aktiven) VALUES
    ('003001', 'Kupuvac 30', 'Ulica 30', 'Skopje', '', '4030000003001', 'D');
INSERT INTO ANFINDOK (Sifra_OE, Sifra_Dok, Broj_Dok, BrojDok, Sifra_Nal, Broj_Nal, Datum_Nal, Kto, Sifra_Za, Sifra_Kup, Dolzi, Pobaruva, Dev_Dolzi, Kurs, KojaVal, Sifra_Pat, Datum_Dok, Rok, Opis) VALUES
    (30, 801, 3001, 'F-3001', NULL, NULL, '2031-07-05', '1200', '1', '003001', 300, 0, 0, 0, '', '30', '2031-07-05', 30, 'Faktura 3001'),
    (30, 801, 3002, 'F-3002', NULL, NULL, '2031-07-10', '1200', '1', '003001', 200, 0, 0, 0, '', NULL, '2031-07-10', 30, 'Faktura 3002'),
    (30, 801, 3003, 'F-3003', NULL, NULL, '2031-07-15', '1200', '1', '003001', 615, 0, 10, 61.5, '978', '30', '2031-07-15', 30, 'Faktura 3003');

-- Account 12030 of foreign-currency claims; on it, in no journal, 003001's euro invoices of unit
-- 30 G-3004 of 1.8.2026 by salesman 30 (due 30.9.) and G-3005 of 5.8.2026 by no salesman (due 10.8.).
INSERT INTO Anal (Kto_Anal, ImeAnal, Kto_Sint, DaliOrg, DaliKupuv, DaliDev) VALUES ('12030', 'Devizni kupuvaci 30', '120', 'D', 'K', 'D');
INSERT INTO ANFINDOK (Sifra_OE, Sifra_Dok, Broj_Dok, BrojDok, Sifra_Nal, Broj_Nal, Datum_Nal, Kto, Sifra_Za, Sifra_Kup, Dolzi, Pobaruva, Dev_Dolzi, Kurs, KojaVal, Sifra_Pat, Datum_Dok, Rok, Opis) VALUES
    (30, 801, 3004, 'G-3004', NULL, NULL, '2026-08-01', '12030', '1', '003001', 615, 0, 10, 61.5, '978', '30', '2026-08-01', 60, 'Faktura 3004'),
    (30, 801, 3005, 'G-3005', NULL, NULL, '2026-08-05', '12030', '1', '003001', 1230, 0, 20, 61.5, '978', NULL, '2026-08-05', 5, 'Faktura 3005');

-- The cost book (a-knfakt "Trosok", journal 10 a cost journal): 003001's receipt 30/20/2 of
-- 10.9.2031 (118 with 18 VAT) in journal type 10 and its invoice D-3006 of 12.9.2031 (236 with 36
-- VAT) in journal 10/30, both as supplier.
INSERT INTO Dokr (Sifra_oe, Sifra_dok, Broj_dok, VlIzl, Sifra_Za, Sifra_Kup, Sifra_nal, Datum_dok, Datum_Vnes, DanDokCena, Kurs, Toc200, Danok1, Opis)
VALUES (30, 20, 2, 'V', '2', '003001', 10, '2031-09-10', '2031-09-10 09:00:00', 'N', 1, 118, 18, 'Priem 30-2');
INSERT INTO ANFINDOK (Sifra_OE, Sifra_Dok, Broj_Dok, BrojDok, Sifra_Nal, Broj_Nal, Datum_Nal, Kto, Sifra_Za, Sifra_Kup, Dolzi, Pobaruva, Datum_Dok, Rok, Danok1, Opis) VALUES
    (30, 802, 3006, 'D-3006', 10, 30, '2031-09-12', '2200', '2', '003001', 0, 236, '2031-09-12', 15, 36, 'Faktura 3006');

-- Unit 30's November 2031 (a-upr_kart): receipt 30/20/3 of 2.11. (10 of 030001 at 20, 10 of 030002
-- at 16) and sale 30/10/1 of 5.11. (10 of each at their purchase price 8): at the averages of 14
-- and 12 the goods sent out cost 60 and 40 more.
INSERT INTO Dokr (Sifra_oe, Sifra_dok, Broj_dok, VlIzl, Sifra_Za, Sifra_Kup, Datum_dok, Datum_Vnes, DanDokCena, Kurs, Toc200, Opis)
VALUES (30, 20, 3, 'V', '2', NULL, '2031-11-02', '2031-11-02 09:00:00', 'N', 1, 360, 'Priem 30-3'),
       (30, 10, 1, 'I', '1', NULL, '2031-11-05', '2031-11-05 09:00:00', 'N', 1, 200, 'Prodazba 30-1');
INSERT INTO Stavr (DokrID, Sifra_OE, Sifra_Dok, Broj_Dok, RBr, Datum_Dok, Sifra_Art, VlIzl, Kolic, Cena, DokCena, MagCena, NabCena, POsn, PTar, Uces, DanDokCena)
SELECT d.DokrID, 30, CAST(d.Sifra_dok AS TEXT), d.Broj_dok, i.RBr, d.Datum_dok, i.Art, d.VlIzl, 10, i.Cena, i.Cena, i.Nab, i.Nab, 5, '002', 0, 'N'
FROM Dokr d JOIN (SELECT 20 AS Dok, 3 AS Br, 1 AS RBr, '030001' AS Art, 20 AS Cena, 20 AS Nab
                  UNION ALL SELECT 20, 3, 2, '030002', 16, 16
                  UNION ALL SELECT 10, 1, 1, '030001', 10, 8
                  UNION ALL SELECT 10, 1, 2, '030002', 10, 8) i ON i.Dok = d.Sifra_dok AND i.Br = d.Broj_dok
WHERE d.Sifra_oe = 30 AND d.Datum_dok = '2031-11-02' OR d.Sifra_oe = 30 AND d.Datum_dok = '2031-11-05';

-- Brand 30 (a-cenovnik's brand filter): 030001's.
INSERT INTO DrgPodel (Sifra_Drg, Ime) VALUES (30, 'Brend 30');
UPDATE KatArt SET Sifra_Drg = 30 WHERE Sifra_Art = '030001';

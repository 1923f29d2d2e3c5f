-- Seed of the stand-in SQL Server: unit 28's rows for the report options
-- tests (ParamOpc11Tests).
INSERT INTO OrgEd (Sifra_OE, ImeOrg, GolMal, SMatFin, CeniSoDanok, DanDokMaska, OrgGrad)
VALUES (28, 'Parametri 28', 'G', 'M', 'N', 'N', 'Skopje');
-- Client 002801 and article 002801; unit 28's invoices 10/1 and 10/2 to it of 1.3.2032 (2 x 100 and
-- 3 x 10 without tax), posted in journals 28/1 of 2.3.2032 and 28/2 of 1.4.2032; 10/2 received by
-- unit 28 of unit group GR28.
INSERT INTO GrOrg (Sif_GrOrg, Ime_GrOrg, Aktivna) VALUES ('GR28', 'Grupa 28', 'D');
INSERT INTO SGrOrg (Sif_GrOrg, Sifra_OE) VALUES ('GR28', 28);
INSERT INTO KatArt (Sifra_Art, ImeArt, EdMera, Sifra_Tar, Sifra_Podg, SMatUsl, Aktiven, SeVodiNaZaliha, Koef, Nabavna, Fakturna, DogCena, MalCena, GotCena, Cena)
VALUES ('002801', 'Artikal 28', 'kom', '002', '000001', 'M', 'D', 'D', 1, 10, 10, 10, 10, 10, 10);
INSERT INTO Komint (Sifra_Kup, ImeKup, Adresa, SMesto, Telefon, Danocen, Aktiven)
VALUES ('002801', 'Kupuvac 2801', 'Ulica 28', 'Skopje', '', '4030000002801', 'D');
INSERT INTO Nalozi (Sifra_Nal, Broj_Nal, Datum_Nal) VALUES (28, 1, '2032-03-02'), (28, 2, '2032-04-01');
INSERT INTO Dokr (Sifra_oe, Sifra_dok, Broj_dok, VlIzl, Sifra_Za, Sifra_Kup, Sifra_nal, Broj_nal, Datum_dok, DanDokCena, Kurs, Toc200, Opis)
VALUES (28, 10, 1, 'I', '1', '002801', 28, 1, '2032-03-01', 'N', 1, 200, 'Prodazba 28-1'),
       (28, 10, 2, 'I', '1', '002801', 28, 2, '2032-03-01', 'N', 1, 30, 'Prodazba 28-2');
INSERT INTO Stavr (DokrID, Sifra_OE, Sifra_Dok, Broj_Dok, RBr, Datum_Dok, Sifra_Art, Sifra_Kup, VlIzl, Kolic, Cena, DokCena, MagCena, NabCena, POsn, PTar, Uces, DanDokCena)
SELECT d.DokrID, 28, '10', d.Broj_dok, 1, d.Datum_dok, '002801', d.Sifra_Kup, 'I', CASE d.Broj_dok WHEN 1 THEN 2 ELSE 3 END,
       CASE d.Broj_dok WHEN 1 THEN 100 ELSE 10 END, CASE d.Broj_dok WHEN 1 THEN 100 ELSE 10 END, 0, 0, 5, '002', 0, 'N'
FROM Dokr d WHERE d.Sifra_oe = 28 AND d.Sifra_dok = 10;
UPDATE Dokr SET Sifra_Prim = 28 WHERE Sifra_oe = 28 AND Sifra_dok = 10 AND Broj_dok = 2;
-- Supplier 002802 of town G28; unit 28's receipts 20/1 from 002801 (6 x 10) and 20/2 from 002802
-- (4 x 10, salesman 28) of article 002801 on 5.5.2032 (a-toplistavred "Nabavki"); salesman 28 is
-- 002801's present one.
INSERT INTO Grad (Sifra_Grad, ImeGrad) VALUES ('G28', 'Grad 28');
INSERT INTO Komint (Sifra_Kup, ImeKup, Adresa, SMesto, Telefon, Danocen, Aktiven, Sifra_Grad)
VALUES ('002802', 'Dobavuvac 2802', 'Ulica 28', 'Grad 28', '', '4030000002802', 'D', 'G28');
INSERT INTO Patnici (Sifra_Pat, ImePat, Aktiven) VALUES (28, 'Patnik 28', 'D');
UPDATE Komint SET Sifra_Pat = 28 WHERE Sifra_Kup = '002801';
INSERT INTO Dokr (Sifra_oe, Sifra_dok, Broj_dok, VlIzl, Sifra_Za, Sifra_Kup, Sifra_Pat, Datum_dok, DanDokCena, Kurs, Toc200, Opis)
VALUES (28, 20, 1, 'V', '2', '002801', NULL, '2032-05-05', 'N', 1, 60, 'Priem 28-1'),
       (28, 20, 2, 'V', '2', '002802', '28', '2032-05-05', 'N', 1, 40, 'Priem 28-2');
INSERT INTO Stavr (DokrID, Sifra_OE, Sifra_Dok, Broj_Dok, RBr, Datum_Dok, Sifra_Art, Sifra_Kup, VlIzl, Kolic, Cena, DokCena, MagCena, NabCena, POsn, PTar, Uces, DanDokCena)
SELECT d.DokrID, 28, '20', d.Broj_dok, 1, d.Datum_dok, '002801', d.Sifra_Kup, 'V', CASE d.Broj_dok WHEN 1 THEN 6 ELSE 4 END,
       10, 10, 10, 10, 5, '002', 0, 'N'
FROM Dokr d WHERE d.Sifra_oe = 28 AND d.Sifra_dok = 20;
-- Article 002802 (18 %); unit 28's invoice 10/3 to 002801 of 5.6.2032 in euros (978) at 61.5: 1 x 10 of
-- 002801 at 5 % and 2 x 10 of 002802 at 18 % (a-anal_devfakt "Po tarifi").
INSERT INTO KatArt (Sifra_Art, ImeArt, EdMera, Sifra_Tar, Sifra_Podg, SMatUsl, Aktiven, SeVodiNaZaliha, Koef, Nabavna, Fakturna, DogCena, MalCena, GotCena, Cena)
VALUES ('002802', 'Artikal 28b', 'kom', '001', '000001', 'M', 'D', 'D', 1, 10, 10, 10, 10, 10, 10);
INSERT INTO Dokr (Sifra_oe, Sifra_dok, Broj_dok, VlIzl, Sifra_Za, Sifra_Kup, Datum_dok, DanDokCena, Kurs, KojaVal, Toc200, Opis)
VALUES (28, 10, 3, 'I', '1', '002801', '2032-06-05', 'N', 61.5, '978', 30, 'Izvoz 28-3');
INSERT INTO Stavr (DokrID, Sifra_OE, Sifra_Dok, Broj_Dok, RBr, Datum_Dok, Sifra_Art, Sifra_Kup, VlIzl, Kolic, Cena, DokCena, MagCena, NabCena, POsn, PTar, Uces, DanDokCena)
SELECT d.DokrID, 28, '10', 3, r.RBr, d.Datum_dok, r.Art, d.Sifra_Kup, 'I', r.Kolic, 10, 10, 0, 0, r.POsn, r.PTar, 0, 'N'
FROM Dokr d, (SELECT 1 AS RBr, '002801' AS Art, 1 AS Kolic, 5 AS POsn, '002' AS PTar UNION ALL SELECT 2, '002802', 2, 18, '001') r
WHERE d.Sifra_oe = 28 AND d.Sifra_dok = 10 AND d.Broj_dok = 3;
-- Van 002803 (chassis SAS2803): unit 28's invoice 10/4 to 002801 and its transfer 10/5 to unit 1
-- (receiving unit Sifra_Prim 1), each of one van, on 5.7.2032 (a-analvoz "Pren. izlez").
INSERT INTO KatArt (Sifra_Art, ImeArt, EdMera, Sifra_Tar, Sifra_Podg, SMatUsl, Aktiven, SeVodiNaZaliha, Koef, Nabavna, Fakturna, DogCena, MalCena, GotCena, Cena)
VALUES ('002803', 'Kombi 28', 'kom', '002', '000001', 'M', 'D', 'D', 1, 1000, 1000, 1000, 1000, 1000, 1000);
INSERT INTO Vozila (Sifra_Art, KomOznaka, BrSasija, BrMotor, GodProiz) VALUES ('002803', 'Kombi 28', 'SAS2803', 'MOT28', '2031');
INSERT INTO Dokr (Sifra_oe, Sifra_dok, Broj_dok, VlIzl, Sifra_Za, Sifra_Kup, Sifra_Prim, Datum_dok, DanDokCena, Kurs, Toc200, Opis)
VALUES (28, 10, 4, 'I', '1', '002801', NULL, '2032-07-05', 'N', 1, 1000, 'Prodazba vozilo 28'),
       (28, 10, 5, 'I', '1', NULL, 1, '2032-07-05', 'N', 1, 1000, 'Prenos vozilo 28');
INSERT INTO Stavr (DokrID, Sifra_OE, Sifra_Dok, Broj_Dok, RBr, Datum_Dok, Sifra_Art, Sifra_Kup, VlIzl, Kolic, Cena, DokCena, MagCena, NabCena, POsn, PTar, Uces, DanDokCena)
SELECT d.DokrID, 28, '10', d.Broj_dok, 1, d.Datum_dok, '002803', d.Sifra_Kup, 'I', 1, 1000, 1000, 1000, 1000, 5, '002', 0, 'N'
FROM Dokr d WHERE d.Sifra_oe = 28 AND d.Sifra_dok = 10 AND d.Broj_dok IN (4, 5);
-- The buyers' invoices F-2801 of 002801 and of 002802 (unit 28, 1200 debit 100, journal 28/1 of
-- 2.3.2032): the journal entry's number check (a-gknal, Ctrl+P) for client 002802.
INSERT INTO ANFINDOK (Sifra_OE, Sifra_Dok, Broj_Dok, BrojDok, Sifra_Nal, Broj_Nal, Datum_Nal, Kto, Sifra_Za, Sifra_Kup, Dolzi, Pobaruva, Datum_Dok, Rok, Danok1, Opis) VALUES
    (28, 801, 2801, 'F-2801', 28, 1, '2032-03-02', '1200', '1', '002801', 100, 0, '2032-03-02', 0, 0, 'Faktura 2801'),
    (28, 801, 2802, 'F-2801', 28, 1, '2032-03-02', '1200', '1', '002802', 100, 0, '2032-03-02', 0, 0, 'Faktura 2801');

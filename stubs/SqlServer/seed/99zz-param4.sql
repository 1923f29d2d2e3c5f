-- Report options (sp_Prod_PoOE, a-toplistaorg's groupings): unit 20 sold in October 2027
-- flour on invoice 20/10/1 (10 at 50, buyer 020001, salesman 201 of group G20, carrier 000001) and
-- on invoice 20/10/2 (4 at 50, buyer 020002, salesman 202, carrier 000002).
INSERT INTO OrgEd (Sifra_OE, ImeOrg) VALUES (20, 'Edinica 20');
INSERT INTO Patnici (Sifra_Pat, ImePat, Aktiven) VALUES (201, 'Patnik 201', 'D'), (202, 'Patnik 202', 'D');
INSERT INTO GrPat (Sif_GrPat, Ime_GrPat) VALUES ('G20', 'Grupa 20');
INSERT INTO SGrPat (Sif_GrPat, Sifra_Pat) VALUES ('G20', 201);
INSERT INTO Komint (Sifra_Kup, ImeKup, Aktiven, Sifra_Pat) VALUES ('020001', 'Kupuvac 20/1', 'D', '201'), ('020002', 'Kupuvac 20/2', 'D', '202');
INSERT INTO Dokr (Sifra_oe, Sifra_dok, Broj_dok, VlIzl, Sifra_Za, Sifra_Kup, Sifra_Pat, Sifra_Prev, Datum_dok, DanDokCena)
VALUES (20, 10, 1, 'I', '1', '020001', '201', '000001', '2027-10-05', 'N'), (20, 10, 2, 'I', '1', '020002', '202', '000002', '2027-10-06', 'N');
INSERT INTO Stavr (DokrID, Sifra_OE, Sifra_Dok, Broj_Dok, RBr, Datum_Dok, Sifra_Art, Sifra_Kup, VlIzl, Kolic, Cena, DokCena, MagCena, NabCena, DanDokCena)
SELECT DokrID, 20, '10', Broj_dok, 1, Datum_dok, '001001', Sifra_Kup, 'I', CASE Broj_dok WHEN 1 THEN 10 ELSE 4 END, 50, 50, 40, 40, 'N'
FROM Dokr WHERE Sifra_oe = 20 AND Sifra_dok = 10 AND Broj_dok IN (1, 2);
-- a-prod_ponabC: in November 2027 unit 20 sold flour (purchase price 40) under it: 3 at 35 to 020001
-- (salesman 201) on 20/10/3 and 2 at 30 to 020002 (salesman 202, buyers' division 20) on 20/10/4.
INSERT INTO KDrugo1 (Sifra_1K, Ime_1K) VALUES (20, 'Podelba 20');
UPDATE Komint SET Kdrugo1 = 20 WHERE Sifra_Kup = '020002';
INSERT INTO Dokr (Sifra_oe, Sifra_dok, Broj_dok, VlIzl, Sifra_Za, Sifra_Kup, Sifra_Pat, Datum_dok, DanDokCena)
VALUES (20, 10, 3, 'I', '1', '020001', '201', '2027-11-03', 'N'), (20, 10, 4, 'I', '1', '020002', '202', '2027-11-04', 'N');
INSERT INTO Stavr (DokrID, Sifra_OE, Sifra_Dok, Broj_Dok, RBr, Datum_Dok, Sifra_Art, Sifra_Kup, VlIzl, Kolic, Cena, DokCena, MagCena, NabCena, DanDokCena)
SELECT DokrID, 20, '10', Broj_dok, 1, Datum_dok, '001001', Sifra_Kup, 'I', CASE Broj_dok WHEN 3 THEN 3 ELSE 2 END,
       CASE Broj_dok WHEN 3 THEN 35 ELSE 30 END, CASE Broj_dok WHEN 3 THEN 35 ELSE 30 END, 40, 40, 'N'
FROM Dokr WHERE Sifra_oe = 20 AND Sifra_dok = 10 AND Broj_dok IN (3, 4);
-- a-anal_finodb: unit 20's approval 20-311/20 of 10.11.2027 to buyer 020001 (whose salesman is 201),
-- written by salesman 202, 5% of the invoice F-2020 of 500.
INSERT INTO ANFINDOK (Sifra_OE, Sifra_Dok, Broj_Dok, BrojDok, Kto, Sifra_Za, Sifra_Kup, Sifra_Pat, Dolzi, Pobaruva, Datum_Dok, Opis) VALUES
    (20, 801, 20, 'F-2020', '1200', '1', '020001', '202', 500, 0, '2027-11-01', 'Faktura 2020'),
    (20, 311, 20, '', '1200', '1', '020001', '202', -25, 0, '2027-11-10', 'Odobrenie 2020');
INSERT INTO StaOdobr (AnID_Odob, AnID_Fak, Proc_Odobr, Iznos_Fra)
SELECT o.AnID, f.AnID, 5, 500 FROM ANFINDOK o, ANFINDOK f
WHERE o.Sifra_OE = 20 AND o.Sifra_Dok = 311 AND o.Broj_Dok = 20 AND f.Sifra_OE = 20 AND f.Sifra_Dok = 801 AND f.Broj_Dok = 20;
-- a-anal-odobr-art: unit 20's approvals of 12.11.2027 (type 49): 20/49/1 to 020001 by salesman 201,
-- 2 % on 10 flour at 50 (10), and 20/49/2 to 020002 (division 20) by salesman 202, 2 % on 5 (5).
INSERT INTO Dokr (Sifra_oe, Sifra_dok, Broj_dok, Imadodatna, VlIzl, Sifra_Za, Sifra_Kup, Sifra_Pat, Datum_dok)
VALUES (20, 49, 1, 'Z', 'I', 'K', '020001', '201', '2027-11-12 00:00:00'), (20, 49, 2, 'Z', 'I', 'K', '020002', '202', '2027-11-12 00:00:00');
INSERT INTO StaDokrOdobr
SELECT DokrID, 20, 49, Broj_dok, 'Z', 'I', Datum_dok, 'O', 'KBO', 'N', 'D', 1, '001001', NULL, CASE Broj_dok WHEN 1 THEN 10 ELSE 5 END,
       50, 2, 1, CASE Broj_dok WHEN 1 THEN 10 ELSE 5 END, 0, CASE Broj_dok WHEN 1 THEN 10 ELSE 5 END
FROM Dokr WHERE Sifra_oe = 20 AND Sifra_dok = 49;

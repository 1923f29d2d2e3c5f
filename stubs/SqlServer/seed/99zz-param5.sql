-- Stand-in seed: the report options that take effect: unit 21 'Parametri 21'
-- and its invoices of March 2031. Articles 002101 'Materijal 21' (M) and 002102 'Usluga 21' (U).
-- Invoices (type 10): 21/10/1 to 001601 by salesman 16, keyed by operator 21 on 10.3, 1 of 002101
-- and 2 of 002102 at 10; 21/10/2 to no client, by no salesman, of level 97, in journal
-- type 10, keyed on 2.4, 4 of 002101.
INSERT INTO OrgEd (Sifra_OE, ImeOrg, GolMal, SMatFin, CeniSoDanok, DanDokMaska, OrgGrad)
VALUES (21, 'Parametri 21', 'G', 'M', 'N', 'N', 'Skopje');
INSERT INTO KatArt (Sifra_Art, ImeArt, EdMera, Sifra_Tar, Sifra_Podg, SMatUsl, Aktiven, SeVodiNaZaliha, Koef, Nabavna, Fakturna, DogCena, MalCena, GotCena, Cena) VALUES
    ('002101', 'Materijal 21', 'kom', '002', '000001', 'M', 'D', 'D', 1, 8, 8, 10, 10, 10, 10),
    ('002102', 'Usluga 21', 'kom', '002', '000001', 'U', 'D', 'N', 1, 0, 0, 10, 10, 10, 10);
INSERT INTO Dokr (Sifra_oe, Sifra_dok, Broj_dok, VlIzl, Sifra_Za, Sifra_Kup, Sifra_Pat, Sifra_Nivo, Sifra_Kor, Sifra_nal, Datum_dok, Datum_Vnes, DanDokCena, Kurs, Toc200, Opis)
VALUES (21, 10, 1, 'I', '1', '001601', '16', NULL, '21', NULL, '2031-03-10', '2031-03-10 09:00:00', 'N', 1, 30, 'Prodazba 21-1'),
       (21, 10, 2, 'I', '1', NULL, NULL, '97', NULL, 10, '2031-03-20', '2031-04-02 10:00:00', 'N', 1, 40, 'Prodazba 21-2');
INSERT INTO Stavr (DokrID, Sifra_OE, Sifra_Dok, Broj_Dok, RBr, Datum_Dok, Sifra_Art, Sifra_Kup, VlIzl, Kolic, Cena, DokCena, MagCena, NabCena, POsn, PTar, Uces, DanDokCena)
SELECT d.DokrID, 21, '10', d.Broj_dok, i.RBr, d.Datum_dok, i.Art, d.Sifra_Kup, 'I', i.Kolic, 10, 10, 10, 8, 5, '002', 0, 'N'
FROM Dokr d JOIN (SELECT 1 AS Br, 1 AS RBr, '002101' AS Art, 1 AS Kolic
                  UNION ALL SELECT 1, 2, '002102', 2
                  UNION ALL SELECT 2, 1, '002101', 4) i ON i.Br = d.Broj_dok
WHERE d.Sifra_oe = 21 AND d.Sifra_dok = 10;

-- Financial documents of unit 21 (a-anal_komp): 001601's invoices F-2101 of 5.3.2031 (300) and F-2102
-- of 25.3.2031 (200) as buyer, and its invoice F-2103 of 1.3.2031 (1000) as supplier.
INSERT INTO ANFINDOK (Sifra_OE, Sifra_Dok, Broj_Dok, BrojDok, Kto, Sifra_Za, Sifra_Kup, Dolzi, Pobaruva, Datum_Dok, Rok, Opis) VALUES
    (21, 801, 2101, 'F-2101', '1200', '1', '001601', 300, 0, '2031-03-05', 30, 'Faktura 2101'),
    (21, 801, 2102, 'F-2102', '1200', '1', '001601', 200, 0, '2031-03-25', 30, 'Faktura 2102'),
    (21, 801, 2103, 'F-2103', '2200', '2', '001601', 0, 1000, '2031-03-01', 30, 'Faktura 2103');

-- Stand-in for SQL Server: seed of the extra options on F11 and the journal's Tab
-- (ObrDodOpcTests) in unit 12, with seed/99e-obr.sql's tea 900001 (retail 45) and honey 900002 (220).
INSERT INTO OrgEd (Sifra_OE, ImeOrg, GolMal, SMatFin, CeniSoDanok, DanDokMaska, OrgGrad)
VALUES (12, 'Magacin Popis', 'G', 'M', 'N', 'N', 'Skopje');

-- a-genpop with a count value and a "from date" (F11): receipt 12/20/1 of 10.11.2027 brought 10 tea
-- and 6 honey, 12/20/2 of 2.12.2027 4 more tea; the count 12 of 31.12.2027 has no sheets yet.
INSERT INTO Dokr (Sifra_oe, Sifra_dok, Broj_dok, VlIzl, Sifra_Za, Sifra_Kup, Datum_dok, DanDokCena, Kurs, Toc200, Opis)
VALUES (12, 20, 1, 'V', '2', '009001', '2027-11-10', 'N', 1, 1200, 'Priem caj i med'),
       (12, 20, 2, 'V', '2', '009001', '2027-12-02', 'N', 1, 120, 'Priem caj');
INSERT INTO Stavr (DokrID, Sifra_OE, Sifra_Dok, Broj_Dok, RBr, Datum_Dok, Sifra_Art, Sifra_Kup, VlIzl, Kolic, Cena, DokCena, MagCena, NabCena, POsn, PTar, Uces, DanDokCena)
SELECT d.DokrID, 12, '20', d.Broj_dok, s.RBr, d.Datum_dok, s.Art, '009001', 'V', s.Kolic, s.Cena, s.Cena, s.Cena, s.Cena, 5, '002', 0, 'N'
FROM Dokr d JOIN (SELECT 1 AS Br, 1 AS RBr, '900001' AS Art, 10 AS Kolic, 30 AS Cena UNION ALL SELECT 1, 2, '900002', 6, 150
                  UNION ALL SELECT 2, 1, '900001', 4, 30) s ON s.Br = d.Broj_dok
WHERE d.Sifra_oe = 12 AND d.Sifra_dok = 20;
INSERT INTO Popis (IDPopis, Sifra_Oe, Datum, Opis, Celosen, Zatvoren, Izmenet, Broj_dok_k, Broj_dok_v)
VALUES (12, 12, '2027-12-31', 'Popis so iznos', 'N', 'N', 'N', 0, 0);

-- Stand-in for SQL Server, the rows of part izv2 (IzvMater2OpcTests): unit 146, its invoice 146/10/1
-- of 15.1.2046 to client 014601, 3 pieces of 146001 at 100, saved for liquidation (Likvid M) and not
-- yet liquidated, which a-ispfakt refuses to print.
INSERT INTO OrgEd (Sifra_OE, ImeOrg, GolMal, SMatFin, CeniSoDanok, DanDokMaska, OrgGrad)
VALUES (146, 'Edinica 146', 'G', 'M', 'N', 'N', 'Skopje');
INSERT INTO Komint (Sifra_Kup, ImeKup, Adresa, SMesto, Aktiven) VALUES ('014601', 'Kupuvac 146', 'Ulica 146', 'Skopje', 'D');
INSERT INTO KatArt (Sifra_Art, ImeArt, EdMera, Sifra_Tar, Sifra_Podg, SMatUsl, Aktiven, Nabavna, Cena) VALUES
    ('146001', 'Artikl 146', 'kom', '001', '000001', 'M', 'D', 40, 100);
INSERT INTO Dokr (Sifra_oe, Sifra_dok, Broj_dok, VlIzl, Sifra_Za, Sifra_Kup, Datum_dok, DanDokCena, Kurs, Toc200, Likvid)
VALUES (146, 10, 1, 'I', '1', '014601', '2046-01-15', 'N', 1, 354, 'M');
INSERT INTO Stavr (DokrID, Sifra_OE, Sifra_Dok, Broj_Dok, RBr, Datum_Dok, Sifra_Art, Sifra_Kup, VlIzl, Kolic, Cena, DokCena, NabCena, PTar, POsn)
SELECT DokrID, 146, '10', 1, 1, '2046-01-15', '146001', '014601', 'I', 3, 100, 100, 40, '001', 18
FROM Dokr WHERE Sifra_oe = 146 AND Sifra_dok = 10 AND Broj_dok = 1;

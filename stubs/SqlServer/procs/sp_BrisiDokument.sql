-- Stand-in for SQL Server: procedure sp_BrisiDokument @Sifra_OE, @Sifra_Dok, @Broj_Dok, @Uspeh OUTPUT
-- (a-brisenje-dok, ObrBrisiDok): the document with its items and warehouse items goes; @Uspeh 1
-- when it was deleted, 0 when there was none.
DELETE FROM MagStavr WHERE DokrID IN (SELECT DokrID FROM Dokr WHERE Sifra_oe = @Sifra_OE AND Sifra_dok = @Sifra_Dok AND Broj_dok = @Broj_Dok);
DELETE FROM Stavr WHERE DokrID IN (SELECT DokrID FROM Dokr WHERE Sifra_oe = @Sifra_OE AND Sifra_dok = @Sifra_Dok AND Broj_dok = @Broj_Dok);
DELETE FROM Dokr WHERE Sifra_oe = @Sifra_OE AND Sifra_dok = @Sifra_Dok AND Broj_dok = @Broj_Dok;
SELECT CASE WHEN changes() > 0 THEN 1 ELSE 0 END AS Uspeh;

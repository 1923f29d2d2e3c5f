-- Stand-in for SQL Server: procedure sp_Podg_Dog_Dat_BrStv @Sifra_Oe, @Sifra_Dok, @Broj_Dok,
-- @BrojStavki OUTPUT, @DogBr OUTPUT, @Datum_Dog OUTPUT (UnvMater.NajdiDog_Stavki; the invoice print,
-- IzvMater, with Konfig daliavic D): the document's contract number (Dokr.DogBr), the contract's
-- start (CenDog.PocDatum of the client's contract, or of one for all clients) and the number of
-- the document's items (Stavr).
SELECT d.DogBr AS DogBr,
       COALESCE((SELECT MIN(c.PocDatum) FROM CenDog c WHERE c.DogBr = d.DogBr AND c.Sifra_Kup = d.Sifra_Kup),
                (SELECT MIN(c.PocDatum) FROM CenDog c WHERE c.DogBr = d.DogBr AND c.Sifra_Kup = '999000')) AS Datum_Dog,
       (SELECT COUNT(*) FROM Stavr s WHERE s.DokrID = d.DokrID) AS BrojStavki
FROM Dokr d
WHERE d.Sifra_oe = CAST(@Sifra_Oe AS INTEGER) AND d.Sifra_dok = CAST(@Sifra_Dok AS INTEGER) AND d.Broj_dok = CAST(@Broj_Dok AS INTEGER);

-- Stand-in for SQL Server: procedure SP_Zapisi_Datum_Dokr_Stavr @Sifra_Oe, @Sifra_Dok, @Broj_Dok, @Datum_Dok
-- (BazaDokr.PostaviDatum, a-zatv-den-isp): moves a stored document with its items to another date.
-- Returns 1 when no such document is stored.
UPDATE Stavr SET Datum_Dok = date(@Datum_Dok)
WHERE DokrID IN (SELECT DokrID FROM Dokr WHERE Sifra_oe = CAST(@Sifra_Oe AS INTEGER) AND Sifra_dok = CAST(@Sifra_Dok AS INTEGER) AND Broj_dok = CAST(@Broj_Dok AS INTEGER));
UPDATE Dokr SET Datum_dok = date(@Datum_Dok)
WHERE Sifra_oe = CAST(@Sifra_Oe AS INTEGER) AND Sifra_dok = CAST(@Sifra_Dok AS INTEGER) AND Broj_dok = CAST(@Broj_Dok AS INTEGER);
SELECT CASE WHEN changes() > 0 THEN 0 ELSE 1 END AS RETURN_VALUE;

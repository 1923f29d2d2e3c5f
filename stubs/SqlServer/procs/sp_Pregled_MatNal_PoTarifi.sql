-- Stand-in for SQL Server: procedure sp_Pregled_MatNal_PoTarifi (the same parameters as
-- sp_Pregled_MatNal, its sub-report): the journal's goods by tax rate.
SELECT s.PTar, s.POsn, SUM(s.Kolic * s.Cena) AS Iznos, SUM(s.Kolic * s.Cena * s.POsn / 100) AS Danok
FROM Dokr d JOIN Stavr s ON s.DokrID = d.DokrID
WHERE d.Sifra_nal = @Sifra_Nal AND d.Broj_nal = @Broj_Nal
  AND (@Sifra_OE IS NULL OR d.Sifra_oe = @Sifra_OE)
  AND (@Sifra_Prim IS NULL OR d.Sifra_Prim = @Sifra_Prim)
  AND (@VlIzl IS NULL OR d.VlIzl = @VlIzl)
  AND (@TipDok IS NULL OR ',' || replace(@TipDok, ' ', '') || ',' LIKE '%,' || d.Sifra_dok || ',%')
GROUP BY s.PTar, s.POsn;

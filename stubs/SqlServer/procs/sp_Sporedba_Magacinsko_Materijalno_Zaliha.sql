-- Stand-in for SQL Server: procedure sp_Sporedba_Magacinsko_Materijalno_Zaliha, the stock of each
-- article of a unit on @Datum_Do by the material items (Stavr, signed by VlIzl) against the stock by
-- the warehouse items (MagStavr) (a-spor_magmat_zal, IzvWHM.SporZalMagMater); @SamoArtSoMag 'D'
-- only articles that have warehouse items.
SELECT z.Sifra_Art, a.ImeArt, a.EdMera, SUM(z.KolMat) AS ZalMat, SUM(z.KolMag) AS ZalMag, SUM(z.KolMat) - SUM(z.KolMag) AS Razlika
FROM (SELECT s.Sifra_Art, CASE WHEN s.VlIzl = 'I' THEN -s.Kolic ELSE s.Kolic END AS KolMat, 0 AS KolMag, 0 AS ImaMag
      FROM Stavr s JOIN Dokr d ON d.DokrID = s.DokrID
      WHERE d.Sifra_oe = @Sifra_Oe AND d.Datum_dok < date(@Datum_Do, '+1 day')
      UNION ALL
      SELECT m.Sifra_Art, 0, CASE WHEN m.VlIzl = 'I' THEN -m.Kolic ELSE m.Kolic END, 1 FROM MagStavr m JOIN Dokr d ON d.DokrID = m.DokrID
      WHERE d.Sifra_oe = @Sifra_Oe AND d.Datum_dok < date(@Datum_Do, '+1 day')) z
LEFT JOIN KatArt a ON a.Sifra_Art = z.Sifra_Art
WHERE @Sifra_Art IS NULL OR z.Sifra_Art = @Sifra_Art
GROUP BY z.Sifra_Art, a.ImeArt, a.EdMera
HAVING @SamoArtSoMag <> 'D' OR MAX(z.ImaMag) = 1
ORDER BY z.Sifra_Art;

-- Stand-in for SQL Server: procedure sp_SporedbaMagStavrStavr, the stock of each article of a unit
-- on @Datum_Do by the material documents' items (Stavr, signed by VlIzl) against the same
-- documents' lot items (MagStavr) (a-spor_zal_lot_mat, IzvMater.SporZalMatLot); the report shows
-- only the differences when asked.
SELECT z.Sifra_Art, a.ImeArt, a.EdMera, SUM(z.KolMat) AS KolMat, SUM(z.KolLot) AS KolLot, SUM(z.KolMat) - SUM(z.KolLot) AS Razlika
FROM (SELECT s.Sifra_Art, d.Sifra_oe, d.Datum_dok, CASE WHEN s.VlIzl = 'I' THEN -s.Kolic ELSE s.Kolic END AS KolMat, 0 AS KolLot
      FROM Stavr s JOIN Dokr d ON d.DokrID = s.DokrID
      UNION ALL
      SELECT m.Sifra_Art, d.Sifra_oe, d.Datum_dok, 0, CASE WHEN m.VlIzl = 'I' THEN -m.Kolic ELSE m.Kolic END FROM MagStavr m JOIN Dokr d ON d.DokrID = m.DokrID) z
LEFT JOIN KatArt a ON a.Sifra_Art = z.Sifra_Art
WHERE (@Sifra_Oe IS NULL OR z.Sifra_oe = @Sifra_Oe) AND (@Datum_Do IS NULL OR z.Datum_dok < date(@Datum_Do, '+1 day'))
  AND (@Sifra_Art_Od IS NULL OR z.Sifra_Art >= @Sifra_Art_Od) AND (@Sifra_Art_Do IS NULL OR z.Sifra_Art <= @Sifra_Art_Do)
GROUP BY z.Sifra_Art, a.ImeArt, a.EdMera
ORDER BY z.Sifra_Art;

-- Stand-in for SQL Server: procedure sp_AkciiPromo_ZbirenPoArt (a-zbpoart_akcii, IzvMater.ZbPreglAkciiPoArt):
-- the sales lines that carry a promotion package (Stavr.Sifra_Art_Paket) summed per base article
-- (and per salesman when @PoPatnici is 'D'): quantity, packages and value without tax after the
-- line's discount; filters @Sifra_Art_Osnoven, @Sifra_Art_Paket, @Sifra_OE or group @KoiOE, the
-- dates and @Sifra_Pat.
SELECT s.Sifra_Art, a.ImeArt, a.EdMera,
       CASE WHEN @PoPatnici = 'D' THEN d.Sifra_Pat END AS Sifra_Pat,
       CASE WHEN @PoPatnici = 'D' THEN p.ImePat END AS ImePat,
       SUM(s.Kolic) AS Kolic, SUM(IFNULL(s.Kolku_Akcii, 0)) AS Br_Akcii,
       ROUND(SUM(s.Kolic * s.DokCena * (1 - IFNULL(s.Uces, 0) / 100.0)), 2) AS Iznos
FROM Stavr s
JOIN Dokr d ON d.DokrID = s.DokrID
LEFT JOIN KatArt a ON a.Sifra_Art = s.Sifra_Art
LEFT JOIN Patnici p ON p.Sifra_Pat = d.Sifra_Pat
WHERE IFNULL(s.Sifra_Art_Paket, '') <> '' AND d.VlIzl = 'I'
  AND (@Sifra_Art_Osnoven IS NULL OR s.Sifra_Art = @Sifra_Art_Osnoven)
  AND (@Sifra_Art_Paket IS NULL OR s.Sifra_Art_Paket = @Sifra_Art_Paket)
  AND (@Sifra_OE IS NULL OR d.Sifra_oe = @Sifra_OE)
  AND (@KoiOE IS NULL OR d.Sifra_oe IN (SELECT Sifra_OE FROM SGrOrg WHERE Sif_GrOrg = @KoiOE))
  AND (@Datum_Od IS NULL OR date(d.Datum_dok) >= date(@Datum_Od))
  AND (@Datum_Do IS NULL OR date(d.Datum_dok) <= date(@Datum_Do))
  AND (@Sifra_Pat IS NULL OR d.Sifra_Pat = @Sifra_Pat)
GROUP BY s.Sifra_Art, CASE WHEN @PoPatnici = 'D' THEN d.Sifra_Pat END
ORDER BY 4, s.Sifra_Art;

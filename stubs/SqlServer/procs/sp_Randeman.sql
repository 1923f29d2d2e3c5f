-- Stand-in for SQL Server: procedure sp_Randeman (a-rand, IzvProizvodstvo.Randeman): the yield of the
-- plant @KoiOEPogon (its units in SGrOrg) from @Datum_Od to @Datum_Do: each article its document
-- items moved in direction @VlIzl ('V' what the plant's units took in, 'I' what they issued;
-- articles @Sifra_Art_Od .. @Sifra_Art_Do), its quantity, and that quantity as a percentage of all
-- the plant issued in the period (Randeman). PotrosSur, on every row, is that issued quantity: the
-- output parameter @PotrosSur the screen reads before it shows the report.
WITH Oe AS (SELECT Sifra_OE FROM SGrOrg WHERE Sif_GrOrg = @KoiOEPogon),
S AS (SELECT s.* FROM Stavr s WHERE s.Sifra_OE IN (SELECT Sifra_OE FROM Oe)
        AND (@Datum_Od IS NULL OR date(s.Datum_Dok) >= date(@Datum_Od)) AND (@Datum_Do IS NULL OR date(s.Datum_Dok) <= date(@Datum_Do))),
P AS (SELECT COALESCE(SUM(Kolic), 0) AS PotrosSur FROM S WHERE VlIzl = 'I')
SELECT s.Sifra_Art, a.ImeArt, a.EdMera, SUM(s.Kolic) AS Kolic,
       ROUND(SUM(s.Kolic) * 100.0 / NULLIF(P.PotrosSur, 0), 2) AS Randeman, P.PotrosSur
FROM S s CROSS JOIN P LEFT JOIN KatArt a ON a.Sifra_Art = s.Sifra_Art
WHERE s.VlIzl = COALESCE(NULLIF(@VlIzl, ''), 'V')
  AND (@Sifra_Art_Od IS NULL OR s.Sifra_Art >= @Sifra_Art_Od) AND (@Sifra_Art_Do IS NULL OR s.Sifra_Art <= @Sifra_Art_Do)
GROUP BY s.Sifra_Art, a.ImeArt, a.EdMera, P.PotrosSur
ORDER BY s.Sifra_Art;

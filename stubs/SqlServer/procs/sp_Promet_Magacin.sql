-- Stand-in for SQL Server: procedure sp_Promet_Magacin (IzvMater.DnIzvDistrPP, a-izvprom_PP, the stock
-- list): a unit's (or the listed units') turnover in a period by article from the stored documents
-- (AnalStavr): quantity in, out and the balance, with the article range, group and subgroup;
-- @SamoSoPriem 'D' keeps only the articles received in the period; @Podred 'A' orders by name.
SELECT a.Sifra_Art, MIN(a.ImeArt) AS ImeArt, MIN(a.EdMera) AS EdMera,
       SUM(CASE WHEN a.VlIzl = 'V' THEN a.Kolic ELSE 0 END) AS Vlez, SUM(CASE WHEN a.VlIzl = 'I' THEN a.Kolic ELSE 0 END) AS Izlez,
       SUM(CASE WHEN a.VlIzl = 'V' THEN a.Kolic ELSE -a.Kolic END) AS Saldo
FROM AnalStavr a
WHERE a.Sifra_Art IS NOT NULL
  AND (@Sifra_OE IS NULL OR a.Sifra_OE = @Sifra_OE) AND (@Koi_OE IS NULL OR ',' || @Koi_OE || ',' LIKE '%,' || a.Sifra_OE || ',%')
  AND (@Datum_DokOd IS NULL OR a.Datum_Dok >= date(@Datum_DokOd)) AND (@Datum_DokDo IS NULL OR a.Datum_Dok < date(@Datum_DokDo, '+1 day'))
  AND (@Sifra_ArtOd IS NULL OR a.Sifra_Art >= @Sifra_ArtOd) AND (@Sifra_ArtDo IS NULL OR a.Sifra_Art <= @Sifra_ArtDo)
  AND (@Sifra_Gr IS NULL OR ',' || @Sifra_Gr || ',' LIKE '%,' || a.Sifra_Gr || ',%')
  AND (@Sifra_Podg IS NULL OR ',' || @Sifra_Podg || ',' LIKE '%,' || a.Sifra_Podg || ',%')
GROUP BY a.Sifra_Art
HAVING @SamoSoPriem <> 'D' OR SUM(CASE WHEN a.VlIzl = 'V' THEN 1 ELSE 0 END) > 0
ORDER BY CASE WHEN @Podred = 'A' THEN MIN(a.ImeArt) ELSE a.Sifra_Art END;

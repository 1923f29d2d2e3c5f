-- Stand-in for SQL Server: procedure sp_TrebovanjeMinMaxOpt, the requisition by stock levels
-- (a-mmo-1 and a-zal_mmo's requisition, IzvMater.ZalMMO): as sp_ZalihaMinMaxOpt, the stock of each
-- article with levels against the level @MinMaxOpt, plus ZaTrebuvanje, what brings the stock up to
-- the level @NarackaDo ('M' minimum, 'X' maximum, otherwise optimal) when it is below it, and with
-- "Prik promet" Promet, what went out of the unit between @DatumPromet_Od and @DatumPromet_Do.
SELECT * FROM (
  SELECT z.Sifra_OE, z.ImeOrg, z.Sifra_Art, z.ImeArt, z.EdMera, z.Sifra_Gr, z.Sifra_Podg, z.Kto, z.Lokacija, z.Vlez, z.Izlez, z.Zaliha,
         z.MinZal, z.MaxZal, z.OptZal, z.MustStock,
         CASE @MinMaxOpt WHEN 'M' THEN z.MinZal WHEN 'X' THEN z.MaxZal ELSE z.OptZal END AS Nivo,
         z.Zaliha - CASE @MinMaxOpt WHEN 'M' THEN z.MinZal WHEN 'X' THEN z.MaxZal ELSE z.OptZal END AS Razlika,
         MAX(0, CASE @NarackaDo WHEN 'M' THEN z.MinZal WHEN 'X' THEN z.MaxZal ELSE z.OptZal END - z.Zaliha) AS ZaTrebuvanje,
         (SELECT IFNULL(SUM(s.Kolic), 0) FROM Stavr s WHERE s.Sifra_OE = z.Sifra_OE AND s.Sifra_Art = z.Sifra_Art AND s.VlIzl = 'I'
            AND (@DatumPromet_Od IS NOT NULL OR @DatumPromet_Do IS NOT NULL)
            AND (@DatumPromet_Od IS NULL OR date(s.Datum_Dok) >= date(@DatumPromet_Od))
            AND (@DatumPromet_Do IS NULL OR date(s.Datum_Dok) <= date(@DatumPromet_Do))) AS Promet
  FROM ZalihaNivoa z
  WHERE z.ImaNivoa
    AND (z.Sifra_OE = CAST(@Sifra_OE AS INTEGER) OR (@Sifra_OE IS NULL AND (@Koi_OE IS NULL OR ',' || @Koi_OE || ',' LIKE '%,' || z.Sifra_OE || ',%')))
    AND (@Sifra_Od IS NULL OR z.Sifra_Art >= @Sifra_Od) AND (@Sifra_Do IS NULL OR z.Sifra_Art <= @Sifra_Do)
    AND (@Kto IS NULL OR z.Kto = @Kto) AND (@Sifra_Gr IS NULL OR z.Sifra_Gr = @Sifra_Gr)
    AND (@Sifra_Podg IS NULL OR z.Sifra_Podg = @Sifra_Podg) AND (@Lokacija IS NULL OR z.Lokacija = @Lokacija)
    AND (@Koi_Artikli IS NULL OR @Koi_Artikli NOT IN ('R', 'P', 'N') OR (@Koi_Artikli = 'R' AND z.Zaliha <> 0)
         OR (@Koi_Artikli = 'P' AND z.Zaliha > 0) OR (@Koi_Artikli = 'N' AND z.Zaliha < 0))) r
WHERE IFNULL(@PodNadEdn, '') = '' OR (instr(@PodNadEdn, 'P') > 0 AND r.Razlika < 0)
   OR (instr(@PodNadEdn, 'N') > 0 AND r.Razlika > 0) OR (instr(@PodNadEdn, 'E') > 0 AND r.Razlika = 0)
ORDER BY r.Sifra_OE, CASE WHEN @Tip_Podr = 'A' THEN r.ImeArt ELSE r.Sifra_Art END;

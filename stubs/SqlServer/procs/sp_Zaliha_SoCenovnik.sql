-- Stand-in for SQL Server: procedure sp_Zaliha_SoCenovnik (IzvMater.CenovnikSoZaliha, a-cen_so_zal): the
-- price list with the stock: per unit of @Koi_OE and article with movements up to @Datum (today when
-- NULL; AnalStavr), its stock and the catalogue's two prices (KatArt Cena and MalCena, the retail one
-- without its tax when @SoDanok is 'N'), with the article range, group and subgroup; @Tip_Podr 'A'
-- orders by name.
SELECT s.Sifra_OE, s.Sifra_Art, MIN(a.ImeArt) AS ImeArt, MIN(a.EdMera) AS EdMera,
       SUM(CASE WHEN s.VlIzl = 'V' THEN s.Kolic ELSE -s.Kolic END) AS Zaliha, MIN(a.Cena) AS Cena1,
       ROUND(MIN(a.MalCena) / CASE WHEN @SoDanok = 'N' THEN 1 + IFNULL(MIN(t.ProcOsn), 0) / 100.0 ELSE 1 END, 2) AS Cena2
FROM AnalStavr s JOIN KatArt a ON a.Sifra_Art = s.Sifra_Art LEFT JOIN Tarifi t ON t.Sifra_Tar = a.Sifra_Tar
WHERE ',' || replace(replace(@Koi_OE, ' ', ''), '''', '') || ',' LIKE '%,' || s.Sifra_OE || ',%'
  AND s.Datum_Dok < date(COALESCE(@Datum, 'now'), '+1 day')
  AND (@Sifra_Art_Od IS NULL OR s.Sifra_Art >= @Sifra_Art_Od) AND (@Sifra_Art_Do IS NULL OR s.Sifra_Art <= @Sifra_Art_Do)
  AND (@Sifra_Gr IS NULL OR ',' || @Sifra_Gr || ',' LIKE '%,' || s.Sifra_Gr || ',%')
  AND (@Sifra_Podg IS NULL OR ',' || @Sifra_Podg || ',' LIKE '%,' || s.Sifra_Podg || ',%')
GROUP BY s.Sifra_OE, s.Sifra_Art
ORDER BY s.Sifra_OE, CASE WHEN @Tip_Podr = 'A' THEN MIN(a.ImeArt) ELSE s.Sifra_Art END;

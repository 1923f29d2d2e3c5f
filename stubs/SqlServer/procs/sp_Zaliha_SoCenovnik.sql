-- Stand-in for SQL Server: procedure sp_Zaliha_SoCenovnik (IzvMater.CenovnikSoZaliha, a-cen_so_zal): the
-- price list with the stock: per unit of @Koi_OE and article with movements up to @Datum (today when
-- NULL; AnalStavr), its stock, the unit's current price (its price change saved last, RazlCeni, else KatArt.Cena) and the
-- catalogue's retail price (MalCena, the retail one
-- without its tax when @SoDanok is 'N'), with the article range, group, subgroup, supplier (@Kto),
-- brand, marks @ADrugo1..5 and the article's location @Lokacija (KatArt.Lokacija; @KFLokacija 'D':
-- every other location); @Tip_Podr 'A' orders by name. @Koi_Artikli: S every article (what the
-- screen sends: it keeps the stock choice to itself), R stock other than 0, P positive, N negative,
-- 0 zero. @Datum_Od changes nothing: the stock at @Datum counts every movement before it.
SELECT s.Sifra_OE, s.Sifra_Art, MIN(a.ImeArt) AS ImeArt, MIN(a.EdMera) AS EdMera,
       SUM(CASE WHEN s.VlIzl = 'V' THEN s.Kolic ELSE -s.Kolic END) AS Zaliha, COALESCE((SELECT r.KrajnaCena FROM RazlCeni r WHERE r.Sifra_OE = s.Sifra_OE AND r.Sifra_Art = s.Sifra_Art ORDER BY r.RDokID DESC LIMIT 1), MIN(a.Cena)) AS Cena1,
       ROUND(MIN(a.MalCena) / CASE WHEN @SoDanok = 'N' THEN 1 + IFNULL(MIN(t.ProcOsn), 0) / 100.0 ELSE 1 END, 2) AS Cena2
FROM AnalStavr s JOIN KatArt a ON a.Sifra_Art = s.Sifra_Art LEFT JOIN Tarifi t ON t.Sifra_Tar = a.Sifra_Tar
WHERE ',' || replace(replace(@Koi_OE, ' ', ''), '''', '') || ',' LIKE '%,' || s.Sifra_OE || ',%'
  AND s.Datum_Dok < date(COALESCE(@Datum, 'now'), '+1 day')
  AND (@Sifra_Art_Od IS NULL OR s.Sifra_Art >= @Sifra_Art_Od) AND (@Sifra_Art_Do IS NULL OR s.Sifra_Art <= @Sifra_Art_Do)
  AND (@Sifra_Gr IS NULL OR ',' || @Sifra_Gr || ',' LIKE '%,' || s.Sifra_Gr || ',%')
  AND (@Sifra_Podg IS NULL OR ',' || @Sifra_Podg || ',' LIKE '%,' || s.Sifra_Podg || ',%')
  AND (@Kto IS NULL OR a.Kto = @Kto) AND (@Sifra_Brand IS NULL OR a.Sifra_drg = @Sifra_Brand)
  AND (@ADrugo1 IS NULL OR a.Drugo1 = @ADrugo1) AND (@ADrugo2 IS NULL OR a.Drugo2 = @ADrugo2) AND (@ADrugo3 IS NULL OR a.Drugo3 = @ADrugo3)
  AND (@ADrugo4 IS NULL OR a.Drugo4 = @ADrugo4) AND (@ADrugo5 IS NULL OR a.Drugo5 = @ADrugo5)
  AND (@Lokacija IS NULL OR (IFNULL(a.Lokacija, '') = @Lokacija) <> (IFNULL(@KFLokacija, 'N') = 'D'))
GROUP BY s.Sifra_OE, s.Sifra_Art
HAVING CASE @Koi_Artikli WHEN 'R' THEN Zaliha <> 0 WHEN 'P' THEN Zaliha > 0 WHEN 'N' THEN Zaliha < 0 WHEN '0' THEN Zaliha = 0 ELSE 1 END
ORDER BY s.Sifra_OE, CASE WHEN @Tip_Podr = 'A' THEN MIN(a.ImeArt) ELSE s.Sifra_Art END;

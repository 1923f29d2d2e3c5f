-- Stand-in for SQL Server: procedure sp_Zaliha_PoPerCenovnik (IzvMater.ZalPoPerC, a-zal-po-percen): the
-- stock on @Datum_Zal (today when NULL) of the articles of the periodic price list of type
-- @Sifra_TipC in force that day, per unit (the listed @KoiOe, or every unit with stock; a list made
-- for one unit counts only there): quantity from the stored documents (AnalStavr), the list's price
-- and the stock's value at it.
SELECT s.Sifra_OE, c.Sifra_Art, MIN(a.ImeArt) AS ImeArt, MIN(a.EdMera) AS EdMera,
       SUM(CASE WHEN s.VlIzl = 'V' THEN s.Kolic ELSE -s.Kolic END) AS Zaliha, c.Cena,
       ROUND(SUM(CASE WHEN s.VlIzl = 'V' THEN s.Kolic ELSE -s.Kolic END) * c.Cena, 2) AS Vrednost
FROM PerCenCeni c JOIN KatArt a ON a.Sifra_Art = c.Sifra_Art
JOIN AnalStavr s ON s.Sifra_Art = c.Sifra_Art AND (c.Sifra_OE IS NULL OR s.Sifra_OE = c.Sifra_OE)
WHERE ltrim(c.Sifra_TipC, '0') = CAST(@Sifra_TipC AS TEXT)
  AND date(c.Datum_Od) <= date(COALESCE(@Datum_Zal, 'now')) AND date(COALESCE(c.Datum_Do, '9999-12-31')) >= date(COALESCE(@Datum_Zal, 'now'))
  AND s.Datum_Dok < date(COALESCE(@Datum_Zal, 'now'), '+1 day')
  AND (@KoiOe IS NULL OR ',' || replace(replace(@KoiOe, ' ', ''), '''', '') || ',' LIKE '%,' || s.Sifra_OE || ',%')
GROUP BY s.Sifra_OE, c.Sifra_Art, c.Cena
ORDER BY s.Sifra_OE, c.Sifra_Art;

-- Stand-in for SQL Server: procedure sp_SpecPerCenCeni (IzvMatic.SpecPerCen, a-spec_percen): the
-- specification of the periodic price lists (PerCenCeni) of type @Sifra_TipC (or all) whose period
-- overlaps @Datum_Od .. @Datum_Do and whose type has the price kind @TipCen: each list's article with
-- its catalogue retail price, the list's price and the change in percent.
SELECT c.Sifra_TipC, t.ImeTipC, c.Datum_Od, c.Datum_Do, c.Sifra_OE, c.Sifra_Art, a.ImeArt, a.EdMera, a.MalCena AS KatCena, c.Cena,
       ROUND(CASE WHEN IFNULL(a.MalCena, 0) <> 0 THEN (c.Cena - a.MalCena) * 100.0 / a.MalCena ELSE 0 END, 2) AS ProcRazl
FROM PerCenCeni c JOIN KatArt a ON a.Sifra_Art = c.Sifra_Art LEFT JOIN TipPerCenovnik t ON t.Sifra_TipC = c.Sifra_TipC
WHERE (@Sifra_TipC IS NULL OR ltrim(c.Sifra_TipC, '0') = CAST(@Sifra_TipC AS TEXT))
  AND (@Datum_Do IS NULL OR date(c.Datum_Od) <= date(@Datum_Do))
  AND (@Datum_Od IS NULL OR date(COALESCE(c.Datum_Do, '9999-12-31')) >= date(@Datum_Od))
  AND (@TipCen IS NULL OR t.TipCen = @TipCen)
ORDER BY c.Sifra_TipC, c.Datum_Od, c.Sifra_OE, c.Sifra_Art;

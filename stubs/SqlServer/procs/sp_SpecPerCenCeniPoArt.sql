-- Stand-in for SQL Server: procedure sp_SpecPerCenCeniPoArt (a-spec_percen "Po artikli", PodgPreglPerCen ->
-- IzvMatic.SpecPerCenPoArt): the periodic price lists (PerCenCeni) by article: for the articles
-- @Sifra_Art_Od..Do of group @Sifra_Gr, subgroup @Sifra_Podg and supplier @Kto (KatArt.Kto), each list
-- of type @Sifra_TipC (or all) whose period overlaps @Datum_Od .. @Datum_Do and whose type has the price
-- kind @TipCen (1 retail: against the catalogue retail price MalCena, 2 wholesale: against DogCena),
-- with the list's price, its purchase price and the change in percent.
SELECT c.Sifra_Art, a.ImeArt AS ImeArt, a.EdMera AS EdMera,
       CASE WHEN @TipCen = '2' THEN a.DogCena ELSE a.MalCena END AS KatCena,
       c.Sifra_TipC, t.ImeTipC, c.Datum_Od, c.Datum_Do, c.Sifra_OE, c.Cena, c.NabCena,
       ROUND(CASE WHEN IFNULL(CASE WHEN @TipCen = '2' THEN a.DogCena ELSE a.MalCena END, 0) <> 0
                  THEN (c.Cena - CASE WHEN @TipCen = '2' THEN a.DogCena ELSE a.MalCena END) * 100.0
                       / CASE WHEN @TipCen = '2' THEN a.DogCena ELSE a.MalCena END ELSE 0 END, 2) AS ProcRazl
FROM PerCenCeni c
JOIN KatArt a ON a.Sifra_Art = c.Sifra_Art
LEFT JOIN Podgrupi p ON p.Sifra_Podg = a.Sifra_Podg
LEFT JOIN TipPerCenovnik t ON t.Sifra_TipC = c.Sifra_TipC
WHERE (@Sifra_TipC IS NULL OR ltrim(c.Sifra_TipC, '0') = CAST(@Sifra_TipC AS TEXT))
  AND (@Datum_Do IS NULL OR date(c.Datum_Od) <= date(@Datum_Do))
  AND (@Datum_Od IS NULL OR date(COALESCE(c.Datum_Do, '9999-12-31')) >= date(@Datum_Od))
  AND (@TipCen IS NULL OR t.TipCen = @TipCen)
  AND (@Sifra_Art_Od IS NULL OR c.Sifra_Art >= @Sifra_Art_Od) AND (@Sifra_Art_Do IS NULL OR c.Sifra_Art <= @Sifra_Art_Do)
  AND (@Sifra_Gr IS NULL OR p.Sifra_Gr = @Sifra_Gr) AND (@Sifra_Podg IS NULL OR a.Sifra_Podg = @Sifra_Podg)
  AND (@Kto IS NULL OR a.Kto = @Kto)
ORDER BY c.Sifra_Art, c.Datum_Od, c.Sifra_TipC, c.Sifra_OE;

-- Stand-in for SQL Server: procedure sp_PregledPerCenCeni (IzvMatic.PregPerCen, a-pregl_percen):
-- the prices of the periodic price lists (of type @Sifra_TipC, or all) whose period overlaps
-- @Datum_Od .. @Datum_Do, with the article's name, catalogue retail price and tariff rate, by
-- the filters (article, subgroup, group, supplier; empty ones come as NULL).
SELECT c.Sifra_TipC, t.ImeTipC, c.Datum_Od, c.Datum_Do, c.Sifra_Art, a.ImeArt, a.EdMera, c.Cena, a.MalCena AS KatCena,
       c.NabCena, COALESCE(r.ProcOsn, 0) AS ProcOsn, c.Sifra_OE
FROM PerCenCeni c JOIN KatArt a ON a.Sifra_Art = c.Sifra_Art LEFT JOIN TipPerCenovnik t ON t.Sifra_TipC = c.Sifra_TipC
LEFT JOIN Tarifi r ON r.Sifra_Tar = a.Sifra_Tar LEFT JOIN Podgrupi p ON p.Sifra_Podg = a.Sifra_Podg
WHERE (@Sifra_TipC IS NULL OR ltrim(c.Sifra_TipC, '0') = CAST(@Sifra_TipC AS TEXT))
  AND (@Datum_Do IS NULL OR date(c.Datum_Od) <= date(@Datum_Do))
  AND (@Datum_Od IS NULL OR date(COALESCE(c.Datum_Do, '9999-12-31')) >= date(@Datum_Od))
  AND (@Sifra_Art IS NULL OR c.Sifra_Art = @Sifra_Art) AND (@Sifra_Podg IS NULL OR a.Sifra_Podg = @Sifra_Podg)
  AND (@Sifra_Gr IS NULL OR p.Sifra_Gr = @Sifra_Gr) AND (@Kto IS NULL OR a.Kto = @Kto)
ORDER BY c.Sifra_TipC, c.Datum_Od, c.Sifra_Art;

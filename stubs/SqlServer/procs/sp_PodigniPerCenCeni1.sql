-- Stand-in for SQL Server: procedure sp_PodigniPerCenCeni1 @Sifra_TipC, @Datum_Od, the header of a
-- periodic price list (BazaPerCenCeni.Smesti): its period and unit from its stored prices, the
-- rounding and whether prices include tax from its type; no row when it has no prices yet.
SELECT c.Sifra_TipC, MIN(c.Datum_Od) AS Datum_Od, MAX(c.Datum_Do) AS Datum_Do, MAX(c.Sifra_OE) AS Sifra_OE,
       t.Zaokr_ZC, t.DanCeni
FROM PerCenCeni c LEFT JOIN TipPerCenovnik t ON t.Sifra_TipC = c.Sifra_TipC
WHERE c.Sifra_TipC = rtrim(@Sifra_TipC) AND date(c.Datum_Od) = date(@Datum_Od)
GROUP BY c.Sifra_TipC, t.Zaokr_ZC, t.DanCeni;

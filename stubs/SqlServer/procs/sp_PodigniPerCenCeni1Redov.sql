-- Stand-in for SQL Server: procedure sp_PodigniPerCenCeni1Redov @Sifra_TipC, @Datum_Od, the header of a
-- list of fixed prices (BazaPerCenCeniRedov.Smesti): whether it is carried out, and the type's rounding
-- and tax setting; no row when it has no lines yet.
SELECT c.Sifra_TipC, MIN(c.Datum_Od) AS Datum_Od, MAX(c.Resen) AS Resen, t.Zaokr_ZC, t.DanCeni
FROM PerCenCeniRedov c LEFT JOIN TipPerCenovnik t ON t.Sifra_TipC = c.Sifra_TipC
WHERE c.Sifra_TipC = rtrim(@Sifra_TipC) AND date(c.Datum_Od) = date(@Datum_Od)
GROUP BY c.Sifra_TipC, t.Zaokr_ZC, t.DanCeni;

-- Stand-in for SQL Server: procedure sp_IzvestajZastoiPricini, the downtime report's summary by reason
-- (a-izvzastoi): the hours lost for each reason in the unit (all units when NULL) between the dates.
SELECT z.Sifra_PZ, c.ImePZ, SUM(z.Casovi) AS Casovi, COUNT(*) AS Broj
FROM Zastoi z LEFT JOIN PriciniZaZastoj c ON c.Sifra_PZ = z.Sifra_PZ
WHERE (@Sifra_OE IS NULL OR z.Sifra_OE = @Sifra_OE) AND date(z.Datum_Vreme) BETWEEN date(@Datum_Od) AND date(@Datum_Do)
GROUP BY z.Sifra_PZ, c.ImePZ ORDER BY z.Sifra_PZ;

-- Stand-in for SQL Server: procedure sp_IzvestajAnalizaZastoi, the downtime analysis (a-analiza-zastoi,
-- IzvMater.PregAnalizaZastoi, shown in the grid): the hours each machine lost for each reason in
-- the unit (all units when NULL) between the dates, the running total by machine and the share
-- of all hours lost.
SELECT a.Sifra_Mas, m.ImeMas, a.Sifra_PZ, c.ImePZ, a.Casovi,
    (SELECT SUM(b.Casovi) FROM (SELECT Sifra_Mas, Sifra_PZ, SUM(Casovi) AS Casovi FROM Zastoi
        WHERE (@Sifra_OE IS NULL OR Sifra_OE = @Sifra_OE) AND date(Datum_Vreme) BETWEEN date(@Datum_Od) AND date(@Datum_Do)
        GROUP BY Sifra_Mas, Sifra_PZ) b
     WHERE b.Sifra_Mas = a.Sifra_Mas AND b.Sifra_PZ <= a.Sifra_PZ) AS Kumulativno,
    ROUND(100.0 * a.Casovi / (SELECT SUM(Casovi) FROM Zastoi
        WHERE (@Sifra_OE IS NULL OR Sifra_OE = @Sifra_OE) AND date(Datum_Vreme) BETWEEN date(@Datum_Od) AND date(@Datum_Do)), 2) AS Procent
FROM (SELECT Sifra_Mas, Sifra_PZ, SUM(Casovi) AS Casovi FROM Zastoi
      WHERE (@Sifra_OE IS NULL OR Sifra_OE = @Sifra_OE) AND date(Datum_Vreme) BETWEEN date(@Datum_Od) AND date(@Datum_Do)
      GROUP BY Sifra_Mas, Sifra_PZ) a
LEFT JOIN Masini m ON m.Sifra_Mas = a.Sifra_Mas LEFT JOIN PriciniZaZastoj c ON c.Sifra_PZ = a.Sifra_PZ
ORDER BY a.Sifra_Mas, a.Sifra_PZ;

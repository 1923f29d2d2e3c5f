-- Stand-in for SQL Server: procedure SP_lkpSleden_TipPerCenovnik @Sifra, @Tabela, @Nacin, @AlfaMoze,
-- @SlednaSifra OUTPUT, @SlednoIme OUTPUT, @Greska OUTPUT (Kluc.NarPodigni in MaskTipPerCenovnik).
-- The record nearest @Sifra in the direction @Nacin: Tocen the same code, SledenEdnakov that
-- code or the next, Sleden the next, Prethoden the one before. @Greska 0 when one is found, else 1.
SELECT o.Sifra AS SlednaSifra, o.Ime AS SlednoIme, CASE WHEN o.Sifra IS NULL THEN 1 ELSE 0 END AS Greska
FROM (SELECT 1) LEFT JOIN (
    SELECT CAST(Sifra_TipC AS TEXT) AS Sifra, ImeTipC AS Ime, Sifra_TipC AS Kluc FROM TipPerCenovnik
    WHERE (@Nacin = 'Tocen' AND Sifra_TipC = @Sifra) OR (@Nacin = 'SledenEdnakov' AND Sifra_TipC >= @Sifra)
       OR (@Nacin = 'Sleden' AND Sifra_TipC > @Sifra) OR (@Nacin = 'Prethoden' AND Sifra_TipC < @Sifra)
    ORDER BY CASE WHEN @Nacin = 'Prethoden' THEN Sifra_TipC END DESC, Sifra_TipC
    LIMIT 1) o ON 1;

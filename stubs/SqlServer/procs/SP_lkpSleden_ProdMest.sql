-- Stand-in for SQL Server: procedure SP_lkpSleden_ProdMest @Sifra, @Tabela, @Nacin, @AlfaMoze,
-- @SlednaSifra OUTPUT, @SlednoIme OUTPUT, @Greska OUTPUT (Kluc.NarPodigni in MaskProdMest).
-- The record nearest @Sifra in the direction @Nacin: Tocen the same code, SledenEdnakov that
-- code or the next, Sleden the next, Prethoden the one before. @Greska 0 when one is found, else 1.
SELECT o.Sifra AS SlednaSifra, o.Ime AS SlednoIme, CASE WHEN o.Sifra IS NULL THEN 1 ELSE 0 END AS Greska
FROM (SELECT 1) LEFT JOIN (
    SELECT CAST(Sifra_Mest AS TEXT) AS Sifra, Opis AS Ime, Sifra_Mest AS Kluc FROM ProdMest
    WHERE (@Nacin = 'Tocen' AND Sifra_Mest = @Sifra) OR (@Nacin = 'SledenEdnakov' AND Sifra_Mest >= @Sifra)
       OR (@Nacin = 'Sleden' AND Sifra_Mest > @Sifra) OR (@Nacin = 'Prethoden' AND Sifra_Mest < @Sifra)
    ORDER BY CASE WHEN @Nacin = 'Prethoden' THEN Sifra_Mest END DESC, Sifra_Mest
    LIMIT 1) o ON 1;

-- Stand-in for SQL Server: procedure SP_lkpSleden_Smeni @Sifra, @Tabela, @Nacin, @AlfaMoze,
-- @SlednaSifra OUTPUT, @SlednoIme OUTPUT, @Greska OUTPUT (Kluc.NarPodigni in MaskSmeni).
-- The record nearest @Sifra in the direction @Nacin: Tocen the same code, SledenEdnakov that
-- code or the next, Sleden the next, Prethoden the one before. @Greska 0 when one is found, else 1.
-- The code fields are three wide, so '001' also finds shift 1.
SELECT o.Sifra AS SlednaSifra, o.Ime AS SlednoIme, CASE WHEN o.Sifra IS NULL THEN 1 ELSE 0 END AS Greska
FROM (SELECT 1) LEFT JOIN (
    SELECT CAST(Sifra_Smena AS TEXT) AS Sifra, Ime_Smena AS Ime, Sifra_Smena AS Kluc FROM Smeni
    WHERE (@Nacin = 'Tocen' AND (Sifra_Smena = @Sifra OR Sifra_Smena = LTRIM(@Sifra, '0'))) OR (@Nacin = 'SledenEdnakov' AND Sifra_Smena >= @Sifra)
       OR (@Nacin = 'Sleden' AND Sifra_Smena > @Sifra) OR (@Nacin = 'Prethoden' AND Sifra_Smena < @Sifra)
    ORDER BY CASE WHEN @Nacin = 'Prethoden' THEN Sifra_Smena END DESC, Sifra_Smena
    LIMIT 1) o ON 1;

-- Stand-in for SQL Server: procedure SP_lkpSleden_MK @Sifra, @Tabela, @Nacin, @AlfaMoze,
-- @SlednaSifra OUTPUT, @SlednoIme OUTPUT, @Greska OUTPUT (Kluc.NarPodigni for Proekt and KatHier).
-- The record of @Tabela nearest @Sifra in the direction @Nacin: Tocen the same code,
-- SledenEdnakov that code or the next, Sleden the next, Prethoden the one before. @Greska 0 when
-- one is found, else 1. Proekt by its number, KatHier (a-kathier) by its text code.
SELECT COALESCE(o.Sifra, h.Sifra) AS SlednaSifra, COALESCE(o.Ime, h.Ime) AS SlednoIme, CASE WHEN COALESCE(o.Sifra, h.Sifra) IS NULL THEN 1 ELSE 0 END AS Greska
FROM (SELECT 1) LEFT JOIN (
    SELECT Broj_Proekt AS Sifra, ImeProekt AS Ime FROM Proekt
    WHERE @Tabela = 'Proekt' AND ((@Nacin = 'Tocen' AND Broj_Proekt = @Sifra) OR (@Nacin = 'SledenEdnakov' AND Broj_Proekt >= @Sifra)
       OR (@Nacin = 'Sleden' AND Broj_Proekt > @Sifra) OR (@Nacin = 'Prethoden' AND Broj_Proekt < @Sifra))
    ORDER BY CASE WHEN @Nacin = 'Prethoden' THEN Broj_Proekt END DESC, Broj_Proekt
    LIMIT 1) o ON 1
LEFT JOIN (
    SELECT Sifra_KHier AS Sifra, Ime_KHier AS Ime FROM KatHier
    WHERE @Tabela = 'KatHier' AND ((@Nacin = 'Tocen' AND Sifra_KHier = @Sifra) OR (@Nacin = 'SledenEdnakov' AND Sifra_KHier >= @Sifra)
       OR (@Nacin = 'Sleden' AND Sifra_KHier > @Sifra) OR (@Nacin = 'Prethoden' AND Sifra_KHier < @Sifra))
    ORDER BY CASE WHEN @Nacin = 'Prethoden' THEN Sifra_KHier END DESC, Sifra_KHier
    LIMIT 1) h ON 1;

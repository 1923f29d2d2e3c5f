-- Stand-in for SQL Server: procedure SP_lkpSleden_Dnevnik @Sifra, @Tabela, @Nacin, @AlfaMoze,
-- @SlednaSifra OUTPUT, @SlednoIme OUTPUT, @Greska OUTPUT (Kluc.NarPodigni in MaskDnevAkt).
-- The record nearest @Sifra in the direction @Nacin: Tocen the same code, SledenEdnakov that
-- code or the next, Sleden the next, Prethoden the one before. @Greska 0 when one is found, else 1.
SELECT o.Sifra AS SlednaSifra, o.Ime AS SlednoIme, CASE WHEN o.Sifra IS NULL THEN 1 ELSE 0 END AS Greska
FROM (SELECT 1) LEFT JOIN (
    SELECT CAST(IdDnevnik AS TEXT) AS Sifra, OpisAkt AS Ime, IdDnevnik AS Kluc FROM Dnevnik
    WHERE (@Nacin = 'Tocen' AND IdDnevnik = @Sifra) OR (@Nacin = 'SledenEdnakov' AND IdDnevnik >= @Sifra)
       OR (@Nacin = 'Sleden' AND IdDnevnik > @Sifra) OR (@Nacin = 'Prethoden' AND IdDnevnik < @Sifra)
    ORDER BY CASE WHEN @Nacin = 'Prethoden' THEN IdDnevnik END DESC, IdDnevnik
    LIMIT 1) o ON 1;

-- Stand-in for SQL Server: procedure SP_lkpSleden_Ime @Ime, @Tabela, @Nacin, @OpcPrethSifra and
-- the outputs @SlednaSifra, @SlednoIme, @SlednoIme2, @Greska; also every SP_lkpSleden_Ime_<T>
-- without a file of its own. The search by name in the view lkp_<@Tabela> (Sifra, Ime, Ime2):
-- names in upper case as @Ime is sent, ordered by name and then code; Sleden and Prethoden step
-- from the record @OpcPrethSifra among equal names. @Greska is 0 when one is found, 1 when not.
-- Callers that take it as the return value (TugaSifra) get the same from RETURN_VALUE.
SELECT COALESCE(n.Sifra, '') AS SlednaSifra, COALESCE(n.Ime, '') AS SlednoIme, COALESCE(n.Ime2, '') AS SlednoIme2,
       CASE WHEN n.Sifra IS NULL THEN 1 ELSE 0 END AS Greska, CASE WHEN n.Sifra IS NULL THEN 1 ELSE 0 END AS RETURN_VALUE
FROM (SELECT 1) LEFT JOIN (
    SELECT Sifra, Ime, Ime2 FROM [lkp_{@Tabela}]
    WHERE (@Nacin = 'Tocen' AND upper(Ime) = @Ime) OR (@Nacin = 'SledenEdnakov' AND upper(Ime) >= @Ime)
       OR (@Nacin = 'Sleden' AND (upper(Ime) > @Ime OR (upper(Ime) = @Ime AND Sifra > COALESCE(@OpcPrethSifra, ''))))
       OR (@Nacin = 'Prethoden' AND (upper(Ime) < @Ime OR (upper(Ime) = @Ime AND Sifra < COALESCE(@OpcPrethSifra, ''))))
    ORDER BY CASE WHEN @Nacin = 'Prethoden' THEN upper(Ime) END DESC, CASE WHEN @Nacin = 'Prethoden' THEN Sifra END DESC,
             upper(Ime), Sifra
    LIMIT 1) n;

-- Stand-in for SQL Server: procedure SP_lkpSleden_Doznaki @Sifra, @Tabela, @Nacin, @AlfaMoze,
-- @SlednaSifra OUTPUT, @SlednoIme OUTPUT, @Greska OUTPUT (Kluc.NarPodigni in MaskDoznaki).
-- The record nearest @Sifra in the direction @Nacin: Tocen the same code, SledenEdnakov that
-- code or the next, Sleden the next, Prethoden the one before. @Greska 0 when one is found, else 1.
-- The name is never NULL (Kluc takes it into a String): the beneficiary, else the description, else ''.
SELECT o.Sifra AS SlednaSifra, IFNULL(o.Ime, '') AS SlednoIme, CASE WHEN o.Sifra IS NULL THEN 1 ELSE 0 END AS Greska
FROM (SELECT 1) LEFT JOIN (
    SELECT CAST(Broj_Doznaka AS TEXT) AS Sifra, IFNULL(Vo_Korist, Opis) AS Ime, Broj_Doznaka AS Kluc FROM Doznaki
    WHERE (@Nacin = 'Tocen' AND Broj_Doznaka = @Sifra) OR (@Nacin = 'SledenEdnakov' AND Broj_Doznaka >= @Sifra)
       OR (@Nacin = 'Sleden' AND Broj_Doznaka > @Sifra) OR (@Nacin = 'Prethoden' AND Broj_Doznaka < @Sifra)
    ORDER BY CASE WHEN @Nacin = 'Prethoden' THEN Broj_Doznaka END DESC, Broj_Doznaka
    LIMIT 1) o ON 1;

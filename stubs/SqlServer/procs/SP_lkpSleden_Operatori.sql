-- Stand-in for SQL Server: procedure SP_lkpSleden_Operatori @Sifra, @Tabela, @Nacin, @AlfaMoze,
-- @SlednaSifra OUTPUT, @SlednoIme OUTPUT, @Greska OUTPUT (Kluc.NarPodigni for Operatori).
-- The operator nearest @Sifra in the direction @Nacin: Tocen the same code, SledenEdnakov that
-- code or the next, Sleden the next, Prethoden the one before. @Greska 0 when one is found, else 1.
-- Tocen ignores leading zeros: a field of four places (MaskWHMPrivOper) sends operator 1 as '0001'.
SELECT o.Sifra_Oper AS SlednaSifra, o.Ime_Oper AS SlednoIme, CASE WHEN o.Sifra_Oper IS NULL THEN 1 ELSE 0 END AS Greska
FROM (SELECT 1) LEFT JOIN (
    SELECT Sifra_Oper, Ime_Oper FROM Operatori
    WHERE (@Nacin = 'Tocen' AND ltrim(Sifra_Oper, '0') = ltrim(@Sifra, '0')) OR (@Nacin = 'SledenEdnakov' AND Sifra_Oper >= @Sifra)
       OR (@Nacin = 'Sleden' AND Sifra_Oper > @Sifra) OR (@Nacin = 'Prethoden' AND Sifra_Oper < @Sifra)
    ORDER BY CASE WHEN @Nacin = 'Prethoden' THEN Sifra_Oper END DESC, Sifra_Oper
    LIMIT 1) o ON 1;

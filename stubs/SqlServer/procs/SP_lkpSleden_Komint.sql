-- Stand-in for SQL Server: procedure SP_lkpSleden_Komint @Sifra, @Tabela, @Nacin, @AlfaMoze and
-- the outputs @SlednaSifra, @SlednoIme, @SlednoIme2. The client nearest @Sifra in the direction
-- @Nacin: Tocen the same code, SledenEdnakov that code or the next, Sleden the next, Prethoden
-- the one before.
SELECT Sifra_Kup AS SlednaSifra, ImeKup AS SlednoIme, '' AS SlednoIme2
FROM Komint
WHERE (@Nacin = 'Tocen' AND Sifra_Kup = @Sifra) OR (@Nacin = 'SledenEdnakov' AND Sifra_Kup >= @Sifra)
   OR (@Nacin = 'Sleden' AND Sifra_Kup > @Sifra) OR (@Nacin = 'Prethoden' AND Sifra_Kup < @Sifra)
ORDER BY CASE WHEN @Nacin = 'Prethoden' THEN Sifra_Kup END DESC, Sifra_Kup
LIMIT 1;

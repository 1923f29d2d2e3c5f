-- Stand-in for SQL Server: procedure SP_lkpSleden_TipKartKor @Sifra, @Tabela, @Nacin, @AlfaMoze and
-- the outputs @SlednaSifra, @SlednoIme, @SlednoIme2. The card type nearest @Sifra in the direction
-- @Nacin: Tocen the same code, SledenEdnakov that code or the next, Sleden the next, Prethoden
-- the one before.
SELECT Sifra_TipKartKor AS SlednaSifra, Ime_TipKartKor AS SlednoIme, '' AS SlednoIme2
FROM TipKartKor
WHERE (@Nacin = 'Tocen' AND Sifra_TipKartKor = @Sifra) OR (@Nacin = 'SledenEdnakov' AND Sifra_TipKartKor >= @Sifra)
   OR (@Nacin = 'Sleden' AND Sifra_TipKartKor > @Sifra) OR (@Nacin = 'Prethoden' AND Sifra_TipKartKor < @Sifra)
ORDER BY CASE WHEN @Nacin = 'Prethoden' THEN Sifra_TipKartKor END DESC, Sifra_TipKartKor
LIMIT 1;

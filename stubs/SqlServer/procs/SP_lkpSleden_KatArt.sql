-- Stand-in for SQL Server: procedure SP_lkpSleden_KatArt, as SP_lkpSleden_Komint for the
-- articles (KatArt): the article nearest @Sifra in the direction @Nacin.
SELECT Sifra_Art AS SlednaSifra, ImeArt AS SlednoIme, '' AS SlednoIme2
FROM KatArt
WHERE (@Nacin = 'Tocen' AND Sifra_Art = @Sifra) OR (@Nacin = 'SledenEdnakov' AND Sifra_Art >= @Sifra)
   OR (@Nacin = 'Sleden' AND Sifra_Art > @Sifra) OR (@Nacin = 'Prethoden' AND Sifra_Art < @Sifra)
ORDER BY CASE WHEN @Nacin = 'Prethoden' THEN Sifra_Art END DESC, Sifra_Art
LIMIT 1;

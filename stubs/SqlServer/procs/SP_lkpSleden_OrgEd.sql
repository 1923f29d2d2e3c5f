-- Stand-in for SQL Server: procedure SP_lkpSleden_OrgEd, as SP_lkpSleden_Komint for the
-- organisational units (OrgEd, numeric codes): the unit nearest @Sifra in the direction @Nacin.
SELECT Sifra_oe AS SlednaSifra, Imeorg AS SlednoIme, '' AS SlednoIme2
FROM OrgEd
WHERE (@Nacin = 'Tocen' AND Sifra_oe = CAST(@Sifra AS INTEGER))
   OR (@Nacin = 'SledenEdnakov' AND Sifra_oe >= CAST(@Sifra AS INTEGER))
   OR (@Nacin = 'Sleden' AND Sifra_oe > CAST(@Sifra AS INTEGER))
   OR (@Nacin = 'Prethoden' AND Sifra_oe < CAST(@Sifra AS INTEGER))
ORDER BY CASE WHEN @Nacin = 'Prethoden' THEN Sifra_oe END DESC, Sifra_oe
LIMIT 1;

-- Stand-in for SQL Server: procedure sp_lkpSleden_GrAnalPlan, the account-group lookup of the
-- budget plan's grid (MaskPlanBudzet.IzlezOdPole, which asks 'TOCEN' in capitals and reads the
-- return status): the generic lookup over lkp_GrAnalPlan, the way compared without case; the
-- return status is 0 when a code is found, 1 when none is.
SELECT COALESCE(n.Sifra, '') AS SlednaSifra, COALESCE(n.Ime, '') AS SlednoIme, COALESCE(n.Ime2, '') AS SlednoIme2,
       CASE WHEN n.Sifra IS NULL THEN 1 ELSE 0 END AS Greska, CASE WHEN n.Sifra IS NULL THEN 1 ELSE 0 END AS RETURN_VALUE
FROM (SELECT 1) LEFT JOIN (
    SELECT Sifra, Ime, Ime2 FROM lkp_GrAnalPlan
    WHERE (UPPER(@Nacin) = 'TOCEN' AND Sifra = @Sifra) OR (UPPER(@Nacin) = 'SLEDENEDNAKOV' AND Sifra >= @Sifra)
       OR (UPPER(@Nacin) = 'SLEDEN' AND Sifra > @Sifra) OR (UPPER(@Nacin) = 'PRETHODEN' AND Sifra < @Sifra)
    ORDER BY CASE WHEN UPPER(@Nacin) = 'PRETHODEN' THEN Sifra END DESC, Sifra
    LIMIT 1) n;

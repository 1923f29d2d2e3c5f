-- Stand-in for SQL Server: procedure sp_PodigniPlanBudzetSta, the amounts of a budget plan with the
-- code's name, by row and month (BazaPlanBudzet.PodigniDodatno).
SELECT s.Rbr, s.Sifra, COALESCE(d.Ime, a.Ime, g.Ime) AS Ime, s.Mesec, s.Iznos
FROM PlanBudzetSta s
LEFT JOIN lkp_Divizii d ON s.KojSifr = 'DIV' AND d.Sifra = s.Sifra
LEFT JOIN lkp_Anal a ON s.KojSifr = 'ANAL' AND a.Sifra = s.Sifra
LEFT JOIN lkp_GrAnalPlan g ON s.KojSifr = 'GRANAL' AND g.Sifra = s.Sifra
WHERE s.KojSifr = @KojSifr AND s.Godina = @Godina
ORDER BY s.Rbr, s.Mesec;

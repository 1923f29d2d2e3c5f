-- Stand-in for SQL Server: procedure sp_PodigniPlanBudzet, the budget plan of a code kind
-- (@KojSifr DIV / ANAL / GRANAL) and year: BazaPlanBudzet reads its Godina to know the plan exists,
-- and the plan's preview (IzvPlan.PreglPlanBudzet) shows its rows, one per code with the amount of
-- each month and the year (a plan without amounts gives one row without a code).
SELECT h.KojSifr, h.Godina, s.Sifra, COALESCE(d.Ime, a.Ime, g.Ime) AS Ime,
       SUM(CASE WHEN s.Mesec = 1 THEN s.Iznos ELSE 0 END) AS Plan1, SUM(CASE WHEN s.Mesec = 2 THEN s.Iznos ELSE 0 END) AS Plan2,
       SUM(CASE WHEN s.Mesec = 3 THEN s.Iznos ELSE 0 END) AS Plan3, SUM(CASE WHEN s.Mesec = 4 THEN s.Iznos ELSE 0 END) AS Plan4,
       SUM(CASE WHEN s.Mesec = 5 THEN s.Iznos ELSE 0 END) AS Plan5, SUM(CASE WHEN s.Mesec = 6 THEN s.Iznos ELSE 0 END) AS Plan6,
       SUM(CASE WHEN s.Mesec = 7 THEN s.Iznos ELSE 0 END) AS Plan7, SUM(CASE WHEN s.Mesec = 8 THEN s.Iznos ELSE 0 END) AS Plan8,
       SUM(CASE WHEN s.Mesec = 9 THEN s.Iznos ELSE 0 END) AS Plan9, SUM(CASE WHEN s.Mesec = 10 THEN s.Iznos ELSE 0 END) AS Plan10,
       SUM(CASE WHEN s.Mesec = 11 THEN s.Iznos ELSE 0 END) AS Plan11, SUM(CASE WHEN s.Mesec = 12 THEN s.Iznos ELSE 0 END) AS Plan12,
       SUM(s.Iznos) AS Vkupno
FROM PlanBudzet h LEFT JOIN PlanBudzetSta s ON s.KojSifr = h.KojSifr AND s.Godina = h.Godina
LEFT JOIN lkp_Divizii d ON h.KojSifr = 'DIV' AND d.Sifra = s.Sifra
LEFT JOIN lkp_Anal a ON h.KojSifr = 'ANAL' AND a.Sifra = s.Sifra
LEFT JOIN lkp_GrAnalPlan g ON h.KojSifr = 'GRANAL' AND g.Sifra = s.Sifra
WHERE h.KojSifr = @KojSifr AND (@Godina IS NULL OR h.Godina = @Godina)
GROUP BY h.KojSifr, h.Godina, s.Sifra
ORDER BY h.Godina, MIN(s.Rbr);

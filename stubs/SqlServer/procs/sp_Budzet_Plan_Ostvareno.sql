-- Stand-in for SQL Server: procedure sp_Budzet_Plan_Ostvareno, the budget plan by account group
-- against what was posted (a-pregl_budzet_granal, IzvPlan.PreglPlanBudzet): for the months from
-- @Godina/@Mesec_Od to @Godina_Do/@Mesec_Do, each group's planned amounts (PlanBudzetSta, code kind
-- @KojaPodel, GRANAL when not sent) and the postings (GStav) on the group's accounts by the side
-- each account is taken from (D debit, P credit, SP credit less debit, else debit less credit),
-- both divided by the rate @Kurs.
SELECT p.Sifra, COALESCE(g.Ime, '') AS Ime,
       ROUND(SUM(p.Plan) / CASE WHEN @Kurs > 0 THEN @Kurs ELSE 1 END, 2) AS Plan,
       ROUND(SUM(p.Ostvareno) / CASE WHEN @Kurs > 0 THEN @Kurs ELSE 1 END, 2) AS Ostvareno,
       ROUND((SUM(p.Ostvareno) - SUM(p.Plan)) / CASE WHEN @Kurs > 0 THEN @Kurs ELSE 1 END, 2) AS Razlika,
       CASE WHEN SUM(p.Plan) <> 0 THEN ROUND(100.0 * SUM(p.Ostvareno) / SUM(p.Plan), 2) ELSE 0 END AS Procent
FROM (
    SELECT s.Sifra, s.Iznos AS Plan, 0 AS Ostvareno FROM PlanBudzetSta s
    WHERE s.KojSifr = COALESCE(@KojaPodel, 'GRANAL')
      AND s.Godina * 100 + s.Mesec BETWEEN @Godina * 100 + @Mesec_Od AND COALESCE(@Godina_Do, @Godina) * 100 + @Mesec_Do
    UNION ALL
    SELECT k.Sif_GrAnalPlan, 0,
           CASE k.D_P_SD_SP WHEN 'D' THEN t.Dolzi WHEN 'P' THEN t.Pobaruva WHEN 'SP' THEN t.Pobaruva - t.Dolzi ELSE t.Dolzi - t.Pobaruva END
    FROM GrAnalPlanSt k JOIN GStav t ON t.Kto_Anal = k.Kto_anal
    WHERE COALESCE(@KojaPodel, 'GRANAL') = 'GRANAL'
      AND CAST(strftime('%Y%m', t.Datum_Nal) AS INTEGER) BETWEEN @Godina * 100 + @Mesec_Od AND COALESCE(@Godina_Do, @Godina) * 100 + @Mesec_Do
) p LEFT JOIN lkp_GrAnalPlan g ON g.Sifra = p.Sifra
GROUP BY p.Sifra, g.Ime
ORDER BY p.Sifra;

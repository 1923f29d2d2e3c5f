-- Stand-in for SQL Server: procedure sp_Plan, the plan by months (a-plan_pomes, a-pr_planovi and
-- the print of a-plan-az / a-plan-az-god; IzvPlan.PreglPlanPoMes): the stored plan items of the
-- chosen units (@KoiOE, one code or a comma list), plan, year, months and article, one row per
-- article, unit and plan with the quantity of each month and the year. @Podred: S by code, A by
-- name, P by the year's quantity.
SELECT s.Sifra_OE, o.ImeOrg, s.ImePlan, s.Godina, s.PlanGodMes, s.Sifra_Art, a.ImeArt, a.EdMera,
       SUM(CASE WHEN s.Mesec = 1 THEN s.Kolic ELSE 0 END) AS Mes1, SUM(CASE WHEN s.Mesec = 2 THEN s.Kolic ELSE 0 END) AS Mes2,
       SUM(CASE WHEN s.Mesec = 3 THEN s.Kolic ELSE 0 END) AS Mes3, SUM(CASE WHEN s.Mesec = 4 THEN s.Kolic ELSE 0 END) AS Mes4,
       SUM(CASE WHEN s.Mesec = 5 THEN s.Kolic ELSE 0 END) AS Mes5, SUM(CASE WHEN s.Mesec = 6 THEN s.Kolic ELSE 0 END) AS Mes6,
       SUM(CASE WHEN s.Mesec = 7 THEN s.Kolic ELSE 0 END) AS Mes7, SUM(CASE WHEN s.Mesec = 8 THEN s.Kolic ELSE 0 END) AS Mes8,
       SUM(CASE WHEN s.Mesec = 9 THEN s.Kolic ELSE 0 END) AS Mes9, SUM(CASE WHEN s.Mesec = 10 THEN s.Kolic ELSE 0 END) AS Mes10,
       SUM(CASE WHEN s.Mesec = 11 THEN s.Kolic ELSE 0 END) AS Mes11, SUM(CASE WHEN s.Mesec = 12 THEN s.Kolic ELSE 0 END) AS Mes12,
       SUM(s.Kolic) AS Kolic, SUM(s.Vred) AS Vred
FROM PlanAzSta s LEFT JOIN KatArt a ON a.Sifra_Art = s.Sifra_Art LEFT JOIN OrgEd o ON o.Sifra_Oe = s.Sifra_OE
WHERE s.Godina = @Godina
  AND (@KoiOE IS NULL OR ',' || REPLACE(REPLACE(@KoiOE, ' ', ''), '''', '') || ',' LIKE '%,' || s.Sifra_OE || ',%')
  AND (@ImePlan IS NULL OR s.ImePlan = @ImePlan)
  AND (@Sifra_Art IS NULL OR s.Sifra_Art = @Sifra_Art)
  AND (@Mesec IS NULL OR s.Mesec = 0 OR ',' || REPLACE(REPLACE(@Mesec, ' ', ''), '''', '') || ',' LIKE '%,' || s.Mesec || ',%')
GROUP BY s.Sifra_OE, o.ImeOrg, s.ImePlan, s.Godina, s.PlanGodMes, s.Sifra_Art, a.ImeArt, a.EdMera
ORDER BY CASE @Podred WHEN 'A' THEN a.ImeArt WHEN 'P' THEN -SUM(s.Kolic) ELSE s.Sifra_Art END, s.Sifra_Art;

-- Stand-in for SQL Server: procedure sp_Plan_Surovini @Sifra_Oe, @ImePlan, @Godina (a-plan_pvosur's print,
-- IzvPlan.PreglPlanSur): the raw materials a plan needs: the planned quantities of unit @Sifra_Oe's
-- plan @ImePlan for year @Godina (PlanAzSta, every month) times each product's bill of material
-- (Sostav, its quantity for Za_Kolku pieces), one row a material and product, with the month-by-
-- month need in M1 .. M12 and the year's (Potrebno).
WITH P AS (
    SELECT p.Sifra_Art, p.Mesec, p.Kolic, s.Sifra_Sur, p.Kolic * s.Ima_Kolic / COALESCE(NULLIF(s.Za_Kolku, 0), 1) AS Potr
    FROM PlanAzSta p JOIN Sostav s ON s.Sifra_Art = p.Sifra_Art
    WHERE p.Sifra_OE = @Sifra_Oe AND p.ImePlan = @ImePlan AND p.Godina = @Godina)
SELECT P.Sifra_Sur, k.ImeArt AS ImeSur, k.EdMera, P.Sifra_Art, a.ImeArt, SUM(P.Kolic) AS PlanKolic,
    ROUND(SUM(CASE WHEN P.Mesec = 1 THEN P.Potr ELSE 0 END), 4) AS M1, ROUND(SUM(CASE WHEN P.Mesec = 2 THEN P.Potr ELSE 0 END), 4) AS M2,
    ROUND(SUM(CASE WHEN P.Mesec = 3 THEN P.Potr ELSE 0 END), 4) AS M3, ROUND(SUM(CASE WHEN P.Mesec = 4 THEN P.Potr ELSE 0 END), 4) AS M4,
    ROUND(SUM(CASE WHEN P.Mesec = 5 THEN P.Potr ELSE 0 END), 4) AS M5, ROUND(SUM(CASE WHEN P.Mesec = 6 THEN P.Potr ELSE 0 END), 4) AS M6,
    ROUND(SUM(CASE WHEN P.Mesec = 7 THEN P.Potr ELSE 0 END), 4) AS M7, ROUND(SUM(CASE WHEN P.Mesec = 8 THEN P.Potr ELSE 0 END), 4) AS M8,
    ROUND(SUM(CASE WHEN P.Mesec = 9 THEN P.Potr ELSE 0 END), 4) AS M9, ROUND(SUM(CASE WHEN P.Mesec = 10 THEN P.Potr ELSE 0 END), 4) AS M10,
    ROUND(SUM(CASE WHEN P.Mesec = 11 THEN P.Potr ELSE 0 END), 4) AS M11, ROUND(SUM(CASE WHEN P.Mesec = 12 THEN P.Potr ELSE 0 END), 4) AS M12,
    ROUND(SUM(P.Potr), 4) AS Potrebno
FROM P LEFT JOIN KatArt k ON k.Sifra_Art = P.Sifra_Sur LEFT JOIN KatArt a ON a.Sifra_Art = P.Sifra_Art
GROUP BY P.Sifra_Sur, k.ImeArt, k.EdMera, P.Sifra_Art, a.ImeArt
ORDER BY P.Sifra_Sur, P.Sifra_Art;

-- Stand-in for SQL Server: procedure sp_Pregled_PlanTrosM (a-pog-plan-tros, MaskPlanTrosM's Pregled
-- button, IzvMatic.PreglPlanTrosM): the plan of the cost centres (PlanTrosM) by year, cost centre
-- (TrosokMesto) and division (Divizii): the harvest, the capacity used and the yield planned.
SELECT p.Godina, p.Sifra_TrosM, COALESCE(t.ImeTrosM, '') AS ImeTrosM, p.Sifra_Div, COALESCE(d.ImeDiv, '') AS ImeDiv,
       p.RbrZetva, p.KolicKapac, p.KolicPrinos, p.Zabeleska
FROM PlanTrosM p
LEFT JOIN TrosokMesto t ON t.Sifra_TrosM = p.Sifra_TrosM
LEFT JOIN Divizii d ON d.Sifra_Div = p.Sifra_Div
ORDER BY p.Godina, p.Sifra_TrosM, p.Sifra_Div, p.RbrZetva;

-- Stand-in for SQL Server: procedure sp_PreglPlanProdProiz (a-planprodproiz, MaskPlanProdProiz's Pregled
-- button, IzvMatic.PreglPlanProdProiz, in the viewer): every general plan of sales and production
-- (PlanGener) with its unit (OrgEd) and its items by year and month (PlanGenerStavki): the article
-- (KatArt) or other grouping code, quantity, value and discount planned.
SELECT g.Sifra_Plan, g.ImePlan, g.Sifra_Oe, COALESCE(o.ImeOrg, '') AS ImeOrg, g.VidPodelArt, g.VredSoDDV,
       s.Godina, s.Mesec, s.Sif_PodelArt, COALESCE(a.ImeArt, '') AS ImeArt, s.Kolic, s.Vrednost, s.Rabat
FROM PlanGener g
LEFT JOIN OrgEd o ON o.Sifra_OE = g.Sifra_Oe
LEFT JOIN PlanGenerStavki s ON s.Sifra_Plan = g.Sifra_Plan
LEFT JOIN KatArt a ON a.Sifra_Art = s.Sif_PodelArt
ORDER BY g.Sifra_Plan, s.Godina, s.Mesec, s.rowid;

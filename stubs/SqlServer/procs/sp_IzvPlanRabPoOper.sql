-- Stand-in for SQL Server: procedure sp_IzvPlanRabPoOper (IzvMater.ProdSporedbaAkcArtPDVPrijava.vb IzvPlanRabPoOper;
-- a-plan-rab-po-oper, confirm and print): the plan of work per operation @Sifra_Oe / @Broj_Plan (every
-- unit's or plan's when NULL) with its rows (PlanRabPoOper, PlanRabPoOperStav): the day to do it, the
-- cost centre, division, operation, worker and machines with their names, planned hours and quantity.
SELECT p.Sifra_OE, o.ImeOrg, p.Broj_Plan, p.Datum_Plan, p.Delov_God, s.RbrPozic, s.Datum_ZaReal,
       s.Sifra_TrosM, t.ImeTrosM, s.Sifra_Div, d.ImeDiv, s.Sif_Oper, op.ImeOper, s.Sifra_Rab, r.ImeRab,
       s.Sifra_Mas, m.ImeMas, s.Sifra_Mas_Prikl, mp.ImeMas AS ImeMas_Prikl, s.RabCasoviPlan, s.KolicinaPlan
FROM PlanRabPoOper p
JOIN PlanRabPoOperStav s ON s.Sifra_OE = p.Sifra_OE AND s.Broj_Plan = p.Broj_Plan
LEFT JOIN OrgEd o ON o.Sifra_OE = p.Sifra_OE
LEFT JOIN TrosokMesto t ON t.Sifra_TrosM = s.Sifra_TrosM LEFT JOIN Divizii d ON d.Sifra_Div = s.Sifra_Div
LEFT JOIN Operac op ON op.Sif_Oper = s.Sif_Oper LEFT JOIN Rabotnik r ON r.Sifra_Rab = s.Sifra_Rab
LEFT JOIN Masini m ON m.Sifra_Mas = s.Sifra_Mas LEFT JOIN Masini mp ON mp.Sifra_Mas = s.Sifra_Mas_Prikl
WHERE (@Sifra_Oe IS NULL OR p.Sifra_OE = @Sifra_Oe) AND (@Broj_Plan IS NULL OR p.Broj_Plan = @Broj_Plan)
ORDER BY p.Sifra_OE, p.Broj_Plan, s.RbrPozic;

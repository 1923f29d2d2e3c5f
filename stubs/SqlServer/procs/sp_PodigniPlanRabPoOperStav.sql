-- Stand-in for SQL Server: procedure sp_PodigniPlanRabPoOperStav, a plan's rows with the names of
-- the cost centre, division, operation, worker and machines (a-plan-rab-po-oper).
SELECT s.RbrPozic, s.Datum_ZaReal, s.Sifra_Div, d.ImeDiv, s.Sifra_TrosM, t.ImeTrosM, s.Sif_Oper, o.ImeOper, s.Sifra_Rab, r.ImeRab,
    s.Sifra_Mas, m.ImeMas, s.Sifra_Mas_Prikl, p.ImeMas AS ImeMas_Prikl, s.RabCasoviPlan, s.KolicinaPlan
FROM PlanRabPoOperStav s
LEFT JOIN Divizii d ON d.Sifra_Div = s.Sifra_Div LEFT JOIN TrosokMesto t ON t.Sifra_TrosM = s.Sifra_TrosM
LEFT JOIN Operac o ON o.Sif_Oper = s.Sif_Oper LEFT JOIN Rabotnik r ON r.Sifra_Rab = s.Sifra_Rab
LEFT JOIN Masini m ON m.Sifra_Mas = s.Sifra_Mas LEFT JOIN Masini p ON p.Sifra_Mas = s.Sifra_Mas_Prikl
WHERE s.Sifra_OE = @Sifra_OE AND s.Broj_Plan = @Broj_Plan ORDER BY s.RbrPozic;

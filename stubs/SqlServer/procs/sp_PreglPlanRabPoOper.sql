-- Stand-in for SQL Server: procedure sp_PreglPlanRabPoOper (a-preg-plan-realplan, IzvPlan.PreglPlanRabPoOper):
-- the planned rows of work per operation whose day falls from @Datum_Od to @Datum_Do, optionally of
-- one unit, division, cost centre, worker, machine or operation, each against what the unit's
-- realisation documents hold for the same day, cost centre, division and operation.
SELECT s.Datum_ZaReal, s.Sifra_OE, s.Broj_Plan, s.Sifra_TrosM, t.ImeTrosM, s.Sifra_Div, d.ImeDiv, s.Sif_Oper, o.ImeOper,
    s.Sifra_Rab, r.ImeRab, s.Sifra_Mas, m.ImeMas, s.RabCasoviPlan, s.KolicinaPlan,
    COALESCE((SELECT SUM(x.RabCasovi) FROM RabPoOperStavReal x WHERE x.Sifra_OE = s.Sifra_OE AND date(x.Datum_Realiz) = date(s.Datum_ZaReal)
        AND x.Sifra_TrosM = s.Sifra_TrosM AND x.Sifra_Div = s.Sifra_Div AND x.Sif_Oper = s.Sif_Oper), 0) AS RabCasoviReal,
    COALESCE((SELECT SUM(x.IzvrsenaKolicina) FROM RabPoOperStavReal x WHERE x.Sifra_OE = s.Sifra_OE AND date(x.Datum_Realiz) = date(s.Datum_ZaReal)
        AND x.Sifra_TrosM = s.Sifra_TrosM AND x.Sifra_Div = s.Sifra_Div AND x.Sif_Oper = s.Sif_Oper), 0) AS KolicinaReal
FROM PlanRabPoOperStav s
LEFT JOIN TrosokMesto t ON t.Sifra_TrosM = s.Sifra_TrosM LEFT JOIN Divizii d ON d.Sifra_Div = s.Sifra_Div
LEFT JOIN Operac o ON o.Sif_Oper = s.Sif_Oper LEFT JOIN Rabotnik r ON r.Sifra_Rab = s.Sifra_Rab LEFT JOIN Masini m ON m.Sifra_Mas = s.Sifra_Mas
WHERE date(s.Datum_ZaReal) BETWEEN date(@Datum_Od) AND date(@Datum_Do)
    AND (@Sifra_Oe IS NULL OR s.Sifra_OE = @Sifra_Oe) AND (@Sifra_Div IS NULL OR s.Sifra_Div = @Sifra_Div)
    AND (@Sifra_TrosM IS NULL OR s.Sifra_TrosM = @Sifra_TrosM) AND (@Sifra_Rab IS NULL OR s.Sifra_Rab = @Sifra_Rab)
    AND (@Sifra_Mas IS NULL OR s.Sifra_Mas = @Sifra_Mas) AND (@Sif_Oper IS NULL OR s.Sif_Oper = @Sif_Oper)
ORDER BY s.Datum_ZaReal, s.Sifra_OE, s.Broj_Plan, s.RbrPozic;

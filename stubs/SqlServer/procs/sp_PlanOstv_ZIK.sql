-- Stand-in for SQL Server: procedure sp_PlanOstv_ZIK @Sifra_Oe, @Sifra_Div, @Sif_Oper, @Sifra_TrosM,
-- @Datum_Od, @Datum_Do (a-planostv-zik, IzvMater.IzvPlanOstvZIK): planned against realised work per
-- operation from @Datum_Od to @Datum_Do, by unit, cost centre, division and operation: the hours and
-- quantities of the plans' rows (PlanRabPoOperStav) and of the realisation documents' rows
-- (RabPoOperStavReal) of those days; each filter is optional (NULL = all).
SELECT u.Sifra_OE, u.Sifra_TrosM, t.ImeTrosM, u.Sifra_Div, d.ImeDiv, u.Sif_Oper, o.ImeOper,
    SUM(u.CasoviPlan) AS CasoviPlan, SUM(u.KolicPlan) AS KolicPlan, SUM(u.CasoviReal) AS CasoviReal, SUM(u.KolicReal) AS KolicReal,
    CASE WHEN SUM(u.KolicPlan) <> 0 THEN ROUND(100.0 * SUM(u.KolicReal) / SUM(u.KolicPlan), 2) ELSE 0 END AS ProcOstv
FROM (
    SELECT Sifra_OE, Sifra_TrosM, Sifra_Div, Sif_Oper, RabCasoviPlan AS CasoviPlan, KolicinaPlan AS KolicPlan, 0 AS CasoviReal, 0 AS KolicReal
    FROM PlanRabPoOperStav WHERE date(Datum_ZaReal) BETWEEN date(@Datum_Od) AND date(@Datum_Do)
    UNION ALL
    SELECT Sifra_OE, Sifra_TrosM, Sifra_Div, Sif_Oper, 0, 0, COALESCE(RabCasovi, 0), COALESCE(IzvrsenaKolicina, 0)
    FROM RabPoOperStavReal WHERE date(Datum_Realiz) BETWEEN date(@Datum_Od) AND date(@Datum_Do)
) u
LEFT JOIN TrosokMesto t ON t.Sifra_TrosM = u.Sifra_TrosM LEFT JOIN Divizii d ON d.Sifra_Div = u.Sifra_Div
LEFT JOIN Operac o ON o.Sif_Oper = u.Sif_Oper
WHERE (@Sifra_Oe IS NULL OR u.Sifra_OE = @Sifra_Oe) AND (@Sifra_Div IS NULL OR u.Sifra_Div = @Sifra_Div)
    AND (@Sif_Oper IS NULL OR CAST(u.Sif_Oper AS INT) = @Sif_Oper) AND (@Sifra_TrosM IS NULL OR u.Sifra_TrosM = @Sifra_TrosM)
GROUP BY u.Sifra_OE, u.Sifra_TrosM, t.ImeTrosM, u.Sifra_Div, d.ImeDiv, u.Sif_Oper, o.ImeOper
ORDER BY u.Sifra_OE, u.Sifra_TrosM, u.Sifra_Div, u.Sif_Oper;

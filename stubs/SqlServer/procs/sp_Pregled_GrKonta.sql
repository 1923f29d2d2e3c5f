-- Stand-in for SQL Server: procedure sp_Pregled_GrKonta (a-grupikonta, MaskGrAnalPlan's Pregled button,
-- IzvMatic.PregGrupiKOnta): the groups of accounts for the plan (GrAnalPlan), the group @Sif_GrAnalPLan
-- or all, each with its accounts (GrAnalPlanSt, names from Anal) and which side they take.
SELECT g.Sif_GrAnalPlan, g.Ime_GrAnalPlan, g.Subtotal1, g.Subtotal2, s.Kto_anal, COALESCE(a.ImeAnal, '') AS ImeAnal, s.D_P_SD_SP
FROM GrAnalPlan g
LEFT JOIN GrAnalPlanSt s ON s.Sif_GrAnalPlan = g.Sif_GrAnalPlan
LEFT JOIN Anal a ON a.Kto_Anal = s.Kto_anal
WHERE @Sif_GrAnalPLan IS NULL OR g.Sif_GrAnalPlan = rtrim(@Sif_GrAnalPLan)
ORDER BY g.Sif_GrAnalPlan, s.rowid;

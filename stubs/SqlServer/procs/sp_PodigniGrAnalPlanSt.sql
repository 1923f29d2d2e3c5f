-- Stand-in for SQL Server: procedure sp_PodigniGrAnalPlanSt, a group's accounts with their names (a-grupikonta).
SELECT s.Kto_anal, COALESCE(a.ImeAnal, '') AS ImeAnal, s.D_P_SD_SP
FROM GrAnalPlanSt s LEFT JOIN Anal a ON a.Kto_Anal = s.Kto_anal
WHERE s.Sif_GrAnalPlan = @Sif_GrAnalPlan ORDER BY s.rowid;

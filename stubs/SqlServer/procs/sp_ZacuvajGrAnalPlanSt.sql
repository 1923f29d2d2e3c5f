-- Stand-in for SQL Server: procedure sp_ZacuvajGrAnalPlanSt, one account of a group (a-grupikonta).
INSERT INTO GrAnalPlanSt (Sif_GrAnalPlan, Kto_anal, D_P_SD_SP) VALUES (@Sif_GrAnalPlan, @Kto_anal, @D_P_SD_SP);

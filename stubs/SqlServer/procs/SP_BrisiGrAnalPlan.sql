-- Stand-in for SQL Server: procedure SP_BrisiGrAnalPlan, a group of accounts deleted with its accounts (a-grupikonta).
DELETE FROM GrAnalPlanSt WHERE Sif_GrAnalPlan = @Sif_GrAnalPlan;
DELETE FROM GrAnalPlan WHERE Sif_GrAnalPlan = @Sif_GrAnalPlan;

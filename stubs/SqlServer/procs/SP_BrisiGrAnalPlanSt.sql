-- Stand-in for SQL Server: procedure SP_BrisiGrAnalPlanSt, a group's accounts deleted before they are written again (a-grupikonta).
DELETE FROM GrAnalPlanSt WHERE Sif_GrAnalPlan = @Sif_GrAnalPlan;

-- Stand-in for SQL Server: procedure sp_BrisiPlanGener, a general plan's header.
DELETE FROM PlanGener WHERE Sifra_Plan = @Sifra_Plan;

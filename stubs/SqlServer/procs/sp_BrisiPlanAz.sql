-- Stand-in for SQL Server: procedure sp_BrisiPlanAz, an article plan's header (BazaPlanAz).
DELETE FROM PlanAz WHERE Sifra_OE = @Sifra_OE AND ImePlan = @ImePlan AND Godina = @Godina AND PlanGodMes = @PlanGodMes;

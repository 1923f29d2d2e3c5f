-- Stand-in for SQL Server: procedure sp_BrisiPlanAzSta, all items of an article plan
-- (BazaPlanAz, before a changed plan's items are written again, and on delete).
DELETE FROM PlanAzSta WHERE Sifra_OE = @Sifra_OE AND ImePlan = @ImePlan AND Godina = @Godina AND PlanGodMes = @PlanGodMes;

-- Stand-in for SQL Server: procedure sp_PodigniPlanAz, the article plan's header by its key
-- (BazaPlanAz: unit, plan name, year, monthly/yearly).
SELECT Sifra_OE, ImePlan, Godina, PlanGodMes FROM PlanAz
WHERE Sifra_OE = @Sifra_OE AND ImePlan = @ImePlan AND Godina = @Godina AND PlanGodMes = @PlanGodMes;

-- Stand-in for SQL Server: procedure sp_ZacuvajPlanAz, a new article plan's header (BazaPlanAz);
-- its items follow through sp_ZacuvajPlanAzSta.
INSERT INTO PlanAz (Sifra_OE, ImePlan, Godina, PlanGodMes) VALUES (@Sifra_OE, @ImePlan, @Godina, @PlanGodMes);

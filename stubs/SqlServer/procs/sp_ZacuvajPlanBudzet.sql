-- Stand-in for SQL Server: procedure sp_ZacuvajPlanBudzet, a new budget plan's header (code kind
-- and year); its amounts follow through sp_ZacuvajPlanBudzetSta.
INSERT INTO PlanBudzet (KojSifr, Godina) VALUES (@KojSifr, @Godina);

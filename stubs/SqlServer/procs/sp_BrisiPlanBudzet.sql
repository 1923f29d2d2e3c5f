-- Stand-in for SQL Server: procedure sp_BrisiPlanBudzet, a budget plan's header.
DELETE FROM PlanBudzet WHERE KojSifr = @KojSifr AND Godina = @Godina;

-- Stand-in for SQL Server: procedure sp_BrisiPlanBudzetSta, all amounts of a budget plan (before a
-- changed plan's amounts are written again, and on delete).
DELETE FROM PlanBudzetSta WHERE KojSifr = @KojSifr AND Godina = @Godina;

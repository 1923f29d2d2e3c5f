-- Stand-in for SQL Server: procedure sp_BrisiPlanRabPoOper, a plan of work per operation deleted
-- (a-plan-rab-po-oper; its rows go first in sp_BrisiPlanRabPoOperStav).
DELETE FROM PlanRabPoOper WHERE Sifra_OE = @Sifra_OE AND Broj_Plan = @Broj_Plan;

-- Stand-in for SQL Server: procedure sp_BrisiPlanRabPoOperStav @Sifra_OE, @Broj_Plan, @Greska OUTPUT,
-- a plan's rows deleted before they are written again (a-plan-rab-po-oper); @Greska 0 = done.
DELETE FROM PlanRabPoOperStav WHERE Sifra_OE = @Sifra_OE AND Broj_Plan = @Broj_Plan;
SELECT 0 AS Greska;

-- Stand-in for SQL Server: procedure sp_PodigniPlanRabPoOper, a plan of work per operation by unit
-- and number (a-plan-rab-po-oper); no row when it is not stored.
SELECT Sifra_OE, Broj_Plan, Datum_Plan, Delov_God FROM PlanRabPoOper WHERE Sifra_OE = @Sifra_OE AND Broj_Plan = @Broj_Plan;

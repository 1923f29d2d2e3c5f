-- Stand-in for SQL Server: procedure sp_RabPlanPoOper_SledenBrPlan @Sifra_OE, @Broj_Plan OUTPUT, the
-- unit's next plan number of work per operation (a-plan-rab-po-oper, BazaPlanRabPoOper).
SELECT COALESCE(MAX(Broj_Plan), 0) + 1 AS Broj_Plan FROM PlanRabPoOper WHERE Sifra_OE = @Sifra_OE;

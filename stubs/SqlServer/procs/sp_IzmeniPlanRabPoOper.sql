-- Stand-in for SQL Server: procedure sp_IzmeniPlanRabPoOper, a plan's date and year changed
-- (a-plan-rab-po-oper, BazaPlanRabPoOper).
UPDATE PlanRabPoOper SET Datum_Plan = date(@Datum_Plan) || ' 00:00:00', Delov_God = @Delov_God WHERE Sifra_OE = @Sifra_OE AND Broj_Plan = @Broj_Plan;

-- Stand-in for SQL Server: procedure SP_ZacuvajPlanRabPoOper, a new plan of work per operation
-- (a-plan-rab-po-oper, BazaPlanRabPoOper); its rows follow in sp_ZacuvajPlanRabPoOperStav.
INSERT INTO PlanRabPoOper (Sifra_OE, Broj_Plan, Datum_Plan, Delov_God) VALUES (@Sifra_OE, @Broj_Plan, date(@Datum_Plan) || ' 00:00:00', @Delov_God);

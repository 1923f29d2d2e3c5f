-- Stand-in for SQL Server: procedure sp_DajSledenPlanGener, the highest general plan number (the
-- program proposes the next one, BazaPlanProdProiz.SledenBroj).
SELECT MAX(Sifra_Plan) FROM PlanGener;

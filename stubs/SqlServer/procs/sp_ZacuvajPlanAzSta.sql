-- Stand-in for SQL Server: procedure sp_ZacuvajPlanAzSta, one item of an article plan: an article
-- and month (0 in a yearly plan) with quantity and value (BazaPlanAz.ZacuvajStavki).
INSERT INTO PlanAzSta (Sifra_OE, ImePlan, Godina, PlanGodMes, Rbr, Sifra_Art, Mesec, Kolic, Vred, Proc, Cena)
VALUES (@Sifra_OE, @ImePlan, @Godina, @PlanGodMes, @Rbr, @Sifra_Art, @Mesec, @Kolic, @Vred, @Proc, @Cena);

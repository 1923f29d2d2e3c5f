-- Stand-in for SQL Server: procedure sp_BrisiPlanGenerStavki, the items of a general plan's month
-- (before they are written again, and on delete).
DELETE FROM PlanGenerStavki WHERE Sifra_Plan = @Sifra_Plan AND Godina = @Godina AND Mesec = @Mesec;

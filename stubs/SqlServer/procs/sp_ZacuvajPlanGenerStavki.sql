-- Stand-in for SQL Server: procedure sp_ZacuvajPlanGenerStavki, one item of a general plan's month.
INSERT INTO PlanGenerStavki (Sifra_Plan, Godina, Mesec, Sif_PodelArt, Kolic, Vrednost, Rabat)
VALUES (@Sifra_Plan, @Godina, @Mesec, @Sif_PodelArt, @Kolic, @Vrednost, @Rabat);

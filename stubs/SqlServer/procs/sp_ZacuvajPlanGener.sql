-- Stand-in for SQL Server: procedure sp_ZacuvajPlanGener, a new general plan's header
-- (a-planprodproiz); the items of its year and month follow through sp_ZacuvajPlanGenerStavki.
INSERT INTO PlanGener (Sifra_Plan, ImePlan, Sifra_Oe, Sif_GrOrg, VidPodelKup, Sif_PodelKup, Sifra_Obj, VidPodelArt, VredSoDDV, Datum_Plan)
VALUES (@Sifra_Plan, @ImePlan, @Sifra_Oe, @Sif_GrOrg, @VidPodelKup, @Sif_PodelKup, @Sifra_Obj, @VidPodelArt, @VredSoDDV, @Datum_Plan);

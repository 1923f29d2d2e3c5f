-- Stand-in for SQL Server: procedure sp_IzmeniPlanGener, a general plan's header changed (or a
-- further month of it entered).
UPDATE PlanGener SET ImePlan = @ImePlan, Sifra_Oe = @Sifra_Oe, Sif_GrOrg = @Sif_GrOrg, VidPodelKup = @VidPodelKup,
    Sif_PodelKup = @Sif_PodelKup, Sifra_Obj = @Sifra_Obj, VidPodelArt = @VidPodelArt, VredSoDDV = @VredSoDDV, Datum_Plan = @Datum_Plan
WHERE Sifra_Plan = @Sifra_Plan;

-- Stand-in for SQL Server: procedure sp_PodigniPlanGener, a general plan's header by its number
-- (BazaPlanProdProiz.Smesti).
SELECT Sifra_Plan, ImePlan, Sifra_Oe, Sif_GrOrg, VidPodelKup, Sif_PodelKup, Sifra_Obj, VidPodelArt, VredSoDDV, Datum_Plan,
       NULL AS Godina, NULL AS Mesec
FROM PlanGener WHERE Sifra_Plan = @Sifra_Plan;

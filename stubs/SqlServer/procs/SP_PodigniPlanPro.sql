-- Stand-in for SQL Server: procedure SP_PodigniPlanPro, the header of one production plan
-- (BazaPlanPro.Smesti): plant, plan type and number, dates, route, note, variant and status.
SELECT Sif_GrOrg, Sifra_nar, Broj_Plan, Datum_Plan, Za_Datum_Od, Za_Datum_Do, Sifra_Pat, ZabelPlan, Varij_Plan, Status_Plan
FROM PlanPro WHERE Sif_GrOrg = @Sif_GrOrg AND Sifra_nar = @Sifra_nar AND Broj_Plan = @Broj_Plan;

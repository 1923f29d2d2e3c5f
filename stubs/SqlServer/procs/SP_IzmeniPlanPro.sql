-- Stand-in for SQL Server: procedure SP_IzmeniPlanPro, the changed header of a stored production
-- plan (BazaPlanPro.ParamIzm); its items are cleared (sp_BrisiPlanProSta) and saved again.
UPDATE PlanPro SET Datum_Plan = @Datum_Plan, Za_Datum_Od = @Za_Datum_Od, Za_Datum_Do = @Za_Datum_Do, Sifra_Pat = @Sifra_Pat,
    ZabelPlan = @ZabelPlan, Varij_Plan = @Varij_Plan, Status_Plan = @Status_Plan
WHERE Sif_GrOrg = @Sif_GrOrg AND Sifra_nar = @Sifra_nar AND Broj_Plan = @Broj_Plan;

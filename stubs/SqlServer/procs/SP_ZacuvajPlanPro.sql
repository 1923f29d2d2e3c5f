-- Stand-in for SQL Server: procedure SP_ZacuvajPlanPro, the header of a new production plan
-- (BazaPlanPro.ParamNov); its items follow through sp_ZacuvajPlanProSta.
INSERT INTO PlanPro (Sif_GrOrg, Sifra_nar, Broj_Plan, Datum_Plan, Za_Datum_Od, Za_Datum_Do, Sifra_Pat, ZabelPlan, Varij_Plan, Status_Plan)
VALUES (@Sif_GrOrg, @Sifra_nar, @Broj_Plan, @Datum_Plan, @Za_Datum_Od, @Za_Datum_Do, @Sifra_Pat, @ZabelPlan, @Varij_Plan, @Status_Plan);

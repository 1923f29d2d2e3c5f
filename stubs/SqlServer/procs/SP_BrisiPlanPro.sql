-- Stand-in for SQL Server: procedure SP_BrisiPlanPro, deletes a production plan's header
-- (BazaPlanPro.ParamBrisi; its items go through sp_BrisiPlanProSta).
DELETE FROM PlanPro WHERE Sif_GrOrg = @Sif_GrOrg AND Sifra_nar = @Sifra_nar AND Broj_Plan = @Broj_Plan;

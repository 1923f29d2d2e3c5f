-- Stand-in for SQL Server: procedure sp_BrisiPlanProSta, clears a production plan's items before
-- they are saved again, or on its delete (BazaPlanPro.DodBrs takes 0 as done).
DELETE FROM PlanProSta WHERE Sif_GrOrg = @Sif_GrOrg AND Sifra_nar = @Sifra_nar AND Broj_Plan = @Broj_Plan;
SELECT 0 AS RETURN_VALUE;

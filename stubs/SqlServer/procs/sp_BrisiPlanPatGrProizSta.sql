-- Stand-in for SQL Server: procedure sp_BrisiPlanPatGrProizSta, a salesman's monthly plan's rows
-- deleted (a-plan_grupa_proiz).
DELETE FROM PlanPatGrProizSta WHERE Sifra_Pat = @Sifra_Pat AND Godina = @Godina AND Mesec = @Mesec AND IFNULL(KojaPodel, '') = IFNULL(@KojaPodel, '');

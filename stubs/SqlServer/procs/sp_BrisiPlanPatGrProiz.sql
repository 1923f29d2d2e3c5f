-- Stand-in for SQL Server: procedure sp_BrisiPlanPatGrProiz, a salesman's monthly plan deleted
-- (a-plan_grupa_proiz).
DELETE FROM PlanPatGrProiz WHERE Sifra_Pat = @Sifra_Pat AND Godina = @Godina AND Mesec = @Mesec AND IFNULL(KojaPodel, '') = IFNULL(@KojaPodel, '');

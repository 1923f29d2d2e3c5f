-- Stand-in for SQL Server: procedure sp_PodigniPlanPatGrProiz, a salesman's monthly plan of production
-- groups by salesman, year, month and grouping (a-plan_grupa_proiz); no row when it is not stored.
SELECT Sifra_Pat, Godina, Mesec, KojaPodel FROM PlanPatGrProiz
WHERE Sifra_Pat = @Sifra_Pat AND Godina = @Godina AND Mesec = @Mesec AND IFNULL(KojaPodel, '') = IFNULL(@KojaPodel, '');

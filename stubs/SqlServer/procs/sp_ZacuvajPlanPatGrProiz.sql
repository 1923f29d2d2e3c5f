-- Stand-in for SQL Server: procedure sp_ZacuvajPlanPatGrProiz, a new salesman's monthly plan of
-- production groups (a-plan_grupa_proiz); its rows follow in sp_ZacuvajPlanPatGrProizSta.
INSERT INTO PlanPatGrProiz (Sifra_Pat, Godina, Mesec, KojaPodel) VALUES (@Sifra_Pat, @Godina, @Mesec, IFNULL(@KojaPodel, ''));

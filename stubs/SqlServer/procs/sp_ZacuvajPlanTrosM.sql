-- Stand-in for SQL Server: procedure sp_ZacuvajPlanTrosM, a plan row of a parcel and crop for a
-- year's harvest (a-pog-plan-tros, a-plan_tros_mest).
INSERT INTO PlanTrosM (Godina, Sifra_TrosM, Sifra_Div, RbrZetva, KolicKapac, KolicPrinos, Zabeleska)
VALUES (@Godina, @Sifra_TrosM, @Sifra_Div, @RbrZetva, @KolicKapac, @KolicPrinos, @Zabeleska);

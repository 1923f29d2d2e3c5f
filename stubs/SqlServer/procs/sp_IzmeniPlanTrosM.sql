-- Stand-in for SQL Server: procedure sp_IzmeniPlanTrosM, the quantities and note of a stored plan
-- row found by year, parcel, crop and harvest (a-pog-plan-tros, BazaPlanTrosM.ParamIzm).
UPDATE PlanTrosM SET KolicKapac = @KolicKapac, KolicPrinos = @KolicPrinos, Zabeleska = @Zabeleska
WHERE Godina = @Godina AND Sifra_TrosM = @Sifra_TrosM AND Sifra_Div = @Sifra_Div AND RbrZetva = @RbrZetva;

-- Stand-in for SQL Server: procedure sp_BrisiPlanTrosM: one plan row by its four keys
-- (a-pog-plan-tros), or a year's harvest, in the cost centres of @Sifra_Oe when it is given, before
-- a-plan_tros_mest writes its rows again (no @Sifra_TrosM / @Sifra_Div).
DELETE FROM PlanTrosM
WHERE Godina = @Godina AND RbrZetva = @RbrZetva
  AND (@Sifra_TrosM IS NULL OR Sifra_TrosM = @Sifra_TrosM) AND (@Sifra_Div IS NULL OR Sifra_Div = @Sifra_Div)
  AND (@Sifra_Oe IS NULL OR Sifra_TrosM IN (SELECT Sifra_TrosM FROM TrosokMesto WHERE Sifra_OE = @Sifra_Oe));

-- Stand-in for SQL Server: procedure sp_PodigniPlanTrosM, the plan of the work by parcel (cost
-- centre), crop (division) and harvest of a year (PlanTrosM). Three callers: one plan row by its
-- four keys (a-pog-plan-tros, BazaPlanTrosM), a year's harvest in a unit (a-plan_tros_mest,
-- BazaPlanTrosMTabela: @Godina, @RbrZetva, @Sifra_Oe) and the review (a-pergled_plan_tros_mest,
-- every filter optional). The unit is the cost centre's.
SELECT p.Godina, p.RbrZetva, p.Sifra_TrosM, t.ImeTrosM, p.Sifra_Div, v.ImeDiv, t.Sifra_OE AS Sifra_Oe, o.ImeOrg,
       t.Kapacitet, p.KolicKapac, p.KolicPrinos, p.Zabeleska
FROM PlanTrosM p
LEFT JOIN TrosokMesto t ON t.Sifra_TrosM = p.Sifra_TrosM
LEFT JOIN Divizii v ON v.Sifra_Div = p.Sifra_Div
LEFT JOIN OrgEd o ON o.Sifra_OE = t.Sifra_OE
WHERE (@Godina IS NULL OR p.Godina = @Godina) AND (@RbrZetva IS NULL OR p.RbrZetva = @RbrZetva)
  AND (@Sifra_TrosM IS NULL OR p.Sifra_TrosM = @Sifra_TrosM) AND (@Sifra_Div IS NULL OR p.Sifra_Div = @Sifra_Div)
  AND (@Sifra_Oe IS NULL OR t.Sifra_OE = @Sifra_Oe)
ORDER BY p.Godina, p.RbrZetva, p.Sifra_TrosM, p.Sifra_Div;

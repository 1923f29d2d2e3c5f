-- Stand-in for SQL Server: procedure sp_DajDivZaTrosM @Sifra_TrosM [, @Godina], the planned crops
-- (divisions) of a parcel (cost centre) with harvest, capacity and yield (PlanTrosM), of that year
-- when one is sent (frmSelektPlanTrosM: a-plan-rab-po-oper, a-rab-oper-real2; BazaPlanRabPoOper).
SELECT p.Godina, p.Sifra_TrosM, p.Sifra_Div, d.ImeDiv, p.RbrZetva, p.KolicKapac, p.KolicPrinos
FROM PlanTrosM p LEFT JOIN Divizii d ON d.Sifra_Div = p.Sifra_Div
WHERE p.Sifra_TrosM = @Sifra_TrosM AND (@Godina IS NULL OR p.Godina = @Godina)
ORDER BY p.Godina DESC, p.Sifra_Div, p.RbrZetva;

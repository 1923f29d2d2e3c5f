-- Stand-in for SQL Server: procedure sp_DajTrosokMestoPrethGod, what a parcel (cost centre) grew in
-- the years before @Godina, each harvest with its crop (a-plan_tros_mest's lower list).
SELECT p.Sifra_TrosM, t.ImeTrosM, p.Sifra_Div, v.ImeDiv, p.RbrZetva, p.KolicKapac, p.KolicPrinos, p.Zabeleska, p.Godina
FROM PlanTrosM p
LEFT JOIN TrosokMesto t ON t.Sifra_TrosM = p.Sifra_TrosM
LEFT JOIN Divizii v ON v.Sifra_Div = p.Sifra_Div
WHERE p.Sifra_TrosM = @Sifra_TrosM AND p.Godina < @Godina
ORDER BY p.Godina DESC, p.RbrZetva;

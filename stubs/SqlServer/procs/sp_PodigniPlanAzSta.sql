-- Stand-in for SQL Server: procedure sp_PodigniPlanAzSta, the items of an article plan with the
-- article's name, by row and month (BazaPlanAz.PodigniDodatno).
SELECT s.Rbr, s.Sifra_Art, a.ImeArt, s.Mesec, s.Kolic, s.Vred, s.Proc, s.Cena
FROM PlanAzSta s LEFT JOIN KatArt a ON a.Sifra_Art = s.Sifra_Art
WHERE s.Sifra_OE = @Sifra_OE AND s.ImePlan = @ImePlan AND s.Godina = @Godina AND s.PlanGodMes = @PlanGodMes
ORDER BY s.Rbr, s.Mesec;

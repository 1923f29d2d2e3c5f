-- Stand-in for SQL Server: procedure sp_PodigniPlanGenerStavki, the items of a general plan's
-- month with the article's name.
SELECT s.Sif_PodelArt, a.ImeArt, s.Kolic, s.Vrednost, s.Rabat
FROM PlanGenerStavki s LEFT JOIN KatArt a ON a.Sifra_Art = s.Sif_PodelArt
WHERE s.Sifra_Plan = @Sifra_Plan AND s.Godina = @Godina AND s.Mesec = @Mesec
ORDER BY s.rowid;

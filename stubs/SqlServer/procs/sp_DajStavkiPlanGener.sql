-- Stand-in for SQL Server: procedure sp_DajStavkiPlanGener, the items of another plan's month
-- (or of every plan of that month when @Sifra_Plan is NULL) copied into a-planprodproiz's grid
-- ("Prezemi"), summed by article.
SELECT s.Sif_PodelArt, a.ImeArt, SUM(s.Kolic) AS Kolic, SUM(s.Vrednost) AS Vrednost, MAX(s.Rabat) AS Rabat
FROM PlanGenerStavki s LEFT JOIN KatArt a ON a.Sifra_Art = s.Sif_PodelArt
WHERE (@Sifra_Plan IS NULL OR s.Sifra_Plan = @Sifra_Plan) AND s.Godina = @Godina AND s.Mesec = @Mesec
GROUP BY s.Sif_PodelArt, a.ImeArt ORDER BY s.Sif_PodelArt;

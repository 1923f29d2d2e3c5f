-- Stand-in for SQL Server: procedure sp_ProveriBrMarkica, the ear tag if the unit's division holds
-- the animal (UnvZemjStoc.ProveriBrMarkica: a row with a value means it is there).
SELECT s.BrMarkica
FROM DokrStocar s JOIN Dokr d ON d.DokrID = s.DokrID
WHERE d.Sifra_oe = @Sifra_OE AND s.Sifra_Div = @Sifra_Div AND s.BrMarkica = @BrMarkica
GROUP BY s.BrMarkica
HAVING SUM(CASE WHEN s.VlIzl = 'V' THEN s.Broj ELSE -s.Broj END) > 0;

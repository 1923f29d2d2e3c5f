-- Stand-in for SQL Server: procedure sp_ProveriSostStocar, the head count of an ear tag a unit's
-- division holds (UnvZemjStoc.DajBrGrla): lines in less lines out of its livestock documents.
SELECT s.BrMarkica, SUM(CASE WHEN s.VlIzl = 'V' THEN s.Broj ELSE -s.Broj END) AS Broj
FROM DokrStocar s JOIN Dokr d ON d.DokrID = s.DokrID
WHERE d.Sifra_oe = @Sifra_OE AND s.Sifra_Div = @Sifra_Div AND s.BrMarkica = @BrMarkica
GROUP BY s.BrMarkica;

-- Stand-in for SQL Server: procedure sp_SostStocarCena, the price an ear tag of the unit's division
-- last came in at (UnvZemjStoc.DajSostStocarCena, proposed on an outgoing line).
SELECT s.Cena
FROM DokrStocar s JOIN Dokr d ON d.DokrID = s.DokrID
WHERE d.Sifra_oe = @Sifra_OE AND s.Sifra_Div = @Sifra_Div AND s.BrMarkica = @BrMarkica AND s.VlIzl = 'V'
ORDER BY d.Datum_dok DESC, s.DokrID DESC
LIMIT 1;

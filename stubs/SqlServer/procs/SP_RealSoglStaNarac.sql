-- Stand-in for SQL Server: procedure SP_RealSoglStaNarac @sifra_oe, @sifra_nar, @broj_nar
-- (UnvMater.StaviRealSoglasnoStaNarac; after SP_RealStaNarac set an order's items): the order's
-- realised state follows its items (Naracki.Realiziran D when all are realised, P when some are,
-- N when none).
UPDATE Naracki SET
    Realiziran = CASE
        WHEN NOT EXISTS (SELECT 1 FROM StaNaracki s WHERE s.NarID = Naracki.NarID AND COALESCE(s.Realiziran, 'N') <> 'D') THEN 'D'
        WHEN EXISTS (SELECT 1 FROM StaNaracki s WHERE s.NarID = Naracki.NarID AND s.Realiziran IN ('D', 'P')) THEN 'P'
        ELSE 'N' END,
    Realiz_Na = datetime('now', 'localtime')
WHERE Sifra_oe = CAST(@sifra_oe AS INTEGER) AND Sifra_nar = CAST(@sifra_nar AS INTEGER) AND Broj_nar = CAST(@broj_nar AS INTEGER);

-- Stand-in for SQL Server: procedure sp_PodigniNarSoNarID @NarID (UnvNarForm.NajdiNarPoNarID; a-devnar /
-- a-nar_prod, an order supplemented from a sub-order, DopolnaNarSoPodnar): the unit, type and number
-- of order @NarID (Naracki) and whether its type is a foreign-currency one (TipNarac.DaliDev); no
-- row when there is no such order.
SELECT n.Sifra_oe AS Sifra_OE, n.Sifra_nar AS Sifra_Nar, n.Broj_nar AS Broj_Nar, COALESCE(t.DaliDev, 'N') AS DaliDev
FROM Naracki n LEFT JOIN TipNarac t ON t.Sifra_Nar = n.Sifra_nar
WHERE n.NarID = CAST(@NarID AS INTEGER);

-- Stand-in for SQL Server: procedure SP_NarackaReal @sifra_oe, @sifra_nar, @broj_nar
-- (UnvMater.StaviNaracReal; a-matdok saving a document made from an order with Konfig SifAvtoDel D,
-- a-devkalk, a-zatvnar closing orders): the order of that unit, type and number counts as realised
-- (Naracki.Realiziran D, today), and so do its items; return status 1 when there is no such order.
UPDATE StaNaracki SET Realiziran = 'D'
WHERE NarID IN (SELECT NarID FROM Naracki WHERE Sifra_oe = CAST(@sifra_oe AS INTEGER)
                AND Sifra_nar = CAST(@sifra_nar AS INTEGER) AND Broj_nar = CAST(@broj_nar AS INTEGER));
UPDATE Naracki SET Realiziran = 'D', Realiz_Na = datetime('now', 'localtime')
WHERE Sifra_oe = CAST(@sifra_oe AS INTEGER) AND Sifra_nar = CAST(@sifra_nar AS INTEGER) AND Broj_nar = CAST(@broj_nar AS INTEGER);
SELECT CASE WHEN changes() = 0 THEN 1 ELSE 0 END AS RETURN_VALUE;

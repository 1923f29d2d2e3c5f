-- Stand-in for SQL Server: procedure SP_DajNarID_Nar @Sifra_Oe, @Sifra_Nar, @Broj_Nar, @NarID
-- OUTPUT (UnvNarVoDokr.DajNarIdZaSlozenKluc; a-matdok's items, an order named by unit, type and
-- number): the order's NarID in Naracki; return status 1 when there is no such order.
SELECT MAX(NarID) AS NarID, CASE WHEN COUNT(*) = 0 THEN 1 ELSE 0 END AS RETURN_VALUE
FROM Naracki
WHERE Sifra_oe = CAST(@Sifra_Oe AS INTEGER) AND Sifra_nar = CAST(@Sifra_Nar AS INTEGER)
  AND Broj_nar = CAST(@Broj_Nar AS INTEGER);

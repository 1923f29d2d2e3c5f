-- Stand-in for SQL Server: procedure SP_DajNaracka_PoNarID @NarID, @Sifra_Oe OUTPUT, @Sifra_Nar
-- OUTPUT, @Broj_Nar OUTPUT (UnvNarVoDokr.DajSifNarZaNarId; a-matdok: a stored document's closed
-- order (Dokr.NarId_Zatv), the orders its items realised): the order's unit, type and number from
-- Naracki; return status 1 when there is no such order.
SELECT MAX(Sifra_oe) AS Sifra_Oe, MAX(Sifra_nar) AS Sifra_Nar, MAX(Broj_nar) AS Broj_Nar,
       CASE WHEN COUNT(*) = 0 THEN 1 ELSE 0 END AS RETURN_VALUE
FROM Naracki WHERE NarID = CAST(@NarID AS INTEGER);

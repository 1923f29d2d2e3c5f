-- Stand-in for SQL Server: procedure SP_Najdi_NarId_Art @NarID, @Sifra_Art, @Kolic OUTPUT
-- (UnvNarVoDokr.DajKolicPoNarIdArt; a-matdok's items, the quantity of an order's item): the
-- quantity of article @Sifra_Art ordered on order @NarID (StaNaracki), 0 when none.
SELECT COALESCE(SUM(Kolic), 0) AS Kolic
FROM StaNaracki WHERE NarID = CAST(@NarID AS INTEGER) AND Sifra_Art = @Sifra_Art;

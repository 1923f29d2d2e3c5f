-- Stand-in for SQL Server: procedure SP_PodigniNarRealLok @NarID, @Lokacija (UnvMater.VekeEPrevzemenaNarLok;
-- a-matdok, a transfer filled from an order by location with Konfig narpolokac D): the row of
-- location @Lokacija of order @NarID when its items were already taken over (NarRealLok); no row
-- otherwise.
SELECT NarID, Lokacija, Vreme FROM NarRealLok WHERE NarID = CAST(@NarID AS INTEGER) AND Lokacija = @Lokacija;

-- Stand-in for SQL Server: procedure SP_ZacuvajNarRealLok @NarID, @Lokacija (UnvMater.ZacuvajPrevzemenaNarLok;
-- a-matdok, a transfer filled from an order by location with Konfig narpolokac D): the items of
-- location @Lokacija of order @NarID count as taken over (NarRealLok), so that they are not taken
-- again.
INSERT OR REPLACE INTO NarRealLok (NarID, Lokacija, Vreme) VALUES (CAST(@NarID AS INTEGER), @Lokacija, datetime('now', 'localtime'));

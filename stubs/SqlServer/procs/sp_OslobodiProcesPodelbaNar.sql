-- Stand-in for SQL Server: procedure sp_OslobodiProcesPodelbaNar @NarID, @Rezultat OUTPUT
-- (UnvNarForm.OslobodiProcesPodelbaNaracka; a-podelnar lets the order go when cancelled or closed):
-- the order is no longer being split (NarVoPodelba); @Rezultat D when it was not held, N otherwise.
SELECT CASE WHEN EXISTS (SELECT 1 FROM NarVoPodelba WHERE NarID = @NarID) THEN 'N' ELSE 'D' END AS Rezultat;
DELETE FROM NarVoPodelba WHERE NarID = @NarID;

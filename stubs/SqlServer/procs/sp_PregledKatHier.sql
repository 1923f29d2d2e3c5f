-- Stand-in for SQL Server: procedure sp_PregledKatHier @Sifra_KHier (IzvMatic.PreglKatHier,
-- a-pregkathier): the stored levels of the article hierarchy with their parent, the level
-- @Sifra_KHier and those directly under it (all when NULL), by code.
SELECT h.Sifra_KHier, h.Ime_KHier, h.Sifra_KHier_Hier, p.Ime_KHier AS Ime_KHier_Hier
FROM KatHier h LEFT JOIN KatHier p ON p.Sifra_KHier = h.Sifra_KHier_Hier
WHERE @Sifra_KHier IS NULL OR h.Sifra_KHier = @Sifra_KHier OR h.Sifra_KHier_Hier = @Sifra_KHier
ORDER BY h.Sifra_KHier;

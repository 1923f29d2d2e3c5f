-- Stand-in for SQL Server: procedure sp_StaviVoProcesPodelbaNar @NarID, @Rezultat OUTPUT
-- (UnvNarForm.StaviVoProcesPodelbaNaracka; a-podelnar takes the order it shows for splitting): the
-- order is marked as being split (NarVoPodelba, with the login and the time); @Rezultat D when
-- another screen already holds it, N when it was taken now.
SELECT CASE WHEN EXISTS (SELECT 1 FROM NarVoPodelba WHERE NarID = @NarID) THEN 'D' ELSE 'N' END AS Rezultat;
INSERT OR IGNORE INTO NarVoPodelba (NarID, Sifra_Oper, Vreme) VALUES (@NarID, @suser_sname, datetime('now'));

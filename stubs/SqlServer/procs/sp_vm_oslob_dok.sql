-- Stand-in for SQL Server: procedure sp_vm_oslob_dok @NarID, @Oslobodeno OUTPUT, @OpisGrs OUTPUT
-- (UnvDokNarVrski.OslobodiNar; the order review's row action "Oslobodi od povrzano" for the
-- administrator, IzvPreglSMR): the order is freed from the documents it was realised by: its link
-- (Naracki.DokrID), its realisations (StaNaracReal) and the realised state of the order and its
-- items go; @Oslobodeno 'D', or 'N' with the reason when there is no such order.
DELETE FROM StaNaracReal WHERE NarId = CAST(@NarID AS INTEGER);
UPDATE StaNaracki SET Realiz_Kolic = 0, Realiziran = 'N' WHERE NarID = CAST(@NarID AS INTEGER);
UPDATE Naracki SET DokrID = NULL, Realiziran = 'N', Realiz_Na = NULL WHERE NarID = CAST(@NarID AS INTEGER);
SELECT CASE WHEN changes() > 0 THEN 'D' ELSE 'N' END AS Oslobodeno,
       CASE WHEN changes() > 0 THEN '' ELSE 'Nema naracka ' || @NarID END AS OpisGrs;

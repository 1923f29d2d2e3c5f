-- Stand-in for SQL Server: procedure SP_BrisiNaracki_NarId @NarId (UnvNarVoDokr.BrisiNarZatv;
-- BazaDokr, a-matdok deleting or re-saving a document filled from an order group): the order made
-- of the document's items (Dokr.NarId_Zatv) goes, with its items and realisations.
DELETE FROM StaNaracReal WHERE NarId = CAST(@NarId AS INTEGER);
DELETE FROM StaNaracki WHERE NarID = CAST(@NarId AS INTEGER);
DELETE FROM Naracki WHERE NarID = CAST(@NarId AS INTEGER);
SELECT 0 AS RETURN_VALUE;
